Imports netDumbster.smtp

Public Class MailTests
    Implements IDisposable

    ''' <summary>
    ''' A new instance is made for each test, so each starts its own SMTP server and Dispose stops
    ''' it; ReceivedEmail then holds only that test's mails, and the port is read from
    ''' Server.Configuration.Port.
    ''' </summary>
    Private ReadOnly Server As SimpleSmtpServer = SimpleSmtpServer.Start()

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Stop()
    End Sub

    Private Sub UseServer(port As Integer, user As String, password As String)
        glbServer = "127.0.0.1" : glbPort = port : glbUseSSL = False : glbSendDirect = False
        glbUsername = user : glbPWD = password : glbSaveToEML = False
    End Sub

    <Fact>
    Sub SendButtonSendsTestMailThroughServerInSettings()
        WriteConfig("Server=127.0.0.1", "Port=" & Server.Configuration.Port, "Username=", "PWD=",
                    "Datenanbindung=Access-Datenbank", "Datenpfad=" & MakeAccessData())
        Using f As Form1 = ShowForm()
            f.TabControl1.SelectedIndex = 2
            f.txtTo.Text = "empfaenger@example.org"
            f.txtFrom.Text = "absender@example.org"
            ' A box captioned "Hinweis" marks a failed send (see the test below), so its absence
            ' means the test mail went out; every box shown is answered OK.
            Assert.DoesNotContain("Hinweis", Answering(DialogResult.OK, AddressOf f.cmdTestmail.PerformClick))
        End Using
        Dim mail As SmtpMessage = Assert.Single(Server.ReceivedEmail)
        Assert.Equal("Test Mail", mail.Headers("Subject"))
        Assert.Equal("absender@example.org", mail.FromAddress.Address)
        Assert.Equal("empfaenger@example.org", Assert.Single(mail.ToAddresses).Address)
    End Sub

    <Fact>
    Sub SendWithUserAndPasswordKeepsCopyAsEml()
        UseServer(Server.Configuration.Port, "admin", "geheim")
        glbSaveToEML = True
        ' A new folder on each run, so a testmail.eml left over from an earlier run cannot satisfy
        ' the check.
        glbEmailpfad = Path.Combine(Path.GetTempPath(), "elnevan-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(glbEmailpfad)
        Answering(DialogResult.OK, Sub() SendTest("absender@example.org", "empfaenger@example.org"))
        Assert.Equal(1, Server.ReceivedEmailCount)
        Dim copy As String = File.ReadAllText(Path.Combine(glbEmailpfad, "testmail.eml"))
        Assert.Contains("Subject: Test Mail", copy)
        Assert.Contains("empfaenger@example.org", copy)
    End Sub

    <Fact>
    Sub SendThatReachesNoServerReportsFailure()
        ' One port above the test server, where no listener is expected: the connection fails, and
        ' SendTest reports it with exactly one "Hinweis" box.
        UseServer(Server.Configuration.Port + 1, "", "")
        Assert.Equal({"Hinweis"}, Answering(DialogResult.OK, Sub() SendTest("absender@example.org", "empfaenger@example.org")))
        glbSendDirect = True
        ' With direct sending, the recipient's domain is under the reserved name .invalid, which
        ' has no mail exchanger (see the last test), so there is no server to deliver to either.
        Assert.Equal({"Hinweis"}, Answering(DialogResult.OK, Sub() SendTest("absender@example.org", "jemand@elnevan.invalid")))
        Assert.Equal(0, Server.ReceivedEmailCount)
    End Sub

    <Fact>
    Sub SendMailWithSslAndNoLoginNeedsServerWithTls()
        Dim m As New Net.Mail.MailMessage("absender@example.org", "empfaenger@example.org", "Betreff", "Text")
        ' SendMail reports the failure by returning False rather than throwing, and nothing
        ' reaches the test server.
        Assert.False(SendMail(m, "127.0.0.1", Server.Configuration.Port, True))
        Assert.Equal(0, Server.ReceivedEmailCount)
    End Sub

    <Fact>
    Sub SendAllMailsSendsDueHtmlOnlyMailAndKeepsPlannedDate()
        WriteConfig("Server=127.0.0.1", "Port=" & Server.Configuration.Port, "SplitRecipients=0", "Datenanbindung=Access-Datenbank", "Datenpfad=" & MakeAccessData())
        UseServer(Server.Configuration.Port, "", "")
        ' Tomorrow at 10:00: that mail is not yet due and must stay queued, while the HTML mail
        ' without a planned date is sent.
        Dim planned As Date = Now.Date.AddDays(1).AddHours(10)
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' A German culture is in force while the mails are stored and sent, and is restored in
        ' Finally so later tests run under the original one.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' No subject and no plain text, only an HTML body; it must still be sent, with the
            ' HTML in its first message part.
            InsertMailIntoDatabase("empfaenger@example.org", "", "", "<p>Hallo</p>", "absender@example.org", emID:="html")
            InsertMailIntoDatabase("spaeter@example.org", "Später", "Text", "", "absender@example.org", SendeDatumGeplant:=planned, emID:="spaeter")
            SendAllMails()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim mail As SmtpMessage = Assert.Single(Server.ReceivedEmail)
        Assert.Equal("empfaenger@example.org", Assert.Single(mail.ToAddresses).Address)
        Assert.Contains("<p>Hallo</p>", mail.MessageParts(0).BodyData)
        ' The planned date read back must equal the one stored, so storing and reading it under
        ' de-DE neither shifts nor reformats it.
        Assert.Equal(planned, CDate(Sql("SELECT SendeDatumGeplant FROM EMailsToSend WHERE emID = ?", "spaeter").ExecuteScalar()))
    End Sub

    <Fact>
    Sub MailserverOfDomainWithoutMailExchangerIsEmpty()
        ' A domain under .invalid has no MX records, and GetMailserver gives "" for it.
        Assert.Equal("", GetMailserver("elnevan.invalid"))
    End Sub
End Class
