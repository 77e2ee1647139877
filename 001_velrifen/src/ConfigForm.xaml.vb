' Presents and edits the user's local settings in a MahApps.Metro window. The constructor records
' the product class. On load, the form translates its labels, copies each LocalSettings value into
' its control, shows or hides the expert-settings button by product class, and attaches or clears
' tooltips. The language and browser radio buttons write and save their setting as soon as they
' are checked. The address fields and check boxes are written back only when Button1 is clicked,
' so Cancel discards them but not radio choices already saved.
Imports MahApps.Metro.Controls

Public Class ConfigForm
    Inherits MetroWindow


    ''' <summary>
    ''' Read once when the form instance is created, so checking another language radio button while
    ''' the form is open does not retranslate it; the new language appears only in forms created
    ''' later.
    ''' </summary>
    Dim selectedlanguage = LocalSettings.LANGUAGE
    ''' <summary>
    ''' Set by the constructor before InitializeComponent and read in the Loaded handler to decide
    ''' whether the expert-settings button is shown.
    ''' </summary>
    Private _ProductClass As MainWindow.ProductTypes
    ''' <summary>
    ''' Each three-argument call passes a translation key, the language captured in selectedlanguage
    ''' and an English fallback text; the last three labels use the one-argument overload with the
    ''' English text itself.
    ''' </summary>
    Private Sub TranslateForm()
        lbl_language_hlp.Content = TranslateHelper.Translate(TranslationConstants.HELP_LANGUAGE, selectedlanguage, "Language of the application")
        rb_english.Content = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_ENGLISH, selectedlanguage, "English")
        rb_german.Content = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_GERMAN, selectedlanguage, "German")
        lbl_lang.Content = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_LANGUAGE, selectedlanguage, "Language")
        btn_expertSetting.Content = TranslateHelper.Translate(TranslationConstants.BUTTON_EXPERT_SETTINGS, selectedlanguage, "Expert Settings")
        btnCancel.Content = TranslateHelper.Translate(TranslationConstants.CANCEL, selectedlanguage, "Cancel")
        txblok_browser_hlp.Text = TranslateHelper.Translate(TranslationConstants.HELP_BROWSERTYPE, selectedlanguage, "Select the browser here. External is your standard web browser.")
        lbl_browsertype.Content = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_BROWSERTYPE, selectedlanguage, "Browser Type")
        rb_ext.Content = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_EXTERNALBT, selectedlanguage, "External")
        rb_int.Content = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_INTERNALBT, selectedlanguage, "Internal")
        txblok_templates_hlp.Text = TranslateHelper.Translate(TranslationConstants.HELP_UPDATETEMPLATES, selectedlanguage, "Templates can be automatically downloaded when starting velrifen, which may take some seconds.")
        chk_template.Content = TranslateHelper.Translate(TranslationConstants.MENU_BUTTON_UPDATETEMPLATES, selectedlanguage, "automatic upload")
        lbl_Address_hlp.Content = TranslateHelper.Translate(TranslationConstants.HELP_COMPANY, selectedlanguage, "Address data which will be used as a reference in your questionaires")
        lbl_company.Content = TranslateHelper.Translate(TranslationConstants.LABEL_COMPANY, selectedlanguage, "Company")
        lbl_Name.Content = TranslateHelper.Translate(TranslationConstants.NAME, selectedlanguage, "Name")
        lbl_email.Content = TranslateHelper.Translate(TranslationConstants.EMAIL, selectedlanguage, "Email")
        lbl_telephone.Content = TranslateHelper.Translate(TranslationConstants.TELEPHONE, selectedlanguage, "Telephone")
        lbl_color_hlp.Content = TranslateHelper.Translate(TranslationConstants.HELP_COLOR_STATUS, selectedlanguage, "Color status to mark answered and open questions in different colors")
        lbl_colorstatus.Content = TranslateHelper.Translate(TranslationConstants.COLOR_STATUS, selectedlanguage, "Color Status")
        lbl_auto_update.Content = TranslateHelper.Translate("Automatically checks every 14 days if there are updates available")
        LabelTooltip.Content = TranslateHelper.Translate("Show helpful tooltips")
        LabelAutosaveDescription.Content = TranslateHelper.Translate("Autosaves Questionnaires (changing this requires a restart of velrifen)")

    End Sub

    ''' <summary>
    ''' Setting IsChecked on a radio button here raises its Checked handler, so opening the form
    ''' writes the current language or browser value back and calls LocalSettings.Save even if the
    ''' user changes nothing. Language 1 maps to English and 2 to German; browser "I" is internal
    ''' and "E" is external. Any other stored value leaves both buttons of that pair unchecked.
    ''' </summary>
    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        TranslateForm()
        If LocalSettings.LANGUAGE = 1 Then
            rb_english.IsChecked = True
        End If
        If LocalSettings.LANGUAGE = 2 Then
            rb_german.IsChecked = True
        End If
        If LocalSettings.helpbrowser = "I" Then
            rb_int.IsChecked = True
        End If
        If LocalSettings.helpbrowser = "E" Then
            rb_ext.IsChecked = True
        End If
        If LocalSettings.checkUpdate = True Then
            CheckBoxUpdates.IsChecked = True
        End If
        CheckBoxTooltip.IsChecked = LocalSettings.showTooltips
        CheckBoxAutosave.IsChecked = LocalSettings.doAutoSave
        chk_template.IsChecked = LocalSettings.updatetemplates
        txtCompany.Text = LocalSettings.company
        txt_email.Text = LocalSettings.email
        txt_telephone.Text = LocalSettings.telephone
        txt_Name.Text = LocalSettings.username
        chk_colorstatus.IsChecked = LocalSettings.colorstatus
        btn_expertSetting.Visibility = Windows.Visibility.Visible
        ' Basic and Advanced products hide the button, and any other product class leaves it
        ' visible; Hidden still reserves its layout space.
        If _ProductClass = MainWindow.ProductTypes.ProdTypeBasic Then
            btn_expertSetting.Visibility = Windows.Visibility.Hidden
        ElseIf _ProductClass = MainWindow.ProductTypes.ProdTypeAdvanced Then
            btn_expertSetting.Visibility = Windows.Visibility.Hidden
        Else
            btn_expertSetting.Visibility = Windows.Visibility.Visible
        End If
        ' Tooltips are attached only to the four help labels; when the setting is off they are
        ' cleared so none linger from earlier.
        If LocalSettings.showTooltips = True Then
            Dim tip1 As New ToolTip
            Dim tip2 As New ToolTip
            Dim tip3 As New ToolTip
            Dim tip4 As New ToolTip
            tip1.Content = TranslateHelper.Translate("TOOLTIP_CONFIGFORM_LBL_ADDRESS_HLP")
            lbl_Address_hlp.ToolTip = tip1
            tip2.Content = TranslateHelper.Translate("TOOLTIP_CONFIGFORM_LBL_AUTO_UPDATE")
            lbl_auto_update.ToolTip = tip2
            tip3.Content = TranslateHelper.Translate("TOOLTIP_CONFIGFORM_LABELTOOLTIP")
            LabelTooltip.ToolTip = tip3
            tip4.Content = TranslateHelper.Translate("TOOLTIP_CONFIGFORM_AUTOSAVEDESCRIPTION")
            LabelAutosaveDescription.ToolTip = tip4
        Else
            lbl_Address_hlp.ToolTip = Nothing
            lbl_auto_update.ToolTip = Nothing
            LabelTooltip.ToolTip = Nothing
            LabelAutosaveDescription.ToolTip = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Saves immediately rather than waiting for Button1, so Cancel does not undo a language
    ''' change.
    ''' </summary>
    Private Sub rb_english_Checked(sender As Object, e As RoutedEventArgs) Handles rb_english.Checked
        LocalSettings.LANGUAGE = 1
        LocalSettings.Save()
    End Sub

    Private Sub rb_german_Checked(sender As Object, e As RoutedEventArgs) Handles rb_german.Checked
        LocalSettings.LANGUAGE = 2
        LocalSettings.Save()
    End Sub

    ''' <summary>
    ''' Uses the same immediate save as the language buttons, storing "E" for the external browser.
    ''' </summary>
    Private Sub rb_ext_Checked(sender As Object, e As RoutedEventArgs) Handles rb_ext.Checked
        LocalSettings.helpbrowser = "E"
        LocalSettings.Save()
    End Sub

    Private Sub rb_int_Checked(sender As Object, e As RoutedEventArgs) Handles rb_int.Checked
        LocalSettings.helpbrowser = "I"
        LocalSettings.Save()
    End Sub

    ''' <summary>
    ''' Copies the text boxes and check boxes back into LocalSettings, saves once and closes; these
    ''' values are not persisted if the window is closed any other way.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        LocalSettings.company = txtCompany.Text
        LocalSettings.email = txt_email.Text
        LocalSettings.telephone = txt_telephone.Text
        LocalSettings.username = txt_Name.Text
        LocalSettings.updatetemplates = chk_template.IsChecked
        LocalSettings.colorstatus = chk_colorstatus.IsChecked
        LocalSettings.checkUpdate = CheckBoxUpdates.IsChecked
        LocalSettings.showTooltips = CheckBoxTooltip.IsChecked
        LocalSettings.doAutoSave = CheckBoxAutosave.IsChecked
        LocalSettings.Save()
        Me.Close()
    End Sub

    Private Sub btn_expertSetting_Click(sender As Object, e As RoutedEventArgs) Handles btn_expertSetting.Click
        ' ShowDialog blocks until the advanced form closes, after which Close is called on it.
        Dim expertform As New advancedConfigForm
        expertform.ShowDialog()
        expertform.Close()
    End Sub

    ''' <summary>
    ''' The product class is stored here because the Loaded handler reads it to set the expert
    ''' button's visibility.
    ''' </summary>
    Public Sub New(ProductClass As MainWindow.ProductTypes)
        Me._ProductClass = ProductClass
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Closes without writing the text boxes or check boxes; radio selections were already saved
    ''' when checked.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
