' Windows Forms window that controls a mail-sending Windows service and manages its mail queue
' table and its log files. A one-second System.Timers.Timer repeatedly calls UpdateStatus.
' UpdateStatus reads the service state and version and sets the button caption, enabled state and
' status text through ChangeText. Button4_Click later acts on that same caption to start, continue
' or stop the service. The settings tab copies the shared glb configuration values into the
' controls after LoadConfig and writes them back before SaveConfig, while the queue tab lists rows
' of EMailsToSend through the shared dbConn and changes rows by the emID in the first list column.
Imports System.Data
Imports System.Timers
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.ServiceProcess

Imports System.Drawing.Drawing2D
Imports System.ComponentModel


Imports System.Math
Public Class Form1

    ''' <summary>
    ''' Because no SynchronizingObject is set, Elapsed is raised on a thread-pool thread, so its
    ''' handler cannot write controls directly.
    ''' </summary>
    Private WithEvents Timer1 As System.Timers.Timer

    Private Delegate Sub SetTextDelegate(ByVal TheText As String, ByVal eState As Boolean, ByVal lState As String)

    ''' <summary>
    ''' Sets the service button's caption and enabled state and the status label. When called off
    ''' the UI thread, it posts itself with the same arguments to the UI thread through BeginInvoke
    ''' and returns without waiting, so the controls are written only on the UI thread.
    ''' </summary>
    Private Sub ChangeText(ByVal TheText As String, ByVal eState As Boolean, ByVal lState As String)
        If Button4.InvokeRequired Then
            Dim MyDelegate As New SetTextDelegate(AddressOf ChangeText)
            Me.BeginInvoke(MyDelegate, New Object() {TheText, eState, lState})
        Else
            Button4.Text = TheText
            Button4.Enabled = eState
            Button4.Refresh()
        End If
        If lblStatus.InvokeRequired Then
            Dim MyDelegate As New SetTextDelegate(AddressOf ChangeText)
            Me.BeginInvoke(MyDelegate, New Object() {TheText, eState, lState})
        Else
            lblStatus.Text = "Status: " & lState
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Connect()
        ' Sending happens only when Connect leaves dbConn set and the connection reports Open
        ' after the optional Open call.
        If dbConn IsNot Nothing Then
            If dbConn.State <> ConnectionState.Open Then
                dbConn.Open()
            End If
            If dbConn.State = ConnectionState.Open Then
                SendAllMails()
            End If
        End If
    End Sub


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim ApPath As String
        ApPath = GetAppPath()
        ' The config path changes only when the file exists in the application folder; otherwise
        ' glbConfigFile keeps whatever value it had before.
        If FileIO.FileSystem.FileExists(ApPath & "\frMailSvc.config") Then
            glbConfigFile = ApPath & "\frMailSvc.config"
        End If

        ' Configuration is loaded before any settings are shown. The first status, settings and
        ' queue reads run here on the UI thread, and later status reads come from the timer.
        LoadConfig()
        Timer1 = New System.Timers.Timer
        ' 1000 ms, so the service state on screen is refreshed about once a second.
        Timer1.Interval = 1000
        Timer1.Start()
        UpdateStatus()
        UpdateEinstellungen()
        UpdateWarteschlange()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs)
        SendTest(txtFrom.Text, txtTo.Text)
    End Sub


    ''' <summary>
    ''' Reloads the configuration first, so the fields show the stored values and discard any
    ''' unsaved edits.
    ''' </summary>
    Public Sub UpdateEinstellungen()
        LoadConfig()

        txtServer.Text = glbServer
        txtPort.Text = glbPort
        txtUsername.Text = glbUsername
        txtPassword.Text = glbPWD
        ' Val reads only the leading number of the text, so "25abc" shows as 25 and an empty value
        ' shows as 0.
        txtSplitRecipients.Text = Val(glbSplitRecipients)
        txtInterval.Text = Val(glbInterval)
        ' A box is checked only when the stored value reads as -1, which is the numeric value of
        ' True in VB.
        chkUseSSL.Checked = (Val(glbUseSSL) = -1)
        chkSendDirect.Checked = (Val(glbSendDirect) = -1)
        chkSaveEML.Checked = (Val(glbSaveToEML) = -1)

        cmbDatenanbindung.Text = glbDatenanbindung
        txtDatenpfad.Text = glbDatenpfad
        txtDatenconnect.Text = glbDatenconnect
        txtDatabasePassword.Text = glbDatabasePassword
        txtEMailpfad.Text = glbEmailpfad
        txtSystemMail.Text = glbSystemmail
    End Sub

    ''' <summary>
    ''' Reads the service executable's path from the service's registry entry and returns the file
    ''' version of that executable. Any failure, such as a missing key or file, yields an empty
    ''' string.
    ''' </summary>
    Function getServiceVersion() As Object
        Try
            Dim ImagePath As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\SolvaTorMailer", "ImagePath", "")
            ' One quote is removed from each end, so a quoted path like "C:\Svc\mail.exe" becomes
            ' C:\Svc\mail.exe, which GetVersionInfo can open.
            If ImagePath.StartsWith("""") Then ImagePath = ImagePath.Substring(1) 'führende Anführungszeichen entfernen'
            If ImagePath.EndsWith("""") Then ImagePath = ImagePath.Substring(0, ImagePath.Length - 1) 'schließende Anführungszeichen entfernen'
            Return System.Diagnostics.FileVersionInfo.GetVersionInfo(ImagePath).FileVersion 'Dateiversion auslesen'
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Runs both on the UI thread and on the timer's thread-pool thread, which is why every control
    ''' update goes through ChangeText. Refresh is needed because ServiceController keeps its last
    ''' Status until refreshed.
    ''' </summary>
    Sub UpdateStatus()
        Try
            ServiceController1.Refresh()
            Dim vers As String = getServiceVersion()
            If vers <> "" Then
                vers = " (" & vers & ")"
            End If

            ' The captions set here must match the Case texts in Button4_Click exactly, because
            ' that handler acts on the caption. Each pending state disables the button, so no
            ' command can be sent while the service is changing state.
            Select Case ServiceController1.Status
                Case ServiceProcess.ServiceControllerStatus.Running
                    ChangeText("Beenden", True, "gestartet" & vers)
                Case ServiceProcess.ServiceControllerStatus.Paused
                    ChangeText("Fortsetzen", True, "angehalten" & vers)
                Case ServiceProcess.ServiceControllerStatus.PausePending
                    ChangeText("Starten", False, "wird angehalten..." & vers)
                Case ServiceProcess.ServiceControllerStatus.ContinuePending
                    ChangeText("Beenden", False, "wird fortgesetzt..." & vers)
                Case ServiceProcess.ServiceControllerStatus.Stopped
                    ChangeText("Starten", True, "beendet" & vers)
                Case ServiceProcess.ServiceControllerStatus.StopPending
                    ChangeText("Starten", False, "wird beendet..." & vers)
                Case ServiceProcess.ServiceControllerStatus.StartPending
                    ChangeText("Beenden", False, "wird gestartet..." & vers)
            End Select
        Catch ex As Exception
            ' If the service cannot be queried, the message is shown and the application is ended
            ' with End.
            MsgBox("Auf den Dienst kann nicht zugegriffen werden!" & vbCrLf & ex.Message, vbExclamation, "Fehler")
            Me.Close()
            End
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        UpdateStatus()
    End Sub


    ''' <summary>
    ''' Acts on the caption set by UpdateStatus. The Enabled check returns early while a pending
    ''' state has disabled the button.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        If Button4.Enabled = False Then
            Exit Sub
        End If

        Try
            Select Case Button4.Text
                Case "Starten"
                    ServiceController1.Start()
                    ' Waits up to 30 seconds for the target state. A timeout, or a command the
                    ' service refuses, throws and ends in the Catch below.
                    ServiceController1.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New System.TimeSpan(0, 0, 30))
                    UpdateStatus()
                Case "Fortsetzen"
                    ServiceController1.Continue()
                    ServiceController1.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New System.TimeSpan(0, 0, 30))
                    UpdateStatus()
                Case "Beenden"
                    ServiceController1.Stop()
                    ServiceController1.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, New System.TimeSpan(0, 0, 30))
                    UpdateStatus()
            End Select
        Catch ex As Exception
            MsgBox("Der Dienst reagiert nicht!", vbExclamation, "Fehler")
        End Try
    End Sub

    Private Sub lblStatus_Click(sender As Object, e As EventArgs) Handles lblStatus.Click

    End Sub

    ''' <summary>
    ''' Copies every field into the shared glb values and saves them. UpdateEinstellungen then
    ''' reloads the configuration, so the form shows what was read back.
    ''' </summary>
    Private Sub cmdSaveConfig_Click(sender As Object, e As EventArgs) Handles cmdSaveConfig.Click
        glbServer = txtServer.Text
        glbPort = txtPort.Text
        glbUsername = txtUsername.Text
        glbPWD = txtPassword.Text
        glbSplitRecipients = txtSplitRecipients.Text
        ' Val turns the interval text into a number, and text that does not start with a digit
        ' becomes 0.
        glbInterval = Val(txtInterval.Text)
        glbUseSSL = chkUseSSL.Checked
        glbSendDirect = chkSendDirect.Checked
        glbSaveToEML = chkSaveEML.Checked

        glbDatenanbindung = cmbDatenanbindung.Text
        glbDatenpfad = txtDatenpfad.Text
        glbDatenconnect = txtDatenconnect.Text
        glbDatabasePassword = txtDatabasePassword.Text
        glbEmailpfad = txtEMailpfad.Text
        glbSystemmail = txtSystemMail.Text
        SaveConfig()

        UpdateEinstellungen()
    End Sub

    Private Sub cmdDatenpfad_Click(sender As Object, e As EventArgs) Handles cmdDatenpfad.Click
        FolderBrowserDialog1.Description = "Bitte wählen Sie das Verzeichnis aus, das ihre aktuelle Datenbank (die Datei frdaten.mdb) enthält."
        FolderBrowserDialog1.SelectedPath = txtDatenpfad.Text
        FolderBrowserDialog1.ShowNewFolderButton = False
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            txtDatenpfad.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    Private Sub cmdEMailpfad_Click(sender As Object, e As EventArgs) Handles cmdEMailpfad.Click
        FolderBrowserDialog1.Description = "Bitte wählen Sie das Verzeichnis aus, in dem Kopien der versendeten E-Mails gespeichert werden, wenn die Option 'Kopie speichern in' aktiviert ist.."
        FolderBrowserDialog1.SelectedPath = txtEMailpfad.Text
        FolderBrowserDialog1.ShowNewFolderButton = True
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            txtEMailpfad.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' On OK the connection box takes the current glbDatenconnect value, and on cancel it keeps its
    ''' text. Dispose is called because a form shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub cmdODBC_Click(sender As Object, e As EventArgs) Handles cmdODBC.Click
        Dim DatenanbindungDlg As frmSelectDSN

        DatenanbindungDlg = New frmSelectDSN

        If DatenanbindungDlg.ShowDialog() = DialogResult.OK Then
            txtDatenconnect.Text = glbDatenconnect
        End If
        DatenanbindungDlg.Dispose()
    End Sub

    Private Sub cmdTestmail_Click(sender As Object, e As EventArgs) Handles cmdTestmail.Click
        SendTest(txtFrom.Text, txtTo.Text)
    End Sub

    ''' <summary>
    ''' An empty sender is filled with the recipient, so a test mail can be sent with only the
    ''' recipient typed in.
    ''' </summary>
    Private Sub txtTo_LostFocus(sender As Object, e As EventArgs) Handles txtTo.LostFocus
        If txtFrom.Text = "" Then
            txtFrom.Text = txtTo.Text
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the log list from the application folder. Dir with a pattern returns the first
    ''' match, each later Dir() returns the next one, and an empty string ends the loop.
    ''' </summary>
    Sub UpdateProtokollList()
        Dim fil As String
        Dim aPath As String
        ListBox1.Items.Clear()

        aPath = GetAppPath()

        fil = Dir(aPath & "mail*.log")
        While fil <> ""
            ListBox1.Items.Add(fil)
            fil = Dir()
        End While
    End Sub

    ''' <summary>
    ''' Rebuilds the queue view from EMailsToSend. Nothing changes when no connection is available
    ''' or the query fails.
    ''' </summary>
    Sub UpdateWarteschlange()
        Connect()
        If dbConn Is Nothing = True Then
            Exit Sub
        End If

        Dim sql As String
        Dim MailsTable As String
        Dim oCmd As OleDbCommand
        Dim oDR As OleDbDataReader
        Dim lItem As ListViewItem
        Dim WhereString As String
        Dim SortString As String

        ' When getTableOwner returns an owner, the table name is qualified with it, e.g. owner dbo
        ' gives dbo.EMailsToSend. An empty result uses the bare name.
        MailsTable = getTableOwner("EMailsToSend")
        If MailsTable <> "" Then
            MailsTable = MailsTable & ".EMailsToSend"
        Else
            MailsTable = "EMailsToSend"
        End If

        If dbConn.State <> ConnectionState.Open Then
            dbConn.Open()
        End If

        If dbConn.State = ConnectionState.Open Then
            WhereString = ""
            SortString = ""

            ' Hiding sent mails keeps only rows that have no send date yet.
            If chkHideMails.Checked = True Then
                WhereString = " WHERE (SendeDatum Is Null) "
            End If

            ' The newest planned send time is listed first.
            SortString = " ORDER BY SendeDatumGeplant DESC"

            sql = "SELECT * FROM " & MailsTable & WhereString & " " & SortString

            oCmd = New OleDbCommand(sql, dbConn)

            Try
                ' A failed query leaves the list as it was and shows no message.
                oDR = oCmd.ExecuteReader()
            Catch ex As Exception
                Exit Sub
            End Try

            ' Clear also removes the columns, so they are added again on every refresh. Their
            ' order must match the SubItems added below.
            ListView1.Clear()
            ListView1.View = View.Details

            ListView1.Columns.Add("ID")
            ListView1.Columns.Add("Subject")
            ListView1.Columns.Add("To")
            ListView1.Columns.Add("CC")
            ListView1.Columns.Add("BCC")
            ListView1.Columns.Add("From")
            ListView1.Columns.Add("SendeDatumGeplant")
            ListView1.Columns.Add("SendeDatum")
            ListView1.Columns.Add("Status")
            ListView1.Columns.Add("Freigabe")
            ListView1.Columns.Add("Anzahl Fehler")
            ListView1.Columns.Add("LetzterFehler")

            While oDR.Read()

                ' The item text is emID, which the delete and resend buttons pass on later.
                ' Appending "" turns a database null into an empty string, so empty fields show as
                ' blanks.
                lItem = ListView1.Items.Add(oDR("emID") & "")
                With lItem
                    .SubItems.Add(oDR("emSubject") & "")
                    .SubItems.Add(oDR("emTo") & "")
                    .SubItems.Add(oDR("emCC") & "")
                    .SubItems.Add(oDR("emBCC") & "")
                    .SubItems.Add(oDR("emFrom") & "")
                    .SubItems.Add(oDR("SendeDatumGeplant") & "")
                    .SubItems.Add(oDR("SendeDatum") & "")
                    .SubItems.Add(oDR("Status") & "")
                    .SubItems.Add(oDR("Freigabe") & "")
                    .SubItems.Add(oDR("ec") & "")
                    .SubItems.Add(oDR("LetzterFehler") & "")
                End With
            End While

            oDR.Close()
            ' The count is the number of rows listed, e.g. 12 rows shows "12 Mails".
            lblMailCount.Text = ListView1.Items.Count & " Mails"

        End If
    End Sub


    ''' <summary>
    ''' Each tab refreshes its own content when it is selected: 0 is the queue, 1 is the logs and 2
    ''' is the service status.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        Select Case TabControl1.SelectedIndex
            Case 0
                UpdateWarteschlange()
            Case 1
                UpdateProtokollList()
            Case 2
                UpdateStatus()
        End Select
    End Sub

    ''' <summary>
    ''' Opens one log file at a time. The selected file name is appended to the application path and
    ''' opened in Notepad.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        If ListBox1.SelectedIndices.Count > 1 Then
            MsgBox("Sie können nur eine Protokolldatei zur Zeit öffnen.", MsgBoxStyle.Information, "Hinweis")
        Else
            Shell("notepad.exe " & GetAppPath() & "\" & ListBox1.SelectedItem, AppWinStyle.NormalFocus)
        End If
    End Sub

    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        If ListBox1.SelectedIndices.Count < 1 Then
            Exit Sub
        End If

        ' Only Yes deletes, while No and Cancel both keep the files. Each file is deleted on its
        ' own, so a failure is reported and the remaining files are still tried. The list is
        ' rebuilt afterwards.
        If MsgBox("Sollen die markierten Dateien wirklich gelöscht werden ?", vbYesNoCancel, "Löschen?") = vbYes Then
            For Each i In ListBox1.SelectedItems
                Try
                    Kill(GetAppPath() & "\" & i)
                Catch ex As Exception
                    MsgBox("Fehler beim Löschen der Datei '" & i & "'", MsgBoxStyle.Exclamation, "Hinweis")
                End Try
            Next
            UpdateProtokollList()
        End If
    End Sub

    Private Sub ListBox1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListBox1.MouseDoubleClick
        Shell("notepad.exe " & GetAppPath() & "\" & ListBox1.SelectedItem, AppWinStyle.NormalFocus)
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    Private Sub chkHideMails_CheckedChanged(sender As Object, e As EventArgs) Handles chkHideMails.CheckedChanged
        UpdateWarteschlange()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Relies on dbConn set by an earlier Connect. A failed delete shows its error.
    ''' </summary>
    Sub DeleteMail(id As String)
        Dim sql As String
        Dim MailsTable As String
        Dim oCmd As OleDbCommand

        Try


            MailsTable = getTableOwner("EMailsToSend")
            If MailsTable <> "" Then
                MailsTable = MailsTable & ".EMailsToSend"
            Else
                MailsTable = "EMailsToSend"
            End If

            ' If the connection is still not open after Open, the delete is skipped without a
            ' message.
            If dbConn.State <> ConnectionState.Open Then
                dbConn.Open()
            End If

            If dbConn.State = ConnectionState.Open Then
                ' OleDb fills ? placeholders by position, not by name, so the one parameter added
                ' below supplies emID whatever its "@emID" label.
                sql = "DELETE FROM " & MailsTable & " WHERE emID=?"
                oCmd = New OleDbCommand(sql, dbConn)
                oCmd.Parameters.AddWithValue("@emID", id)
                oCmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Fehler")
        End Try
    End Sub

    Sub ResendMail(id As String)
        Dim sql As String
        Dim MailsTable As String
        Dim oCmd As OleDbCommand
        Try

            MailsTable = getTableOwner("EMailsToSend")
            If MailsTable <> "" Then
                MailsTable = MailsTable & ".EMailsToSend"
            Else
                MailsTable = "EMailsToSend"
            End If

            ' Opens the connection only when needed. If it is still not open afterwards, the
            ' update is skipped without a message.
            If dbConn.State <> ConnectionState.Open Then
                dbConn.Open()
            End If

            If dbConn.State = ConnectionState.Open Then
                ' Puts the mail back into the queue: error count zero, no send date, error text
                ' cleared, Freigabe -1, planned for now. A failed update shows its error.
                sql = "UPDATE " & MailsTable & " SET ec=0,SendeDatum=Null, Status=2, LetzterFehler='',Freigabe=-1,SendeDatumGeplant=NOW() WHERE emID=?"
                oCmd = New OleDbCommand(sql, dbConn)
                oCmd.Parameters.AddWithValue("@emID", id)
                oCmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Fehler")
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, each selected mail is deleted by the emID in its item text. The queue
    ''' view is refreshed in every case, even when nothing was selected or the user declined.
    ''' </summary>
    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click
        If ListView1.SelectedItems.Count > 0 Then
            If MsgBox("Sollen die ausgewählten E-Mails wirklich endgültig gelöscht werden?", vbQuestion + vbYesNoCancel, "Löschen?") = vbYes Then
                For Each LI As ListViewItem In ListView1.SelectedItems
                    DeleteMail(LI.Text)
                Next
            End If
        End If
        UpdateWarteschlange()
    End Sub

    ''' <summary>
    ''' Same flow as the delete button, but each selected mail is put back into the queue through
    ''' ResendMail.
    ''' </summary>
    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        If ListView1.SelectedItems.Count > 0 Then
            If MsgBox("Sollen die ausgewählten E-Mails wirklich erneut gesendet werden?", vbQuestion + vbYesNoCancel, "Neu senden?") = vbYes Then
                For Each LI As ListViewItem In ListView1.SelectedItems
                    ResendMail(LI.Text)
                Next
            End If
        End If
        UpdateWarteschlange()

    End Sub

    Private Sub Button4_Click_1(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Reloads the queue view on request.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        UpdateWarteschlange()
    End Sub

    Private Sub chkUseSSL_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseSSL.CheckedChanged

    End Sub

    Private Sub TabPage1_Click(sender As Object, e As EventArgs) Handles TabPage1.Click

    End Sub
End Class
