Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports velrifen.QuestionModel

Public Class YesNoAnswer
    Inherits System.Windows.Controls.UserControl

    Public Shared textChanged As Boolean = False
    Public Shared m As MainWindow

    ''' <summary>
    ''' Der Wert, bevor er geändert wurde (wird als TBox.text eingefügt, wenn neu eingegebener Wert falsch ist)
    ''' </summary>
    ''' <remarks></remarks>
    Private Property previousText As String ' Das ist nötig, weil sonst endlos schleife entsteht, da er ja nach txtchanged immer auf leer setzt und dann wieder gesetzt wird -> endless

    ''' <summary>
    ''' Dieses Flag verhindert, dass im inneren von textchanged alles nochmals aufgerufen wird, wenn man die Textbox von innen verändert
    ''' </summary>
    ''' <remarks></remarks>
    Private textChangedEventEnabled As Boolean = True

    ''' <summary>
    ''' Wird bei jeder Fragenwechsel gecallt
    ''' </summary>
    ''' 
    Private Sub mainStackPanel_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles mainStackPanel.DataContextChanged
        If TypeOf e.OldValue Is QuestionModel Then
            RemoveHandler DirectCast(e.OldValue, QuestionModel).PropertyChanged, AddressOf qm_PropertyChanged
        End If
        If TypeOf e.NewValue Is QuestionModel Then
            Dim qm As QuestionModel = DirectCast(e.NewValue, QuestionModel)
            If Not qm Is Nothing Then
                AddHandler qm.PropertyChanged, AddressOf qm_PropertyChanged
                UpdateUI(qm)
            End If
        End If

    End Sub
    'Neue Version
    ''' <summary>
    ''' Wird bei jeder Änderung der Antwort gecallt 
    ''' </summary>
    Private Sub qm_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' The handlers below clear this flag while they write AnswerText, so the PropertyChanged
        ' caused by their own write does not rebuild the controls that are still raising the
        ' event.
        If textChangedEventEnabled = True Then
            Dim qm As QuestionModel = DirectCast(Me.mainStackPanel.DataContext, QuestionModel)
            If Not qm Is Nothing Then

                UpdateUI(qm)

            End If
        End If

    End Sub
 
    ''' <summary>
    ''' Generiert das UI (CheckBoxen etc.) anhand der Daten aus qm 
    ''' </summary>
    Private Sub UpdateUI(qm As QuestionModel)
        Dim allreadonly As Boolean = qm.isreadonly

        'Deprecation Guard
        If qm.BehaviourType = QuestionType.FlatTextNumaric Then
            ' The model itself is rewritten, so later renders and saves see the current type.
            qm.BehaviourType = QuestionType.FlatTextNumeric
        End If

        ' Every call builds new controls, so selection and caret in the old ones are not kept.
        mainStackPanel.Children.Clear() 'Deletes all children of this container (e.g. if new question is rendering)

        '1. Wieviel Antworten kann es geben?

        If qm.BehaviourType = QuestionType.SingleChoice Then
            For Each answer As AnswerModel In qm.Answers ' Quasi: Solange noch Antworten vorhanden sind

                Dim singlechoicebutton As New RadioButton With {
                    .Content = answer.AnswerText
                }
                With singlechoicebutton
                    .IsEnabled = Not allreadonly
                    .Tag = qm
                    AddHandler .Checked, AddressOf chkChecked
                    If answer.AnswerText = qm.AnswerText Then
                        ' Checked is already wired here, so restoring the selection runs
                        ' chkChecked during rendering and writes the same text back.
                        .IsChecked = True
                    End If
                    mainStackPanel.Children.Add(singlechoicebutton)
                End With
            Next
        ElseIf qm.BehaviourType = QuestionType.FlatText Then
            Dim textbox As New TextBox With {.IsReadOnly = allreadonly}
            AddHandler textbox.TextChanged, AddressOf txt_TextChanged
            textbox.Tag = qm
            ' TextChanged is already wired, so a non-empty stored answer runs txt_TextChanged once
            ' during rendering and sets the shared textChanged flag.
            textbox.Text = qm.AnswerText
            mainStackPanel.Children.Add(textbox)
        ElseIf qm.BehaviourType = QuestionType.FlatTextNumeric Then
            Dim textbox As New TextBox With {.IsReadOnly = allreadonly}
            AddHandler textbox.TextChanged, AddressOf numericTB_TextChanged
            textbox.Tag = qm
            ' The stored value passes through the numeric check; if it is negative or not a
            ' number, the last accepted text replaces it and is written back.
            textbox.Text = qm.AnswerText
            mainStackPanel.Children.Add(textbox)
        ElseIf qm.BehaviourType = QuestionType.YesNo Then
            ' The shared m must be assigned before any Yes/No question renders.
            Dim yestext As String = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_YES, m.GetLanguageQMstr, "Yes")
            Dim notext As String = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, m.GetLanguageQMstr, "No")

            Dim yescontrol As RadioButton = New RadioButton With {.Content = yestext}
            With yescontrol
                .Tag = qm
                .IsEnabled = Not allreadonly
                AddHandler .Checked, AddressOf chkChecked

                If Not qm.AnswerText = yestext Then
                Else
                    .IsChecked = True
                End If

                mainStackPanel.Children.Add(yescontrol)

            End With

            Dim nocontrol As RadioButton = New RadioButton With {.Content = notext}
            With nocontrol
                .Tag = qm
                .IsEnabled = Not allreadonly
                AddHandler .Checked, AddressOf chkChecked

                If Not qm.AnswerText = notext Then
                Else
                    .IsChecked = True
                End If
                mainStackPanel.Children.Add(nocontrol)
            End With

        ElseIf qm.BehaviourType = QuestionType.DateField Then
            Dim datepicker As New DatePicker

            AddHandler datepicker.SelectedDateChanged, AddressOf datePicker_SelectedDateChanged
            datepicker.Tag = qm
            datepicker.Text = qm.AnswerText
            datepicker.IsEnabled = Not allreadonly
            mainStackPanel.Children.Add(datepicker)
        ElseIf qm.BehaviourType = QuestionType.MultiChoice Then

            'Instantiate and fill the list with contents of previous answers
            Dim selectedlist As New List(Of String)
            If Not qm.AnswerText Is Nothing Then
                ' The leading "|" yields an empty first element, which matches no choice. A choice
                ' whose text contains "|" never shows as checked.
                selectedlist.AddRange(qm.AnswerText.Split("|"c))  'returns string inside of string.split("")
            End If

            For Each answer In qm.Answers
                Dim answerCheckBox As New CheckBox With {.Content = answer.AnswerText}
                With answerCheckBox
                    .Tag = qm ' Takes the parent model as parameter
                    .IsEnabled = Not allreadonly

                    If selectedlist.Contains(answer.AnswerText) Then
                        .IsChecked = True
                    End If

                    ' Handlers are attached only after IsChecked is restored, so rendering a saved
                    ' multi-choice answer does not write it back.
                    AddHandler .Checked, AddressOf CheckListBox_Checked
                    AddHandler .Unchecked, AddressOf CheckListBox_Checked
                End With
                mainStackPanel.Children.Add(answerCheckBox)
            Next
        ElseIf qm.BehaviourType = QuestionType.Chapter Then
            Dim chaptertext = New TextBlock
            chaptertext.Tag = qm
            mainStackPanel.Children.Add(chaptertext)
        ElseIf qm.BehaviourType = QuestionType.Enumeration Then
            Dim enumerationtext = New TextBlock
            enumerationtext.Tag = qm
            mainStackPanel.Children.Add(enumerationtext)
        ElseIf qm.BehaviourType = QuestionType.InfoText Then
            Dim infotext = New TextBlock
            infotext.Tag = qm
            infotext.Text = qm.AnswerText
            mainStackPanel.Children.Add(infotext)
        End If

    End Sub

    Private Sub CheckListBox_Checked(sender As Object, e As RoutedEventArgs)
        'Set the flag to say that changing TheTextBox text is from a button click
        textChangedEventEnabled = False

        Dim result As String = String.Empty
        ' Every child is cast to CheckBox, so the panel must hold only the multi-choice boxes.
        For Each answer As CheckBox In mainStackPanel.Children
            If answer.IsChecked = True Then
                ' Example: with Red and Blue checked in that panel order, result is "|Red|Blue";
                ' with none checked it stays empty.
                result = result + "|" + answer.Content
            End If
        Next


        Dim qm As QuestionModel = DirectCast(DirectCast(sender, CheckBox).Tag, QuestionModel)
        qm.AnswerText = result

        'Set flag again so that you can edit the TheTextBox    
        textChangedEventEnabled = True
    End Sub

    Private Sub datePicker_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs)
        textChangedEventEnabled = False

        Dim qm As QuestionModel = DirectCast(DirectCast(sender, DatePicker).Tag, QuestionModel)
        ' CStr formats the date with the current culture, and the picker reads it back through
        ' Text when the question is shown again, so both must use the same culture.
        qm.AnswerText = If(DirectCast(sender, DatePicker).SelectedDate.HasValue, CStr(DirectCast(sender, DatePicker).SelectedDate), "")

        textChangedEventEnabled = True

    End Sub

    Private Sub numericTB_TextChanged(sender As Object, e As TextChangedEventArgs)
        textChangedEventEnabled = False

        ' Empty text is always accepted and clears the fallback, so the box can be emptied.
        If String.IsNullOrEmpty(DirectCast(sender, TextBox).Text) Then
            previousText = ""
        Else
            Dim num As Double = 0
            ' TryParse without a culture argument uses the current culture's decimal and group
            ' separators.
            Dim parsesuccessfull As Boolean = Double.TryParse(DirectCast(sender, TextBox).Text, num)

            If parsesuccessfull And num >= 0 Then 'Min. Wert 0
                DirectCast(sender, TextBox).Text.Trim()
                previousText = DirectCast(sender, TextBox).Text
            Else
                ' Assigning Text raises TextChanged again inside this handler; the nested call
                ' accepts the restored text, and the caret is then moved to the end.
                DirectCast(sender, TextBox).Text = previousText
                DirectCast(sender, TextBox).SelectionStart = DirectCast(sender, TextBox).Text.Length
            End If
        End If

        Dim qm As QuestionModel = DirectCast(DirectCast(sender, TextBox).Tag, QuestionModel)
        qm.AnswerText = DirectCast(sender, TextBox).Text

        textChangedEventEnabled = True
    End Sub
 
    Private Sub txt_TextChanged(sender As Object, e As TextChangedEventArgs)
        textChangedEventEnabled = False

        ' The flag is Shared, so any instance of this control sets it.
        textChanged = True   'Wird verboten bei Focus Lost
        DirectCast(sender, TextBox).TextWrapping = TextWrapping.Wrap
        Dim qm As QuestionModel = DirectCast(DirectCast(sender, TextBox).Tag, QuestionModel)
        qm.AnswerText = DirectCast(sender, TextBox).Text

        textChangedEventEnabled = True
    End Sub

    'Neue, geänderte Option
    ''' <summary>
    ''' Wenn Klick auf eine Checkbox 
    ''' </summary>
    Private Sub chkChecked(sender As Object, e As RoutedEventArgs)

        textChangedEventEnabled = False 'BEWIRKT, DASS MAN 1 x CLICK BRAUCHT, ERST DANN KOMMT EVTL. DIE FRAGE, OB SPEICHERN

        Dim qm As QuestionModel = DirectCast(DirectCast(sender, RadioButton).Tag, QuestionModel)

        ' Content is the shown translated text, so a Yes/No answer saved under one language does
        ' not match the buttons built in another.
        qm.AnswerText = CStr(DirectCast(sender, RadioButton).Content)
        Dim saveButton As Button = m.btnSaveYAnswer
        ' m.DataContext must be a QuestionnaireModel or the cast throws.
        Dim qnm As QuestionnaireModel = CType(m.DataContext, QuestionnaireModel)

        'Falls wir Archivmodus sind, keine Nachfrage
        If qnm.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Then
            saveButton.Visibility = Visibility.Collapsed
        ElseIf m.GetGridMode = MainWindow.GridMode.AnswerMode Then
            saveButton.Visibility = IIf(QuestionModel.answerChanged, Visibility.Visible, Visibility.Collapsed)
        End If
        textChangedEventEnabled = True

    End Sub
End Class
