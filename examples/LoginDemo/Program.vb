''' <summary>
''' A caller's part: a login form derived from FrmLogin whose save() opens a data-entry form
''' derived from FrmBtnCtlEng.
''' </summary>
Module Program
    Sub Main()
        Application.Run(New CompanyLogin)
    End Sub
End Module

Public Class CompanyLogin
    Inherits Applications.FrmLogin

    Public Overrides Sub save()
        Dim entry As New CustomerEntry
        entry.Show()
        entry.LabelCaption("Customers of " & UnameText)
    End Sub
End Class

Public Class CustomerEntry
    Inherits Applications.FrmBtnCtlEng

    Public Overrides Sub save()
        MsgBox("Saved.")
        EditMode(False)
    End Sub
End Class
