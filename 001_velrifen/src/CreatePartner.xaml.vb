' Dialog that collects a partner's name, company, contact details, language and title, writes them
' into the PartnersModel passed to the constructor, and saves it through PartnersSaveDB. The title
' list is filled in the constructor and copied into its combo on Loaded, along with the language
' names, so both combos are ready before the user can insert. Closing without inserting leaves the
' model unchanged by this window.
Imports MahApps.Metro.Controls
Imports MahApps.Metro

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Partial Public Class CreatePartner
    Inherits MetroWindow

    Private _newPartner As PartnersModel
    Private selectedlanguage As Object = LocalSettings.LANGUAGE

    Public Sub New(newPartner As PartnersModel)
        InitializeComponent()
        Me._newPartner = newPartner

        ' These are the three fixed title choices, and fillCombo later adds them to cb_titlelist
        ' in this order.
        _title_list.Add("MALE")
        _title_list.Add("FEMALE")
        _title_list.Add("COMPANY")


    End Sub
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim ctrlTitleBar As UIElement = Me.GetTemplateChild("PART_TitleBar")
        If Me.ShowTitleBar And ctrlTitleBar IsNot Nothing Then
            ctrlTitleBar.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If

    End Sub

    Private Sub TranslateForm()
        selectedlanguage = LocalSettings.LANGUAGE
    End Sub


    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        TranslateForm()
        fillCombo()

    End Sub
    Private Sub btn_insert_Click(sender As Object, e As RoutedEventArgs) Handles btn_insert.Click

        ' Only the name is required; with an empty name a warning is shown and the window stays
        ' open so the user can correct it.
        If txtName.Text <> "" Then

            _newPartner.PartnerName = txtName.Text
            _newPartner.PartnerCompany = txtCompany.Text
            _newPartner.PartnerEmail = txtMail.Text
            _newPartner.PartnerTelephone = txtPhone.Text
            _newPartner.PartnerStatus = "ACTIVE"
            ' The combo Text holds the chosen display string, or an empty string when nothing was
            ' picked.
            _newPartner.language = cbLang.Text
            _newPartner.PartnerTitle_str = cb_titlelist.Text

            PartnersSaveDB.SavePartner(_newPartner)
            Me.Close()
        Else
            MainWindow.QCMsgBox("Name is empty - not saved", MainWindow.LogTypes.LogTypWarning)
        End If
    End Sub



    Private _title_list As New System.Collections.ObjectModel.ObservableCollection(Of String)
    Private Sub fillCombo()


        For Each actTitle As String In _title_list
            cb_titlelist.Items.Add(actTitle)
        Next
        Dim lang As List(Of IdNameItem) = clsLanguage.GetQueryLanguages(clsLanguage.LanguageMode.D)
        For Each actLang As IdNameItem In lang
            cbLang.Items.Add(actLang.Name)
        Next

    End Sub

    Private Sub cb_titlelist_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_titlelist.SelectionChanged

    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
