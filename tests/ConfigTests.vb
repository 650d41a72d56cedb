''' <summary>
''' Checks the settings file and the encryption helpers. SaveConfig and LoadConfig work through
''' sybeVel.config beside the program and the shared glb globals, so each test sets the globals it
''' relies on first; the AES and ODBC tests cover the round trip and the inputs that come back as ""
''' or unchanged.
''' </summary>
Public Class ConfigTests
    <Fact>
    Sub SaveConfigReplacesKeysWhateverTheirCaseAndKeepsTheRest()
        ' A second section with its own Server key, plus a lower-case section and key: the asserts
        ' below need names matched whatever their case, with only the settings section's server
        ' replaced.
        File.WriteAllLines(ConfigFile, {"[Andere]", "Server=bleibt", "[einstellungen]", "server=alt", "Unbekannt=1"})
        glbServer = "smtp.example.org" : glbSaveToEML = True : glbSystemmail = "system@example.org"
        ' Mono's marshalling of a Declare's String throws on Nothing; the form never leaves one.
        glbUsername = "" : glbPWD = "" : glbSplitRecipients = "" : glbDatenanbindung = "" : glbDatenpfad = ""
        glbDatenconnect = "" : glbDatabasePassword = "" : glbEmailpfad = ""
        SaveConfig()
        Dim text As String = File.ReadAllText(ConfigFile)
        Assert.Contains("Server=bleibt", text)
        Assert.DoesNotContain("alt", text)
        Assert.Contains("Unbekannt=1", text)

        ' Cleared so that the values checked next can only have come from the file.
        glbServer = "" : glbSaveToEML = False : glbSystemmail = ""
        Assert.True(LoadConfig())
        Assert.Equal("smtp.example.org", glbServer)
        Assert.True(glbSaveToEML)
        Assert.Equal("system@example.org", glbSystemmail)
    End Sub

    <Fact>
    Sub LoadConfigKeepsGlobalsForMissingKeys()
        ' Only Port is in the file, so glbServer must keep its earlier value while Port is read as
        ' the number 25.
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
        ' EncryptODBC tries to decrypt first; the encrypted form decrypts to text, so it is handed
        ' back as it is instead of being encrypted twice.
        Assert.Equal(secret, EncryptODBC(secret))
        Assert.Equal(plain, DecryptODBC(secret))
        ' The plain string contains ';', which is not Base64, so AES_Decrypt gives "" and
        ' DecryptODBC returns the input unchanged.
        Assert.Equal(plain, DecryptODBC(plain))
    End Sub
End Class
