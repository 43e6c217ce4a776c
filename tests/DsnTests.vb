Imports System.IO
Imports Applications.namespace1

''' <summary>
''' SqlConnect's ODBC data source "pats", written through SQLConfigDataSource into the
''' user data sources of the run (ODBCINI), then used by Connect(odname).
''' </summary>
Public Class DsnTests
    Private ReadOnly db As New SqlConnect(Server, NewDatabaseName(), "tester", "secret")
    ''' <summary>
    ''' The user data source file that CreateSqlUserDSN and CreateUserDSN are expected to write.
    ''' </summary>
    Private ReadOnly userSources As String = Environment.GetEnvironmentVariable("ODBCINI")

    ''' <summary>
    ''' Returns the "[pats]" section from its header up to the next line that starts with "[", or up
    ''' to the end of the file. Returns Nothing when there is no such section, which the removal
    ''' checks rely on.
    ''' </summary>
    Private Function Pats() As String
        Dim text = File.ReadAllText(userSources)
        Dim at = text.IndexOf("[pats]")
        If at < 0 Then Return Nothing
        ' Searching from one past the header skips the header's own bracket. Looking for a line
        ' feed before "[" means only a bracket at the start of a line ends the section.
        Dim [next] = text.IndexOf(vbLf & "[", at + 1)
        Return If([next] < 0, text.Substring(at), text.Substring(at, [next] - at))
    End Function

    <Fact>
    Public Sub SqlServerSourceIsMadeUsedAndRemoved()
        Dim database = NewDatabaseName()
        ' Making the source must not open any message box.
        Assert.Empty(Messages(Sub() db.CreateSqlUserDSN(database)))
        Dim source = Pats()
        Assert.Contains("Driver=SQL Server", source)
        Assert.Contains("SERVER=.\SQLEXPRESS", source)
        Assert.Contains("DATABASE=" & database, source)
        Assert.Contains("TRUSTED_CONNECTION=True", source)

        ' Connecting by source name must reach the database written into the source. The next row
        ' must then come back as one more than the inserted 8 when read over ODBC.
        db.Connect("pats")
        Assert.Equal(database, db.BlConn.Database)
        db.OdbcNonQuery("insert into dept(deptno) values (8)")
        Assert.Equal(9, db.DeptNO())

        db.RemoveSqlUserDSN()
        Assert.Null(Pats())
    End Sub

    <Fact>
    Public Sub AccessSourceIsAddedAndRemoved()
        ' The Access source keeps the file path as given, so the removal below has to pass the
        ' same path.
        db.CreateUserDSN("/data/ledger.mdb")
        Dim source = Pats()
        Assert.Contains("Driver=Microsoft Access Driver (*.mdb, *.accdb)", source)
        Assert.Contains("DBQ=/data/ledger.mdb", source)
        db.RemoveUserDSN("/data/ledger.mdb")
        Assert.Null(Pats())
    End Sub
End Class
