' Switches the questionnaire grid between an editing view and an answering view, opens
' questionnaire files through file dialogs, and saves through several menu entries. SetGridMode is
' the central step: it reads the QuestionnaireModel from the window's DataContext, forces the
' answering layout for archived or deleted questionnaires, updates the model's mode, and then sets
' column visibility, read-only flags, context menu entries, the window title and the questionnaire
' language. switchAnswerMode flips the shared _isAnswerMode field, offers to save changed answers
' when leaving the answering view, picks a row style and then calls SetGridMode. Grid selection
' and the question-type combo rebuild the row details template through UpdateGridTemplate.
Imports velrifen.ws
Imports Microsoft.Windows
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Path
Imports System.Runtime.InteropServices.Marshal

Imports Microsoft.Win32
Imports System.Web.Services.Protocols


Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow


    ''' <summary>
    ''' Full path of the last file confirmed in any of the open dialogs; each open handler sets it
    ''' just before calling its load method, and a cancelled dialog leaves it unchanged.
    ''' </summary>
    Private _currentEditing As String





    ''' <summary>
    ''' isAnswerMode = True means the answering view (answer column shown, questions read-only)
    ''' and False means the question-editing view. Everything below relies on that meaning.
    ''' </summary>
    Private Sub SetGridMode(ByVal isAnswerMode As Boolean)
        ' Every later step reads and writes this one model instance, so the window's DataContext
        ' must already hold the questionnaire before this is called.
        Dim QModel As QuestionnaireModel = Me.DataContext

        ' The save-and-quit button is shown only in archive mode; deleted questionnaires hide it
        ' like every other mode.
        If QModel.QuestionnaireMode <> QuestionnaireModel.ModeTypes.ArchiveMode Then
            ButtonSaveAndQuit.Visibility = Windows.Visibility.Collapsed
        Else
            ButtonSaveAndQuit.Visibility = Windows.Visibility.Visible
        End If

        ' Archived and deleted questionnaires override the caller's argument: isAnswerMode is
        ' forced to True, so the rest of the method always builds the locked answering layout for
        ' them. The notice appears only when the ARCHIVEDQCANNOT parameter reads "YES"; its
        ' default is "NO".
        If (QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Or QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.Deleted) Then
            isAnswerMode = True
            If DBLayer.ReadParameter("ARCHIVEDQCANNOT", "NO") = "YES" Then
                QCMsgBox("Archived questionnaire cannot be changed",
                         LogTypes.LogTypInformation)
            End If
            RecordGridMode(GridMode.ArchivMode, False)
            SetColoredBar()
            helpFlag = "#archive"
        End If

        ' The model's mode changes only when it disagrees with the requested view. Example:
        ' EditMode with isAnswerMode True becomes AnswerMode; a second call with True matches
        ' neither test. Archived and deleted modes match neither test either, so they are never
        ' turned into EditMode or AnswerMode here.
        If QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode And isAnswerMode Then
            QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.AnswerMode
            RecordGridMode(GridMode.AnswerMode, False)
            helpFlag = "#answer"
        End If
        If QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.AnswerMode And Not isAnswerMode Then
            QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode
            RecordGridMode(GridMode.EditMode, False)
            helpFlag = "#edit"
        End If

        Try

            ' Stored so the next switchAnswerMode call can invert the current view.
            _isAnswerMode = isAnswerMode

            ' Row details (the inner grid for choice questions) are available only while editing,
            ' and then only for the selected row.
            datagrid.RowDetailsVisibilityMode = IIf(isAnswerMode = True, Microsoft.Windows.Controls.DataGridRowDetailsVisibilityMode.Collapsed _
                                               , Microsoft.Windows.Controls.DataGridRowDetailsVisibilityMode.VisibleWhenSelected)

            ' The answering view shows the answer column and the read-only company label; the
            ' editing view shows the question-type column, the editable company box and the
            ' language combo. Both company controls receive the same description so switching
            ' views keeps the text.
            gcAnswer.Visibility = IIf(isAnswerMode = False, Visibility.Hidden _
                                 , Visibility.Visible)
            gcBehaviourType.Visibility = IIf(isAnswerMode = True, Visibility.Hidden _
                                , Visibility.Visible)
            txtCompany.Visibility = IIf(isAnswerMode = True, Visibility.Hidden _
                                , Visibility.Visible)
            txtCompany.Text = QModel.Description

            lblCompanyText.Visibility = IIf(isAnswerMode = False, Visibility.Hidden _
                                , Visibility.Visible)
            lblCompanyText.Text = QModel.Description
            LangCombo.Visibility = IIf(isAnswerMode = True, Visibility.Collapsed _
                                , Visibility.Visible)
            LanguageFlag.Visibility = IIf(isAnswerMode = True, Visibility.Visible _
                                , Visibility.Collapsed)
            LangComboLoadLanguages(QModel.LANGUAGE)
            ' Later checks override earlier ones in order. While editing, the button stays
            ' collapsed unless there are no questions or a single empty question, which makes it
            ' Hidden. Archived or deleted questionnaires always end collapsed.
            btnSaveYAnswer.Visibility = Visibility.Collapsed
            If isAnswerMode And QuestionModel.answerChanged Then btnSaveYAnswer.Visibility = Visibility.Visible
            If QModel.Questions.Count = 0 Then btnSaveYAnswer.Visibility = Visibility.Hidden
            If (QModel.Questions.Count = 1) Then
                If (QModel.Questions.Item(0).QuestionText = "") Then
                    btnSaveYAnswer.Visibility = Visibility.Hidden
                End If
            End If
            If (QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Or QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.Deleted) Then
                btnSaveYAnswer.Visibility = Visibility.Collapsed
            ElseIf isAnswerMode Then
                ' Visible as soon as any question has an answer, Hidden when none has. Example:
                ' answers "", "yes" give Hidden, then Visible and the loop stops. With no
                ' questions the loop does not run, so the Hidden set above stands.
                For Each item As QuestionModel In QModel.Questions
                    If item.AnswerText = "" Then
                        btnSaveYAnswer.Visibility = Visibility.Hidden
                    Else
                        btnSaveYAnswer.Visibility = Visibility.Visible
                        Exit For
                    End If
                Next

            End If


            ' The adopt-answer button exists only in the answering view and never for archived or
            ' deleted questionnaires.
            btnAdoptAnswer.Visibility = IIf(isAnswerMode, Visibility.Visible, Visibility.Collapsed)
            If (QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Or QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.Deleted) Then
                btnAdoptAnswer.Visibility = Visibility.Collapsed
            End If
            'CTRL+I oder Leertaste: ContextMenü für Fragenbearbeitungsschaltflächen anzeigen
            Dim menu As ContextMenu = FindResource("MyContextMenu")
            ' Question-editing entries receive isAnswerMode and the answer-loading entries receive
            ' Not isAnswerMode, so each group follows one view; how the flag and the optional last
            ' argument map to visibility is decided by ContextMenuSetVisibility. Three entries are
            ' passed Visibility.Collapsed instead of a flag.
            If Not menu Is Nothing Then
                ContextMenuSetVisibility(menu, "btnInsertquestion", isAnswerMode, True)
                ContextMenuSetVisibility(menu, "btnQuestiondetails", isAnswerMode, True)
                ContextMenuSetVisibility(menu, "btnInsertAbove", isAnswerMode)
                ContextMenuSetVisibility(menu, "btnInsertBlow", isAnswerMode)
                ContextMenuSetVisibility(menu, "btnDelete", isAnswerMode)
                ContextMenuSetVisibility(menu, "btnLoadQuestionsFromFile", isAnswerMode)
                ContextMenuSetVisibility(menu, "btnLeveldown", isAnswerMode)
                ContextMenuSetVisibility(menu, "btnLevelup", isAnswerMode)

                ContextMenuSetVisibility(menu, "btnrenmubring", isAnswerMode)

                ContextMenuSetVisibility(menu, "btnLoadAnsersFromFile", Not isAnswerMode)
                ContextMenuSetVisibility(menu, "btnLoadAnsersFromList", Visibility.Collapsed)
                ContextMenuSetVisibility(menu, "btnselectanswersfromDB", Not isAnswerMode, True)
                ContextMenuSetVisibility(menu, "btnloadanswersfromarchive", Visibility.Collapsed)
                ContextMenuSetVisibility(menu, "btnloadnewestanswersfromarchive", Visibility.Collapsed)


            End If

            If (QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Or QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.Deleted) Then
                btnOpenForAnswer.Visibility = Visibility.Collapsed
            Else
                btnOpenForAnswer.Visibility = Visibility.Visible
                ' The toggle caption names the view the button will switch to: "Edit" while
                ' answering, "Answer" while editing, each with an English fallback when no
                ' translation exists.
                txtButtonCaption.Text = IIf(isAnswerMode, TranslateHelper.Translate(TranslationConstants.TXT_EDIT, selectedlanguage, "Edit"), TranslateHelper.Translate(TranslationConstants.TXT_ANSWER, selectedlanguage, "Answer"))
            End If

            Dim windowTitle As String
            If isAnswerMode Then
                ' The answerer's company and name appear in the title only when they differ from
                ' the local company or user and a company and GUID are present; otherwise the
                ' questionnaire's own company is shown. VB's And evaluates both sides here.
                If (LocalSettings.company <> QModel.QQACompany Or LocalSettings.username <> QModel.QQAName) _
                    And (QModel.QQACompany <> "" And QModel.QQAGUID.ToString <> "") Then
                    windowTitle = TranslateHelper.Translate(TranslationConstants.TXT_ANSWERED_QUESTIONNIRE, selectedlanguage, "VELRIFEN - Answered questionnaire") + "   " + QModel.QQACompany + ", " + QModel.QQAName
                Else
                    windowTitle = TranslateHelper.Translate(TranslationConstants.TXT_ANSWER_QUESTIONNIRE, selectedlanguage, "VELRIFEN - Answer questionnaire") + "   " + QModel.QQCompany
                End If
            Else
                windowTitle = TranslateHelper.Translate(TranslationConstants.TXT_EDIT_QUESTIONNIRE, selectedlanguage, "VELRIFEN - Edit questionnaire") + "  " + QModel.QQCompany
            End If
            Me.Title = windowTitle

            'Not in AnswerMode
            gcQuestionId.IsReadOnly = isAnswerMode
            ' Question id and text become read-only while answering, and new rows can be added
            ' only while editing.
            gcQuestionText.IsReadOnly = isAnswerMode
            datagrid.CanUserAddRows = Not isAnswerMode
            'gcResult
            If QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode Or QModel.QuestionnaireMode = QuestionnaireModel.ModeTypes.Deleted Then
                'Archive mode
                datagrid.IsReadOnly = False
                ' Archived or deleted: answers are locked while the result column and its colored
                ' bar appear and stay editable. Otherwise results are collapsed and answers and
                ' question types are editable. The grid itself stays editable in both branches, so
                ' the column flags decide what can change.
                gcAnswer.IsReadOnly = True
                gcResult.Visibility = Visibility.Visible
                gcResult.IsReadOnly = False
                ColoredBarResult.Visibility = Visibility.Visible
            Else
                gcResult.Visibility = Visibility.Collapsed
                datagrid.IsReadOnly = False
                gcAnswer.IsReadOnly = False
                gcBehaviourType.IsReadOnly = False
                ColoredBarResult.Visibility = Visibility.Collapsed
            End If

            ' Without a valid CheckLicense both license menu items are disabled or hidden.
            mbActivation.IsEnabled = CheckLicense

            If Not CheckLicense Then
                mbActivation.Visibility = Visibility.Hidden
                mbRL.Visibility = Visibility.Hidden
            End If


            ' Language resolution order: the model's LANGUAGE (uppercased), then the shared
            ' QMLanguage, then the local setting, where 1 gives "EN" and anything else "DE".
            ' Example: empty model language, empty QMLanguage and setting 2 give "DE", which
            ' SetQuestionnaireLanguage then stores on the model.
            comboBoxLanguage = QModel.LANGUAGE.ToUpper()
            If comboBoxLanguage = "" Then
                If QMLanguage = "" Then 'must be changed later if more than 2 languages = then very important

                    If LocalSettings.LANGUAGE = 1 Then
                        comboBoxLanguage = "EN"
                    Else
                        comboBoxLanguage = "DE"
                    End If

                    SetQuestionnaireLanguage(comboBoxLanguage, True)
                Else
                    comboBoxLanguage = QMLanguage.ToUpper()
                    SetQuestionnaireLanguage(QMLanguage, True)
                End If
            End If
            ' ItemsSource is reassigned last so the grid rebinds after all column and template
            ' changes.
            SetLanguageFlag(comboBoxLanguage)
            datagrid.ItemsSource = QModel.Questions
        Catch ex As Exception
            ' Any failure during the layout update is reported in a message box instead of
            ' propagating; settings applied before the failing step stay in effect.
            QCMsgBox("Unexpected Velrifen Error: " & ex.Message, LogTypes.LogTypeError)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the language of a questionnaire that has questions asks for confirmation. Yes saves
    ''' the current questionnaire in edit mode, reloads its questions for the new language, appends
    ''' the language code to the description and assigns a new GUID, so the translated questionnaire
    ''' is stored separately from the original. No leaves the model unchanged, but the spell-check
    ''' language and the flag below still follow pLanguage.
    ''' </summary>
    Public Sub SetQuestionnaireLanguage(pLanguage As String, Optional Check As Boolean = True)
        Dim QModel As QuestionnaireModel = Me.DataContext
        Dim Answer As MsgBoxResult

        ' The comparison is case-sensitive, so "en" against a stored "EN" still counts as a change
        ' and can trigger the prompt.
        If QModel.LANGUAGE = pLanguage Then Check = False

        If QModel.QCount > 0 And Check Then 'must be changed later if more than 2 languages = then very important
            Answer = QCMsgBoxQ(TranslateHelper.Translate(TranslationConstants.WARNING_CHANGE_LANG), TranslateHelper.Translate("Translation"), DisplayTypes.DisplayYesNo)
            If Answer = MsgBoxResult.Yes Then
                Dim oldGuid As Guid?
                oldGuid = QModel.QQGUID
                QModel.saveToDataBase(False, QuestionnaireModel.ModeTypes.EditMode)
                reload_Questions(QModel, pLanguage)
                If Not IsNothing(QModel) Then
                    QModel.Description = QModel.Description + " " + pLanguage.ToUpper()
                    QModel.LANGUAGE = pLanguage.ToUpper()
                    ' A fresh GUID keeps the next save from overwriting the questionnaire saved
                    ' just before the reload.
                    QModel.QQGUID = Guid.NewGuid()
                    txtCompany.Text = QModel.Description
                End If
            End If
        Else

            ' No prompt path: an empty questionnaire or an unchanged language is simply recorded,
            ' including in the shared QMLanguage that SetGridMode falls back to.
            QMLanguage = pLanguage
            QModel.LANGUAGE = pLanguage
        End If

        ' Spell checking depends only on the SPELLCHECK parameter being "ON". The grid language is
        ' set for de, en, es and fr, matched case-insensitively; any other code keeps the grid's
        ' previous language.
        If DBLayer.ReadParameter("SPELLCHECK") = "ON" Then


            SpellCheck = True
            If QModel.LANGUAGE.ToLower = "de" Then
                datagrid.Language = System.Windows.Markup.XmlLanguage.GetLanguage("de-DE")
            ElseIf QModel.LANGUAGE.ToLower = "en" Then
                datagrid.Language = System.Windows.Markup.XmlLanguage.GetLanguage("en-US")
            ElseIf QModel.LANGUAGE.ToLower = "es" Then
                datagrid.Language = System.Windows.Markup.XmlLanguage.GetLanguage("es-ES")
            ElseIf QModel.LANGUAGE.ToLower = "fr" Then
                datagrid.Language = System.Windows.Markup.XmlLanguage.GetLanguage("fr-FR")
            End If
        Else
            SpellCheck = False
        End If
        SetLanguageFlag(pLanguage)
    End Sub


    Private Sub Thumb_DragDelta(sender As Object, e As Primitives.DragDeltaEventArgs)
        ' Subtracting the drag offset makes the answer column shrink when the thumb moves right:
        ' width 300 and a change of +20 give 280 pixels, always stored as a fixed pixel width.
        gcAnswer.Width = New Microsoft.Windows.Controls.DataGridLength(gcAnswer.ActualWidth - e.HorizontalChange, Microsoft.Windows.Controls.DataGridLengthUnitType.Pixel)
    End Sub

    'Previously when used a Primitives datagrid in customcontrol this code was acutomaticly called when extend or minimize selectedItem
    'but with windows.controls.Datagrid it must be manuall called
    Private Sub datagrid_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles datagrid.SelectionChanged
        ' Only QuestionModel rows choose a template; any other selected item, such as the new-row
        ' placeholder, leaves the current row details untouched.
        If datagrid.IsReadOnly Then Return
        If datagrid.SelectedItem IsNot Nothing Then
            If datagrid.SelectedItem.GetType Is GetType(QuestionModel) Then

                Dim m As QuestionModel = datagrid.SelectedItem
                If Not m Is Nothing Then
                    UpdateGridTemplate(m.BehaviourType)
                End If
            End If
        End If
    End Sub

    Private Sub datagrid_CellEditEndingAfterRightClick(sender As Object, e As Microsoft.Windows.Controls.DataGridCellEditEndingEventArgs)
        ' The flag suppresses exactly one edit commit: the first edit ending after it is set is
        ' cancelled and the flag is cleared.
        If rightclicked Then
            e.Cancel = True
            rightclicked = False
        End If
    End Sub

    ''' <summary>
    ''' Shared across every MainWindow instance; holds the last language recorded without a prompt
    ''' and serves as SetGridMode's fallback when the model has none.
    ''' </summary>
    Public Shared QMLanguage As String
    Private Sub BehaviourTypeComboBox_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim combo As ComboBox = sender
        ' The combo's items are enum-to-text pairs whose key is the question type. The template is
        ' updated before the type is written so choice options appear at once; choosing InfoText
        ' renumbers levels starting from the selected question. Any exception leaves e.Handled
        ' False so the event keeps routing.
        Dim item As KeyValuePair(Of System.Enum, String) = combo.SelectedItem
        Dim type As QuestionType = item.Key

        UpdateGridTemplate(type)

        Try
            Dim obj As Object = datagrid.CurrentCell.Item
            obj.behaviourtype = type
            If type = QuestionType.InfoText Then
                Dim qitem As QuestionModel = datagrid.SelectedItem
                Dim QM As QuestionnaireModel
                QM = datagrid.DataContext
                QM.levelReNumbering(qitem)
            End If
            e.Handled = True
        Catch Ex As Exception
            e.Handled = False

        End Try

    End Sub
    Private Sub ComboBoxResult_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        Dim combo As ComboBox = sender
        ' Result items pair a status key with display text. The comparison keeps reselecting the
        ' same status from committing, refreshing the whole grid and restarting the edit; on a
        ' real change the colored bar is recalculated afterwards.
        Dim item As KeyValuePair(Of String, String) = combo.SelectedItem
        Dim type As String = item.Key

        If datagrid.CurrentCell.Item.StatusAnswer <> type Then

            datagrid.CurrentCell.Item.StatusAnswer = type
            datagrid.CommitEdit()
            datagrid.Items.Refresh()

            datagrid.BeginEdit()
            SetColoredBar()
        End If

        e.Handled = True
    End Sub

    Private Sub UpdateGridTemplate(ByVal type As QuestionType)

        ' Only SingleChoice and MultiChoice questions get the inner grid as row details; every
        ' other type clears the template. UpdateLayout applies the change immediately.
        datagrid.RowDetailsTemplate = FindResource("InnerGrid")

        If type = QuestionType.SingleChoice Or type = QuestionType.MultiChoice Then

            datagrid.RowDetailsTemplate = FindResource("InnerGrid")
            datagrid.UpdateLayout()

        Else
            datagrid.RowDetailsTemplate = Nothing
            datagrid.UpdateLayout()

        End If

    End Sub

    Private Sub btnOpenForAnswer_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        switchAnswerMode()
        e.Handled = True

    End Sub

    Private Sub switchAnswerMode()

        ' Without a grid nothing toggles, so _isAnswerMode and the view stay in step.
        If Not datagrid Is Nothing Then

            Dim model As QuestionnaireModel = Me.DataContext

            ' Flipped first, so the branches below describe the view being entered. Leaving the
            ' answering view with changed answer text asks to save; answerChanged is cleared
            ' whether the user saves or not, so SetGridMode will not show the save-answer button
            ' for discarded changes. Rows can be deleted only while editing, and the colored row
            ' style is used only when colorstatus is on.
            _isAnswerMode = Not _isAnswerMode

            If _isAnswerMode = False Then
                helpFlag = "#edit"
                If YesNoAnswer.textChanged Then
                    Dim Answer As MsgBoxResult

                    Answer = QCMsgBoxQ(TranslateHelper.Translate(TranslationConstants.SAVE_ANSWER_QUESTION, selectedlanguage, "SAVE ANSWER QUESTION"), "", DisplayTypes.DisplayYesNo)
                    If Answer = MsgBoxResult.Yes Then ' user wants to save

                        saveQuestionnaireToDataBase()
                        YesNoAnswer.textChanged = False
                    End If
                    QuestionModel.answerChanged = False
                End If
                datagrid.RowStyle = FindResource("DataGridDemoRowStyle")
                datagrid.CanUserDeleteRows = True
            Else
                helpFlag = "#answer"
                If LocalSettings.colorstatus = True Then
                    datagrid.RowStyle = FindResource("DataGridDemoRowStyleColorActivated")
                Else
                    datagrid.RowStyle = FindResource("DataGridDemoRowStyle")
                End If
                datagrid.CanUserDeleteRows = False
            End If


            SetGridMode(_isAnswerMode)



        End If

    End Sub
    Private Sub OpenMenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.FileName = "Document"
        ' With allowALL the combined entry also matches CSV and XLS files and a CSV entry is
        ' added; otherwise only PDF and .qq files are offered.
        If allowALL Then
            dlg.Filter = TranslateHelper.Translate(TranslationConstants.ALL_SUPPORTED_FILES, selectedlanguage, "All supported files") + "|*.pdf;*.qq;*.csv;*.xls|PDF|*.pdf|Questionnaire Template|*.qq|CSV |*.csv" ' Filter files by extension
        Else
            dlg.Filter = TranslateHelper.Translate(TranslationConstants.ALL_SUPPORTED_FILES, selectedlanguage, "All supported files") + "|*.pdf;*.qq|PDF|*.pdf|Questionnaire Template|*.qq" ' Filter files by extension
        End If

        ' Documents\Velrifen is created if missing so the dialog can always start there.
        Dim Ordner As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) + "\Velrifen\"
        If Not System.IO.Directory.Exists(Ordner) Then
            System.IO.Directory.CreateDirectory(Ordner)
        End If
        dlg.InitialDirectory = Ordner


        ' ShowDialog returns a nullable Boolean; only an explicit confirmation compares equal to
        ' True, so cancelling loads nothing and keeps _currentEditing.
        Dim result? As Boolean = dlg.ShowDialog()
        If result = True Then
            Dim filename As String = dlg.FileName
            _currentEditing = filename
            LoadFile(filename)
            SetHasSelected(False)

        End If
    End Sub

    Private Sub OpenMenuItemCsv_Click(sender As Object, e As RoutedEventArgs)

        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.FileName = "Document"
        ' Every entry of this filter matches only *.csv files.
        dlg.Filter = "(*.csv or *.csv)|*.csv;*.csv| Questioner Template|*.csv|Questioner Answers|*.csv|csv File|*.csv"

        Dim Ordner As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) + "\Velrifen\"
        If Not System.IO.Directory.Exists(Ordner) Then
            System.IO.Directory.CreateDirectory(Ordner)
        End If
        dlg.InitialDirectory = Ordner


        Dim result? As Boolean = dlg.ShowDialog()
        If result = True Then
            Dim filename As String = dlg.FileName
            _currentEditing = filename
            LoadFileCSV(filename)

            SetHasSelected(False)

        End If
    End Sub
    Private Sub OpenMenuItemExcel_Click(sender As Object, e As RoutedEventArgs)

        If CheckLicense Then
            Dim isactive As Boolean
            ' Active when the expiry date is at least one whole day ahead or the OpenCallAPI
            ' feature is licensed. Days truncates toward zero: 3 days 2 hours ahead gives 3 and
            ' passes, 10 hours ahead gives 0 and fails unless the feature is set. An inactive
            ' license prompts for activation; only a successful activation continues to the
            ' dialog.
            isactive = (Not (Lizenz.ExpireDate.Subtract(Now).Days <= 0) Or Lizenz.Feature(Lizenz.Features.OpenCallAPI))

            If Not isactive Then
                QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_PLZ_REGISTER, selectedlanguage, "Please register"))
                Dim f As FormActivation
                f = New FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
                f.ShowDialog()
                If f.isactive Then
                    readFeatures()
                Else
                    Return
                End If
            End If

        Else
            ' Same test without any prompt; an inactive license returns silently before the dialog
            ' opens.
            If Lizenz.ExpireDate.Subtract(Now).Days > 0 Or Lizenz.Feature(Lizenz.Features.OpenCallAPI) Then
                readFeatures()
            Else
                Return
            End If
        End If

        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.FileName = "Document"
        ' The first entry matches both .xls and .xlsx; the others match .xlsx only.
        dlg.Filter = "(*.xlsx or *.xls)|*.xls;*.xlsx" + _
                     "| Excel files|*.xlsx|Excel files|*.xlsx|Excel File|*.xlsx"

        Dim Ordner As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\Velrifen\"
        If Not System.IO.Directory.Exists(Ordner) Then
            System.IO.Directory.CreateDirectory(Ordner)
        End If
        dlg.InitialDirectory = Ordner


        Dim result? As Boolean = dlg.ShowDialog()
        If result = True Then
            Dim filename As String = dlg.FileName
            _currentEditing = filename
            LoadFileExcel(filename)

            SetHasSelected(False)

        End If
    End Sub

    Private Sub SaveMenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Saves to the database first and then calls SaveAsQuestionnair; the e-mail variant below
        ' differs only by passing True as its first argument.
        saveQuestionnaireToDataBase(True)
        SaveAsQuestionnair(False, Nothing)
        SetHasSelected(False)

    End Sub

    Private Sub SaveMenuItemDB_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        SaveToDatabaseWithDescription()

    End Sub
    Private Sub SaveToDatabaseWithDescription()

        ' An empty description is replaced by the user name and the current time, so this path
        ' doesn't save without a description.
        If Nz(txtCompany.Text, "") = "" Then
            txtCompany.Text = LocalSettings.username + " " + Now()
        End If
        saveQuestionnaireToDataBase()

        SetHasSelected(False)
    End Sub
    Private Sub SaveMenuItemDBQQ_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Uses the same arguments as the save made before a language change in
        ' SetQuestionnaireLanguage.
        saveQuestionnaireToDataBase(False, QuestionnaireModel.ModeTypes.EditMode)
        SetHasSelected(False)

    End Sub

    Private Sub btnSaveQuestionnaireAndSendEmailMenuItem_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)

        saveQuestionnaireToDataBase(True)
        SaveAsQuestionnair(True, Nothing)
        SetHasSelected(False)
    End Sub

End Class
