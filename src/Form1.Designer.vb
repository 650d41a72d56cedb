<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ServiceController1 = New System.ServiceProcess.ServiceController()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblMailCount = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.chkHideMails = New System.Windows.Forms.CheckBox()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.cmdTestmail = New System.Windows.Forms.Button()
        Me.cmdSaveConfig = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtSystemMail = New System.Windows.Forms.TextBox()
        Me.cmdEMailpfad = New System.Windows.Forms.Button()
        Me.txtEMailpfad = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtInterval = New System.Windows.Forms.TextBox()
        Me.chkSendDirect = New System.Windows.Forms.CheckBox()
        Me.chkSaveEML = New System.Windows.Forms.CheckBox()
        Me.chkUseSSL = New System.Windows.Forms.CheckBox()
        Me.txtSplitRecipients = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUsername = New System.Windows.Forms.TextBox()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.txtDatabasePassword = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmdODBC = New System.Windows.Forms.Button()
        Me.cmdDatenpfad = New System.Windows.Forms.Button()
        Me.cmbDatenanbindung = New System.Windows.Forms.ComboBox()
        Me.txtDatenconnect = New System.Windows.Forms.TextBox()
        Me.txtDatenpfad = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ServiceController1
        '
        Me.ServiceController1.ServiceName = "SolvaTorMailer"
        '
        'lblStatus
        '
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblStatus.Location = New System.Drawing.Point(0, 408)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(729, 21)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "Label1"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(24, 14)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(693, 391)
        Me.TabControl1.TabIndex = 5
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage1.Controls.Add(Me.lblMailCount)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.chkHideMails)
        Me.TabPage1.Controls.Add(Me.Button15)
        Me.TabPage1.Controls.Add(Me.Button14)
        Me.TabPage1.Controls.Add(Me.ListView1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(685, 365)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Warteschlange"
        '
        'lblMailCount
        '
        Me.lblMailCount.AutoSize = True
        Me.lblMailCount.Location = New System.Drawing.Point(23, 350)
        Me.lblMailCount.Name = "lblMailCount"
        Me.lblMailCount.Size = New System.Drawing.Size(40, 13)
        Me.lblMailCount.TabIndex = 14
        Me.lblMailCount.Text = "0 Mails"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(588, 45)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(78, 21)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "Aktualisieren"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'chkHideMails
        '
        Me.chkHideMails.AutoSize = True
        Me.chkHideMails.Checked = True
        Me.chkHideMails.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHideMails.Location = New System.Drawing.Point(23, 16)
        Me.chkHideMails.Name = "chkHideMails"
        Me.chkHideMails.Size = New System.Drawing.Size(161, 17)
        Me.chkHideMails.TabIndex = 12
        Me.chkHideMails.Text = "gesendete Mails ausblenden"
        Me.chkHideMails.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(588, 99)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(78, 23)
        Me.Button15.TabIndex = 11
        Me.Button15.Text = "Neu senden"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'Button14
        '
        Me.Button14.Location = New System.Drawing.Point(588, 72)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(78, 21)
        Me.Button14.TabIndex = 10
        Me.Button14.Text = "Löschen"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'ListView1
        '
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Location = New System.Drawing.Point(23, 45)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(541, 303)
        Me.ListView1.TabIndex = 5
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Button11)
        Me.TabPage2.Controls.Add(Me.Button10)
        Me.TabPage2.Controls.Add(Me.ListBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(685, 365)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Protokolle"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(455, 64)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(149, 32)
        Me.Button11.TabIndex = 2
        Me.Button11.Text = "Löschen"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(452, 23)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(153, 32)
        Me.Button10.TabIndex = 1
        Me.Button10.Text = "Anzeigen"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(14, 22)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.ListBox1.Size = New System.Drawing.Size(424, 316)
        Me.ListBox1.TabIndex = 0
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.cmdSaveConfig)
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Controls.Add(Me.GroupBox1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(685, 365)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Einstellungen"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Button4)
        Me.GroupBox4.Location = New System.Drawing.Point(289, 286)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(308, 59)
        Me.GroupBox4.TabIndex = 31
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Dienst"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(115, 19)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(69, 23)
        Me.Button4.TabIndex = 5
        Me.Button4.Text = "Starten"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.txtTo)
        Me.GroupBox3.Controls.Add(Me.txtFrom)
        Me.GroupBox3.Controls.Add(Me.cmdTestmail)
        Me.GroupBox3.Location = New System.Drawing.Point(289, 157)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(309, 123)
        Me.GroupBox3.TabIndex = 30
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Testmail"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(21, 25)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(23, 13)
        Me.Label12.TabIndex = 29
        Me.Label12.Text = "To:"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(18, 56)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(33, 13)
        Me.Label11.TabIndex = 28
        Me.Label11.Text = "From:"
        '
        'txtTo
        '
        Me.txtTo.Location = New System.Drawing.Point(54, 26)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(231, 20)
        Me.txtTo.TabIndex = 27
        '
        'txtFrom
        '
        Me.txtFrom.Location = New System.Drawing.Point(54, 52)
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.Size = New System.Drawing.Size(232, 20)
        Me.txtFrom.TabIndex = 26
        '
        'cmdTestmail
        '
        Me.cmdTestmail.Location = New System.Drawing.Point(94, 79)
        Me.cmdTestmail.Name = "cmdTestmail"
        Me.cmdTestmail.Size = New System.Drawing.Size(156, 28)
        Me.cmdTestmail.TabIndex = 25
        Me.cmdTestmail.Text = "Senden"
        Me.cmdTestmail.UseVisualStyleBackColor = True
        '
        'cmdSaveConfig
        '
        Me.cmdSaveConfig.Location = New System.Drawing.Point(605, 9)
        Me.cmdSaveConfig.Name = "cmdSaveConfig"
        Me.cmdSaveConfig.Size = New System.Drawing.Size(68, 27)
        Me.cmdSaveConfig.TabIndex = 24
        Me.cmdSaveConfig.Text = "Speichern"
        Me.cmdSaveConfig.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.txtSystemMail)
        Me.GroupBox2.Controls.Add(Me.cmdEMailpfad)
        Me.GroupBox2.Controls.Add(Me.txtEMailpfad)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtInterval)
        Me.GroupBox2.Controls.Add(Me.chkSendDirect)
        Me.GroupBox2.Controls.Add(Me.chkSaveEML)
        Me.GroupBox2.Controls.Add(Me.chkUseSSL)
        Me.GroupBox2.Controls.Add(Me.txtSplitRecipients)
        Me.GroupBox2.Controls.Add(Me.txtPassword)
        Me.GroupBox2.Controls.Add(Me.txtUsername)
        Me.GroupBox2.Controls.Add(Me.txtPort)
        Me.GroupBox2.Controls.Add(Me.txtServer)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 9)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(278, 337)
        Me.GroupBox2.TabIndex = 23
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Mailversand"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(6, 289)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(78, 30)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = "Absender für Systemmails:"
        '
        'txtSystemMail
        '
        Me.txtSystemMail.Location = New System.Drawing.Point(88, 289)
        Me.txtSystemMail.Name = "txtSystemMail"
        Me.txtSystemMail.Size = New System.Drawing.Size(184, 20)
        Me.txtSystemMail.TabIndex = 28
        '
        'cmdEMailpfad
        '
        Me.cmdEMailpfad.Location = New System.Drawing.Point(230, 232)
        Me.cmdEMailpfad.Name = "cmdEMailpfad"
        Me.cmdEMailpfad.Size = New System.Drawing.Size(27, 21)
        Me.cmdEMailpfad.TabIndex = 27
        Me.cmdEMailpfad.Text = "..."
        Me.cmdEMailpfad.UseVisualStyleBackColor = True
        '
        'txtEMailpfad
        '
        Me.txtEMailpfad.Location = New System.Drawing.Point(88, 232)
        Me.txtEMailpfad.Name = "txtEMailpfad"
        Me.txtEMailpfad.Size = New System.Drawing.Size(136, 20)
        Me.txtEMailpfad.TabIndex = 21
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(35, 157)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(47, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Intervall:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(31, 128)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(51, 13)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Aufteilen:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(27, 105)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Kennwort:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(4, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 13)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Benutzername:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(53, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Port:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(41, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Server:"
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(88, 156)
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(77, 20)
        Me.txtInterval.TabIndex = 8
        '
        'chkSendDirect
        '
        Me.chkSendDirect.AutoSize = True
        Me.chkSendDirect.Location = New System.Drawing.Point(88, 259)
        Me.chkSendDirect.Name = "chkSendDirect"
        Me.chkSendDirect.Size = New System.Drawing.Size(143, 17)
        Me.chkSendDirect.TabIndex = 7
        Me.chkSendDirect.Text = "Direkt senden (DNS-MX)"
        Me.chkSendDirect.UseVisualStyleBackColor = True
        '
        'chkSaveEML
        '
        Me.chkSaveEML.AutoSize = True
        Me.chkSaveEML.Location = New System.Drawing.Point(88, 210)
        Me.chkSaveEML.Name = "chkSaveEML"
        Me.chkSaveEML.Size = New System.Drawing.Size(116, 17)
        Me.chkSaveEML.TabIndex = 6
        Me.chkSaveEML.Text = "Kopie speichern in "
        Me.chkSaveEML.UseVisualStyleBackColor = True
        '
        'chkUseSSL
        '
        Me.chkUseSSL.AutoSize = True
        Me.chkUseSSL.Location = New System.Drawing.Point(88, 189)
        Me.chkUseSSL.Name = "chkUseSSL"
        Me.chkUseSSL.Size = New System.Drawing.Size(118, 17)
        Me.chkUseSSL.TabIndex = 5
        Me.chkUseSSL.Text = "SSL/TLS benutzen"
        Me.chkUseSSL.UseVisualStyleBackColor = True
        '
        'txtSplitRecipients
        '
        Me.txtSplitRecipients.Location = New System.Drawing.Point(88, 130)
        Me.txtSplitRecipients.Name = "txtSplitRecipients"
        Me.txtSplitRecipients.Size = New System.Drawing.Size(77, 20)
        Me.txtSplitRecipients.TabIndex = 4
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(88, 103)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(184, 20)
        Me.txtPassword.TabIndex = 3
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(88, 77)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(184, 20)
        Me.txtUsername.TabIndex = 2
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(88, 51)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(184, 20)
        Me.txtPort.TabIndex = 1
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(88, 25)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(184, 20)
        Me.txtServer.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtDatabasePassword)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.cmdODBC)
        Me.GroupBox1.Controls.Add(Me.cmdDatenpfad)
        Me.GroupBox1.Controls.Add(Me.cmbDatenanbindung)
        Me.GroupBox1.Controls.Add(Me.txtDatenconnect)
        Me.GroupBox1.Controls.Add(Me.txtDatenpfad)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Location = New System.Drawing.Point(287, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(312, 141)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Datenbank"
        '
        'txtDatabasePassword
        '
        Me.txtDatabasePassword.Location = New System.Drawing.Point(117, 105)
        Me.txtDatabasePassword.Name = "txtDatabasePassword"
        Me.txtDatabasePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtDatabasePassword.Size = New System.Drawing.Size(148, 20)
        Me.txtDatabasePassword.TabIndex = 25
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 109)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(107, 13)
        Me.Label13.TabIndex = 24
        Me.Label13.Text = "Datenbankkennwort:"
        '
        'cmdODBC
        '
        Me.cmdODBC.Location = New System.Drawing.Point(238, 77)
        Me.cmdODBC.Name = "cmdODBC"
        Me.cmdODBC.Size = New System.Drawing.Size(27, 21)
        Me.cmdODBC.TabIndex = 23
        Me.cmdODBC.Text = "..."
        Me.cmdODBC.UseVisualStyleBackColor = True
        '
        'cmdDatenpfad
        '
        Me.cmdDatenpfad.Location = New System.Drawing.Point(238, 50)
        Me.cmdDatenpfad.Name = "cmdDatenpfad"
        Me.cmdDatenpfad.Size = New System.Drawing.Size(27, 21)
        Me.cmdDatenpfad.TabIndex = 22
        Me.cmdDatenpfad.Text = "..."
        Me.cmdDatenpfad.UseVisualStyleBackColor = True
        '
        'cmbDatenanbindung
        '
        Me.cmbDatenanbindung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDatenanbindung.FormattingEnabled = True
        Me.cmbDatenanbindung.Items.AddRange(New Object() {"Access-Datenbank", "ODBC-Verbindung"})
        Me.cmbDatenanbindung.Location = New System.Drawing.Point(117, 22)
        Me.cmbDatenanbindung.Name = "cmbDatenanbindung"
        Me.cmbDatenanbindung.Size = New System.Drawing.Size(148, 21)
        Me.cmbDatenanbindung.TabIndex = 21
        '
        'txtDatenconnect
        '
        Me.txtDatenconnect.Location = New System.Drawing.Point(117, 77)
        Me.txtDatenconnect.Name = "txtDatenconnect"
        Me.txtDatenconnect.Size = New System.Drawing.Size(122, 20)
        Me.txtDatenconnect.TabIndex = 20
        '
        'txtDatenpfad
        '
        Me.txtDatenpfad.Location = New System.Drawing.Point(116, 49)
        Me.txtDatenpfad.Name = "txtDatenpfad"
        Me.txtDatenpfad.Size = New System.Drawing.Size(123, 20)
        Me.txtDatenpfad.TabIndex = 19
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 81)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(97, 13)
        Me.Label9.TabIndex = 17
        Me.Label9.Text = "ODBC-Verbindung:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(43, 54)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Datenpfad:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(42, 25)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Anbindung:"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(729, 429)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.lblStatus)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "SolvaTor Mailer Admin"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ServiceController1 As System.ServiceProcess.ServiceController
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtDatenconnect As System.Windows.Forms.TextBox
    Friend WithEvents txtDatenpfad As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtInterval As System.Windows.Forms.TextBox
    Friend WithEvents chkSendDirect As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveEML As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseSSL As System.Windows.Forms.CheckBox
    Friend WithEvents txtSplitRecipients As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents cmdTestmail As System.Windows.Forms.Button
    Friend WithEvents cmdSaveConfig As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtEMailpfad As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdODBC As System.Windows.Forms.Button
    Friend WithEvents cmdDatenpfad As System.Windows.Forms.Button
    Friend WithEvents cmbDatenanbindung As System.Windows.Forms.ComboBox
    Friend WithEvents cmdEMailpfad As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents chkHideMails As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblMailCount As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtSystemMail As System.Windows.Forms.TextBox
    Friend WithEvents txtDatabasePassword As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label

End Class
