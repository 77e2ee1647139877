''' <summary>
''' Lets the user enter a customer name, a licence key and optionally a company licence, then
''' re-runs the licence check with them. The constructor fills the fields from LocalSettings, and
''' the check button writes them back and calls Lizenz.Initialize. Settings are saved only when a
''' full or test licence results.
''' </summary>
Public Class FormManualRegistration

	Private Sub btnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheck.Click
		' Kept so a failed check can restore the old key; the customer name and company licence
		' keep the new entries.
		Dim LK_Last As String = LocalSettings.Response

		'Einstellungen auslesen
		LocalSettings.Kunde = txtKunde.Text
		LocalSettings.Response = txtLicenceKey.Text

		If chkCompany.Checked = True Then
			LocalSettings.CompanyLicense = txtCompanyLicense.Text
		Else
			LocalSettings.CompanyLicense = Nothing
		End If

		'Wichtige "KonstantenWerte" neu setzen
		'Checken ob die Anmeldung Stimmt

		Lizenz.Initialize()
		If (Lizenz.Licensed = True) Or (Lizenz.TestLicense = True) Then

            MsgBox("activated", MsgBoxStyle.Information, "QC")
			'Speichern der Anmeldedaten
			LocalSettings.Save()

			Me.Close()
		Else
            MsgBox("Activation failed!", MsgBoxStyle.Critical, "QC")
			' Initialize runs again afterwards so Lizenz reflects the restored key rather than the
			' rejected one.
			LocalSettings.Response = LK_Last

			'Wichtige "KonstantenWerte" neu setzen
			Lizenz.Initialize()
		End If
	End Sub

	Sub New()

		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()

		' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

		'Einstellungen auslesen
		txtKunde.Text = LocalSettings.Kunde
		txtPersonalAuthenification.Text = Lizenz.PCID
		txtLicenceKey.Text = LocalSettings.Response
		txtCompanyLicense.Text = LocalSettings.CompanyLicense

		' Company fields start hidden to match the unchecked box; the checkbox handler swaps them
		' with the personal authentication fields.
		LblCompanyLicense.Visible = False
		txtCompanyLicense.Visible = False

	End Sub

	Private Sub chkCompany_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCompany.CheckedChanged
		If chkCompany.Checked = True Then
			LblCompanyLicense.Visible = True
			txtCompanyLicense.Visible = True
			txtPersonalAuthenification.Visible = False
			lblAuthKey.Visible = False
		Else
			LblCompanyLicense.Visible = False
			txtCompanyLicense.Visible = False
			txtPersonalAuthenification.Visible = True
			lblAuthKey.Visible = True
		End If
	End Sub
End Class
