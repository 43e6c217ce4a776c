''' <summary>
''' The form helpers of both data helpers, used on real controls under Xvfb.
''' </summary>
Public MustInherit Class FormHelperTests
    Inherits DataHelperTests
    Implements IDisposable

    ''' <summary>
    ''' The flag chooses which helper the base opens: SqlConnect over ODBC, or SqlConnectDatabase
    ''' over SqlClient.
    ''' </summary>
    Protected Sub New(ByVal odbc As Boolean)
        MyBase.New(odbc)
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test and calls Dispose afterwards, so each test gets
    ''' its own form and Dispose closes it.
    ''' </summary>
    Private ReadOnly form As New Form

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    <Fact>
    Public Sub StylesPanelsClearsAndLocksTheirInputs()
        ' The panel holds one input of each kind plus a label. The text box and radio button added
        ' directly to the form show the difference between top-level inputs and inputs nested in
        ' the panel.
        Dim pn As New Panel, txt As New TextBox With {.Text = "x"}, cmb As New ComboBox With {.Text = "y"}
        Dim chk As New CheckBox With {.Checked = True}, lbl As New Label, dtp As New DateTimePicker
        pn.Controls.AddRange({txt, cmb, chk, lbl, dtp})
        Dim topBox As New TextBox With {.Text = "z"}, topRadio As New RadioButton
        form.Controls.AddRange({pn, topBox, topRadio})
        form.Show()
        ' Pumping after Show lets the controls create their handles before the helpers change
        ' them.
        Pump()

        ' The panel turns PeachPuff and its text, combo and date inputs turn Yellow, while the
        ' label keeps its own color.
        db.Pnl_Color(pn)
        Assert.Equal({Color.PeachPuff, Color.Yellow, Color.Yellow, Color.Yellow}, {pn.BackColor, txt.BackColor, cmb.BackColor, dtp.BackColor})
        Assert.NotEqual(Color.Yellow, lbl.BackColor)
        ' Clearing empties the text and combo boxes, sets them back to White and unchecks the
        ' check box.
        db.Form_Clear(pn)
        Assert.Equal({"", ""}, {txt.Text, cmb.Text})
        Assert.Equal({Color.White, Color.White}, {txt.BackColor, cmb.BackColor})
        Assert.False(chk.Checked)

        ' Only the form's direct inputs are disabled: the text box inside the panel stays enabled.
        ' ClearFields below reaches the same depth, so the panel's "kept" text survives.
        db.Form_disable(form)
        Assert.Equal({False, False, True}, {topBox.Enabled, topRadio.Enabled, txt.Enabled})
        db.Form_Enable(form)
        Assert.Equal({True, True}, {topBox.Enabled, topRadio.Enabled})
        txt.Text = "kept"
        db.ClearFields(form)
        Assert.Equal({"", "kept"}, {topBox.Text, txt.Text})

        Dim mdi As New Form With {.IsMdiContainer = True}
        ' On an MDI container the color must land on its MdiClient child, which covers the form's
        ' client area.
        db.bgColor(mdi, Color.Teal)
        Assert.Equal(Color.Teal, mdi.Controls.OfType(Of MdiClient)().Single().BackColor)
        ' This form is not the test's field, so it is disposed here.
        mdi.Dispose()
    End Sub

    <Fact>
    Public Sub StylesGridsReadOnly()
        Dim grid As New DataGridView
        form.Controls.Add(grid)
        ' With no colors given, rows get Bisque, alternating rows Beige and headers DarkRed. The
        ' three-color overload below replaces them in that same order.
        db.DataGridEditProperty(grid)
        Assert.True(grid.ReadOnly)
        Assert.False(grid.AllowUserToAddRows)
        Assert.False(grid.RowHeadersVisible)
        Assert.Equal(DataGridViewSelectionMode.FullRowSelect, grid.SelectionMode)
        Assert.Equal({Color.Bisque, Color.Beige, Color.DarkRed}, {grid.RowsDefaultCellStyle.BackColor, grid.AlternatingRowsDefaultCellStyle.BackColor, grid.ColumnHeadersDefaultCellStyle.BackColor})
        Assert.True(grid.ColumnHeadersDefaultCellStyle.Font.Bold)
        db.DataGridEditProperty(grid, Color.White, Color.Gray, Color.Navy)
        Assert.Equal({Color.White, Color.Gray, Color.Navy}, {grid.RowsDefaultCellStyle.BackColor, grid.AlternatingRowsDefaultCellStyle.BackColor, grid.ColumnHeadersDefaultCellStyle.BackColor})
    End Sub

    <Fact>
    Public Sub FocusedInputsLightUp()
        Dim first As New TextBox, box As New CheckBox, other As New Button
        form.Controls.AddRange({first, box, other})
        ' FocusSetting is called before Show, while all three controls are already on the form.
        db.FocusSetting(form)
        form.Show()
        Pump()
        FocusOn(first)
        Assert.Equal(Color.Aqua, first.BackColor)
        FocusOn(box)
        ' After focus leaves, the text box is expected back at SystemColors.Window, while the
        ' check box is expected to become White once the button takes focus.
        Assert.Equal({SystemColors.Window, Color.Aqua}, {first.BackColor, box.BackColor})
        FocusOn(other)
        Assert.Equal(Color.White, box.BackColor)
    End Sub

    <Fact>
    Public Sub SenderKeyDownMovesOnOnlyWithData()
        Dim txt As New TextBox, cmb As New ComboBox, nextBox As New TextBox
        form.Controls.AddRange({txt, cmb, nextBox})
        form.Show()
        Pump()
        FocusOn(txt)
        ' For a text box the value 0 counts as no data: a message is shown and focus stays. For a
        ' combo box -1 means nothing is selected and 0 is a valid index, which is why the last
        ' call moves on to nextBox.
        Assert.Equal({"Enter Proper Data.."}, Messages(Sub() db.SenderKeyDown(txt, 0, nextBox)))
        Assert.Same(txt, form.ActiveControl)
        Assert.Empty(Messages(Sub() db.SenderKeyDown(txt, 3, cmb)))
        Assert.Same(cmb, form.ActiveControl)
        Assert.Equal({"Select Proper Data.."}, Messages(Sub() db.SenderKeyDown(cmb, -1, nextBox)))
        Assert.Same(cmb, form.ActiveControl)
        ' No message box is expected here, so the call runs without Messages and a Pump lets the
        ' focus change finish.
        db.SenderKeyDown(cmb, 0, nextBox)
        Pump()
        Assert.Same(nextBox, form.ActiveControl)
    End Sub

    <Fact>
    Public Sub MessagesAndKeyFilters()
        Assert.Equal({"Saved", "Delete?", "Select Proper Data..", "Enter Proper Data..", "Enter Proper Date.."},
                     Messages(Sub()
                                  db.showmsg(1, "Saved")
                                  db.showmsg(2, "Delete?")
                                  db.CmbMsg()
                                  db.TxtMsg()
                                  db.DtMsg()
                              End Sub))
        ' allownum accepts digits, the decimal point and backspace (character 8), and rejects
        ' letters.
        Assert.Equal({True, True, True, False}, {db.allownum("7"c), db.allownum("."c), db.allownum(ChrW(8)), db.allownum("a"c)})
        ' AllowChar and AllowNumChar return their answer as text. AllowChar gives "False" for the
        ' digit, while AllowNumChar gives "True" for both the digit and the letter.
        Assert.Equal({"False", "True", "True"}, {db.AllowChar("7"c), db.AllowChar("a"c), db.AllowChar(ChrW(8))})
        Assert.Equal({"True", "True"}, {db.AllowNumChar("7"c), db.AllowNumChar("a"c)})
    End Sub

    <Fact>
    Public Sub FormatDateSwitchesThisThreadToMonthFirst()
        Dim before = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' FormatDate changes the current thread's culture, so the Finally restores it. Tests
            ' run one at a time on shared threads, and later tests would otherwise see month-first
            ' dates.
            db.FormatDate()
            Assert.Equal("4/1/2024", CStr(#4/1/2024#))
            Assert.Equal("82.5", CStr(82.5))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = before
        End Try
    End Sub
End Class

''' <summary>
''' xUnit runs no tests in the abstract base, so each derived class runs the whole set once over
''' SqlClient and once over ODBC.
''' </summary>
Public Class FormHelperOverSqlClient
    Inherits FormHelperTests
    Public Sub New()
        MyBase.New(False)
    End Sub
End Class

Public Class FormHelperOverOdbc
    Inherits FormHelperTests
    Public Sub New()
        MyBase.New(True)
    End Sub
End Class
