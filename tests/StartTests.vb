''' <summary>
''' Tests what Form1 shows right after start: the settings from the config file, with the password
''' stored by AES_Encrypt and shown decrypted, the service as stopped, and a queue that hides sent
''' mails by default.
''' </summary>
Public Class StartTests
    <Fact>
    Sub StartShowsSettingsFromConfigAndStoppedService()
        WriteConfig("Server=smtp.example.org", "Port=2525", "Username=admin",
                    "PWD=" & AES_Encrypt("geheim", "CONFIG_KEY_PLACEHOLDER"),
                    "Datenanbindung=Access-Datenbank", "Datenpfad=" & MakeAccessData())
        Using f As Form1 = ShowForm()
            Assert.Equal("smtp.example.org", f.txtServer.Text)
            Assert.Equal("2525", f.txtPort.Text)
            Assert.Equal("admin", f.txtUsername.Text)
            Assert.Equal("geheim", f.txtPassword.Text)
            Assert.Equal("Status: beendet", f.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Sub QueueHidesSentMailsUntilUnchecked()
        Dim folder As String = MakeAccessData()
        ' m1 and m2 have no SendeDatum and stay unsent; m3 is sent, so it is neither listed nor
        ' counted until chkHideMails is cleared.
        AddMail("m1", Nothing)
        AddMail("m2", Nothing)
        AddMail("m3", "2026-12-01 10:05:00")
        WriteConfig("Datenanbindung=Access-Datenbank", "Datenpfad=" & folder)
        Using f As Form1 = ShowForm()
            Assert.Equal({"m1", "m2"}, f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t))
            Assert.Equal("2 Mails", f.lblMailCount.Text)
            f.chkHideMails.Checked = False
            Assert.Equal(3, f.ListView1.Items.Count)
            Assert.Equal("3 Mails", f.lblMailCount.Text)
        End Using
    End Sub
End Class
