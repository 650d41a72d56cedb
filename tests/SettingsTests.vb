''' <summary>
''' One round trip of the settings tab: every field is filled in, cmdSaveConfig writes the config
''' file, and a second Form1 that loads that file must show the same values.
''' </summary>
Public Class SettingsTests
    <Fact>
    Sub SaveWritesEveryFieldAndRestartShowsThem()
        WriteConfig("Datenanbindung=Access-Datenbank", "Datenpfad=" & MakeAccessData())
        Dim connect As String = "ODBC;Database=mails;Server=db;UID=sa;PWD=odbcgeheim;"
        Using f As Form1 = ShowForm()
            f.TabControl1.SelectedIndex = 2
            f.txtServer.Text = "smtp.example.org" : f.txtPort.Text = "587" : f.txtUsername.Text = "admin"
            ' "15abc" in the interval comes back as "15", so only its leading digits are kept.
            f.txtPassword.Text = "smtpgeheim" : f.txtSplitRecipients.Text = "5" : f.txtInterval.Text = "15abc"
            f.chkUseSSL.Checked = True : f.chkSendDirect.Checked = True : f.chkSaveEML.Checked = False
            f.txtDatenconnect.Text = connect : f.txtDatabasePassword.Text = "dbgeheim"
            f.txtEMailpfad.Text = "/tmp/mails" : f.txtSystemMail.Text = "system@example.org"
            f.cmdSaveConfig.PerformClick()
        End Using
        ' Each secret entered contains "geheim", so none of them may appear in the file as plain
        ' text.
        Assert.DoesNotContain("geheim", File.ReadAllText(ConfigFile))

        Using f As Form1 = ShowForm()
            ' The connect string is compared after DecryptODBC, which returns plain text
            ' unchanged, so it matches whether the box shows it encrypted or plain.
            Assert.Equal({"smtp.example.org", "587", "admin", "smtpgeheim", "5", "15", "Access-Datenbank", connect, "dbgeheim", "/tmp/mails", "system@example.org"},
                         {f.txtServer.Text, f.txtPort.Text, f.txtUsername.Text, f.txtPassword.Text, f.txtSplitRecipients.Text, f.txtInterval.Text,
                          f.cmbDatenanbindung.Text, DecryptODBC(f.txtDatenconnect.Text), f.txtDatabasePassword.Text, f.txtEMailpfad.Text, f.txtSystemMail.Text})
            Assert.Equal({True, True, False}, {f.chkUseSSL.Checked, f.chkSendDirect.Checked, f.chkSaveEML.Checked})
        End Using
    End Sub
End Class
