''' <summary>
''' Asks whether a change to a question's text, which assigns a new internal ID, should go ahead,
''' and can remember the answer for later calls in the same process. Both buttons store the checkbox
''' state and their answer in shared fields. Once the checkbox has been ticked, ShowDialogWindow
''' returns the stored answer without showing a window.
''' </summary>
Public Class MessageBoxWithCheckbox

    Private lang As Integer
    Sub New(ByVal lang As Integer)
        Me.lang = lang
        ' This call is required by the designer.
        InitializeComponent()

        Me.Title = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_TITLE, lang, "Question")

        ' Add any initialization after the InitializeComponent() call.
        lblTextLine1.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_TEXT_LINE_ONE, lang, "Changing the question text will assign a new internal ID.")
        lblTextLine2.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_TEXT_LINE_TWO, lang, "Continue to change?")
        CheckBox1.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_CHK_REMEMBER_CHOICE, lang, "Remember my choice and don't ask me again")

        Button1.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_YES, lang, "Yes")
        Button2.Content = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, lang, "No")

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button1.Click
        MemorizeAnswer = CheckBox1.IsChecked
        MemorizedAnswer = True

        DialogResult = True
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Button2.Click
        MemorizeAnswer = CheckBox1.IsChecked
        MemorizedAnswer = False

        DialogResult = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shared by all instances, so one ticked checkbox suppresses the dialog for every later call.
    ''' </summary>
    Private Shared MemorizeAnswer As Boolean = False
    Private Shared MemorizedAnswer As Boolean = False

    Public Shared Function ShowDialogWindow(ByVal lang As Integer) As Boolean
        If MemorizeAnswer = True Then
            Return MemorizedAnswer
        Else
            Dim dlg = New MessageBoxWithCheckbox(lang)
            ' Closing the window without a button leaves DialogResult unset, which counts as No,
            ' and stores nothing, so the next call asks again.
            If dlg.ShowDialog Then
                Return True
            Else
                Return False
            End If
        End If

    End Function
End Class
