Public Class ConfigTests
    <Fact>
    Sub SaveConfigWritesAndLoadConfigReadsBack()
        File.WriteAllLines(ConfigFile, {"[Andere]", "Server=bleibt", "[einstellungen]", "server=alt", "Unbekannt=1"})
        glbServer = "smtp.example.org" : glbPort = 587 : glbUsername = "admin" : glbPWD = "geheim"
        glbUseSSL = True : glbSendDirect = False : glbSaveToEML = True
        glbSplitRecipients = "5" : glbInterval = 10
        glbDatenanbindung = "Access-Datenbank" : glbDatenpfad = "C:\Daten" : glbDatenconnect = ""
        glbDatabasePassword = "dbgeheim" : glbEmailpfad = "C:\Mails" : glbSystemmail = "system@example.org"
        SaveConfig()

        Dim text As String = File.ReadAllText(ConfigFile)
        Assert.Contains("Server=bleibt", text)
        Assert.DoesNotContain("alt", text)
        Assert.Contains("Unbekannt=1", text)
        Assert.DoesNotContain("geheim", text)

        glbServer = "" : glbPort = 0 : glbUsername = "" : glbPWD = "" : glbUseSSL = False : glbSaveToEML = False
        glbSplitRecipients = "" : glbInterval = 0 : glbDatenpfad = "" : glbDatabasePassword = "" : glbEmailpfad = "" : glbSystemmail = ""
        Assert.True(LoadConfig())
        Assert.Equal({"smtp.example.org", "587", "admin", "geheim", "5", "10", "C:\Daten", "dbgeheim", "C:\Mails", "system@example.org"},
                     {glbServer, CStr(glbPort), glbUsername, glbPWD, glbSplitRecipients, CStr(glbInterval), glbDatenpfad, glbDatabasePassword, glbEmailpfad, glbSystemmail})
        Assert.True(glbUseSSL)
        Assert.False(glbSendDirect)
        Assert.True(glbSaveToEML)
    End Sub

    <Fact>
    Sub LoadConfigKeepsGlobalsForMissingKeys()
        WriteConfig("Port=25")
        glbServer = "vorher"
        Assert.True(LoadConfig())
        Assert.Equal("vorher", glbServer)
        Assert.Equal(25, glbPort)
    End Sub

    <Fact>
    Sub AesRoundTripAndItsEmptyAndUndecryptableCases()
        Dim secret As String = AES_Encrypt("Kennwort 1", "key")
        Assert.NotEqual("Kennwort 1", secret)
        Assert.Equal("Kennwort 1", AES_Decrypt(secret, "key"))
        Assert.Equal("", AES_Encrypt("", "key"))
        Assert.Equal("", AES_Decrypt("", "key"))
        Assert.Equal("", AES_Decrypt("kein Base64!", "key"))
        Assert.Equal("", AES_Decrypt(secret, "anderer key"))
    End Sub

    <Fact>
    Sub OdbcConnectStringEncryptsOnceAndDecryptsEitherForm()
        Dim plain As String = "ODBC;Database=mails;Server=db;UID=sa;PWD=x;"
        Dim secret As String = EncryptODBC(plain)
        Assert.NotEqual(plain, secret)
        Assert.Equal(secret, EncryptODBC(secret))
        Assert.Equal(plain, DecryptODBC(secret))
        Assert.Equal(plain, DecryptODBC(plain))
    End Sub
End Class
