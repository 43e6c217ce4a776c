' Sends one fixed plain-text message over SMTP each time the button is clicked, reading the server
' host from application settings.
Imports System.Net.Mail
Public Class FrmSendEmail


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim mail As MailMessage = New MailMessage()
        mail.Subject = "Test Mail"
        mail.[To].Add("recipient@mail.example")
        mail.From = New MailAddress("sender@mail.example")
        mail.Body = "This is test message from Vb.net"

        ' The host is read from settings, while the port, SSL and credentials are set in code
        ' below.
        Dim smtpobj As SmtpClient = New SmtpClient(My.Settings.SmtpHost)
        smtpobj.EnableSsl = True
        smtpobj.Credentials = New System.Net.NetworkCredential("sender", "YOUR_PASSWORD")
        smtpobj.Port = 25
        ' Send is synchronous, so the form waits until the server replies.
        smtpobj.Send(mail)
        mail.Dispose()
        smtpobj.Dispose()
    End Sub
End Class
