' Dialog window that lets the user pick a survey not yet linked to a partner, along with a status
' and a comment. The choice is kept in fields that the public properties expose. PartnerName and
' CurrentPID, set before the window loads, decide which partner is shown and which surveys are
' offered. On load, both combos are filled before the preset status and comment are displayed.
' Confirming may lower the picked survey's own status to the chosen one and save the survey, then
' closes the window. Any failure first blanks the result fields.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports GalaSoft.MvvmLight.Messaging
Imports velrifen.ws
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Interaktionslogik für PartnerSurvey.xaml
''' </summary>
Partial Public Class PartnerSurvey
    Inherits MahApps.Metro.Controls.MetroWindow

    Dim selectedlanguage = LocalSettings.LANGUAGE

    Private _selectedSID As String = Nothing
    Private _sname As String = Nothing
    ''' <summary>
    ''' Evaluated once when the window is constructed, so the default comment carries the creation
    ''' time, not the time of confirming.
    ''' </summary>
    Private _comment As String = "created " & Now()
    Private _status As String = "CREATED"
    Private _currPID As String = Nothing
    Private _PartnerName As String = Nothing


    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' The template part may be absent, so the white background is applied only when it exists
        ' and the title bar is shown.
        Dim titleBar = CType(Me.GetTemplateChild("PART_TitleBar"), UIElement)
        If (ShowTitleBar And (titleBar IsNot Nothing)) Then
            titleBar.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub

    Private Sub TranslateForm()
        selectedlanguage = LocalSettings.LANGUAGE


    End Sub

    Public Property PartnerName As String
        Get
            Return _PartnerName
        End Get
        Set(value As String)
            _PartnerName = value
        End Set
    End Property


    Public ReadOnly Property SurveyName As String
        Get
            Return Me._sname
        End Get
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

    Public Property CurrentPID As String
        Get
            Return Me._currPID
        End Get
        Set(value As String)
            Me._currPID = value
        End Set
    End Property


    Public Property SelectedSID As String
        Get
            Return Me._selectedSID
        End Get
        Set(value As String)
            Me._selectedSID = value
        End Set
    End Property

    Private Sub MetroWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        TranslateForm()
        ' The combos are filled before cb_status.Text is set below, so the status items already
        ' exist when the preset status text is applied.
        fillCombos()
        ' Without a PartnerName the dialog applies to all active partners: the name box is hidden
        ' and the label is enlarged to hold the message.
        If IsNothing(_PartnerName) Then
            txtPartnerName.Visibility = Visibility.Hidden
            lblPartner.Content = "All active partners are selected"
            lblPartner.Width = 500
            lblPartner.Height = 30
        Else
            txtPartnerName.Text = _PartnerName
        End If
        cb_status.Text = _status
        txt_comment.Text = _comment
    End Sub

    Private Sub btn_insert_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btn_insert.Click
        Dim state As String
        Dim s_idx As Integer
        Dim t_idx As Integer
        Dim bs As Boolean
        Dim bt As Boolean
        Try
            'get Selected Survey
            If IsNothing(cb_surveylist.SelectedItem) Then
                MainWindow.QCMsgBox("Select a Survey", MainWindow.LogTypes.LogTypInformation)
                Return
            End If

            Dim s As SurveyModel = CType(cb_surveylist.SelectedItem, SurveyModel)
            Me._selectedSID = s.SurveyId
            Me._sname = s.SurveyText
            Me._comment = txt_comment.Text
            ' If no status is selected, the cast yields Nothing and reading Status throws, which
            ' lands in the Catch below.
            Me._status = CType(cb_status.SelectedItem, SurveyPartnerStatusModel).Status
            ' check if status of Survey is smaller -> not possible to change partnersurvey status to a higher value
            bs = False
            bt = False
            For j As Integer = 0 To s.SurveysStatusList.Count - 1
                state = CType(s.SurveysStatusList(j), DictionaryEntry).Key.ToUpper
                If state = s.SurveyStatus.ToUpper Then
                    s_idx = j
                    bs = True
                End If
                If state = _status.ToUpper Then
                    t_idx = j
                    bt = True
                End If
                If bs And bt Then
                    Exit For
                End If
            Next

            ' The survey is saved only when the picked status exists and lies earlier in the list;
            ' for example, a survey status at index 3 and a pick at index 1 gives 3 > 1, so the
            ' status is lowered and saved. If the survey's own status is missing, s_idx stays 0
            ' and nothing is saved.
            If bt AndAlso s_idx > t_idx Then
                s.SurveyStatus = _status
                SurveyDBDataParser.SurveyToDB(s)
            End If

        Catch ex As Exception
            'probably no READED selected or no Survey selected
            MainWindow.QCMsgBox(ex, True)
            ' Results are blanked to empty strings, and the window still closes below.
            Me._selectedSID = ""
            Me._comment = ""
            Me._status = ""
        End Try
        ' Reached after both a successful insert and a caught failure.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only surveys not yet linked to _currPID are offered, so CurrentPID must be set before the
    ''' window loads.
    ''' </summary>
    Private Sub fillCombos()
        'insert all Surveys to the Combobox
        Dim slist As ObservableCollection(Of SurveyModel) = SurveyDBDataParser.loadSurvey_not_belong_to_pid(Me._currPID)


        For Each Survey As SurveyModel In slist
            Me.cb_surveylist.Items.Add(Survey)
        Next


        'insert all Status possible
        Dim stlist As ObservableCollection(Of SurveyPartnerStatusModel) = PartnersSurveysSaveDB.loadStatusList()

        For Each Status As SurveyPartnerStatusModel In stlist
            Me.cb_status.Items.Add(Status)
        Next
    End Sub

    Private Sub cancel_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Closing here leaves the fields at their preset values; for example, SelectedSID stays
        ' Nothing unless it was set beforehand.
        Me.Close()
    End Sub


End Class
