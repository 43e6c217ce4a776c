''' <summary>
''' Runs a login form's field sequence: start date, end date, user ID and password. When a date box
''' gains focus it fills in the bounds of the April-to-March year that contains today. Pressing
''' Enter in each box moves focus to the next box: start date, end date, user ID, password, and then
''' txtdate. Validating handlers cancel leaving a box that holds no date or only blanks, so the user
''' is held in that field. BtnChg is shown when the password box gains focus and hidden when Enter
''' is pressed there.
''' </summary>
Public Class LoginContro_

    Private Sub txtstdate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtstdate.GotFocus
        Dim achr As String
        Dim dt1 As DateTime
        ' From April through December the year starts in the current calendar year; from January
        ' through March it started on April 1 of the previous year. For example, month 2 of year Y
        ' gives 04/01/(Y-1).
        If (Month(Date.Today) > 3 And Month(Date.Today) <= 12) Then
            achr = "04/01/" & Trim(Str(Year(Date.Today)))
        Else
            achr = "04/01/" & Trim(Str(Year(Date.Today) - 1))
        End If
        ' The string is month first, so it is read with a fixed format and the invariant culture,
        ' whatever the user's regional date order.
        dt1 = Date.ParseExact(achr, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' Assigning a Date to Text converts it with the current culture's format, so the box can
        ' show a different order than the parsed string.
        txtstdate.Text = dt1
    End Sub

    Private Sub txtstdate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtstdate.KeyDown

        If (e.KeyCode = Keys.Return) Then
            txtendate.Focus()
        End If
    End Sub

    Private Sub txtstdate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtstdate.Validating
        ' IsDate follows the current culture. Cancelling keeps focus in the box until a date is
        ' entered.
        If Not IsDate(txtstdate.Text) Then
            MsgBox("Please enter data ", MsgBoxStyle.Information, "Northwind Ledger Works")
            e.Cancel = True
        End If
    End Sub

    Private Sub txtendate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtendate.GotFocus
        Dim achr As String
        Dim dt1 As DateTime
        ' Mirrors the start-date rule: month 2 of year Y gives 03/31/Y, and month 7 gives
        ' 03/31/(Y+1). The two boxes together therefore span one April-to-March year.
        If Not (Month(Date.Today) > 3) Then
            achr = "03/31/" & Trim(Str(Year(Date.Today)))
        Else
            achr = "03/31/" & Trim(Str(Year(Date.Today) + 1))
        End If
        dt1 = Date.ParseExact(achr, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        txtendate.Text = dt1
    End Sub

    Private Sub txtendate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtendate.KeyDown

        If (e.KeyCode = Keys.Return) Then
            txtuserid.Focus()
        End If
    End Sub

    Private Sub txtendate_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtendate.Validating
    End Sub

    Private Sub txtuserid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtuserid.GotFocus

    End Sub

    Private Sub txtuserid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtuserid.KeyDown

        If (e.KeyCode = Keys.Return) Then
            txtpass.Focus()
        End If

    End Sub

    Private Sub txtuserid_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtuserid.Validating
        ' Trim makes a value of only spaces count as empty.
        If (Trim(txtuserid.Text) = "") Then
            MsgBox("Please enter data ", MsgBoxStyle.Information, "Northwind Ledger Works")
            e.Cancel = True
        End If
    End Sub

    Private Sub txtpass_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtpass.GotFocus
        BtnChg.Visible = True
    End Sub

    Private Sub txtpass_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtpass.KeyDown

        If (e.KeyCode = Keys.Return) Then
            ' The button is hidden before focus moves on.
            BtnChg.Visible = False
            txtdate.Focus()
        End If

    End Sub

    Private Sub txtpass_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtpass.Validating
        If (Trim(txtpass.Text) = "") Then
            MsgBox("Please enter data ", MsgBoxStyle.Information, "Northwind Ledger Works")
            e.Cancel = True
        End If
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click

    End Sub

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click

    End Sub
End Class
