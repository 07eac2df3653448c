' Builds a mail message and sends it through an SMTP client, with the body marked as HTML by
' default and credentials made from the given username and password.
Imports Alravia.Base.Configuration
Imports System.Net
Imports System.Net.Mail

Namespace Net
Public Class Emailer
    Public Shared Sub Send(ByVal to_email As String, ByVal from_email As String, ByVal subject As String, ByVal body As String, Optional ByVal format_as_html As Boolean = True, Optional ByVal smtp_server As String = "", Optional ByVal username As String = "", Optional ByVal password As String = "")
        Dim msg As New MailMessage(from_email, to_email, subject, body)
        msg.IsBodyHtml = format_as_html

        ' Nothing or empty falls back to the configured server.
        If String.IsNullOrEmpty(smtp_server) Then smtp_server = ConfigurationBase.SmtpServer

        Dim mail As New SmtpClient(smtp_server)
        mail.Credentials = New NetworkCredential(username, password)
        mail.Send(msg)
    End Sub
End Class
End Namespace
