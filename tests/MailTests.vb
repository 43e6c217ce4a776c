Imports System.IO
Imports System.Net.Mail
Imports Applications

''' <summary>
''' FrmSendEmail's button sends the test mail to the SMTP stand-in that tests/run starts
''' (SMTP_MAIL is its message folder, SMTP_LOGINS the logins it accepts).
''' </summary>
Public Class MailTests
    Private ReadOnly folder As String = Environment.GetEnvironmentVariable("SMTP_MAIL")

    ''' <summary>
    ''' The Using disposes the form even when the click throws, as it does when the login is
    ''' refused.
    ''' </summary>
    Private Shared Sub ClickSend()
        Using f As New FrmSendEmail
            f.Show()
            Pump()
            CType(Find(f, "Button1"), Button).PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub SendsTheTestMailWithStartTlsAndLogin()
        ' The count beforehand shows that exactly one new message file appears.
        Dim before = Directory.GetFiles(folder, "*.eml").Length
        ClickSend()
        Dim mails = Directory.GetFiles(folder, "*.eml")
        Assert.Equal(before + 1, mails.Length)
        ' Relies on the message files being numbered 1.eml, 2.eml and so on in arrival order, so
        ' the newest one is named by the count.
        Dim mail = File.ReadAllText(Path.Combine(folder, mails.Length & ".eml"))
        Assert.Contains("Subject: Test Mail", mail)
        Assert.Contains("From: sender@mail.example", mail)
        Assert.Contains("To: recipient@mail.example", mail)
        Assert.Contains("This is test message from Vb.net", mail)
    End Sub

    <Fact>
    Public Sub RefusedLoginRaisesSmtpException()
        Dim logins = Environment.GetEnvironmentVariable("SMTP_LOGINS")
        Dim accepted = File.ReadAllText(logins)
        ' Replaces the accepted logins with one that does not match the form's credentials. The
        ' Finally puts the original content back, so later tests can still send.
        File.WriteAllText(logins, "someone-else other-password" & vbLf)
        Try
            Dim before = Directory.GetFiles(folder, "*.eml").Length
            ' The SmtpException comes out of the click handler through PerformClick.
            Dim ex = Assert.Throws(Of SmtpException)(Sub() ClickSend())
            Assert.Contains("Invalid username or password", ex.Message)
            ' A refused login must leave no message file behind.
            Assert.Equal(before, Directory.GetFiles(folder, "*.eml").Length)
        Finally
            File.WriteAllText(logins, accepted)
        End Try
    End Sub
End Class
