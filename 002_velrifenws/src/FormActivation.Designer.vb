<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormActivation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormActivation))
        Me.ButtonAktivieren = New System.Windows.Forms.Button()
        Me.TextBoxKunde = New System.Windows.Forms.TextBox()
        Me.TextBoxPassword = New System.Windows.Forms.TextBox()
        Me.LabelKunde = New System.Windows.Forms.Label()
        Me.LabelPassword = New System.Windows.Forms.Label()
        Me.LabelAktivierungstext = New System.Windows.Forms.Label()
        Me.LabelKeyInformation = New System.Windows.Forms.Label()
        Me.ButtonManuellAktivieren = New System.Windows.Forms.Button()
        Me.ButtonLizenzlöschen = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.HelpF1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ButtonLicenseReq = New System.Windows.Forms.Button()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButtonAktivieren
        '
        Me.ButtonAktivieren.Location = New System.Drawing.Point(12, 135)
        Me.ButtonAktivieren.Name = "ButtonAktivieren"
        Me.ButtonAktivieren.Size = New System.Drawing.Size(236, 23)
        Me.ButtonAktivieren.TabIndex = 0
        Me.ButtonAktivieren.Text = "Aktivieren"
        Me.ButtonAktivieren.UseVisualStyleBackColor = True
        '
        'TextBoxKunde
        '
        Me.TextBoxKunde.Location = New System.Drawing.Point(121, 83)
        Me.TextBoxKunde.Name = "TextBoxKunde"
        Me.TextBoxKunde.Size = New System.Drawing.Size(127, 20)
        Me.TextBoxKunde.TabIndex = 1
        '
        'TextBoxPassword
        '
        Me.TextBoxPassword.Location = New System.Drawing.Point(121, 109)
        Me.TextBoxPassword.Name = "TextBoxPassword"
        Me.TextBoxPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBoxPassword.Size = New System.Drawing.Size(127, 20)
        Me.TextBoxPassword.TabIndex = 3
        '
        'LabelKunde
        '
        Me.LabelKunde.Location = New System.Drawing.Point(39, 86)
        Me.LabelKunde.Name = "LabelKunde"
        Me.LabelKunde.Size = New System.Drawing.Size(76, 13)
        Me.LabelKunde.TabIndex = 5
        Me.LabelKunde.Text = "Kunde:"
        Me.LabelKunde.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelPassword
        '
        Me.LabelPassword.Location = New System.Drawing.Point(30, 112)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(85, 13)
        Me.LabelPassword.TabIndex = 6
        Me.LabelPassword.Text = "Password:"
        Me.LabelPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelAktivierungstext
        '
        Me.LabelAktivierungstext.AutoSize = True
        Me.LabelAktivierungstext.Location = New System.Drawing.Point(16, 31)
        Me.LabelAktivierungstext.Name = "LabelAktivierungstext"
        Me.LabelAktivierungstext.Size = New System.Drawing.Size(39, 13)
        Me.LabelAktivierungstext.TabIndex = 8
        Me.LabelAktivierungstext.Text = "Label1"
        '
        'LabelKeyInformation
        '
        Me.LabelKeyInformation.Location = New System.Drawing.Point(16, 48)
        Me.LabelKeyInformation.Name = "LabelKeyInformation"
        Me.LabelKeyInformation.Size = New System.Drawing.Size(250, 100)
        Me.LabelKeyInformation.TabIndex = 10
        '
        'ButtonManuellAktivieren
        '
        Me.ButtonManuellAktivieren.Location = New System.Drawing.Point(12, 199)
        Me.ButtonManuellAktivieren.Name = "ButtonManuellAktivieren"
        Me.ButtonManuellAktivieren.Size = New System.Drawing.Size(236, 23)
        Me.ButtonManuellAktivieren.TabIndex = 11
        Me.ButtonManuellAktivieren.Text = "Manuell aktivieren"
        Me.ButtonManuellAktivieren.UseVisualStyleBackColor = True
        '
        'ButtonLizenzlöschen
        '
        Me.ButtonLizenzlöschen.Location = New System.Drawing.Point(12, 167)
        Me.ButtonLizenzlöschen.Name = "ButtonLizenzlöschen"
        Me.ButtonLizenzlöschen.Size = New System.Drawing.Size(236, 23)
        Me.ButtonLizenzlöschen.TabIndex = 12
        Me.ButtonLizenzlöschen.Text = "Lizenz löschen"
        Me.ButtonLizenzlöschen.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpF1ToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(264, 24)
        Me.MenuStrip1.TabIndex = 14
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'HelpF1ToolStripMenuItem
        '
        Me.HelpF1ToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HelpF1ToolStripMenuItem.Name = "HelpF1ToolStripMenuItem"
        Me.HelpF1ToolStripMenuItem.Size = New System.Drawing.Size(60, 20)
        Me.HelpF1ToolStripMenuItem.Text = "Help(F1)"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.br_down
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(204, 25)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'ButtonLicenseReq
        '
        Me.ButtonLicenseReq.Location = New System.Drawing.Point(12, 54)
        Me.ButtonLicenseReq.Name = "ButtonLicenseReq"
        Me.ButtonLicenseReq.Size = New System.Drawing.Size(236, 23)
        Me.ButtonLicenseReq.TabIndex = 15
        Me.ButtonLicenseReq.Text = "Lizenzschlüssel anfordern"
        Me.ButtonLicenseReq.UseVisualStyleBackColor = True
        '
        'FormActivation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(264, 228)
        Me.Controls.Add(Me.ButtonLicenseReq)
        Me.Controls.Add(Me.ButtonLizenzlöschen)
        Me.Controls.Add(Me.ButtonManuellAktivieren)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.LabelAktivierungstext)
        Me.Controls.Add(Me.LabelPassword)
        Me.Controls.Add(Me.LabelKunde)
        Me.Controls.Add(Me.TextBoxPassword)
        Me.Controls.Add(Me.TextBoxKunde)
        Me.Controls.Add(Me.ButtonAktivieren)
        Me.Controls.Add(Me.LabelKeyInformation)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormActivation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Aktivierung"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonAktivieren As System.Windows.Forms.Button
    Friend WithEvents TextBoxKunde As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPassword As System.Windows.Forms.TextBox
    Friend WithEvents LabelKunde As System.Windows.Forms.Label
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents LabelAktivierungstext As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LabelKeyInformation As System.Windows.Forms.Label
    Friend WithEvents ButtonManuellAktivieren As System.Windows.Forms.Button
    Friend WithEvents ButtonLizenzlöschen As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents HelpF1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonLicenseReq As System.Windows.Forms.Button
End Class
