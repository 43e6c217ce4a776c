Imports System.Data.SqlClient
Imports Applications.namespace1

''' <summary>
''' SqlConnectDatabase on the SQL Server stand-in: SQL logins, the SqlConnect overloads
''' and WebConnect.
''' </summary>
Public Class SqlConnectDatabaseTests
    Private ReadOnly db As SqlConnectDatabase = OpenDatabase()

    <Fact>
    Public Sub ConnectsWithSqlLoginsAndReopens()
        ' The constructor leaves the connection open. Connect, Conn_Status and WebConn_Status each
        ' reopen it after a Close.
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
        db.BlConn.Close()
        db.Connect()
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
        db.BlConn.Close()
        db.Conn_Status()
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
        db.BlConn.Close()
        db.WebConn_Status()
        Assert.Equal(ConnectionState.Open, db.BlConn.State)

        db.SqlNonQuery("insert into dept(deptno) values (4)")
        Dim name = db.BlConn.Database
        ' A wrong password throws. The next login must reconnect to the same database, so the row
        ' inserted before is still seen and the next number is 5.
        Assert.Throws(Of SqlException)(Sub() db.SqlConnect("appuser", "wrong"))
        db.SqlConnect("tester", "secret")
        Assert.Equal(name, db.BlConn.Database)
        Assert.Equal(5, db.DeptNO())
        ' The single-argument overload also keeps the current database.
        db.SqlConnect("app")
        Assert.Equal(5, db.DeptNO())

        ' WebConnect switches this connection to the database named "bb" and leaves it open.
        db.WebConnect()
        Assert.Equal("bb", db.BlConn.Database)
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
    End Sub

    <Fact>
    Public Sub RefusesAnUnknownLogin()
        ' Login failure is raised by the constructor itself, so no object is returned.
        Dim ex = Assert.Throws(Of SqlException)(Function() New SqlConnectDatabase(Server, NewDatabaseName(), "tester", "wrong"))
        Assert.Contains("Login failed for user 'tester'.", ex.Message)
    End Sub

End Class
