' Dialog for starting a survey: it lists questionnaire headers of type QQ, lets the user pick one
' and edit the survey text, then fills the SurveyModel passed in with the questionnaire's id, a
' fresh GUID, the text, the description and a starting status. It does not save anything itself;
' the caller reads the model and SelectedQM after the window closes. Closing via Button1 or
' without a selection leaves those fields as they were.
Imports MahApps.Metro.Controls
Imports MahApps.Metro

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Partial Public Class CreateSurvey
    Inherits MetroWindow

    Private _newSurvey As SurveyModel
    Private selectedlanguage As Object = LocalSettings.LANGUAGE
    Private _selectedQM As New Guid

#Region "Login related responses"
    Public Sub New(newSurvey As SurveyModel)
        InitializeComponent()
        Me._newSurvey = newSurvey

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

#End Region


#Region "Window related responses"
    Public Property SelectedQM As System.Guid
        Get
            Return _selectedQM
        End Get
        Set(value As System.Guid)
            _selectedQM = value
        End Set
    End Property

    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        TranslateForm()
        fillCombo()
        ' Any text already on the model is shown first; picking a questionnaire later overwrites
        ' it.
        txtText.Text = _newSurvey.SurveyText
    End Sub

    Private Sub btn_insert_Click(sender As Object, e As RoutedEventArgs) Handles btn_insert.Click
        Dim selectedQL As QuestionnaireModel = cb_questionlist.SelectedItem
        ' Without a chosen questionnaire the click does nothing and the window stays open.
        If selectedQL Is Nothing Then Return
        _selectedQM = selectedQL.QQGUID
        ' The questionnaire's GUID is stored as text in SurveySQLId.
        _newSurvey.SurveySQLId = _selectedQM.ToString
        _newSurvey.SurveyGUID = Guid.NewGuid ' a new survey gets its id here, so Add new can save it
        _newSurvey.SurveyText = txtText.Text
        _newSurvey.SurveyQQdescription = selectedQL.Description
        ' If the status list is empty, FirstOrDefault yields Nothing and the null-conditional
        ' leaves SurveyStatus as Nothing.
        _newSurvey.SurveyStatus = SurveySaveDB.loadStatusList().FirstOrDefault()?.Status ' a new survey starts in the first status
        Me.Close()

    End Sub
    Private Sub fillCombo()
        Dim qlhReader As ADODB.Recordset
        ' Only headers with ql_type 'QQ' are loaded, sorted by description; column 0 must hold a
        ' GUID string, column 1 the description and column 2 the company.
        qlhReader = DBLayer.execute_Query("SELECT  [tbl_questlistheader].[qlID], [tbl_questlistheader].[qq_description], [tbl_questlistheader].[qq_Company], [tbl_questlistheader].[ql_type] FROM tbl_questlistheader where ql_type = 'QQ' ORDER BY [qq_description] ;")
        If IsNothing(qlhReader) Then
            Exit Sub
        Else

            Dim query_entry As velrifen.QuestionnaireModel

            While Not qlhReader.EOF
                Try
                    query_entry = New velrifen.QuestionnaireModel
                    query_entry.QQGUID = Guid.Parse(qlhReader.Fields(0).Value)
                    query_entry.Description = qlhReader.Fields(1).Value
                    query_entry.QQCompany = qlhReader.Fields(2).Value
                    If MainWindow.Nz(query_entry.Description, "") <> "" Then
                        Me.cb_questionlist.Items.Add(query_entry)
                    End If
                    qlhReader.MoveNext()
                Catch ex As Exception
                    MainWindow.QCMsgBox(ex.Message, MainWindow.LogTypes.LogTypWarning)
                    qlhReader.MoveNext()
                End Try
            End While
            qlhReader.Close()

        End If

    End Sub

    Private Sub cb_questionlist_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cb_questionlist.SelectionChanged
        ' This proposes a default text from the selected item's ToString plus the current year, so
        ' an item showing "Feedback" gives "Feedback", a space and the year.
        txtText.Text = cb_questionlist.SelectedItem.ToString & " " & Now.Year
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.Close()
    End Sub
#End Region

End Class
