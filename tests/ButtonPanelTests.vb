Imports System.Reflection
Imports Applications

''' <summary>
''' The data-entry base forms FrmBtnControl (Marathi) and FrmBtnCtlEng (English),
''' which share the button panel's rules.
''' </summary>
Public Class ButtonPanelTests
    Implements IDisposable
    ''' <summary>
    ''' The names are kept in this order so that each Boolean array in the asserts lines up with
    ''' them.
    ''' </summary>
    Private Shared ReadOnly Actions As String() = {"cmdadd", "cmdmodify", "cmddelete", "cmdsave", "cmdcancel", "cmdclose"}
    Private Shared ReadOnly Navigation As String() = {"cmdfirst", "cmdpre", "cmdnext", "Cmdlast"}

    ''' <summary>
    ''' Holds the form the current test opened; Dispose releases it afterwards, even when cmdclose
    ''' has already disposed it.
    ''' </summary>
    Private shown As Form

    Public Sub Dispose() Implements IDisposable.Dispose
        shown.Dispose()
    End Sub

    ''' <summary>Shows a new form of formType, late bound: the two forms share no base.</summary>
    Private Function Open(ByVal formType As Type) As Object
        ' The form is shown and Pump is called before the form is returned, so the checks run
        ' against a displayed form.
        shown = Activator.CreateInstance(formType)
        shown.Show()
        Pump()
        Return shown
    End Function

    Private Shared Function Click(ByVal f As Control, ByVal name As String) As List(Of String)
        ' Returns the list Messages gathers while PerformClick runs, which the tests compare with
        ' the texts a click should produce.
        Return Messages(Sub() CType(Find(f, name), Button).PerformClick())
    End Function

    Private Shared Function Enabled(ByVal f As Control, ByVal names As String()) As Boolean()
        Return names.Select(Function(n) Find(f, n).Enabled).ToArray()
    End Function

    Private Shared Function RecordNo(ByVal f As Control) As Integer
        ' Reads the private instance field rno by reflection, so both forms must declare a field
        ' of that name; without it, GetField gives Nothing and GetValue is called on Nothing.
        Return f.GetType().GetField("rno", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
    End Function

    <Theory>
    <InlineData(GetType(FrmBtnControl))>
    <InlineData(GetType(FrmBtnCtlEng))>
    Public Sub ButtonPanelRunsTheEditCycle(ByVal formType As Type)
    Dim f = Open(formType)
        Assert.Equal("New", Find(f, "Label3").Text)
        Assert.Equal({Color.Silver, Color.Gray, Color.DarkGray, Color.DarkGray},
                     {f.BackColor, Find(f, "PanButtons").BackColor, Find(f, "Panel6").BackColor, Find(f, "Panel1").BackColor})
        Dim pan = Find(f, "PanButtons")
        ' PanButtons must be centred: its Left is half the client width minus half its own width,
        ' rounded by CInt.
        Assert.Equal(CInt(f.ClientSize.Width / 2 - pan.Width / 2), pan.Left)

        Click(f, "cmdmodify")
        Assert.False(Find(f, "cmdmodify").Visible)
        Assert.Equal({"Base Form Save Button Clicked"}, Click(f, "cmddelete"))
        Click(f, "cmdadd")
        ' After Add, only add, save and cancel are on; Cancel then turns all six back on and gives
        ' cmdadd the focus.
        Assert.Equal({True, False, False, True, True, False}, Enabled(f, Actions))
        Assert.Equal({"Base Form Save Button Clicked"}, Click(f, "cmdsave"))
        Click(f, "cmdcancel")
        Assert.Equal({True, True, True, True, True, True}, Enabled(f, Actions))
        Assert.Same(Find(f, "cmdadd"), f.ActiveControl)

        Click(f, "cmdnext")
        Click(f, "cmdnext")
        Click(f, "cmdnext")
        ' Three Next clicks from the start give rno 3 and Previous gives 2. Last sets rno to 1,
        ' and Previous and First both leave it at 1, never going below.
        Assert.Equal(3, RecordNo(f))
        Click(f, "cmdpre")
        Assert.Equal(2, RecordNo(f))
        Click(f, "Cmdlast")
        Assert.Equal(1, RecordNo(f))
        Click(f, "cmdpre")
        Assert.Equal(1, RecordNo(f))
        Click(f, "cmdfirst")
        Assert.Equal(1, RecordNo(f))

        f.LabelCaption("Edit")
        Assert.Equal("Edit", Find(f, "Label3").Text)
        f.HideDispPanel()
        Assert.All(Navigation, Sub(n) Assert.False(Find(f, n).Visible))

        Click(f, "cmdclose")
        Pump()
        Assert.True(f.IsDisposed)
    End Sub

    <Theory>
    <InlineData(GetType(FrmBtnControl))>
    <InlineData(GetType(FrmBtnCtlEng))>
    Public Sub EditModeAndDisplayButtonsEnableDifferentSets(ByVal formType As Type)
    Dim f = Open(formType)
        f.EditMode(True)
        ' EditMode(True) gives the same set as Add. After every button is switched off,
        ' EditMode(False) turns the six actions back on but leaves navigation off until
        ' Display_Buttons.
        Assert.Equal({True, False, False, True, True, False}, Enabled(f, Actions))
        For Each n In Actions.Concat(Navigation)
            Find(f, n).Enabled = False
        Next
        f.EditMode(False)
        Assert.Equal({True, True, True, True, True, True}, Enabled(f, Actions))
        Assert.Equal({False, False, False, False}, Enabled(f, Navigation))
        Assert.Same(Find(f, "cmdadd"), f.ActiveControl)
        f.Display_Buttons()
        Assert.Equal({True, True, True, True}, Enabled(f, Navigation))
    End Sub

    <Theory>
    <InlineData(GetType(FrmBtnControl))>
    <InlineData(GetType(FrmBtnCtlEng))>
    Public Sub ShorterFormColorOverloadsKeepTheOtherPanels(ByVal formType As Type)
    Dim f = Open(formType)
        Dim panels = Function() {f.BackColor, Find(f, "PanButtons").BackColor, Find(f, "Panel6").BackColor, Find(f, "Panel1").BackColor}
        f.FormColor(Color.Red, Color.Green, Color.Blue)
        ' Each shorter overload sets only the leading colours. Three colours reach the form,
        ' PanButtons and Panel6, two reach the form and PanButtons, and one reaches the form
        ' alone; Panel1 keeps DarkGray throughout.
        Assert.Equal({Color.Red, Color.Green, Color.Blue, Color.DarkGray}, panels())
        f.FormColor(Color.White, Color.Black)
        Assert.Equal({Color.White, Color.Black, Color.Blue, Color.DarkGray}, panels())
        f.FormColor(Color.Pink)
        Assert.Equal({Color.Pink, Color.Black, Color.Blue, Color.DarkGray}, panels())
    End Sub

    <Fact>
    Public Sub EnglishButtonsLightUpWhileHovered()
    ' Only the English form is checked here: each of its ten buttons turns GreenYellow on hover
    ' and goes back to Control.DefaultBackColor on leave.
    Dim f = Open(GetType(FrmBtnCtlEng))
        For Each n In Actions.Concat(Navigation)
            Raise(Find(f, n), "OnMouseHover", EventArgs.Empty)
            Assert.Equal(Color.GreenYellow, Find(f, n).BackColor)
            Raise(Find(f, n), "OnMouseLeave", EventArgs.Empty)
            Assert.Equal(Control.DefaultBackColor, Find(f, n).BackColor)
        Next
    End Sub
End Class
