' Dialog window that offers the partners not yet linked to the survey given by CurrentSID, along
' with a status and a comment. The user's choice is held in fields read through the public
' properties. Loading fills both combos, then shows SurveyText and the preset status and comment.
' Confirming with a partner selected copies the partner id, status and comment into those fields
' and closes the window. This window writes nothing to the database itself.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports GalaSoft.MvvmLight.Messaging
Imports velrifen.ws
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Interaktionslogik für PartnersList.xaml
''' </summary>
Partial Public Class PartnersList
    Inherits MahApps.Metro.Controls.MetroWindow

    Dim selectedlanguage = LocalSettings.LANGUAGE

    Private _selectedPID As String = Nothing
    ''' <summary>
    ''' Computed at construction, so the default comment records when the window was created.
    ''' </summary>
    Private _comment As String = "created " & Now()
    Private _status As String = "CREATED"
    Private _currSID As String = Nothing
    Private _SurveyText As String = Nothing


    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        Dim titleBar = CType(Me.GetTemplateChild("PART_TitleBar"), UIElement)
        ' The template part may be missing, so the white background is applied only when it exists
        ' and the title bar is shown.
        If (ShowTitleBar And (titleBar IsNot Nothing)) Then
            titleBar.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub

    Private Sub TranslateForm()
        selectedlanguage = LocalSettings.LANGUAGE


    End Sub

    Public Property SurveyText As String
        Get
            Return Me._SurveyText
        End Get
        Set(value As String)
            Me._SurveyText = value
        End Set
    End Property

    Public Property Comment As String
        Get
            Return Me._comment
        End Get
        Set(value As String)
            Me._comment = value
        End Set
    End Property

    Public Property status As String
        Get
            Return Me._status
        End Get
        Set(value As String)
            Me._status = value
        End Set
    End Property

    Public Property CurrentSID As String
        Get
            Return Me._currSID
        End Get
        Set(value As String)
            Me._currSID = value
        End Set
    End Property


    Public Property SelectedPID As String
        Get
            Return Me._selectedPID
        End Get
        Set(value As String)
            Me._selectedPID = value
        End Set
    End Property

    Private Sub MetroWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        TranslateForm()
        ' The combos are filled before the status text is set, so the status items already exist.
        fillCombos()
        txtSurveyName.Text = _SurveyText
        cb_status.Text = _status
        txt_comment.Text = _comment
    End Sub

    Private Sub btn_insert_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btn_insert.Click
        ' Without a partner, the message is shown and the window stays open.
        If IsNothing(cb_partnerslist.SelectedItem) Then
            MainWindow.QCMsgBox("Select a Partner", MainWindow.LogTypes.LogTypInformation)
        Else
            Dim p As PartnersModel = CType(cb_partnerslist.SelectedItem, PartnersModel)
            Try
                Me._selectedPID = p.PartnerId
                Me._comment = txt_comment.Text
                ' With no status selected, the cast returns Nothing and reading Status throws, so
                ' all three results are blanked to empty strings before the window closes.
                Me._status = CType(cb_status.SelectedItem, SurveyPartnerStatusModel).Status
            Catch ex As Exception
                Me._selectedPID = ""
                Me._comment = ""
                Me._status = ""
            End Try
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' CurrentSID must be set before loading, since only partners not linked to that survey are
    ''' listed.
    ''' </summary>
    Private Sub fillCombos()
        'insert all Partners to the Combobox
        Dim plist As ObservableCollection(Of PartnersModel) = PartnersSaveDB.loadPartner_not_belong_to_sid(Me.CurrentSID)

        For Each partner As PartnersModel In plist
            Me.cb_partnerslist.Items.Add(partner)
        Next


        'insert all Status possible
        Dim stlist As ObservableCollection(Of SurveyPartnerStatusModel) = PartnersSurveysSaveDB.loadStatusList()


        For Each Status As SurveyPartnerStatusModel In stlist
            Me.cb_status.Items.Add(Status)
        Next
    End Sub

    Private Sub cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Closing here leaves the fields at their preset values; for example, SelectedPID stays
        ' Nothing unless it was set beforehand.
        Me.Close()
    End Sub


End Class
