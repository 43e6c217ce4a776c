''' <summary>
''' A login form that collects a user id, a password, a financial-year start and end date, and a
''' working date, then passes control to an overridable save routine when OK is clicked. Pressing
''' Enter moves focus along a fixed chain: start date, end date, user id, password, working date,
''' then the OK button. Validating handlers on the start date, user id and password hold focus until
''' the entry is a date or is non-blank. Derived forms read the entries through the four public
''' properties and may override FormColor and save. On load the form positions itself, sets the
''' working date to today and applies default colours.
''' </summary>
Public Class FrmLogin
    ''' <summary>
    ''' Declares the ODBC installer entry point that adds or configures a data source; the trailing
    ''' &amp; gives it a Long return type.
    ''' </summary>
    Private Declare Function SQLConfigDataSource& Lib "ODBCCP32.DLL" _
    (ByVal hwndParent As Long, _
    ByVal fRequest As Long, _
    ByVal lpszDriver As String, _
    ByVal lpszAttributes As String)

    Private Declare Function SetSystemTime Lib "kernel32" ( _
    ByRef lpSystemTime As SYSTEMTIME) As Long

    ''' <summary>
    ''' The eight 16-bit fields must stay in this order because the structure is marshalled to the
    ''' Windows call by position.
    ''' </summary>
    Private Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    ''' <summary>
    ''' Keeps the current clock time but moves the machine's date to the one in the working-date
    ''' picker. For example, at UTC+5:30 with 15 Jan picked and a local time of 02:00, the clock is
    ''' set to 14 Jan 20:30 UTC.
    ''' </summary>
    Private Sub ChangeDate()
        Dim NewTime As SYSTEMTIME

        ' The date comes from the working-date picker while the clock time is taken from Now; the
        ' system clock is set in UTC.
        Dim utc As Date = (txtdate.Value.Date + Now.TimeOfDay).ToUniversalTime
        With NewTime
            ' Use date saved in something like a DTP
            .wYear = utc.Year
            .wMonth = utc.Month
            ' Both .NET DayOfWeek and SYSTEMTIME number Sunday as 0, so the enum value can be
            ' copied directly.
            .wDayOfWeek = utc.DayOfWeek
            .wDay = utc.Day
            ' Time is kept the same
            .wHour = utc.Hour
            .wMinute = utc.Minute
            .wSecond = utc.Second
            .wMilliseconds = utc.Millisecond

        End With

        SetSystemTime(NewTime)

    End Sub

    ''' <summary>
    ''' The setter ignores its value, so assignments have no effect; reads always return the live
    ''' control value.
    ''' </summary>
    Public Property StdateText() As Date
        Get
            Return (txtstdate.Value)
        End Get
        Set(ByVal value As Date)
        End Set
    End Property

    Public Property EndateText() As Date
        Get
            Return (txtendate.Value)
        End Get
        Set(ByVal value As Date)
        End Set
    End Property

    Public Property UnameText() As String
        Get
            Return txtuserid.Text
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Property PassText() As String
        Get
            Return txtpass.Text
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Overridable, so the Load handler's call runs a derived form's version; pan6 colours Panel1
    ''' and panbut colours Panel3.
    ''' </summary>
    Public Overridable Sub FormColor(ByVal Fclr As System.Drawing.Color, ByVal panbut As System.Drawing.Color, ByVal pan6 As System.Drawing.Color)
        Me.BackColor = Fclr
        Panel1.BackColor = pan6
        Panel3.BackColor = panbut
    End Sub
    ''' <summary>
    ''' Each time focus arrives, this overwrites the start date with 1 April of the current
    ''' financial year. On 15 Feb 2024 it gives 1 April 2023; on 10 Oct 2024 it gives 1 April 2024.
    ''' </summary>
    Private Sub txtstdate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtstdate.GotFocus
        Dim achr As String
        Dim dt1 As Date
        If DateAndTime.Month(Date.Today) > 3 And DateAndTime.Month(Date.Today) <= 12 Then
            achr = "04/01/" + Trim(Str(DateAndTime.Year(Date.Today)))
        Else
            achr = "04/01/" + Trim(Str(DateAndTime.Year(Date.Today) - 1))
        End If
        ' ParseExact with the invariant culture reads the text month-first whatever the machine's
        ' locale is.
        dt1 = Date.ParseExact(achr, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        txtstdate.Text = dt1

    End Sub
    Private Sub txtstdate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtstdate.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtendate.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Cancelling keeps focus in the picker until its text parses as a date.
    ''' </summary>
    Private Sub txtstdate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtstdate.Validating
        If Not IsDate(txtstdate.Text) Then
            MsgBox("Please enter data ", MsgBoxStyle.Information, "Bluefield Data Works")
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Fills in 31 March, closing the same April-to-March year as the start date. February 2024
    ''' gives 31 Mar 2024, and October 2024 gives 31 Mar 2025.
    ''' </summary>
    Private Sub txtendate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtendate.GotFocus
        Dim achr As String
        Dim dt1 As Date
        If Not DateAndTime.Month(Date.Today) > 3 Then
            achr = "03/31/" + Trim(Str(DateAndTime.Year(Date.Today)))
        Else
            achr = "03/31/" + Trim(Str(DateAndTime.Year(Date.Today) + 1))
        End If
        dt1 = Date.ParseExact(achr, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        txtendate.Text = dt1
    End Sub
    Private Sub txtendate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtendate.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtuserid.Focus()
        End If
    End Sub
    Private Sub txtendate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtendate.Validating

    End Sub
    ''' <summary>
    ''' One handler serves both text boxes; sender is late-bound, and the LostFocus handler below
    ''' restores white.
    ''' </summary>
    Private Sub txtuserid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtuserid.GotFocus, txtpass.GotFocus
        sender.backcolor = Color.Cyan
    End Sub
    Private Sub txtuserid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtuserid.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtpass.Focus()
        End If
    End Sub
    Private Sub txtuserid_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtuserid.Validating
        ' Text made only of spaces counts as empty, so it is rejected.
        If Trim(txtuserid.Text) = "" Then
            MsgBox("Please enter data ", MsgBoxStyle.Information, "Bluefield Data Works")
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Enter from the password hides the change button before moving to the working-date picker.
    ''' </summary>
    Private Sub txtpass_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtpass.KeyDown
        If e.KeyCode = Keys.Enter Then
            BtnChg.Visible = False
            txtdate.Focus()
        End If
    End Sub
    Private Sub txtpass_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtpass.LostFocus, txtuserid.LostFocus
        sender.backcolor = Color.White
    End Sub
    Private Sub txtpass_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtpass.Validating
        If Trim(txtpass.Text) = "" Then
            MsgBox("Please enter data ", MsgBoxStyle.Information, "Bluefield Data Works")
            e.Cancel = True
        End If
    End Sub
    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The OK button always routes through this method, so derived forms override it to do the real
    ''' work; the base version only shows a message.
    ''' </summary>
    Public Overridable Sub save()
        MsgBox("Base Form Save Button Clicked")
    End Sub
    Private Sub BtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        save()
    End Sub
    Private Sub FrmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Top = 200
        Me.Left = 300
        txtdate.Value = Date.Today
        ' Gives day-month-year with no zero padding, for example 5-3-2024; Trim removes the
        ' leading space that Str adds to positive numbers.
        Label2.Text = "Last Update: " + Trim(Str(Date.Today.Day)) + "-" + Trim(Str(Date.Today.Month)) + "-" + Trim(Str(Date.Today.Year))
        BtnChg.Visible = False
        FormColor(Color.DarkSeaGreen, Color.Gainsboro, Color.Gainsboro)
    End Sub
    ''' <summary>
    ''' Completes the Enter chain by moving focus to the OK button.
    ''' </summary>
    Private Sub txtdate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtdate.KeyDown
        If e.KeyCode = Keys.Enter Then
            BtnOK.Focus()
        End If
    End Sub

    Private Sub BtnChg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnChg.Click

    End Sub

    Private Sub txtstdate_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtstdate.ValueChanged

    End Sub

    Private Sub Panel2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel2.Paint

    End Sub

    Private Sub txtuserid_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtuserid.TextChanged

    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub
End Class
