' Dialog that lets the user pick one answer header for a survey and passes its AID back to the
' caller. The caller must set qqID, Partner and SurveyText before showing the window, because the
' Loaded handler reads them once to fill the combo box and the two text fields. Pressing insert
' stores the chosen header's AID in SelectedAID and closes the window. Closing any other way
' leaves SelectedAID unchanged, so Nothing means no choice was made, while an empty string means
' insert was pressed without a usable selection.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media


Class AnswersList
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' This is read again from LocalSettings when the window loads, so the value here only matters
    ''' until then.
    ''' </summary>
    Private selectedlanguage As Object = LocalSettings.LANGUAGE

    Private _selectedAID As String = Nothing
    ''' <summary>
    ''' Returns the selected AID through the form
    ''' </summary>
    ''' <returns>Returns the selected AID</returns>
    ''' <remarks></remarks>
    Public Property SelectedAID() As String
        Get
            Return _selectedAID
        End Get
        Set(ByVal value As String)
            _selectedAID = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the window loads, because fillCombos passes it to
    ''' AnswerHeader.loadAnswers to decide which headers are listed.
    ''' </summary>
    Private _qqID As String = Nothing
    ''' <summary>
    ''' Returns the selected QQID through the form
    ''' </summary>
    ''' <returns>Returns the selected QQID</returns>
    ''' <remarks></remarks>
    Public Property qqID() As String
        Get
            Return _qqID
        End Get
        Set(ByVal value As String)
            _qqID = value
        End Set
    End Property

    Private _Partner As String = Nothing
    ''' <summary>
    ''' Returns the Partner
    ''' </summary>
    ''' <returns>Returns the Partner</returns>
    ''' <remarks></remarks>
    Public Property Partner() As String
        Get
            Return _Partner
        End Get
        Set(ByVal value As String)
            _Partner = value
        End Set
    End Property

    Private _SurveyText As String = Nothing
    ''' <summary>
    ''' Returns the Survey Name
    ''' </summary>
    ''' <returns>Returns the Survey name</returns>
    ''' <remarks></remarks>
    Public Property SurveyText() As String
        Get
            Return _SurveyText
        End Get
        Set(ByVal value As String)
            _SurveyText = value
        End Set
    End Property
    Private Sub MetroWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        TranslateForm()
        fillCombos()

        txtSurveyName.Text = _SurveyText
        txPartner.Text = _Partner


    End Sub

    Private Sub btn_insert_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btn_insert.Click

        Try
            Dim selectedHeader As AnswerHeader = CType(cb_answerslist.SelectedItem, AnswerHeader)
            ' With nothing selected, SelectedItem is Nothing and reading AID throws, so the Catch
            ' turns that case into an empty SelectedAID.
            _selectedAID = selectedHeader.AID
        Catch ex As Exception
            _selectedAID = ""
        End Try

        Close()

    End Sub

    Private Sub fillCombos()

        Dim oColAnswersHeaders As Collections.ObjectModel.ObservableCollection(Of AnswerHeader) = AnswerHeader.loadAnswers(_qqID)

        For Each responseheader As AnswerHeader In oColAnswersHeaders
            cb_answerslist.Items.Add(responseheader)
        Next

        ' Preselects the first header, so pressing insert without touching the combo box returns
        ' that header's AID.
        cb_answerslist.SelectedIndex = 0
    End Sub

    Private Sub cancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.Close()
    End Sub


    Private Sub TranslateForm()
        selectedlanguage = LocalSettings.LANGUAGE
    End Sub
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Dim element As UIElement = Me.GetTemplateChild("PART_TitleBar")
        ' Paints the title bar white, but only when it is shown and the template actually contains
        ' a PART_TitleBar element.
        If Me.ShowTitleBar And element Is Nothing = False Then
            element.SetValue(Panel.BackgroundProperty, New SolidColorBrush(Colors.White))
        End If
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub cb_answerslist_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles cb_answerslist.SelectionChanged

        Dim selectedHeader As AnswerHeader = CType(cb_answerslist.SelectedItem, AnswerHeader)

    End Sub

End Class
