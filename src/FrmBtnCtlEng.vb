' Provides a base data-entry form whose Add, Modify, Save, Cancel, Close, Delete and
' record-navigation buttons each call an overridable method, so that derived forms supply the
' record behaviour. The navigation methods share the rno record position. EditMode and
' Display_Buttons switch the button panel between entry and browsing states. On load, the form
' sets its caption and colours and centres the button panel. Mouse hover and leave handlers
' highlight whichever of the ten buttons the pointer is over.
Imports System.Data.Odbc


Public Class FrmBtnCtlEng
    Dim m As Integer
    ''' <summary>
    ''' Record position used by the navigation methods: FirstRecord sets it to 1, PreRecord stops at
    ''' 1, and NextRecord adds 1 with no upper limit.
    ''' </summary>
    Dim rno As Integer
    Dim dr As OdbcDataReader
    Dim cmd As OdbcCommand

    Private Sub ShowToolTip(ByVal sender As Object, ByVal e As EventArgs)
        ' CType throws InvalidCastException if the sender is not a Control; the handler then shows
        ' whatever text ToolTip1 already holds for that control.
        Dim ctl As Control = CType(sender, Control)
        ToolTip1.Show(ToolTip1.GetToolTip(ctl), ctl)
    End Sub
    Private Sub HideToolTip(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctl As Control = CType(sender, Control)
        ToolTip1.Hide(ctl)
    End Sub
    ''' <summary>
    ''' True disables Modify, Delete and Close while leaving Add, Save and Cancel as they were;
    ''' False enables all six buttons and moves focus to Add.
    ''' </summary>
    Public Overridable Sub EditMode(ByVal lEdit As Boolean)
        If lEdit = True Then
            ' Any runtime error in the disabling steps jumps to ErrProcClause instead of reaching
            ' the caller.
            On Error GoTo ErrProcClause
            cmdModify.Enabled = False

            cmddelete.Enabled = False
            cmdclose.Enabled = False

            ' Keeps the normal path from running into the ErrProcClause handler, which beeps and
            ' shows a message instead of raising the error.
            Exit Sub
ErrProcClause:
            Beep()
            MsgBox("Invalid Procedure", MsgBoxStyle.Exclamation, "Contoso Business Services")
        Else

            cmdAdd.Enabled = True
            cmdModify.Enabled = True
            cmddelete.Enabled = True
            cmdsave.Enabled = True
            cmdcancel.Enabled = True
            cmdclose.Enabled = True
            Me.cmdAdd.Focus()
        End If

    End Sub
    Public Overridable Sub LabelCaption(ByVal msg As String)
        Me.Label3.Text = msg
    End Sub
    ''' <summary>
    ''' The overloads colour the form and a decreasing set of panels; any panel that is not passed
    ''' keeps its current colour.
    ''' </summary>
    Public Overridable Sub FormColor(ByVal Fclr As Color, ByVal panbut As Color, ByVal pan6 As Color, ByVal pan1 As Color)
        Me.BackColor = Fclr
        Me.Panel6.BackColor = pan6
        Me.PanButtons.BackColor = panbut
        Me.Panel1.BackColor = pan1

    End Sub
    Public Overridable Sub FormColor(ByVal Fclr As Color, ByVal panbut As Color, ByVal pan6 As Color)
        Me.BackColor = Fclr
        Me.Panel6.BackColor = pan6
        Me.PanButtons.BackColor = panbut


    End Sub
    Public Overridable Sub FormColor(ByVal Fclr As Color, ByVal panbut As Color)
        Me.BackColor = Fclr
        Me.PanButtons.BackColor = panbut


    End Sub
    Public Overridable Sub FormColor(ByVal Fclr As Color)
        Me.BackColor = Fclr

    End Sub
    Public Overridable Sub saveFocus()
        Me.cmdsave.Focus()
    End Sub
    Public Overridable Sub Populate_Table()

    End Sub
    ''' <summary>
    ''' The base Add, Modify and Delete only enter edit mode, so an override that calls MyBase keeps
    ''' the button states consistent.
    ''' </summary>
    Public Overridable Sub Add()
        EditMode(True)

    End Sub
    Public Overridable Sub Modify()
        EditMode(True)
    End Sub
    Public Overridable Sub Delete()
        EditMode(True)
    End Sub
    Public Overridable Sub save()
        MsgBox("Base Form Save Button Clicked")
    End Sub
    Public Overridable Sub Display_Buttons()
        ' Only direct children of PanButtons are enabled, not controls nested inside containers;
        ' Cancel relies on this to leave edit mode.
        For Each ctl As Control In PanButtons.Controls
            If TypeOf ctl Is Button Then
                ctl.Enabled = True
            End If
        Next
        Me.cmdAdd.Focus()

    End Sub
    Public Overridable Sub Cancel()
        Display_Buttons()

    End Sub
    Public Overridable Sub CloseForm()
        Me.Close()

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
    ''' <summary>
    ''' Stops rno at 1, the first record; calling this at 1 leaves it at 1.
    ''' </summary>
    Public Overridable Sub PreRecord()
        If rno > 1 Then
            rno = rno - 1
        End If

    End Sub

    Private Sub cmdpre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdpre.Click
        PreRecord()

    End Sub
    Public Overridable Sub NextRecord()
        ' No count check happens here, so any bound on rno depends on the override.
        rno = rno + 1
    End Sub
    Public Overridable Sub HideDispPanel()
        ' Only the four navigation buttons are hidden; the edit buttons stay visible.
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

    Private Sub FrmBtnCtlEng_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.LabelCaption("New")
        Me.FormColor(Color.Silver, Color.Gray, Color.DarkGray, Color.DarkGray)
        ' For a client width of 801 and a panel width of 600, this gives 400.5 minus 300, which is
        ' 100.5; converting to Integer rounds to even, giving 100. The Resize handler is empty, so
        ' the panel is centred only on load.
        Me.PanButtons.Left = (Me.ClientSize.Width / 2) - (Me.PanButtons.Width / 2)
    End Sub

    Private Sub cmddelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmddelete.Click
        DeleteHide()
    End Sub

    Private Sub FrmBtnCtlEng_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

    End Sub

    Private Sub cmdModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModify.Click
        EditHide()
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Add()
    End Sub

    Private Sub cmdAdd_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.MouseHover, cmdModify.MouseHover, cmdclose.MouseHover, cmdcancel.MouseHover, cmdsave.MouseHover, cmddelete.MouseHover, Cmdlast.MouseHover, cmdnext.MouseHover, cmdpre.MouseHover, cmdfirst.MouseHover
        ' Because sender is typed as Object, backcolor is resolved late-bound at runtime, which
        ' lets one handler serve all ten buttons.
        sender.backcolor = Color.GreenYellow

    End Sub

    Private Sub cmdAdd_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.MouseLeave, cmdModify.MouseLeave, cmdclose.MouseLeave, cmdcancel.MouseLeave, cmdsave.MouseLeave, cmddelete.MouseLeave, Cmdlast.MouseLeave, cmdnext.MouseLeave, cmdpre.MouseLeave, cmdfirst.MouseLeave
        ' The button gets the default control colour, not any colour it had before the hover.
        sender.backcolor = Control.DefaultBackColor

    End Sub
End Class
