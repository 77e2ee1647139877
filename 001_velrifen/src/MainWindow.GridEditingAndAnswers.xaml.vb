' Handles keyboard editing in the questionnaire data grid and merges questions and answers from
' other sources into the window's QuestionnaireModel data context. Typing on a grid cell opens the
' current cell for editing and seeds its editor with the typed character, while Enter moves
' editing to the current row's answer column. Questions come in from a template file or from a
' database question list and are matched to existing ones by QuestionInternalId, so known
' questions are skipped or offered a text update. Answers are copied onto existing questions by
' the same id, from a file or from an entry chosen in a picker. Property and collection change
' handlers watch edited question text, either giving the question a fresh id or restoring it, and
' record the selection state through SetHasSelected.
Imports System.ComponentModel
Imports GalaSoft.MvvmLight
Imports System.Windows.Interop
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Input

Imports System.Windows.Shell
Imports System.Collections.Specialized
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports MahApps
Imports velrifen.ws


Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow


    'Functions
#Region " Functions "

    'Datagrid Handlers
#Region " Datagrid Handlers "
    ''' <summary>
    ''' Runs on key release, after the key has reached the focused control. F1 and F11 are served in
    ''' every mode because they are checked before the mode test.
    ''' </summary>
    Private Sub datagrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles datagrid.KeyUp
        Dim keychar As Char? = Nothing
        If e.Key = Key.F1 Then
            Dim myForm As New velrifen.ws.FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
            myForm.showHelp(helpFlag)
            Exit Sub
        End If
        If e.Key = Key.F11 Then
            SaveToDatabaseWithDescription()
            Exit Sub
        End If
        ' Assumes the window's DataContext is a QuestionnaireModel; the DirectCast throws for any
        ' other type.
        Dim lqm As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
        If lqm.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Or lqm.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode Then

            ' The adapt-answer button is hidden in edit and archive mode. Archive mode stops here,
            ' so it takes neither typed input nor Enter navigation.
            btnSaveYAnswer.Visibility = Windows.Visibility.Collapsed
            If lqm.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Then Exit Sub

        End If

        'Erkennt alphanumerische Tasten und macht ein Char daraus:
        If (e.Key >= Key.A And e.Key <= Key.Z) Or (e.Key >= Key.D0 And e.Key <= Key.D9) _
            Or (e.Key >= Key.NumPad0 And e.Key <= Key.NumPad9) Then

            ' The key name gives the character: "A" has length 1 and is used as is, while "D7" and
            ' "NumPad7" both yield their last character, '7'.
            If e.Key.ToString.Length = 1 Then
                keychar = e.Key.ToString.Chars(0)
            Else
                keychar = e.Key.ToString.Chars(e.Key.ToString.Length - 1)
            End If
        ElseIf e.Key = Key.Space Then
            ' Space seeds the editor with a blank. Delete gives a null char, which becomes an
            ' empty text further down.
            keychar = " "
        ElseIf e.Key = Key.Delete Then
            keychar = ControlChars.NullChar
        End If

        ' Key names are upper case, so the char stays upper only when exactly one of Shift alone
        ' or Caps Lock is active. Example: Shift+A with Caps Lock off keeps 'A'; Shift+A with Caps
        ' Lock on falls to the Else branch and gives 'a'.
        If keychar IsNot Nothing Then

            'Satz um im ersten Ast zu bleiben
            If System.Windows.Input.Keyboard.Modifiers = ModifierKeys.Shift And Not System.Windows.Input.Keyboard.IsKeyToggled(Key.CapsLock) Then

            ElseIf Not System.Windows.Input.Keyboard.Modifiers = ModifierKeys.Shift And System.Windows.Input.Keyboard.IsKeyToggled(Key.CapsLock) Then


            Else
                keychar = Char.ToLower(keychar)
            End If

            'Wohin soll der key gerichtet werden?
            If e.OriginalSource.GetType = GetType(TextBox) Then
                Dim child As TextBox = DirectCast(e.OriginalSource, TextBox)

                ' In answer mode, typing into any editor text box other than "maintxt" only shows
                ' or hides the adapt button by QuestionModel.answerChanged and ends the handler,
                ' so the Enter handling below is skipped too.
                If child.Name <> "maintxt" And lqm.QuestionnaireMode = QuestionnaireModel.ModeTypes.AnswerMode Then
                    'Code to support the adapt Button
                    btnSaveYAnswer.Visibility = If(QuestionModel.answerChanged, Visibility.Visible, Visibility.Collapsed)
                    Exit Sub
                End If

            End If
            ' A key pressed on a cell that is not yet being edited starts editing the current cell
            ' and then replaces the editor's content with the typed character.
            If e.OriginalSource.GetType = GetType(Microsoft.Windows.Controls.DataGridCell) Then
                'Start Editmode
                Dim mydatagrid As Microsoft.Windows.Controls.DataGrid = DirectCast(sender, Microsoft.Windows.Controls.DataGrid)
                ' Marking the event handled keeps the grid from processing the same key again.
                mydatagrid.BeginEdit(e)
                e.Handled = True
                'Set firdChild
                Dim lcell = GetDataGridCell(mydatagrid.CurrentCell)

                If lcell IsNot Nothing Then
                    ' Walks the cell's visual children for a Grid, then expects the path Grid,
                    ' first child ContentPresenter, its content ContentPresenter, first visual
                    ' child. The DirectCasts throw if a cell template has a different shape.
                    Dim childrencount As Integer = VisualTreeHelper.GetChildrenCount(lcell)
                    For i = 0 To childrencount - 1 Step 1

                        Dim el = VisualTreeHelper.GetChild(lcell, i)
                        If el.GetType = GetType(Grid) Then
                            Dim gr = DirectCast(el, Grid)

                            Dim cp = DirectCast(gr.Children(0), ContentPresenter)
                            Dim cp2 = DirectCast(cp.Content, ContentPresenter)

                            If VisualTreeHelper.GetChildrenCount(cp2) > 0 Then
                                Dim firstEl As DependencyObject = VisualTreeHelper.GetChild(cp2, 0)
                                ' For a YesNoAnswer, the element to focus sits four levels down
                                ' its first-child chain.
                                If TypeOf (firstEl) Is YesNoAnswer Then
                                    firstEl = VisualTreeHelper.GetChild(firstEl, 0)
                                    firstEl = VisualTreeHelper.GetChild(firstEl, 0)
                                    firstEl = VisualTreeHelper.GetChild(firstEl, 0)
                                    firstEl = VisualTreeHelper.GetChild(firstEl, 0)

                                End If
                                If TypeOf (firstEl) Is UIElement Then
                                    DirectCast(firstEl, UIElement).Focus()

                                    If TypeOf (firstEl) Is TextBox Then
                                        Dim txt = DirectCast(firstEl, TextBox)
                                        txt.TextWrapping = TextWrapping.Wrap
                                        ' The typed char replaces the whole text rather than being
                                        ' appended, and the caret goes to the end so further
                                        ' typing follows it. Delete leaves the box empty.
                                        txt.Text = If(keychar.Value = ControlChars.NullChar, "", keychar.ToString)
                                        txt.CaretIndex = txt.Text.Length
                                        txt.Focus() ' Bug Fix für Zile 2's bug: Text can not be edited.

                                    End If
                                    ' Editors wrapped in a StackPanel are seeded only when the
                                    ' panel's first child is a TextBox.
                                    If TypeOf (firstEl) Is StackPanel Then
                                        Dim sp = DirectCast(firstEl, StackPanel)
                                        If TypeOf (sp.Children(0)) Is TextBox Then
                                            Dim editBox As TextBox = DirectCast(sp.Children(0), TextBox)
                                            editBox.TextWrapping = TextWrapping.Wrap
                                            editBox.Text = If(keychar.Value = ControlChars.NullChar, "", keychar.ToString)
                                            editBox.CaretIndex = editBox.Text.Length
                                            editBox.Focus() ' Bug Fix für Zile 2's bug: Text can not be edited.

                                        End If

                                    End If

                                End If

                            End If


                        End If
                    Next
                End If
            End If
        End If


        ' Enter is handled on the grid itself and reopens editing in the same row rather than
        ' letting the grid move down.
        If e.Key = Key.Enter Then
            Dim mydatagrid As Microsoft.Windows.Controls.DataGrid = DirectCast(sender, Microsoft.Windows.Controls.DataGrid)

            e.Handled = True
            If mydatagrid.Name = "datagrid" Then
                Dim allQuestions = mydatagrid.Items
                Dim curCell = mydatagrid.CurrentCell
                ' IndexOf returns -1 when there is no current item; row 0 is then used.
                Dim curindex = allQuestions.IndexOf(curCell.Item)

                If curindex = -1 Then curindex = 0
                Dim goToCell As Microsoft.Windows.Controls.DataGridCell
                Dim goToCell2 As Microsoft.Windows.Controls.DataGridCell
                ' Column 3 is preferred and column 1 is the fallback when GetCell returns Nothing
                ' for column 3.
                goToCell = GetCell(curindex, 1)
                goToCell2 = GetCell(curindex, 3)
                Dim goToCellSeqNo = GetCell(curindex, 0)
                If goToCell2 IsNot Nothing Then
                    openCellForEdit(goToCell2)
                Else
                    openCellForEdit(goToCell)
                End If

            End If
            mydatagrid.BeginEdit()

        End If

    End Sub

    ''' <summary>
    ''' Finds a cell's container by asking the column for the content element of the row item and
    ''' taking that element's parent. Returns Nothing for invalid cell info or when the content
    ''' element has not been generated.
    ''' </summary>
    Public Shared Function GetDataGridCell(ByVal cellInfo As Microsoft.Windows.Controls.DataGridCellInfo) As Microsoft.Windows.Controls.DataGridCell
        If Not cellInfo.IsValid Then Return Nothing

        Dim cellContent As FrameworkElement = cellInfo.Column.GetCellContent(cellInfo.Item)
        If cellContent IsNot Nothing Then
            Return TryCast(cellContent.Parent, Microsoft.Windows.Controls.DataGridCell)
        End If

        Return Nothing
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Returns focus to the grid and marks the questionnaire as having a selection when the
    ''' selected question has answer or question text. Any failure, such as a missing selected item,
    ''' is shown and still sets the flag.
    ''' </summary>
    Private Sub datagrid_CellEditEnding(ByVal sender As Object, ByVal e As Microsoft.Windows.Controls.DataGridCellEditEndingEventArgs) Handles datagrid.CellEditEnding

        datagrid.Focus()
        Try
            Dim selectedQuestion As QuestionModel = DirectCast(datagrid.SelectedItem, QuestionModel)

            ' Either text being set is enough; both are evaluated because Or does not
            ' short-circuit.
            If Not IsNothing(selectedQuestion.AnswerText) Or Not IsNothing(selectedQuestion.QuestionText) Then


                SetHasSelected(True)
            End If

        Catch ex As Exception

            QCMsgBox(ex, True)


            SetHasSelected(True)
        End Try

    End Sub
    'Handler for the AboutMenuItem itemclick event 1
    Private Sub mbAbout_Click(sender As Object, e As RoutedEventArgs)

        ' Opens a non-modal About window in the current language.
        Dim aboutMyapp As New AboutWindow(selectedlanguage, GetProductName())
        aboutMyapp.Show()
    End Sub
    Private Sub MenuConfigParameter_Click(sender As Object, e As RoutedEventArgs)
        Dim parametersWindow As New Parameters
        parametersWindow.Show()
    End Sub
    'File.Opend Handlers
