' Stand-in for the vendor's AddEmailLib mail component, which can't be had here;
' built on MailKit, with only the members that the page uses.
Public Enum MailPriority
	smtpNormalPriority
End Enum

Public Enum MailFormat
	smtpFormatHtml
End Enum

Public Class MailAddressClass
	Public Address As String
	Public Name As String
End Class

Public Class MailMessageClass
	Public MessageSubject As String
	Public MessagePriority As MailPriority
	Public MessageBody As String
	Public MessageBodyFormat As MailFormat
	Public AltMessageBody As String
	Public Sender As MailAddressClass
	Private ReadOnly message As New MimeMessage()

	Public Sub AddRecipient(ByVal recipient As MailAddressClass)
		message.To.Add(New MailboxAddress(recipient.Name, recipient.Address))
	End Sub

	Public Sub AddCcRecipient(ByVal recipient As MailAddressClass)
		message.Cc.Add(New MailboxAddress(recipient.Name, recipient.Address))
	End Sub

	Friend Function ToMimeMessage() As MimeMessage
		message.From.Add(New MailboxAddress(Sender.Name, Sender.Address))
		message.Subject = MessageSubject
		message.Priority = MimeKit.MessagePriority.Normal
		Dim body As New MultipartAlternative()
		body.Add(New TextPart("plain") With {.Text = AltMessageBody})
		body.Add(New TextPart("html") With {.Text = MessageBody})
		message.Body = body
		Return message
	End Function
End Class

Public Class SmtpMailClass
	Public SmtpServer As String
	Public SmtpPort As Integer
	Public SmtpSSL As Boolean
	Public SmtpUsername As String
	Public SmtpPassword As String
	Public SmtpSPA As Boolean

	' Returns 0 when sent, else the server's reply code or 1.
	Public Function Send(ByVal message As MailMessageClass, ByVal disconnect As Boolean, ByRef errMessage As String) As Integer
		Try
			Using client As New SmtpClient()
				Dim security = SecureSocketOptions.None
				If SmtpSSL Then security = If(SmtpPort = 465, SecureSocketOptions.SslOnConnect, SecureSocketOptions.StartTls)
				client.Connect(SmtpServer, SmtpPort, security)
				If SmtpUsername <> "" Then
					If SmtpSPA Then
						client.Authenticate(New SaslMechanismNtlm(SmtpUsername, SmtpPassword))
					Else
						client.Authenticate(SmtpUsername, SmtpPassword)
					End If
				End If
				client.Send(message.ToMimeMessage())
				client.Disconnect(True)
			End Using
			Return 0
		Catch ex As SmtpCommandException
			errMessage = ex.Message
			Return ex.StatusCode
		Catch ex As Exception
			errMessage = ex.Message
			Return 1
		End Try
	End Function
End Class
