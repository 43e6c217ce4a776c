
''' <summary>
''' Blood stock and the registers through both data helpers on the SQL Server
''' stand-in; the registers each class builds its own way are tested in its subclass.
''' </summary>
Public MustInherit Class BloodBankTests
    Inherits DataHelperTests

    ''' <summary>
    ''' The flag goes straight to DataHelperTests; the two concrete subclasses below pass False and
    ''' True, so each Fact here runs under both of them.
    ''' </summary>
    Protected Sub New(ByVal odbc As Boolean)
        MyBase.New(odbc)
    End Sub

    ''' <summary>
    ''' Every row gets btype 'Single', a ctdate equal to tdate, the expiry date 30-06-2024, and both
    ''' septed and sept True. The dates are day-month-year text, as ExpDate returning 30 June in the
    ''' first test shows.
    ''' </summary>
    Protected Sub Component(ByVal id As Integer, ByVal bagno As Integer, ByVal batch As String, ByVal comp As String, ByVal group As String, ByVal tdate As String, ByVal stock As Integer, ByVal bstock As Integer, ByVal rqty As Integer, ByVal mode As String)
        Seed("insert into BlRcomp(Id, bagno, batchno, comptype, btype, bgroup, tdate, ctdate, edate, stock, bstock, rqty, mode, septed, sept) values (" &
                       id & ", " & bagno & ", '" & batch & "', '" & comp & "', 'Single', '" & group & "', '" & tdate & "', '" & tdate & "', '30-06-2024', " &
                       stock & ", " & bstock & ", " & rqty & ", '" & mode & "', True, True)")
    End Sub

    <Fact>
    Public Sub ReadsStockAsOfADate()
        ' Batch A1 is received on 1 May with stock 10 and bstock 3, and a row with stock 9 and
        ' bstock 1 follows on 5 May; batch B1 arrives on 6 May.
        Component(1, 101, "A1", "WB", "A +ve", "01-05-2024", 10, 3, 10, "Received")
        Component(2, 101, "A1", "WB", "A +ve", "05-05-2024", 9, 1, 0, "Issued")
        Component(3, 102, "B1", "WB", "B +ve", "06-05-2024", 4, 0, 4, "Received")
        Seed("insert into BlRate(ctype, btype, rate) values ('WB', 'Single', 850)")
        Dim day = #5/3/2024#, later = #5/10/2024#

        ' The expected numbers are the stock of the latest A1 row dated on or before the day. On 3
        ' May only the 1 May row exists, giving 10; on 10 May the 5 May row gives 9; 1 April comes
        ' before any row and gives Nothing.
        Assert.Equal({10, 9}, {db.CompStock("WB", day, "A1", ""), db.CompStock("WB", later, "A1", "")})
        Assert.Null(db.CompStock("WB", #4/1/2024#, "A1", ""))
        ' CBatchStock reads bstock in the same way: 3 on 3 May and 1 on 10 May, while B1's only
        ' row has bstock 0.
        Assert.Equal({3, 1, 0}, {db.CBatchStock("WB", day, "A1"), db.CBatchStock("WB", later, "A1"), db.CBatchStock("WB", later, "B1")})
        Assert.Equal({10, 4}, {db.CurStock("WB", day, "A +ve"), db.CurStock("WB", later, "B +ve")})
        Assert.Equal(4, db.CBagStock("WB", later, "Single"))
        Assert.Equal(2, db.BloodStock("WB", later, "A +ve", ""))
        Assert.Equal(#6/30/2024#, db.ExpDate("WB", "A1", later))
        Assert.Equal("A +ve", db.BlGroup("WB", "A1"))
        Assert.Equal(850.0, db.BlRate("WB", "Single"))
        ' A component with no BlRate row, FFP here, gives Nothing rather than 0.
        Assert.Null(db.BlRate("FFP", "Single"))

        Seed("insert into Bdonation(donarid, bagno, tdate) values (1, 101, '01-05-2024')")
        ' The ODBC helper's BgNo also takes the 1 April to 31 March range, while the SqlClient one
        ' takes only the bag number. In both, bag 101 is already in Bdonation and is not free,
        ' while 103 is free.
        Dim free = Function(bag As String) If(UsesOdbc, db.BgNo(bag, #4/1/2024#, #3/31/2025#), db.BgNo(bag))
        Assert.Equal({False, True}, {free("101"), free("103")})
    End Sub

    <Fact>
    Public Sub OffersBatchesOfTheGroupsARecipientMayTake()
        ' The group at index i becomes batch Gi: G0 is A +ve, G1 A -ve, G2 B +ve, G3 B -ve, G4 O
        ' +ve, G5 O -ve, G6 AB +ve and G7 AB -ve, each with one bag in stock.
        Dim groups = {"A +ve", "A -ve", "B +ve", "B -ve", "O +ve", "O -ve", "AB +ve", "AB -ve"}
        For i As Integer = 0 To groups.Length - 1
            Component(i + 1, 200 + i, "G" & i, "PCV", groups(i), "01-05-2024", 1, 1, 1, "Received")
        Next
        ' X1 is A +ve but has stock and bstock 0, and it is never among the offered batches.
        Component(20, 300, "X1", "PCV", "A +ve", "01-05-2024", 0, 0, 1, "Received")
        Dim offered = Function(group As String) As String()
                          ' A fresh combo for each call keeps one group's items out of the next
                          ' check, and the sort makes the checks independent of the order in which
                          ' BatchAdd adds items.
                          Dim cmb As New ComboBox
                          db.BatchAdd(cmb, "PCV", group, #5/2/2024#, "Single")
                          Return Items(cmb).OrderBy(Function(s) s).ToArray()
                      End Function
        ' The expected lists are the red-cell groups each recipient may receive. O -ve gives to
        ' every group and AB +ve takes from every group, while a -ve recipient takes only from -ve
        ' donors; C +ve is no real group and gets nothing.
        Assert.Equal({"G0", "G1", "G4", "G5"}, offered("A +ve"))
        Assert.Equal({"G1", "G5"}, offered("A -ve"))
        Assert.Equal({"G2", "G3", "G4", "G5"}, offered("B +ve"))
        Assert.Equal({"G3", "G5"}, offered("B -ve"))
        Assert.Equal({"G4", "G5"}, offered("O +ve"))
        Assert.Equal({"G5"}, offered("O -ve"))
        Assert.Equal({"G0", "G1", "G2", "G3", "G4", "G5", "G6", "G7"}, offered("AB +ve"))
        Assert.Equal({"G1", "G3", "G5", "G7"}, offered("AB -ve"))
        Assert.Empty(offered("C +ve"))

        Dim cmb2 As New ComboBox
        ' Without a group, every batch with stock is offered: the eight G batches, but not X1.
        db.BatchAdd(cmb2, "PCV", #5/2/2024#, "Single")
        Assert.Equal(8, cmb2.Items.Count)
        ' Before the batches came in there is no stock to offer.
        cmb2.Items.Clear()
        db.BatchAdd(cmb2, "PCV", #4/2/2024#, "Single", "A +ve")
        Assert.Empty(cmb2.Items)
        ' Group third, date fourth: the group is handed on as the bag type.
        Seed("update BlRcomp set btype = 'O -ve' where batchno = 'G4'")
        ' Every seeded row has btype 'Single', so after the update only G4 matches 'O -ve' as a
        ' bag type, although its blood group is O +ve; G5, whose group is O -ve, is left out. The
        ' combo was empty after the 2 April call, so its one item comes from this call.
        db.BatchAdd(cmb2, "PCV", "O -ve", #5/2/2024#)
        Assert.Equal({"G4"}, Items(cmb2))
    End Sub

    ''' <summary>Bags of three groups and components, one issued later, and two untested bags.</summary>
    Protected Sub SeedBalanceRows()
        ' Bag 101 gets a second row on 3 May, issued, with stock and bstock 0, so a balance taken
        ' for 4 May reads bstock 0 for it.
        Component(1, 101, "A1", "WB", "A +ve", "01-05-2024", 1, 1, 1, "Received")
        Component(2, 102, "B1", "WB", "B -ve", "01-05-2024", 1, 1, 1, "Received")
        Component(3, 103, "P1", "PCV", "AB +ve", "01-05-2024", 1, 1, 1, "Received")
        Component(4, 101, "A1", "WB", "A +ve", "03-05-2024", 0, 0, 0, "Issued")
        ' These two bags exist only in UntestedReg, not in BlRcomp: 401 as FFP and 402 as SDP.
        Seed("insert into UntestedReg(bagno, btype, bgroup, comptype) values (401, 'Single', 'O +ve', 'FFP')")
        Seed("insert into UntestedReg(bagno, btype, bgroup, comptype) values (402, 'Single', 'O -ve', 'SDP')")
    End Sub

    Protected Sub SeedBagOfDonor()
        ' Donor 1's bag 101 has segment S-9 and quantity 350. Its WB component is received with
        ' rqty 1 and its PCV with rqty 2, and the PCV is issued on 4 May.
        Seed("insert into DonarInf(donarid, dname, rdate) values (1, 'Asha', '01-05-2024')")
        Seed("insert into Bdonation(donarid, bagno, segno, bqty, tdate) values (1, 101, 'S-9', 350, '01-05-2024')")
        Component(1, 101, "A1", "WB", "A +ve", "02-05-2024", 1, 1, 1, "Received")
        Component(2, 101, "A1", "PCV", "A +ve", "02-05-2024", 1, 1, 2, "Received")
        Component(3, 101, "A1", "PCV", "A +ve", "04-05-2024", 0, 0, 0, "Issued")
    End Sub

    <Fact>
    Public Sub CompPreReg1CollectsEachComponentOfABag()
        SeedBagOfDonor()
        db.CompPreReg1(#5/1/2024#, #5/31/2024#)
        ' In the expected text, batchno holds the segment S-9 rather than batch A1, and qty holds
        ' the 350 from Bdonation. Next come the rqty values 1 and 2 in wwb and wpcv, the expiry
        ' date in wedt, and the PCV's 4 May issue date in pidt.
        Assert.Equal("S-9/350/1/2/2024-06-30 00:00:00/2024-05-04 00:00:00", Scalar("select batchno || '/' || qty || '/' || wwb || '/' || wpcv || '/' || wedt || '/' || pidt from cprereg where bagno = 101"))
    End Sub
End Class

Public Class BloodBankOverSqlClient
    Inherits BloodBankTests
    ''' <summary>
    ''' Runs every Fact of BloodBankTests, as well as the ones below, with odbc False.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub

    <Fact>
    Public Sub FillsTheBalanceTablesOnePerComponent()
        SeedBalanceRows()
        Dim count = Function(table As String) Scalar("select count(*) from " & table)

        ' With "WB" and two WB bags received by 2 May, wbbal holds one row and pcvbal one as well.
        ' This helper's component argument therefore doesn't keep pcvbal empty, unlike the ODBC
        ' subclass, where wbbal also gets one row per BlRcomp row.
        db.CompStockAvail(#5/2/2024#, "WB")
        Assert.Equal({1, 1, 0, 0}, {count("wbbal"), count("pcvbal"), count("ffpbal"), count("rdpbal")})
        Assert.Equal(1, Scalar("select bstock from wbbal where wb = 101"))
        ' By 4 May the issued 3 May row counts, and bag 101's bstock drops to 0.
        db.CompStockAvail(#5/4/2024#, "WB")
        Assert.Equal(0, Scalar("select bstock from wbbal where wb = 101"))

        db.BlStockAvail(#5/2/2024#, "")
        Assert.Equal({2, 1}, {count("wbbal"), count("pcvbal")})
        Component(5, 104, "S1", "SDP", "A -ve", "01-05-2024", 1, 1, 1, "Received")
        ' Group "A" keeps 101 (A +ve) and the new 104 (A -ve) but drops the AB +ve PCV bag 103, so
        ' "A" is not matched as a prefix of AB.
        db.BlStockAvail(#5/2/2024#, "A")
        Assert.Equal({1, 0, 1}, {count("wbbal"), count("pcvbal"), count("sdpbal")})
        Assert.Equal(104, Scalar("select sdp from sdpbal"))

        ' UntestBag leaves only the untested bags of SeedBalanceRows: FFP 401, and SDP 402, which
        ' takes 104's place in sdpbal.
        db.UntestBag(#5/1/2024#, #5/2/2024#)
        Assert.Equal({0, 1, 1, 0}, {count("wbbal"), count("ffpbal"), count("sdpbal"), count("pcvbal")})
        Assert.Equal(402, Scalar("select sdp from sdpbal"))
    End Sub

    <Fact>
    Public Sub CompPreRegReadsTheDonorsSavedQuery()
        SeedBagOfDonor()
        Dim reg = Function() Scalar("select batchno || '/' || qty || '/' || wwb || '/' || wpcv || '/' || wedt || '/' || pidt from cprereg where bagno = 101")

        db.CompPreReg(#5/1/2024#, #5/31/2024#)
        Assert.Equal("S-9/350/1/2/2024-06-30 00:00:00/2024-05-04 00:00:00", reg())
        ' No component falls in June, and cprereg ends up empty, so each call removes the rows of
        ' the previous one.
        db.CompPreReg(#6/1/2024#, #6/30/2024#)
        Assert.Equal(0, Scalar("select count(*) from cprereg"))
    End Sub
End Class

Public Class BloodBankOverOdbc
    Inherits BloodBankTests
    Public Sub New()
        MyBase.New(True)
    End Sub

    <Fact>
    Public Sub FillsTheBalanceTablesRowByRowWithTheRunningStock()
        SeedBalanceRows()
        Dim count = Function(table As String) Scalar("select count(*) from " & table)

        ' Here each BlRcomp row dated by the day gets its own row: two WB rows and one PCV row on
        ' 2 May, then on 4 May a third WB row for the 3 May issue, whose bstock is 0.
        db.CompStockAvail(#5/2/2024#, "")
        Assert.Equal({2, 1}, {count("wbbal"), count("pcvbal")})
        db.CompStockAvail(#5/4/2024#, "")
        Assert.Equal({3, 0}, {count("wbbal"), Scalar("select bstock from wbbal where tdate = #03-05-2024#")})
        ' Naming WB leaves pcvbal empty, while wbbal keeps its three rows.
        db.CompStockAvail(#5/4/2024#, "WB")
        Assert.Equal({3, 0}, {count("wbbal"), count("pcvbal")})

        db.BlStockAvail(#5/2/2024#, "")
        Assert.Equal({2, 1}, {count("wbbal"), count("pcvbal")})
        ' Group "B" keeps only bag 102 (B -ve) in wbbal, and the AB +ve PCV row of bag 103 goes.
        db.BlStockAvail(#5/2/2024#, "B")
        Assert.Equal({1, 0}, {count("wbbal"), count("pcvbal")})
        Assert.Equal(102, Scalar("select wb from wbbal"))

        ' As under SqlClient, only the untested FFP and SDP bags remain.
        db.UntestBag(#5/1/2024#, #5/2/2024#)
        Assert.Equal({0, 1, 1, 0}, {count("wbbal"), count("ffpbal"), count("sdpbal"), count("pcvbal")})
    End Sub

    <Fact>
    Public Sub CompPreRegFillsEachReceivedComponentThroughTsqlUpdates()
        SeedBagOfDonor()
        ' Unlike the SqlClient version, batchno holds the component's batch A1, with one row for
        ' each of the two received components. The issued 4 May PCV row adds no row of its own,
        ' yet its date fills pidt in both rows.
        db.CompPreReg(#5/1/2024#, #5/31/2024#)
        Assert.Equal(2, Scalar("select count(*) from cprereg where bagno = 101 and batchno = 'A1'"))
        Assert.Equal(2, Scalar("select count(*) from cprereg where wwb = 1 and wpcv = 2 and wedt = #30-06-2024# and pidt = #04-05-2024#"))
        ' No component is dated in June, so cprereg is left empty.
        db.CompPreReg(#6/1/2024#, #6/30/2024#)
        Assert.Equal(0, Scalar("select count(*) from cprereg"))
    End Sub

    <Fact>
    Public Sub MasterRegJoinsDonorTestsComponentsAndIssues()
        SeedBagOfDonor()
        Seed("insert into BlTest(bagno, vdrl, hiv, tested) values (101, 'NR', 'NR', 1)")
        ' Two patients are queued for bag 101: Mohan for its PCV, and Ravi for FFP, a component
        ' with no BlRcomp row.
        Seed("insert into PatIssueQue(bagno, comptype, pname, page, pbgroup) values (101, 'PCV', 'Mohan', 40, 'A +ve')")
        Seed("insert into PatIssueQue(bagno, comptype, pname, page, pbgroup) values (101, 'FFP', 'Ravi', 55, 'A +ve')")
        db.MasterReg(#5/1/2024#, #5/31/2024#)
        ' stockno carries the segment S-9 and wb and pcv the rqty values 1 and 2, while pcvidate
        ' holds the PCV's issue date and the PCV patient's name and age fill pcvname and pcvage.
        Assert.Equal("Asha/S-9/NR/NR/1/2/2024-05-04 00:00:00/Mohan/40", Scalar("select dname || '/' || stockno || '/' || vdrl || '/' || hiv || '/' || wb || '/' || pcv || '/' || pcvidate || '/' || pcvname || '/' || pcvage from MasterReg where bagno = 101"))
        ' The FFP queue row fills ffpname and ffpage even though no FFP component was seeded, and
        ' wbage stays NULL because no patient is queued for WB.
        Assert.Equal("Ravi/55/-", Scalar("select ffpname || '/' || ffpage || '/' || coalesce(wbage, '-') from MasterReg where bagno = 101"))
        db.MasterReg(#6/1/2024#, #6/30/2024#)
        Assert.Equal(0, Scalar("select count(*) from MasterReg"))
    End Sub
End Class
