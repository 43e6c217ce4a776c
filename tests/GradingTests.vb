
''' <summary>
''' Nutrition grading through both data helpers on the SQL Server stand-in.
''' </summary>
Public MustInherit Class GradingTests
    Inherits DataHelperTests

    ''' <summary>
    ''' Each reference table gets exactly one row: height 80 in htmaster and htmaster1, age 12 in
    ''' agemaster, and month 12 in muac. Grading inputs that miss these keys find no row.
    ''' </summary>
    Protected Sub New(ByVal odbc As Boolean)
        MyBase.New(odbc)
        Seed("insert into htmaster(height, bsam, bmam, bnor, gsam, gmam, gnor) values (80, 7.0, 8.0, 10.6, 6.5, 7.5, 9.4)")
        Seed("insert into htmaster1(height, bsam, bmam, bnor, gsam, gmam, gnor) values (80, 7.2, 8.2, 11.6, 6.7, 7.7, 10.2)")
        Seed("insert into agemaster(age, b3sd, b2sd, bmwt, g3sd, g2sd, gmwt) values (12, 8.0, 9.0, 9.6, 7.5, 8.5, 8.9)")
        Seed("insert into muac(months, [bmam-2sd], [bnor-1sd], bmedian, b1sd, b2sd, b3sd, [gmam-2sd], [gnor-1sd], gmedian, g1sd, g2sd, g3sd) values (12, 11, 12.5, 14, 15, 16, 17, 10.5, 12, 13.5, 14.5, 15.5, 16.5)")
    End Sub

    <Fact>
    Public Sub GradesWeightForHeightAgeAndArm()
        ' Sex 1 reads the boys' columns. Below bsam 7.0 gives 1; up to and including bmam 8.0
        ' gives 2; 8.1 gives 3; and a weight of 0 gives 4 (absent).
        Assert.Equal({1, 2, 3, 4}, {db.shreni(80, 1, 6.9), db.shreni(80, 1, 8.0), db.shreni(80, 1, 8.1), db.shreni(80, 1, 0)})
        ' Sex 2 reads the girls' columns: 6.4 is below gsam 6.5 and gives 1, exactly 6.5 gives 2,
        ' and 7.6 is above gmam 7.5 and gives 3.
        Assert.Equal({1, 2, 3}, {db.shreni(80, 2, 6.4), db.shreni(80, 2, 6.5), db.shreni(80, 2, 7.6)})
        ' These cut-offs match the htmaster1 row (7.2, 8.2) rather than htmaster. A zero weight
        ' gives 4 for either sex.
        Assert.Equal({1, 2, 3, 4}, {db.shreni2(80, 1, 7.1), db.shreni2(80, 1, 8.2), db.shreni2(80, 1, 8.3), db.shreni2(80, 2, 0)})
        ' On age 12 the boys' bounds are b3sd 8.0 and b2sd 9.0. Unlike shreni, a value equal to
        ' the upper bound grades 3 here: 9.0 gives 3, while 8.9 gives 2.
        Assert.Equal({1, 2, 3, 4}, {db.shreni1(12, 1, 7.9), db.shreni1(12, 1, 8.9), db.shreni1(12, 1, 9.0), db.shreni1(12, 2, 0)})
        Assert.Equal({1, 2, 3}, {db.shreni1(12, 2, 7.4), db.shreni1(12, 2, 7.5), db.shreni1(12, 2, 8.5)})
        Assert.Equal({"1 SAM", "2 MAM", "3 NORMAL", "4 ABSENT"}, {db.Grade_Disp(1), db.Grade_Disp(2), db.Grade_Disp(3), db.Grade_Disp(0)})
        Assert.Equal({"1 SUW", "2 MUW", "3 NORMAL", "4 ABSENT"}, {db.Grade_Disp1(1), db.Grade_Disp1(2), db.Grade_Disp1(3), db.Grade_Disp1(7)})
        ' The four infant labels must all differ, and 0 must fall back to the same label as 4.
        Assert.Equal(4, {db.Grade_DispInf(1), db.Grade_DispInf(2), db.Grade_DispInf(3), db.Grade_DispInf(4)}.Distinct().Count())
        Assert.Equal(db.Grade_DispInf(4), db.Grade_DispInf(0))

        ' MUAC uses sex 0 for boys, unlike the 1 and 2 above. A value equal to a cut-off (11,
        ' 12.5, 14, 15, 16, 17) opens the next band: 10.9 gives 1, 11 gives 2, and 17 gives 7. A
        ' value of 0 gives 8.
        Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8}, {db.Mshreni2(10.9, 0, 12), db.Mshreni2(11, 0, 12), db.Mshreni2(12.5, 0, 12), db.Mshreni2(14, 0, 12), db.Mshreni2(15, 0, 12), db.Mshreni2(16.9, 0, 12), db.Mshreni2(17, 0, 12), db.Mshreni2(0, 0, 12)})
        ' Sex 1 reads the girls' columns: 10.4 is below 10.5 and gives 1, 13.5 equals gmedian and
        ' gives 4, and 16.5 equals g3sd and gives 7.
        Assert.Equal({1, 4, 7}, {db.Mshreni2(10.4, 1, 12), db.Mshreni2(13.5, 1, 12), db.Mshreni2(16.5, 1, 12)})
        Assert.Equal({"-3sd", "-2sd", "-1sd", "Median", "1sd", "2sd", "3sd", "Absent", "Absent"}, Enumerable.Range(1, 8).Concat({0}).Select(Function(g) db.Muac_grade(g)).ToArray())
    End Sub

    <Fact>
    Public Sub MissingReferenceRowsGradeZero()
        ' With no matching row every grader returns 0, except that a zero measurement still grades
        ' as absent (4, or 8 for MUAC) before any lookup is needed.
        Assert.Equal({0, 4, 0, 0, 0, 8}, {db.shreni(81, 1, 7), db.shreni(81, 1, 0), db.shreni2(81, 2, 7), db.shreni1(13, 1, 7), db.Mshreni2(12, 0, 13), db.Mshreni2(0, 0, 13)})
        Assert.Equal(0, db.Std_Ht(1, 81, 12))
        Assert.Equal(0, db.HtMasterNor(1, 81, 12))
        ' Unlike the other lookups, Std_Wt also shows a message box when the age has no row.
        Assert.Equal({"Entered record not found.."}, Messages(Sub() Assert.Equal(0, db.Std_Wt(1, 13))))
    End Sub

    <Fact>
    Public Sub StandardsSwitchTableAtTwoYears()
        ' The standard weight is bmwt for sex 1 and gmwt for sex 2.
        Assert.Equal({9.6, 8.9}, {db.Std_Wt(1, 12), db.Std_Wt(2, 12)})
        ' Std_Ht still reads htmaster at 24 months (10.6, 9.4) and moves to htmaster1 only at 25
        ' (11.6).
        Assert.Equal({10.6, 9.4, 11.6}, {db.Std_Ht(1, 80, 24), db.Std_Ht(2, 80, 24), db.Std_Ht(1, 80, 25)})
        ' HtMasterNor and HtMastersam switch below 24 and round to whole numbers.
        Assert.Equal({11, 9, 12, 10}, {db.HtMasterNor(1, 80, 23), db.HtMasterNor(2, 80, 23), db.HtMasterNor(1, 80, 24), db.HtMasterNor(2, 80, 24)})
        ' At 23 months htmaster gives 7.0 → 7 and 6.5 → 6; at 24 months htmaster1 gives 7.2 → 7
        ' and 6.7 → 7. That 6.5 becomes 6 fits rounding half to even.
        Assert.Equal({7, 6, 7, 7}, {db.HtMastersam(1, 80, 23), db.HtMastersam(2, 80, 23), db.HtMastersam(1, 80, 24), db.HtMastersam(2, 80, 24)})
    End Sub
End Class

Public Class GradingOverSqlClient
    Inherits GradingTests
    Public Sub New()
        MyBase.New(False)
    End Sub
End Class

Public Class GradingOverOdbc
    Inherits GradingTests
    Public Sub New()
        MyBase.New(True)
    End Sub
End Class
