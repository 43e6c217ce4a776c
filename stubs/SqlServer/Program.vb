' Stand-in for SQL Server, part 3: the listener and one session a client connection. It takes
' the SQL logins of logins.txt and Windows logins through Kerberos (Gss.vb), opens one SQLite
' file a database name (made from the library's schema when new) and answers batches and
' sp_executesql with what SQLite returns.
'   mono SqlServerStandIn.exe <data folder> <schema.sql> <logins.txt> [port]
Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Mono.Data.Sqlite

Module Program
    Friend DataFolder, SchemaFile As String
    Friend Logins As New Dictionary(Of String, String)
    Friend ReadOnly CreateLock As New Object

    Sub Main(ByVal args As String())
        DataFolder = args(0)
        SchemaFile = args(1)
        For Each line In File.ReadAllLines(args(2))
            Dim parts = line.Trim().Split({" "c, vbTab}, 2, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length = 2 AndAlso Not parts(0).StartsWith("#") Then Logins(parts(0)) = parts(1)
        Next
        Directory.CreateDirectory(DataFolder)
        SqliteFunction.RegisterFunction(GetType(FirstFunction))
        SqliteFunction.RegisterFunction(GetType(LastFunction))
        ' Only the loopback address is bound, so clients on other machines cannot connect; a SQL
        ' Server instance with TCP enabled listens on its configured addresses.
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 3, CInt(args(3)), 1433))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on " & listener.LocalEndpoint.ToString())
        Do
            Dim client = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Call New Session(client).Run())
            t.IsBackground = True
            t.Start()
        Loop
    End Sub
End Module

''' <summary>
''' first and last are aggregates that SQL Server does not have; they are registered so that SQLite
''' accepts them, and last keeps the value of the last row stepped.
''' </summary>
<SqliteFunction(Name:="first", Arguments:=1, FuncType:=FunctionType.Aggregate)>
Public Class FirstFunction
    Inherits SqliteFunction
    Public Overrides Sub [Step](ByVal args As Object(), ByVal stepNumber As Integer, ByRef contextData As Object)
        If stepNumber = 1 Then contextData = args(0)
    End Sub
    Public Overrides Function Final(ByVal contextData As Object) As Object
        Return contextData
    End Function
End Class

<SqliteFunction(Name:="last", Arguments:=1, FuncType:=FunctionType.Aggregate)>
Public Class LastFunction
    Inherits SqliteFunction
    Public Overrides Sub [Step](ByVal args As Object(), ByVal stepNumber As Integer, ByRef contextData As Object)
        contextData = args(0)
    End Sub
    Public Overrides Function Final(ByVal contextData As Object) As Object
        Return contextData
    End Function
End Class

