' Starts the site as the README does, and an SMTP server that stores mail in MailFolder.
Public Class SiteFixture
	Implements IDisposable

	Public Const Page As String = "http://127.0.0.1:8080/WebForm1.aspx"
	''' <summary>
	''' Each fixture gets a new GUID folder. The aiosmtpd Mailbox handler writes a Maildir there, so
	''' delivered mail appears under its "new" subfolder.
	''' </summary>
	Public ReadOnly MailFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
	Private ReadOnly processes As New List(Of Process)

	Public Sub New()
		' The relative paths src and nginx.conf used below resolve against this folder, so it must
		' be set before any Start call.
		Environment.CurrentDirectory = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../..")
		Start("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox " & MailFolder)
		Start("fastcgi-mono-server4", "/applications=/:" & Path.GetFullPath("src") & " /socket=tcp:127.0.0.1:9000")
		Start("nginx", "-p . -c nginx.conf")
		' Polls the page once a second, at most 120 times, and returns on the first successful
		' download. If every try fails, the constructor still returns without error, and the tests
		' then fail on their own requests.
		For i = 1 To 120
			Try
				Using client As New WebClient()
					client.DownloadString(Page)
				End Using
				Return
			Catch ex As WebException
				Threading.Thread.Sleep(1000)
			End Try
		Next
	End Sub

	Private Sub Start(ByVal program As String, ByVal arguments As String)
		processes.Add(Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False}))
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' WaitForExit makes each kill complete before Dispose returns.
		For Each running In processes
			running.Kill()
			running.WaitForExit()
		Next
	End Sub
End Class
