<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormManualRegistration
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormManualRegistration))
        Me.txtPersonalAuthenification = New System.Windows.Forms.TextBox()
        Me.txtLicenceKey = New System.Windows.Forms.TextBox()
        Me.lblAuthKey = New System.Windows.Forms.Label()
        Me.lblLicenceKey = New System.Windows.Forms.Label()
        Me.LblCompanyLicense = New System.Windows.Forms.Label()
        Me.txtCompanyLicense = New System.Windows.Forms.TextBox()
        Me.chkCompany = New System.Windows.Forms.CheckBox()
        Me.btnCheck = New System.Windows.Forms.Button()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtKunde = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'txtPersonalAuthenification
        '
        Me.txtPersonalAuthenification.Location = New System.Drawing.Point(19, 68)
        Me.txtPersonalAuthenification.Name = "txtPersonalAuthenification"
        Me.txtPersonalAuthenification.ReadOnly = True
        Me.txtPersonalAuthenification.Size = New System.Drawing.Size(337, 20)
        Me.txtPersonalAuthenification.TabIndex = 0
        '
        'txtLicenceKey
        '
        Me.txtLicenceKey.Location = New System.Drawing.Point(19, 113)
        Me.txtLicenceKey.Name = "txtLicenceKey"
        Me.txtLicenceKey.Size = New System.Drawing.Size(335, 20)
        Me.txtLicenceKey.TabIndex = 1
        '
        'lblAuthKey
        '
        Me.lblAuthKey.AutoSize = True
        Me.lblAuthKey.Location = New System.Drawing.Point(17, 51)
        Me.lblAuthKey.Name = "lblAuthKey"
        Me.lblAuthKey.Size = New System.Drawing.Size(135, 13)
        Me.lblAuthKey.TabIndex = 2
        Me.lblAuthKey.Text = "Authentification Key (PCID)"
        '
        'lblLicenceKey
        '
        Me.lblLicenceKey.AutoSize = True
        Me.lblLicenceKey.Location = New System.Drawing.Point(17, 96)
        Me.lblLicenceKey.Name = "lblLicenceKey"
        Me.lblLicenceKey.Size = New System.Drawing.Size(87, 13)
        Me.lblLicenceKey.TabIndex = 3
        Me.lblLicenceKey.Text = "License Key (LK)"
        '
        'LblCompanyLicense
        '
        Me.LblCompanyLicense.AutoSize = True
        Me.LblCompanyLicense.Location = New System.Drawing.Point(17, 142)
        Me.LblCompanyLicense.Name = "LblCompanyLicense"
        Me.LblCompanyLicense.Size = New System.Drawing.Size(115, 13)
        Me.LblCompanyLicense.TabIndex = 5
        Me.LblCompanyLicense.Text = "Company License Text"
        '
        'txtCompanyLicense
        '
        Me.txtCompanyLicense.Location = New System.Drawing.Point(19, 159)
        Me.txtCompanyLicense.Name = "txtCompanyLicense"
        Me.txtCompanyLicense.Size = New System.Drawing.Size(335, 20)
        Me.txtCompanyLicense.TabIndex = 4
        '
        'chkCompany
        '
        Me.chkCompany.AutoSize = True
        Me.chkCompany.Location = New System.Drawing.Point(19, 189)
        Me.chkCompany.Name = "chkCompany"
        Me.chkCompany.Size = New System.Drawing.Size(110, 17)
        Me.chkCompany.TabIndex = 6
        Me.chkCompany.Text = "Company License"
        Me.chkCompany.UseVisualStyleBackColor = True
        '
        'btnCheck
        '
        Me.btnCheck.Location = New System.Drawing.Point(256, 191)
        Me.btnCheck.Name = "btnCheck"
        Me.btnCheck.Size = New System.Drawing.Size(97, 20)
        Me.btnCheck.TabIndex = 7
        Me.btnCheck.Text = "Check"
        Me.btnCheck.UseVisualStyleBackColor = True
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(17, 7)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(82, 13)
        Me.lblUser.TabIndex = 9
        Me.lblUser.Text = "Customer Name"
        '
        'txtKunde
        '
        Me.txtKunde.Location = New System.Drawing.Point(19, 24)
        Me.txtKunde.Name = "txtKunde"
        Me.txtKunde.Size = New System.Drawing.Size(113, 20)
        Me.txtKunde.TabIndex = 8
        '
        'FormManualRegistration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(387, 230)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.txtKunde)
        Me.Controls.Add(Me.btnCheck)
        Me.Controls.Add(Me.chkCompany)
        Me.Controls.Add(Me.LblCompanyLicense)
        Me.Controls.Add(Me.txtCompanyLicense)
        Me.Controls.Add(Me.lblLicenceKey)
        Me.Controls.Add(Me.lblAuthKey)
        Me.Controls.Add(Me.txtLicenceKey)
        Me.Controls.Add(Me.txtPersonalAuthenification)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormManualRegistration"
        Me.Text = "Manual Registration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPersonalAuthenification As System.Windows.Forms.TextBox
    Friend WithEvents txtLicenceKey As System.Windows.Forms.TextBox
    Friend WithEvents lblAuthKey As System.Windows.Forms.Label
    Friend WithEvents lblLicenceKey As System.Windows.Forms.Label
    Friend WithEvents LblCompanyLicense As System.Windows.Forms.Label
    Friend WithEvents txtCompanyLicense As System.Windows.Forms.TextBox
    Friend WithEvents chkCompany As System.Windows.Forms.CheckBox
    Friend WithEvents btnCheck As System.Windows.Forms.Button
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtKunde As System.Windows.Forms.TextBox
End Class
