Imports Microsoft.Win32

Public Class DsnTests
    Implements IDisposable

    ''' <summary>
    ''' The user DSN layout under HKEY_CURRENT_USER: the "ODBC Data Sources" key lists each DSN name
    ''' with its driver, and a key of the DSN's own name holds its values.
    ''' </summary>
    Private Const Odbc As String = "Software\ODBC\ODBC.INI\"

    ''' <summary>
    ''' A user DSN ElneVanTest with the given values, driver MariaDB.
    ''' </summary>
    Private Sub AddDsn(ParamArray values() As String)
        Registry.CurrentUser.CreateSubKey(Odbc & "ODBC Data Sources").SetValue("ElneVanTest", "MariaDB")
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(Odbc & "ElneVanTest")
        ' The arguments come as name, value pairs, so index i is a name and i + 1 its value; an
        ' odd count runs past the end on the last name.
        For i As Integer = 0 To values.Length - 1 Step 2
            key.SetValue(values(i), values(i + 1))
        Next
    End Sub

    ''' <summary>
    ''' xunit makes a new instance for each test and disposes it afterwards, so each test starts
    ''' without the DSN; passing False keeps the cleanup from throwing where a test has already
    ''' deleted the key.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Registry.CurrentUser.DeleteSubKeyTree(Odbc & "ElneVanTest", False)
        Registry.CurrentUser.CreateSubKey(Odbc & "ODBC Data Sources").DeleteValue("ElneVanTest", False)
    End Sub

    <Fact>
    Sub OkStoresEncryptedConnectStringOfSelectedDsn()
        AddDsn("Database", "elnevan", "Server", "127.0.0.1", "UID", "elnevan", "PWD", "elnevan")
        glbDatenanbindung = "Access-Datenbank"
        Using dlg As New frmSelectDSN()
            dlg.Show()
            ' Selecting the DSN fills the user box from its UID value.
            dlg.ListBox1.SelectedItem = "ElneVanTest"
            Assert.Equal("elnevan", dlg.txtUID.Text)
            dlg.cmdOK.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
        End Using
        Assert.Equal("ODBC-Verbindung", glbDatenanbindung)
        ' Decrypting changes the stored value, so it was saved encrypted; it holds the DSN's
        ' values in registry order, then the driver from the data-source list.
        Assert.NotEqual(DecryptODBC(glbDatenconnect), glbDatenconnect)
        Assert.Equal("ODBC;Database=elnevan;Server=127.0.0.1;UID=elnevan;PWD=elnevan;Driver=MariaDB;", DecryptODBC(glbDatenconnect))
    End Sub

    <Fact>
    Sub OkTakesTypedUserWhereDsnStoresOnlyPassword()
        AddDsn("Database", "elnevan", "Server", "127.0.0.1", "PWD", "elnevan")
        Using dlg As New frmSelectDSN()
            dlg.Show()
            dlg.ListBox1.SelectedItem = "ElneVanTest"
            ' With only PWD stored, the user must be typed in and the stored password stays
            ' locked.
            Assert.Equal({True, False}, {dlg.txtUID.Enabled, dlg.txtPWD.Enabled})
            dlg.txtUID.Text = "elnevan"
            dlg.cmdOK.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
        End Using
        Assert.Contains("UID=elnevan;", DecryptODBC(glbDatenconnect))
    End Sub

    <Fact>
    Sub OkWithoutPasswordOrWithoutDsnKeyStaysOpen()
        AddDsn("Database", "elnevan", "Server", "127.0.0.1", "UID", "elnevan")
        glbDatenconnect = "vorher"
        Using dlg As New frmSelectDSN()
            dlg.Show()
            dlg.ListBox1.SelectedItem = "ElneVanTest"
            ' UID without PWD: OK shows one box captioned "Fehler" and the dialog stays open.
            Assert.Equal({"Fehler"}, Answering(DialogResult.OK, AddressOf dlg.cmdOK.PerformClick))
            Assert.True(dlg.Visible)
            ' With the DSN key gone, OK must neither close the dialog nor set OK, and
            ' glbDatenconnect keeps its earlier value.
            Registry.CurrentUser.DeleteSubKeyTree(Odbc & "ElneVanTest")
            dlg.cmdOK.PerformClick()
            Assert.True(dlg.Visible)
            Assert.NotEqual(DialogResult.OK, dlg.DialogResult)
        End Using
        Assert.Equal("vorher", glbDatenconnect)
    End Sub
End Class
