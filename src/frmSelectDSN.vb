' Lets the user pick an ODBC data source name from the per-user or machine-wide registry list and
' builds an ODBC connection string from its stored settings. GetDSNList fills the list box on load
' and whenever either option button becomes checked. Picking an entry pre-fills and locks the user
' and password boxes. OK rebuilds the string from the same registry values plus any typed
' credentials, stores it encrypted, calls OpenConnection and closes with DialogResult.OK. Both
' handlers read the hive chosen by optUser, so they match the listed entries.
Imports Microsoft.Win32

Public Class frmSelectDSN

    ''' <summary>
    ''' Lists the value names, which are the DSN names, under the ODBC Data Sources key of the
    ''' current user (fUser True) or the local machine. The list is cleared in both cases, so a
    ''' missing key leaves it empty.
    ''' </summary>
    Sub GetDSNList(lst As ListBox, Optional fUser As Boolean = True)
        Dim regKey As RegistryKey
        Dim regValue As String
        If fUser Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\ODBC Data Sources")
        Else ' system
            regKey = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\ODBC Data Sources")
        End If
        lst.Items.Clear()
        If Not regKey Is Nothing Then
            ' Einträge auflisten
            For Each regValue In regKey.GetValueNames
                lst.Items.Add(regValue)
            Next regValue
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Dim fTrustedConnection As Boolean = False
        Dim strDSN As String
        Dim strConnect As String
        Dim regKeyOdbcIniDSN As RegistryKey
        Dim regkeyDatabase As RegistryKey
        Dim regString As String
        Dim strUser As String = ""
        Dim strPWD As String = ""
        strDSN = ListBox1.SelectedItem
        ' With no selection strDSN is Nothing, which VB compares equal to "", so the handler
        ' returns.
        If strDSN = "" Then
            Exit Sub
        End If
        ' Registry-Schlüssel öffnen
        If optUser.Checked Then
            regkeyDatabase = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\")
        Else
            regkeyDatabase = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\")
        End If
        regKeyOdbcIniDSN = regkeyDatabase.OpenSubKey(strDSN)
        If Not regKeyOdbcIniDSN Is Nothing Then
            ' Each non-empty value is appended as Key=Value; in the order Database, Server,
            ' Trusted_Connection, UID, PWD. For example, Database=Sales and Server=srv1 give
            ' "ODBC;Database=Sales;Server=srv1;".
            strConnect = "ODBC;"
            regString = regKeyOdbcIniDSN.GetValue("Database", "")
            If regString <> "" Then
                strConnect = strConnect & "Database=" & regString & ";"
            End If
            regString = regKeyOdbcIniDSN.GetValue("Server", "")
            If regString <> "" Then
                strConnect = strConnect & "Server=" & regString & ";"
            End If
            regString = regKeyOdbcIniDSN.GetValue("Trusted_Connection", "")
            ' Any non-empty value, not only "Yes", counts as trusted and skips the credential
            ' check below.
            If regString <> "" Then
                strConnect = strConnect & "Trusted_Connection=Yes;"
                fTrustedConnection = True
            End If
            regString = regKeyOdbcIniDSN.GetValue("UID", "")
            If regString <> "" Then
                strConnect = strConnect & "UID=" & regString & ";"
                strUser = regString
            End If
            regString = regKeyOdbcIniDSN.GetValue("PWD", "")
            If regString <> "" Then
                strConnect = strConnect & "PWD=" & regString & ";"
                strPWD = regString
            End If
            ' Treiber öffnen
            regKeyOdbcIniDSN = regkeyDatabase.OpenSubKey("Odbc Data Sources")
            If Not regKeyOdbcIniDSN Is Nothing Then
                regString = regKeyOdbcIniDSN.GetValue(strDSN, "")
                If regString <> "" Then
                    strConnect = strConnect & "Driver=" & regString & ";"
                End If
            End If
            ' Without a trusted connection, both user and password are needed. Missing ones come
            ' from the text boxes. If either is still empty, the dialog stays open after the
            ' message.
            If Not fTrustedConnection And (strPWD = "" Or strUser = "") Then
                If strPWD = "" And txtPWD.Text <> "" Then
                    strPWD = txtPWD.Text
                End If
                If strUser = "" And txtUID.Text <> "" Then
                    strUser = txtUID.Text
                End If
                If strPWD = "" Or strUser = "" Then
                    MsgBox("Datenbankverbindung nicht möglich! Bitte geben Sie Benutzername und Kennwort an. ", MsgBoxStyle.Exclamation, "Fehler")
                    Exit Sub
                Else
                    strConnect = strConnect & "PWD=" & strPWD & ";"
                    strConnect = strConnect & "UID=" & strUser & ";"
                End If
            End If
            ' The connection values are stored before OpenConnection runs and the dialog closes.
            glbDatenanbindung = "ODBC-Verbindung"
            glbDatenconnect = EncryptODBC(strConnect)
            OpenConnection()
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub cmdQuit_Click(sender As Object, e As EventArgs) Handles cmdQuit.Click
        Close()
    End Sub

    Private Sub frmSelectDSN_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GetDSNList(ListBox1, True)
    End Sub

    Private Sub optUser_CheckedChanged(sender As Object, e As EventArgs) Handles optUser.CheckedChanged
        ' CheckedChanged fires for the button being cleared as well as the one being set; only the
        ' newly checked one reloads.
        If sender.checked Then
            Call GetDSNList(ListBox1, True)
        End If
    End Sub

    Private Sub optSystem_CheckedChanged(sender As Object, e As EventArgs) Handles optSystem.CheckedChanged
        If sender.checked Then
            Call GetDSNList(ListBox1, False)
        End If
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        Dim regKeyOdbcIniDSN As RegistryKey
        Dim regString As String
        Dim regKeyDatabase As RegistryKey
        Dim strDSN As String
        Dim strPWD As String = ""
        Dim strUser As String = ""

        ' Name der ausgewählten DSN feststellen
        strDSN = ListBox1.SelectedItem
        If strDSN = "" Then Exit Sub
        ' Registry-Schlüssel öffnen
        If optUser.Checked Then
            regKeyDatabase = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\")
        Else
            regKeyDatabase = Registry.LocalMachine.OpenSubKey("Software\ODBC\ODBC.INI\")
        End If
        regKeyOdbcIniDSN = regKeyDatabase.OpenSubKey(strDSN)
        ' Clearing first keeps values from a previously chosen DSN from carrying over.
        txtUID.Text = ""
        txtPWD.Text = ""
        If Not regKeyOdbcIniDSN Is Nothing Then
            regString = regKeyOdbcIniDSN.GetValue("Trusted_Connection", "")
            If regString = "" Then
                regString = regKeyOdbcIniDSN.GetValue("UID", "")
                If regString <> "" Then txtUID.Text = regString
                txtUID.Enabled = (regString = "")
                regString = regKeyOdbcIniDSN.GetValue("PWD", "")
                If regString <> "" Then txtPWD.Text = regString
            Else
                txtUID.Enabled = False
            End If
            ' regString holds the PWD value in the non-trusted branch, else the Trusted_Connection
            ' value. So either a stored password or a trusted connection disables the box. For
            ' example, Trusted_Connection=Yes leaves "Yes", and Enabled becomes False.
            txtPWD.Enabled = (regString = "")
        End If
    End Sub
End Class
