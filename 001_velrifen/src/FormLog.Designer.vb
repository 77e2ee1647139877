<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormLog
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
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'FormLog
        '
        Me.ClientSize = New System.Drawing.Size(602, 359)
        Me.Name = "FormLog"
        Me.ResumeLayout(False)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLog))
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ButtonEintraglöschen = New System.Windows.Forms.Button()
        Me.ButtonAlleEinträgeLöschen = New System.Windows.Forms.Button()
        Me.ButtonEinträgeLetzteWoche = New System.Windows.Forms.Button()
        Me.ButtonEinträgeBestimmteZeit = New System.Windows.Forms.Button()
        Me.TextBoxAnzahlTage = New System.Windows.Forms.TextBox()
        Me.LabelAnzahlTage = New System.Windows.Forms.Label()
        Me.ButtonSchließen = New System.Windows.Forms.Button()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(478, 262)
        Me.DataGridView1.TabIndex = 0
        '
        'ButtonEintraglöschen
        '
        Me.ButtonEintraglöschen.Location = New System.Drawing.Point(12, 268)
        Me.ButtonEintraglöschen.Name = "ButtonEintraglöschen"
        Me.ButtonEintraglöschen.Size = New System.Drawing.Size(103, 34)
        Me.ButtonEintraglöschen.TabIndex = 1
        Me.ButtonEintraglöschen.Text = "Eintrag löschen"
        Me.ButtonEintraglöschen.UseVisualStyleBackColor = True
        '
        'ButtonAlleEinträgeLöschen
        '
        Me.ButtonAlleEinträgeLöschen.Location = New System.Drawing.Point(363, 268)
        Me.ButtonAlleEinträgeLöschen.Name = "ButtonAlleEinträgeLöschen"
        Me.ButtonAlleEinträgeLöschen.Size = New System.Drawing.Size(103, 34)
        Me.ButtonAlleEinträgeLöschen.TabIndex = 2
        Me.ButtonAlleEinträgeLöschen.Text = "Alle Einträge löschen"
        Me.ButtonAlleEinträgeLöschen.UseVisualStyleBackColor = True
        '
        'ButtonEinträgeLetzteWoche
        '
        Me.ButtonEinträgeLetzteWoche.Location = New System.Drawing.Point(121, 268)
        Me.ButtonEinträgeLetzteWoche.Name = "ButtonEinträgeLetzteWoche"
        Me.ButtonEinträgeLetzteWoche.Size = New System.Drawing.Size(103, 34)
        Me.ButtonEinträgeLetzteWoche.TabIndex = 3
        Me.ButtonEinträgeLetzteWoche.Text = "Einträge vor letzter Woche löschen"
        Me.ButtonEinträgeLetzteWoche.UseVisualStyleBackColor = True
        '
        'ButtonEinträgeBestimmteZeit
        '
        Me.ButtonEinträgeBestimmteZeit.Location = New System.Drawing.Point(230, 268)
        Me.ButtonEinträgeBestimmteZeit.Name = "ButtonEinträgeBestimmteZeit"
        Me.ButtonEinträgeBestimmteZeit.Size = New System.Drawing.Size(127, 34)
        Me.ButtonEinträgeBestimmteZeit.TabIndex = 4
        Me.ButtonEinträgeBestimmteZeit.Text = "Einträge vor bestimmter Zeit löschen"
        Me.ButtonEinträgeBestimmteZeit.UseVisualStyleBackColor = True
        '
        'TextBoxAnzahlTage
        '
        Me.TextBoxAnzahlTage.Location = New System.Drawing.Point(321, 305)
        Me.TextBoxAnzahlTage.Name = "TextBoxAnzahlTage"
        Me.TextBoxAnzahlTage.Size = New System.Drawing.Size(36, 20)
        Me.TextBoxAnzahlTage.TabIndex = 5
        Me.TextBoxAnzahlTage.Text = "10"
        '
        'LabelAnzahlTage
        '
        Me.LabelAnzahlTage.AutoSize = True
        Me.LabelAnzahlTage.Location = New System.Drawing.Point(227, 308)
        Me.LabelAnzahlTage.Name = "LabelAnzahlTage"
        Me.LabelAnzahlTage.Size = New System.Drawing.Size(88, 13)
        Me.LabelAnzahlTage.TabIndex = 6
        Me.LabelAnzahlTage.Text = "Anzahl der Tage:"
        '
        'ButtonSchließen
        '
        Me.ButtonSchließen.Location = New System.Drawing.Point(363, 305)
        Me.ButtonSchließen.Name = "ButtonSchließen"
        Me.ButtonSchließen.Size = New System.Drawing.Size(103, 23)
        Me.ButtonSchließen.TabIndex = 7
        Me.ButtonSchließen.Text = "Schließen"
        Me.ButtonSchließen.UseVisualStyleBackColor = True
        '
        'FormLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(478, 337)
        Me.Controls.Add(Me.ButtonSchließen)
        Me.Controls.Add(Me.LabelAnzahlTage)
        Me.Controls.Add(Me.TextBoxAnzahlTage)
        Me.Controls.Add(Me.ButtonEinträgeBestimmteZeit)
        Me.Controls.Add(Me.ButtonEinträgeLetzteWoche)
        Me.Controls.Add(Me.ButtonAlleEinträgeLöschen)
        Me.Controls.Add(Me.ButtonEintraglöschen)
        Me.Controls.Add(Me.DataGridView1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(494, 375)
        Me.Name = "FormLog"
        Me.Text = "Log"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents ButtonEintraglöschen As System.Windows.Forms.Button
    Friend WithEvents ButtonAlleEinträgeLöschen As System.Windows.Forms.Button
    Friend WithEvents ButtonEinträgeLetzteWoche As System.Windows.Forms.Button
    Friend WithEvents ButtonEinträgeBestimmteZeit As System.Windows.Forms.Button
    Friend WithEvents TextBoxAnzahlTage As System.Windows.Forms.TextBox
    Friend WithEvents LabelAnzahlTage As System.Windows.Forms.Label
    Friend WithEvents ButtonSchließen As System.Windows.Forms.Button
End Class
