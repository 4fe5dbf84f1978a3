' Sends a UTF-8 HTML mail over authenticated SMTP with SSL, falling back to a default login when
' the caller passes empty credentials and splitting the recipient string into separate addresses.
Imports Velbevex
Imports System.Net
Imports System.Net.Mime
Imports System.Text
Imports System.Net.Mail
Namespace Global.lh_net
Public Class mail
    Public Shared Sub SendMail(ByVal sender_user As String, ByVal sender_passwrod As String, ByVal jieshou As String, ByVal zt As String, ByVal _content As String)
        ''初始化邮件设置 使用默认的认证 smtp服务器地址 端口 使用SSL验证 发送人smtp服务器登录用户名 密码 
        If sender_user = "" Then
            sender_user = "info_staff@mailer.example"
        End If
        If sender_passwrod = "" Then
            sender_passwrod = "YOUR_SMTP_PASSWORD"
        End If
        Dim client As SmtpClient = New SmtpClient()
        client.Host = "smtp.exmail.qq.com"
        client.Port = 25
        client.DeliveryMethod = SmtpDeliveryMethod.Network
        ' UseDefaultCredentials must be set before Credentials, since setting it replaces
        ' Credentials; the reverse order would drop the explicit login.
        client.UseDefaultCredentials = True
        client.Credentials = New NetworkCredential(sender_user, sender_passwrod)
        client.EnableSsl = True
        '初始化邮件体 发件人邮箱 收件人邮箱 邮件主题 主题编码类型 邮件体内容 编码类型
        Dim mailMessage As New MailMessage()
        ' Recipients are joined with $; blank pieces are skipped, so "a@x$$b@y$" adds two
        ' addresses.
        Dim allto() As String = jieshou.Split("$"c)
        For i As Integer = 0 To allto.Count - 1
            If allto(i).Trim() = "" Then
                Continue For
            Else
                mailMessage.[To].Add(allto(i))
            End If
        Next
        ' The From address is fixed and does not follow sender_user.
        mailMessage.From = New MailAddress("recharge_notice@mailer.example", "示例通知服务", System.Text.Encoding.UTF8)
        mailMessage.IsBodyHtml = True
        mailMessage.Subject = zt
        mailMessage.SubjectEncoding = System.Text.Encoding.UTF8
        mailMessage.Body = _content
        mailMessage.BodyEncoding = System.Text.Encoding.UTF8
        ' Send blocks until the server answers and throws an SmtpException if delivery fails.
        client.Send(mailMessage)
    End Sub
End Class
End Namespace
