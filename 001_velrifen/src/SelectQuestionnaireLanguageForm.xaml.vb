' Lets the user pick a questionnaire language and exposes the choice as newLanguage, an upper-case
' code for the caller to read after the window closes. When the database is enabled, the list
' holds the active iso codes from tbl_langlist and preselects the one matching
' MainWindow.QMLanguage. Otherwise it holds four fixed codes with nothing preselected. Changing
' the selection shows that language's flag on Canvas1. Saving by button or Enter stores the code
' and closes the window.
Imports System.Windows

Public Class SelectQuestionnaireLanguageForm

    Private selectedlanguage
    Private _newLanguage As String
    Private _length As Integer = 0

    Public ReadOnly Property newLanguage As String
        Get
            Return _newLanguage
        End Get

    End Property

    Private Sub TranslateForm()

        selectedlanguage = LocalSettings.LANGUAGE

    End Sub

    Private Sub MetroWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        TranslateForm()
        If LocalSettings.enableDB = True Then
            Dim record As ADODB.Recordset
            record = DBLayer.execute_Query("SELECT isocode FROM tbl_langlist WHERE active_data = true")
            ' Each row adds exactly one item, so the loop counter i equals that row's item index
            ' and can be used directly as SelectedIndex.
            If record.RecordCount > 0 Then
                record.MoveFirst()
                For i As Integer = 0 To record.RecordCount - 1 Step 1
                    Dim isoCode As String = record.Fields("isocode").Value.ToString.ToUpper
                    ListView1.Items.Add(isoCode)
                    If isoCode.ToUpper = MainWindow.QMLanguage.ToUpper Then
                        ListView1.SelectedIndex = i
                    End If
                    record.MoveNext()
                Next
            End If
        Else
            ListView1.Items.Add("DE")
            ListView1.Items.Add("EN")
            ListView1.Items.Add("ES")
            ListView1.Items.Add("FR")
        End If
        ListView1.Focus()
    End Sub

    Private Sub ButtonSave_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSave.Click
        Try
            ' With nothing selected, SelectedItem is Nothing and ToString throws, so the catch
            ' shows a message, closes, and leaves newLanguage unchanged.
            _newLanguage = ListView1.SelectedItem.ToString.ToUpper
            Me.Close()
        Catch ex As Exception
            MsgBox("An error occurred while selecting the questionnaire language.")
            Me.Close()
        End Try

    End Sub

    Private Sub ListView1_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles ListView1.KeyUp

        If e.Key = Input.Key.Enter Then
            ' Enter reuses the save handler, which ignores its arguments, so Nothing is passed for
            ' both.
            ButtonSave_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub ListView1_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles ListView1.SelectionChanged
        ' SelectionChanged also fires when the selection is cleared, and there is no item to take
        ' a flag for then.
        If ListView1.SelectedItem Is Nothing Then Return
        Canvas1.Background = MainWindow.GetLanguageFlag(ListView1.SelectedItem.ToString)
    End Sub

End Class
