''' <summary>
''' Drives the page end to end over HTTP against the site that SiteFixture starts; xUnit creates
''' that fixture once and shares it across every test in the class. Each send test posts the form
''' through Post, reads a status element from the returned HTML with Shown, and checks the stored
''' mail with Stored. Stored deletes the files it reads, so each test starts with an empty mailbox.
''' Failure tests assert that nothing was stored. ValidatorShowsABadPort expects the page to show
''' the same text that Integer.Parse raises for the same input.
''' </summary>
Public Class WebForm1Tests
	Implements IClassFixture(Of SiteFixture)

	Private ReadOnly site As SiteFixture

	Public Sub New(ByVal site As SiteFixture)
		Me.site = site
	End Sub

	' Posts the form as a browser does, filled with a mail to Bob and Cy, with the given fields changed.
	Private Function Post(ParamArray changes() As String) As String
		Using client As New WebClient()
			Dim form As New NameValueCollection()
			' Copies every hidden field whose name starts with two underscores, such as the view
			' state, from a fresh GET so that the page accepts the POST as its own postback. The
			' pattern only matches when the attributes come in the order name, id, value.
			For Each hidden As Match In Regex.Matches(client.DownloadString(SiteFixture.Page), "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
				form(hidden.Groups(1).Value) = hidden.Groups(2).Value
			Next
			form("textSmtpServer") = "127.0.0.1"
			form("textSmtpPort") = "2525"
			form("textSenderName") = "Ann"
			form("textSenderEmail") = "ann@example.com"
			form("textToName") = "Bob"
			form("textToEmail") = "bob@example.com"
			form("textCcName") = "Cy"
			form("textCcEmail") = "cy@example.com"
			form("textSubject") = "Hello"
			form("textHtmlBody") = "<p>Hi <b>there</b></p>"
			form("textBody") = "Hi there"
			form("buttonSend") = "Send"
			' changes holds name, value pairs applied over the defaults. For example,
			' Post("textSmtpPort", "x") replaces 2525 with x.
			For i = 0 To changes.Length - 1 Step 2
				form(changes(i)) = changes(i + 1)
			Next
			Return Text.Encoding.UTF8.GetString(client.UploadValues(SiteFixture.Page, form))
		End Using
	End Function

	Private Shared Function Shown(ByVal html As String, ByVal id As String) As String
		' Takes the text between the opening tag of the element with that id and the next tag. A
		' failed match gives an empty string. The id goes into the pattern unescaped.
		Return Regex.Match(html, "id=""" & id & """[^>]*>([^<]*)<").Groups(1).Value
	End Function

	' Reads and removes the messages that the SMTP server has stored.
	Private Function Stored() As List(Of MimeMessage)
		Dim messages As New List(Of MimeMessage)
		For Each file In Directory.GetFiles(Path.Combine(site.MailFolder, "new"))
			messages.Add(MimeMessage.Load(file))
			IO.File.Delete(file)
		Next
		Return messages
	End Function

	<Fact>
	Public Sub ServesTheForm()
		Dim html As String
		Using client As New WebClient()
			html = client.DownloadString(SiteFixture.Page)
		End Using
		Assert.Contains("<form", html)
		For Each name In {"textSmtpServer", "textSmtpPort", "chkSmtpSSL", "chkSmtpSPA", "textSmtpUsername", "textSmtpPassword", "textSenderName", "textSenderEmail", "textToName", "textToEmail", "textCcName", "textCcEmail", "textSubject", "textHtmlBody", "textBody", "buttonSend"}
			Assert.Contains("name=""" & name & """", html)
		Next
	End Sub

	<Fact>
	Public Sub SendsHtmlMailToAndCc()
		Assert.Equal("Sent successfully!", Shown(Post(), "labelStatus"))
		Dim message = Assert.Single(Stored())
		Assert.Equal("Ann <ann@example.com>", message.Headers("From"))
		Assert.Equal("Bob <bob@example.com>", message.Headers("To"))
		Assert.Equal("Cy <cy@example.com>", message.Headers("Cc"))
		' aiosmtpd adds X-RcptTo from the SMTP envelope, so this confirms that both the To and the
		' Cc address were delivered.
		Assert.Equal("bob@example.com, cy@example.com", message.Headers("X-RcptTo"))
		Assert.Equal("Hello", message.Subject)
		Assert.Equal("<p>Hi <b>there</b></p>", message.HtmlBody)
		Assert.Equal("Hi there", message.TextBody)
	End Sub

	<Fact>
	Public Sub SendsToCcAloneWhenToIsEmpty()
		Assert.Equal("Sent successfully!", Shown(Post("textToEmail", ""), "labelStatus"))
		Dim message = Assert.Single(Stored())
		Assert.Empty(message.To)
		Assert.Equal("cy@example.com", message.Headers("X-RcptTo"))
	End Sub

	<Theory>
	<InlineData("textSmtpUsername", "ann")>
	<InlineData("chkSmtpSSL", "on")>
	<InlineData("textSmtpPort", "2526")>
	Public Sub ShowsTheErrorWhenSendingFails(ByVal field As String, ByVal value As String)
		' Each input should make sending fail against the plain test server: a login it does not
		' offer, SSL it does not speak, or a port with no listener. The status must read "Error",
		' a code of 1 or more, then a message.
		Assert.Matches("^Error [1-9][0-9]*\. .+", Shown(Post(field, value), "labelStatus"))
		Assert.Empty(Stored())
	End Sub

	<Fact>
	Public Sub ValidatorShowsABadPort()
		' Takes the message from the runtime, so the test does not depend on its wording or
		' language.
		Dim expected = Assert.Throws(Of FormatException)(Function() Integer.Parse("x")).Message
		Assert.Equal(expected, Shown(Post("textSmtpPort", "x"), "validator1"))
		Assert.Empty(Stored())
	End Sub
End Class