#Region " File.Open Handlers "
    ''' <summary>
    ''' Null or empty names are ignored. Otherwise the file is loaded, the selection flag is cleared
    ''' and the files combo box is refreshed.
    ''' </summary>
    Public Sub OpenFile(ByVal filename As String)

        If Not String.IsNullOrEmpty(filename) Then
            LoadFile(filename)
            SetHasSelected(False)
            LoadFilesComboBox(False)
        End If

    End Sub

#End Region

#Region " Fragebogen verarbeiten "

    ''' <summary>
    ''' Imports questions from a template file, inserting the new ones directly after the selected
    ''' question and keeping their order from the file.
    ''' </summary>
    Private Sub btnLoadQuestionsFromFile_Click(sender As Object, e As RoutedEventArgs)

        'open file dialog
        Dim dlg As New OpenFileDialog()

        dlg.FileName = "Document" ' Default file name
        dlg.Filter = "Questionnair Template|*.qq|Xml File|*.xml" ' Filter files by extension

        ' ' new questions have to be save in documents./Velrifen/* '
        Dim s = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) + "\Velrifen\"

        ' The Documents\Velrifen folder is created so it can serve as the dialog's start folder.
        If IO.Directory.Exists(s) = False Then
            IO.Directory.CreateDirectory(s)
        End If

        dlg.InitialDirectory = s


        ' ShowDialog returns a nullable Boolean; only True (OK) proceeds, so Cancel ends the
        ' handler.
        Dim browserresult As Boolean? = dlg.ShowDialog
        'check result

        If browserresult = True Then


            Dim questionnaireFile As String = dlg.FileName
            ' Load the new Questionnair
            Dim lqm As QuestionnaireModel

            Try
                ' A load failure only shows a translated message. lqm stays Nothing and no
                ' question is inserted.
                lqm = QuestionnaireSave.LoadQuestionnair(questionnaireFile)
            Catch ex As Exception
                QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_ERROR_LOAD_FILE, selectedlanguage, "Couldn't load the specified file"), LogTypes.LogTypeError)

            End Try
            'so it is a valid datacontext
            Dim exdataContext As QuestionnaireModel = DirectCast(datagrid.DataContext, QuestionnaireModel)

            'add new items
            If Not IsNothing(lqm) And Not exdataContext Is Nothing Then
                Dim selectedindex As Integer

                ' With no selected question the index starts at -1, so the first insert goes to
                ' position 0.
                selectedindex = -1
                If Not datagrid.SelectedItem Is Nothing Then
                    If GetType(QuestionModel).Equals(datagrid.SelectedItem.GetType) Then
                        Dim selectedQuestion As QuestionModel = DirectCast(datagrid.SelectedItem, QuestionModel)
                        selectedindex = exdataContext.Questions.IndexOf(selectedQuestion)
                    End If
                End If
                ' existing equal questions (like in protect properties) have to be checked
                ' for object.equal this is not the case anymore, thus the question guid has to be checked 

                Dim exist As New List(Of Guid)

                ' Collects the ids already present; questions without an id never block an import.
                For Each existingQuestion As QuestionModel In exdataContext.Questions
                    If existingQuestion.QuestionInternalId IsNot Nothing Then
                        exist.Add(existingQuestion.QuestionInternalId)
                    End If
                Next
                ' Example: with the selected row at index 2 and file questions A, B (already
                ' present) and C, A goes to index 3, B is skipped and C goes to index 4. Adding
                ' each inserted id also skips duplicates inside the file. File questions without
                ' an id are never imported.
                For index = 0 To lqm.Questions.Count - 1
                    If (lqm.Questions(index).QuestionInternalId IsNot Nothing)
                        If Not exist.Contains(lqm.Questions(index).QuestionInternalId) Then
                            selectedindex += 1
                            exdataContext.Questions.Insert(selectedindex, lqm.Questions(index))
                            exist.Add(lqm.Questions(index).QuestionInternalId)

                        End If
                    End If
                Next

            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Loads answers from the database or from a file, depending on the settings.
    ''' </summary>
    Private Sub btnLoadAnswersFromFile_Click(sender As Object, e As RoutedEventArgs)

        AdaptAnswers()

    End Sub
    ''' <summary>
    ''' Imports the questions of a database question list chosen in the insertQuestionList dialog.
    ''' The database must be enabled, otherwise a warning is shown and nothing happens.
    ''' </summary>
    Private Sub btnLoadAnswersFromList_Click(sender As Object, e As RoutedEventArgs)

        Dim f As New insertQuestionList
        'check db 
        If Not LocalSettings.enableDB Then
            QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_ENABL_DB), LogTypes.LogTypWarning)
            Exit Sub
        End If
        ' Lists inserted earlier are handed to the dialog.
        f.SelectedBefore = insertedQuestionsLists
        f.ShowDialog()
        Dim emptyGuid As New Guid
        ' An empty Guid means no list was chosen.
        If Not f.SelectedQM = emptyGuid Then
            Dim lqm As QuestionnaireModel = DirectCast(datagrid.DataContext, QuestionnaireModel)


            Dim rs As ADODB.Recordset

            ' Joins questions with the items of the chosen list, ordered by sequence number. The
            ' list id is embedded in braces as a string.
            rs = DBLayer.execute_Query("select q.*, l.* from tbl_questions as q inner join tbl_questlistitems l on q.qID = l.qID  where l.qlID = '{" & f.SelectedQM.ToString & "}' order by l.seqencenumber")


            While rs.EOF = False

                Try
                    Dim q As New QuestionModel
                    Dim typeName As String
                    q.QuestionId = "1"
                    ' Fields are read by position: 0 is the internal id, 1 the text and 2 the type
                    ' name. QuestionId is always set to "1".
                    q.QuestionInternalId = Guid.Parse(CType(rs.Fields(0).Value, String))
                    q.QuestionText = CType(rs.Fields(1).Value, String)
                    typeName = rs.Fields(2).Value.ToString.ToUpper
                    ' Type names are matched upper-cased, and both numeric spellings map to
                    ' FlatTextNumeric. Unknown names leave BehaviourType at its default.
                    Select Case typeName
                        Case "CHAPTER"
                            q.BehaviourType = QuestionType.Chapter
                        Case "ENUM"
                            q.BehaviourType = QuestionType.Enumeration
                        Case "INFOTEXT"
                            q.BehaviourType = QuestionType.InfoText
                        Case "DATEFIELD"
                            q.BehaviourType = QuestionType.DateField
                        Case "FLATTEXT"
                            q.BehaviourType = QuestionType.FlatText
                        Case "FLATTEXTNUMARIC"
                            q.BehaviourType = QuestionType.FlatTextNumeric
                        Case "FLATTEXTNUMERIC"
                            q.BehaviourType = QuestionType.FlatTextNumeric
                        Case "MULTICHOICE"
                            q.BehaviourType = QuestionType.MultiChoice
                        Case "SINGLECHOICE"
                            q.BehaviourType = QuestionType.SingleChoice
                        Case "YESNO"
                            q.BehaviourType = QuestionType.YesNo
                    End Select
                    ' A question with the same id is not added again. If its text differs, the
                    ' user is asked, in a Yes/No box titled with the id, whether to take the new
                    ' text. Unknown questions are appended at the end.
                    Dim newquestion As QuestionModel = checkQuestionifExists(lqm, q)

                    If Not newquestion Is Nothing Then
                        If newquestion.QuestionText <> q.QuestionText Then
                            Dim messg As String = "Question already exists with different text !" + vbCr + "Old version: " + newquestion.QuestionText + vbCr + "New version: " + q.QuestionText + vbCr + " Ok to change?"
                            ' Yes/No buttons, and the title shows the question id.
                            Dim choice As MsgBoxResult = MsgBox(messg, MsgBoxStyle.YesNo, q.QuestionInternalId.ToString)
                            If choice = MsgBoxResult.Yes Then
                                newquestion.QuestionText = q.QuestionText
                            End If

                        End If
                    Else
                        lqm.Questions.Add(q)
                    End If

                    ' MoveNext runs in both the normal and the error path, so a bad row, such as
                    ' an unparsable id, is skipped instead of being read again forever.
                    rs.MoveNext()
                Catch ex As Exception
                    rs.MoveNext()
                End Try


            End While

            ' Records the list id so later dialogs know it was inserted, then renumbers levels
            ' starting from the first question.
            insertedQuestionsLists.Add(f.SelectedQM)
            lqm.levelReNumbering(lqm.Questions(0))
        End If
        f.Close()
    End Sub
    ''' <summary>
    ''' Linear search by internal id that returns the first match, or Nothing.
    ''' </summary>
    Private Function checkQuestionifExists(ByVal qm As QuestionnaireModel, ByVal q As QuestionModel) As QuestionModel

        For Each qv In qm.Questions
            If qv.QuestionInternalId = q.QuestionInternalId Then
                Return qv
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' The source of the answers is chosen by LocalSettings.enableDB.
    ''' </summary>
    Private Sub AdaptAnswers()

        If LocalSettings.enableDB Then
            AdaptAnswersDB()
        Else
            AdaptAnswersFile()

        End If

    End Sub
    ''' <summary>
    ''' Lets the user pick a stored questionnaire from a grid filled by prepareComboLst(True). A
    ''' command of 0 ends without a change. Entries whose Type contains "DB" load from the database
    ''' by qqguid, and "File QQA" entries load from their file.
    ''' </summary>
    Private Sub AdaptAnswersDB()

        Dim frm As New comboboxgrid
        Dim qmodel As QuestionnaireModel = Nothing
        Try
            frm.ItemSrc = prepareComboLst(True)
            frm.cb_qq.IsChecked = False
            frm.cb_qqdb.IsChecked = False
            frm.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

            If Not frm.IsLoaded Then frm.ShowDialog()
            If frm.command = 0 Then Exit Try
            If Not frm.dataGrid1.SelectedItem Is Nothing Then

                Dim crFileName As velrifen.FileName

                crFileName = DirectCast(frm.dataGrid1.SelectedItem, velrifen.FileName)
                ' Shows the chosen entry's name before its answers are loaded.
                txt_selectedFile.Text = crFileName.Name


                If crFileName.Type.Contains("DB") Then qmodel = QuestionnaireSaveDB.LoadQuestionnairAnswers(crFileName.qqguid)
                If crFileName.Type = "File QQA" Then qmodel = QuestionnaireSave.LoadQuestionnair(crFileName.GetFileName)

            End If

        Catch ex As Exception
            QCMsgBox(ex, True)
        End Try
        If Not qmodel Is Nothing Then

            Dim edititem As QuestionModel = DirectCast(datagrid.SelectedItem, QuestionModel)

            Dim lqm As QuestionnaireModel = DirectCast(datagrid.DataContext, QuestionnaireModel)
            Dim indexOfEditItem As Integer = lqm.Questions.IndexOf(edititem)

            ' Maps internal id to loaded question. A repeated id makes Add throw; it is reported
            ' as a warning and the first question with that id is kept.
            Dim answersByQuestion As New Dictionary(Of Guid, QuestionModel)

            For Each d In qmodel.Questions
                Try
                    Dim internalId = d.QuestionInternalId
                    If internalId IsNot Nothing Then
                        answersByQuestion.Add(d.QuestionInternalId, d)
                    End If

                Catch ex As Exception
                    QCMsgBox(ex.Message + "  " + d.QuestionText + "/" + d.QuestionInternalId.ToString, LogTypes.LogTypWarning)
                End Try


            Next
            ' Copies answer text onto each current question whose id is in the map. Current
            ' questions without a match keep their answers.
            For Each d In lqm.Questions
                Dim answeredQuestion As QuestionModel = Nothing
                If d.QuestionInternalId IsNot Nothing Then
                    If answersByQuestion.TryGetValue(d.QuestionInternalId, answeredQuestion) Then
                        d.AnswerText = answeredQuestion.AnswerText
                    End If
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Does the same merge as AdaptAnswersDB, but the source is a .qqa or .xml file chosen from
    ''' Documents\Velrifen, and repeated ids are reported as errors.
    ''' </summary>
    Private Sub AdaptAnswersFile()
        'Eingabe und checks
        Dim browser As New OpenFileDialog()

        browser.FileName = "Document" ' Default file name
        browser.Filter = "Questioner Answers|*.qqa|Xml File|*.xml" ' Filter files by extension

        ' ' new questions have to be save in documents./Velrifen/* '
        Dim s = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) + "\Velrifen\"

        ' The folder is created so the dialog can start in it.
        If IO.Directory.Exists(s) = False Then
            IO.Directory.CreateDirectory(s)
        End If

        browser.InitialDirectory = s


        Dim browserresult As Boolean? = browser.ShowDialog
        'check result

        If browserresult = True Then


            Dim questionnaireFile As String = browser.FileName
            ' Load the new Questionnair
            Dim lqm As QuestionnaireModel


            Try
                lqm = QuestionnaireSave.LoadQuestionnair(questionnaireFile)
            Catch ex As Exception
                QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_ERROR_LOAD_FILE, selectedlanguage, "Couldn't load the specified file"), LogTypes.LogTypeError)
            End Try

            ' On a load failure lqm stays Nothing and no answers change.
            If Not IsNothing(lqm) Then

                'Der eigentliche Code

                Dim edititem As QuestionModel = DirectCast(datagrid.SelectedItem, QuestionModel)

                Dim exdataContext As QuestionnaireModel = DirectCast(datagrid.DataContext, QuestionnaireModel)
                Dim indexOfEditItem As Integer = exdataContext.Questions.IndexOf(edititem)

                Dim answersByQuestion As New Dictionary(Of Guid, QuestionModel)

                For Each d In lqm.Questions
                    Try
                        Dim internalId = d.QuestionInternalId
                        If internalId IsNot Nothing Then
                            answersByQuestion.Add(d.QuestionInternalId, d)
                        End If

                    Catch ex As Exception
                        QCMsgBox(ex.Message + "  " + d.QuestionText + "/" + d.QuestionInternalId.ToString, LogTypes.LogTypeError)
                    End Try


                Next
                For Each d In exdataContext.Questions
                    Dim answeredQuestion As QuestionModel = Nothing
                    If d.QuestionInternalId IsNot Nothing Then
                        If answersByQuestion.TryGetValue(d.QuestionInternalId, answeredQuestion) Then
                            d.AnswerText = answeredQuestion.AnswerText
                        End If
                    End If

                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty language is written back into the model as "EN" before it is copied to QMLanguage
    ''' and used for the flag.
    ''' </summary>
    Private Sub SetDataContext(ByVal lqm As QuestionnaireModel)
        Me.DataContext = lqm
        If lqm.LANGUAGE = "" Then
            lqm.LANGUAGE = "EN"
        End If
        QMLanguage = lqm.LANGUAGE
        SetLanguageFlag(lqm.LANGUAGE)
    End Sub

    ''' <summary>
    ''' The txtFromSelection flag suppresses exactly one notification and then resets itself.
    ''' </summary>
    Private Sub q_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)


        If txtFromSelection Then
            txtFromSelection = False
            Exit Sub
        End If
        Dim changedobject As QuestionModel = DirectCast(sender, QuestionModel)
        If changedobject.IsEventsEnabled() Then
            If changedobject Is Nothing Then Exit Sub


            ' Texts are compared after unformat, so formatting-only edits do not count. An empty
            ' OldQuestionText never triggers the prompt.
            If unformat(changedobject.QuestionText) <> unformat(changedobject.OldQuestionText) And Not changedobject.OldQuestionText = "" Then
                If e.PropertyName = "QuestionText" Then
                    'Ask and restore
                    If MessageBoxWithCheckbox.ShowDialogWindow(selectedlanguage) Then
                        changedobject.QuestionInternalId = System.Guid.NewGuid()
                    Else
                        changedobject.Restore()
                    End If


                ElseIf e.PropertyName = "AnswerText" Then
                    ' Reached only when the question text also differs from its old text and the
                    ' change reported is AnswerText.
                    SetHasSelected(True)

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Only Add actions attach q_PropertyChanged to the new items; other actions attach and detach
    ''' nothing.
    ''' </summary>
    Private Sub questions_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        Dim question As QuestionModel
        If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
            For Each question In e.NewItems
                AddHandler question.PropertyChanged, AddressOf q_PropertyChanged
            Next
        End If

    End Sub

    ''' <summary>
    ''' Runs the same answer loading as the load-answers button.
    ''' </summary>
    Private Sub btnAdoptAnswer_Click(sender As Object, e As RoutedEventArgs)
        AdaptAnswers()
    End Sub
    ''' <summary>
    ''' Opens the same help as F1 in the grid.
    ''' </summary>
    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs)
        Dim myForm As New velrifen.ws.FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
        myForm.showHelp(helpFlag)
    End Sub


    Private Sub mbShowLog_Click(sender As Object, e As RoutedEventArgs)

        ' The log window opens non-modally.
        Dim logWindow As New FormLog()
        logWindow.Show()


    End Sub

End Class
