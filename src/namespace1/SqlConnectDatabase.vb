' Holds one SQL Server connection per instance and builds a mixed set of helpers on it for a
' Windows Forms program. The helpers cover next-number generators (a table's maximum plus one),
' combo-box loaders, weight grading against reference tables, blood-component stock queries,
' report tables rebuilt from scratch, and styling or focus helpers for controls. The constructors
' and SqlConnect overloads store the server and database names and open conn. Many data methods
' then close conn, reopen it through Conn_Status, run their SQL through the shared cmd and dr
' fields, and close conn again. Because those fields are shared, calls must not overlap.
Imports System.Data.SqlClient
Namespace namespace1
Public Class SqlConnectDatabase
    ''' <summary>
    ''' The one connection every data method works on. Each constructor, WebConnect and the
    ''' SqlConnect overloads replace it with a newly opened SqlConnection, and BlConn hands it out
    ''' to callers.
    ''' </summary>
    Friend conn As SqlClient.SqlConnection
    ''' <summary>
    ''' Shared reader slot, overwritten by each row-reading method. SqlReaderQuery returns the
    ''' reader it stores here to its caller while it is still open.
    ''' </summary>
    Dim dr As SqlClient.SqlDataReader
    ''' <summary>
    ''' Shared command slot. Every query method overwrites it, so a method must finish with cmd
    ''' before another helper is called.
    ''' </summary>
    Dim cmd, cmd1 As SqlClient.SqlCommand
    ''' <summary>
    ''' Server and database names kept by the constructors and read again by the SqlConnect
    ''' overloads when they build a new connection string.
    ''' </summary>
    Friend ServerName As String
    Friend DataName As String
    ''' <summary>
    ''' Login pair stored only by the four-argument constructor. SqlConnect(appName) reads it back
    ''' to rebuild the same SQL login later.
    ''' </summary>
    Friend Usname, passw As String

    ''' <summary>
    ''' Replaces conn with a connection to the server named in My.Settings.WebServer. It uses a
    ''' fixed catalog and SQL login with MARS enabled, and opens it at once, so an unreachable
    ''' server throws here rather than at the first query.
    ''' </summary>
    Sub WebConnect()
        Dim connstr As String = "Data Source=" & My.Settings.WebServer & ";Initial Catalog=bb;Persist Security Info=True;User ID=appuser;Password=<password>; MultipleActiveResultSets=true"
        conn = New SqlClient.SqlConnection(connstr)
        conn.Open()
    End Sub

    ''' <summary>
    ''' Opens a Windows-authenticated connection to SevName and DBName during construction. If the
    ''' server or database cannot be reached, New throws the SqlException and no instance is made.
    ''' The names are kept for the SqlConnect overloads.
    ''' </summary>
    Sub New(ByVal SevName As String, ByVal DBName As String)
        ServerName = SevName
        DataName = DBName
        Dim connstr As String
        connstr = "Data Source=" + ServerName + ";Initial Catalog=" + DataName + ";Integrated Security=True"
        conn = New SqlClient.SqlConnection(connstr)
        conn.Open()
    End Sub
    ''' <summary>
    ''' SQL-login form of the constructor. Besides the two names it stores the user and password, so
    ''' SqlConnect(appName) can later rebuild a connection with this same login. The connection is
    ''' opened before New returns.
    ''' </summary>
    Sub New(ByVal SevName As String, ByVal DBName As String, ByVal uId As String, ByVal Paw As String)
        ServerName = SevName
        DataName = DBName
        Usname = uId
        passw = Paw
        Dim connstr As String
        connstr = "Data Source=" + ServerName + ";Initial Catalog=" + DataName + ";Persist Security Info=True;User ID=" + uId + ";Password=" + Paw + ""
        conn = New SqlClient.SqlConnection(connstr)
        conn.Open()
    End Sub
    ''' <summary>
    ''' Opens the existing conn object as it stands. SqlConnection.Open throws if conn is already
    ''' open, and conn must have been created by a constructor or connect method first.
    ''' </summary>
    Sub Connect()
        Dim connstr As String = "Dsn=pats;password='<password>';Persist Security Info = false"
        conn.Open()
    End Sub
    ''' <summary>
    ''' Gives forms the shared connection so they can run their own commands on it. Its state
    ''' depends on the last helper called, since helpers such as GroupName close it before
    ''' returning.
    ''' </summary>
    Property BlConn() As SqlClient.SqlConnection
        Get
            Return conn
        End Get
        Set(ByVal Value As SqlClient.SqlConnection)

        End Set
    End Property
    ''' <summary>
    ''' Builds a new connection for the stored server and database with the given SQL login and
    ''' MultipleActiveResultSets on, opens it and stores it in conn for all later calls.
    ''' </summary>
    Sub SqlConnect(ByVal uid As String, ByVal paw As String)
        Dim connstr As String = "Data Source=" + ServerName + ";Initial Catalog=" + DataName + ";User ID=" + uid + ";Password=" + paw + "; MultipleActiveResultSets=true"
        conn = New SqlClient.SqlConnection(connstr)
        conn.Open()
    End Sub
    ''' <summary>
    ''' Same rebuild with Windows authentication. MultipleActiveResultSets allows more than one open
    ''' reader on conn at a time, which the constructors' connection strings do not request.
    ''' </summary>
    Sub SqlConnect()
        Dim connstr As String = "Data Source=" + ServerName + ";Initial Catalog=" + DataName + ";Integrated Security=True; MultipleActiveResultSets=true"
        conn = New SqlClient.SqlConnection(connstr)
        conn.Open()
    End Sub
    ''' <summary>
    ''' Rebuilds the connection from the login pair the four-argument constructor stored, adding
    ''' MultipleActiveResultSets. On an instance made by the two-argument constructor, that pair was
    ''' never set.
    ''' </summary>
    Sub SqlConnect(ByVal appName As String)
        Dim connstr As String = "Data Source=" + ServerName + ";Initial Catalog=" + DataName + ";Persist Security Info=True;User ID=" + Usname + ";Password=" + passw + "; MultipleActiveResultSets=true"
        conn = New SqlClient.SqlConnection(connstr)
        conn.Open()
    End Sub

    ''' <summary>
    ''' Opens conn only when it is Closed. An Open connection is left alone, and other states such
    ''' as Broken are not changed. Data methods call conn.Close() just before this, so the Open here
    ''' then runs every time and gives the method a fresh session whatever the previous helper left
    ''' behind.
    ''' </summary>
    Sub Conn_Status()
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
    End Sub
    ''' <summary>
    ''' Same Closed-only reopen check as Conn_Status.
    ''' </summary>
    Sub WebConn_Status()
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
    End Sub

    ''' <summary>
    ''' Reads the volume serial number of the drive that holds the application folder. It uses the
    ''' late-bound Scripting.FileSystemObject COM object and returns the number as hexadecimal text.
    ''' HDDNO stores and compares this string.
    ''' </summary>
    Function GetDriveSerialNumber() As String
        Dim lngSerNum As Long
        Dim objDrive
        With CreateObject("Scripting.FileSystemObject")
            objDrive = .GetDrive(.GetDriveName(AppDomain.CurrentDomain.BaseDirectory))
        End With
        With objDrive
            ' Asking for SerialNumber on a drive that is not ready fails, so IsReady is tested
            ' first and such a drive gets -1 instead.
            If .IsReady Then
                lngSerNum = .SerialNumber
            Else
                lngSerNum = -1
            End If
        End With
        ' Hex on a Long gives upper-case digits without leading zeros. A serial of 3054 becomes
        ' "BEE", and -1 becomes sixteen F digits.
        Return (Hex(lngSerNum))
    End Function
    ''' <summary>
    ''' Turns a grid into a read-only, full-row-select list with no new-row line and no row headers,
    ''' banded Bisque and Beige rows and a dark-red header. Header visual styles are switched off
    ''' because while they are on, the header colours set here are not drawn.
    ''' </summary>
    Sub DataGridEditProperty(ByVal db As DataGridView)
        With db
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .RowsDefaultCellStyle.BackColor = Color.Bisque
            .AlternatingRowsDefaultCellStyle.BackColor = Color.Beige
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .EnableHeadersVisualStyles = False
            .ReadOnly = True
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .ColumnHeadersDefaultCellStyle.BackColor = Color.DarkRed
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.White
            .RowHeadersVisible = False
            ' The header font copies the grid's own family and size and adds Bold to its existing
            ' style flags with Or. An italic grid font therefore gives bold italic headers.
            .ColumnHeadersDefaultCellStyle.Font = New Drawing.Font(.Font.FontFamily, .Font.Size, .Font.Style Or FontStyle.Bold, GraphicsUnit.Point)
        End With
    End Sub
    ''' <summary>
    ''' Same grid setup with the caller's colours for rows, alternate rows and the header
    ''' background.
    ''' </summary>
    Sub DataGridEditProperty(ByVal db As DataGridView, ByVal rbc As Color, ByVal rbca As Color, ByVal cbca As Color)
        With db
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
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
            .ColumnHeadersDefaultCellStyle.Font = New Drawing.Font(.Font.FontFamily, .Font.Size, .Font.Style Or FontStyle.Bold, GraphicsUnit.Point)
        End With
    End Sub


    Public Function VoucNo()
        Conn_Status()

        ' Next voucher number for today. Today's transmaster rows are sorted so the highest vno
        ' comes first, and ExecuteScalar takes that first cell. A highest number of 7 gives 8, and
        ' a null cell gives 1. Date.Today is turned into text with the current culture.
        cmd = New SqlClient.SqlCommand("Select vno from transmaster where tdate = #" & Date.Today & "# order by tdate,vno desc", conn)
        Dim vno As Object
        ' The query runs once for the null test and again for the value, so each call makes two
        ' round trips.
        If IsDBNull(cmd.ExecuteScalar) Then
            vno = 1
        Else
            vno = cmd.ExecuteScalar + 1
        End If
        conn.Close()
        Return vno
    End Function

    ''' <summary>
    ''' bt = 1 shows an OK-only box and any other value a Yes/No box. The button pressed is not
    ''' returned.
    ''' </summary>
    Sub showmsg(ByVal bt As Integer, ByVal msg As String)
        If bt = 1 Then
            MsgBox(msg, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, "Contoso Tools")
        Else
            MsgBox(msg, Microsoft.VisualBasic.MsgBoxStyle.YesNo, "Contoso Tools")
        End If
    End Sub

    ''' <summary>
    ''' Key filter for numeric fields. Digits pass the IsNumeric test, and the decimal point (code
    ''' 46) and Backspace (code 8) are accepted afterwards. Any other character returns False.
    ''' </summary>
    Function allownum(ByVal ch As Char) As Boolean
        If Not IsNumeric(ch) Then
            allownum = False
        Else
            allownum = True
        End If
        If Asc(ch) = 46 Or Asc(ch) = 8 Then
            allownum = True
        End If
    End Function

    ''' <summary>
    ''' Opposite filter: digits are refused, while any other character and Backspace are accepted.
    ''' </summary>
    Function AllowChar(ByVal ch As Char) As String
        If IsNumeric(ch) Then
            AllowChar = False
        Else
            AllowChar = True
        End If
        If Asc(ch) = 8 Then
            AllowChar = True
        End If
    End Function


    Function AllowNumChar(ByVal ch As Char) As String
        If IsNumeric(ch) = True Or IsNumeric(ch) = False Then
            AllowNumChar = True
        Else
            AllowNumChar = False
        End If
        If Asc(ch) = 8 Then
            AllowNumChar = True
        End If
    End Function

    ''' <summary>
    ''' Fixed validation prompts. SenderKeyDown shows CmbMsg and TxtMsg when a field fails its
    ''' check.
    ''' </summary>
    Sub CmbMsg()
        MsgBox("Select Proper Data..", MsgBoxStyle.OkOnly, "Contoso Tools")
    End Sub
    Sub TxtMsg()
        MsgBox("Enter Proper Data..", MsgBoxStyle.OkOnly, "Contoso Tools")
    End Sub
    Sub DtMsg()
        MsgBox("Enter Proper Date..", MsgBoxStyle.OkOnly, "Contoso Tools")
    End Sub
    ''' <summary>
    ''' Fills cmb with "code name" items for non-deleted acmaster accounts whose sub code matches
    ''' sbcode as a LIKE pattern, in code order. A pattern of "101%" takes every sub code starting
    ''' with 101. Account 1005 is always left out.
    ''' </summary>
    Sub BankCodeAdd(ByVal cmb As ComboBox, ByVal sbcode As String)
        ' Closing first makes Conn_Status open a fresh session even if an earlier helper left conn
        ' open.
        conn.Close()
        Conn_Status()
        cmb.Items.Clear()
        cmd = New SqlClient.SqlCommand("Select * from acmaster where csbcode like @sbcode and deleted = " & False & " order by cmncode", conn)
        ' AddWithValue with Nothing leaves the parameter without a value and SqlClient then
        ' rejects the command. The If(...) swaps Nothing for an empty string, which as a LIKE
        ' pattern matches only empty sub codes.
        cmd.Parameters.AddWithValue("@sbcode", If(sbcode, ""))
        dr = cmd.ExecuteReader()
        Do While dr.Read()
            If dr("cmncode") <> 1005 Then cmb.Items.Add(dr("cmncode").ToString + " " + dr("cmnname"))
        Loop
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Lists every non-deleted account in code order, leaving out the codes 0, 1005, 6001, 6002,
    ''' 7001 and 7002.
    ''' </summary>
    Sub GroupCodeAdd(ByVal cmb As ComboBox)
        conn.Close()
        Conn_Status()
        cmb.Items.Clear()
        cmd = New SqlClient.SqlCommand("Select * from acmaster where deleted = " & False & " order by cmncode", conn)
        dr = cmd.ExecuteReader()
        Do While dr.Read
            If (dr("cmncode") <> 7001 And dr("cmncode") <> 0 And dr("cmncode") <> 1005 And dr("cmncode") <> 7002 And dr("cmncode") <> 6001 And dr("cmncode") <> 6002 And dr("cmncode") <> 1005) Then cmb.Items.Add(dr("cmncode").ToString + " " + dr("cmnname"))
        Loop
        dr.Close()
        conn.Close()
    End Sub

    ''' <summary>
    ''' Returns the account name for code mac, or "--" when the stored name is null. With no
    ''' matching row, ExecuteScalar returns Nothing, which passes the IsDBNull test, so Nothing
    ''' comes back instead of "--".
    ''' </summary>
    Function GroupName(ByVal mac As Integer) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select cmnname from acmaster where cmncode = " & mac & " and deleted = " & False & " ", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            GroupName = cmd.ExecuteScalar
        Else
            GroupName = "--"
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Customer name by id and category code. A null name gives "-", and no matching row gives
    ''' Nothing, as in GroupName.
    ''' </summary>
    Function CustName(ByVal cid As Integer, ByVal cod As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select cname From customer where cCustid = " & cid & " and ccatcode = @cod ", conn)
        cmd.Parameters.AddWithValue("@cod", If(cod, ""))
        If Not IsDBNull(cmd.ExecuteScalar) Then
            CustName = cmd.ExecuteScalar
        Else
            CustName = "-"
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Reads cname from the table named in fnm. QuoteName brackets the table name before it goes
    ''' into the SQL text. A null name gives an empty string. Overridable, so a derived class may
    ''' replace it.
    ''' </summary>
    Overridable Function CustName(ByVal cid As String, ByVal fnm As String, ByVal cnm As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("select cname from " & QuoteName(fnm) & " where cCustid = @cid", conn)
        cmd.Parameters.AddWithValue("@cid", If(cid, ""))
        If Not IsDBNull(cmd.ExecuteScalar) Then
            CustName = cmd.ExecuteScalar
        Else
            CustName = ""
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Shared GotFocus and LostFocus handler. It reads Focused rather than the event kind, so both
    ''' events run the same code. A focused control turns aqua. On leaving, check boxes and radio
    ''' buttons go white, while other controls return to the system window colour.
    ''' </summary>
    Sub FocusChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If CType(sender, Control).Focused Then
            CType(sender, Control).BackColor = Color.Aqua
        ElseIf Not CType(sender, Control).Focused Then
            Select Case True
                Case TypeOf sender Is CheckBox, TypeOf sender Is RadioButton
                    CType(sender, Control).BackColor = Color.White
                Case Else
                    CType(sender, Control).BackColor = System.Drawing.SystemColors.Window
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Wires FocusChanged to direct children of parentCtr only, so controls inside a nested panel
    ''' or group box are not reached. Calling it twice adds the handlers twice, and each event then
    ''' runs FocusChanged twice.
    ''' </summary>
    Sub FocusSetting(ByVal parentCtr As Control)
        For Each ctr As Control In parentCtr.Controls
            If TypeOf ctr Is CheckBox OrElse _
            TypeOf ctr Is RadioButton OrElse _
           TypeOf ctr Is TextBox OrElse _
           TypeOf ctr Is ComboBox OrElse _
           TypeOf ctr Is ListBox Then
                AddHandler ctr.GotFocus, AddressOf FocusChanged
                AddHandler ctr.LostFocus, AddressOf FocusChanged
            End If
        Next ctr
    End Sub
    ''' <summary>
    ''' Colours the panel peach and its direct text boxes, combo boxes and date pickers yellow. The
    ''' loop variable is Object, so BackColor is set late-bound.
    ''' </summary>
    Sub Pnl_Color(ByVal pn As System.Windows.Forms.Panel)
        Dim clc As Color = Color.Yellow
        pn.BackColor = Color.PeachPuff
        Dim ctl As Object
        For Each ctl In pn.Controls
            If (TypeOf ctl Is TextBox Or TypeOf ctl Is ComboBox Or TypeOf ctl Is DateTimePicker) Then ctl.BackColor = clc
        Next
    End Sub
    ''' <summary>
    ''' Empties the text of the panel's direct text and combo boxes and sets them back to white,
    ''' which undoes Pnl_Color's yellow. It also unticks direct check boxes.
    ''' </summary>
    Sub Form_Clear(ByVal pn As System.Windows.Forms.Panel)
        Dim clc As Color = Color.White
        Dim ctl As Object
        For Each ctl In pn.Controls
            ' The colon joins two statements on the single-line If, so both the text and the
            ' colour change only for matching controls.
            If (TypeOf ctl Is TextBox Or TypeOf ctl Is ComboBox) Then ctl.Text = "" : ctl.BackColor = clc
            If TypeOf ctl Is CheckBox Then ctl.checked = False
        Next
    End Sub

    ''' <summary>
    ''' Enables the input controls placed directly on the form. Controls inside panels follow their
    ''' container's Enabled state instead and are not touched.
    ''' </summary>
    Sub Form_Enable(ByVal Fr As System.Windows.Forms.Form)
        Dim ctrl As Control
        For Each ctrl In Fr.Controls
            If (TypeOf ctrl Is TextBox Or TypeOf ctrl Is ComboBox Or TypeOf ctrl Is CheckBox Or TypeOf ctrl Is RadioButton Or TypeOf ctrl Is MaskedTextBox) Then ctrl.Enabled = True
        Next
    End Sub
    ''' <summary>
    ''' Mirror of Form_Enable that disables the same top-level input controls.
    ''' </summary>
    Sub Form_disable(ByVal Fr As System.Windows.Forms.Form)
        Dim ctrl As Control
        For Each ctrl In Fr.Controls
            If (TypeOf ctrl Is TextBox Or TypeOf ctrl Is ComboBox Or TypeOf ctrl Is CheckBox Or TypeOf ctrl Is RadioButton Or TypeOf ctrl Is MaskedTextBox) Then ctrl.Enabled = False
        Next
    End Sub

    ''' <summary>
    ''' Blanks only text boxes placed directly on the form; combo boxes and nested controls keep
    ''' their contents.
    ''' </summary>
    Sub ClearFields(ByVal frm As Form)
        Dim ctrl As Control
        For Each ctrl In frm.Controls
            If TypeOf ctrl Is TextBox Then ctrl.Text = ""
        Next
    End Sub
    ''' <summary>
    ''' Fills cmb with "code name" items for the talukas of one district that are flagged tchk. If
    ''' none are flagged, the unfiltered query runs instead, so a district with no flags still shows
    ''' all its talukas.
    ''' </summary>
    Sub TalukaCodeAdd(ByVal cmb As ComboBox, ByVal distcode As Integer)
        cmb.Items.Clear()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("select * from talukacode where dcode = " & distcode & " and tchk = " & True & " order by tcode", conn)
        dr = cmd.ExecuteReader()
        If dr.HasRows = False Then
            ' The first reader is closed before the second command opens its own reader on the
            ' same connection.
            dr.Close()
            cmd = New SqlClient.SqlCommand("select * from talukacode where dcode = " & distcode & " order by tcode", conn)
            dr = cmd.ExecuteReader()
        End If
        Do While dr.Read
            cmb.Items.Add(dr("Tcode").ToString & " " & dr("tname").ToString)
        Loop
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Lists state names alphabetically. Only names go into the list, with no codes.
    ''' </summary>
    Sub StateCodeAdd(ByVal cmb As ComboBox)
        cmb.Items.Clear()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("select * from Statecode order by stname", conn)
        dr = cmd.ExecuteReader()
        Do While dr.Read
            cmb.Items.Add(dr("stname").ToString)
        Loop
        dr.Close()
        conn.Close()
    End Sub
    ''' <summary>
    ''' Same flagged-then-all fallback as TalukaCodeAdd, for the dispensaries of one district and
    ''' taluka, listed as "code name".
    ''' </summary>
    Sub DispCodeAdd(ByVal cmb As ComboBox, ByVal dcd As Integer, ByVal tcd As Integer)
        cmb.Items.Clear()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("select * from dispcode where (dcode = " & dcd & " and tcode = " & tcd & " and dchk = " & True & ") order by dispcode", conn)
        dr = cmd.ExecuteReader()
        If dr.HasRows = False Then
            dr.Close()
            cmd = New SqlClient.SqlCommand("select * from dispcode where (dcode = " & dcd & " and tcode = " & tcd & ") order by dispcode", conn)
            dr = cmd.ExecuteReader()
        End If
        Do While dr.Read
            cmb.Items.Add(dr("dispcode").ToString & " " & dr("dispname").ToString)
        Loop
        dr.Close()
        conn.Close()
    End Sub

    ''' <summary>
    ''' District names in name order: the flagged ones, or every district when none are flagged.
    ''' dcode is fetched but only dname is added to the list.
    ''' </summary>
    Sub dist_info(ByVal lst As ComboBox)
        Conn_Status()
        lst.Items.Clear()
        cmd = New SqlClient.SqlCommand("Select dcode,dname from distcode where dchk = " & True & " order by dname", conn)
        dr = cmd.ExecuteReader()
        If dr.HasRows Then
            Do While dr.Read
                lst.Items.Add(dr("dname"))
            Loop
        Else
            dr.Close()
            cmd = New SqlClient.SqlCommand("Select dcode,dname from distcode order by dname", conn)
            dr = cmd.ExecuteReader()
            Do While dr.Read
                lst.Items.Add(dr("dname"))
            Loop
        End If
        conn.Close()
    End Sub


    Sub Div_info(ByVal lst As ComboBox)
        Conn_Status()
        lst.Items.Clear()
        ' Group by gives each region of the flagged districts once.
        cmd = New SqlClient.SqlCommand("Select Region from distcode where dchk = " & True & " group by Region", conn)
        dr = cmd.ExecuteReader()
        If dr.HasRows Then
            Do While dr.Read
                lst.Items.Add(dr("Region"))
            Loop
        Else
            dr.Close()
            ' The fallback has no group by, so a region appears once for each district row that
            ' carries it.
            cmd = New SqlClient.SqlCommand("Select region from distcode order by region", conn)
            dr = cmd.ExecuteReader()
            Do While dr.Read
                lst.Items.Add(dr("region"))
            Loop
        End If
        conn.Close()
    End Sub

    ''' <summary>
    ''' Checks a field before moving on. A text box fails when txt is 0 and a combo box when txt is
    ''' negative, which fits a text length and a SelectedIndex. On success focus moves to txt1,
    ''' otherwise it returns to sender. Any other control type always moves on. Both focus calls are
    ''' late-bound.
    ''' </summary>
    Sub SenderKeyDown(ByVal sender As Object, ByVal txt As Integer, ByVal txt1 As Object)
        Dim t As Boolean = True
        If TypeOf sender Is TextBox Then
            If txt = 0 Then
                TxtMsg()
                t = False
            End If
        ElseIf TypeOf sender Is ComboBox Then
            If txt < 0 Then
                CmbMsg()
                t = False
            End If
        End If
        If t = True Then
            txt1.focus()
        Else
            sender.focus()
        End If
    End Sub
    ''' <summary>
    ''' Ties the database to one drive. With no row in Hdd_No it stores this drive's serial and
    ''' returns True. With exactly one row it returns True when the stored serial is this drive's,
    ''' and otherwise shows a message and returns False.
    ''' </summary>
    Function HDDNO() As Boolean
        conn.Close()
        Conn_Status()
        ' The row count chooses between registering this drive (no row) and checking it (one row).
        cmd = New SqlClient.SqlCommand("Select count(hddNo) as a1 from Hdd_No", conn)
        Dim cnt As Integer
        Dim Str As String
        If IsDBNull(cmd.ExecuteScalar) Then
        Else
            cnt = cmd.ExecuteScalar
            If cnt = 0 Then
                cmd = New SqlClient.SqlCommand("Insert into Hdd_No(hddno) values('" & GetDriveSerialNumber() & "')", conn)
                cmd.ExecuteNonQuery()
                Return True
            ElseIf cnt = 1 Then
                cmd = New SqlClient.SqlCommand("select hddno from Hdd_No", conn)
                Str = cmd.ExecuteScalar()
                ' Plain string comparison against the hex text from GetDriveSerialNumber, so a
                ' stored "BEE" passes only when the current drive also reads "BEE".
                If Str <> GetDriveSerialNumber() Then
                    MsgBox("You are Not Valid User..")
                    Return False
                End If
                HDDNO = True
            End If
        End If
        conn.Close()
    End Function

    Function InvNo() As Object
        conn.Close()
        Conn_Status()
        ' max over an empty InvMaster is DBNull, which gives 1. A maximum of 41 gives 42.
        cmd = New SqlClient.SqlCommand("Select max(invno) from InvMaster", conn)
        If IsDBNull(cmd.ExecuteScalar) Then
            InvNo = 1
        Else
            InvNo = cmd.ExecuteScalar + 1
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Clears the selection and opens the drop-down list, showing at most five items at a time.
    ''' </summary>
    Sub Comb_List(ByVal cbo As ComboBox)
        cbo.SelectedIndex = -1
        cbo.DroppedDown = True
        cbo.MaxDropDownItems = 5
    End Sub

    ''' <summary>
    ''' Loads the distinct values of one column of one table into cbo, with both names bracketed by
    ''' QuoteName, then opens the box as Comb_List does. Group by returns each value once.
    ''' </summary>
    Sub Comb_Add_Data(ByVal cbo As ComboBox, ByVal tabname As String, ByVal itemName As String)

        conn.Close()
        cbo.Items.Clear()
        Conn_Status()
        ' Aliasing the column as a1 lets the reader loop use one fixed name whatever column was
        ' requested.
        cmd = New SqlClient.SqlCommand("Select " & QuoteName(itemName) & " as a1 from " & QuoteName(tabname) & " group by " & QuoteName(itemName) & "", conn)
        dr = cmd.ExecuteReader()
        Do While dr.Read
            cbo.Items.Add(dr("a1"))
        Loop
        conn.Close()

        cbo.SelectedIndex = -1
        cbo.DroppedDown = True
        cbo.MaxDropDownItems = 5
    End Sub

    ''' <summary>
    ''' Brackets each dot-separated part of a name. Spaces and leading or trailing brackets are
    ''' stripped and inner ] is doubled, so "dbo.my]tab" becomes "[dbo].[my]]tab]" and "[Items]"
    ''' stays "[Items]". A dot inside brackets still splits, so "[a.b]" becomes "[a].[b]". Nothing
    ''' becomes "[]".
    ''' </summary>
    Private Function QuoteName(ByVal name As String) As String
        Dim parts As String() = If(name, "").Split("."c)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = "[" & parts(i).Trim().TrimStart("["c).TrimEnd("]"c).Replace("]", "]]") & "]"
        Next
        Return String.Join(".", parts)
    End Function

    ''' <summary>
    ''' Returns the first cocode cell as is: Nothing when the company table is empty, DBNull when
    ''' the value is null.
    ''' </summary>
    Function CoCode() As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select cocode from company", conn)
        CoCode = cmd.ExecuteScalar
        conn.Close()
    End Function

    ''' <summary>
    ''' Grades weight for height from the htmaster row whose height equals ht. It returns 1 to 3 by
    ''' threshold, 4 for a zero weight and 0 when no row exists. ht is written into the SQL as text
    ''' in the current culture.
    ''' </summary>
    Function shreni(ByVal ht As Double, ByVal ch As Integer, ByVal wt As Double) As Integer
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select * from htmaster where height = " & ht & "", conn)
        ' This local reader shadows the shared dr field, so this method leaves dr untouched.
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
        If dr.Read Then
            ' ch = 1 reads the b-prefixed thresholds and any other value the g-prefixed ones. With
            ' bsam 10 and bmam 12, a weight of 9.5 gives 1, 10 and 12 give 2 because both ends are
            ' inclusive, and 12.1 gives 3.
            If ch = 1 Then
                ' A zero weight is graded 4 before any threshold is read.
                If wt = 0 Then
                    shreni = 4
                ElseIf wt < dr("bsam") Then
                    shreni = 1
                ElseIf wt >= dr("bsam") And wt <= dr("bmam") Then
                    shreni = 2
                Else
                    shreni = 3
                End If
            Else
                If wt = 0 Then
                    shreni = 4
                ElseIf wt < dr("gsam") Then
                    shreni = 1
                ElseIf wt >= dr("gsam") And wt <= dr("gmam") Then
                    shreni = 2
                Else
                    shreni = 3
                End If
            End If
        Else
            ' With no row for this height, a zero weight still gives 4 and anything else gives 0.
            ' Grade_Disp labels both values with its absent text.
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
    ''' Grades weight for age from agemaster. Unlike shreni, the middle band excludes its upper
    ''' bound: with b3sd 8 and b2sd 9, a weight of 7.9 gives 1, 8 gives 2 and 9 gives 3. The
    ''' zero-weight test comes before the ch test, so it applies to both sets of columns.
    ''' </summary>
    Function shreni1(ByVal ag As Integer, ByVal ch As Integer, ByVal wt As Double) As Integer
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select * from agemaster where age = " & ag & "", conn)
        ' Uses the shared dr field rather than a local reader.
        dr = cmd.ExecuteReader()
        If dr.Read Then
            If wt = 0 Then
                shreni1 = 4
            ElseIf ch = 1 Then
                If wt < dr("b3sd") Then
                    shreni1 = 1
                ElseIf wt >= dr("b3sd") And wt < dr("b2sd") Then
                    shreni1 = 2
                Else
                    shreni1 = 3
                End If
            Else
                If wt < dr("g3sd") Then
                    shreni1 = 1
                ElseIf wt >= dr("g3sd") And wt < dr("g2sd") Then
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
    ''' Labels the 1 to 4 scale of shreni and shreni2. 0 and any value outside 1 to 3 get the absent
    ''' label.
    ''' </summary>
    Function Grade_Disp(ByVal gr As Integer) As String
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
    ''' Same mapping with the labels for shreni1's scale.
    ''' </summary>
    Function Grade_Disp1(ByVal gr As Integer) As String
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
    ''' Same four-way mapping to fixed string literals. Any edit must keep those strings exactly as
    ''' written.
    ''' </summary>
    Function Grade_DispInf(ByVal gr As Integer) As String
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
    ''' Reference weight for an age: bmwt when ch = 1, gmwt otherwise. A missing age shows a message
    ''' box that waits for the user to dismiss it, then returns 0.
    ''' </summary>
    Function Std_Wt(ByVal ch As Integer, ByVal ag As Integer) As Double
        Conn_Status()
        cmd = New SqlClient.SqlCommand("select bmwt,gmwt from agemaster where (age = " & ag & " )", conn)
        dr = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 1 Then
                Std_Wt = dr("bmwt")
            Else
                Std_Wt = dr("gmwt")
            End If
        Else
            MsgBox("Entered record not found..")
            Std_Wt = 0
        End If
        dr.Close()
        conn.Close()
    End Function
    Function Std_Ht(ByVal ch As Integer, ByVal ht As Double, ByVal ag As Integer) As Double
        Conn_Status()
        ' Ages up to and including 24 read Htmaster and older ages Htmaster1. HtMasterNor and
        ' HtMastersam switch tables at 24 itself, so age 24 picks a different table here than
        ' there.
        If (ag <= 24) Then
            cmd = New SqlClient.SqlCommand("select * from Htmaster where (height = " & ht & " )", conn)
        Else
            cmd = New SqlClient.SqlCommand("select * from Htmaster1 where (height = " & ht & " )", conn)
        End If
        dr = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 1 Then
                Std_Ht = dr("bnor")
            Else
                Std_Ht = dr("gnor")
            End If
        Else
            ' No row for the height gives 0.
            Std_Ht = 0
        End If
        dr.Close()
        conn.Close()
    End Function
    ''' <summary>
    ''' Same bands and results as shreni, read from htmaster1 instead of htmaster.
    ''' </summary>
    Function shreni2(ByVal ht As Double, ByVal ch As Integer, ByVal wt As Double) As Integer
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select bsam,bmam,gsam,gmam from htmaster1 where height = " & ht & "", conn)
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 1 Then
                If wt = 0 Then
                    shreni2 = 4
                ElseIf wt < dr("bsam") Then
                    shreni2 = 1
                ElseIf wt >= dr("bsam") And wt <= dr("bmam") Then
                    shreni2 = 2
                Else
                    shreni2 = 3
                End If
            Else
                If wt = 0 Then
                    shreni2 = 4
                ElseIf wt < dr("gsam") Then
                    shreni2 = 1
                ElseIf wt >= dr("gsam") And wt <= dr("gmam") Then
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
    ''' Places a measurement in one of seven bands from the muac row for mth months. Each band
    ''' includes its lower bound and excludes its upper bound. With bmam-2sd 11, bnor-1sd 12 and
    ''' bmedian 13, 10.9 gives 1, 11 gives 2, 12.5 gives 3 and 13 gives 4. A zero value gives 8.
    ''' With no row, zero gives 8 and anything else gives 0.
    ''' </summary>
    Function Mshreni2(ByVal wt As Double, ByVal ch As Integer, ByVal mth As Integer) As Integer
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select * from muac where months = " & mth & "", conn)
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
        If dr.Read Then
            ' Here ch = 0 selects the b-prefixed columns and any other value the g-prefixed ones,
            ' whereas the other grading methods use ch = 1 for the b columns.
            If ch = 0 Then
                If wt = 0 Then
                    Mshreni2 = 8
                ElseIf wt < dr("bmam-2sd") Then
                    Mshreni2 = 1
                ElseIf wt >= dr("bmam-2sd") And wt < dr("bnor-1sd") Then
                    Mshreni2 = 2
                ElseIf wt >= dr("bnor-1sd") And wt < dr("bmedian") Then
                    Mshreni2 = 3
                ElseIf wt >= dr("bmedian") And wt < dr("b1sd") Then
                    Mshreni2 = 4
                ElseIf wt >= dr("b1sd") And wt < dr("b2sd") Then
                    Mshreni2 = 5
                ElseIf wt >= dr("b2sd") And wt < dr("b3sd") Then
                    Mshreni2 = 6
                ElseIf wt >= dr("b3sd") Then
                    Mshreni2 = 7
                End If
            Else
                If wt = 0 Then
                    Mshreni2 = 8
                ElseIf wt < dr("gmam-2sd") Then
                    Mshreni2 = 1
                ElseIf wt >= dr("gmam-2sd") And wt < dr("gnor-1sd") Then
                    Mshreni2 = 2
                ElseIf wt >= dr("gnor-1sd") And wt < dr("gmedian") Then
                    Mshreni2 = 3
                ElseIf wt >= dr("gmedian") And wt < dr("g1sd") Then
                    Mshreni2 = 4
                ElseIf wt >= dr("g1sd") And wt < dr("g2sd") Then
                    Mshreni2 = 5
                ElseIf wt >= dr("g2sd") And wt < dr("g3sd") Then
                    Mshreni2 = 6
                ElseIf wt >= dr("g3sd") Then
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
    ''' Returns bnor or gnor for an integer height, reading htmaster below age 24 and htmaster1 from
    ''' 24 up. The stored value is converted to Integer, which rounds halves to even, so 12.5 gives
    ''' 12. No row leaves the result at 0.
    ''' </summary>
    Function HtMasterNor(ByVal ch As Integer, ByVal ht As Integer, ByVal ag As Integer) As Integer
        Conn_Status()
        If ag < 24 Then
            cmd = New SqlClient.SqlCommand("Select * from htmaster where height = " & ht & "", conn)
        Else
            cmd = New SqlClient.SqlCommand("Select * from htmaster1 where height = " & ht & "", conn)
        End If
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 1 Then
                HtMasterNor = dr("bnor")
            Else
                HtMasterNor = dr("gnor")
            End If
        End If
        dr.Close()
        conn.Close()
    End Function

    ''' <summary>
    ''' Same table choice and conversion as HtMasterNor, returning bsam or gsam.
    ''' </summary>
    Function HtMastersam(ByVal ch As Integer, ByVal ht As Integer, ByVal ag As Integer) As Integer
        Conn_Status()
        If ag < 24 Then
            cmd = New SqlClient.SqlCommand("Select * from htmaster where height = " & ht & "", conn)
        Else
            cmd = New SqlClient.SqlCommand("Select * from htmaster1 where height = " & ht & "", conn)
        End If
        Dim dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
        If dr.Read Then
            If ch = 1 Then
                HtMastersam = dr("bsam")
            Else
                HtMastersam = dr("gsam")
            End If
        End If
        dr.Close()
        conn.Close()
    End Function

    ''' <summary>
    ''' Labels Mshreni2's seven bands. 8, 0 and any other value read "Absent".
    ''' </summary>
    Function Muac_grade(ByVal shr As Integer) As String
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
    ''' Sets the calling thread's culture to en-US. Dates and Doubles joined into SQL text
    ''' throughout the class are formatted with the current culture, so after this call a Date reads
    ''' month/day/year and a Double uses a decimal point. Only the calling thread is affected.
    ''' </summary>
    Sub FormatDate()
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-us")
    End Sub
    ''' <summary>
    ''' Next sub-code within a category: the highest matcode1 among rawmaster rows with matcode =
    ''' cat, plus one. A category with no rows gives 1, and a maximum of 14 gives 15.
    ''' </summary>
    Function Icode(ByVal cat As String) As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(matcode1) from rawmaster where matcode = @cat", conn)
        cmd.Parameters.AddWithValue("@cat", If(cat, ""))
        Dim ncode As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            ncode = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ncode = 1
        End If
        conn.Close()
        Return ncode
    End Function

    ''' <summary>
    ''' Next donor id from DonarInf by the same maximum-plus-one rule: an empty table gives 1, and a
    ''' maximum of 250 gives 251.
    ''' </summary>
    Function Dcode() As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(donarid) from DonarInf", conn)
        Dim id As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            id = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            id = 1
        End If
        conn.Close()
        Return id
    End Function

    ''' <summary>
    ''' Same maximum-plus-one rule over the donarid column of Bdonation.
    ''' </summary>
    Function NewDcode() As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(donarid) from Bdonation", conn)
        Dim id As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            id = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            id = 1
        End If
        conn.Close()
        Return id
    End Function

    ''' <summary>
    ''' Counter for a period: the highest ycode among DonarInf rows with rdate from sdt to edt
    ''' inclusive, plus one, so each period starts again at 1. The dates go into the SQL as quoted
    ''' text in the current culture.
    ''' </summary>
    Function DYcode(ByVal sdt As Date, ByVal edt As Date) As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(ycode) from DonarInf where rdate >= '" & sdt & "' and rdate <= '" & edt & "'", conn)
        Dim ycd As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            ycd = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ycd = 1
        End If
        conn.Close()
        Return ycd
    End Function

    ''' <summary>
    ''' Highest bagno in Bdonation for the period, plus one, restarting at 1 for a period with no
    ''' rows.
    ''' </summary>
    Function NewDYcode(ByVal sdt As Date, ByVal edt As Date) As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(bagno) from Bdonation where tdate >= '" & sdt & "' and tdate <= '" & edt & "'", conn)
        Dim ycd As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            ycd = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ycd = 1
        End If
        conn.Close()
        Return ycd
    End Function

    ''' <summary>
    ''' Next patient id from PatientInf by maximum plus one, 1 for an empty table.
    ''' </summary>
    Function Pid() As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(Pid) from PatientInf", conn)
        Dim id As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            id = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            id = 1
        End If
        conn.Close()
        Return id
    End Function

    ''' <summary>
    ''' Counter for a period over PatientInf, restarting at 1 for each range that has no rows.
    ''' </summary>
    Function PYcode(ByVal sdt As Date, ByVal edt As Date) As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(ycode) from PatientInf where rdate >= #" & sdt & "# and rdate <= #" & edt & "#", conn)
        Dim ycd As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            ycd = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            ycd = 1
        End If
        conn.Close()
        Return ycd
    End Function

    ''' <summary>
    ''' Next request number from Brequest by maximum plus one.
    ''' </summary>
    Function ReqNo() As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(reqno) from Brequest", conn)
        Dim nid As Integer
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            nid = Convert.ToInt32(cmd.ExecuteScalar) + 1
        Else
            nid = 1
        End If
        conn.Close()
        Return nid
    End Function

    ''' <summary>
    ''' Stock on the latest BlRcomp row (highest Id) for this component type and batch dated on or
    ''' before tdt. A null value gives 0, and no row gives Nothing.
    ''' </summary>
    Function CompStock(ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String, ByVal bg As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select top 1 stock from BlRcomp where (comptype = @cnm and batchno = @bnm) and tdate <= #" & tdt & "# order by Id desc", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bnm", If(bnm, ""))
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            CompStock = cmd.ExecuteScalar
        Else
            CompStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Counts BlRcomp rows of one component type and blood group that still hold stock and are
    ''' flagged septed. The blood group arrives in the parameter named bnm.
    ''' </summary>
    Function BloodStock(ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String, ByVal bg As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select count(bagno) as a1 from BlRcomp where (comptype = @cnm and bgroup = @bnm and bstock <> " & 0 & " and septed = " & True & ")", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bnm", If(bnm, ""))
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            BloodStock = cmd.ExecuteScalar
        Else
            BloodStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Latest stock figure by highest Id for a component type and blood group up to tdt. A null
    ''' value gives 0, and no row gives Nothing.
    ''' </summary>
    Function CurStock(ByVal cnm As String, ByVal tdt As Date, ByVal bg As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select top 1 stock from BlRcomp where (comptype = @cnm and bgroup = @bg) and tdate <= '" & tdt & "' order by Id desc", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bg", If(bg, ""))
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            CurStock = cmd.ExecuteScalar
        Else
            CurStock = 0
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Expiry date from the highest-Id received row (rqty above 0) of a batch up to tdt. When the
    ''' value is null, the function returns the default Date, 1 January of year 1.
    ''' </summary>
    Function ExpDate(ByVal cnm As String, ByVal bno As String, ByVal tdt As Date) As Date
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select edate from BlRcomp where (comptype = @cnm and batchno = @bno and rqty > " & 0 & ") and tdate <= '" & tdt & "' order by Id desc", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bno", If(bno, ""))
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            ExpDate = cmd.ExecuteScalar
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Blood group of a received batch from its highest-Id row. A null value returns Nothing.
    ''' </summary>
    Function BlGroup(ByVal cnm As String, ByVal bno As String) As String
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select bgroup from BlRcomp where (comptype = @cnm and batchno = @bno and rqty > " & 0 & ") order by Id desc", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bno", If(bno, ""))
        If (Not IsDBNull(cmd.ExecuteScalar)) Then
            BlGroup = cmd.ExecuteScalar
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Returns the rate cell as is: Nothing when no row exists for the pair, DBNull when the rate
    ''' is null. Callers must allow for both.
    ''' </summary>
    Function BlRate(ByVal cm As String, ByVal bnm As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select rate from BlRate where (ctype = @cm and btype = @bnm)", conn)
        cmd.Parameters.AddWithValue("@cm", If(cm, ""))
        cmd.Parameters.AddWithValue("@bnm", If(bnm, ""))
        BlRate = cmd.ExecuteScalar
        conn.Close()
    End Function
    ''' <summary>
    ''' Next bill number among bills issued from sd1 to sd2 inclusive, by maximum plus one; an empty
    ''' range gives 1.
    ''' </summary>
    Function BillNo(ByVal sd1 As Date, ByVal sd2 As Date) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(billno) from BlIssue where idate >= #" & sd1 & "# and idate <= #" & sd2 & "# ", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            BillNo = cmd.ExecuteScalar + 1
        Else
            BillNo = 1
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Next sample id within the date range by maximum plus one, 1 for an empty range.
    ''' </summary>
    Function SampleNo(ByVal sd1 As Date, ByVal sd2 As Date) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(sid) from BlSample where tdate >= '" & sd1 & "' and tdate <= '" & sd2 & "' ", conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            SampleNo = cmd.ExecuteScalar + 1
        Else
            SampleNo = 1
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Adds each batch of this component type, bag type and blood group to cmb when its latest
    ''' stock up to tdt is above zero. cmb is not cleared, so repeated calls add to the same list. A
    ''' batch number stored on several rows is checked once per row and may be added more than once.
    ''' </summary>
    Sub BatchAdd(ByVal cmb As ComboBox, ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String, ByVal bg As String)
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select batchno from BlRcomp where (comptype = @cnm and btype = @bnm and bgroup = @bg)", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bnm", If(bnm, ""))
        cmd.Parameters.AddWithValue("@bg", If(bg, ""))
        dr = cmd.ExecuteReader()
        ' Batch numbers are copied out and the reader closed before any stock check, because
        ' CBatchStock closes and reopens the shared connection, which would end the reader in the
        ' middle of the loop.
        Dim batches As New List(Of Object)
        Do While dr.Read
            batches.Add(dr("batchno"))
        Loop
        dr.Close()
        Dim stock As Integer
        For Each batch As Object In batches
            ' The Object result is converted on assignment to Integer, so a stock of 0.4 rounds to
            ' 0 and is not listed.
            stock = CBatchStock(cnm, tdt, batch)
            If stock > 0 Then
                cmb.Items.Add(batch)
            End If
        Next
        conn.Close()
    End Sub
    ''' <summary>
    ''' Same as the overload above without the blood-group filter. The fourth argument filters
    ''' btype.
    ''' </summary>
    Sub BatchAdd(ByVal cmb As ComboBox, ByVal cnm As String, ByVal tdt As Date, ByVal bnm As String)
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select batchno from BlRcomp where (comptype = @cnm and btype = @bnm)", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bnm", If(bnm, ""))
        dr = cmd.ExecuteReader()
        Dim batches As New List(Of Object)
        Do While dr.Read
            batches.Add(dr("batchno"))
        Loop
        dr.Close()
        Dim stock As Integer
        For Each batch As Object In batches
            stock = CBatchStock(cnm, tdt, batch)
            If stock > 0 Then
                cmb.Items.Add(batch)
            End If
        Next
        conn.Close()
    End Sub
    ''' <summary>
    ''' Passes each of the eight group strings to the overload above, so the group becomes its btype
    ''' filter; any other string adds nothing. That overload takes String, Date, String while this
    ''' one takes String, String, Date, so these calls resolve to it rather than back to this
    ''' method.
    ''' </summary>
    Sub BatchAdd(ByVal cmb As ComboBox, ByVal comtype As String, ByVal bg As String, ByVal idt As Date)
        conn.Close()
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
    ''' Colours the MdiClient, the inner control that paints an MDI parent's child area; the form's
    ''' own BackColor does not show there. The loop stops at the first one found.
    ''' </summary>
    Sub bgColor(ByVal frm As Form, ByVal Fclr As System.Drawing.Color)
        Dim c As Control
        For Each c In frm.Controls
            If TypeOf c Is MdiClient Then
                c.BackColor = Fclr
                Exit For
            End If
        Next
        c = Nothing
    End Sub

    ''' <summary>
    ''' Collects batches of bag type bgtype for each group listed under the recipient's group. A +ve
    ''' takes A+, A-, O+ and O-, and A -ve takes A- and O-. B follows the same pattern. O +ve takes
    ''' O+ and O-, O -ve takes O- only, AB +ve takes all eight and AB -ve the four negatives. Since
    ''' cmb is never cleared, the groups' batches build up in call order.
    ''' </summary>
    Sub BatchAdd(ByVal cmb As ComboBox, ByVal comtype As String, ByVal bg As String, ByVal idt As Date, ByVal bgtype As String)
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
    ''' Latest bstock by highest Id for a component type and batch up to tdt. A null value gives 0,
    ''' and any other value is returned as read unless the next check changes it.
    ''' </summary>
    Function CBatchStock(ByVal cnm As String, ByVal tdt As Date, ByVal bno As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select top 1 bstock from BlRcomp where (comptype = @cnm and batchno = @bno) and tdate <= #" & tdt & "# order by Id desc", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bno", If(bno, ""))
        If Not IsDBNull(cmd.ExecuteScalar) Then
            CBatchStock = cmd.ExecuteScalar
        Else
            CBatchStock = 0
        End If
        ' Val turns "0", "0.00" or non-numeric text into 0. Each such value is replaced by the
        ' integer 0, so callers testing stock > 0 always compare a number.
        If Val(CBatchStock) = 0 Then CBatchStock = 0
        conn.Close()
    End Function
    ''' <summary>
    ''' Latest stock by highest Id for a component type and bag type up to tdt. The bag type arrives
    ''' in the parameter named bno.
    ''' </summary>
    Function CBagStock(ByVal cnm As String, ByVal tdt As Date, ByVal bno As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select top 1 stock from BlRcomp where (comptype = @cnm and btype = @bno) and tdate <= #" & tdt & "# order by Id desc", conn)
        cmd.Parameters.AddWithValue("@cnm", If(cnm, ""))
        cmd.Parameters.AddWithValue("@bno", If(bno, ""))
        If Not IsDBNull(cmd.ExecuteScalar) Then
            CBagStock = cmd.ExecuteScalar
        Else
            CBagStock = 0
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Returns the first cname of the company table as is: Nothing when empty, DBNull when null.
    ''' </summary>
    Function CompanyName() As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select cname from company", conn)
        CompanyName = cmd.ExecuteScalar
        conn.Close()
    End Function
    ''' <summary>
    ''' Runs any SQL text on a fresh session and returns its first cell, or Nothing when that cell
    ''' is null or there is no row. When the cell is not null the text is executed a second time to
    ''' fetch the value, so only queries without side effects belong here.
    ''' </summary>
    Function SqlScalarQuery(ByVal StrQuery As String) As Object
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand(StrQuery, conn)
        If Not IsDBNull(cmd.ExecuteScalar) Then
            SqlScalarQuery = cmd.ExecuteScalar
        End If
        cmd.Dispose()
        conn.Close()

    End Function
    ''' <summary>
    ''' Returns a reader opened with CommandBehavior.CloseConnection. The caller must close it, and
    ''' that also closes conn. Until then, another helper that calls conn.Close() ends the reader.
    ''' </summary>
    Function SqlReaderQuery(ByVal StrQuery As String) As Object
        Conn_Status()
        cmd = New SqlClient.SqlCommand(StrQuery, conn)
        dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        cmd.Dispose()
        Return dr

    End Function
    ''' <summary>
    ''' Executes SQL text for its side effects and closes conn. The affected-row count is discarded
    ''' and the function returns Nothing. It does not close conn first, so an already open session
    ''' is reused.
    ''' </summary>
    Function SqlNonQuery(ByVal StrQuery As String) As Object
        Conn_Status()
        cmd = New SqlClient.SqlCommand(StrQuery, conn)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        conn.Close()
    End Function

    ''' <summary>
    ''' True when no Bdonation row uses bag number bn, meaning the number is still free. One or more
    ''' rows gives False.
    ''' </summary>
    Function BgNo(ByVal bn As String) As Boolean
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select count(Bagno) as a1 from Bdonation where Bagno = @bn", conn)
        cmd.Parameters.AddWithValue("@bn", If(bn, ""))
        Dim ct As Integer
        ct = cmd.ExecuteScalar
        If ct = 0 Then BgNo = True Else BgNo = False
        conn.Close()
    End Function

    ''' <summary>
    ''' Rebuilds the balance tables. All six are emptied first so the result reflects only this
    ''' call. Then, for component type bg up to edt, rows are grouped by bag: A groups go into
    ''' wbbal, B into pcvbal, O into ffpbal and AB into rdpbal. sdpBal and cryoBal stay empty.
    ''' </summary>
    Sub CompStockAvail(ByVal edt As Date, ByVal bg As String)
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("delete from wbBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from pcvBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from ffpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from rdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from sdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from cryoBal", conn)
        cmd.ExecuteNonQuery()

        cmd = New SqlClient.SqlCommand("Insert into wbbal (btype,bgroup,wb,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where ((tdate <= #" & edt & "#) and comptype = @bg and (bgroup = 'A +ve' or bgroup = 'A -ve')) group by bagno", conn)
        ' Each new SqlCommand needs its own parameter, because parameters belong to the command
        ' object and not to the connection.
        cmd.Parameters.AddWithValue("@bg", If(bg, ""))
        cmd.ExecuteNonQuery()

        cmd = New SqlClient.SqlCommand("Insert into pcvbal (btype,bgroup,pcv,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = @bg and (bgroup = 'B +ve' or bgroup = 'B -ve')) group by bagno", conn)
        cmd.Parameters.AddWithValue("@bg", If(bg, ""))
        cmd.ExecuteNonQuery()

        cmd = New SqlClient.SqlCommand("Insert into ffpbal (btype,bgroup,ffp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = @bg and (bgroup = 'O +ve' or bgroup = 'O -ve')) group by bagno", conn)
        cmd.Parameters.AddWithValue("@bg", If(bg, ""))
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("Insert into rdpbal (btype,bgroup,rdp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = @bg and (bgroup = 'AB +ve' or bgroup = 'AB -ve')) group by bagno", conn)
        cmd.Parameters.AddWithValue("@bg", If(bg, ""))
        cmd.ExecuteNonQuery()

        conn.Close()
    End Sub
    ''' <summary>
    ''' Empties the six balance tables, then fills one per component type with rows grouped by bag
    ''' up to edt. bg "A", "B", "AB" or "O" limits every table to that letter's positive and
    ''' negative group, so "B" keeps "B +ve" and "B -ve". Any other value, including an empty
    ''' string, fills the tables without a group filter.
    ''' </summary>
    Sub BlStockAvail(ByVal edt As Date, ByVal bg As String)
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("delete from wbBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from pcvBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from ffpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from rdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from sdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from cryoBal", conn)
        cmd.ExecuteNonQuery()
        Dim unt, gr As String
        If bg = "A" Then
            unt = "A +ve"
            gr = "A -ve"
        Else
            If bg = "B" Then
                unt = "B +ve"
                gr = "B -ve"
            Else
                If bg = "AB" Then
                    unt = "AB +ve"
                    gr = "AB -ve"
                Else
                    If bg = "O" Then
                        unt = "O +ve"
                        gr = "O -ve"
                    Else
                        unt = "All"
                    End If
                End If
            End If
        End If
        If unt = "All" Then
            cmd = New SqlClient.SqlCommand("Insert into wbbal (btype,bgroup,wb,bstock,cdate,edate) select last(btype),last(bgroup),bagno,last(bstock),last(ctdate),last(edate) from BlRcomp where ((tdate <= #" & edt & "#) and comptype = 'WB') group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into pcvbal (btype,bgroup,pcv,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'PCV') group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into ffpbal (btype,bgroup,ffp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'FFP') " & _
                                           " group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into rdpbal (btype,bgroup,rdp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'RDP') group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into sdpbal (btype,bgroup,sdp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'SDP' ) group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into cryobal (btype,bgroup,cryo,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'CRYO') group by bagno", conn)
            cmd.ExecuteNonQuery()
        Else
            cmd = New SqlClient.SqlCommand("Insert into wbbal (btype,bgroup,wb,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where ((tdate <= #" & edt & "#) and comptype = 'WB' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into pcvbal (btype,bgroup,pcv,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'PCV' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into ffpbal (btype,bgroup,ffp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'FFP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into rdpbal (btype,bgroup,rdp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'RDP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) group by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into sdpbal (btype,bgroup,sdp,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "#) and comptype = 'SDP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) group by bagno", conn)
            cmd.ExecuteNonQuery()
            ' Only the cryo table adds a further condition, keeping rows whose bstock is 1.
            cmd = New SqlClient.SqlCommand("Insert into cryobal (btype,bgroup,cryo,bstock,cdate,edate) select last(btype),last(bgroup),(bagno),last(bstock),last(ctdate),last(edate) from BlRcomp where (( tdate <= #" & edt & "# and bstock = " & 1 & ") and comptype = 'CRYO' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) group by bagno", conn)
            cmd.ExecuteNonQuery()
        End If
        conn.Close()
    End Sub

    ''' <summary>
    ''' Empties the six balance tables and refills each from UntestedReg rows of its component type,
    ''' ordered by bag number.
    ''' </summary>
    Sub UntestBag(ByVal sdt As Date, ByVal edt As Date)
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("delete from wbBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from pcvBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from ffpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from rdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from sdpBal", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("delete from cryoBal", conn)
        cmd.ExecuteNonQuery()
        Dim bg As String
        Dim unt, gr As String
        If bg = "A" Then
            unt = "A +ve"
            gr = "A -ve"
        Else
            If bg = "B" Then
                unt = "B +ve"
                gr = "B -ve"
            Else
                If bg = "AB" Then
                    unt = "AB +ve"
                    gr = "AB -ve"
                Else
                    If bg = "O" Then
                        unt = "O +ve"
                        gr = "O -ve"
                    Else
                        unt = "All"
                    End If
                End If
            End If
        End If
        If unt = "All" Then
            cmd = New SqlClient.SqlCommand("Insert into wbbal (btype,bgroup,wb) select btype,bgroup,bagno from UntestedReg where comptype = 'WB' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into pcvbal (btype,bgroup,pcv) select btype,bgroup,bagno from UntestedReg where comptype = 'PCV' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into ffpbal (btype,bgroup,ffp) select btype,bgroup,bagno from UntestedReg where comptype = 'FFP'  order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into rdpbal (btype,bgroup,rdp) select btype,bgroup,bagno from UntestedReg where comptype = 'RDP' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into sdpbal (btype,bgroup,sdp) select btype,bgroup,bagno from UntestedReg where comptype = 'SDP' order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into cryobal (btype,bgroup,cryo) select btype,bgroup,bagno from UntestedReg where comptype = 'CRYO' order by bagno", conn)
            cmd.ExecuteNonQuery()
        Else
            cmd = New SqlClient.SqlCommand("Insert into wbbal (btype,bgroup,wb) select btype,bgroup,bagno from UntestedReg where comptype = 'WB' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into pcvbal (btype,bgroup,pcv) select btype,bgroup,bagno from UntestedReg where comptype = 'PCV' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into ffpbal (btype,bgroup,ffp) select btype,bgroup,bagno from UntestedReg where comptype = 'FFP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into rdpbal (btype,bgroup,rdp) select btype,bgroup,bagno from UntestedReg where comptype = 'RDP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into pcvbal (btype,bgroup,pcv) select btype,bgroup,bagno from UntestedReg where comptype = 'SDP' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
            cmd = New SqlClient.SqlCommand("Insert into cryobal (btype,bgroup,cryo) select btype,bgroup,bagno from UntestedReg where comptype = 'CRYO' and (bgroup = '" & unt & "' or bgroup = '" & gr & "')) order by bagno", conn)
            cmd.ExecuteNonQuery()
        End If
        conn.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds cprereg in an order that matters. The table is emptied. Then one row is inserted
    ''' per bag flagged sept with a component date from sdt to edt. Next, received quantities and
    ''' expiry dates are added for each component, and finally issue dates. The updates join on rows
    ''' already in cprereg, so they must follow the insert. This variant reads bag details through
    ''' DonarComp1 and bdonation.
    ''' </summary>
    Sub CompPreReg1(ByVal sdt As Date, ByVal edt As Date)
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("delete from cprereg ", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("INSERT INTO cprereg ( tdate, bagno, batchno, bgroup, ttime, qty,tname ,mo,etime) " & _
        "SELECT first(BlRcomp.ctdate), first(BlRcomp.bagno), first(bdonation.segno), first(BlrComp.bgroup), first(BlRcomp.stime), first(bdonation.bqty), first(BlRcomp.tname), first(BlRcomp.moff), first(BlRcomp.etime) FROM(DonarComp1) " & _
        "where (Blrcomp.sept = " & True & ") and (BlRcomp.ctdate >= #" & sdt & "# and BlRcomp.ctdate <= #" & edt & "#) GROUP BY BlRComp.bagno", conn)
        cmd.ExecuteNonQuery()

        ' Each received-component update fills its own pair of columns: WB sets wwb and wedt, PCV
        ' sets wpcv and pedt, and so on through CRYO's wcry and cedt.
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET  cprereg.wwb = BlrComp.rqty, cprereg.wedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='WB' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wpcv = BlrComp.rqty, cprereg.pedt = BlrComp.edate, cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='PCV' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wffp = BlrComp.rqty, cprereg.fedt = BlrComp.edate, cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='FFP' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wrdp = BlrComp.rqty, cprereg.redt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='RDP' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wsdp = BlrComp.rqty, cprereg.sedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='SDP' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wcry = BlrComp.rqty, cprereg.cedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='CRYO' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()

        ' Issue dates come from rows in mode Issued. Only the WB pass here also copies sept.
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.widt = BlrComp.tdate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='WB' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.pidt = BlrComp.tdate WHERE BlRComp.Comptype='PCV' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.fidt = BlrComp.tdate WHERE BlRComp.Comptype='FFP' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.ridt = BlrComp.tdate WHERE BlRComp.Comptype='RDP' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.sidt = BlrComp.tdate WHERE BlRComp.Comptype='SDP' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub

    ''' <summary>
    ''' Same passes in the same order as CompPreReg1, reading bag details through DonarComp and
    ''' DonarReg instead.
    ''' </summary>
    Sub CompPreReg(ByVal sdt As Date, ByVal edt As Date)
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("delete from cprereg ", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("INSERT INTO cprereg ( tdate, bagno, batchno, bgroup, ttime, qty,tname ,mo,etime) " & _
       "SELECT first(BlRcomp.ctdate), first(BlRcomp.bagno), first(DonarReg.segno), first(BlrComp.bgroup), first(BlRcomp.stime), first(DonarReg.bqty), first(BlRcomp.tname), first(BlRcomp.moff), first(BlRcomp.etime) FROM(DonarComp) " & _
       "where (Blrcomp.sept = " & True & ") and (BlRcomp.ctdate >= #" & sdt & "# and BlRcomp.ctdate <= #" & edt & "#) GROUP BY BlRComp.bagno", conn)
        cmd.ExecuteNonQuery()


        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET  cprereg.wwb = BlrComp.rqty, cprereg.wedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='WB' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wpcv = BlrComp.rqty, cprereg.pedt = BlrComp.edate, cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='PCV' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wffp = BlrComp.rqty, cprereg.fedt = BlrComp.edate, cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='FFP' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wrdp = BlrComp.rqty, cprereg.redt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='RDP' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wsdp = BlrComp.rqty, cprereg.sedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='SDP' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.wcry = BlrComp.rqty, cprereg.cedt = BlrComp.edate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='CRYO' and BlrComp.mode = 'Received'", conn)
        cmd.ExecuteNonQuery()

        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.widt = BlrComp.tdate , cprereg.sept = BlRcomp.sept WHERE BlRComp.Comptype='WB' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.pidt = BlrComp.tdate WHERE BlRComp.Comptype='PCV' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.fidt = BlrComp.tdate WHERE BlRComp.Comptype='FFP' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.ridt = BlrComp.tdate WHERE BlRComp.Comptype='RDP' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        cmd = New SqlClient.SqlCommand("UPDATE cprereg INNER JOIN BlrComp ON cprereg.bagno=BlrComp.bagno " & _
        "SET cprereg.sidt = BlrComp.tdate WHERE BlRComp.Comptype='SDP' and mode = 'Issued'", conn)
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub

    ''' <summary>
    ''' Category "02" reads gname from customer by cCustid, and every other code reads shmaster by
    ''' Custid. A null name gives "-". Unlike the lookups that start with conn.Close(), it reuses
    ''' conn if it is already open.
    ''' </summary>
    Function GardianName(ByVal custno As Integer, ByVal cod As String) As Object
        Conn_Status()
        If cod = "02" Then
            cmd = New SqlClient.SqlCommand("Select gname from customer where cCustid = " & custno & " and cCatcode = @cod", conn)
        Else
            cmd = New SqlClient.SqlCommand("Select gname from shmaster where Custid = " & custno & " and cCatcode = @cod", conn)
        End If
        cmd.Parameters.AddWithValue("@cod", If(cod, ""))
        If Not IsDBNull(cmd.ExecuteScalar) Then
            GardianName = cmd.ExecuteScalar
        Else
            GardianName = "-"
        End If
        conn.Close()
    End Function
    ''' <summary>
    ''' Next department number by maximum plus one, 1 for an empty dept table.
    ''' </summary>
    Function DeptNO() As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select max(deptno) from dept ", conn)
        If IsDBNull(cmd.ExecuteScalar) Then
            DeptNO = 1
        Else
            DeptNO = cmd.ExecuteScalar + 1
        End If
        conn.Close()
    End Function

    ''' <summary>
    ''' Highest cmncode under sub code csCode. With no row, the scalar is Nothing and CInt turns it
    ''' into 0. A null cmncode would make CInt throw.
    ''' </summary>
    Public Function cMnCode(ByVal csCode As Integer) As Integer
        conn.Close()
        Conn_Status()
        cmd = New SqlClient.SqlCommand("Select top 1 cmncode from Acmaster where csbcode ='" & csCode & "' order by cmncode desc", conn)
        cMnCode = CInt(cmd.ExecuteScalar)
        conn.Close()
    End Function
    ''' <summary>
    ''' Fixed-pattern form of BankCodeAdd: accounts with sub code 10101, again without 1005.
    ''' </summary>
    Sub BankCodeAdd(ByVal cmb As ComboBox)
        conn.Close()
        Conn_Status()
        cmb.Items.Clear()
        cmd = New SqlClient.SqlCommand("Select * from acmaster where csbcode like '10101' and deleted = " & False & " order by cmncode", conn)
        dr = cmd.ExecuteReader()
        Do While dr.Read()
            If dr("cmncode") <> 1005 Then cmb.Items.Add(dr("cmncode").ToString + " " + dr("cmnname"))
        Loop
        dr.Close()
        conn.Close()
    End Sub


    ''' <summary>
    ''' Writes one exetrans row. tcd = 0 uses the tot1 column and any other tcd uses tot2. Within
    ''' each, mcd = 0 picks camt or damt and any other mcd picks tcamt or tdamt. The same amount
    ''' also becomes the balance. For example, tcd 0, mcd 3 and camt 500 write tcamt 500, tot1 500
    ''' and balance 500.
    ''' </summary>
    Sub ExeTrans_Insert(ByVal cod As String, ByVal cid As Integer, ByVal mac As Integer, ByVal camt As Integer, ByVal tdt As Date, ByVal bal As Integer, ByVal md As String, ByVal vn As Integer, ByVal stat As String, ByVal part As String, ByVal type As String, ByVal ctnm As String, ByVal acn As Integer, ByVal brd As Integer, ByVal cnm As String, ByVal mcd As Integer, ByVal chq As String, ByVal tcd As Integer)
        conn.Close()
        Conn_Status()
        If tcd = 0 Then
            If mcd = 0 Then
                cmd = New SqlClient.SqlCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,camt,tot1,balance,tdate,mode,vno,status,parti,type,chqno) values (@cod,@ctnm," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', @md," & vn & ",@stat,@part, @type,@chq)", conn)
            Else
                cmd = New SqlClient.SqlCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,tcamt,tot1,balance,tdate,mode,vno,status,parti,type,chqno) values (@cod,@ctnm," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', @md," & vn & ",@stat,@part, @type,@chq)", conn)
            End If
        Else
            If mcd = 0 Then
                cmd = New SqlClient.SqlCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,damt,tot2,balance,tdate,mode,vno,status,parti,type,chqno) values (@cod,@ctnm," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', @md," & vn & ",@stat,@part, @type,@chq)", conn)
            Else
                cmd = New SqlClient.SqlCommand("Insert into exetrans(cCatcode,catname,custid,acnum,macno,tdamt,tot2,balance,tdate,mode,vno,status,parti,type,chqno) values (@cod,@ctnm," & cid & "," & acn & "," & mac & "," & camt & "," & camt & "," & camt & ",'" & tdt & "', @md," & vn & ",@stat,@part, @type,@chq)", conn)
            End If
        End If
        ' Text values go in as parameters, with Nothing sent as an empty string. The numbers and
        ' the date are joined into the SQL text, and the date is written in the current culture.
        cmd.Parameters.AddWithValue("@cod", If(cod, ""))
        cmd.Parameters.AddWithValue("@ctnm", If(ctnm, ""))
        cmd.Parameters.AddWithValue("@md", If(md, ""))
        cmd.Parameters.AddWithValue("@stat", If(stat, ""))
        cmd.Parameters.AddWithValue("@part", If(part, ""))
        cmd.Parameters.AddWithValue("@type", If(type, ""))
        cmd.Parameters.AddWithValue("@chq", If(chq, ""))
        cmd.ExecuteNonQuery()
        conn.Close()
    End Sub
End Class
End Namespace
