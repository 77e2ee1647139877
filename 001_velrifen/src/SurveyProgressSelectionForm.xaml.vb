' Shows a window listing survey progress statuses, each coloured by its status text, and
' preselects the entry that matches a given value. Save copies the selected status into
' SelectedProgress and closes the window, so callers read that property afterwards. It stays
' Nothing if the window closes any other way.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports MahApps.Metro.Controls

Public Class SurveyProgressSelectionForm
    Inherits MetroWindow

    Private _selectedProgress As String
    Public ReadOnly Property SelectedProgress() As String
        Get
            Return _selectedProgress
        End Get
    End Property


    Sub New(pPreselected As String, pSurveyProgressOptions As List(Of SurveyPartnerStatusModel))
        InitializeComponent()

        For i As Integer = 0 To pSurveyProgressOptions.Count - 1
            Dim itempart As New ListViewItem
            Dim status As String = pSurveyProgressOptions.Item(i).Status
            itempart.Content = status
            ' Upper-casing makes the colour match ignore case, so "passed" turns green; any status
            ' not listed shows black.
            Select Case status.ToUpper
                Case "RECEIVED"
                    itempart.Foreground = Brushes.GreenYellow
                Case "PASSED"
                    itempart.Foreground = Brushes.Green
                Case "FAILED"
                    itempart.Foreground = Brushes.Red
                Case Else
                    itempart.Foreground = Brushes.Black
            End Select
            ListView1.Items.Add(itempart)
        Next

        For i = 0 To ListView1.Items.Count - 1
            ' This comparison is case-sensitive. Only the first exact match is selected, and if
            ' nothing matches, no item is selected.
            If CType(ListView1.Items(i), ListViewItem).Content = pPreselected Then
                ListView1.SelectedIndex = i
                ListView1.Focus()
                Exit For
            End If
        Next

    End Sub


    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        If ListView1.SelectedIndex > -1 Then
            ' This is the only place SelectedProgress gets a value.
            _selectedProgress = CType(ListView1.SelectedItem, ListViewItem).Content
            Me.Close()
        Else
            MainWindow.QCMsgBox("Please select a survey progress.")
        End If
    End Sub


End Class
