<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRequestTestAccount
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRequestTestAccount))
    Me.lbl_PC_NAME = New System.Windows.Forms.Label()
    Me.txComputername = New System.Windows.Forms.TextBox()
    Me.txCOID = New System.Windows.Forms.TextBox()
    Me.lbl_COMPUTER_ID = New System.Windows.Forms.Label()
    Me.lbl_COMPANY = New System.Windows.Forms.Label()
    Me.txCompany = New System.Windows.Forms.TextBox()
    Me.lbl_NAME = New System.Windows.Forms.Label()
    Me.txName = New System.Windows.Forms.TextBox()
    Me.lbl_EMAIL = New System.Windows.Forms.Label()
    Me.txEMail = New System.Windows.Forms.TextBox()
    Me.btnEMAIL = New System.Windows.Forms.Button()
    Me.lbl_TELEPHONE = New System.Windows.Forms.Label()
    Me.txTelefon = New System.Windows.Forms.TextBox()
    Me.chkContactUs = New System.Windows.Forms.CheckBox()
    Me.txStreet = New System.Windows.Forms.TextBox()
    Me.lbl_ADDRESS_STREET = New System.Windows.Forms.Label()
    Me.lbl_OR = New System.Windows.Forms.Label()
    Me.btn_ONLINE_lICENCE_KEY_REQUSET = New System.Windows.Forms.Button()
    Me.lbl_POSTCODE_CITY = New System.Windows.Forms.Label()
    Me.txOrt = New System.Windows.Forms.TextBox()
    Me.txPLZ = New System.Windows.Forms.TextBox()
    Me.txLand = New System.Windows.Forms.TextBox()
    Me.lbl_CONUTRY = New System.Windows.Forms.Label()
    Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
    Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuStrip1.SuspendLayout()
    Me.SuspendLayout()
    '
    'lbl_PC_NAME
    '
    Me.lbl_PC_NAME.AutoSize = True
    Me.lbl_PC_NAME.Location = New System.Drawing.Point(12, 30)
    Me.lbl_PC_NAME.Name = "lbl_PC_NAME"
    Me.lbl_PC_NAME.Size = New System.Drawing.Size(49, 13)
    Me.lbl_PC_NAME.TabIndex = 0
    Me.lbl_PC_NAME.Text = "PC name"
    '
    'txComputername
    '
    Me.txComputername.Location = New System.Drawing.Point(110, 27)
    Me.txComputername.Name = "txComputername"
    Me.txComputername.ReadOnly = True
    Me.txComputername.Size = New System.Drawing.Size(343, 20)
    Me.txComputername.TabIndex = 1
    Me.txComputername.Text = "PC"
    '
    'txCOID
    '
    Me.txCOID.Location = New System.Drawing.Point(110, 50)
    Me.txCOID.Name = "txCOID"
    Me.txCOID.ReadOnly = True
    Me.txCOID.Size = New System.Drawing.Size(343, 20)
    Me.txCOID.TabIndex = 2
    Me.txCOID.Text = "1234567890"
    '
    'lbl_COMPUTER_ID
    '
    Me.lbl_COMPUTER_ID.AutoSize = True
    Me.lbl_COMPUTER_ID.Location = New System.Drawing.Point(12, 53)
    Me.lbl_COMPUTER_ID.Name = "lbl_COMPUTER_ID"
    Me.lbl_COMPUTER_ID.Size = New System.Drawing.Size(68, 13)
    Me.lbl_COMPUTER_ID.TabIndex = 8
    Me.lbl_COMPUTER_ID.Text = "Computer ID"
    '
    'lbl_COMPANY
    '
    Me.lbl_COMPANY.AutoSize = True
    Me.lbl_COMPANY.Location = New System.Drawing.Point(12, 80)
    Me.lbl_COMPANY.Name = "lbl_COMPANY"
    Me.lbl_COMPANY.Size = New System.Drawing.Size(52, 13)
    Me.lbl_COMPANY.TabIndex = 10
    Me.lbl_COMPANY.Text = "Company"
    '
    'txCompany
    '
    Me.txCompany.Location = New System.Drawing.Point(110, 77)
    Me.txCompany.Name = "txCompany"
    Me.txCompany.Size = New System.Drawing.Size(343, 20)
    Me.txCompany.TabIndex = 3
    Me.txCompany.Text = "?"
    '
    'lbl_NAME
    '
    Me.lbl_NAME.AutoSize = True
    Me.lbl_NAME.Location = New System.Drawing.Point(12, 198)
    Me.lbl_NAME.Name = "lbl_NAME"
    Me.lbl_NAME.Size = New System.Drawing.Size(59, 13)
    Me.lbl_NAME.TabIndex = 12
    Me.lbl_NAME.Text = "Your Name"
    '
    'txName
    '
    Me.txName.Location = New System.Drawing.Point(110, 195)
    Me.txName.Name = "txName"
    Me.txName.Size = New System.Drawing.Size(343, 20)
    Me.txName.TabIndex = 8
    Me.txName.Text = "?"
    '
    'lbl_EMAIL
    '
    Me.lbl_EMAIL.AutoSize = True
    Me.lbl_EMAIL.Location = New System.Drawing.Point(12, 224)
    Me.lbl_EMAIL.Name = "lbl_EMAIL"
    Me.lbl_EMAIL.Size = New System.Drawing.Size(60, 13)
    Me.lbl_EMAIL.TabIndex = 14
    Me.lbl_EMAIL.Text = "Your E-Mail"
    '
    'txEMail
    '
    Me.txEMail.Location = New System.Drawing.Point(110, 221)
    Me.txEMail.Name = "txEMail"
    Me.txEMail.Size = New System.Drawing.Size(343, 20)
    Me.txEMail.TabIndex = 9
    Me.txEMail.Text = "?@?.?"
    '
    'btnEMAIL
    '
    Me.btnEMAIL.Location = New System.Drawing.Point(188, 314)
    Me.btnEMAIL.Name = "btnEMAIL"
    Me.btnEMAIL.Size = New System.Drawing.Size(265, 23)
    Me.btnEMAIL.TabIndex = 12
    Me.btnEMAIL.Text = "Send EMail to request a (Test) License Key  "
    Me.btnEMAIL.UseVisualStyleBackColor = True
    '
    'lbl_TELEPHONE
    '
    Me.lbl_TELEPHONE.AutoSize = True
    Me.lbl_TELEPHONE.Location = New System.Drawing.Point(12, 250)
    Me.lbl_TELEPHONE.Name = "lbl_TELEPHONE"
    Me.lbl_TELEPHONE.Size = New System.Drawing.Size(82, 13)
    Me.lbl_TELEPHONE.TabIndex = 17
    Me.lbl_TELEPHONE.Text = "Your Telephone"
    '
    'txTelefon
    '
    Me.txTelefon.Location = New System.Drawing.Point(110, 247)
    Me.txTelefon.Name = "txTelefon"
    Me.txTelefon.Size = New System.Drawing.Size(343, 20)
    Me.txTelefon.TabIndex = 10
    Me.txTelefon.Text = "+00 0000 000 000 "
    '
    'chkContactUs
    '
    Me.chkContactUs.AutoSize = True
    Me.chkContactUs.Location = New System.Drawing.Point(188, 343)
    Me.chkContactUs.Name = "chkContactUs"
    Me.chkContactUs.Size = New System.Drawing.Size(240, 17)
    Me.chkContactUs.TabIndex = 13
    Me.chkContactUs.Text = "Please contact me by Email and/ or Telphone"
    Me.chkContactUs.UseVisualStyleBackColor = True
    '
    'txStreet
    '
    Me.txStreet.Location = New System.Drawing.Point(110, 104)
    Me.txStreet.Name = "txStreet"
    Me.txStreet.Size = New System.Drawing.Size(343, 20)
    Me.txStreet.TabIndex = 4
    Me.txStreet.Text = "?"
    '
    'lbl_ADDRESS_STREET
    '
    Me.lbl_ADDRESS_STREET.AutoSize = True
    Me.lbl_ADDRESS_STREET.Location = New System.Drawing.Point(12, 107)
    Me.lbl_ADDRESS_STREET.Name = "lbl_ADDRESS_STREET"
    Me.lbl_ADDRESS_STREET.Size = New System.Drawing.Size(79, 13)
    Me.lbl_ADDRESS_STREET.TabIndex = 21
    Me.lbl_ADDRESS_STREET.Text = "Address Street"
    '
    'lbl_OR
    '
    Me.lbl_OR.AutoSize = True
    Me.lbl_OR.Location = New System.Drawing.Point(107, 311)
    Me.lbl_OR.Name = "lbl_OR"
    Me.lbl_OR.Size = New System.Drawing.Size(17, 13)
    Me.lbl_OR.TabIndex = 23
    Me.lbl_OR.Text = "or"
    '
    'btn_ONLINE_lICENCE_KEY_REQUSET
    '
    Me.btn_ONLINE_lICENCE_KEY_REQUSET.Location = New System.Drawing.Point(110, 273)
    Me.btn_ONLINE_lICENCE_KEY_REQUSET.Name = "btn_ONLINE_lICENCE_KEY_REQUSET"
    Me.btn_ONLINE_lICENCE_KEY_REQUSET.Size = New System.Drawing.Size(245, 23)
    Me.btn_ONLINE_lICENCE_KEY_REQUSET.TabIndex = 11
    Me.btn_ONLINE_lICENCE_KEY_REQUSET.Text = "Request a (Test) License Key online"
    Me.btn_ONLINE_lICENCE_KEY_REQUSET.UseVisualStyleBackColor = True
    '
    'lbl_POSTCODE_CITY
    '
    Me.lbl_POSTCODE_CITY.AutoSize = True
    Me.lbl_POSTCODE_CITY.Location = New System.Drawing.Point(12, 132)
    Me.lbl_POSTCODE_CITY.Name = "lbl_POSTCODE_CITY"
    Me.lbl_POSTCODE_CITY.Size = New System.Drawing.Size(85, 13)
    Me.lbl_POSTCODE_CITY.TabIndex = 28
    Me.lbl_POSTCODE_CITY.Text = "Post Code / City"
    '
    'txOrt
    '
    Me.txOrt.Location = New System.Drawing.Point(208, 129)
    Me.txOrt.Name = "txOrt"
    Me.txOrt.Size = New System.Drawing.Size(245, 20)
    Me.txOrt.TabIndex = 6
    Me.txOrt.Text = "?"
    '
    'txPLZ
    '
    Me.txPLZ.Location = New System.Drawing.Point(110, 129)
    Me.txPLZ.Name = "txPLZ"
    Me.txPLZ.Size = New System.Drawing.Size(92, 20)
    Me.txPLZ.TabIndex = 5
    Me.txPLZ.Text = "?"
    '
    'txLand
    '
    Me.txLand.Location = New System.Drawing.Point(109, 155)
    Me.txLand.Name = "txLand"
    Me.txLand.Size = New System.Drawing.Size(164, 20)
    Me.txLand.TabIndex = 7
    Me.txLand.Text = "?"
    '
    'lbl_CONUTRY
    '
    Me.lbl_CONUTRY.AutoSize = True
    Me.lbl_CONUTRY.Location = New System.Drawing.Point(11, 158)
    Me.lbl_CONUTRY.Name = "lbl_CONUTRY"
    Me.lbl_CONUTRY.Size = New System.Drawing.Size(46, 13)
    Me.lbl_CONUTRY.TabIndex = 30
    Me.lbl_CONUTRY.Text = "Country"
    '
    'MenuStrip1
    '
    Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem})
    Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
    Me.MenuStrip1.Name = "MenuStrip1"
    Me.MenuStrip1.Size = New System.Drawing.Size(477, 24)
    Me.MenuStrip1.TabIndex = 31
    Me.MenuStrip1.Text = "MenuStrip1"
    '
    'HelpToolStripMenuItem
    '
    Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
    Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(67, 20)
    Me.HelpToolStripMenuItem.Text = "Help (F1)"
    '
    'FormRequestTestAccount
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(477, 391)
    Me.Controls.Add(Me.txLand)
    Me.Controls.Add(Me.lbl_CONUTRY)
    Me.Controls.Add(Me.txPLZ)
    Me.Controls.Add(Me.lbl_POSTCODE_CITY)
    Me.Controls.Add(Me.txOrt)
    Me.Controls.Add(Me.btn_ONLINE_lICENCE_KEY_REQUSET)
    Me.Controls.Add(Me.lbl_OR)
    Me.Controls.Add(Me.lbl_ADDRESS_STREET)
    Me.Controls.Add(Me.txStreet)
    Me.Controls.Add(Me.chkContactUs)
    Me.Controls.Add(Me.lbl_TELEPHONE)
    Me.Controls.Add(Me.txTelefon)
    Me.Controls.Add(Me.btnEMAIL)
    Me.Controls.Add(Me.lbl_EMAIL)
    Me.Controls.Add(Me.txEMail)
    Me.Controls.Add(Me.lbl_NAME)
    Me.Controls.Add(Me.txName)
    Me.Controls.Add(Me.lbl_COMPANY)
    Me.Controls.Add(Me.txCompany)
    Me.Controls.Add(Me.lbl_COMPUTER_ID)
    Me.Controls.Add(Me.txCOID)
    Me.Controls.Add(Me.txComputername)
    Me.Controls.Add(Me.lbl_PC_NAME)
    Me.Controls.Add(Me.MenuStrip1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MainMenuStrip = Me.MenuStrip1
    Me.Name = "FormRequestTestAccount"
    Me.Text = "Request License Key"
    Me.MenuStrip1.ResumeLayout(False)
    Me.MenuStrip1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents lbl_PC_NAME As System.Windows.Forms.Label
  Friend WithEvents txComputername As System.Windows.Forms.TextBox
  Friend WithEvents txCOID As System.Windows.Forms.TextBox
  Friend WithEvents lbl_COMPUTER_ID As System.Windows.Forms.Label
  Friend WithEvents lbl_COMPANY As System.Windows.Forms.Label
  Friend WithEvents txCompany As System.Windows.Forms.TextBox
  Friend WithEvents lbl_NAME As System.Windows.Forms.Label
  Friend WithEvents txName As System.Windows.Forms.TextBox
  Friend WithEvents lbl_EMAIL As System.Windows.Forms.Label
  Friend WithEvents txEMail As System.Windows.Forms.TextBox
  Friend WithEvents btnEMAIL As System.Windows.Forms.Button
  Friend WithEvents lbl_TELEPHONE As System.Windows.Forms.Label
  Friend WithEvents txTelefon As System.Windows.Forms.TextBox
  Friend WithEvents chkContactUs As System.Windows.Forms.CheckBox
  Friend WithEvents txStreet As System.Windows.Forms.TextBox
  Friend WithEvents lbl_ADDRESS_STREET As System.Windows.Forms.Label
  Friend WithEvents lbl_OR As System.Windows.Forms.Label
  Friend WithEvents btn_ONLINE_lICENCE_KEY_REQUSET As System.Windows.Forms.Button
  Friend WithEvents lbl_POSTCODE_CITY As System.Windows.Forms.Label
  Friend WithEvents txOrt As System.Windows.Forms.TextBox
  Friend WithEvents txPLZ As System.Windows.Forms.TextBox
  Friend WithEvents txLand As System.Windows.Forms.TextBox
  Friend WithEvents lbl_CONUTRY As System.Windows.Forms.Label
  Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
  Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
