Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Threading

Namespace namespace1
''' <summary>
''' SqlConnect wraps one shared OdbcConnection, one shared command and one shared reader, and uses
''' them for connection setup, ODBC data source registration, numbering and lookup queries,
''' report-table rebuilds and WinForms helpers. Most query methods follow the same cycle:
''' Conn_Status opens conn if it is closed, a new OdbcCommand goes into cmd, AddTextParam binds its
''' text values, the command runs, and conn.Close() ends the call. Because cmd, dr and conn are
''' fields, two calls running at once on one instance would overwrite each other's command and
''' reader.
''' </summary>
Public Class SqlConnect
    ''' <summary>
    ''' Friend, so other code in the assembly can use the same connection. The constructors leave it
    ''' open and the query methods close it on exit, so after the first query it is normally closed
    ''' between calls.
    ''' </summary>
    Friend conn As OdbcConnection
    Private sConn As OleDbConnection
    Private dr As OdbcDataReader
    ''' <summary>
    ''' ODBC binds parameters by position, not by name. Each AddTextParam call must therefore come
    ''' after cmd is assigned, and in the same order as the ? markers in its SQL text; a parameter
    ''' added before cmd is reassigned would land on the previous command.
    ''' </summary>
    Private cmd As OdbcCommand
    Private cmd1 As OdbcCommand
    ''' <summary>
    ''' Request codes for the fRequest argument of SQLConfigDataSource. CreateUserDSN and
    ''' RemoveUserDSN use the user-DSN pair, and enuOperation repeats the same numbers for
    ''' ManageDSN.
    ''' </summary>
    Private Const ODBC_ADD_DSN As Integer = 1 ' Add data source
    Private Const ODBC_CONFIG_DSN As Integer = 2 ' Configure (edit) data source
    Private Const ODBC_REMOVE_DSN As Integer = 3 ' Remove data source
    Private Const ODBC_ADD_SYS_DSN As Integer = 4 ' Add system data source
    Private Const ODBC_CONFIG_SYS_DSN As Integer = 5 ' Configure (edit) system data source
    Private Const ODBC_REMOVE_SYS_DSN As Integer = 6 ' Remove system data source
    ''' <summary>
    ''' Passed as hwndParent; a zero window handle tells the ODBC installer API not to show the
    ''' driver's setup dialog, so registration runs without prompting.
    ''' </summary>
    Private Const vbAPINull As Integer = 0 ' Null Pointer
    ''' <summary>
    ''' Connection details kept so that Connect() can rebuild the same SQL-login connection string.
    ''' Usname and passw are assigned only by the four-argument constructor, so after the
    ''' two-argument one Connect() sends empty UID and PWD values.
    ''' </summary>
    Friend ServerName As String
    Friend DataName As String
    Friend Usname As String
    Friend passw As String
    ''' <summary>
    ''' The attributes are NUL-separated pairs, so they go to the driver manager as bytes: a string
    ''' would reach it cut at the first NUL.
    ''' </summary>
    <DllImport("ODBCCP32.DLL", EntryPoint:="SQLConfigDataSource", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Private Shared Function SQLConfigDataSource(ByVal hwndParent As Integer, _
        ByVal fRequest As Integer, _
        ByVal lpszDriver As String, _
        ByVal lpszAttributes As Byte()) As Integer
    End Function
    ''' <summary>
    ''' String overload used by every caller in this class. Each attribute pair already ends in NUL;
    ''' this appends one more NUL so the list finishes with two, encodes it with Encoding.Default
    ''' and hands the bytes to the native entry point. For "DSN=pats" &amp; NUL, the bytes sent are
    ''' DSN=pats followed by two zero bytes.
    ''' </summary>
    Private Shared Function SQLConfigDataSource(ByVal hwndParent As Integer, ByVal fRequest As Integer, ByVal lpszDriver As String, ByVal lpszAttributes As String) As Integer
        Return SQLConfigDataSource(hwndParent, fRequest, lpszDriver, System.Text.Encoding.Default.GetBytes(lpszAttributes & vbNullChar))
    End Function
    ''' <summary>
    ''' Same codes as the constants above, typed so ManageDSN callers can name the operation; the
    ''' value widens to Integer when passed to SQLConfigDataSource.
    ''' </summary>
    Private Enum enuOperation As Integer
        ODBC_ADD_DSN = 1 ' Add data source
        ODBC_CONFIG_DSN = 2 ' Configure (edit) data source
        ODBC_REMOVE_DSN = 3 ' Remove data source
        ODBC_ADD_SYS_DSN = 4 ' Add system data source
        ODBC_CONFIG_SYS_DSN = 5 ' Configure (edit) system data source
        ODBC_REMOVE_SYS_DSN = 6 ' Remove system data source
    End Enum
    ''' <summary>
    ''' Fixed settings for the SQL Server DSN that CreateSqlUserDSN and RemoveSqlUserDSN manage. The
    ''' DSN name pats is the same name CreateUserDSN registers and Connect(odname) opens. txtServer
    ''' points at a local named instance, cboDriver selects the SQL Server branch in ManageDSN, and
    ''' CreateSqlUserDSN fills in txtDefaultDB just before use.
    ''' </summary>
    Private optDSNUser As Boolean = True
    Private txtName As String = "pats"
    Private txtServer As String = ".\SQLEXPRESS"
    Private txtDefaultDB As String
    Private txtDescription As String = "This DSN was created with a demo application"
    Private cboDriver As String = "SQL Server"
    ''' <summary>
    ''' Builds the NUL-separated keyword list for the chosen driver and asks the driver manager to
    ''' perform pOperation on the named data source. The SQL Server shape carries server, default
    ''' database and Windows authentication. Any other driver gets a file-style list in which
    ''' pServerPath becomes DBQ, the database file path. The function reports success only when the
    ''' native call returns exactly 1.
    ''' </summary>
    Private Function ManageDSN(ByVal pOperation As enuOperation, _
    ByVal pDSNName As String, _
    ByVal pServerPath As String, _
    ByVal pDefaultDB As String, _
    ByVal pDescription As String, _
    ByVal pDriverName As String) As Boolean
        Dim retCode As Integer
        Dim Attribs As String
        ' Exact, case-sensitive string match; a driver name spelled any other way takes the
        ' file-based branch.
        If pDriverName = "SQL Server" Then
            ' With pDSNName pats, pServerPath .\SQLEXPRESS and pDefaultDB sales, the list reads
            ' DSN=pats, SERVER=.\SQLEXPRESS, DATABASE=sales, TRUSTED_CONNECTION=True and
            ' DESCRIPTION=..., each followed by NUL; the wrapper then adds the closing NUL.
            Attribs = "DSN=" & pDSNName & Convert.ToChar(0) & _
            "SERVER=" & pServerPath & Convert.ToChar(0) & _
        "DATABASE=" & pDefaultDB & Convert.ToChar(0) & _
        "TRUSTED_CONNECTION=True" & Convert.ToChar(0) & _
        "DESCRIPTION=" & pDescription & Convert.ToChar(0)
        Else
            Attribs = "DSN=" & pDSNName & Convert.ToChar(0) & _
           "DBQ=" & pServerPath & Convert.ToChar(0) & _
           "DESCRIPTION=" & pDescription & Convert.ToChar(0)
        End If ' Call SQLConfigDataSource from wrapper.
        retCode = SQLConfigDataSource(vbAPINull, _
        pOperation, _
        pDriverName, _
        Attribs)
        Return retCode = 1

    End Function
    ''' <summary>
    ''' Opens with Windows integrated authentication as soon as the object is built, so construction
    ''' throws if the server or database cannot be reached. The connection stays open until the
    ''' first query method closes it.
    ''' </summary>
    Public Sub New(ByVal SevName As String, ByVal DBName As String)
        ServerName = SevName
        DataName = DBName
        ' For SevName .\SQLEXPRESS and DBName sales this yields DRIVER={SQL
        ' Server};SERVER=.\SQLEXPRESS;DATABASE=sales;Trusted_Connection=Yes, with both values
        ' concatenated as given.
        Dim constr As String = "DRIVER={SQL Server};SERVER=" + ServerName + ";DATABASE=" + DataName + ";Trusted_Connection=Yes"
        Me.conn = New OdbcConnection(constr)
        conn.Open()
    End Sub
    ''' <summary>
    ''' SQL Server login variant. It stores all four values before opening, so Connect() can later
    ''' rebuild the identical connection string after the shared connection has been replaced.
    ''' </summary>
    Public Sub New(ByVal SevName As String, ByVal DBName As String, ByVal uId As String, ByVal Paw As String)
        ServerName = SevName
        DataName = DBName
        Usname = uId
        passw = Paw
        Me.conn = New OdbcConnection("DRIVER={SQL Server};SERVER=" + ServerName + ";UID=" + Usname + ";PWD=" + passw + ";DATABASE=" + DataName + ";")
        conn.Open()
    End Sub
    ''' <summary>
    ''' Read access to the shared connection for callers outside the assembly. The setter body is
    ''' empty, so assigning to BlConn leaves conn unchanged.
    ''' </summary>
    Public Property BlConn() As OdbcConnection
        Get
            Return Me.conn
        End Get
        Set(ByVal value As OdbcConnection)

        End Set
    End Property
    ''' <summary>
    ''' Registers the pats user DSN for the SQL Server driver, using fnm as its default database.
    ''' Success is silent; only a failed registration shows a message box.
    ''' </summary>
    Public Sub CreateSqlUserDSN(ByVal fnm As String)
        txtDefaultDB = fnm
        Dim pOperation As enuOperation = enuOperation.ODBC_ADD_DSN
        If ManageDSN(pOperation, txtName, txtServer, txtDefaultDB, txtDescription, cboDriver) Then

        Else
            MessageBox.Show("DSN NOT added successfully")
        End If

    End Sub
    ''' <summary>
    ''' Removal needs only the DSN name and driver, so the server, database and description
    ''' arguments are passed empty. The result is not reported to the caller.
    ''' </summary>
    Public Sub RemoveSqlUserDSN()
        Dim pOperation As enuOperation = enuOperation.ODBC_REMOVE_DSN

        If ManageDSN(pOperation, txtName, String.Empty, String.Empty, String.Empty, cboDriver) Then

        Else
        End If

    End Sub
    ''' <summary>
    ''' Sends a remove request for the pats user DSN to the file-database driver named in cd. The
    ''' driver name must match the one used at creation so the driver manager reaches the same setup
    ''' routine, and the DSN keyword selects the entry. The returned status is stored in ret and not
    ''' examined.
    ''' </summary>
    Public Sub RemoveUserDSN(ByVal fnm As String)
        Dim cd As String = "Microsoft Access Driver (*.mdb, *.accdb)"
        Dim attributes As String = "DSN=pats" & vbNullChar
        attributes += "DESCRIPTION=New DSN" & vbNullChar
        attributes += "DSN=pats" & vbNullChar
        attributes += "DATAPATHNAME='" & fnm & "'" & vbNullChar
        attributes += ";uid=admin" & vbNullChar
        attributes += ";pwd=<DSN_PASSWORD>" & vbNullChar
        Dim ret = SQLConfigDataSource(vbAPINull, ODBC_REMOVE_DSN, cd, attributes)
    End Sub
    ''' <summary>
    ''' Registers a user DSN called pats for the driver named in cd, pointing DBQ at the database
    ''' file fnm; this is the data source Connect(odname) later opens by name. The native result
    ''' lands in Request and is not checked here.
    ''' </summary>
    Public Sub CreateUserDSN(ByVal fnm As String)
        Dim DSN As String = "pats"
        Dim Request As Integer
        Dim cd As String = "Microsoft Access Driver (*.mdb, *.accdb)"
        Dim attributes As String = "DSN=" & DSN & vbNullChar
        attributes += ";uid=admin" & vbNullChar
        attributes += ";pwd=<DSN_PASSWORD>" & vbNullChar
        attributes += "DBQ=" & fnm & vbNullChar
        Request = SQLConfigDataSource(vbAPINull, ODBC_ADD_DSN, cd, attributes)
    End Sub
    ''' <summary>
    ''' Replaces the shared connection with one to the vendordb database on the server named in the
    ''' application's WebServer setting, using a SQL login, and opens it at once. The earlier
    ''' connection object is overwritten.
    ''' </summary>
    Public Sub WebConnect()
        Dim constr As String = "DRIVER={SQL Server};SERVER=" & My.Settings.WebServer & ";DATABASE=vendordb;UID=<DB_USER>;PWD=<DB_PASSWORD>"
        Me.conn = New OdbcConnection(constr)
        conn.Open()
    End Sub
    ''' <summary>
    ''' Builds a DSN-based connection through the pats data source registered by CreateUserDSN or
    ''' CreateSqlUserDSN; the connection string does not use odname. A new connection starts Closed,
    ''' so Conn_Status opens it.
    ''' </summary>
    Public Sub Connect(ByVal odname As String)
        Dim constr As String = "Dsn=pats;password='<DSN_PASSWORD>';Persist Security Info = false"
        Me.conn = New OdbcConnection(constr)
        Conn_Status()
    End Sub
    ''' <summary>
    ''' Rebuilds the SQL-login connection from the fields stored by the four-argument constructor
    ''' and opens it through Conn_Status.
    ''' </summary>
    Public Sub Connect()
        Me.conn = New OdbcConnection("DRIVER={SQL Server};SERVER=" + ServerName + ";UID=" + Usname + ";PWD=" + passw + ";DATABASE=" + DataName + ";")
        Conn_Status()
    End Sub
    ''' <summary>
    ''' Returns the shared connection; the cn argument plays no part in the result.
    ''' </summary>
    Friend Function connection(ByVal cn As OdbcConnection) As OdbcConnection
        Return conn
    End Function
    ''' <summary>
    ''' Opens conn only when its State is Closed and leaves every other state alone, so calling it
    ''' on an already open connection does nothing. Query methods pair it with conn.Close() at their
    ''' end, which lets the same connection object be reopened on each call.
    ''' </summary>
    Public Sub Conn_Status()
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If

    End Sub
    ''' <summary>
    ''' Builds and opens a new OLE DB connection to a fixed local database file through the Jet OLE
    ''' DB provider on every call. That file holds the Hdd_No table read by HDDNO.
    ''' </summary>
    Public Sub sConnect()
        Dim costr As String
        costr = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=D:\SMS\SMS\SMS\Database\sms.mdb;Persist Security Info=False;"
        Me.sConn = New OleDb.OleDbConnection(costr)
        sConn.Open()
    End Sub
    ''' <summary>
    ''' sConnect already opens the new connection, so the State check that follows finds it Open;
    ''' the net effect is a fresh, open sConn on every call.
    ''' </summary>
    Public Sub sConn_Status()
        sConnect()
        If sConn.State = ConnectionState.Closed Then
            sConn.Open()
        End If

    End Sub
    ''' <summary>
    ''' Connect() rebuilds the SQL-login connection and opens it, so the check after it normally has
    ''' nothing to do.
    ''' </summary>
    Public Sub WebConn_Status()
        Connect()
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If

    End Sub
    ''' <summary>
    ''' Reads the volume serial number of the drive holding the application's base directory through
    ''' the late-bound Scripting.FileSystemObject COM object. It returns the number as uppercase
    ''' hexadecimal text, so a serial of 305419896 gives 12345678. A drive that is not ready yields
    ''' -1, which Hex renders for a Long as FFFFFFFFFFFFFFFF. HDDNO stores and compares this exact
    ''' text, so its format must stay stable.
    ''' </summary>
    Public Function GetDriveSerialNumber() As String
        Dim SerNo As Long
        Dim objFSO As Object ' Scripting.FileSystemObject
        Dim objDrive As Object ' Scripting.Drive
        objFSO = CreateObject("Scripting.FileSystemObject")
        ' GetDriveName reduces a path such as C:\Apps\Demo\ to its drive part C:, which GetDrive
        ' then resolves to a drive object.
        objDrive = objFSO.GetDrive(objFSO.GetDriveName(System.AppDomain.CurrentDomain.BaseDirectory))
        If (objDrive.IsReady) Then
            SerNo = objDrive.SerialNumber
        Else
            SerNo = -1 ' always return a number
        End If
        objDrive = Nothing
        objFSO = Nothing
        Return Hex(SerNo)
    End Function
    ''' <summary>
    ''' Gives a grid a fixed read-only look: cells size to their content, a click selects the whole
    ''' row, the blank new-row line is hidden, rows alternate two background colors and column
    ''' headers are bold white on dark red. EnableHeadersVisualStyles is turned off because with
    ''' visual styles the header colors set here would not be drawn.
    ''' </summary>
    Public Sub DataGridEditProperty(ByVal db As DataGridView)
        With db
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect ' Whole Row Select
            .AllowUserToAddRows = False 'Remove Last Extra Row
            .RowsDefaultCellStyle.BackColor = Color.Bisque
            .AlternatingRowsDefaultCellStyle.BackColor = Color.Beige
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .EnableHeadersVisualStyles = False
            .ReadOnly = True
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.BackColor = Color.DarkRed
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            .RowHeadersVisible = False
            ' The header font copies the grid's family, size and style and ORs in Bold, so an
            ' italic grid font becomes bold italic rather than plain bold.
            .ColumnHeadersDefaultCellStyle.Font = New Font(db.Font.FontFamily, db.Font.Size, db.Font.Style Or FontStyle.Bold, GraphicsUnit.Point)
        End With
    End Sub
    ''' <summary>
    ''' Same settings with caller-chosen colors: rbc for rows, rbca for alternating rows and cbca
    ''' for headers. The header background is set to DarkRed and then to cbca, so cbca is what
    ''' remains.
    ''' </summary>
    Public Sub DataGridEditProperty(ByVal db As DataGridView, ByVal rbc As Color, ByVal rbca As Color, ByVal cbca As Color)
        With db
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect ' Whole Row Select
            .AllowUserToAddRows = False 'Remove Last Extra Row
            .RowsDefaultCellStyle.BackColor = rbc
            .AlternatingRowsDefaultCellStyle.BackColor = rbca
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .EnableHeadersVisualStyles = False
            .ReadOnly = True
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.BackColor = Color.DarkRed
            .ColumnHeadersDefaultCellStyle.BackColor = cbca
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            .RowHeadersVisible = False
            .ColumnHeadersDefaultCellStyle.Font = New Font(db.Font.FontFamily, db.Font.Size, db.Font.Style Or FontStyle.Bold, GraphicsUnit.Point)
        End With
    End Sub
    ''' <summary>
    ''' Returns the next customer id inside one category. It takes MAX(cCustid)+1 over the rows of
    ''' tname whose cCatcode equals cod, or 1 when the category has no rows, because MAX then yields
    ''' NULL. With ids 1 to 41 stored for the category, the result is 42. tname is placed into the
    ''' SQL as given. The query runs once for the NULL test and again for the value, and the result
    ''' comes back as a late-bound Object.
    ''' </summary>
    Public Function CustId(ByVal cod As String, ByVal tname As String)
        Conn_Status()
        cmd = New OdbcCommand("Select max(cCustid) from " & tname & " where cCatcode = ?", conn)
        AddTextParam(cod)
        Dim nid
        If IsDBNull(cmd.ExecuteScalar) Then
            nid = 1
        Else
            nid = cmd.ExecuteScalar + 1
        End If
        conn.Close()
        Return nid
    End Function
    ''' <summary>
    ''' Same numbering as CustId but over the Custid column; tname decides which table is searched.
    ''' </summary>
    Public Function CustId1(ByVal cod As String, ByVal tname As String)
        Conn_Status()
        cmd = New OdbcCommand("Select max(Custid) from " & tname & " where cCatcode = ?", conn)
        AddTextParam(cod)
        Dim nid
        If IsDBNull(cmd.ExecuteScalar) Then
            nid = 1
        Else
            nid = cmd.ExecuteScalar + 1
        End If
        conn.Close()
        Return nid
    End Function
    ''' <summary>
    ''' Looks up a branch name by code. A matching row with a NULL name gives "-". When no row
    ''' matches, ExecuteScalar returns Nothing rather than DBNull, so the function returns Nothing.
    ''' </summary>
    Public Function BranchName(ByVal bcd As Integer) As Object
        Conn_Status()
        cmd = New OdbcCommand("select bname from bcode where bcode = " & bcd & "", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            BranchName = cmd.ExecuteScalar
        Else
            BranchName = "-"
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Next branch code: the maximum bcode (over the whole table when bcd is 0, otherwise among
    ''' rows whose bcode1 equals bcd) plus 1. When nothing matches, the seed is bcd followed by
    ''' three zeros: Str(12) is " 12", so " 12000" converts to 12000 and the result is 12001. With
    ''' bcd 0 and an empty table the result is 1.
    ''' </summary>
    Public Function BranchId(ByVal bcd As Integer) As Object
        Conn_Status()
        Dim bn As Integer
        If bcd = 0 Then
            cmd = New OdbcCommand("Select max(bcode) from bcode", conn)
        Else
            cmd = New OdbcCommand("Select max(bcode) from bcode where bcode1=" & bcd & "", conn)
        End If
        If IsDBNull(cmd.ExecuteScalar) Then
            bn = Str(bcd) & "000"
        Else
            bn = cmd.ExecuteScalar
        End If
        BranchId = bn + 1
        conn.Close()
    End Function
    ''' <summary>
    ''' Next bcode2 value as MAX+1. On an empty table the fallback 1 also goes through the +1, so
    ''' the first value returned is 2.
    ''' </summary>
    Public Function BranchId2() As Object
        Conn_Status()
        Dim bn As Integer
        cmd = New OdbcCommand("Select max(bcode2) from bcode", conn)
        If IsDBNull(cmd.ExecuteScalar) Then
            bn = 1
        Else
            bn = cmd.ExecuteScalar
        End If
        BranchId2 = bn + 1
        conn.Close()
    End Function
    ''' <summary>
    ''' Inserts one credit-side row into transmaster. Mode 0 writes the amount into camt and any
    ''' other mode into tcamt; tot1 gets the same amount and status is fixed at 'O'. The date and
    ''' current time are concatenated as text, so their format follows the thread culture that
    ''' FormatDate sets.
    ''' </summary>
    Public Sub Trans_Add_camt(ByVal mac As Integer, ByVal acno As Integer, ByVal parti As String, ByVal tdt As Date, ByVal camt As Integer, ByVal stat As String, ByVal pid As Integer, ByVal vno As Integer, ByVal cCat As String, ByVal custid As Integer, ByVal acnum As Integer, ByVal mode As Integer, ByVal Uname As String)
        Conn_Status()
        If mode = 0 Then
            cmd = New OdbcCommand(" insert into transmaster (macno,acno,parti,tdate,camt,tot1,status,vno,cCatcode,custid,acnum,username,ttime) values (" & mac & "," & acno & ",?,'" & tdt & "'," & camt & ", " & camt & ", 'O'," & vno & ",?," & custid & "," & acnum & ", ?, '" & TimeOfDay & "') ", conn)
        Else
            cmd = New OdbcCommand(" insert into transmaster (macno,acno,parti,tdate,tcamt,tot1,status,vno,cCatcode,custid,acnum,username,ttime) values (" & mac & "," & acno & ",?,'" & tdt & "'," & camt & ", " & camt & ", 'O'," & vno & ",?," & custid & "," & acnum & ", ?, '" & TimeOfDay & "') ", conn)
        End If
        ' The three text values bind to the ? markers in the order parti, cCatcode, username, so
        ' these calls must stay in this order.
        AddTextParam(parti)
        AddTextParam(cCat)
        AddTextParam(Uname)

        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Debit-side counterpart of Trans_Add_camt. The amount, passed in the parameter named camt,
    ''' goes into damt for mode 0 or tdamt otherwise; tot2 mirrors it and status is fixed at 'Zm'.
    ''' The text parameters bind in the same order as in Trans_Add_camt.
    ''' </summary>
    Public Sub Trans_Add_damt(ByVal mac As Integer, ByVal acno As Integer, ByVal parti As String, ByVal tdt As Date, ByVal camt As Integer, ByVal stat As String, ByVal pid As Integer, ByVal vno As Integer, ByVal cCat As String, ByVal custid As Integer, ByVal acnum As Integer, ByVal mode As Integer, ByVal uname As String)
        Conn_Status()
        If mode = 0 Then
            cmd = New OdbcCommand(" insert into transmaster (macno,acno,parti,tdate,damt,tot2,status,vno,cCatcode,custid,acnum,username,ttime) values (" & mac & "," & acno & ",?,'" & tdt & "'," & camt & ", " & camt & ", 'Zm'," & vno & ",?," & custid & "," & acnum & ", ?, '" & TimeOfDay & "') ", conn)
        Else
            cmd = New OdbcCommand(" insert into transmaster (macno,acno,parti,tdate,tdamt,tot2,status,vno,cCatcode,custid,acnum,username,ttime) values (" & mac & "," & acno & ",?,'" & tdt & "'," & camt & ", " & camt & ", 'Zm'," & vno & ",?," & custid & "," & acnum & ", ?, '" & TimeOfDay & "') ", conn)
        End If
        AddTextParam(parti)
        AddTextParam(cCat)
        AddTextParam(uname)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Rewrites the credit amount of rows identified by mac, acn, voucher vn and date tdt. md 0
    ''' updates camt and any other value updates tcamt, with tot1 set to the same figure. The date
    ''' match compares against the culture-formatted text of tdt.
    ''' </summary>
    Public Sub Trans_Mod_camt(ByVal mac As Integer, ByVal acn As Integer, ByVal tdt As Date, ByVal camt As Integer, ByVal md As Integer, ByVal vn As Integer)
        Conn_Status()
        If md = 0 Then
            cmd = New OdbcCommand(" update transmaster set camt = " & camt & ",tot1 = " & camt & " where ((macno = " & mac & " and acno = " & acn & " and vno = " & vn & ") and (tdate = '" & tdt & "' ))", conn)
        Else
            cmd = New OdbcCommand(" update transmaster set tcamt = " & camt & ",tot1 = " & camt & " where ((macno = " & mac & " and acno = " & acn & " and vno = " & vn & ") and (tdate = '" & tdt & "'))", conn)
        End If
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Debit version of Trans_Mod_camt: md 0 updates damt and other values update tdamt, with tot2
    ''' kept equal. Rows are matched on the same four keys using tdt.
    ''' </summary>
    Public Sub Trans_Mod_damt(ByVal mac As Integer, ByVal acn As Integer, ByVal tdt As Date, ByVal camt As Integer, ByVal md As Integer, ByVal vn As Integer, ByVal tdt1 As Date)
        Conn_Status()
        If md = 0 Then
            cmd = New OdbcCommand(" update transmaster set damt = " & camt & ",tot2 = " & camt & " where ((macno = " & mac & " and acno = " & acn & " and vno = " & vn & ") and (tdate = '" & tdt & "' ))", conn)
        Else
            cmd = New OdbcCommand(" update transmaster set tdamt = " & camt & ",tot2 = " & camt & " where ((macno = " & mac & " and acno = " & acn & " and vno = " & vn & ") and (tdate = '" & tdt & "' ))", conn)
        End If
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Next voucher number for today. The query lists today's vno values highest first and
    ''' ExecuteScalar takes the first one, so a highest value of 17 gives 18. With no rows today
    ''' ExecuteScalar returns Nothing, which late-bound addition treats as zero, so the result is 1.
    ''' </summary>
    Public Function VoucNo()
        Conn_Status()
        cmd = New OdbcCommand("Select vno from transmaster where tdate = '" & Date.Today & "' order by tdate,vno desc", conn)
        If IsDBNull(cmd.ExecuteScalar) Then
            VoucNo = 1
        Else
            VoucNo = cmd.ExecuteScalar + 1
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Shows msg in a box titled Demo Vendor, with an OK button when bt is 1 and Yes/No buttons
    ''' otherwise; the clicked button is not passed back.
    ''' </summary>
    Public Sub showmsg(ByVal bt As Integer, ByVal msg As String)
        If bt = 1 Then
            MsgBox(msg, MsgBoxStyle.OkOnly, "Demo Vendor")
        Else
            MsgBox(msg, MsgBoxStyle.YesNo, "Demo Vendor")
        End If
    End Sub
    ''' <summary>
    ''' Key filter for numeric fields. IsNumeric accepts a digit character, and Asc codes 46
    ''' (period) and 8 (backspace) are let through as well, so '5', '.' and backspace give True
    ''' while 'a' gives False.
    ''' </summary>
    Public Function allownum(ByVal ch As Char) As Boolean
        If Not IsNumeric(ch) Then
            allownum = False
        Else
            allownum = True
        End If
        If Asc(ch) = 46 Or Asc(ch) = 8 Then
            allownum = True
        End If
        Return allownum
    End Function
    ''' <summary>
    ''' Declared As String though it assigns Booleans, so it returns the text "False" for a digit
    ''' and "True" for any other character. The backspace test cannot change the outcome, because
    ''' backspace is already non-numeric.
    ''' </summary>
    Public Function AllowChar(ByVal ch As Char) As String
        If IsNumeric(ch) Then
            AllowChar = False
            Return AllowChar
        Else
            AllowChar = True
        End If
        If Asc(ch) = 8 Then
            AllowChar = True
        End If
        Return AllowChar
    End Function
    ''' <summary>
    ''' The first test is true for both outcomes of IsNumeric, so the function returns the text
    ''' "True" for every character.
    ''' </summary>
    Public Function AllowNumChar(ByVal ch As Char) As String
        If IsNumeric(ch) Or Not IsNumeric(ch) Then
            AllowNumChar = True
        Else
            AllowNumChar = False
        End If
        If Asc(ch) = 8 Then
            AllowNumChar = True
        End If
        Return AllowNumChar
    End Function
    ''' <summary>
    ''' Fixed validation prompts; SenderKeyDown shows TxtMsg for a rejected text box value and
    ''' CmbMsg for a rejected combo box value.
    ''' </summary>
    Public Sub CmbMsg()
        MsgBox("Select Proper Data..", MsgBoxStyle.OkOnly, "Demo Vendor")
    End Sub
    Public Sub TxtMsg()
        MsgBox("Enter Proper Data..", MsgBoxStyle.OkOnly, "Demo Vendor")
    End Sub
    Public Sub DtMsg()
        MsgBox("Enter Proper Date..", MsgBoxStyle.OkOnly, "Demo Vendor")
    End Sub
    ''' <summary>
    ''' Fills cmb with "code name" entries for undeleted accounts whose csbcode matches sbcode. The
    ''' match uses LIKE, so sbcode may carry wildcards such as %. Code 1005 is left out, and the box
    ''' is cleared first, so repeated calls do not stack entries.
    ''' </summary>
    Public Sub BankCodeAdd(ByVal cmb As ComboBox, ByVal sbcode As String)
        Conn_Status()
        cmb.Items.Clear()
        ' Concatenating False writes the word False into the SQL text, so the backend must accept
        ' that literal for the deleted column.
        cmd = New OdbcCommand("Select * from acmaster where csbcode like ? and deleted = " & False & " order by cmncode", conn)
        AddTextParam(sbcode)
        dr = cmd.ExecuteReader
        While dr.Read
            With cmb
                ' dr.Item returns Object, so the comparison with 1005 and the string concatenation
                ' below are late-bound conversions.
                If dr.Item("cmncode") <> 1005 Then
                    .Items.Add(dr("cmncode").ToString + " " + dr.Item("cmnname"))
                End If
            End With
        End While
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Lists undeleted accounts in code order, leaving out codes 0, 1005, 6001, 6002, 7001 and
    ''' 7002. Each entry reads code, space, name.
    ''' </summary>
    Public Sub GroupCodeAdd(ByVal cmb As ComboBox)
        Conn_Status()
        cmb.Items.Clear()
        cmd = New OdbcCommand("Select * from acmaster where deleted = " & False & " order by cmncode", conn)
        dr = cmd.ExecuteReader
        While dr.Read
            With cmb
                If dr.Item("cmncode") <> 7001 And dr.Item("cmncode") <> 0 And dr.Item("cmncode") <> 1005 And dr.Item("cmncode") <> 7002 And dr.Item("cmncode") <> 6001 And dr.Item("cmncode") <> 6002 And dr.Item("cmncode") <> 1005 Then
                    .Items.Add(dr("cmncode").ToString + " " + dr.Item("cmnname"))
                End If
            End With
        End While
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Name of an undeleted account code: "--" when the stored name is NULL, and Nothing when no
    ''' undeleted row has that code.
    ''' </summary>
    Public Function GroupName(ByVal mac As Integer) As Object
        Conn_Status()
        cmd = New OdbcCommand("Select cmnname from acmaster where cmncode = " & mac & " and deleted = " & False & " ", conn)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            GroupName = cmd.ExecuteScalar
        Else
            GroupName = "--"
        End If
        conn.Close()

    End Function
    ''' <summary>
    ''' Customer name for a numeric id within category cod; a NULL name gives "-" and a missing row
    ''' gives Nothing.
    ''' </summary>
    Public Function CustName(ByVal cid As Integer, ByVal cod As String) As Object
        Conn_Status()
        cmd = New OdbcCommand("Select cname From customer where cCustid = " & cid & " and ccatcode = ? ", conn)
        AddTextParam(cod)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            CustName = cmd.ExecuteScalar
        Else
            CustName = "-"
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Variant over a caller-named table. QuoteName wraps fnm in the driver's identifier quotes,
    ''' and the id goes in as a text parameter, so cid is compared as text. A NULL name returns an
    ''' empty string.
    ''' </summary>
    Public Overridable Function CustName(ByVal cid As String, ByVal fnm As String, ByVal cnm As String) As Object
        Conn_Status()
        cmd = New OdbcCommand("select cname from " & QuoteName(fnm) & " where cCustid = ?", conn)
        AddTextParam(cid)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            CustName = cmd.ExecuteScalar
        Else
            CustName = ""
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Shared GotFocus/LostFocus handler attached by FocusSetting. The focused control turns aqua;
    ''' on leaving, check boxes and radio buttons go back to white while other controls take the
    ''' system window color.
    ''' </summary>
    Public Sub FocusChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If CType(sender, Control).Focused Then
            CType(sender, Control).BackColor = Color.Aqua
        ElseIf Not (CType(sender, Control).Focused) Then
            If TypeOf sender Is CheckBox OrElse TypeOf sender Is RadioButton Then
                CType(sender, Control).BackColor = Color.White
            Else
                CType(sender, Control).BackColor = SystemColors.Window
            End If
        End If
    End Sub
    ''' <summary>
    ''' Hooks FocusChanged to both focus events of the text boxes, list boxes, combo boxes, check
    ''' boxes and radio buttons that sit directly in parentCtr. Controls inside nested panels or
    ''' group boxes are not visited, so those containers must be passed separately. Calling it twice
    ''' on the same parent attaches the handler twice, which just repaints with the same color.
    ''' </summary>
    Public Sub FocusSetting(ByVal parentCtr As Control)
        For Each ctr As Control In parentCtr.Controls
            If TypeOf ctr Is System.Windows.Forms.TextBox OrElse TypeOf ctr Is System.Windows.Forms.ListBox _
             OrElse TypeOf ctr Is System.Windows.Forms.ComboBox OrElse TypeOf ctr Is System.Windows.Forms.CheckBox _
             OrElse TypeOf ctr Is System.Windows.Forms.RadioButton Then
                AddHandler ctr.GotFocus, New EventHandler(AddressOf FocusChanged)
                AddHandler ctr.LostFocus, New EventHandler(AddressOf FocusChanged)
            End If
        Next ctr
    End Sub
    ''' <summary>
    ''' Paints the panel peach and the text boxes, combo boxes and date pickers directly inside it
    ''' yellow. ctr is untyped, so BackColor is set through late binding.
    ''' </summary>
    Public Sub Pnl_Color(ByVal pn As Panel)
        Dim fcolor As Color
        fcolor = Color.Yellow
        pn.BackColor = Color.PeachPuff
        For Each ctr In pn.Controls
            If TypeOf ctr Is TextBox Or TypeOf ctr Is ComboBox Or TypeOf ctr Is DateTimePicker Then
                ctr.BackColor = fcolor
            End If
        Next
    End Sub
    ''' <summary>
    ''' Empties the text boxes and combo boxes directly inside the panel, resets their background to
    ''' white and unchecks check boxes. The lower-case checked member is resolved at run time
    ''' through late binding.
    ''' </summary>
    Public Sub Form_Clear(ByVal pn As Panel)
        Dim bcolor As Color
        bcolor = Color.White
        For Each ctr In pn.Controls
            If TypeOf ctr Is TextBox Or TypeOf ctr Is ComboBox Then
                ctr.Text = ""
                ctr.BackColor = bcolor
            End If
            If TypeOf ctr Is CheckBox Then
                ctr.checked = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Enables the input controls placed directly on the form. Controls inside panels or group
    ''' boxes keep their state, because only Fr.Controls is walked.
    ''' </summary>
    Public Sub Form_Enable(ByVal Fr As Form)
        For Each ctr As Control In Fr.Controls
            If TypeOf ctr Is TextBox Or TypeOf ctr Is ComboBox Or TypeOf ctr Is CheckBox _
            Or TypeOf ctr Is RadioButton Or TypeOf ctr Is MaskedTextBox Then
                ctr.Enabled = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Mirror of Form_Enable: disables the same kinds of direct child controls.
    ''' </summary>
    Public Sub Form_disable(ByVal Fr As Form)
        For Each ctr As Control In Fr.Controls
            If TypeOf ctr Is TextBox Or TypeOf ctr Is ComboBox Or TypeOf ctr Is CheckBox _
            Or TypeOf ctr Is RadioButton Or TypeOf ctr Is MaskedTextBox Then
                ctr.Enabled = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Blanks the text boxes placed directly on the form; nested containers are not searched.
    ''' </summary>
    Public Sub ClearFields(ByVal frm As Form)
        For Each ctl As Control In frm.Controls
            If TypeOf ctl Is TextBox Then
                ctl.Text = ""
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills cmb with "code name" entries for the talukas of district distcode. It first reads rows
    ''' flagged tchk and, when none are flagged, every row of that district. The first reader is
    ''' closed before the fallback query runs on the same connection.
    ''' </summary>
    Public Sub TalukaCodeAdd(ByVal cmb As ComboBox, ByVal distcode As Integer)
        cmb.Items.Clear()
        Conn_Status()
        cmd = New OdbcCommand("select * from talukacode where dcode = " & distcode & " and tchk = " & True & " order by tcode", conn)
        dr = cmd.ExecuteReader
        If dr.HasRows = False Then
            dr.Close()
            cmd = New OdbcCommand("select * from talukacode where dcode = " & distcode & " order by tcode", conn)
            dr = cmd.ExecuteReader
        End If
        While dr.Read
            With cmb
                .Items.Add(dr.Item("Tcode").ToString + " " + dr.Item("tname").ToString)
            End With
        End While
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Lists state names alphabetically, names only, after clearing the box.
    ''' </summary>
    Public Sub StateCodeAdd(ByVal cmb As ComboBox)
        cmb.Items.Clear()
        Conn_Status()
        cmd = New OdbcCommand("select * from Statecode order by stname", conn)
        dr = cmd.ExecuteReader
        While dr.Read
            With cmb
                .Items.Add(dr.Item("stname").ToString)
            End With
        End While
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Same flagged-first pattern as TalukaCodeAdd for the dispcode table, keyed by district dcd
    ''' and taluka tcd, with entries reading code, space, name.
    ''' </summary>
    Public Sub DispCodeAdd(ByVal cmb As ComboBox, ByVal dcd As Integer, ByVal tcd As Integer)
        cmb.Items.Clear()
        Conn_Status()
        cmd = New OdbcCommand("select * from dispcode where (dcode = " & dcd & " and tcode = " & tcd & " and dchk = " & True & ") order by dispcode", conn)
        dr = cmd.ExecuteReader
        If dr.HasRows = False Then
            dr.Close()
            cmd = New OdbcCommand("select * from dispcode where (dcode = " & dcd & " and tcode = " & tcd & ") order by dispcode", conn)
            dr = cmd.ExecuteReader
        End If
        While dr.Read
            With cmb
                .Items.Add(dr.Item("dispcode").ToString + " " + dr.Item("dispname").ToString)
            End With
        End While
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' District names in alphabetical order, taken from flagged rows when there are any and
    ''' otherwise from the whole table. Only dname is added, so callers that need dcode must look it
    ''' up from the chosen name.
    ''' </summary>
    Public Sub dist_info(ByVal lst As ComboBox)
        Conn_Status()
        lst.Items.Clear()
        cmd = New OdbcCommand("Select dcode,dname from distcode where dchk = " & True & " order by dname", conn)
        dr = cmd.ExecuteReader
        If dr.HasRows Then
            While dr.Read
                lst.Items.Add(dr.Item("dname"))
            End While
        Else
            dr.Close()
            cmd = New OdbcCommand("Select dcode,dname from distcode order by dname", conn)
            dr = cmd.ExecuteReader
            While dr.Read
                lst.Items.Add(dr.Item("dname"))
            End While
        End If
        conn.Close()
    End Sub
    ''' <summary>
    ''' Regions of flagged districts, one entry per region through GROUP BY. When no district is
    ''' flagged, the fallback query has no grouping, so a region appears once for each district row
    ''' that carries it.
    ''' </summary>
    Public Sub Div_info(ByVal lst As ComboBox)
        Conn_Status()
        lst.Items.Clear()
        cmd = New OdbcCommand("Select Region from distcode where dchk = " & True & " group by Region", conn)
        dr = cmd.ExecuteReader
        If dr.HasRows Then
            While dr.Read
                lst.Items.Add(dr.Item("Region"))
            End While
        Else
            dr.Close()
            cmd = New OdbcCommand("Select region from distcode order by region", conn)
            dr = cmd.ExecuteReader
            While dr.Read
                lst.Items.Add(dr.Item("region"))
            End While
        End If
        conn.Close()
    End Sub
    ''' <summary>
    ''' Checks a field and moves focus. For a TextBox a txt of 0 fails, for a ComboBox a negative
    ''' txt fails, and other sender types pass. On failure the matching prompt appears and focus
    ''' returns to sender. On success txt1, which must expose a focus method, receives focus through
    ''' late binding.
    ''' </summary>
    Public Sub SenderKeyDown(ByVal sender As Object, ByVal txt As Integer, ByVal txt1 As Object)
        Dim bool As Boolean = True
        If TypeOf sender Is TextBox Then
            If txt = 0 Then
                TxtMsg()
                bool = False
            End If
        ElseIf TypeOf (sender) Is ComboBox Then
            If txt < 0 Then
                CmbMsg()
                bool = False
            End If
        End If

        If bool Then
            txt1.focus()
        Else
            sender.focus()
        End If

    End Sub
    ''' <summary>
    ''' Ties the installation to one drive. A fresh sConn to the local file counts the rows in
    ''' Hdd_No. With none, the current serial from GetDriveSerialNumber is stored and True is
    ''' returned. With one, True results only when the stored text equals the current serial, and
    ''' False otherwise. Any other count leaves the function at its default value False.
    ''' </summary>
    Public Function HDDNO() As Boolean
        Dim HDDNO1 As String
        Dim hddCount As Integer

        sConn_Status()
        Dim cmd1 As New OleDb.OleDbCommand("Select count(hddNo) as a1 from Hdd_No", sConn)
        If Not IsDBNull(cmd1.ExecuteScalar) Then
            hddCount = cmd1.ExecuteScalar
            If hddCount = 0 Then
                cmd1 = New OleDb.OleDbCommand("Insert into Hdd_No(hddno) values('" + GetDriveSerialNumber() + "')", sConn)
                cmd1.ExecuteNonQuery()
                Return True
            ElseIf hddCount = 1 Then
                cmd1 = New OleDb.OleDbCommand("select hddno from Hdd_No", sConn)
                HDDNO1 = cmd1.ExecuteScalar
                ' The comparison is between two text values, so a serial stored in another format
                ' or letter case would not match.
                If HDDNO1 <> GetDriveSerialNumber() Then
                    Return False
                End If
                HDDNO = True
            End If
        End If
        sConn.Close()
    End Function
    ''' <summary>
    ''' Next invoice number as MAX(invno)+1, or 1 when InvMaster is empty.
    ''' </summary>
    Public Function InvNo()
        Conn_Status()
        cmd = New OdbcCommand("Select max(invno) from InvMaster", conn)
        If IsDBNull(cmd.ExecuteScalar) Then
            InvNo = 1
        Else
            InvNo = cmd.ExecuteScalar + 1
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Clears the selection, opens the drop-down list and limits it to five visible rows.
    ''' </summary>
    Public Sub Comb_List(ByVal cbo As ComboBox) 'function for bring Combo box list
        cbo.SelectedIndex = -1
        cbo.DroppedDown = True
        cbo.MaxDropDownItems = 5
    End Sub
    ''' <summary>
    ''' Fills cbo with the distinct values of column itemName in table tabname. Both names pass
    ''' through QuoteName, and the column is aliased a1 so the reader can fetch it by a fixed name
    ''' whatever the column is called.
    ''' </summary>
    Public Sub Comb_Add_Data(ByVal cbo As ComboBox, ByVal tabname As String, ByVal itemName As String)
        cbo.Items.Clear()
        Conn_Status()
        Dim colName As String = QuoteName(itemName)
        cmd = New OdbcCommand("Select " & colName & " as a1 from " & QuoteName(tabname) & " group by " & colName & "", conn)
        dr = cmd.ExecuteReader
        While dr.Read
            cbo.Items.Add(dr.Item("a1"))
        End While
        conn.Close()
    End Sub
    ''' <summary>
    ''' Value of cocode from the first row the company table returns; Nothing if the table is empty.
    ''' </summary>
    Public Function CoCode()
        Conn_Status()
        cmd = New OdbcCommand("Select cocode from company", conn)
        Dim cono = cmd.ExecuteScalar
        conn.Close()
        Return cono
    End Function
    ''' <summary>
    ''' Weight-for-height class. The htmaster row for height ht supplies the thresholds: b columns
    ''' when ch is 1, g columns otherwise. A weight of 0 gives 4, below sam gives 1, from sam up to
    ''' and including mam gives 2, and above mam gives 3. With bsam 10 and bmam 12, weights 9.5, 12
    ''' and 12.5 give 1, 2 and 3. No row for the height gives 4 for weight 0 and 0 otherwise.
    ''' </summary>
    Public Function shreni(ByVal ht As Double, ByVal ch As Integer, ByVal wt As Double) As Integer
        Conn_Status()
        ' ht is compared by equality after being turned into text, so it must match a stored
        ' height exactly, and its decimal separator follows the thread culture set by FormatDate.
        cmd = New OdbcCommand("Select * from htmaster where height = " & ht & "", conn)
        Dim dr = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 1 Then
                If wt = 0 Then
                    shreni = 4
                ElseIf wt < dr.Item("bsam") Then
                    shreni = 1
                ElseIf wt >= dr.Item("bsam") And wt <= dr.Item("bmam") Then
                    shreni = 2
                Else
                    shreni = 3
                End If
            Else
                If wt = 0 Then
                    shreni = 4
                ElseIf wt < dr.Item("gsam") Then
                    shreni = 1
                ElseIf wt >= dr.Item("gsam") And wt <= dr.Item("gmam") Then
                    shreni = 2
                Else
                    shreni = 3
                End If
            End If
        Else
            If wt = 0 Then
                shreni = 4
            Else
                shreni = 0
            End If
        End If
        dr.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' Weight-for-age class from the agemaster row for age ag. A weight of 0 gives 4 before ch is
    ''' looked at; ch 1 uses b3sd and b2sd, other values use g3sd and g2sd. Below 3sd gives 1, from
    ''' 3sd up to but not including 2sd gives 2, and 2sd or more gives 3. With b3sd 8 and b2sd 9,
    ''' the weight 9 gives 3, unlike the inclusive upper bound in shreni. Missing rows follow the
    ''' same 4-or-0 rule.
    ''' </summary>
    Public Function shreni1(ByVal ag As Integer, ByVal ch As Integer, ByVal wt As Double) As Integer

        Conn_Status()
        cmd = New OdbcCommand("Select * from agemaster where age = " & ag & "", conn)
        dr = cmd.ExecuteReader()
        If dr.Read Then
            If wt = 0 Then
                shreni1 = 4
            ElseIf ch = 1 Then
                If wt < dr.Item("b3sd") Then
                    shreni1 = 1
                ElseIf wt >= dr.Item("b3sd") And wt < dr.Item("b2sd") Then
                    shreni1 = 2
                Else
                    shreni1 = 3
                End If
            Else
                If wt < dr.Item("g3sd") Then
                    shreni1 = 1
                ElseIf wt >= dr.Item("g3sd") And wt < dr.Item("g2sd") Then
                    shreni1 = 2
                Else
                    shreni1 = 3
                End If
            End If
        Else
            If wt = 0 Then
                shreni1 = 4
            Else
                shreni1 = 0
            End If

        End If
        dr.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' Label for a shreni or shreni2 code. Codes 1 to 3 have their own text; every other value,
    ''' including 0 for a height with no reference row, shows as 4 ABSENT.
    ''' </summary>
    Public Function Grade_Disp(ByVal gr As Integer) As String
        If gr = 1 Then
            Return "1 SAM"
        ElseIf gr = 2 Then
            Return "2 MAM"
        ElseIf gr = 3 Then
            Return "3 NORMAL"
        Else
            Return "4 ABSENT"
        End If
    End Function
    ''' <summary>
    ''' Label set for shreni1 codes, with the same fallback of 4 ABSENT for any other value.
    ''' </summary>
    Public Function Grade_Disp1(ByVal gr As Integer) As String
        If gr = 1 Then
            Return "1 SUW"
        ElseIf gr = 2 Then
            Return "2 MUW"
        ElseIf gr = 3 Then
            Return "3 NORMAL"
        Else
            Return "4 ABSENT"
        End If
    End Function
    ''' <summary>
    ''' Same four-way branching as Grade_Disp, returning this method's own fixed label strings.
    ''' </summary>
    Public Function Grade_DispInf(ByVal gr As Integer) As String
        If gr = 1 Then
            Return "ÊiÉµÉ Eò¨ÉÒ ´ÉVÉxÉ"
        ElseIf gr = 2 Then
            Return "Eò¨ÉÒ ´ÉVÉxÉ"
        ElseIf gr = 3 Then
            Return "ºÉÉvÉÉ®úhÉ ´ÉVÉxÉ"
        Else
            Return "MÉè®ú½þVÉ®ú"
        End If
    End Function
    ''' <summary>
    ''' Reference weight for age ag: bmwt for ch 1 and gmwt otherwise. When the age has no row, a
    ''' message box appears and 0 is returned.
    ''' </summary>
    Public Function Std_Wt(ByVal ch As Integer, ByVal ag As Integer) As Double
        Conn_Status()
        Dim s1 As Double
        cmd = New OdbcCommand("select bmwt,gmwt from agemaster where (age = " & ag & " )", conn)
        dr = cmd.ExecuteReader
        If dr.Read Then
            If ch = 1 Then
                s1 = dr.Item("bmwt")
            Else
                s1 = dr.Item("gmwt")
            End If
        Else
            MsgBox("Entered record not found..")
            s1 = 0
        End If
        dr.Close()
        conn.Close()
        Return (s1)
    End Function

    ''' <summary>
    ''' Reference value from bnor or gnor for height ht, read from Htmaster for ag up to 24 and from
    ''' Htmaster1 above that; 0 when the height has no row. Age 24 goes to Htmaster here, whereas
    ''' HtMasterNor and HtMastersam send 24 to htmaster1.
    ''' </summary>
    Public Function Std_Ht(ByVal ch As Integer, ByVal ht As Double, ByVal ag As Integer) As Double
        Conn_Status()

        If ag <= 24 Then
            cmd = New OdbcCommand("select * from Htmaster where (height = " & ht & " )", conn)
        Else
            cmd = New OdbcCommand("select * from Htmaster1 where (height = " & ht & " )", conn)
        End If

        dr = cmd.ExecuteReader

        If dr.Read Then
            If ch = 1 Then
                Std_Ht = dr.Item("bnor")
            Else
                Std_Ht = dr.Item("gnor")
            End If

        Else
            Std_Ht = 0
        End If
        dr.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' Same banding rules and codes as shreni, read from htmaster1 and selecting only the four
    ''' threshold columns it uses.
    ''' </summary>
    Public Function shreni2(ByVal ht As Double, ByVal ch As Integer, ByVal wt As Double) As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select bsam,bmam,gsam,gmam from htmaster1 where height = " & ht & "", conn)
        Dim dr = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 1 Then
                If wt = 0 Then
                    shreni2 = 4
                ElseIf wt < dr.Item("bsam") Then
                    shreni2 = 1
                ElseIf wt >= dr.Item("bsam") And wt <= dr.Item("bmam") Then
                    shreni2 = 2
                Else
                    shreni2 = 3
                End If
            Else
                If wt = 0 Then
                    shreni2 = 4
                ElseIf wt < dr.Item("gsam") Then
                    shreni2 = 1
                ElseIf wt >= dr.Item("gsam") And wt <= dr.Item("gmam") Then
                    shreni2 = 2
                Else
                    shreni2 = 3
                End If
            End If
        Else
            If wt = 0 Then
                shreni2 = 4
            Else
                shreni2 = 0
            End If
        End If
        dr.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' Band for age in months mth. The b columns are used when ch is 0 and the g columns otherwise,
    ''' the reverse of the ch 1 convention in the other methods. A value of 0 gives 8. Otherwise the
    ''' value falls into half-open bands between consecutive thresholds, numbered 1 below mam-2sd up
    ''' to 7 at or above 3sd. With bmam-2sd 11.5, bnor-1sd 12.5 and bmedian 13.5, the value 12 gives
    ''' 2 and 13.5 gives 4. A missing row gives 8 for 0 and 0 otherwise.
    ''' </summary>
    Public Function Mshreni2(ByVal wt As Double, ByVal ch As Integer, ByVal mth As Integer) As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select * from muac where months = " & mth & "", conn)
        Dim dr = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 0 Then
                If wt = 0 Then
                    Mshreni2 = 8
                ElseIf wt < dr.Item("bmam-2sd") Then
                    Mshreni2 = 1
                ElseIf (wt >= dr.Item("bmam-2sd")) And (wt < dr.Item("bnor-1sd")) Then
                    Mshreni2 = 2
                ElseIf (wt >= dr.Item("bnor-1sd")) And (wt < dr.Item("bmedian")) Then
                    Mshreni2 = 3
                ElseIf (wt >= dr.Item("bmedian")) And (wt < dr.Item("b1sd")) Then
                    Mshreni2 = 4
                ElseIf (wt >= dr.Item("b1sd")) And (wt < dr.Item("b2sd")) Then
                    Mshreni2 = 5
                ElseIf (wt >= dr.Item("b2sd")) And (wt < dr.Item("b3sd")) Then
                    Mshreni2 = 6
                ElseIf wt >= dr.Item("b3sd") Then
                    Mshreni2 = 7
                End If
            Else
                If wt = 0 Then
                    Mshreni2 = 8
                ElseIf wt < dr.Item("gmam-2sd") Then
                    Mshreni2 = 1
                ElseIf (wt >= dr.Item("gmam-2sd")) And (wt < dr.Item("gnor-1sd")) Then
                    Mshreni2 = 2
                ElseIf (wt >= dr.Item("gnor-1sd")) And (wt < dr.Item("gmedian")) Then
                    Mshreni2 = 3
                ElseIf (wt >= dr.Item("gmedian")) And (wt < dr.Item("g1sd")) Then
                    Mshreni2 = 4
                ElseIf (wt >= dr.Item("g1sd")) And (wt < dr.Item("g2sd")) Then
                    Mshreni2 = 5
                ElseIf (wt >= dr.Item("g2sd")) And (wt < dr.Item("g3sd")) Then
                    Mshreni2 = 6
                ElseIf wt >= dr.Item("g3sd") Then
                    Mshreni2 = 7
                End If
            End If
        Else
            If wt = 0 Then
                Mshreni2 = 8
            Else
                Mshreni2 = 0
            End If
        End If
        dr.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' bnor or gnor for an integer height, from htmaster when ag is below 24 and from htmaster1
    ''' otherwise. The stored value is converted to Integer, rounding to the nearest whole number
    ''' with halves going to the even neighbor. The result stays 0 when no row matches.
    ''' </summary>
    Public Function HtMasterNor(ByVal ch As Integer, ByVal ht As Integer, ByVal ag As Integer) As Integer
        Dim dr1 As OdbcDataReader
        Conn_Status()
        If ag < 24 Then
            cmd = New OdbcCommand("Select * from htmaster where height = " & ht & "", conn)
        Else
            cmd = New OdbcCommand("Select * from htmaster1 where height = " & ht & "", conn)
        End If
        dr1 = cmd.ExecuteReader()
        If dr1.Read Then
            If ch = 1 Then
                HtMasterNor = dr1.Item("bnor")
            Else
                HtMasterNor = dr1.Item("gnor")
            End If
        End If
        dr1.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' Same lookup as HtMasterNor for the bsam or gsam threshold.
    ''' </summary>
    Public Function HtMastersam(ByVal ch As Integer, ByVal ht As Integer, ByVal ag As Integer) As Integer
        Dim dr1 As OdbcDataReader
        Conn_Status()
        If ag < 24 Then
            cmd = New OdbcCommand("Select * from htmaster where height = " & ht & "", conn)
        Else
            cmd = New OdbcCommand("Select * from htmaster1 where height = " & ht & "", conn)
        End If
        dr1 = cmd.ExecuteReader()
        If dr1.Read Then
            If ch = 1 Then
                HtMastersam = dr1.Item("bsam")
            Else
                HtMastersam = dr1.Item("gsam")
            End If
        End If
        dr1.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' Maps Mshreni2 codes 1 to 7 to their band names; 8, 0 and any other value read Absent.
    ''' </summary>
    Public Function Muac_grade(ByVal shr As Integer) As String
        If shr = 1 Then
            Return "-3sd"
        ElseIf shr = 2 Then
            Return "-2sd"
        ElseIf shr = 3 Then
            Return "-1sd"
        ElseIf shr = 4 Then
            Return "Median"
        ElseIf shr = 5 Then
            Return "1sd"
        ElseIf shr = 6 Then
            Return "2sd"
        ElseIf shr = 7 Then
            Return "3sd"
        Else
            Return "Absent"
        End If
    End Function
    ''' <summary>
    ''' Sets the calling thread's culture to en-US. Dates, times and decimals concatenated into SQL
    ''' throughout this class are rendered with the current culture. This must therefore run on the
    ''' same thread before those queries, so the text comes out in month/day/year order with a
    ''' period decimal separator.
    ''' </summary>
    Public Sub FormatDate()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-us")
    End Sub
    ''' <summary>
    ''' Next matcode1 within material category cat as MAX+1, or 1 when the category has none;
    ''' Convert.ToInt32 turns the scalar into an Integer before the addition.
    ''' </summary>
    Public Function Icode(ByVal cat As String) As Integer
        Conn_Status()
        Dim ncode As Integer
        cmd = New OdbcCommand("Select max(matcode1) from rawmaster where matcode = ?", conn)
        AddTextParam(cat)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            ncode = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ncode = 1
        End If
        Icode = ncode
        conn.Close()
    End Function
    ''' <summary>
    ''' Next donarid from DonarInf: MAX+1, or 1 on an empty table.
    ''' </summary>
    Public Function Dcode() As Integer
        Conn_Status()
        Dim id As Integer
        cmd = New OdbcCommand("Select max(donarid) from DonarInf", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            id = Convert.ToInt32(cmd.ExecuteScalar()) + 1
        Else
            id = 1
        End If
        Dcode = id
        conn.Close()
    End Function
    ''' <summary>
    ''' Same numbering as Dcode, but over the donarid column of Bdonation.
    ''' </summary>
    Public Function NewDcode() As Integer
        Conn_Status()
        Dim id As Integer
        cmd = New OdbcCommand("Select max(donarid) from Bdonation", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            id = Convert.ToInt32(cmd.ExecuteScalar()) + 1
        Else
            id = 1
        End If
        NewDcode = id
        conn.Close()
    End Function
    ''' <summary>
    ''' Next ycode among DonarInf rows whose rdate lies in the inclusive range sdt to edt, so
    ''' numbering starts again at 1 for a range that has no rows yet.
    ''' </summary>
    Public Function DYcode(ByVal sdt As Date, ByVal edt As Date) As Integer
        Dim ycd As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select max(ycode) from DonarInf where rdate >= '" & sdt & "' and rdate <= '" & edt & "'", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            ycd = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ycd = 1
        End If
        DYcode = ycd
        conn.Close()
    End Function
    ''' <summary>
    ''' Next bag number among Bdonation rows dated inside the inclusive range, or 1 when the range
    ''' is empty.
    ''' </summary>
    Public Function NewDYcode(ByVal sdt As Date, ByVal edt As Date) As Integer
        Dim ycd As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select max(bagno) from Bdonation where tdate >= '" & sdt & "' and tdate <= '" & edt & "'", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            ycd = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ycd = 1
        End If
        NewDYcode = ycd
        conn.Close()
    End Function
    ''' <summary>
    ''' Splits bag numbers into two series at 8000. dtype "Camp" (exact match) looks only at bagno
    ''' up to 8000; any other dtype looks at bagno above it. A camp maximum of 120 gives 121 and a
    ''' non-camp maximum of 8040 gives 8041. An empty range returns 8001 for both series.
    ''' </summary>
    Public Function NewDYcode(ByVal sdt As Date, ByVal edt As Date, ByVal dtype As String) As Integer
        Dim ycd As Integer
        Conn_Status()
        If dtype = "Camp" Then
            cmd = New OdbcCommand("Select max(bagno) from Bdonation where bagno <= " & 8000 & " and (tdate >= '" & sdt & "' and tdate <= '" & edt & "')", conn)
        Else
            cmd = New OdbcCommand("Select max(bagno) from Bdonation where bagno > " & 8000 & " and (tdate >= '" & sdt & "' and tdate <= '" & edt & "')", conn)
        End If
        If Not IsDBNull(cmd.ExecuteScalar) Then
            ycd = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ycd = 8001
        End If
        NewDYcode = ycd
        conn.Close()
    End Function
    ''' <summary>
    ''' Next patient id from PatientInf: MAX(Pid)+1, or 1 when the table is empty.
    ''' </summary>
    Public Function Pid() As Integer
        Conn_Status()
        Dim id As Integer
        cmd = New OdbcCommand("Select max(Pid) from PatientInf", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            id = Convert.ToInt32(cmd.ExecuteScalar()) + 1
        Else
            id = 1
        End If
        Pid = id
        conn.Close()
    End Function
    ''' <summary>
    ''' Next ycode among PatientInf rows registered in the inclusive date range, starting at 1 for
    ''' an empty range.
    ''' </summary>
    Public Function PYcode(ByVal sdt As Date, ByVal edt As Date) As Integer
        Dim ycd As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select max(ycode) from PatientInf where rdate >= '" & sdt & "' and rdate <= '" & edt & "'", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            ycd = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ycd = 1
        End If
        PYcode = ycd
        conn.Close()
    End Function
    ''' <summary>
    ''' Next request number from Brequest: MAX+1, or 1 when the table is empty.
    ''' </summary>
    Public Function ReqNo() As Integer
        Conn_Status()
        Dim nid As Integer
        cmd = New OdbcCommand("Select max(reqno) from Brequest", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            nid = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            nid = 1
        End If
        ReqNo = nid
        conn.Close()
    End Function
    ''' <summary>
    ''' Latest stock figure for component cnm and batch bnm on or before tdt. Rows are ordered by Id
    ''' descending and TOP 1 keeps the highest Id, so among rows dated up to tdt the most recently
    ''' inserted one wins, even over a row with a later date. Both text values go through LIKE. A
    ''' NULL stock gives 0 and no matching row gives Nothing.
    ''' </summary>
    Public Function CompStock(ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String, ByVal bg As String) As Object
        Conn_Status()

        cmd = New OdbcCommand("Select top 1 stock from BlRcomp where (comptype like ? and batchno like ?) and tdate <= '" & tdt & "' order by Id desc", conn)
        AddTextParam(cnm)
        AddTextParam(bnm)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            CompStock = cmd.ExecuteScalar
        Else
            CompStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Counts bags of component cnm whose bgroup matches bnm, whose bstock is not 0 and whose
    ''' septed flag is 1. COUNT returns a number even when nothing matches, so that case gives 0.
    ''' </summary>
    Public Function BloodStock(ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String, ByVal bg As String) As Object
        Conn_Status()

        cmd = New OdbcCommand("Select count(bagno) as a1 from BlRcomp where (comptype like ? and bgroup like ? and bstock <> " & 0 & " and septed = " & 1 & ")", conn)
        AddTextParam(cnm)
        AddTextParam(bnm)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            BloodStock = cmd.ExecuteScalar
        Else
            BloodStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Like CompStock but filtered by blood group bg instead of batch: the stock value on the
    ''' highest-Id row dated on or before tdt.
    ''' </summary>
    Public Function CurStock(ByVal cnm As String, ByVal tdt As Date, ByVal bg As String) As Object
        Conn_Status()
        cmd = New OdbcCommand("Select top 1 stock from BlRcomp where (comptype like ? and bgroup like ?) and tdate <= '" & tdt & "' order by Id desc", conn)
        AddTextParam(cnm)
        AddTextParam(bg)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            CurStock = cmd.ExecuteScalar
        Else
            CurStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Expiry date of the latest received row (rqty above 0) for the component and batch, dated on
    ''' or before tdt. A NULL date leaves the function at its default, and a missing row assigns
    ''' Nothing, so both cases return Date.MinValue.
    ''' </summary>
    Public Function ExpDate(ByVal cnm As String, ByVal bno As String, ByVal tdt As Date) As Date
        Conn_Status()
        cmd = New OdbcCommand("Select edate from BlRcomp where (comptype like ? and batchno like ? and rqty > " & 0 & ") and tdate <= '" & tdt & "' order by Id desc", conn)
        AddTextParam(cnm)
        AddTextParam(bno)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            ExpDate = cmd.ExecuteScalar
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Blood group of the latest received row for the component and batch; the result is Nothing
    ''' when the value is NULL or no row exists.
    ''' </summary>
    Public Function BlGroup(ByVal cnm As String, ByVal bno As String) As String
        Conn_Status()
        cmd = New OdbcCommand("Select bgroup from BlRcomp where (comptype like ? and batchno like ? and rqty > " & 0 & ") order by Id desc", conn)
        AddTextParam(cnm)
        AddTextParam(bno)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            BlGroup = cmd.ExecuteScalar
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Rate for component cm and bag type bnm, returned exactly as ExecuteScalar gives it: DBNull
    ''' for a NULL rate and Nothing when no rate row exists.
    ''' </summary>
    Public Function BlRate(ByVal cm As String, ByVal bnm As String) As Object
        Conn_Status()
        cmd = New OdbcCommand("Select rate from BlRate where (ctype like ? and btype like ?)", conn)
        AddTextParam(cm)
        AddTextParam(bnm)
        BlRate = cmd.ExecuteScalar
        conn.Close()
    End Function
    ''' <summary>
    ''' Next bill number among BlIssue rows with idate in the inclusive range, or 1 when there are
    ''' none.
    ''' </summary>
    Public Function BillNo(ByVal sd1 As Date, ByVal sd2 As Date) As Object
        Conn_Status()
        cmd = New OdbcCommand("Select max(billno) from BlIssue where idate >= '" & sd1 & "' and idate <= '" & sd2 & "' ", conn)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            BillNo = cmd.ExecuteScalar + 1
        Else
            BillNo = 1
        End If
        conn.Close()

    End Function
    ''' <summary>
    ''' Next sample number among BlSample rows dated in the inclusive range, or 1 when there are
    ''' none.
    ''' </summary>
    Public Function SampleNo(ByVal sd1 As Date, ByVal sd2 As Date) As Object
        Conn_Status()
        cmd = New OdbcCommand("Select max(sid) from BlSample where tdate >= '" & sd1 & "' and tdate <= '" & sd2 & "' ", conn)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            SampleNo = cmd.ExecuteScalar + 1
        Else
            SampleNo = 1
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Adds to cmb each batch of component cnm, bag type bnm and exact group bg whose CBatchStock
    ''' as of tdt is above zero. The box is not cleared here, so the compatibility overload can
    ''' append several groups in turn. A batch number that appears on several rows is checked and
    ''' added once per row.
    ''' </summary>
    Public Sub BatchAdd(ByVal cmb As ComboBox, ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String, ByVal bg As String)
        Dim stock As Integer
        Conn_Status()

        ' comptype and btype use LIKE while bgroup uses equality, so wildcard characters in bg are
        ' taken literally.
        cmd = New OdbcCommand("Select batchno from BlRcomp where (comptype like ? and btype like ? and bgroup = ?)", conn)
        AddTextParam(cnm)
        AddTextParam(bnm)
        AddTextParam(bg)
        dr = cmd.ExecuteReader
        ' CBatchStock closes the shared connection, which ends an open reader, so the batch
        ' numbers are read first.
        Dim batches As New List(Of Object)
        While dr.Read
            batches.Add(dr.Item("batchno"))
        End While
        dr.Close()
        For Each batch As Object In batches
            stock = CBatchStock(cnm, tdt, batch)
            If stock > 0 Then
                With cmb
                    .Items.Add(batch)
                End With
            End If
        Next
        ' When any batch was checked, CBatchStock has already closed conn and closing again does
        ' nothing; with no batches, this closes the connection the query used.
        conn.Close()
    End Sub
    ''' <summary>
    ''' Same as the five-argument form without the blood-group filter: component and bag type select
    ''' the batches, and positive stock decides which are added.
    ''' </summary>
    Public Sub BatchAdd(ByVal cmb As ComboBox, ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String)
        Dim stock As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select batchno from BlRcomp where (comptype like ? and btype like ?)", conn)
        AddTextParam(cnm)
        AddTextParam(bnm)
        dr = cmd.ExecuteReader
        ' CBatchStock closes the shared connection, which ends an open reader, so the batch
        ' numbers are read first.
        Dim batches As New List(Of Object)
        While dr.Read
            batches.Add(dr.Item("batchno"))
        End While
        dr.Close()
        For Each batch As Object In batches
            stock = CBatchStock(cnm, tdt, batch)
            If stock > 0 Then
                With cmb
                    .Items.Add(batch)
                End With
            End If
        Next
        conn.Close()
    End Sub
    ''' <summary>
    ''' Forwards only the eight exact group strings; any other bg adds nothing. The group string
    ''' lands in the bnm argument of the four-argument overload, which matches it against the btype
    ''' column.
    ''' </summary>
    Public Sub BatchAdd(ByVal cmb As ComboBox, ByVal comtype As String, ByVal bg As String, ByVal idt As Date)
        If bg = "A +ve" Then
            BatchAdd(cmb, comtype, idt, "A +ve")
        ElseIf bg = "A -ve" Then
            BatchAdd(cmb, comtype, idt, "A -ve")
        ElseIf bg = "B +ve" Then
            BatchAdd(cmb, comtype, idt, "B +ve")
        ElseIf bg = "B -ve" Then
            BatchAdd(cmb, comtype, idt, "B -ve")
        ElseIf bg = "O +ve" Then
            BatchAdd(cmb, comtype, idt, "O +ve")
        ElseIf bg = "O -ve" Then
            BatchAdd(cmb, comtype, idt, "O -ve")
        ElseIf bg = "AB +ve" Then
            BatchAdd(cmb, comtype, idt, "AB +ve")
        ElseIf bg = "AB -ve" Then
            BatchAdd(cmb, comtype, idt, "AB -ve")
        End If
    End Sub
    ''' <summary>
    ''' Colors the MDI client area, the control an MDI parent form hosts its child windows in, and
    ''' stops at the first one found. A form without that control is left unchanged.
    ''' </summary>
    Public Sub bgColor(ByVal frm As Form, ByVal Fclr As Color)
        For Each ctl As Control In frm.Controls
            If TypeOf ctl Is MdiClient Then
                ctl.BackColor = Fclr
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' For a requested group bg, appends batches from each donor group listed in its branch by
    ''' calling the five-argument overload once per group. A +ve draws on A +ve, A -ve, O +ve and O
    ''' -ve; AB +ve on all eight; O -ve on O -ve alone. Each call filters on one exact bgroup, so
    ''' the groups do not overlap, and items appear in call order. cmb is not cleared here.
    ''' </summary>
    Public Sub BatchAdd(ByVal cmb As ComboBox, ByVal comtype As String, ByVal bg As String, ByVal idt As Date, ByVal bgtype As String)
        If bg = "A +ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "A +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "A -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
        ElseIf bg = "A -ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "A -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
        ElseIf bg = "B +ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "B +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "B -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
        ElseIf bg = "B -ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "B -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
        ElseIf bg = "O +ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "O +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
        ElseIf bg = "O -ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
        ElseIf bg = "AB +ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "A +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "A -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "B +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "B -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "AB +ve")
            BatchAdd(cmb, comtype, idt, bgtype, "AB -ve")
        ElseIf bg = "AB -ve" Then
            BatchAdd(cmb, comtype, idt, bgtype, "A -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "B -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "O -ve")
            BatchAdd(cmb, comtype, idt, bgtype, "AB -ve")
        End If
    End Sub
    ''' <summary>
    ''' Stock of one batch as of tdt: bstock from the highest-Id row for component cnm and batch bno
    ''' dated on or before tdt, with NULL turned into 0. The Val test then replaces any value Val
    ''' reads as zero, such as the text "0", with the number 0, which BatchAdd compares against
    ''' zero.
    ''' </summary>
    Public Function CBatchStock(ByVal cnm As String, ByVal tdt As Date, ByVal bno As String) As Object
        Conn_Status()

        cmd = New OdbcCommand("Select top 1 bstock from BlRcomp where (comptype like ? and batchno like ?) and tdate <= '" & tdt & "' order by Id desc", conn)
        AddTextParam(cnm)
        AddTextParam(bno)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            CBatchStock = cmd.ExecuteScalar
        Else
            CBatchStock = 0
        End If
        If Val(CBatchStock) = 0 Then
            CBatchStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Like CBatchStock but matches bno against the btype column and returns the stock column; NULL
    ''' gives 0 and no row gives Nothing.
    ''' </summary>
    Public Function CBagStock(ByVal cnm As String, ByVal tdt As Date, ByVal bno As String) As Object
        Conn_Status()
        cmd = New OdbcCommand("Select top 1 stock from BlRcomp where (comptype like ? and btype like ?) and tdate <= '" & tdt & "' order by Id desc", conn)
        AddTextParam(cnm)
        AddTextParam(bno)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            CBagStock = cmd.ExecuteScalar
        Else
            CBagStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Company name from the first row of company; Nothing when the table is empty.
    ''' </summary>
    Public Function CompanyName()
        Conn_Status()
        cmd = New OdbcCommand("Select cname from company", conn)
        CompanyName = cmd.ExecuteScalar
        conn.Close()
    End Function
    ''' <summary>
    ''' True when no Bdonation row dated in the inclusive range already uses bag number bn. COUNT
    ''' always yields a value, so ct is 0 or more.
    ''' </summary>
    Public Function BgNo(ByVal bn As String, ByVal sdt As Date, ByVal edt As Date) As Boolean
        Conn_Status()
        Dim ct As Integer
        cmd = New OdbcCommand("Select count(Bagno) as a1 from Bdonation where Bagno = ? and (tdate >= '" & sdt & "' and tdate <= '" & edt & "')", conn)
        AddTextParam(bn)
        ct = cmd.ExecuteScalar
        If ct = 0 Then
            BgNo = True
        Else
            BgNo = False
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Rebuilds the MasterReg report table for registrations with rdate between sdt and edt. It
    ''' empties the table, copies one row per registration with a positive bag number from donarReg,
    ''' then runs join updates keyed on bagno in a fixed order. Later updates overwrite columns set
    ''' by earlier ones, so the order shapes the result: other-issue names replace patient names,
    ''' discards replace both names and issue dates, and bno keeps the bill number of the last
    ''' component type updated, so WB wins over FFP.
    ''' </summary>
    Public Sub MasterReg(ByVal sdt As Date, ByVal edt As Date)
        Conn_Status()
        ' MasterReg is a scratch table, so two rebuilds running at the same time would mix their
        ' rows.
        cmd = New OdbcCommand("Delete from MasterReg", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("Insert into MasterReg (bagno,tdate,ttime,stockno,dname,dadd,age,gender,qty,btype,dmobno,bgroup,ctdate) select bagno,rdate,ttime,segno,dname,taddress,age,gender,bqty,bdonation.bagtype,mobno,bdonation.bgroup,bdonation.tdate from donarReg where (bagno > " & 0 & " and rdate >= '" & sdt & "' and rdate <= '" & edt & "') order by bagno", conn)
        cmd.ExecuteNonQuery()
        ' Test results are copied only for bags whose BlTest row has tested set to 1.
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlTest ON masterreg.bagno = BlTest.bagno SET  masterreg.vdrl = BlTest.vdrl, masterreg.hbsag = BlTest.hbsag, MasterReg.hcv = BlTest.hcv, masterreg.hiv = BlTest.hiv, masterreg.mp = BlTest.mpv, masterreg.anti = BlTest.anti, masterreg.remark = BlTest.remark, masterreg.moff = BlTest.moff WHERE (masterreg.bagno=BlTest.bagno and blTest.tested = " & 1 & ")", conn)
        cmd.ExecuteNonQuery()
        ' Received quantity and expiry date per component type, one update for each type.
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.ffp = BlRcomp.rqty, masterreg.ffpedate = BlRcomp.edate  WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'FFP' and mode like 'Received'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.pcv = BlRcomp.rqty, masterreg.pcvedate = BlRcomp.edate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'PCV' and mode like 'Received'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.rdp = BlRcomp.rqty, masterreg.rdpedate = BlRcomp.edate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'RDP' and mode like 'Received'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.sdp = BlRcomp.rqty, masterreg.sdpedate = BlRcomp.edate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'SDP' and mode like 'Received'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.wb = BlRcomp.rqty, masterreg.wbedate = BlRcomp.edate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'WB' and mode like 'Received'))", conn)
        cmd.ExecuteNonQuery()
        ' Issue date and bill number per component type; all five updates write the same bno
        ' column.
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.ffpidate = BlRcomp.tdate, masterreg.bno = BlRcomp.billno WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'FFP' and mode like 'Issued'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.pcvidate = BlRcomp.tdate, masterreg.bno = BlRcomp.billno WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'PCV' and mode like 'Issued'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.rdpidate = BlRcomp.tdate, masterreg.bno = BlRcomp.billno WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'RDP' and mode like 'Issued'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.sdpidate = BlRcomp.tdate, masterreg.bno = BlRcomp.billno WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'SDP' and mode like 'Issued'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.wbidate = BlRcomp.tdate, masterreg.bno = BlRcomp.billno WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'WB' and mode like 'Issued'))", conn)
        cmd.ExecuteNonQuery()
        ' Patient name, age and pbgroup value for issues to patients, one update per component
        ' type.
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN PatIssueQue ON masterreg.bagno = PatIssueQue.bagno SET masterreg.ffpname = PatIssueQue.pname, masterreg.ffpage = PatIssueQue.page, masterreg.ffpgender = PatIssueQue.pbgroup WHERE (masterreg.bagno=PatIssueQue.bagno and (PatIssueQue.comptype like 'FFP'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN PatIssueQue ON masterreg.bagno = PatIssueQue.bagno SET masterreg.pcvname = PatIssueQue.pname, masterreg.pcvage = PatIssueQue.page, masterreg.pcvgender = PatIssueQue.pbgroup WHERE (masterreg.bagno=PatIssueQue.bagno and (PatIssueQue.comptype like 'PCV'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN PatIssueQue ON masterreg.bagno = PatIssueQue.bagno SET masterreg.rdpname = PatIssueQue.pname, masterreg.rdpage = PatIssueQue.page, masterreg.rdpgender = PatIssueQue.pbgroup WHERE (masterreg.bagno=PatIssueQue.bagno and (PatIssueQue.comptype like 'RDP'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN PatIssueQue ON masterreg.bagno = PatIssueQue.bagno SET masterreg.sdpname = PatIssueQue.pname, masterreg.sdpage = PatIssueQue.page, masterreg.sdpgender = PatIssueQue.pbgroup WHERE (masterreg.bagno=PatIssueQue.bagno and (PatIssueQue.comptype like 'SDP'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN PatIssueQue ON masterreg.bagno = PatIssueQue.bagno SET masterreg.wbname = PatIssueQue.pname, masterreg.wbage = PatIssueQue.page, masterreg.wbgender = PatIssueQue.pbgroup WHERE (masterreg.bagno=PatIssueQue.bagno and (PatIssueQue.comptype like 'WB'))", conn)
        cmd.ExecuteNonQuery()
        ' Names for issues recorded in OthIssueQue. These run after the patient updates, so they
        ' replace a patient name for the same bag and component.
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN OthIssueQue ON masterreg.bagno = OthIssueQue.bagno SET masterreg.ffpname = OthIssueQue.a1 WHERE (masterreg.bagno=OthIssueQue.bagno and (OthIssueQue.comptype like 'FFP'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN OthIssueQue ON masterreg.bagno = OthIssueQue.bagno SET masterreg.pcvname = OthIssueQue.a1 WHERE (masterreg.bagno=OthIssueQue.bagno and (OthIssueQue.comptype like 'PCV'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN OthIssueQue ON masterreg.bagno = OthIssueQue.bagno SET masterreg.rdpname = OthIssueQue.a1 WHERE (masterreg.bagno=OthIssueQue.bagno and (OthIssueQue.comptype like 'RDP'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN OthIssueQue ON masterreg.bagno = OthIssueQue.bagno SET masterreg.sdpname = OthIssueQue.a1 WHERE (masterreg.bagno=OthIssueQue.bagno and (OthIssueQue.comptype like 'SDP'))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN OthIssueQue ON masterreg.bagno = OthIssueQue.bagno SET masterreg.wbname = OthIssueQue.a1 WHERE (masterreg.bagno=OthIssueQue.bagno and (OthIssueQue.comptype like 'WB'))", conn)
        cmd.ExecuteNonQuery()
        ' Components flagged disted = 1 get the name Discarded and their discard date as issue
        ' date. Because these updates run last, they overwrite any issue details written above.
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.ffpname = 'Discarded', masterreg.ffpidate = BlRcomp.ddate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'FFP' and disted = " & 1 & "))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.pcvname = 'Discarded', masterreg.pcvidate = BlRcomp.ddate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'PCV' and disted = " & 1 & "))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.rdpname = 'Discarded', masterreg.rdpidate = BlRcomp.ddate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'RDP' and disted = " & 1 & "))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.sdpname = 'Discarded', masterreg.sdpidate = BlRcomp.ddate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'SDP' and disted = " & 1 & "))", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE masterreg INNER JOIN BlRcomp ON masterreg.bagno = Blrcomp.bagno SET masterreg.wbname = 'Discarded', masterreg.wbidate = BlRcomp.ddate WHERE (masterreg.bagno=BlRcomp.bagno and (BlrComp.comptype like 'WB' and disted = " & 1 & "))", conn)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Refreshes the balance tables for the component stock report up to edt. Six OdbcNonQuery
    ''' calls empty the tables, each opening and closing conn, and Conn_Status reopens it
    ''' afterwards. bg WB, PCV, FFP or RDP refills only that component's table; any other value,
    ''' including SDP and CRYO, refills all six. LAST_VALUE with only ORDER BY uses the default
    ''' window, which ends at the current row's peers, so each row gets the bstock of the last row
    ''' sharing its tdate.
    ''' </summary>
    Public Sub CompStockAvail(ByVal edt As Date, ByVal bg As String)

        OdbcNonQuery("delete from wbBal")
        OdbcNonQuery("delete from pcvBal")
        OdbcNonQuery("delete from ffpBal")
        OdbcNonQuery("delete from rdpBal")
        OdbcNonQuery("delete from sdpBal")
        OdbcNonQuery("delete from cryoBal")
        Conn_Status()
        Dim unt As String
        If bg = "WB" Then
            unt = "WB"
        ElseIf bg = "PCV" Then
            unt = "PCV"
        ElseIf bg = "FFP" Then
            unt = "FFP"
        ElseIf bg = "RDP" Then
            unt = "RDP"
        Else
            unt = "All"
        End If

        If unt = "All" Then
            cmd = New OdbcCommand("Insert into wbbal (bgroup,tdate,cdate,edate,wb,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'WB' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into pcvbal (bgroup,tdate,cdate,edate,pcv,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'PCV' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into ffpbal (bgroup,tdate,cdate,edate,ffp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'FFP' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into rdpbal (bgroup,tdate,cdate,edate,rdp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'RDP' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into sdpbal (bgroup,tdate,cdate,edate,sdp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'SDP' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into cryobal (bgroup,tdate,cdate,edate,cryo,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'CRYO' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
        Else
            ' The table and column names are built from unt, so FFP gives table FFPbal with column
            ' FFP. The component text and edt are bound, in that order, to the two ? markers.
            cmd = New OdbcCommand("Insert into " & unt & "bal (bgroup,tdate,cdate,edate," & unt & ",bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like ? and (tdate <= ?)) order by tdate", conn)
            AddTextParam(unt)
            cmd.Parameters.AddWithValue("?", edt)
            cmd.ExecuteNonQuery()
        End If
        conn.Close()
    End Sub
    ''' <summary>
    ''' Same refresh as CompStockAvail but filtered by blood group letter. A, B, AB or O selects
    ''' both the +ve and -ve variants, so bg "B" keeps rows whose bgroup is 'B +ve' or 'B -ve'. Any
    ''' other bg loads every group into all six component tables.
    ''' </summary>
    Public Sub BlStockAvail(ByVal edt As Date, ByVal bg As String)
        OdbcNonQuery("delete from wbBal")
        OdbcNonQuery("delete from pcvBal")
        OdbcNonQuery("delete from ffpBal")
        OdbcNonQuery("delete from rdpBal")
        OdbcNonQuery("delete from sdpBal")
        OdbcNonQuery("delete from cryoBal")
        Conn_Status()
        Dim unt As String
        Dim gr As String
        If bg = "A" Then
            unt = "A +ve"
            gr = "A -ve"
        ElseIf bg = "B" Then
            unt = "B +ve"
            gr = "B -ve"
        ElseIf bg = "AB" Then
            unt = "AB +ve"
            gr = "AB -ve"
        ElseIf bg = "O" Then
            unt = "O +ve"
            gr = "O -ve"
        Else
            unt = "All"
        End If
        If unt = "All" Then
            cmd = New OdbcCommand("Insert into wbbal (bgroup,tdate,cdate,edate,wb,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'WB' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into pcvbal (bgroup,tdate,cdate,edate,pcv,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'PCV' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into ffpbal (bgroup,tdate,cdate,edate,ffp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'FFP' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into rdpbal (bgroup,tdate,cdate,edate,rdp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'RDP' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into sdpbal (bgroup,tdate,cdate,edate,sdp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'SDP' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into cryobal (bgroup,tdate,cdate,edate,cryo,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'CRYO' and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
        Else
            cmd = New OdbcCommand("Insert into wbbal (bgroup,tdate,cdate,edate,wb,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'WB' and (bgroup = '" & unt & "' or bgroup = '" & gr & "') and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into pcvbal (bgroup,tdate,cdate,edate,pcv,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'PCV' and (bgroup = '" & unt & "' or bgroup = '" & gr & "') and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into ffpbal (bgroup,tdate,cdate,edate,ffp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'FFP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "') and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into rdpbal (bgroup,tdate,cdate,edate,rdp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'RDP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "') and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into sdpbal (bgroup,tdate,cdate,edate,sdp,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'SDP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "') and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into cryobal (bgroup,tdate,cdate,edate,cryo,bstock,btype) SELECT bgroup,tdate,ctdate,edate,bagno,LAST_VALUE(bstock) OVER (ORDER BY tdate) Bstock, btype FROM Blrcomp where (comptype like 'CRYO' and (bgroup = '" & unt & "' or bgroup = '" & gr & "') and (tdate <= '" & edt & "')) order by tdate", conn)
            cmd.ExecuteNonQuery()
        End If
        conn.Close()
    End Sub
    ''' <summary>
    ''' Empties the six balance tables on one open connection and reloads them from UntestedReg,
    ''' storing bag type, group and bag number for each component type.
    ''' </summary>
    Public Sub UntestBag(ByVal sdt As Date, ByVal edt As Date)

        Conn_Status()
        cmd = New OdbcCommand("delete from wbBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("delete from pcvBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("delete from ffpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("delete from rdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("delete from sdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("delete from cryoBal", conn)
        cmd.ExecuteNonQuery()
        Dim unt As String
        Dim gr As String
        If unt = "A" Then
            unt = "A +ve"
            gr = "A -ve"
        ElseIf unt = "B" Then
            unt = "B +ve"
            gr = "B -ve"
        ElseIf unt = "AB" Then
            unt = "AB +ve"
            gr = "AB -ve"
        ElseIf unt = "O" Then
            unt = "O +ve"
            gr = "O -ve"
        Else
            unt = "All"
        End If
        If unt = "All" Then
            cmd = New OdbcCommand("Insert into wbbal (btype,bgroup,wb) select btype,bgroup,bagno from UntestedReg where comptype like 'WB' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into pcvbal (btype,bgroup,pcv) select btype,bgroup,bagno from UntestedReg where comptype like 'PCV' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into ffpbal (btype,bgroup,ffp) select btype,bgroup,bagno from UntestedReg where comptype like 'FFP'  order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into rdpbal (btype,bgroup,rdp) select btype,bgroup,bagno from UntestedReg where comptype like 'RDP' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into sdpbal (btype,bgroup,sdp) select btype,bgroup,bagno from UntestedReg where comptype like 'SDP' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into cryobal (btype,bgroup,cryo) select btype,bgroup,bagno from UntestedReg where comptype like 'CRYO' order by bagno", conn)
            cmd.ExecuteNonQuery()
        Else
            cmd = New OdbcCommand("Insert into wbbal (btype,bgroup,wb) select btype,bgroup,bagno from UntestedReg where comptype like 'WB' and (bgroup like '" & unt & "' or bgroup like '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into pcvbal (btype,bgroup,pcv) select btype,bgroup,bagno from UntestedReg where comptype like 'PCV' and (bgroup like '" & unt & "' or bgroup like '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into ffpbal (btype,bgroup,ffp) select btype,bgroup,bagno from UntestedReg where comptype like 'FFP' and (bgroup like '" & unt & "' or bgroup like '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into rdpbal (btype,bgroup,rdp) select btype,bgroup,bagno from UntestedReg where comptype like 'RDP' and (bgroup like '" & unt & "' or bgroup like '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into pcvbal (btype,bgroup,pcv) select btype,bgroup,bagno from UntestedReg where comptype like 'SDP' and (bgroup like '" & unt & "' or bgroup like '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New OdbcCommand("Insert into cryobal (btype,bgroup,cryo) select btype,bgroup,bagno from UntestedReg where comptype like 'CRYO' and (bgroup like '" & unt & "' or bgroup like '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
        End If
        conn.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds cprereg with one row per bag, using rows whose sept flag is true and whose ctdate
    ''' lies in the range. GROUP BY bagno with first() takes one value per column from each group.
    ''' The join updates that follow add received quantity and expiry per component type, then issue
    ''' dates, matched on bagno.
    ''' </summary>
    Public Sub CompPreReg1(ByVal sdt As Date, ByVal edt As Date)
        Conn_Status()
        cmd = New OdbcCommand("delete from cprereg ", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("INSERT INTO cprereg ( tdate, bagno, batchno, bgroup, ttime, qty,tname ,mo,etime) SELECT first(BlRcomp.ctdate), first(BlRcomp.bagno), first(bdonation.segno), first(BlrComp.bgroup), first(BlRcomp.stime), first(bdonation.bqty), first(BlRcomp.tname), first(BlRcomp.moff), first(BlRcomp.etime) FROM(DonarComp1) where (Blrcomp.sept = " & True & ") and (BlRcomp.ctdate >= '" & sdt & "' and BlRcomp.ctdate <= '" & edt & "') GROUP BY BlRComp.bagno", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET  cprereg.wwb = BlrComp.rqty, cprereg.wedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype like 'WB' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.wpcv = BlrComp.rqty, cprereg.pedt = BlrComp.edate, cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype like 'PCV' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.wffp = BlrComp.rqty, cprereg.fedt = BlrComp.edate, cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype like 'FFP' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.wrdp = BlrComp.rqty, cprereg.redt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype like 'RDP' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()

        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.wsdp = BlrComp.rqty, cprereg.sedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype like 'SDP' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.wcry = BlrComp.rqty, cprereg.cedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype like 'CRYO' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.widt = BlrComp.tdate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype like 'WB' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.pidt = BlrComp.tdate WHERE BlRComp.Comptype like 'PCV' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.fidt = BlrComp.tdate WHERE BlRComp.Comptype like 'FFP' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.ridt = BlrComp.tdate WHERE BlRComp.Comptype like 'RDP' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno SET cprereg.sidt = BlrComp.tdate WHERE BlRComp.Comptype like 'SDP' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds cprereg from BlRcomp rows with sept = 1 and mode Received whose ctdate lies in the
    ''' range, one row per received component, so a bag with three components gets three rows. The
    ''' updates use the UPDATE ... SET ... FROM form of SQL Server and match on bagno, so each of
    ''' those rows receives the quantities, expiry dates and issue dates found for its bag.
    ''' </summary>
    Public Sub CompPreReg(ByVal sdt As Date, ByVal edt As Date)
        Conn_Status()
        cmd = New OdbcCommand("delete from cprereg ", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("INSERT INTO cprereg ( tdate, bagno, batchno, bgroup, ttime, qty,tname ,mo,etime) SELECT BlRcomp.ctdate, BlRcomp.bagno, BlrComp.batchno, BlrComp.bgroup, BlRcomp.ttime, Blrcomp.units, BlRcomp.tname, BlRcomp.moff, BlRcomp.etime FROM Blrcomp where (Blrcomp.sept = " & 1 & " and Blrcomp.mode like 'Received') and (BlRcomp.ctdate >= '" & sdt & "' and BlRcomp.ctdate <= '" & edt & "')", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET  cprereg.wwb = BlrComp.rqty, cprereg.wedt = BlrComp.edate , cprereg.sept = BlRcomp.sept from Blrcomp INNER JOIN Cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'WB' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.wpcv = BlrComp.rqty, cprereg.pedt = BlrComp.edate, cprereg.sept = BlRcomp.sept from Blrcomp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'PCV' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.wffp = BlrComp.rqty, cprereg.fedt = BlrComp.edate, cprereg.sept = BlRcomp.sept from Blrcomp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'FFP' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.wrdp = BlrComp.rqty, cprereg.redt = BlrComp.edate , cprereg.sept = BlRcomp.sept from BlrComp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'RDP' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.wsdp = BlrComp.rqty, cprereg.sedt = BlrComp.edate , cprereg.sept = BlRcomp.sept from BlrComp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'SDP' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.wcry = BlrComp.rqty, cprereg.cedt = BlrComp.edate , cprereg.sept = BlRcomp.sept from BlrComp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'CRYO' and BlrComp.mode like 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.widt = BlrComp.tdate , cprereg.sept = BlRcomp.sept from BlrComp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'WB' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.pidt = BlrComp.tdate from BlrComp  INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'PCV' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.fidt = BlrComp.tdate from BlrComp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'FFP' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.ridt = BlrComp.tdate from BlrComp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'RDP' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New OdbcCommand("UPDATE cprereg SET cprereg.sidt = BlrComp.tdate from Blrcomp INNER JOIN cprereg ON cprereg.bagno=BlrComp.bagno  WHERE BlRComp.Comptype like 'SDP' and mode like 'Issued'", conn)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Guardian name. Category "02" reads the customer table by cCustid; any other category reads
    ''' shmaster by Custid. cod is also bound as the category parameter. NULL gives "-" and no row
    ''' gives Nothing.
    ''' </summary>
    Public Function GardianName(ByVal custno As Integer, ByVal cod As String)
        Conn_Status()
        If cod = "02" Then
            cmd = New OdbcCommand("Select gname from customer where cCustid = " & custno & " and cCatcode = ?", conn)
        Else
            cmd = New OdbcCommand("Select gname from shmaster where Custid = " & custno & " and cCatcode = ?", conn)
        End If
        AddTextParam(cod)

        If Not IsDBNull(cmd.ExecuteScalar()) Then
            GardianName = cmd.ExecuteScalar
        Else
            GardianName = "-"
        End If

        conn.Close()
    End Function
    ''' <summary>
    ''' Next department number as MAX+1, or 1 when dept is empty.
    ''' </summary>
    Public Function DeptNO() As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select max(deptno) from dept ", conn)
        If IsDBNull(cmd.ExecuteScalar) Then
            DeptNO = 1
        Else
            DeptNO = cmd.ExecuteScalar + 1
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Highest cmncode whose csbcode matches the text of csCode. When nothing matches, Nothing
    ''' converts to 0 for the Integer result.
    ''' </summary>
    Public Function cMnCode(ByVal csCode As Integer) As Integer
        Conn_Status()
        cmd = New OdbcCommand("Select top 1 cmncode from Acmaster where csbcode  like '" & csCode & "' order by cmncode desc", conn)
        cMnCode = cmd.ExecuteScalar
        conn.Close()
    End Function
    ''' <summary>
    ''' Fixed-subcode version of BankCodeAdd: lists undeleted accounts whose csbcode is 10101,
    ''' without code 1005.
    ''' </summary>
    Public Sub BankCodeAdd(ByVal cmb As ComboBox)
        Conn_Status()
        cmb.Items.Clear()
        cmd = New OdbcCommand("Select * from acmaster where csbcode like '10101' and deleted = " & False & " order by cmncode", conn)
        dr = cmd.ExecuteReader
        While dr.Read
            With cmb
                If dr.Item("cmncode") <> 1005 Then
                    .Items.Add(dr("cmncode").ToString + " " + dr.Item("cmnname"))
                End If
            End With
        End While
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Inserts one exetrans row. tcd 0 records a credit and other values a debit; within each, mcd
    ''' 0 uses camt or damt and other values use tcamt or tdamt, so tcd 0 with mcd 1 writes tcamt
    ''' and tot1. balance receives the amount in every branch. The seven text values bind in the
    ''' order cCatcode, catname, mode, status, parti, type, chqno.
    ''' </summary>
    Public Sub ExeTrans_Insert(ByVal cod As String, ByVal cid As Integer, ByVal mac As Integer, ByVal camt As Integer, ByVal tdt As Date, ByVal bal As Integer, ByVal md As String, ByVal vn As Integer, ByVal stat As String, ByVal part As String, ByVal type As String, ByVal ctnm As String, ByVal acn As Integer, ByVal brd As Integer, ByVal cnm As String, ByVal mcd As Integer, ByVal chq As String, ByVal tcd As Integer)
        Conn_Status()

        If tcd = 0 Then
            If mcd = 0 Then
                cmd = New OdbcCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,camt,tot1,balance,tdate,mode,vno,status,parti,type,chqno) values (?,?," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', ?," & vn & ",?,?, ?,?)", conn)
            Else
                cmd = New OdbcCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,tcamt,tot1,balance,tdate,mode,vno,status,parti,type,chqno) values (?,?," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', ?," & vn & ",?,?, ?,?)", conn)
            End If
        Else
            If mcd = 0 Then
                cmd = New OdbcCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,damt,tot2,balance,tdate,mode,vno,status,parti,type,chqno) values (?,?," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', ?," & vn & ",?,?, ?,?)", conn)
            Else
                cmd = New OdbcCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,tdamt,tot2,balance,tdate,mode,vno,status,parti,type,chqno) values (?,?," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', ?," & vn & ",?,?, ?,?)", conn)
            End If
        End If
        AddTextParam(cod)
        AddTextParam(ctnm)
        AddTextParam(md)
        AddTextParam(stat)
        AddTextParam(part)
        AddTextParam(type)
        AddTextParam(chq)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Company-table readers: each returns one column from the first row (Nothing on an empty
    ''' table) and closes conn afterwards.
    ''' </summary>
    Public Function CoUserName()
        Conn_Status()
        cmd = New OdbcCommand("Select UserId from Company", conn)
        Dim usid = cmd.ExecuteScalar
        conn.Close()
        Return usid
    End Function
    Public Function CoPassword()
        Conn_Status()
        cmd = New OdbcCommand("Select Pass1 from Company", conn)
        Dim paw = cmd.ExecuteScalar
        conn.Close()
        Return paw
    End Function
    Public Function CoSenderId()
        Conn_Status()
        cmd = New OdbcCommand("Select SenderId from Company", conn)
        Dim nm = cmd.ExecuteScalar
        conn.Close()
        Return nm
    End Function
    Public Function CoName()
        Conn_Status()
        cmd = New OdbcCommand("Select CoName from Company", conn)
        Dim coid = cmd.ExecuteScalar
        conn.Close()
        Return coid
    End Function
    ''' <summary>
    ''' Runs arbitrary SQL and returns the first column of the first row, or Nothing when that value
    ''' is NULL. Closing first turns any leftover state into Closed, so Conn_Status opens a fresh
    ''' session and any reader left over from an earlier call is ended.
    ''' </summary>
    Public Function OdbcScalarQuery(ByVal StrQuery As String)
        conn.Close()
        Conn_Status()
        cmd = New OdbcCommand(StrQuery, conn)
        If Not IsDBNull(cmd.ExecuteScalar()) Then
            OdbcScalarQuery = cmd.ExecuteScalar
        End If
        cmd.Dispose()
        conn.Close()

    End Function
    ''' <summary>
    ''' Returns an open reader that owns the connection: with CommandBehavior.CloseConnection,
    ''' closing the reader closes conn. Another method on this instance called before then would end
    ''' the reader with its own conn.Close(). The reader is also held in dr, where the next method
    ''' that assigns dr replaces the reference.
    ''' </summary>
    Public Function OdbcReaderQuery(ByVal StrQuery As String)
        Conn_Status()
        cmd = New OdbcCommand(StrQuery, conn)
        dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Return dr
    End Function
    ''' <summary>
    ''' Runs a statement that returns no rows, disposes the command and closes conn. As a Function
    ''' with no return statement, it always yields Nothing.
    ''' </summary>
    Public Function OdbcNonQuery(ByVal StrQuery As String)
        Conn_Status()
        cmd = New OdbcCommand(StrQuery, conn)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        conn.Close()
    End Function
    ''' <summary>
    ''' Appends a positional parameter to the current cmd; ODBC ignores the ? name and binds by
    ''' order. A Nothing argument is sent as an empty string instead of NULL, so comparisons against
    ''' it match empty text.
    ''' </summary>
    Private Sub AddTextParam(ByVal value As String)
        cmd.Parameters.AddWithValue("?", If(value, String.Empty))
    End Sub
    ''' <summary>
    ''' Quotes a table or column name with the identifier quote character the ODBC driver reports
    ''' for conn, doubling any embedded quote, so with a double-quote driver Orders becomes
    ''' "Orders". Its callers invoke it after Conn_Status, so conn is open when the driver is asked.
    ''' </summary>
    Private Function QuoteName(ByVal name As String) As String
        Using cb As New OdbcCommandBuilder()
            Return cb.QuoteIdentifier(name, conn)
        End Using
    End Function
End Class
End Namespace
