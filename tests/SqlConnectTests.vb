Imports System.Data.Odbc
Imports Applications.namespace1

''' <summary>
''' SqlConnect (ODBC over FreeTDS) where it has members SqlConnectDatabase
''' lacks, on the SQL Server stand-in.
''' </summary>
Public Class SqlConnectTests
    Private ReadOnly db As New SqlConnect(Server, NewDatabaseName(), "tester", "secret")

    <Fact>
    Public Sub ConnectsWithAnSqlLoginAndReconnects()
        ' As with SqlClient, the constructor leaves the connection open, and Conn_Status reopens
        ' it after a Close.
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
        db.Connect()
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
        db.BlConn.Close()
        db.Conn_Status()
        Assert.Equal(ConnectionState.Open, db.BlConn.State)
        db.OdbcNonQuery("insert into dept(deptno) values (4)")
        Assert.Equal(5, db.DeptNO())

        ' Over ODBC a bad login surfaces as OdbcException, carrying the server's message.
        Dim ex = Assert.Throws(Of OdbcException)(Function() New SqlConnect(Server, NewDatabaseName(), "tester", "wrong"))
        Assert.Contains("Login failed for user 'tester'.", ex.Message)
    End Sub

    <Fact>
    Public Sub WindowsLoginAndWebConnectOpenThroughTheDriver()
        Dim name = NewDatabaseName()
        ' The constructor without user and password is expected to open the same database, since
        ' it sees the row inserted through the SQL login and returns 6 + 1.
        Dim sqlLogin As New SqlConnect(Server, name, "tester", "secret")
        sqlLogin.OdbcNonQuery("insert into dept(deptno) values (6)")
        Dim windows As New SqlConnect(Server, name)
        Assert.Equal(7, windows.DeptNO())

        ' After WebConnect the insert goes to the database named "vendordb", which a fresh
        ' connection to it then reads back as the next number 3.
        windows.WebConnect()
        windows.OdbcNonQuery("insert into dept(deptno) values (2)")
        Assert.Equal(3, New SqlConnect(Server, "vendordb", "tester", "secret").DeptNO())
    End Sub

    <Fact>
    Public Sub NextCustomerBranchAndBagNumbers()
        ' On empty tables the customer and bag-customer numbers start at 1, while BranchId2
        ' returns 2.
        Assert.Equal({1, 1, 2}, {db.CustId("02", "customer"), db.CustId1("05", "shmaster"), db.BranchId2()})
        ' With no branches, BranchId(0) gives 1 and BranchId(3) gives 3001.
        Assert.Equal({1, 3001}, {db.BranchId(0), db.BranchId(3)})
        db.OdbcNonQuery("insert into customer(cCustid, cCatcode) values (7, '02')")
        db.OdbcNonQuery("insert into customer(cCustid, cCatcode) values (70, '03')")
        db.OdbcNonQuery("insert into shmaster(Custid, cCatcode) values (9, '05')")
        db.OdbcNonQuery("insert into bcode(bcode, bname, bcode1, bcode2) values (3004, 'Kothrud', 3, 12)")
        ' Only rows of the asked category count: customer 70 in category '03' is ignored, so
        ' category '02' gives 7 + 1. The branch row's bcode2 of 12 gives 13.
        Assert.Equal({8, 10, 13}, {db.CustId("02", "customer"), db.CustId1("05", "shmaster"), db.BranchId2()})
        ' Once a branch exists, BranchId returns the highest bcode plus one (3005) whatever the
        ' argument.
        Assert.Equal({3005, 3005}, {db.BranchId(0), db.BranchId(3)})

        ' Camp bags are numbered up to 8000, the others above; an empty range starts at 8001.
        Dim fy = {#4/1/2024#, #3/31/2025#}
        Assert.Equal({8001, 8001}, {db.NewDYcode(fy(0), fy(1), "Camp"), db.NewDYcode(fy(0), fy(1), "Hospital")})
        ' Both dates fall inside the 1 Apr 2024 to 31 Mar 2025 range whether the server reads them
        ' day-first or month-first.
        db.OdbcNonQuery("insert into Bdonation(bagno, tdate) values (12, '10-04-2024')")
        db.OdbcNonQuery("insert into Bdonation(bagno, tdate) values (8003, '10-04-2024')")
        ' Camp numbering continues below 8000 (12 gives 13). Hospital numbering, and the overload
        ' without a type, continue above 8000 (8003 gives 8004).
        Assert.Equal({13, 8004, 8004}, {db.NewDYcode(fy(0), fy(1), "Camp"), db.NewDYcode(fy(0), fy(1), "Hospital"), db.NewDYcode(fy(0), fy(1))})
    End Sub

    <Fact>
    Public Sub LooksUpBranchAndCompanyLogin()
        ' An unknown branch code gives Nothing, while a branch whose name is NULL gives "-".
        Assert.Null(db.BranchName(3004))
        db.OdbcNonQuery("insert into bcode(bcode, bname) values (3004, 'Kothrud')")
        db.OdbcNonQuery("insert into bcode(bcode, bname) values (3005, NULL)")
        Assert.Equal("-", db.BranchName(3005))
        db.OdbcNonQuery("insert into Company(cocode, cname, UserId, Pass1, SenderId, CoName) values (1, 'Bluefield', 'admin', 'pw1', 'BLUEFD', 'Bluefield Pvt')")
        ' The company getters read the UserId, Pass1, SenderId and CoName columns of the Company
        ' row.
        Assert.Equal({"Kothrud", "admin", "pw1", "BLUEFD", "Bluefield Pvt"}, {db.BranchName(3004), db.CoUserName(), db.CoPassword(), db.CoSenderId(), db.CoName()})
    End Sub

    <Fact>
    Public Sub LedgerEntriesAreAddedThenModifiedInTheColumnOfTheirMode()
        Dim day = #5/10/2024#
        ' The eighth argument is the voucher number read back by row. The twelfth picks the
        ' column: 0 writes camt (or damt) and 1 writes tcamt (or tdamt). tot1 holds the amount for
        ' the credit entries and tot2 for the debit entries in either case.
        db.Trans_Add_camt(2001, 9, "Fees", day, 500, "O", 0, 1, "02", 3, 9, 0, "admin")
        db.Trans_Add_camt(2001, 9, "Fees", day, 600, "O", 0, 2, "02", 3, 9, 1, "admin")
        db.Trans_Add_damt(2001, 9, "Fees", day, 700, "Zm", 0, 3, "02", 3, 9, 0, "admin")
        db.Trans_Add_damt(2001, 9, "Fees", day, 800, "Zm", 0, 4, "02", 3, 9, 1, "admin")
        ' Joins status, the four amount columns, the two totals and the user with '/', showing '-'
        ' for NULL, so each entry can be compared as one string.
        Dim row = Function(vno As Integer) db.OdbcScalarQuery("select status || '/' || coalesce(camt,'-') || '/' || coalesce(tcamt,'-') || '/' || coalesce(damt,'-') || '/' || coalesce(tdamt,'-') || '/' || coalesce(tot1,'-') || '/' || coalesce(tot2,'-') || '/' || username from transmaster where vno = " & vno)
        Assert.Equal({"O/500/-/-/-/500/-/admin", "O/-/600/-/-/600/-/admin", "Zm/-/-/700/-/-/700/admin", "Zm/-/-/-/800/-/800/admin"}, {row(1), row(2), row(3), row(4)})

        ' A modification finds the entry by number and date and rewrites the amount in the column
        ' its mode flag names, keeping its total equal to it.
        db.Trans_Mod_camt(2001, 9, day, 550, 0, 1)
        db.Trans_Mod_camt(2001, 9, day, 650, 1, 2)
        db.Trans_Mod_damt(2001, 9, day, 750, 0, 3, day)
        db.Trans_Mod_damt(2001, 9, day, 850, 1, 4, day)
        Assert.Equal({"O/550/-/-/-/550/-/admin", "O/-/650/-/-/650/-/admin", "Zm/-/-/750/-/-/750/admin", "Zm/-/-/-/850/-/850/admin"}, {row(1), row(2), row(3), row(4)})
        ' An entry of another day is left as it was.
        db.Trans_Mod_camt(2001, 9, day.AddDays(1), 999, 0, 1)
        ' The entry of the other day keeps 550, so the update matched on the date as well as the
        ' number.
        Assert.Equal("O/550/-/-/-/550/-/admin", row(1))
    End Sub
End Class
