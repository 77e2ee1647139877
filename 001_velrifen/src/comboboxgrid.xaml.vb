' A window that lets the user pick one FileName entry from a list, narrowing it by a name
' substring and by type checkboxes. The list is supplied through ItemSrc. When the window loads,
' it translates its labels and fills the grid according to which boxes are checked. Text changes
' and checkbox clicks both go through applyTextSearch, which filters by name and then hands the
' result to makeFilterByType. makeFilterByType builds a fresh list for dataGrid1. Choosing an
' entry sets command to 1 and hides the window; cancelling hides it and leaves command unchanged.
Imports System.Collections.Generic
Imports MahApps.Metro.Controls
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

Public Class comboboxgrid
    Inherits MahApps.Metro.Controls.MetroWindow

    ''' <summary>
    ''' Read from LocalSettings in New and again in TranslateForm; every placeholder comparison uses
    ''' it so the translated placeholder text matches.
    ''' </summary>
    Dim selectedlanguage

    ''' <summary>
    ''' Unfiltered source list; filtering never modifies it and only builds new lists for the grid.
    ''' </summary>
    Dim lst As List(Of FileName)
    ''' <summary>
    ''' Starts at 0 in New and becomes 1 when the user picks an entry by button or double-click.
    ''' </summary>
    Public command

    ''' <summary>
    ''' Replacing the list after the window has loaded does not refresh the grid; the new list
    ''' appears on the next text change or checkbox click.
    ''' </summary>
    Public Property ItemSrc() As List(Of FileName)
        Get
            Return Me.lst
        End Get
        Set(ByVal value As List(Of FileName))
            Me.lst = value
        End Set
    End Property

    Public Sub New()
        ' Required to initialize variables
        selectedlanguage = LocalSettings.LANGUAGE
        lst = New List(Of FileName)
        command = 0
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' When the box shows the placeholder, it is treated as no filter, so every item passes the
    ''' name step.
    ''' </summary>
    Private Sub txtFilter_TextChanged(sender As Object, e As TextChangedEventArgs)
        If txtFilter.Text = TranslateHelper.Translate(TranslationConstants.TYPE_FILTER, selectedlanguage, "type to filter . . .") Then
            applyTextSearch("")
            Exit Sub
        End If
        Dim txtbox As TextBox = DirectCast(sender, TextBox)
        Dim searchTerm As String = txtbox.Text

        applyTextSearch(searchTerm)
    End Sub

    Private Sub applyTextSearch(ByVal text As String)

        ' Checkbox clicks pass txtFilter.Text, which may still hold the placeholder. Text equal to the
        ' placeholder matches everything.
        If text = TranslateHelper.Translate(TranslationConstants.TYPE_FILTER, selectedlanguage, "type to filter . . .") Then
            text = ""
        End If
        If text <> "" Then
            Dim searchlist = New List(Of FileName)
            For Each item In lst
                ' Contains is a case-sensitive ordinal match, so the filter "survey" does not
                ' match the name "Survey".
                If item.Name.Contains(text) Then
                    searchlist.Add(item)
                End If
            Next
            makeFilterByType(searchlist)
        Else
            makeFilterByType(lst)
        End If
    End Sub

    ''' <summary>
    ''' Keeps only items whose Type belongs to a checked box, preserving input order; with no box
    ''' checked the grid ends up empty. Each type string belongs to one box, so an item is added at
    ''' most once.
    ''' </summary>
    Private Sub makeFilterByType(ByVal items As List(Of FileName))
        Try
            If items Is Nothing Then Exit Sub
            ' Returns without change when the grid has not been created yet.
            If Me.dataGrid1 Is Nothing Then Exit Sub

            Dim filtered = New List(Of FileName)
            For Each item In items

                If cb_qq.IsChecked Then
                    If item.Type = "File QQ" Then
                        filtered.Add(item)
                    End If
                End If

                If cb_qqa.IsChecked Then
                    If item.Type = "File QQA" Then
                        filtered.Add(item)
                    End If
                End If

                If cb_qqdb.IsChecked Then
                    ' Both "DB QQ" and the starred "DB QQ*" count as questionnaire database
                    ' entries.
                    If item.Type = "DB QQ" Then
                        filtered.Add(item)
                    ElseIf item.Type = "DB QQ*" Then
                        filtered.Add(item)
                    End If
                End If

                If cb_qqadb.IsChecked Then
                    If item.Type = "DB QQA" Then
                        filtered.Add(item)
                    End If
                End If

            Next
            ' A new list is assigned each time, so the grid shows a snapshot rather than tracking
            ' lst.
            Me.dataGrid1.ItemsSource = filtered

        Catch ex As Exception
            ' On any exception the message is shown and the grid keeps its previous source.
            MsgBox("makeFilterByType " & ex.Message)
        End Try

    End Sub

    Private Sub TranslateForm()
        selectedlanguage = LocalSettings.LANGUAGE

        cb_qqdb.Content = TranslateHelper.Translate(TranslationConstants.QUESTIONNAIRE_TEXT, selectedlanguage, "Questionnaires")
        cb_qq.Content = TranslateHelper.Translate(TranslationConstants.QQ_FILES, selectedlanguage, "QQ files")
        cb_qqadb.Content = TranslateHelper.Translate(TranslationConstants.ANSWERS, selectedlanguage, "Answers")
        cb_qqa.Content = TranslateHelper.Translate(TranslationConstants.QQA_FILES, selectedlanguage, "QQA answer files")
        btn_choose.Content = TranslateHelper.Translate(TranslationConstants.CHOOSE, selectedlanguage, "choose")
        btn_close.Content = TranslateHelper.Translate(TranslationConstants.CANCEL, selectedlanguage, "cancel")

        'special cases:
        txtFilter.Text = TranslateHelper.Translate(TranslationConstants.TYPE_FILTER, selectedlanguage, "type to filter . . .")
        Label2.Content = TranslateHelper.Translate(TranslationConstants.TYPE_TEXT, selectedlanguage, "Type:")
        'DataGrid translations
        Me.dataGrid1.Columns(0).Header = TranslateHelper.Translate(TranslationConstants.TYPE_TEXT)
        Me.dataGrid1.Columns(1).Header = TranslateHelper.Translate(TranslationConstants.NAME) & ":"
        Me.dataGrid1.Columns(2).Header = TranslateHelper.Translate(TranslationConstants.TEXT_DATE) & ":"

    End Sub

    ''' <summary>
    ''' Translation runs first so the placeholder is in place; the grid is then filled from lst by
    ''' checkbox state alone, with no name filter.
    ''' </summary>
    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        TranslateForm()

        makeFilterByType(lst)
    End Sub

    ''' <summary>
    ''' Choose is enabled only while a row is selected.
    ''' </summary>
    Private Sub dataGrid1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If dataGrid1.SelectedItem IsNot Nothing Then
            btn_choose.IsEnabled = True
        Else
            btn_choose.IsEnabled = False
        End If
    End Sub

    Private Sub txtFilter_TextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles txtFilter.TextInput
    End Sub

    ''' <summary>
    ''' Clears the placeholder on focus so typing starts from empty; a filter the user typed is left
    ''' alone.
    ''' </summary>
    Private Sub txtFilter_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtFilter.GotFocus
        If txtFilter.Text = TranslateHelper.Translate(TranslationConstants.TYPE_FILTER, selectedlanguage, "type to filter . . .") Then
            txtFilter.Text = ""
            txtFilter.Foreground = Brushes.Black
        End If
    End Sub

    Private Sub btn_close_Click(sender As Object, e As RoutedEventArgs) Handles btn_close.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' A double-click while no row is selected does nothing.
    ''' </summary>
    Private Sub dataGrid1_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles dataGrid1.MouseDoubleClick
        If Me.dataGrid1.SelectedItem IsNot Nothing Then
            command = 1
            Me.Hide()
        End If
    End Sub

    Private Sub dataGrid1_LostFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    ''' <summary>
    ''' There is no selection check here; the button is enabled only while a row is selected, as set
    ''' in SelectionChanged.
    ''' </summary>
    Private Sub btn_choose_Click(sender As Object, e As RoutedEventArgs)
        command = 1
        Me.Hide()
    End Sub

    Private Sub cb_qq_Checked(sender As Object, e As RoutedEventArgs) Handles cb_qq.Checked
    End Sub

    Private Sub cb_qqa_Checked(sender As Object, e As RoutedEventArgs) Handles cb_qqa.Checked

    End Sub

    Private Sub cb_qqdb_Checked(sender As Object, e As RoutedEventArgs) Handles cb_qqdb.Checked

    End Sub

    Private Sub cb_qqadb_Checked(sender As Object, e As RoutedEventArgs) Handles cb_qqadb.Checked

    End Sub

    ''' <summary>
    ''' Each checkbox click reruns the name and type filters with the current text, which may still
    ''' be the placeholder; applyTextSearch treats that as empty.
    ''' </summary>
    Private Sub cb_qq_Click(sender As Object, e As RoutedEventArgs) Handles cb_qq.Click
        applyTextSearch(Me.txtFilter.Text)
    End Sub

    Private Sub cb_qqa_Click(sender As Object, e As RoutedEventArgs) Handles cb_qqa.Click
        applyTextSearch(Me.txtFilter.Text)
    End Sub

    Private Sub cb_qqdb_Click(sender As Object, e As RoutedEventArgs) Handles cb_qqdb.Click
        applyTextSearch(Me.txtFilter.Text)
    End Sub

    Private Sub cb_qqadb_Click(sender As Object, e As RoutedEventArgs) Handles cb_qqadb.Click
        applyTextSearch(Me.txtFilter.Text)
    End Sub
End Class
