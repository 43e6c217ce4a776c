Imports System.Data.Odbc
Public Class FrmBtnControl
    ''' <summary>
    ''' rno is the current record position shared by the navigation methods: FirstRecord and
    ''' LastRecord set it to 1, PreRecord lowers it but not below 1, and NextRecord raises it with
    ''' no upper limit.
    ''' </summary>
    Private m, rno As Integer
    Private dr As OdbcDataReader
    Private cmd As OdbcCommand
    ''' <summary>
    ''' Shows the sender's own tooltip text at once instead of waiting for the hover delay;
    ''' DirectCast throws if the handler is attached to something that is not a Control.
    ''' </summary>
    Private Sub ShowToolTip(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As Control = DirectCast(sender, Control)
        ToolTip1.Show(ToolTip1.GetToolTip(ctrl), ctrl)

    End Sub
    Private Sub HideToolTip(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ctrl As Control = DirectCast(sender, Control)
        ToolTip1.Hide(ctrl)
    End Sub
    ''' <summary>
    ''' With True, this turns off modify, delete and close so the user must finish through save or
    ''' cancel. With False, it turns all six action buttons back on and puts focus on add. Add,
    ''' Modify and Delete each call it with True.
    ''' </summary>
    Public Overridable Sub EditMode(ByVal lEdit As Boolean)
        If lEdit = True Then
            ' If disabling a button raises an error, control jumps to ErrProcClause, which beeps
            ' and shows a message. Exit Sub keeps the normal path from falling into that handler.
            On Error GoTo ErrProcClause
            cmdmodify.Enabled = False
            cmddelete.Enabled = False
            cmdclose.Enabled = False
            Exit Sub
ErrProcClause:
            Beep()
            MsgBox("Invalid Procedure", MsgBoxStyle.Exclamation, "Bluepeak Labs")
        Else
            cmdadd.Enabled = True
            cmdmodify.Enabled = True
            cmddelete.Enabled = True
            cmdsave.Enabled = True
            cmdcancel.Enabled = True
            cmdclose.Enabled = True
            cmdadd.Focus()
        End If

    End Sub
    Public Overridable Sub LabelCaption(ByVal msg As String)
        Label3.Text = msg
    End Sub
    ''' <summary>
    ''' Each shorter overload below sets the form colour and fewer panels; any panel not passed
    ''' keeps its current colour.
    ''' </summary>
    Public Overridable Sub FormColor(ByVal Fclr As Color, ByVal panbut As Color, ByVal pan6 As Color, ByVal pan1 As Color)
        Me.BackColor = Fclr
        Panel6.BackColor = pan6
        PanButtons.BackColor = panbut
        Panel1.BackColor = pan1
    End Sub
    Public Overridable Sub FormColor(ByVal Fclr As Color, ByVal panbut As Color, ByVal pan6 As Color)
        Me.BackColor = Fclr
        Panel6.BackColor = pan6
        PanButtons.BackColor = panbut
    End Sub
    Public Overridable Sub FormColor(ByVal Fclr As Color, ByVal panbut As Color)
        Me.BackColor = Fclr
        PanButtons.BackColor = panbut
    End Sub
    Public Overridable Sub FormColor(ByVal Fclr As Color)
        Me.BackColor = Fclr
    End Sub
    Public Overridable Sub saveFocus()
        cmdsave.Focus()
    End Sub
    ''' <summary>
    ''' Does nothing here; being Overridable, a form that inherits this one can supply the body.
    ''' </summary>
    Public Overridable Sub Populate_Table()
    End Sub
    Public Overridable Sub Add()
        EditMode(True)
    End Sub
    Public Overridable Sub Modify()
        EditMode(True)
    End Sub
    Public Overridable Sub Delete()
        EditMode(True)
    End Sub
    ''' <summary>
    ''' Clicking save reaches this through cmdsave_Click, so an override replaces this message box
    ''' with real saving.
    ''' </summary>
    Public Overridable Sub save()
        MsgBox("Base Form Save Button Clicked")
    End Sub
    ''' <summary>
    ''' Undoes EditMode(True) by enabling every Button placed directly in PanButtons; buttons nested
    ''' deeper are not reached by this loop.
    ''' </summary>
    Public Overridable Sub Display_Buttons()
        For Each cntrl As Control In PanButtons.Controls
            If TypeOf cntrl Is Button Then
                cntrl.Enabled = True
            End If
        Next

        Me.cmdadd.Focus()
    End Sub
    Public Overridable Sub Cancel()
        Display_Buttons()
    End Sub
    Public Overridable Sub CloseForm()
        Close()
    End Sub
    Private Sub cmdadd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdadd.Click
        Add()
    End Sub

    ''' <summary>
    ''' The modify button calls EditHide, which hides that button, not Modify.
    ''' </summary>
    Private Sub cmdmodify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdmodify.Click
        EditHide()
    End Sub

    Private Sub cmdsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdsave.Click
        save()
    End Sub

    Private Sub cmdcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdcancel.Click
        Cancel()
    End Sub

    Private Sub cmdclose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdclose.Click
        CloseForm()
    End Sub

    Private Sub PanButtons_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanButtons.Paint

    End Sub
    Public Overridable Sub FirstRecord()
        rno = 1

    End Sub

    Private Sub cmdfirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdfirst.Click
        FirstRecord()
    End Sub
    Public Overridable Sub PreRecord()
        ' Stops at 1, the first record.
        If rno > 1 Then
            rno -= 1
        End If
    End Sub

    Private Sub cmdpre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdpre.Click
        PreRecord()
    End Sub
    ''' <summary>
    ''' Each click adds one, so 3 becomes 4.
    ''' </summary>
    Public Overridable Sub NextRecord()
        rno += 1
    End Sub
    Public Overridable Sub HideDispPanel()
        cmdfirst.Visible = False
        cmdpre.Visible = False
        cmdnext.Visible = False
        Cmdlast.Visible = False
    End Sub
    Public Overridable Sub EditHide()
        cmdmodify.Visible = False
    End Sub
    Public Overridable Sub DeleteHide()
        MsgBox("Base Form Save Button Clicked")
    End Sub

    Private Sub cmdnext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdnext.Click
        NextRecord()
    End Sub
    Public Overridable Sub LastRecord()
        rno = 1
    End Sub

    Private Sub Cmdlast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cmdlast.Click
        LastRecord()
    End Sub

    Private Sub FrmBtnCtlEng_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LabelCaption("New")
        FormColor(Color.Silver, Color.Gray, Color.DarkGray, Color.DarkGray)
        ' Centres the button panel horizontally. With a client width of 800 and a panel width of
        ' 300, Left becomes 400 - 150 = 250. With a client width of 801, the result is 250.5,
        ' which is rounded to even when stored in the Integer property, giving 250.
        PanButtons.Left = Me.ClientSize.Width / 2 - PanButtons.Width / 2
    End Sub

    Private Sub cmddelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmddelete.Click
        ' The delete button calls DeleteHide, which in this form only shows a message box.
        DeleteHide()
    End Sub

    Private Sub FrmBtnControl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub
End Class
