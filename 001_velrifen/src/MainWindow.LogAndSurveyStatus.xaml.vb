' Imports answer files into the database, writes the application log, shows logged message boxes,
' tracks a survey status per answer, lets the keyboard grade questions in archive mode, draws a
' colored summary bar and runs a timed autosave. The survey status moves between the text of
' ComboboxSurveyProgress, tbl_answerheader.sastatus and tbl_survey_partners.slstatus.
' ActivateSurveyStatus fills the combo and restores the stored value, while a selection change or
' ButtonSaveAndQuit writes it back, and SetColoredBar can force it to PASSED. Every QCMsgBox
' variant that logs goes through LogEntry. StopAutomaticSave expects StartAutomaticSave to have
' created the timer first.
Imports System
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.IO
Imports System.Linq
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Xml.Serialization
Imports ADODB
Imports MahApps.Metro.Controls
Imports Microsoft.Win32
Imports CustomControls
Imports System.Windows.Media
Imports System.Threading

Partial Public Class MainWindow
    Inherits MetroWindow
    ''' <summary>
    ''' LogEntry indexes this array with the numeric value of a LogTypes member, so its order has to
    ''' follow the enum's numeric order. An index past 4 throws inside LogEntry's Try and ends up in
    ''' a plain MsgBox.
    ''' </summary>
    Private Shared sLogTypes() As String = {"E", "A", "W", "I", "Q"}
    ''' <summary>
    ''' Rebuilt by ActivateSurveyStatus in the same order as the combo items, so position n in this
    ''' list belongs to item n of ComboboxSurveyProgress.
    ''' </summary>
    Private SurveyProgressOptions As List(Of SurveyPartnerStatusModel)

    ''' <summary>
    ''' Needs SURVEYactive. Each selected file is loaded with LoadFile, saved to the database in
    ''' archive mode and then, depending on parameters, renamed or moved so it is not imported
    ''' twice.
    ''' </summary>
    Private Sub mbImportPDF_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If SURVEYactive Then
            Try
                Dim startFile As String
                Dim dialog As New Microsoft.Win32.OpenFileDialog()
                dialog.FileName = "PDF Answer" 'Default file name
                dialog.Filter = TranslateHelper.Translate(TranslationConstants.ALL_SUPPORTED_FILES, selectedlanguage, "Velrifen Answer Files") & "|*.pdf;*.qqa;*.qq|PDF|*.pdf|Questionnaire Answer|*.qqa" 'Filter only pdf, qqa or qq documents
                If Not Directory.Exists(SelectedstrPath) Then
                    SelectedstrPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
                dialog.InitialDirectory = SelectedstrPath
                dialog.Multiselect = True
                Dim result As Boolean? = dialog.ShowDialog()
                ' dialog.FileName is the first selected file, so the folder of that file becomes
                ' the start folder for the next import.
                If result = True Then SelectedstrPath = Path.GetDirectoryName(dialog.FileName)
                If result = True Then
                    ' something was selected
                    For Each startFile In dialog.FileNames
                        ' _currentEditing is only taken over when exactly one file was chosen.
                        ' With several files it keeps its earlier value, unless a failed load
                        ' below clears it.
                        If dialog.FileNames.Count() = 1 Then
                            Me._currentEditing = startFile
                        End If
                        If Me.LoadFile(startFile) Then
                            'write to Database
                            Me.SetHasSelected(False)
                            saveQuestionnaireToDataBase(False, QuestionnaireModel.ModeTypes.ArchiveMode)
                            ' Example: C:\in\a.pdf becomes C:\in\imported\$a.pdf when moving is on
                            ' and C:\in\$a.pdf when only renaming is on. The imported folder is
                            ' created on first use.
                            If DBLayer.ReadParameter("RENAMEPDFAFTERIMPORT", "YES") = "YES" Then
                                Dim targetDir As String = IO.Path.GetDirectoryName(startFile)
                                If DBLayer.ReadParameter("MOVEPDFAFTERIMPORT", "YES") = "YES" Then
                                    targetDir = IO.Path.Combine(targetDir, "imported")
                                    If Not Directory.Exists(targetDir) Then Directory.CreateDirectory(targetDir)
                                End If
                                Dim targetfile As String = IO.Path.Combine(targetDir, "$" & IO.Path.GetFileName(startFile))
                                ' File.Move throws when a file with the target name already
                                ' exists. That exception goes to the outer Catch, so the selected
                                ' files after this one are not processed.
                                File.Move(startFile, targetfile) 'rename to $ files
                            End If
                            ButtonSaveAndQuit.Visibility = Visibility.Visible 'Set the save button visible
                            btnOpenForAnswer.Visibility = Windows.Visibility.Collapsed
                        Else
                            Me._currentEditing = ""
                        End If
                    Next
                End If
            Catch ex As Exception
                QCMsgBox(ex)
            End Try
        Else
            QCMsgBox("Survey Management is not active for this license type")
        End If
    End Sub

    Private Sub mbMaintainSurvey_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If SURVEYactive Then
            Dim SurveyWindow As New Surveys
            SurveyWindow.Show()
        Else
            QCMsgBox("Survey Management is not active for this license type")
        End If
    End Sub


    ''' <summary>
    ''' These overloads supply the defaults: information type, "-" as technical text and empty
    ''' object and object type.
    ''' </summary>
    Public Shared Sub LogEntry(ByVal text As String)
        LogEntry(text, LogTypes.LogTypInformation, "-")
    End Sub
    Public Shared Sub LogEntry(ByVal text As String, ByVal type As LogTypes, ByVal technical As String)
        LogEntry(text, type, technical, "", "")
    End Sub
    Public Shared Sub LogEntry(ByVal text As String, ByVal type As LogTypes, ByVal technical As String, ByVal qcobject As String, ByVal otype As String)
        Try
            Dim uname As String = System.Environment.UserName
            Dim pc As String = System.Environment.MachineName
            ' Single quotes are dropped from the message, while the other fields get them doubled
            ' for the SQL literal. For example, "it's" is stored as "its". The 255-character cut
            ' is applied after the quotes are removed.
            text = text.Replace("'", "")
            If text.Length > 255 Then text = text.Substring(0, 255)
            ' Nothing is written unless logging and database use are both switched on. In that
            ' case the call returns silently.
            If LogEnabled And LocalSettings.enableDB Then
                ' The date is stored as Now.ToString(), so its format follows the current culture
                ' of the machine.
                Dim insertstring As String = "insert into tbl_log " _
                & "(sdate, styp, stext, stechnical, qcuser, qcstation, oobject, otype) " _
                & " values " _
                & "('" & Now.ToString() & "', '" & sLogTypes(type) & "', '" & text & "', '" & Replace(technical, "'", "''") & "', '" & Replace(uname, "'", "''") & "', '" & Replace(pc, "'", "''") & "', '" & Replace(qcobject, "'", "''") & "', '" & Replace(otype, "'", "''") & "')"
                DBLayer.execute_Command(insertstring, False)
            End If
        Catch ex As Exception
            ' A plain MsgBox is used here instead of QCMsgBox, because QCMsgBox would call
            ' LogEntry again for the same failing insert.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the exception with three options and logs it afterward unless DB is False. A message
    ''' longer than 255 characters is cut for display, and the full text is appended to the stack
    ''' trace in the technical part.
    ''' </summary>
    Public Shared Sub QCMsgBox(ByVal ex As Exception, Optional ByVal DB As Boolean = True)
        Dim text As String = ex.Message
        Dim technical As String = ex.StackTrace
        If text.Length > 255 Then
            technical &= "|Long Text:" & text
            text = text.Substring(0, 255)
        End If


        Dim warn As New MessageBoxLog(text, LogTypes.LogTypWarning, selectedlanguage, DisplayTypes.ThreeOptions, "Exception", "Exit Velrifen", "", "Continue", technical)
        warn.ShowDialog()
        ' When the dialog reports button 1, End terminates the application at once. In that case
        ' the log entry below is never written.
        If warn.selectedButton = 1 Then End

        If DB Then LogEntry(text, LogTypes.LogTypWarning, technical)

    End Sub
    Public Shared Sub QCMsgBox(ByVal text As String)
        QCMsgBox(text, LogTypes.LogTypInformation)
    End Sub
    Public Shared Sub QCMsgBox(ByVal text As String, ByVal type As LogTypes)
        QCMsgBox(text, type, "-")
    End Sub

    ''' <summary>
    ''' Example: for a 300-character text the log and the dialog show the first 255 characters, and
    ''' technical becomes "-|Long Text:" followed by all 300. The entry is logged before the dialog
    ''' opens.
    ''' </summary>
    Public Shared Sub QCMsgBox(ByVal text As String, ByVal type As LogTypes, ByVal technical As String)
        If text.Length > 255 Then
            technical &= "|Long Text:" & text
            text = text.Substring(0, 255)
        End If
        LogEntry(text, type, technical)
        Dim info As New MessageBoxLog(text, type, selectedlanguage, DisplayTypes.DisplayOK, "", "", "", "", "")
        info.ShowDialog()


    End Sub
    ''' <summary>
    ''' The log gets the text cut to 255 characters, while technical keeps the header and the full
    ''' text. The dialog shows the full text with Yes/No buttons, and its result is returned to the
    ''' caller.
    ''' </summary>
    Public Shared Function QCMsgBoxQ(ByVal text As String, ByVal headertext As String, ByVal display As DisplayTypes) As MsgBoxResult
        Dim fullText As String = text 'but for yesno the full length
        Dim technical As String = "Header: " & headertext & " | Text: " & text
        If text.Length > 255 Then
            text = text.Substring(0, 255)
        End If


        LogEntry(text, LogTypes.LogTypQuestion, technical)
        Dim yesno As New MessageBoxLog(fullText, LogTypes.LogTypQuestion, selectedlanguage, DisplayTypes.DisplayYesNo, headertext, "", "", "", "")
        yesno.ShowDialog()
        Return yesno.result
    End Function
    ''' <summary>
    ''' Removes every space, and Trim then strips other whitespace at the ends. AutomaticSave uses
    ''' it to turn the description into part of a file name.
    ''' </summary>
    Private Function normalize(ByVal text As String) As String
        Return text.Replace(" ", "").Trim()
    End Function


    Private Sub LangCombo_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles LangCombo.SelectionChanged
        If Me.LangCombo.Items.Count < 1 Then Exit Sub
        ' SelectedItem is accessed late-bound, so the items must expose a code member. When code
        ' is Nothing, the questionnaire language stays unchanged.
        If Not IsNothing(LangCombo.SelectedItem.code) Then
            SetQuestionnaireLanguage(LangCombo.SelectedItem.code, True)
        End If
    End Sub
    ''' <summary>
    ''' Lowercases first, so [B] and [b] are matched alike. After the known tags are removed, any
    ''' remaining brackets are dropped but their content is kept. Example: "[B]Hi[/b] [x]" becomes
    ''' "[b]hi[/b] [x]", then "hi [x]", then "hi x".
    ''' </summary>
    Public Shared Function unformat(ByVal textin As String)
        Dim text = textin.ToLower()
        text = text.Replace("[br]", "")
        text = text.Replace("[b]", "")
        text = text.Replace("[/b]", "")
        text = text.Replace("[i]", "")
        text = text.Replace("[/i]", "")
        text = text.Replace("[u]", "")
        text = text.Replace("[/u]", "")
        text = text.Replace("[", "")
        text = text.Replace("]", "")
        Return text
    End Function

    ' All interactions for status
    Private Sub ActivateSurveyStatus(ByVal ison As Boolean)
        If ison Then
            Dim model As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
            ComboboxSurveyProgress.Visibility = Visibility.Visible
            ' The status list, SurveyProgressOptions and the combo items are all filled in the
            ' same loop, so they share one order.
            Dim completelist As ObservableCollection(Of SurveyPartnerStatusModel) = PartnersSurveysSaveDB.loadStatusList
            SurveyProgressOptions = New List(Of SurveyPartnerStatusModel)
            ComboboxSurveyProgress.Items.Clear()
            For Each liststatus As SurveyPartnerStatusModel In completelist
                SurveyProgressOptions.Add(liststatus)
                ComboboxSurveyProgress.Items.Add(liststatus.Status)
            Next
            Dim slstatus = DBLayer.LookUpQuery("select slstatus from tbl_survey_partners where QQGUID = '" & model.QQGUID.ToString() & "'", True)
            ' The answer-level status in tbl_answerheader takes precedence. The partner-level
            ' slstatus is only used when it is empty, and an empty text is used when both are
            ' null.
            Dim laststatus As String = Nz(DBLayer.LookUpQuery("select sastatus from tbl_answerheader where aID = '" & model.QQAGUID.ToString() & "'", True), "")
            If laststatus <> "" Then
                ' Setting Text to a listed status can select that item and raise
                ' ComboBoxSurveyProgress_SelectionChanged, which writes the value back to both
                ' tables.
                ComboboxSurveyProgress.Text = laststatus
            Else
                ComboboxSurveyProgress.Text = Nz(slstatus, "")
            End If
        Else
            ComboboxSurveyProgress.Visibility = Visibility.Collapsed
        End If
    End Sub
    'change from empty to first element will call changes aswell
    Private Sub ComboBoxSurveyProgress_SelectionChanged() Handles ComboboxSurveyProgress.SelectionChanged
        Dim selectedtext As String = ComboboxSurveyProgress.Text
        Dim model As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
        ' The same text goes to the partner status through SetStatus and to sastatus of the
        ' current answer header, identified by QQAGUID.
        If Not IsNothing(selectedtext) Then
            PartnersSurveysSaveDB.SetStatus(model.QQGUID.ToString, selectedtext, "")
            DBLayer.execute_Command("UPDATE tbl_answerheader set sastatus = '" & Replace(selectedtext, "'", "''") & "' where aID = '" & model.QQAGUID.ToString() & "'")
        End If
    End Sub

    ''' <summary>
    ''' Counts the questions per StatusAnswer and passes one segment per non-empty category to
    ''' ColoredBarResult, in the fixed order OPEN, NR, REQUEST, PASSED, FAILED. PENDING is counted
    ''' but gets no segment.
    ''' </summary>
    Private Sub SetColoredBar()
        Dim open As Integer = 0
        Dim passed As Integer = 0
        Dim failed As Integer = 0
        Dim pending As Integer = 0
        Dim model As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
        Dim request As Integer = 0
        Dim NR As Integer = 0
        For Each question As QuestionModel In model.Questions
            ' Any other StatusAnswer value, such as an empty one, falls through and is not
            ' counted.
            Select Case question.StatusAnswer
                Case "OPEN"
                    open += 1
                Case "PASSED"
                    passed += 1
                Case "FAILED"
                    failed += 1
                Case "NR"
                    NR += 1
                Case "REQUEST"
                    request += 1
                Case "PENDING"
                    pending += 1
            End Select
        Next
        Dim parts As New List(Of ColoredBar.ColorPart)

        If open > 0 Then
            Dim Part As New ColoredBar.ColorPart
            Part.Name = "OPEN"
            Part.TooltipTitle = "OPEN"
            Part.Amount = open
            Part.Backbrush = Brushes.Yellow
            parts.Add(Part)
        End If

        If NR > 0 Then
            Dim Part As New ColoredBar.ColorPart
            Part.Name = "NR"
            Part.TooltipTitle = "not relevant"
            Part.Amount = NR
            Part.Backbrush = Brushes.Gray
            parts.Add(Part)
        End If


        If request > 0 Then
            Dim Part As New ColoredBar.ColorPart
            Part.Name = "REQUEST"
            Part.TooltipTitle = "request new answer"
            Part.Amount = request
            Part.Backbrush = Brushes.White
            parts.Add(Part)
        End If

        If passed > 0 Then
            Dim Part As New ColoredBar.ColorPart
            Part.Name = "PASSED"
            Part.TooltipTitle = "PASSED OK"
            Part.Amount = passed
            Part.Backbrush = Brushes.GreenYellow
            parts.Add(Part)
        End If

        If failed > 0 Then
            Dim Part As New ColoredBar.ColorPart
            Part.Name = "FAILED"
            Part.TooltipTitle = "FAILED, not ok"
            Part.Amount = failed
            Part.Backbrush = Brushes.Red
            parts.Add(Part)
        End If

        ' With no segments the bar is not updated and keeps its previous content. Example: 3
        ' PASSED and 1 NR give two segments, and because nothing is open, requested, failed or
        ' pending, the survey status is set to PASSED.
        If parts.Count > 0 Then
            ColoredBarResult.Update(parts)
            If (request + open + failed + pending) = 0 Then
                ComboboxSurveyProgress.Text = "PASSED"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only works in archive mode on a selected QuestionModel row. Space or P sets PASSED, F sets
    ''' FAILED, R sets REQUEST, O sets OPEN and N sets NR, and any other key leaves the row
    ''' untouched.
    ''' </summary>
    Private Sub KeyUpTrigger(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        Try
            If Me.GetGridMode() = GridMode.ArchivMode Then
                If Not datagrid.SelectedItem Is Nothing Then
                    If datagrid.SelectedItem.GetType() Is GetType(QuestionModel) Then
                        Dim selectedQuestion As QuestionModel = DirectCast(datagrid.SelectedItem, QuestionModel)
                        Dim index As Int32 = datagrid.SelectedIndex
                        If Not IsNothing(selectedQuestion) Then
                            Dim nochange As Boolean = False
                            'Keyevent
                            If e.Key = Key.Space Then
                                selectedQuestion.StatusAnswer = "PASSED"
                            ElseIf e.Key = Key.F Then
                                selectedQuestion.StatusAnswer = "FAILED"
                            ElseIf e.Key = Key.P Then
                                selectedQuestion.StatusAnswer = "PASSED"
                            ElseIf e.Key = Key.R Then
                                selectedQuestion.StatusAnswer = "REQUEST"
                            ElseIf e.Key = Key.O Then
                                selectedQuestion.StatusAnswer = "OPEN"
                            ElseIf e.Key = Key.N Then
                                selectedQuestion.StatusAnswer = "NR"
                            Else
                                nochange = True
                            End If

                            If Not nochange Then
                                datagrid.SelectedItem = selectedQuestion
                                ' The edit is committed and the items are refreshed so the new
                                ' status is shown before SetColoredBar recounts the statuses.
                                datagrid.CommitEdit()
                                datagrid.Items.Refresh()
                                datagrid.BeginEdit()
                                SetColoredBar()
                                'move on to the next question thats not a chapter
                                datagrid.Focus()
                                datagrid.SelectedIndex = index
                                ' Skips the chapter, enumeration and info-text rows that follow
                                ' the current row. Example: if row 2 is current, row 3 is a
                                ' chapter and row 4 is a question, the loop stops at index 3 and
                                ' the step below moves to row 4.
                                While index < (datagrid.Items.Count - 1)
                                    Dim nextQuestion As QuestionModel = DirectCast(datagrid.Items(index + 1), QuestionModel)
                                    If nextQuestion.BehaviourType = QuestionType.Chapter Then
                                        index = index + 1
                                    ElseIf nextQuestion.BehaviourType = QuestionType.Enumeration Then
                                        index = index + 1
                                    ElseIf nextQuestion.BehaviourType = QuestionType.InfoText Then
                                        index = index + 1
                                    Else
                                        Exit While
                                    End If
                                End While
                                ' On the last row the index is not increased, so the selection
                                ' stays there. This also happens when only skipped row types
                                ' follow, which can leave the focus on a chapter row at the end.
                                If index < (datagrid.Items.Count - 1) Then
                                    index = index + 1
                                End If
                                ' Focuses column 1 of the target row before selecting the row
                                ' itself.
                                Dim selected As Microsoft.Windows.Controls.DataGridCell = GetCell(index, 1)
                                selected.Focus()
                                datagrid.SelectedItem = datagrid.Items(index)

                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            QCMsgBox(ex)
        End Try
    End Sub
    Public Shared Function QCVersion() As String
        Return _QCVersion
    End Function

    ''' <summary>
    ''' The survey details window to return to after Save and Quit. ViewAnswers sets it, and when it
    ''' is Nothing the button goes to the home view instead.
    ''' </summary>
    Private refForm As SurveyDetails

    ''' <summary>
    ''' Loads the answer with the given id from the database and shows the Save and Quit button,
    ''' which uses pWindow, if one was given, as the window to return to.
    ''' </summary>
    Public Sub ViewAnswers(ByVal pAnswerId As String, Optional ByRef pWindow As SurveyDetails = Nothing)
        LoadAnswerDB(pAnswerId)
        Me.Focus()
        refForm = pWindow
        ButtonSaveAndQuit.Visibility = Visibility.Visible
    End Sub

    Private Sub ButtonSaveAndQuit_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ButtonSaveAndQuit.Click
        ' An empty company field is filled with the user name and the current time, so the saved
        ' answer always has a company text.
        If Nz(txtCompany.Text, "") = "" Then
            txtCompany.Text = LocalSettings.username & " " & Now
        End If
        saveQuestionnaireToDataBase()   'Existing method
        Dim model As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
        ' The status is written after the questionnaire save and is taken from the combo's current
        ' text.
        SaveAnswerStatus(model, ComboboxSurveyProgress.Text)
        SetHasSelected(False)

        ' Errors while returning to the caller are ignored, so the button below is hidden in every
        ' case.
        Try
            If Not IsNothing(refForm) Then
                refForm.Show()
                refForm.doRefresh()
                refForm.Visibility = Visibility.Visible
                refForm.Activate()
                refForm.Focus()
            Else
                ' go to home window
                NewMenuItem_Click(Nothing, Nothing)
            End If

        Catch ex As Exception

        End Try
        ButtonSaveAndQuit.Visibility = Visibility.Collapsed
    End Sub
    ''' <summary>
    ''' Writes the same status to the answer header, identified by QQAGUID, and to the survey
    ''' partner row, identified by QQGUID. If the first update throws, the second is skipped and the
    ''' error is shown.
    ''' </summary>
    Private Sub SaveAnswerStatus(ByVal qm As Velrifen.QuestionnaireModel, ByVal NewStatus As String)
        Try
            DBLayer.execute_Command("update tbl_answerheader set sastatus = '" & Replace(NewStatus, "'", "''") & "' where aID = '" & qm.QQAGUID.ToString & "'")
            DBLayer.execute_Command("update tbl_survey_partners  set slstatus = '" & Replace(NewStatus, "'", "''") & "' where QQGUID   = '" & qm.QQGUID.ToString & "'")
        Catch ex As Exception
            QCMsgBox(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the Handles clause on automaticSaveTimer_Elapsed follows each new
    ''' timer assigned here.
    ''' </summary>
    Public WithEvents automaticSaveTimer As System.Timers.Timer

    'start the automatic save timer
    Public Sub StartAutomaticSave()
        ' The interval is AUTOSAVESECONDS times 1000 milliseconds when the value parses as a
        ' positive integer. For example, "30" gives 30000 milliseconds, while "0", "-5", "abc" or
        ' a missing value give 60000.
        Dim autosaveSeconds As String = DBLayer.ReadParameter("AUTOSAVESECONDS")
        Dim value As Integer
        If Integer.TryParse(autosaveSeconds, value) Then
            If value > 0 Then
                automaticSaveTimer = New Timers.Timer(value * 1000)
            Else
                automaticSaveTimer = New Timers.Timer(60000)    ' every minute
            End If
        Else
            automaticSaveTimer = New Timers.Timer(60000)    ' every minute
        End If

        ' A System.Timers.Timer resets itself automatically by default, so Elapsed keeps firing
        ' until StopAutomaticSave disables it.
        automaticSaveTimer.Enabled = True
    End Sub
    Public Sub StopAutomaticSave()
        automaticSaveTimer.Enabled = False
    End Sub

    Private Function getQM() As QuestionnaireModel
        Return DirectCast(Me.DataContext, QuestionnaireModel)
    End Function

    ''' <summary>
    ''' Errors are ignored so that a failed autosave never interrupts the user. A questionnaire with
    ''' zero or one question is not saved.
    ''' </summary>
    Public Sub AutomaticSave(ByVal state As Object)
        Try
            Dim model As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
            If model.Questions.Count > 1 Then
                ' Example: description "My Audit" gives Documents\Velrifen\$autosaveMyAudit.qq.
                ' The file is overwritten on every tick for the same description.
                Dim destfilename As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Velrifen", "$autosave" & Me.normalize(model.Description) & ".qq")
                ' _isAnswerMode is passed through, so the autosave writes the questionnaire in the
                ' same mode as the one being edited.
                QuestionnaireSave.SaveQuestionnair(_isAnswerMode, model, destfilename, selectedlanguage, False, True)
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub automaticSaveTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles automaticSaveTimer.Elapsed
        ' Elapsed runs on a thread-pool thread, so the save is posted through uiContext to run
        ' where DataContext can be read. uiContext has to hold the UI thread's
        ' SynchronizationContext before the timer is started.
        uiContext.Post(AddressOf AutomaticSave, Nothing)
    End Sub
    Private Sub mbDBReorg_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)


        ' Each click opens a separate, non-modal reorganization window.
        Dim reorgWindow As New Reorg
        reorgWindow.Show()


    End Sub
    Private Sub mbExportContainer_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        ' A missing parameter is treated as off. Any casing of ON enables the export.
        Dim containerExport As String = DBLayer.ReadParameter("CONTAINEREXPORT")
        If IsNothing(containerExport) Then containerExport = ""
        If containerExport.ToUpper = "ON" Then
            Dim rs As Recordset = DBLayer.execute_Query("SELECT tbl_langlist.isocode, tbl_langlist.active_data " + _
                                                            "FROM(tbl_langlist) " + _
                                                            "WHERE (((tbl_langlist.active_data)=True));")
            ' When no language is active the recordset starts at EOF, and nothing is exported and
            ' no message is shown.
            If Not IsNothing(rs) AndAlso Not rs.EOF Then
                rs.MoveFirst()
                While Not rs.EOF
                    Dim isoCode As String = CStr(rs.Fields("isocode").Value)
                    ' ExportContainer runs once for each active language, in the order the query
                    ' returns them.
                    ExportContainer(isoCode)
                    rs.MoveNext()
                End While
            End If
        Else
            QCMsgBox("Container Export function is not activated in this version.")
        End If
    End Sub
End Class
