''' <summary>
''' Shows whether the product is licensed and lets the user activate it online with a customer
''' number and password, reset the stored license data, or open the manual-activation and
''' test-account forms. The constructor loads LocalSettings and keeps the language and help
''' parameters. The Load handler then reads Lizenz to set the status label, the button caption and
''' the public isactive flag. tryToActivate can call the licensing web service and save the returned
''' key into LocalSettings, then rebuilds Lizenz from those settings and repeats the same status
''' check. Help opens either in the embedded HelpBrowser form or through the system's default
''' handler, depending on helpB.
''' </summary>
Public Class FormActivation

    ''' <summary>
    ''' True while the details area is collapsed. PictureBox1_Click flips it so that the +50 and -50
    ''' shifts always alternate and the controls return to their starting positions.
    ''' </summary>
    Dim arrowdown As Boolean = True
    Dim selectedlanguage As Integer
    Dim helpURL As String
    Dim helpF As String
    Dim helpB As String
    ''' <summary>
    ''' Result flag for callers, set by the Load handler and by tryToActivate. It is set True only
    ''' when the license has unlimited runtime or an expiry date still in the future.
    ''' </summary>
    Public isactive As Boolean

    Public Sub New(ByVal selectedLang As Integer, ByVal helpURL As String, ByVal helpflag As String, ByVal helpBrowser As String)

        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        Dim _localAppData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' The settings file lives in the user's local application data folder under
        ' velrifen\qc_settings_ws.xml.
        Dim userSettingsFilePath As String = IO.Path.Combine(_localAppData, "velrifen", "qc_settings_ws.xml")
        LocalSettings.InitializeSettings(userSettingsFilePath, True)
        selectedlanguage = selectedLang
        Me.helpURL = helpURL
        Me.helpF = helpflag
        Me.helpB = helpBrowser
        isactive = False

        ' Benutzerdefinierter Initialisierungscode wird hinter dem Aufruf InitializeComponent() hinzugefügt.
        If LocalSettings.cidk <> "" Then
            ' Prefills the customer field from the stored settings value when one is present, so a
            ' returning user only has to type the password.
            TextBoxKunde.Text = LocalSettings.cidk
        End If
        LocalSettings.Save()
    End Sub

    ''' <summary>
    ''' The address is helpURL plus a path chosen by language, followed by the anchor in helpFlag.
    ''' Languages 1 and 2 each get their own article query, and any other value keeps the default
    ''' path. Example: language 2 with "#activation" gives helpURL +
    ''' "?option=com_content&amp;view=article&amp;id=24#activation".
    ''' </summary>
    Public Sub showHelp(ByVal helpFlag As Object)
        Dim HiddenFormHelp As New HelpBrowser
        Dim HelpStr As String
        HelpStr = helpURL + "/en/software/screenshots-en" + helpFlag
        If selectedlanguage = 1 Then
            HelpStr = helpURL + "?option=com_content&view=article&id=22" + helpFlag
        End If
        If selectedlanguage = 2 Then
            HelpStr = helpURL + "?option=com_content&view=article&id=24" + helpFlag
        End If
        ' "I" shows the page inside the HelpBrowser form's WebBrowser control. Any other value
        ' hands the address to Process.Start, which opens it with the system's default handler.
        If helpB = "I" Then
            HiddenFormHelp.WebBrowser1.Navigate(HelpStr)
            HiddenFormHelp.Show()
        Else
            System.Diagnostics.Process.Start(HelpStr)
        End If
    End Sub
    Private Sub Registration_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' KeyPreview lets the form's KeyUp handler see F1 even while a text box or button has
        ' focus.
        Me.KeyPreview = True
        ' Runs before the status check because the check below overwrites ButtonAktivieren's
        ' translated caption with Refresh when a license is present.
        LoadLanguage()
        Me.PictureBox1.Image = My.Resources.br_down
        ' A full or test license counts as active when it has unlimited runtime or a future
        ' expiry. If it has expired and a key exists, the form reports failed activation. If no
        ' key exists, the label keeps its designer text and isactive stays False from the
        ' constructor.
        If (Lizenz.Licensed) Or (Lizenz.TestLicense) Then
            ButtonAktivieren.Text = TranslateHelper.Translate(TranslationConstants.TXT_REFRESH, selectedlanguage, "Refresh")

            If Lizenz.Feature(Lizenz.Features.UnlimitedRunTime) Then
                PictureBox1.Visible = True
                LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_IS_ACTIVE, selectedlanguage, "This Product is activated.")
                isactive = True
            Else
                ' Example: an expiry one day ahead gives about 86400 seconds, so the product is
                ' active. One second past the expiry gives a negative value, so the KeyExist
                ' branch decides.
                If Lizenz.ExpireDate.Subtract(Now).TotalSeconds > 0 Then
                    PictureBox1.Visible = True
                    LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_IS_ACTIVE, selectedlanguage, "This Product is activated.")
                    isactive = True
                Else
                    If Lizenz.KeyExist = True Then
                        PictureBox1.Visible = False
                        LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_ACTIVATION_FAILED, selectedlanguage, "Product activation failed. Please try again.")
                        isactive = False
                    End If
                End If
            End If
        Else
            PictureBox1.Visible = False
            LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_IS_NOT_ACTIVE, selectedlanguage, "This Product is NOT activated.")
            isactive = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the rebuilt license has unlimited runtime or a future expiry. With
    ''' fromsetting True the web call is skipped and only the stored Response and Kunde are
    ''' re-evaluated. Any exception shows a message and returns False.
    ''' </summary>
    Public Function tryToActivate(ByVal fromsetting As Boolean) As Boolean 'TRUE = aktiviert
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Disables the HTTP 100-Continue handshake, so web service requests send their body at
            ' once instead of first waiting for the server's interim reply.
            System.Net.ServicePointManager.Expect100Continue = False
            Dim temp As Boolean = False
            If Not (fromsetting) Then
                Dim service As New biz.telmedor.srv.WellaNorWebService
                Dim checkres As New biz.telmedor.srv.CheckLicenseResult
                System.Net.ServicePointManager.Expect100Continue = False
                ' Sends the entered customer number and password, a fixed product code, this
                ' machine's Lizenz.PCID and the computer name.
                checkres = service.checkLicense(TextBoxKunde.Text, TextBoxPassword.Text, "QUESC", Lizenz.PCID, My.Computer.Name)
                If checkres.active Then
                    MsgBox(TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_ACTIVATED, selectedlanguage, "This Product is now activated."), vbInformation, "QC")
                    ' The key and customer number are persisted only when the service reports the
                    ' license as active. A rejected attempt leaves the previously stored values in
                    ' place.
                    LocalSettings.Response = checkres.licenseKey
                    LocalSettings.Kunde = TextBoxKunde.Text
                    LocalSettings.Save()
                    ' Close does not leave this method. The Initialize call and the label updates
                    ' below still run, and the return value reflects the newly saved key.
                    Me.Close()
                Else
                    MsgBox(TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_ACTIVATION_FAILED, selectedlanguage, "Product activation failed. Please check your data entered."), vbCritical, "QC")
                End If
            End If
            ' Runs on both paths and always reads from LocalSettings, so after a failed online
            ' attempt the previously stored key is evaluated again.
            Lizenz.Initialize(LocalSettings.Response, LocalSettings.Kunde)
            Me.PictureBox1.Image = My.Resources.br_down
            ' Same classification as the Load handler, but entered on unlimited runtime or a
            ' future expiry rather than on Licensed or TestLicense. temp mirrors isactive for the
            ' return value.
            If (Lizenz.Feature(Lizenz.Features.UnlimitedRunTime)) Or (Lizenz.ExpireDate.Subtract(Now).TotalSeconds > 0) Then
                ButtonAktivieren.Text = TranslateHelper.Translate(TranslationConstants.TXT_REFRESH, selectedlanguage, "Refresh")

                If Lizenz.Feature(Lizenz.Features.UnlimitedRunTime) Then
                    PictureBox1.Visible = True
                    LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_IS_ACTIVE, selectedlanguage, "This Product is activated.")
                    temp = True
                    isactive = True
                Else
                    If Lizenz.ExpireDate.Subtract(Now).TotalSeconds > 0 Then
                        PictureBox1.Visible = True
                        LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_IS_ACTIVE, selectedlanguage, "This Product is activated.")
                        temp = True
                        isactive = True
                    Else
                        If Lizenz.KeyExist = True Then
                            PictureBox1.Visible = False
                            LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_ACTIVATION_FAILED, selectedlanguage, "Product activation failed. Please try again.")
                        End If
                    End If
                End If
            Else
                PictureBox1.Visible = False
                LabelAktivierungstext.Text = TranslateHelper.Translate(TranslationConstants.TXT_PRODUCT_IS_NOT_ACTIVE, selectedlanguage, "This Product is NOT activated.")
            End If
            Me.Cursor = Cursors.Arrow
            Return temp
        Catch ex As Exception
            ' Network and service errors end up here. The message is shown and control falls
            ' through to Return False.
            MsgBox("Activation:" & ex.Message, vbCritical, "QC")
            Me.Cursor = Cursors.Arrow
        End Try
        Return False
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAktivieren.Click
        ' activation with kundennummer/password
        tryToActivate(False)
    End Sub


    ''' <summary>
    ''' Each click moves eight controls by 50 pixels and resizes the form by the same amount.
    ''' Example: a form 300 high becomes 350 on the first click and returns to 300 on the second.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        Dim width As Integer = 50
        If arrowdown = True Then
            PictureBox1.Image = My.Resources.br_up
            Me.Size = New System.Drawing.Size(Me.Size.Width, Me.Size.Height + width)
            Me.LabelKunde.Location = New System.Drawing.Point(Me.LabelKunde.Location.X, Me.LabelKunde.Location.Y + width)
            Me.LabelPassword.Location = New System.Drawing.Point(Me.LabelPassword.Location.X, Me.LabelPassword.Location.Y + width)
            Me.TextBoxKunde.Location = New System.Drawing.Point(Me.TextBoxKunde.Location.X, Me.TextBoxKunde.Location.Y + width)
            Me.TextBoxPassword.Location = New System.Drawing.Point(Me.TextBoxPassword.Location.X, Me.TextBoxPassword.Location.Y + width)
            Me.ButtonAktivieren.Location = New System.Drawing.Point(Me.ButtonAktivieren.Location.X, Me.ButtonAktivieren.Location.Y + width)
            Me.ButtonManuellAktivieren.Location = New System.Drawing.Point(Me.ButtonManuellAktivieren.Location.X, Me.ButtonManuellAktivieren.Location.Y + width)
            Me.ButtonLizenzlöschen.Location = New System.Drawing.Point(Me.ButtonLizenzlöschen.Location.X, Me.ButtonLizenzlöschen.Location.Y + width)
            Me.ButtonLicenseReq.Location = New System.Drawing.Point(Me.ButtonLicenseReq.Location.X, Me.ButtonLicenseReq.Location.Y + width)
            ' Built from the current Lizenz state each time the area expands. ExpireDate uses the
            ' short date format of the current culture.
            Me.LabelKeyInformation.Text = "Laufzeit:" & Lizenz.ExpireDate.ToString("d") & vbCrLf & "Unlimited Runtime:" & Lizenz.Feature(Lizenz.Features.UnlimitedRunTime).ToString & vbCrLf & "Feature:          " & Lizenz.Feature(Lizenz.Features.CGA).ToString & vbCrLf & "Vollversion:      " & Lizenz.Licensed.ToString
            arrowdown = False
        Else
            PictureBox1.Image = My.Resources.br_down
            Me.Size = New System.Drawing.Size(Me.Size.Width, Me.Size.Height - width)
            Me.LabelKunde.Location = New System.Drawing.Point(Me.LabelKunde.Location.X, Me.LabelKunde.Location.Y - width)
            Me.LabelPassword.Location = New System.Drawing.Point(Me.LabelPassword.Location.X, Me.LabelPassword.Location.Y - width)
            Me.TextBoxKunde.Location = New System.Drawing.Point(Me.TextBoxKunde.Location.X, Me.TextBoxKunde.Location.Y - width)
            Me.TextBoxPassword.Location = New System.Drawing.Point(Me.TextBoxPassword.Location.X, Me.TextBoxPassword.Location.Y - width)
            Me.ButtonAktivieren.Location = New System.Drawing.Point(Me.ButtonAktivieren.Location.X, Me.ButtonAktivieren.Location.Y - width)
            Me.ButtonManuellAktivieren.Location = New System.Drawing.Point(Me.ButtonManuellAktivieren.Location.X, Me.ButtonManuellAktivieren.Location.Y - width)
            Me.ButtonLizenzlöschen.Location = New System.Drawing.Point(Me.ButtonLizenzlöschen.Location.X, Me.ButtonLizenzlöschen.Location.Y - width)
            Me.ButtonLicenseReq.Location = New System.Drawing.Point(Me.ButtonLicenseReq.Location.X, Me.ButtonLicenseReq.Location.Y - width)
            ' Cleared on collapse so the next expansion rebuilds it from fresh license data.
            Me.LabelKeyInformation.Text = ""
            arrowdown = True
        End If
    End Sub

    Private Sub LabelKeyInformation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelKeyInformation.Click

    End Sub

    Private Sub ButtonManuellAktivieren_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonManuellAktivieren.Click
        ' Shown modeless, so this form stays usable while the manual registration window is open.
        Dim formmanualaktivieren As New FormManualRegistration
        formmanualaktivieren.Show()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLizenzlöschen.Click
        ' Clears the response key, customer number and company license, then saves. Lizenz and the
        ' status label are not re-evaluated here, so the displayed status stays as it was until
        ' the next evaluation.
        LocalSettings.Response = Nothing
        LocalSettings.Kunde = Nothing
        LocalSettings.CompanyLicense = Nothing
        LocalSettings.Save()
        MsgBox(TranslateHelper.Translate(TranslationConstants.TXT_RESET_SUCCESSFUL, selectedlanguage, "reset successful"), vbInformation, "QC")
    End Sub

    Private Sub LoadLanguage()
        Me.Text = TranslateHelper.Translate(TranslationConstants.TXT_FRM_TEXT, selectedlanguage)
        Me.LabelKunde.Text = TranslateHelper.Translate(TranslationConstants.TXT_LabelKunde, selectedlanguage)
        Me.LabelPassword.Text = TranslateHelper.Translate(TranslationConstants.TXT_LabelPassword, selectedlanguage)
        Me.ButtonManuellAktivieren.Text = TranslateHelper.Translate(TranslationConstants.TXT_ButtonManuellAktivieren, selectedlanguage)
        Me.ButtonAktivieren.Text = TranslateHelper.Translate(TranslationConstants.TXT_RESET_ButtonAktivieren, selectedlanguage)
        Me.ButtonLizenzlöschen.Text = TranslateHelper.Translate(TranslationConstants.TXT_ButtonLizenzlöschen, selectedlanguage)
        Me.ButtonLicenseReq.Text = TranslateHelper.Translate(TranslationConstants.TXT_ButtonCustReq, selectedlanguage)
        Me.MenuStrip1.Items(0).Text = TranslateHelper.Translate(TranslationConstants.HELPF1)
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub HelpF1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpF1ToolStripMenuItem.Click
        ' Sets the shared helpF field to the activation anchor. That value is also what
        ' ButtonLicenseReq_Click later passes on to the test-account form.
        helpF = "#activation"
        showHelp(helpF)
    End Sub


    Private Sub FormActivation_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

    End Sub

    Private Sub FormActivation_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Compares KeyData, which includes modifier keys, so Shift+F1 or Ctrl+F1 does not open
        ' help.
        If e.KeyData = Keys.F1 Then
            helpF = "#activation"
            showHelp(helpF)
        End If

    End Sub

    Private Sub ButtonLicenseReq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLicenseReq.Click
        Dim request As New FormRequestTestAccount(selectedlanguage, helpURL, helpF, helpB)
        ' ShowDialog blocks until the request form closes. It must then be disposed explicitly,
        ' because WinForms does not dispose a form shown modally when it closes.
        request.ShowDialog()
        request.Dispose()
    End Sub
End Class
