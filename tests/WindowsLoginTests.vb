Imports System.Data.SqlClient
Imports Applications.namespace1

''' <summary>
''' Windows login: Integrated Security through Kerberos, with the realm of
''' stubs/kerberos/setup that tests/run starts and the ticket it kinits.
''' </summary>
Public Class WindowsLoginTests
    <Fact>
    Public Sub WindowsLoginPathsOpenAndQuery()
        ' Each run gets a fresh database name, so the row inserted below is the only one in dept.
        Dim db As New SqlConnectDatabase(Server, NewDatabaseName())
        db.SqlNonQuery("insert into dept(deptno) values (6)")
        Assert.Equal(7, db.DeptNO())
        ' Reconnecting explicitly and repeating the DeptNO check shows the result also holds on
        ' the reopened connection.
        db.SqlConnect()
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
        Assert.Equal(7, db.DeptNO())
    End Sub

    <Fact>
    Public Sub WithoutATicketTheConstructorRaises()
        ' The caller's cache setting is saved so the Finally block can restore it and later tests
        ' keep the ticket.
        Dim cache = Environment.GetEnvironmentVariable("KRB5CCNAME")
        ' A random file name under the temp folder names a credential cache that holds no ticket.
        Environment.SetEnvironmentVariable("KRB5CCNAME", "FILE:" & IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        Try
            Dim ex = Assert.Throws(Of SqlException)(Function() New SqlConnectDatabase(Server, NewDatabaseName()))
            Assert.Contains("Kerberos", ex.Message)
        Finally
            Environment.SetEnvironmentVariable("KRB5CCNAME", cache)
        End Try
    End Sub
End Class
