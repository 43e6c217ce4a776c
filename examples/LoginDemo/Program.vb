Imports Applications.namespace1

''' <summary>
''' A caller's part: a login form derived from FrmLogin whose save() checks the typed user ID and
''' password against the Company row, then opens a data-entry form derived from FrmBtnCtlEng.
''' examples/run starts the SQL Server stand-in on this machine for it.
''' </summary>
Module Program
    Friend Db As SqlConnectDatabase

    Sub Main()
        Db = New SqlConnectDatabase("127.0.0.1", "demo", "tester", "secret")
        If Db.SqlScalarQuery("Select count(*) from Company") = 0 Then
            Db.SqlNonQuery("Insert into Company(cocode, cname, UserId, Pass1) values (1, 'Demo Company', 'admin', 'admin')")
        End If
        Application.Run(New CompanyLogin)
    End Sub
End Module

Public Class CompanyLogin
    Inherits Applications.FrmLogin

    Public Overrides Sub save()
        If UnameText <> Db.SqlScalarQuery("Select UserId from Company") OrElse PassText <> Db.SqlScalarQuery("Select Pass1 from Company") Then
            MsgBox("User ID or password is wrong.")
            Return
        End If
        Dim entry As New CustomerEntry
        entry.Show()
        entry.LabelCaption("Customers of " & Db.CompanyName())
    End Sub
End Class

Public Class CustomerEntry
    Inherits Applications.FrmBtnCtlEng

    Public Overrides Sub save()
        MsgBox("Saved.")
        EditMode(False)
    End Sub
End Class
