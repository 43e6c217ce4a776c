Imports Applications

''' <summary>
''' The login dialog FrmLogin and the login control LoginContro_.
''' </summary>
Public Class LoginTests
    Implements IDisposable

    ''' <summary>
    ''' Overriding save counts the OK clicks without the base save's message box, so the test can
    ''' check that OK ran exactly once.
    ''' </summary>
    Private Class SignIn
        Inherits FrmLogin
        Public Saved As Integer
        Public Overrides Sub save()
            Saved += 1
        End Sub
    End Class

    Private ReadOnly login As New SignIn
    Private ReadOnly host As New Form

    Public Sub Dispose() Implements IDisposable.Dispose
        login.Dispose()
        host.Dispose()
    End Sub

    ''' <summary>
    ''' A financial year starts on 1 April. From April on it is this year's, otherwise last year's:
    ''' 15 Feb 2024 gives 1 Apr 2023, while 10 May 2024 gives 1 Apr 2024.
    ''' </summary>
    Private Shared Function FyStart() As Date
        Return New Date(If(Date.Today.Month > 3, Date.Today.Year, Date.Today.Year - 1), 4, 1)
    End Function

    <Fact>
    Public Sub LoginDialogWalksTheFieldsAndRunsSave()
        login.Show()
        Pump()
        Assert.Equal(Color.DarkSeaGreen, login.BackColor)
        Assert.Equal(Color.Gainsboro, Find(login, "Panel1").BackColor)
        Assert.Equal(Color.Gainsboro, Find(login, "Panel3").BackColor)
        ' The date is built from Day, Month and Year without zero padding, for example 5-7-2024.
        Assert.Equal("Last Update: " & Date.Today.Day & "-" & Date.Today.Month & "-" & Date.Today.Year, Find(login, "Label2").Text)
        Assert.Equal(Date.Today, CType(Find(login, "txtdate"), DateTimePicker).Value.Date)

        ' Enter moves through start date, end date, user id, password, entry date and OK, in that
        ' order.
        FocusOn(Find(login, "txtstdate"))
        Press(Find(login, "txtstdate"), Keys.Enter)
        Assert.Same(Find(login, "txtendate"), login.ActiveControl)
        Press(Find(login, "txtendate"), Keys.Enter)
        Assert.Same(Find(login, "txtuserid"), login.ActiveControl)
        ' The user id box is Cyan while focused and goes back to White once Enter moves on.
        Assert.Equal(Color.Cyan, Find(login, "txtuserid").BackColor)
        Find(login, "txtuserid").Text = "admin"
        Press(Find(login, "txtuserid"), Keys.Enter)
        Assert.Same(Find(login, "txtpass"), login.ActiveControl)
        Assert.Equal(Color.White, Find(login, "txtuserid").BackColor)
        Find(login, "txtpass").Text = "secret"
        ' Focusing OK directly and coming back to the password checks that direct focus changes do
        ' not disturb the Enter order.
        FocusOn(Find(login, "BtnOK"))
        Assert.Same(Find(login, "BtnOK"), login.ActiveControl)
        FocusOn(Find(login, "txtpass"))
        Press(Find(login, "txtpass"), Keys.Enter)
        Assert.Same(Find(login, "txtdate"), login.ActiveControl)
        Press(Find(login, "txtdate"), Keys.Enter)
        Assert.Same(Find(login, "BtnOK"), login.ActiveControl)

        ' Clicking OK must run save once, and the properties must then hold the typed user and
        ' password and the financial year's first and last day.
        CType(Find(login, "BtnOK"), Button).PerformClick()
        Assert.Equal(1, login.Saved)
        Assert.Equal("admin", login.UnameText)
        Assert.Equal("secret", login.PassText)
        Assert.Equal(FyStart(), login.StdateText.Date)
        Assert.Equal(FyStart().AddYears(1).AddDays(-1), login.EndateText.Date)

        ' Cancel closes the dialog; Pump lets the close finish, so the form is disposed.
        CType(Find(login, "BtnCancel"), Button).PerformClick()
        Pump()
        Assert.True(login.IsDisposed)
    End Sub

    <Fact>
    Public Sub LoginDialogRefusesEmptyUserIdAndPassword()
        login.Show()
        Pump()
        FocusOn(Find(login, "txtstdate"))
        Press(Find(login, "txtstdate"), Keys.Enter)
        Press(Find(login, "txtendate"), Keys.Enter)
        ' Text of only spaces counts as empty for both fields: the message appears and focus stays
        ' put until real text is typed.
        For Each field As String In {"txtuserid", "txtpass"}
            Find(login, field).Text = "   "
            Assert.Equal({"Please enter data "}, Messages(Sub() Press(Find(login, field), Keys.Enter)))
            Assert.Same(Find(login, field), login.ActiveControl)
            Find(login, field).Text = "x"
            Press(Find(login, field), Keys.Enter)
        Next
        Assert.Same(Find(login, "txtdate"), login.ActiveControl)
    End Sub

    <Fact>
    Public Sub BaseSaveOfTheDialogSaysItWasClicked()
        ' An unmodified FrmLogin has its own save, which only shows a message box.
        Using plain As New FrmLogin
            plain.Show()
            Pump()
            Assert.Equal({"Base Form Save Button Clicked"}, Messages(Sub() CType(Find(plain, "BtnOK"), Button).PerformClick()))
        End Using
    End Sub

    <Fact>
    Public Sub LoginControlFillsTheYearAndShowsChangePasswordInThePasswordBox()
        Dim ctl As New LoginContro_
        host.Controls.Add(ctl)
        host.Show()
        Pump()
        FocusOn(Find(ctl, "txtstdate"))
        ' Focusing the start date fills it with the financial year's start. Enter there sets the
        ' end date to 31 March of the following year.
        Assert.Equal(FyStart(), CType(Find(ctl, "txtstdate"), DateTimePicker).Value.Date)
        Press(Find(ctl, "txtstdate"), Keys.Return)
        Assert.Equal(FyStart().AddYears(1).AddDays(-1), CType(Find(ctl, "txtendate"), DateTimePicker).Value.Date)
        Press(Find(ctl, "txtendate"), Keys.Return)
        Assert.Same(Find(ctl, "txtuserid"), ctl.ActiveControl)

        ' Enter on an empty user id shows the message and keeps focus there.
        Assert.Equal({"Please enter data "}, Messages(Sub() Press(Find(ctl, "txtuserid"), Keys.Return)))
        Assert.Same(Find(ctl, "txtuserid"), ctl.ActiveControl)
        Find(ctl, "txtuserid").Text = "admin"
        Press(Find(ctl, "txtuserid"), Keys.Return)
        Assert.Same(Find(ctl, "txtpass"), ctl.ActiveControl)
        ' The change-password button appears once the user id is accepted and is hidden again
        ' after the password is accepted.
        Assert.True(Find(ctl, "BtnChg").Visible)

        Assert.Equal({"Please enter data "}, Messages(Sub() Press(Find(ctl, "txtpass"), Keys.Return)))
        Find(ctl, "txtpass").Text = "secret"
        Press(Find(ctl, "txtpass"), Keys.Return)
        Assert.False(Find(ctl, "BtnChg").Visible)
        Assert.Same(Find(ctl, "txtdate"), ctl.ActiveControl)
        FocusOn(Find(ctl, "txtpass"))
        FocusOn(Find(ctl, "BtnOK"))
        Assert.Same(Find(ctl, "BtnOK"), ctl.ActiveControl)
    End Sub

    ''' <summary>
    ''' Both login forms fill the financial year from today's date. The test runs itself again under
    ''' libfaketime with a date before and one after 1 April.
    ''' </summary>
    <Fact>
    Public Sub FinancialYearSplitsAtApril()
        ' The outer run has no FAKETIME variable and launches the child runs. In a child, started
        ' under faketime, the variable is present and the checks below run against the faked date.
        If Environment.GetEnvironmentVariable("FAKETIME") Is Nothing Then
            For Each day As String In {"2024-02-15", "2024-05-10"}
                ' Each child clock starts at 10:00 on the given day. The test runner given on this
                ' process's command line runs only this test method in this assembly.
                Dim run As New ProcessStartInfo("faketime", "-f ""@" & day & " 10:00:00"" mono """ & Environment.GetCommandLineArgs()(0) & """ """ & New Uri(GetType(LoginTests).Assembly.CodeBase).LocalPath & """ -noshadow -method " & GetType(LoginTests).FullName & ".FinancialYearSplitsAtApril") With {.UseShellExecute = False, .RedirectStandardOutput = True}
                Using p = Process.Start(run)
                    Dim output = p.StandardOutput.ReadToEnd()
                    p.WaitForExit()
                    ' The child passes only if it exits with 0 and its runner summary shows
                    ' exactly one test and no errors or failures. Its output goes into the failure
                    ' message.
                    Assert.True(p.ExitCode = 0 AndAlso output.Contains("Total: 1, Errors: 0, Failed: 0"), day & ": " & output)
                End Using
            Next
            ' The outer run checks nothing itself; the child runs do the date checks.
            Return
        End If
        Dim expected = If(Date.Today = #2/15/2024#, {#4/1/2023#, #3/31/2024#}, {#4/1/2024#, #3/31/2025#})
        ' Fails when the clock was not actually faked, since the expected dates above assume one
        ' of these two days.
        Assert.Contains(Date.Today, {#2/15/2024#, #5/10/2024#})

        login.Show()
        Pump()
        ' Focusing the start date and then the end date makes the dialog fill both from today's
        ' date.
        FocusOn(Find(login, "txtstdate"))
        FocusOn(Find(login, "txtendate"))
        Assert.Equal(expected(0), login.StdateText.Date)
        Assert.Equal(expected(1), login.EndateText.Date)

        Dim ctl As New LoginContro_
        host.Controls.Add(ctl)
        host.Show()
        Pump()
        FocusOn(Find(ctl, "txtstdate"))
        FocusOn(Find(ctl, "txtendate"))
        Assert.Equal(expected(0), CType(Find(ctl, "txtstdate"), DateTimePicker).Value.Date)
        Assert.Equal(expected(1), CType(Find(ctl, "txtendate"), DateTimePicker).Value.Date)
    End Sub
End Class
