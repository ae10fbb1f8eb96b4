Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Collects SMTP server settings, sender and recipient details, a subject and both HTML and
''' plain-text bodies from text boxes, then sends one message through the AddEmailLib objects when
''' the Send button is clicked. The click handler builds an SmtpMailClass and a MailMessageClass
''' from the current field values and hands the message to Send. A zero result is reported in
''' labelStatus, a non-zero result is shown with its code and error text, and any exception is
''' surfaced through validator1 instead.
''' </summary>
Public Class WebForm1
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents textToName As System.Web.UI.WebControls.TextBox
	Protected WithEvents textSenderEmail As System.Web.UI.WebControls.TextBox
	Protected WithEvents textToEmail As System.Web.UI.WebControls.TextBox
	Protected WithEvents textCcName As System.Web.UI.WebControls.TextBox
	Protected WithEvents textSmtpPassword As System.Web.UI.WebControls.TextBox
	Protected WithEvents textCcEmail As System.Web.UI.WebControls.TextBox
	Protected WithEvents textSubject As System.Web.UI.WebControls.TextBox
	Protected WithEvents textSenderName As System.Web.UI.WebControls.TextBox
	Protected WithEvents textHtmlBody As System.Web.UI.WebControls.TextBox
	Protected WithEvents textBody As System.Web.UI.WebControls.TextBox
	''' <summary>
	''' Used only to display exception text from the click handler.
	''' </summary>
	Protected WithEvents validator1 As System.Web.UI.WebControls.CustomValidator
	Protected WithEvents labelStatus As System.Web.UI.WebControls.Label
	Protected WithEvents buttonSend As System.Web.UI.WebControls.Button
	Protected WithEvents chkSmtpSPA As System.Web.UI.WebControls.CheckBox
	Protected WithEvents textSmtpUsername As System.Web.UI.WebControls.TextBox
	Protected WithEvents textSmtpServer As System.Web.UI.WebControls.TextBox
	Protected WithEvents textSmtpPort As System.Web.UI.WebControls.TextBox
	Protected WithEvents chkSmtpSSL As System.Web.UI.WebControls.CheckBox

	'NOTE: The following procedure is required by the Web Form Designer
	'It can be modified using the Web Form Designer.  
	'Do not modify it using the code editor.
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
	End Sub

	Private Sub buttonSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSend.Click
		' Clears the previous click's error and status, so only the outcome of this send is shown.
		validator1.ErrorMessage = ""
		validator1.IsValid = True
		labelStatus.Text = ""

		Try
			Dim m As AddEmailLib.MailMessageClass
			Dim senderAddress As AddEmailLib.MailAddressClass
			Dim recipient As AddEmailLib.MailAddressClass

			Dim smtp As New AddEmailLib.SmtpMailClass
			smtp.SmtpServer = textSmtpServer.Text
			' An empty or non-numeric port makes Integer.Parse throw, which skips the send and
			' lands in the Catch below.
			smtp.SmtpPort = Integer.Parse(textSmtpPort.Text)
			' The SSL and SPA flags are only ever set to True here; an unchecked box leaves the
			' library's own default in place.
			If (chkSmtpSSL.Checked) Then
				smtp.SmtpSSL = True
			End If
			smtp.SmtpUsername = textSmtpUsername.Text
			smtp.SmtpPassword = textSmtpPassword.Text
			If (chkSmtpSPA.Checked) Then
				smtp.SmtpSPA = True
			End If

			m = New AddEmailLib.MailMessageClass

			m.MessageSubject = textSubject.Text
			m.MessagePriority = AddEmailLib.MailPriority.smtpNormalPriority

			' The HTML box becomes the main body, and the plain-text box is attached as the
			' alternative body.
			m.MessageBody = textHtmlBody.Text
			m.MessageBodyFormat = AddEmailLib.MailFormat.smtpFormatHtml
			m.AltMessageBody = textBody.Text

			senderAddress = New AddEmailLib.MailAddressClass
			senderAddress.Address = textSenderEmail.Text
			senderAddress.Name = textSenderName.Text
			m.Sender = senderAddress

			' A recipient is added only when its address box is non-empty, so a name typed without
			' an address is ignored; if both boxes are empty, the message goes to Send with no
			' recipients.
			If textToEmail.Text.Length > 0 Then
				recipient = New AddEmailLib.MailAddressClass
				recipient.Address = textToEmail.Text
				recipient.Name = textToName.Text
				m.AddRecipient(recipient)
			End If
			If textCcEmail.Text.Length > 0 Then
				recipient = New AddEmailLib.MailAddressClass
				recipient.Address = textCcEmail.Text
				recipient.Name = textCcName.Text
				m.AddCcRecipient(recipient)
			End If

			Dim res As Integer
			Dim errMessage As String
			res = smtp.Send(m, True, errMessage)

			' Zero is read as success; any other value, such as 5, is shown as "Error 5. "
			' followed by errMessage.
			If (res = 0) Then
				labelStatus.Text = "Sent successfully!"
			Else
				labelStatus.Text = "Error " + res.ToString + ". " + errMessage
			End If
		Catch ex As Exception
			' Marking the validator invalid makes the page display its ErrorMessage, which covers
			' both parse failures and errors thrown by the library.
			validator1.ErrorMessage = ex.Message
			validator1.IsValid = False
		End Try
	End Sub

End Class
