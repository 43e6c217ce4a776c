''' <summary>
''' Lookups and raw queries through both data helpers on the SQL Server stand-in, seeded
''' through the library's own SqlNonQuery or OdbcNonQuery.
''' </summary>
Public MustInherit Class DataLookupTests
    Inherits DataHelperTests

    ''' <summary>
    ''' Each Fact runs in both subclasses below, once with odbc False and once with True.
    ''' </summary>
    Protected Sub New(ByVal odbc As Boolean)
        MyBase.New(odbc)
    End Sub

    <Fact>
    Public Sub NextNumbersStartAtOneAndFollowTheHighest()
        Assert.Equal({1, 1, 1, 1, 1, 1, 1, 1}, {db.InvNo(), db.Icode("RM"), db.Dcode(), db.NewDcode(), db.Pid(), db.ReqNo(), db.DeptNO(), db.VoucNo()})
        Assert.Equal(0, db.cMnCode(10101))

        Seed("insert into InvMaster(invno) values (41)")
        ' FG's 70 is in the same table, but Icode("RM") follows only RM's 7, giving 8.
        Seed("insert into rawmaster(matcode, matcode1) values ('RM', 7)")
        Seed("insert into rawmaster(matcode, matcode1) values ('FG', 70)")
        Seed("insert into DonarInf(donarid, ycode, rdate) values (12, 3, '10-04-2024')")
        Seed("insert into Bdonation(donarid, bagno, tdate) values (20, 8, '10-04-2024')")
        Seed("insert into PatientInf(Pid, ycode, rdate) values (30, 5, '10-04-2024')")
        Seed("insert into Brequest(reqno) values (9)")
        Seed("insert into dept(deptno) values (2)")
        ' Only today's voucher counts: VoucNo gives 7 from vno 6 and ignores the 50 dated
        ' yesterday.
        Seed("insert into transmaster(vno, tdate) values (6, '" & Date.Today & "')")
        Seed("insert into transmaster(vno, tdate) values (50, '" & Date.Today.AddDays(-1) & "')")
        ' cMnCode gives the highest code under subgroup 10101 itself, 1007, not one more.
        Seed("insert into acmaster(cmncode, csbcode) values (1002, '10101')")
        Seed("insert into acmaster(cmncode, csbcode) values (1007, '10101')")
        Seed("insert into BlIssue(billno, idate) values (15, '11-04-2024')")
        Seed("insert into BlSample(sid, tdate) values (25, '11-04-2024')")
        ' The others give the highest stored value plus one: invno 41 becomes 42, DonarInf's
        ' donarid 12 becomes 13 and Bdonation's donarid 20 becomes 21. Likewise Pid goes from 30
        ' to 31, reqno from 9 to 10 and deptno from 2 to 3.
        Assert.Equal({42, 8, 13, 21, 31, 10, 3, 7, 1007}, {db.InvNo(), db.Icode("RM"), db.Dcode(), db.NewDcode(), db.Pid(), db.ReqNo(), db.DeptNO(), db.VoucNo(), db.cMnCode(10101)})

        ' The year-scoped numbers count only rows dated inside the range.
        Dim fy = {#4/1/2024#, #3/31/2025#}
        Dim before = {#4/1/2023#, #3/31/2024#}
        ' The April 2024 rows fall inside 1 April 2024 to 31 March 2025: ycode 3 gives 4,
        ' Bdonation's bagno 8 gives 9, PatientInf's ycode 5 gives 6, billno 15 gives 16 and sid 25
        ' gives 26. The year before holds no row, so each number starts at 1.
        Assert.Equal({4, 9, 6, 16, 26}, {db.DYcode(fy(0), fy(1)), db.NewDYcode(fy(0), fy(1)), db.PYcode(fy(0), fy(1)), db.BillNo(fy(0), fy(1)), db.SampleNo(fy(0), fy(1))})
        Assert.Equal({1, 1, 1, 1, 1}, {db.DYcode(before(0), before(1)), db.NewDYcode(before(0), before(1)), db.PYcode(before(0), before(1)), db.BillNo(before(0), before(1)), db.SampleNo(before(0), before(1))})
    End Sub

    <Fact>
    Public Sub LooksUpNamesAndFallsBackWhenNull()
        Seed("insert into acmaster(cmncode, cmnname, deleted) values (2001, 'Cash', False)")
        Seed("insert into acmaster(cmncode, cmnname, deleted) values (2002, NULL, False)")
        Seed("insert into customer(cCustid, cname, gname, cCatcode) values (3, 'Ravi', 'Mohan', '02')")
        Seed("insert into customer(cCustid, cname, gname, cCatcode) values (4, NULL, NULL, '02')")
        Seed("insert into shmaster(Custid, gname, cCatcode) values (3, 'Sita', '05')")
        Seed("insert into company(cocode, cname) values (11, 'Bluefield')")

        ' The fallbacks differ by lookup. GroupName gives "--" for a NULL name and Nothing for a
        ' missing code, while CustName gives "-" by id and category but "" in the overload that
        ' names its table; GardianName gives "-".
        Assert.Equal("Cash", db.GroupName(2001))
        Assert.Equal("--", db.GroupName(2002))
        Assert.Null(db.GroupName(2003))
        Assert.Equal("Ravi", db.CustName(3, "02"))
        Assert.Equal("-", db.CustName(4, "02"))
        Assert.Equal("Ravi", db.CustName("3", "customer", "x"))
        Assert.Equal("", db.CustName("4", "customer", "x"))
        ' The category picks the table: "02" reads customer's gname, while "05" reads shmaster's.
        Assert.Equal("Mohan", db.GardianName(3, "02"))
        Assert.Equal("Sita", db.GardianName(3, "05"))
        Assert.Equal("-", db.GardianName(4, "02"))
        Assert.Equal("Bluefield", db.CompanyName())
        Assert.Equal(11, db.CoCode())
    End Sub

    <Fact>
    Public Sub LedgerEntryGoesIntoTheColumnOfItsMode()
        Dim day = #5/10/2024#
        ' The Cash Cr entries land in camt and tot1 and the Bank Dr entries in damt and tot2,
        ' while a 1 in the sixteenth argument moves the amount to the t-prefixed column instead.
        ' In each of the four rows, balance equals the amount.
        db.ExeTrans_Insert("02", 3, 2001, 500, day, 0, "Cash", 1, "O", "Fees", "Cr", "Students", 9, 1, "Ravi", 0, "", 0)
        db.ExeTrans_Insert("02", 3, 2001, 600, day, 0, "Cash", 2, "O", "Fees", "Cr", "Students", 9, 1, "Ravi", 1, "", 0)
        db.ExeTrans_Insert("02", 3, 2001, 700, day, 0, "Bank", 3, "O", "Fees", "Dr", "Students", 9, 1, "Ravi", 0, "C12", 1)
        db.ExeTrans_Insert("02", 3, 2001, 800, day, 0, "Bank", 4, "O", "Fees", "Dr", "Students", 9, 1, "Ravi", 1, "C13", 1)
        ' coalesce shows NULL columns as '-', so each expected text marks which columns received
        ' the amount.
        Dim row = Function(vno As Integer) Scalar("select coalesce(camt,'-') || '/' || coalesce(tcamt,'-') || '/' || coalesce(damt,'-') || '/' || coalesce(tdamt,'-') || '/' || coalesce(tot1,'-') || '/' || coalesce(tot2,'-') || '/' || balance from exetrans where vno = " & vno)
        Assert.Equal("500/-/-/-/500/-/500", row(1))
        Assert.Equal("-/600/-/-/600/-/600", row(2))
        Assert.Equal("-/-/700/-/-/700/700", row(3))
        Assert.Equal("-/-/-/800/-/800/800", row(4))
        ' The date, the category and the cheque numbers are stored as passed, including the empty
        ' cheque number.
        Assert.Equal(4, Scalar("select count(*) from exetrans where tdate = #" & day & "# and catname = 'Students' and chqno in ('', 'C12', 'C13')"))
    End Sub

    <Fact>
    Public Sub FillsCombosWithTheirFallbacks()
        Seed("insert into acmaster(cmncode, cmnname, csbcode, deleted) values (1005, 'Suspense', '10101', False)")
        Seed("insert into acmaster(cmncode, cmnname, csbcode, deleted) values (1003, 'State Bank', '10101', False)")
        Seed("insert into acmaster(cmncode, cmnname, csbcode, deleted) values (1004, 'Old Bank', '10101', True)")
        Seed("insert into acmaster(cmncode, cmnname, csbcode, deleted) values (2001, 'Cash', '20101', False)")
        Dim cmb = NewCombo()
        ' Account 1004 is deleted and 1005 is reserved, so of the 10101 accounts only 1003 is
        ' listed. The combo is reused and each expected list holds only the latest fill, so every
        ' fill replaces the previous items.
        db.BankCodeAdd(cmb)
        Assert.Equal({"1003 State Bank"}, Items(cmb))
        ' The pattern "2%" brings up 2001 Cash and drops the 10101 accounts.
        db.BankCodeAdd(cmb, "2%")
        Assert.Equal({"2001 Cash"}, Items(cmb))
        db.GroupCodeAdd(cmb)
        ' The reserved accounts, such as 1005, are left out.
        Assert.Equal({"1003 State Bank", "2001 Cash"}, Items(cmb))

        Seed("insert into Statecode(stname) values ('Maharashtra')")
        Seed("insert into Statecode(stname) values ('Goa')")
        db.StateCodeAdd(cmb)
        ' The expected list is in name order, Goa first, though Maharashtra was inserted first.
        Assert.Equal({"Goa", "Maharashtra"}, Items(cmb))

        ' Only the flagged rows, or all of them when none is flagged.
        Seed("insert into distcode(dcode, dname, Region, dchk) values (1, 'Pune', 'West', False)")
        Seed("insert into distcode(dcode, dname, Region, dchk) values (2, 'Nagpur', 'East', False)")
        Seed("insert into talukacode(dcode, tcode, tname, tchk) values (1, 10, 'Haveli', False)")
        Seed("insert into talukacode(dcode, tcode, tname, tchk) values (1, 11, 'Mulshi', False)")
        Seed("insert into dispcode(dcode, tcode, dispcode, dispname, dchk) values (1, 10, 100, 'Wagholi', False)")
        Seed("insert into dispcode(dcode, tcode, dispcode, dispname, dchk) values (1, 10, 101, 'Lohegaon', False)")
        db.dist_info(cmb)
        ' With no row flagged, every row is listed: both districts, both regions, both talukas of
        ' district 1 and both dispensaries of taluka 10.
        Assert.Equal({"Nagpur", "Pune"}, Items(cmb))
        db.Div_info(cmb)
        Assert.Equal({"East", "West"}, Items(cmb))
        db.TalukaCodeAdd(cmb, 1)
        Assert.Equal({"10 Haveli", "11 Mulshi"}, Items(cmb))
        db.DispCodeAdd(cmb, 1, 10)
        Assert.Equal({"100 Wagholi", "101 Lohegaon"}, Items(cmb))

        Seed("update distcode set dchk = True where dcode = 2")
        Seed("update talukacode set tchk = True where tcode = 11")
        Seed("update dispcode set dchk = True where dispcode = 101")
        db.dist_info(cmb)
        ' With one row flagged in each table, only that row is listed: Nagpur with its region
        ' East, taluka 11 and dispensary 101.
        Assert.Equal({"Nagpur"}, Items(cmb))
        db.Div_info(cmb)
        Assert.Equal({"East"}, Items(cmb))
        db.TalukaCodeAdd(cmb, 1)
        Assert.Equal({"11 Mulshi"}, Items(cmb))
        db.DispCodeAdd(cmb, 1, 10)
        Assert.Equal({"101 Lohegaon"}, Items(cmb))

        ' West comes back from the unflagged Pune row, so the dchk flag set above doesn't filter
        ' this fill.
        db.Comb_Add_Data(cmb, "distcode", "Region")
        Assert.Equal({"East", "West"}, Items(cmb))
        ' SqlConnectDatabase's also opens the list; SqlConnect's leaves that to Comb_List.
        If Not UsesOdbc Then Assert.True(cmb.DroppedDown)
        cmb.SelectedIndex = 1
        db.Comb_List(cmb)
        Assert.Equal(-1, cmb.SelectedIndex)
        Assert.Equal(5, cmb.MaxDropDownItems)
        ' The combo sits on a form, which is disposed here.
        cmb.FindForm().Dispose()
    End Sub

    <Fact>
    Public Sub RunsRawQueriesAndRaisesFailingOnes()
        Seed("insert into InvMaster(invno) values (5)")
        Assert.Equal(5, Scalar("select invno from InvMaster"))
        ' Each helper has its own reader query, and either must return a reader whose column can
        ' be read by name.
        Dim rows = If(UsesOdbc, db.OdbcReaderQuery("select invno from InvMaster"), db.SqlReaderQuery("select invno from InvMaster"))
        Assert.True(rows.Read())
        Assert.Equal(5, CInt(rows("invno")))
        rows.Close()
        ' Closing the reader also leaves the helper's BlConn closed.
        Assert.Equal(ConnectionState.Closed, db.BlConn.State)
        ' The reader query also runs statements that return no rows; here the delete empties
        ' InvMaster.
        If UsesOdbc Then db.OdbcReaderQuery("delete from InvMaster") Else db.SqlReaderQuery("delete from InvMaster")
        Assert.Equal(0, Scalar("select count(*) from InvMaster"))
        ' With either provider, a failing statement surfaces as a DbException whose message names
        ' the missing table.
        Dim ex = Assert.ThrowsAny(Of Common.DbException)(Sub() Seed("insert into NoSuchTable values (1)"))
        Assert.Contains("NoSuchTable", ex.Message)
    End Sub
End Class

Public Class DataLookupOverSqlClient
    Inherits DataLookupTests
    ''' <summary>
    ''' Runs every Fact of DataLookupTests with odbc False.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub
End Class

Public Class DataLookupOverOdbc
    Inherits DataLookupTests
    ''' <summary>
    ''' Runs every Fact of DataLookupTests with odbc True.
    ''' </summary>
    Public Sub New()
        MyBase.New(True)
    End Sub
End Class