Public Class Session
    Private ReadOnly client As TcpClient
    Private ReadOnly channel As TdsChannel
    Private db As SqliteConnection
    Private ReadOnly views As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal c As TcpClient)
        client = c
        channel = New TdsChannel(c.GetStream())
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim payload = channel.ReadMessage(type)
                If payload Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : PreLogin()
                    Case &H10 : If Not Login(payload) Then Exit Do
                    Case &H1 : Batch(payload)
                    Case &H3 : Rpc(payload)
                    Case &H6
                        Dim w As New TdsWriter
                        w.Done(&HFD, &H20, 0, 0)
                        channel.Send(4, w.ToArray())
                    Case Else
                        Dim w As New TdsWriter
                        w.Done(&HFD, 0, 0, 0)
                        channel.Send(4, w.ToArray())
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            If db IsNot Nothing Then db.Dispose()
            client.Close()
        End Try
    End Sub

    Private Sub PreLogin()
        ' VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS (off).
        Dim options = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {}, New Byte() {0}}
        Dim w As New TdsWriter
        Dim offset = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            w.U8(i)
            w.Raw({CByte(offset \ 256), CByte(offset Mod 256), 0, CByte(options(i).Length)})
            offset += options(i).Length
        Next
        w.U8(&HFF)
        For Each o In options
            w.Raw(o)
        Next
        channel.Send(4, w.ToArray())
    End Sub

    Private Function Login(ByVal p As Byte()) As Boolean
        Dim r As New TdsReader(p)
        Dim field = Function(at As Integer) As String
                        r.Pos = at
                        Dim off = r.U16(), len = r.U16()
                        Return Encoding.Unicode.GetString(p, off, len * 2)
                    End Function
        Dim user = field(40)
        r.Pos = 44
        Dim pOff = r.U16(), pLen = r.U16()
        Dim pw(pLen * 2 - 1) As Byte
        For i As Integer = 0 To pw.Length - 1
            Dim b = p(pOff + i) Xor &HA5
            pw(i) = CByte(((b And &HF) << 4) Or (b >> 4))
        Next
        Dim password = Encoding.Unicode.GetString(pw)
        Dim database = field(68)
        ' An empty database name opens master here, where SQL Server opens the login's default
        ' database.
        If database = "" Then database = "master"
        Dim size = BitConverter.ToInt32(p, 8)

        Dim w As New TdsWriter
        If (p(25) And &H80) <> 0 Then
            r.Pos = 78
            Dim sOff = r.U16(), sLen = r.U16()
            If sLen = &HFFFF Then sLen = BitConverter.ToInt32(p, 90)
            Dim sspi(sLen - 1) As Byte
            Array.Copy(p, sOff, sspi, 0, sLen)
            Return WindowsLogin(sspi, database, size)
        End If
        ' The user name is looked up case-sensitively, because the dictionary uses the default
        ' comparer; SQL Server matches login names by the server collation, which is usually
        ' case-insensitive.
        If Not Logins.ContainsKey(user) OrElse Logins(user) <> password Then
            w.Error(18456, 14, "Login failed for user '" & user & "'.")
            w.Done(&HFD, 2, 0, 0)
            channel.Send(4, w.ToArray())
            Return False
        End If
        Welcome(w, database, size)
        Return True
    End Function

    ''' <summary>A Windows login: the SSPI token exchange, then the same welcome.</summary>
    Private Function WindowsLogin(ByVal token As Byte(), ByVal database As String, ByVal size As Integer) As Boolean
        Using gss As New GssAcceptor
            Do
                Dim w As New TdsWriter
                Dim reply As Byte()
                Try
                    reply = gss.Accept(token)
                Catch ex As UnauthorizedAccessException
                    Console.Error.WriteLine(ex.Message)
                    w.Error(18452, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.")
                    w.Done(&HFD, 2, 0, 0)
                    channel.Send(4, w.ToArray())
                    Return False
                End Try
                If reply.Length > 0 Then
                    w.U8(&HED)
                    w.U16(reply.Length)
                    w.Raw(reply)
                End If
                ' gss.User is never compared with any login, so any client whose token GSSAPI
                ' accepts is logged in; SQL Server also needs a login for that Windows account or
                ' its group.
                If gss.Complete Then
                    Welcome(w, database, size)
                    Return True
                End If
                channel.Send(4, w.ToArray())
                Dim type As Byte
                token = channel.ReadMessage(type)
                If token Is Nothing Then Return False
            Loop
        End Using
    End Function

    Private Sub Welcome(ByVal w As TdsWriter, ByVal database As String, ByVal size As Integer)
        OpenDatabase(database)
        w.EnvChange(1, database, "master")
        w.CollationChange()
        w.EnvChange(4, size.ToString(), channel.PacketSize.ToString())
        w.LoginAck()
        w.Done(&HFD, 0, 0, 0)
        channel.Send(4, w.ToArray())
        channel.PacketSize = size
    End Sub

    Private Sub OpenDatabase(ByVal name As String)
        Dim path = IO.Path.Combine(DataFolder, name & ".db")
        SyncLock CreateLock
            ' A database name that has no file yet is created from the schema file here, where SQL
            ' Server refuses the login with error 4060.
            Dim isNew = Not File.Exists(path)
            db = New SqliteConnection("Data Source=" & path & ";Default Timeout=30")
            db.Open()
            If isNew Then
                Using cmd = db.CreateCommand()
                    cmd.CommandText = File.ReadAllText(SchemaFile)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        End SyncLock
        Using cmd = db.CreateCommand()
            cmd.CommandText = "select name, sql from sqlite_master where type = 'view'"
            Using rd = cmd.ExecuteReader()
                Do While rd.Read()
                    Dim m = Regex.Match(rd.GetString(1), "\bas\s+select\s+\*\s+from\s+(.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    If m.Success Then views(rd.GetString(0)) = m.Groups(1).Value.Trim()
                Loop
            End Using
        End Using
    End Sub

    Private Shared Function SkipHeaders(ByVal p As Byte()) As Integer
        Return BitConverter.ToInt32(p, 0)
    End Function

    Private Sub Batch(ByVal p As Byte())
        Dim start = SkipHeaders(p)
        Dim sql = Encoding.Unicode.GetString(p, start, p.Length - start)
        Dim w As New TdsWriter
        Execute(sql, New Dictionary(Of String, Object), w, &HFD)
        channel.Send(4, w.ToArray())
    End Sub

    Private Sub Rpc(ByVal p As Byte())
        Dim r As New TdsReader(p, SkipHeaders(p))
        Dim nameLen = r.U16()
        ' The procedure name or id is read and dropped, so every RPC runs as sp_executesql does:
        ' the first value is the SQL and the second holds the declarations, whatever procedure the
        ' client named, and the return status sent afterwards is always 0.
        If nameLen = &HFFFF Then r.U16() Else r.Chars(nameLen)
        r.U16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        Do While Not r.AtEnd
            Dim name = r.Chars(r.U8())
            r.U8()
            values.Add(New KeyValuePair(Of String, Object)(name, ParamValue.Read(r)))
        Loop
        ' Values without a name (FreeTDS sends them so) take the names of the declarations in order.
        Dim declared = If(values.Count > 1, Regex.Matches(values(1).Value.ToString(), "@\w+").Cast(Of Match)().Select(Function(m) m.Value).ToList(), New List(Of String))
        Dim parameters As New Dictionary(Of String, Object)
        For i As Integer = 2 To values.Count - 1
            parameters(If(values(i).Key = "" AndAlso i - 2 < declared.Count, declared(i - 2), values(i).Key)) = values(i).Value
        Next
        Dim w As New TdsWriter
        Execute(values(0).Value.ToString(), parameters, w, &HFF)
        w.U8(&H79)
        w.I32(0)
        w.Done(&HFE, 0, 0, 0)
        channel.Send(4, w.ToArray())
    End Sub

    ''' <summary>Runs one batch on SQLite and writes its result sets and counts.</summary>
    Private Sub Execute(ByVal sql As String, ByVal parameters As Dictionary(Of String, Object), ByVal w As TdsWriter, ByVal doneToken As Byte)
        ' Inside a procedure (DONEINPROC) the DONEPROC still follows, so every count says "more".
        Dim more = If(doneToken = &HFF, 1, 0)
        Try
            Using cmd = db.CreateCommand()
                cmd.CommandText = Dialect.Rewrite(sql, views)
                If cmd.CommandText.Trim() = "" Then
                    w.Done(doneToken, more, 0, 0)
                    Return
                End If
                For Each p In parameters
                    cmd.Parameters.AddWithValue(p.Key, If(TypeOf p.Value Is Date, Dialect.ToStored(p.Value), p.Value))
                Next
                Dim rows As Long = 0
                Using rd = cmd.ExecuteReader()
                    Do
                        If rd.FieldCount > 0 Then
                            rows = WriteResult(rd, w)
                            w.Done(doneToken, &H11, &HC1, rows)
                        End If
                    Loop While rd.NextResult()
                    If rd.RecordsAffected >= 0 Then w.Done(doneToken, &H10 Or more, 0, rd.RecordsAffected) Else w.Done(doneToken, more, 0, 0)
                End Using
            End Using
        Catch ex As SqliteException
            ' Every SQLite failure is reported as error 50000 with SQLite's own message, and not
            ' with the number and text that SQL Server gives for that fault.
            w.Error(50000, 16, ex.Message.Replace(vbCr, " ").Replace(vbLf, " "))
            w.Done(doneToken, 2 Or more, 0, 0)
        Catch ex As FormatException
            w.Error(241, 16, ex.Message)
            w.Done(doneToken, 2 Or more, 0, 0)
        End Try
    End Sub

    Private Shared Function WriteResult(ByVal rd As SqliteDataReader, ByVal w As TdsWriter) As Long
        Dim names As New List(Of String)
        For i As Integer = 0 To rd.FieldCount - 1
            names.Add(rd.GetName(i))
        Next
        Dim rows As New List(Of Object())
        Do While rd.Read()
            Dim values(rd.FieldCount - 1) As Object
            rd.GetValues(values)
            rows.Add(values)
        Loop
        ' Column types are inferred from the values in the result set, not taken from the table's
        ' declared types as SQL Server does, and only bit, int, bigint, float, datetime and
        ' nvarchar are ever reported.
        Dim kinds = Enumerable.Range(0, names.Count).Select(Function(i) KindOf(rows.Select(Function(v) v(i)), rd.GetFieldType(i))).ToList()
        w.ColumnMetadata(names, kinds)
        For Each values In rows
            w.Row(values, kinds)
        Next
        Return rows.Count
    End Function

    ''' <summary>The column's kind from its values, or from its declared type when all are null.</summary>
    Private Shared Function KindOf(ByVal values As IEnumerable(Of Object), ByVal declared As Type) As ColumnKind
        Dim present = values.Where(Function(v) v IsNot Nothing AndAlso Not TypeOf v Is DBNull).ToList()
        Dim types = If(present.Count = 0, {declared}.ToList(), present.Select(Function(v) v.GetType()).ToList())
        Dim integral = {GetType(Byte), GetType(Short), GetType(Integer), GetType(Long)}
        If types.All(Function(t) t Is GetType(Boolean)) Then Return ColumnKind.Bit
        If types.All(Function(t) integral.Contains(t)) Then
            Return If(present.All(Function(v) Convert.ToInt64(v) >= Integer.MinValue AndAlso Convert.ToInt64(v) <= Integer.MaxValue), ColumnKind.Int, ColumnKind.BigInt)
        End If
        If types.All(Function(t) integral.Contains(t) OrElse t Is GetType(Double) OrElse t Is GetType(Single) OrElse t Is GetType(Decimal)) Then Return ColumnKind.Float
        If types.All(Function(t) t Is GetType(Date)) Then Return ColumnKind.DateTime
        If present.Count > 0 AndAlso present.All(Function(v) TypeOf v Is String AndAlso Regex.IsMatch(v, "^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}$")) Then Return ColumnKind.DateTime
        Return ColumnKind.NVarChar
    End Function
End Class

''' <summary>Reads one RPC parameter value after its TYPE_INFO.</summary>
Public Module ParamValue
    Public Function Read(ByVal r As TdsReader) As Object
        Dim type = r.U8()
        Select Case type
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24
                r.U8()
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Return Fixed(type, r.Bytes(len))
            Case &H6A, &H6C
                r.U8() : r.U8()
                Dim scale = r.U8()
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim sign = r.U8()
                Dim mag = r.Bytes(len - 1)
                Dim value = New Numerics.BigInteger(mag.Concat({CByte(0)}).ToArray())
                Dim d = CDec(value) / CDec(Math.Pow(10, scale))
                Return If(sign = 1, d, -d)
            Case &H2A
                Dim scale = r.U8()
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim b = r.Bytes(len)
                Dim units As Long = 0
                For i As Integer = len - 4 To 0 Step -1
                    units = units * 256 + b(i)
                Next
                Dim days = b(len - 3) + b(len - 2) * 256 + b(len - 1) * 65536
                Return New Date(1, 1, 1).AddDays(days).AddTicks(CLng(units * Math.Pow(10, 7 - scale)))
            Case &H28
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Dim b = r.Bytes(3)
                Return New Date(1, 1, 1).AddDays(b(0) + b(1) * 256 + b(2) * 65536)
            Case &HE7, &HA7, &HEF, &HAF, &HA5, &HAD
                Dim maxLen = r.U16()
                If type <> &HA5 AndAlso type <> &HAD Then r.Bytes(5)
                Dim data As Byte()
                If maxLen = &HFFFF Then
                    data = Plp(r)
                Else
                    Dim len = r.U16()
                    data = If(len = &HFFFF, Nothing, r.Bytes(len))
                End If
                If data Is Nothing Then Return DBNull.Value
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(data)
                If type = &HA7 OrElse type = &HAF Then Return Encoding.GetEncoding(1252).GetString(data)
                Return data
            Case &H63, &H23, &H22
                r.U32()
                If type <> &H22 Then r.Bytes(5)
                Dim len = r.U32()
                If len = &HFFFFFFFFUI Then Return DBNull.Value
                Dim data = r.Bytes(CInt(len))
                If type = &H63 Then Return Encoding.Unicode.GetString(data)
                If type = &H23 Then Return Encoding.GetEncoding(1252).GetString(data)
                Return data
            Case &H30 : Return Fixed(&H26, r.Bytes(1))
            Case &H34 : Return Fixed(&H26, r.Bytes(2))
            Case &H38 : Return Fixed(&H26, r.Bytes(4))
            Case &H7F : Return Fixed(&H26, r.Bytes(8))
            Case &H3E : Return Fixed(&H6D, r.Bytes(8))
            Case &H3B : Return Fixed(&H6D, r.Bytes(4))
            Case &H32 : Return Fixed(&H68, r.Bytes(1))
            Case &H3D : Return Fixed(&H6F, r.Bytes(8))
            Case Else
                ' Rpc reads parameters outside the error handling in Execute, so a parameter of
                ' any type not listed here ends the session; SQL Server reads every TDS parameter
                ' type.
                Throw New FormatException("TDS type " & Hex(type) & " is not read by this stand-in")
        End Select
    End Function

    Private Function Plp(ByVal r As TdsReader) As Byte()
        Dim total = BitConverter.ToUInt64(r.Bytes(8), 0)
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim data As New MemoryStream
        Do
            Dim chunk = CInt(r.U32())
            If chunk = 0 Then Exit Do
            data.Write(r.Bytes(chunk), 0, chunk)
        Loop
        Return data.ToArray()
    End Function

    Private Function Fixed(ByVal type As Byte, ByVal b As Byte()) As Object
        Select Case type
            Case &H26
                Select Case b.Length
                    Case 1 : Return CLng(b(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case &H68 : Return b(0) <> 0
            Case &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
            Case &H6F
                If b.Length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(BitConverter.ToUInt32(b, 4) / 0.3)
            Case &H6E
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Return (CLng(BitConverter.ToInt32(b, 0)) << 32 Or BitConverter.ToUInt32(b, 4)) / 10000D
            Case Else
                Return New Guid(b).ToString()
        End Select
    End Function
End Module
