<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectDSN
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdQuit = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.optUser = New System.Windows.Forms.RadioButton()
        Me.optSystem = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtUID = New System.Windows.Forms.TextBox()
        Me.txtPWD = New System.Windows.Forms.TextBox()
        Me.SuspendLayout
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(202, 11)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(79, 28)
        Me.cmdOK.TabIndex = 0
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = true
        '
        'cmdQuit
        '
        Me.cmdQuit.Location = New System.Drawing.Point(202, 51)
        Me.cmdQuit.Name = "cmdQuit"
        Me.cmdQuit.Size = New System.Drawing.Size(79, 30)
        Me.cmdQuit.TabIndex = 1
        Me.cmdQuit.Text = "Abbre&chen"
        Me.cmdQuit.UseVisualStyleBackColor = true
        '
        'ListBox1
        '
        Me.ListBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListBox1.FormattingEnabled = true
        Me.ListBox1.Location = New System.Drawing.Point(12, 51)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(181, 195)
        Me.ListBox1.Sorted = true
        Me.ListBox1.TabIndex = 2
        '
        'optUser
        '
        Me.optUser.AutoSize = true
        Me.optUser.Checked = true
        Me.optUser.Location = New System.Drawing.Point(12, 11)
        Me.optUser.Name = "optUser"
        Me.optUser.Size = New System.Drawing.Size(93, 17)
        Me.optUser.TabIndex = 3
        Me.optUser.TabStop = true
        Me.optUser.Text = "Benutzer-DSN"
        Me.optUser.UseVisualStyleBackColor = true
        '
        'optSystem
        '
        Me.optSystem.AutoSize = true
        Me.optSystem.Location = New System.Drawing.Point(12, 27)
        Me.optSystem.Name = "optSystem"
        Me.optSystem.Size = New System.Drawing.Size(85, 17)
        Me.optSystem.TabIndex = 4
        Me.optSystem.Text = "System-DSN"
        Me.optSystem.UseVisualStyleBackColor = true
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(19, 258)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Benutzername:"
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(19, 285)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Kennwort:"
        '
        'txtUID
        '
        Me.txtUID.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtUID.Location = New System.Drawing.Point(101, 258)
        Me.txtUID.Name = "txtUID"
        Me.txtUID.Size = New System.Drawing.Size(91, 13)
        Me.txtUID.TabIndex = 7
        '
        'txtPWD
        '
        Me.txtPWD.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPWD.Location = New System.Drawing.Point(101, 285)
        Me.txtPWD.Name = "txtPWD"
        Me.txtPWD.Size = New System.Drawing.Size(91, 13)
        Me.txtPWD.TabIndex = 8
        Me.txtPWD.UseSystemPasswordChar = true
        '
        'frmSelectDSN
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 334)
        Me.ControlBox = false
        Me.Controls.Add(Me.txtPWD)
        Me.Controls.Add(Me.txtUID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.optSystem)
        Me.Controls.Add(Me.optUser)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.cmdQuit)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmSelectDSN"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Datenquelle auswählen"
        Me.TopMost = true
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdQuit As Button
    Friend WithEvents ListBox1 As ListBox
    Friend WithEvents optUser As RadioButton
    Friend WithEvents optSystem As RadioButton
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtUID As TextBox
    Friend WithEvents txtPWD As TextBox
End Class
