' Dialog for picking one questionnaire header to add, hiding those whose GUIDs the caller put in
' SelectedBefore. It loads all headers on Loaded, and on insert records the chosen header's GUID
' in SelectedQM and closes. The caller reads SelectedQM afterwards; if the window was closed
' without a choice, it still holds its previous value, an empty GUID unless it was set.
Imports MahApps.Metro.Controls
Imports MahApps.Metro


Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Partial Public Class insertQuestionList
    Inherits MetroWindow

#Region "Login related responses"
    Private selectedlanguage As Object = LocalSettings.LANGUAGE
    Private _selectedQM As New Guid
    Private _selectedBefore As New ArrayList
    Public Sub New()
        InitializeComponent()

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
    ''' <summary>
    ''' This must be set before the window loads, since fillCombo reads it only once, during Loaded.
    ''' </summary>
    Public Property SelectedBefore As System.Collections.ArrayList
        Get
            Return _selectedBefore
        End Get
        Set(value As System.Collections.ArrayList)
            _selectedBefore = value
        End Set
    End Property
    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        TranslateForm()
        fillCombo()

    End Sub

    Private Sub btn_insert_Click(sender As Object, e As RoutedEventArgs) Handles btn_insert.Click
        Dim selectedQL As QuestionnaireModel = cb_questionlist.SelectedItem
        If selectedQL Is Nothing Then Return
        _selectedQM = selectedQL.QQGUID
        Me.Close()

    End Sub
    Private Sub fillCombo()
        Dim qlhReader As ADODB.Recordset
        ' Unlike the survey dialog, this loads headers of every ql_type; column 0 must be a GUID
        ' string.
        qlhReader = DBLayer.execute_Query("SELECT  [tbl_questlistheader].[qlID], [tbl_questlistheader].[qq_description], [tbl_questlistheader].[qq_Company], [tbl_questlistheader].[ql_type] FROM tbl_questlistheader ORDER BY [qq_description];")

        Dim query_entry As velrifen.QuestionnaireModel
        While Not qlhReader.EOF
            Try
                query_entry = New velrifen.QuestionnaireModel
                query_entry.QQGUID = Guid.Parse(qlhReader.Fields(0).Value)
                query_entry.Description = qlhReader.Fields(1).Value
                query_entry.QQCompany = qlhReader.Fields(2).Value
                If Not checkAlreadySelected(query_entry.QQGUID) Then Me.cb_questionlist.Items.Add(query_entry)
                qlhReader.MoveNext()
            Catch ex As Exception
                qlhReader.MoveNext()
            End Try

        End While
        qlhReader.Close()


    End Sub
    ''' <summary>
    ''' This is a linear scan of SelectedBefore comparing each element as a Guid; it returns true on
    ''' the first match and false for an empty list.
    ''' </summary>
    Private Function checkAlreadySelected(qqGuid As Guid) As Boolean
        For Each selectedGuid As Guid In Me.SelectedBefore
            If qqGuid = selectedGuid Then
                Return True
            End If
        Next
        Return False

    End Function
#End Region

End Class
