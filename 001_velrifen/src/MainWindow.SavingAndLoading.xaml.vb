' Saves and loads questionnaires for the main window as .qq templates, .qqa answer files, PDF,
' Excel, CSV or database records. The save paths all start from the QuestionnaireModel in
' DataContext and stamp it with contact details from LocalSettings. Each then takes either a
' caller-given path or one chosen in a save dialog that opens in a subfolder of the user's
' Documents folder, and passes the model to a format-specific writer. Most file saves keep the
' bare file name in the shared savedFileName field, and each file-save method ends by refreshing
' the files combo box. Loading runs LoadFile, then LoadFileByFormat, which routes on the file name
' and then sets the language, remembers the file and switches the grid to answer mode.
Imports System.Windows.Threading
Imports System.Media
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Tooltip
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows
Imports System.Xml.XPath
Imports Microsoft.Win32
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Windows.Input
Imports System.Diagnostics
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Reflection
Imports velrifen.ws

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow

#Region "Declarations"

    ' Design-/AnswerMode
    'Last saved file
    Private Shared savedFileName As String
    ' Language in which template is saved

#End Region

    ''' <summary>
    ''' Opens the Excel save dialog only if the licence has more than zero whole days left or
    ''' includes the CustomerSave feature. TimeSpan.Days truncates, so 23 hours left counts as 0 and
    ''' is blocked.
    ''' </summary>
    Private Sub SaveMenuItemExcel_Click(sender As Object, e As RoutedEventArgs)
        ' When CheckLicense is set, a blocked user is asked to register and shown the activation
        ' dialog. If activation succeeds, the features are reloaded and the save goes ahead
        ' without checking the licence again.
        If CheckLicense Then
            If Not (Lizenz.ExpireDate.Subtract(Now).Days > 0 Or Lizenz.Feature(Lizenz.Features.CustomerSave)) Then
                QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_PLZ_REGISTER, selectedlanguage, "Please register"))
                Dim t As New FormActivation(selectedlanguage, LocalSettings.helpURL, helpFlag, LocalSettings.helpbrowser)
                t.ShowDialog()
                If t.isactive Then
                    readFeatures()
                Else
                    Exit Sub
                End If
            End If
        Else
            ' With CheckLicense off, a blocked user gets no prompt and the save is silently
            ' skipped.
            If Not (Lizenz.ExpireDate.Subtract(Now).Days > 0 Or Lizenz.Feature(Lizenz.Features.CustomerSave)) Then
                Exit Sub
            Else
                readFeatures()
            End If
        End If

        SaveAsQuestionnairExcel()
        ' Clears the selection state once the export has run, whether it succeeded or the dialog
        ' was cancelled.
        SetHasSelected(False)

    End Sub

    ''' <summary>
    ''' CSV export has no licence check, unlike the Excel menu item above.
    ''' </summary>
    Private Sub SaveMenuItemCsv_Click(sender As Object, e As RoutedEventArgs)
        SaveAsQuestionnairCsv()
        SetHasSelected(False)

    End Sub

    ''' <summary>
    ''' Strips answers whose AnswerText is Nothing from single- and multiple-choice questions and
    ''' returns True if at least one was removed. Other question types are left untouched, and an
    ''' empty string counts as text, so it is kept.
    ''' </summary>
    Private Function DeleteEmptyEntries(ByRef pQuestionnaire As QuestionnaireModel) As Boolean
        DeleteEmptyEntries = False
        For Each question As QuestionModel In pQuestionnaire.Questions
            Select Case question.BehaviourType
                Case QuestionType.SingleChoice
                    ' Walks backwards so that RemoveAt only shifts items already visited. With
                    ' answers [a, Nothing, c], i=2 keeps c, i=1 removes the Nothing, and i=0 keeps
                    ' a, leaving [a, c].
                    For i As Integer = question.Answers.Count - 1 To 0 Step -1
                        If IsNothing(question.Answers(i).AnswerText) Then
                            question.Answers.RemoveAt(i)
                            DeleteEmptyEntries = True
                        End If
                    Next i
                Case QuestionType.MultiChoice
                    For i As Integer = question.Answers.Count - 1 To 0 Step -1
                        If IsNothing(question.Answers(i).AnswerText) Then
                            question.Answers.RemoveAt(i)
                            DeleteEmptyEntries = True
                        End If
                    Next i
            End Select
        Next
    End Function

    ''' <summary>
    ''' SaveAsQuestionnair
    ''' </summary>
    Sub SaveAsQuestionnair(sendEmail As Boolean, Optional givenFileName As String = Nothing)
        ' Any exception from the dialog, the writers or the mail step is reported with the target
        ' file name. The combo box refresh after the Try still runs on success, cancel and error.
        Try
            ' Nothing is saved until the grid exists, so an early call does nothing except refresh
            ' the combo box.
            If datagrid IsNot Nothing Then
                Dim qm As QuestionnaireModel
                qm = DirectCast(DataContext, QuestionnaireModel)
                If qm IsNot Nothing Then
                    ' Before any format is written, empty lines and empty choice answers are
                    ' removed from the model itself. The on-screen questionnaire changes too, even
                    ' if the dialog is cancelled afterwards.
                    qm.RemoveEmptyLines()
                    qm.QQCompany = LocalSettings.company
                    qm.QQName = LocalSettings.username
                    qm.QQEmail = LocalSettings.email
                    qm.QQTelphone = LocalSettings.telephone
                    ' Records the running assembly's version in the model so that the saved file
                    ' carries the program version that wrote it.
                    qm.QCVERSION = System.Reflection.Assembly.GetAssembly(Me.GetType).GetName.Version.ToString
                    DeleteEmptyEntries(qm)
                    If givenFileName Is Nothing Then
                        'no file given, so we must ask
                        Dim sfd As New Microsoft.Win32.SaveFileDialog
                        ' Suggests the questionnaire description, passed through normalize, as the
                        ' default file name.
                        sfd.FileName = normalize(qm.Description)
                        ' Excel and CSV appear as dialog choices only when allowALL is set or the
                        ' CANSAVEASEXCEL parameter is "YES", which is also its default when the
                        ' parameter is missing.
                        If allowALL Or DBLayer.ReadParameter("CANSAVEASEXCEL", "YES") = "YES" Then
                            sfd.Filter =
                           "PDF|*.pdf|Questionnaire Template|*.qq|Questionnaire Answer|*.qqa|MS Excel|*.xls|CSV |*.csv"
                        Else
                            sfd.Filter =
                           "PDF|*.pdf|Questionnaire Template|*.qq|Questionnaire Answer|*.qqa"
                        End If
                        Dim qqdir As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) _
                           + "\Velrifen\"
                        ' The dialog starts in Documents\Velrifen, which is created on first use.
                        If Not System.IO.Directory.Exists(qqdir) Then
                            System.IO.Directory.CreateDirectory(qqdir)
                        End If
                        sfd.InitialDirectory = qqdir

                        If sfd.ShowDialog = True Then
                            Dim targetFile As String
                            targetFile = sfd.FileName
                            ' Keeps only the part after the last backslash. For
                            ' "C:\Docs\survey.qq", LastIndexOf gives 7 and the length is 15, so
                            ' Substring(8, 7) returns "survey.qq". A path with no backslash gives
                            ' -1, and the whole string is kept.
                            savedFileName = targetFile.Substring(targetFile.LastIndexOf("\") + 1, targetFile.Length - targetFile.LastIndexOf("\") - 1)
                            Dim extension As String
                            ' Upper-cases the extension so that the Select Case below matches
                            ' whatever case the user typed.
                            extension = Path.GetExtension(savedFileName).ToUpper
                            Select Case extension
                                ' Templates and answer files share one writer. _isAnswerMode
                                ' decides which kind is written, not the extension chosen.
                                Case ".QQ", ".QQA"
                                    If qm.QQGUID.ToString = "" Then
                                        qm.QQGUID = System.Guid.NewGuid()
                                    End If
                                    Dim qmLang As String
                                    qmLang = QMLanguage
                                    ' If no questionnaire language is set, the app language
                                    ' decides: LocalSettings.LANGUAGE = 1 gives "EN", and any
                                    ' other value gives "DE".
                                    If qmLang = "" Then
                                        If LocalSettings.LANGUAGE = 1 Then
                                            qmLang = "EN"
                                        Else
                                            qmLang = "DE"
                                        End If
                                    End If
                                    qm.LANGUAGE = qmLang
                                    QuestionnaireSave.SaveQuestionnair(_isAnswerMode, qm, targetFile, selectedlanguage, True, False)
                                Case ".XLS"
                                    ' The Excel and CSV branches call the dedicated exporters with
                                    ' the chosen path. Those exporters refresh the combo box
                                    ' themselves, and this method refreshes it again at the end.
                                    SaveAsQuestionnairExcel(sfd.FileName)
                                    SetHasSelected(False)
                                Case ".PDF"
                                    SavePDFfile(qm, sfd.FileName)
                                Case ".CSV"
                                    SaveAsQuestionnairCsv(sfd.FileName)
                                    SetHasSelected(False)
                            End Select
                            ' The mail attaches the chosen file whatever its format. The file is
                            ' opened in its associated viewer only when it is a PDF and no mail is
                            ' sent.
                            If sendEmail Then
                                FsendEmailByOutlook(qm.QQEmail, targetFile, qm)
                            Else
                                If extension = ".PDF" Then
                                    System.Diagnostics.Process.Start(sfd.FileName)
                                End If
                            End If
                        End If
                    Else
                        ' With a caller-given path, the model always goes through the
                        ' questionnaire writer, whatever the extension. The language and GUID
                        ' steps of the dialog branch are skipped.
                        QuestionnaireSave.SaveQuestionnair(_isAnswerMode, qm, givenFileName, selectedlanguage, True, False)
                        savedFileName =
                       givenFileName.Substring(givenFileName.LastIndexOf("\") + 1,
                                                    givenFileName.Length - givenFileName.LastIndexOf("\") - 1)
                        If sendEmail Then
                            FsendEmailByOutlook(qm.QQEmail, givenFileName, qm)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The translated title is built but only the message, the exception text and the file
            ' name reach QCMsgBox.
            Dim msg = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_MESSAGE, selectedlanguage, "Couldn't save file, please check the error below for details " & vbCrLf)
            Dim msgtitle As String = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_TITLE, selectedlanguage, "Error")
            QCMsgBox(msg + ex.Message, LogTypes.LogTypeError, givenFileName)
        End Try

        LoadFilesComboBox(False)

    End Sub

    ''' <summary>
    ''' Writes a PDF of the given model. The company logo comes from the path in LocalSettings, and
    ''' if that file cannot be loaded for any reason, the bundled placeholder image is used instead.
    ''' </summary>
    Sub SavePDFfile(ByVal qm As QuestionnaireModel, ByVal FileName As String)
        If datagrid IsNot Nothing Then
            If qm IsNot Nothing Then
                ' Stamps the author details before export so that the PDF shows the current user's
                ' contact data, even when called without SaveAsQuestionnair.
                qm.QQCompany = LocalSettings.company
                qm.QQName = LocalSettings.username
                qm.QQEmail = LocalSettings.email
                qm.QQTelphone = LocalSettings.telephone
                Dim companyImage As System.Drawing.Image
                Try
                    companyImage = System.Drawing.Image.FromFile(LocalSettings.companyLogo)
                Catch ex As Exception
                    companyImage = My.Resources.insertyourlogo
                End Try
                ' The questionnaire description is used as the PDF title text, and QMLanguage sets
                ' the content language apart from the UI language.
                Exporter.m_CreatePDF(qm, FileName, selectedlanguage, companyImage, qm.Description, "", QMLanguage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' SaveAsQuestionnairCsv
    ''' </summary>
    Sub SaveAsQuestionnairCsv(Optional givenFileName As String = Nothing)
        ' Works the same way as the Excel export below but writes through QuestionnaireSaveCSV.
        ' Empty entries are not removed here, unlike in SaveAsQuestionnair.
        Try
            If datagrid IsNot Nothing Then
                Dim qm As QuestionnaireModel
                qm = DirectCast(DataContext, QuestionnaireModel)
                If qm IsNot Nothing Then
                    If givenFileName Is Nothing Then
                        'no file given, so we must ask
                        Dim sfd As New Microsoft.Win32.SaveFileDialog
                        sfd.FileName = qm.Description
                        sfd.Filter =
                        "CSV file|*.csv"
                        Dim qqdir As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) _
                        + "\Velrifen\"
                        If Not System.IO.Directory.Exists(qqdir) Then
                            System.IO.Directory.CreateDirectory(qqdir)
                        End If
                        sfd.InitialDirectory = qqdir

                        If sfd.ShowDialog = True Then
                            Dim targetFile As String
                            targetFile = sfd.FileName
                            ' Every dialog-driven CSV save gives the model a new GUID, so the
                            ' in-memory questionnaire takes a new identity each time it is
                            ' exported this way. A caller-given path keeps the existing GUID.
                            qm.QQGUID = System.Guid.NewGuid()
                            QuestionnaireSaveCSV.SaveQuestionnair(qm, targetFile)
                            savedFileName =
                            targetFile.Substring(targetFile.LastIndexOf("\") + 1,
                                               targetFile.Length - targetFile.LastIndexOf("\") - 1)
                        End If
                    Else
                        ' A given path is written directly, with no dialog and no new GUID.
                        QuestionnaireSaveCSV.SaveQuestionnair(qm, givenFileName)
                        savedFileName =
                        givenFileName.Substring(givenFileName.LastIndexOf("\") + 1,
                                                givenFileName.Length - givenFileName.LastIndexOf("\") - 1)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim msg = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_MESSAGE, selectedlanguage, "Couldn't save file, please check the error below for details \n")
            Dim msgtitle As String = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_TITLE, selectedlanguage, "Error")
            QCMsgBox(msg + ex.Message, LogTypes.LogTypeError, givenFileName)
        End Try
        LoadFilesComboBox(False)
    End Sub

    ''' <summary>
    ''' SaveAsQuestionnairExcel
    ''' </summary>
    Sub SaveAsQuestionnairExcel(Optional givenFileName As String = Nothing)
        ' Writes the current model as .xlsx through QuestionnaireSaveExcel. The path comes either
        ' from the caller or from a dialog that suggests the raw description as the file name.
        Try
            If datagrid IsNot Nothing Then
                Dim qm As QuestionnaireModel
                qm = DirectCast(DataContext, QuestionnaireModel)
                If qm IsNot Nothing Then
                    If givenFileName Is Nothing Then
                        'no file given, so we must ask
                        Dim sfd As New Microsoft.Win32.SaveFileDialog
                        sfd.FileName = qm.Description
                        sfd.Filter =
                        "Excel file|*.xlsx"
                        Dim qqdir As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) _
                                              + "\Velrifen\"
                        If Not System.IO.Directory.Exists(qqdir) Then
                            System.IO.Directory.CreateDirectory(qqdir)
                        End If
                        sfd.InitialDirectory = qqdir

                        If sfd.ShowDialog = True Then
                            Dim targetFile As String
                            targetFile = sfd.FileName
                            ' As with CSV, a dialog save replaces the model's GUID before writing.
                            qm.QQGUID = System.Guid.NewGuid()
                            QuestionnaireSaveExcel.SaveQuestionnair(qm, targetFile)
                            savedFileName =
                                targetFile.Substring(targetFile.LastIndexOf("\") + 1,
                                                   targetFile.Length - targetFile.LastIndexOf("\") - 1)
                        End If
                    Else
                        ' A caller-given path is used as it is. When reached from
                        ' SaveAsQuestionnair, that path may end in .xls even though this dialog
                        ' offers .xlsx.
                        QuestionnaireSaveExcel.SaveQuestionnair(qm, givenFileName)
                        savedFileName =
                            givenFileName.Substring(givenFileName.LastIndexOf("\") + 1,
                                                    givenFileName.Length - givenFileName.LastIndexOf("\") - 1)
                    End If
                End If
            End If
        Catch ex As Exception
            Dim msg = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_MESSAGE, selectedlanguage, "Couldn't save file, please check the error below for details \n")
            Dim msgtitle As String = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_TITLE, selectedlanguage, "Error")
            QCMsgBox(msg + ex.Message, LogTypes.LogTypeError, givenFileName)
        End Try

        LoadFilesComboBox(False)

    End Sub

    ''' <summary>
    ''' Saves the answers and opens a mail with the answer file attached. This path always writes a
    ''' file, even when the database is enabled.
    ''' </summary>
    Private Sub SaveAnswersAndSendEmailMenuItem_Click(sender As Object, e As RoutedEventArgs)
        SaveAsAnswers(True)
        SetHasSelected(False)
    End Sub

    ''' <summary>
    ''' With the database enabled, the answers are stored as an AnswerMode record and no file is
    ''' written. Otherwise the .qqa file dialog is used without mailing.
    ''' </summary>
    Private Sub SaveAnswersMenuItem_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveYAnswer.Click
        If LocalSettings.enableDB = True Then
            saveQuestionnaireToDataBase(False, QuestionnaireModel.ModeTypes.AnswerMode)
        Else
            SaveAsAnswers(False)
        End If
        SetHasSelected(False)
    End Sub

    ''' <summary>
    ''' Saves the respondent's answers. It stamps the QQA* respondent fields rather than the author
    ''' fields that the template save uses, so both sets of contact data stay in the model.
    ''' </summary>
    Sub SaveAsAnswers(sendEmail As Boolean, Optional givenFileName As String = Nothing)
        Try
            If datagrid IsNot Nothing Then
                Dim qm As QuestionnaireModel
                Dim username As String
                qm = DirectCast(DataContext, QuestionnaireModel)
                If qm IsNot Nothing Then
                    qm.QQACompany = LocalSettings.company
                    qm.QQAName = LocalSettings.username
                    qm.QQAEmail = LocalSettings.email
                    qm.QQATelphone = LocalSettings.telephone
                    If givenFileName Is Nothing Then
                        ' The suggested file name is the description plus the Windows account name
                        ' without its domain: "DOMAIN\jdoe" becomes "jdoe", giving "Survey_jdoe".
                        ' Because the test is IndexOf > 0, a name that starts with a backslash is
                        ' kept as it is.
                        username = System.Security.Principal.WindowsIdentity.GetCurrent().Name
                        If username.IndexOf("\") > 0 Then username = username.Substring(username.IndexOf("\") + 1)
                        'no file given, so we must ask
                        Dim sfd As New Microsoft.Win32.SaveFileDialog
                        sfd.FileName = qm.Description + "_" + username
                        sfd.Filter = "Answers|*.qqa"
                        Dim qqdir As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) _
                                              + "\Velrifen\"
                        If Not System.IO.Directory.Exists(qqdir) Then
                            System.IO.Directory.CreateDirectory(qqdir)
                        End If
                        sfd.InitialDirectory = qqdir
                        If sfd.ShowDialog = True Then
                            Dim targetFile As String
                            targetFile = sfd.FileName
                            ' _isAnswerMode is passed through to the writer, so it decides how the
                            ' model is written, not the .qqa filter.
                            QuestionnaireSave.SaveQuestionnair(_isAnswerMode, qm, targetFile, selectedlanguage, True, False)
                            If sendEmail Then
                                ' The mail goes to QQEmail, the template author's address, not to
                                ' the respondent fields set above.
                                FsendEmailByOutlook(qm.QQEmail, targetFile, qm)
                            End If
                        End If
                    Else
                        ' Unlike the template and export saves, this method does not update
                        ' savedFileName on either branch.
                        QuestionnaireSave.SaveQuestionnair(_isAnswerMode, qm, givenFileName, selectedlanguage, True, False)
                        If sendEmail Then
                            FsendEmailByOutlook(qm.QQEmail, givenFileName, qm)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Dim msg As String = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_MESSAGE, selectedlanguage, "Couldn't save file, please check the error below for details \n")
            Dim msgtitle As String = TranslateHelper.Translate(TranslationConstants.TXT_ERROR_SAVE_TITLE, selectedlanguage, "Error")
            QCMsgBox(msg + ex.Message, LogTypes.LogTypeError)
        End Try

        LoadFilesComboBox(False)

    End Sub

    ''' <summary>
    ''' Opens a MAPI mail with one attachment and returns False only when SendMailPopup returns a
    ''' value above 1, so results 0 and 1 both count as success. A Nothing recipient is skipped and
    ''' the mail opens with no To address.
    ''' </summary>
    Public Shared Function FsendEmailByOutlook(sendto As String, filename As String, qm As QuestionnaireModel, Optional pSubject As String = Nothing, Optional pBody As String = Nothing) As Boolean
        Dim mapiMail As New MAPI
        mapiMail.AddAttachment(filename)
        If Not IsNothing(sendto) Then
            mapiMail.AddRecipientTo(sendto)
        End If
        If IsNothing(pSubject) Then
            ' The default subject is the MAILSUBJECT parameter, falling back to "Questionnaire
            ' {0}", with the description filled in. For description "Safety", the subject is
            ' "Questionnaire Safety".
            pSubject = String.Format(DBLayer.ReadParameter("MAILSUBJECT", "Questionnaire {0}"), qm.Description.ToString())
        End If
        If IsNothing(pBody) Then
            pBody = DBLayer.ReadParameter("MAILBODY")
        End If

        ' Picks a greeting parameter by the first letter of the partner title, so "mr" looks up
        ' "MAILHELLOM". QQAPartnerTitle must be non-empty, because Substring(0, 1) throws on an
        ' empty string.
        Dim helloMailParameter As String = "MAILHELLO" + qm.QQAPartnerTitle.ToString().Substring(0, 1).ToUpper
        Dim helloMail As String = DBLayer.ReadQCTypeParameter(qm, helloMailParameter, "", True)
        If helloMail <> "" Then
            ' The greeting text is used as a format string with the respondent name as {0} and is
            ' placed above the body on its own line. If the lookup returns "", no greeting is
            ' added.
            helloMail = String.Format(helloMail, qm.QQAName)
            pBody = helloMail + vbCrLf + pBody
        End If

        Dim result As Integer = mapiMail.SendMailPopup(pSubject, pBody)
        If result > 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Overload for several attachments. The recipient is always added, and the default subject
    ''' uses the first file name, so the list must hold at least one entry. The success rule is the
    ''' same as above: any result above 1 is a failure.
    ''' </summary>
    Public Shared Function FsendEmailByOutlook(sendto As String, filenames As List(Of String), Optional pSubject As String = Nothing, Optional pBody As String = Nothing) As Boolean
        Dim mapiMail As New MAPI
        For i As Integer = 0 To filenames.Count - 1
            mapiMail.AddAttachment(filenames(i))
        Next
        mapiMail.AddRecipientTo(sendto)
        If IsNothing(pSubject) Then pSubject = String.Format(DBLayer.ReadParameter("MAILSUBJECT", "Questionnaire {0}"), filenames(0))
        If IsNothing(pBody) Then pBody = DBLayer.ReadParameter("MAILBODY")
        Dim result As Integer = mapiMail.SendMailPopup(pSubject, pBody)
        If result > 1 Then
            Return False
        Else
            Return True
        End If
    End Function


    Private Sub ExitMenuItem_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

    ''' <summary>
    ''' Before switching documents, the user may be asked to save unsaved edits, but only when
    ''' _hasChanged, _askForSaveInComboboxChange and a current document are all set.
    ''' </summary>
    Private Sub FilesComboBox_SelectionChanged(sender As Object,
                                             e As SelectionChangedEventArgs)
        If Me._hasChanged Then
            If _askForSaveInComboboxChange Then
                If _currentEditing IsNot Nothing Then
                    Dim msg As String =
                            TranslateHelper.Translate(TranslationConstants.TXT_QUES_SAVE_MSG, selectedlanguage, "Do you want to save changes in current document ?")
                    Dim title As String =
                            TranslateHelper.Translate(TranslationConstants.TXT_QUES_SAVE_TITLE, selectedlanguage, "Save changes")
                    Dim result As MsgBoxResult = QCMsgBoxQ(msg, title, DisplayTypes.DisplayYesNo)
                    ' Yes saves the current document: to the database when it is enabled,
                    ' otherwise as answers or as a template depending on the mode. Any other
                    ' answer discards the edits.
                    If result = MsgBoxResult.Yes Then
                        If Not LocalSettings.enableDB Then
                            If _isAnswerMode Then
                                SaveAsAnswers(False)
                            Else
                                SaveAsQuestionnair(False)
                            End If
                        Else
                            saveQuestionnaireToDataBase(True)
                        End If
                    ElseIf result = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                End If
                ' The answer-changed flag is cleared on both the save and the discard paths, so
                ' the next document starts clean.
                QuestionModel.answerChanged = False
            End If
            SetHasSelected(False)
        End If
        If Me.FilesComboBox.SelectedItem IsNot Nothing Then
            ' Assumes the combo box holds FileName items; an item of any other type makes
            ' DirectCast throw.
            Dim selectedFilename As FileName = DirectCast(FilesComboBox.SelectedItem, FileName)
            If Not String.IsNullOrEmpty(selectedFilename.GetFileName) Then
                Dim selectedFile As String = selectedFilename.GetFileName()
                _currentEditing = selectedFile
                ' The result of LoadFile is not checked. _currentEditing and savedFileName follow
                ' the selection even when the file does not load, for example a settings or
                ' container file.
                LoadFile(selectedFile)
                savedFileName =
                        selectedFile.Substring(selectedFile.LastIndexOf("\") + 1,
                                               selectedFile.Length - selectedFile.LastIndexOf("\") - 1)
                SetGridMode(True)
                helpFlag = "#answer"
                If (LocalSettings.colorstatus) Then
                    ' The row style depends on LocalSettings.colorstatus, and LoadFileByFormat
                    ' applies the same choice.
                    datagrid.RowStyle =
                    DirectCast(FindResource("DataGridDemoRowStyleColorActivated"),
                            System.Windows.Style)
                Else
                    datagrid.RowStyle =
                    DirectCast(FindResource("DataGridDemoRowStyle"),
                            System.Windows.Style)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared helper that loads a template from disk, stamps it with the current author details and
    ''' a timestamp, and stores it through QuestionnaireSaveDB. silent suppresses every message box,
    ''' including the warning that the database is disabled.
    ''' </summary>
    Public Shared Sub saveTemplateToDatabase(pPath As String, Optional silent As Boolean = False)
        If LocalSettings.enableDB Then
            Dim qm As QuestionnaireModel = QuestionnaireSave.LoadQuestionnair(pPath)
            If Not IsNothing(qm) Then
                qm.QQCompany = LocalSettings.company
                qm.QQName = LocalSettings.username
                qm.QQEmail = LocalSettings.email
                qm.QQTelphone = LocalSettings.telephone
                qm.DateAndTime = Now
                ' A non-empty result string from the database writer leads to a TXT_SOME_Q
                ' information message. Processing goes on either way.
                Dim res As String = QuestionnaireSaveDB.SaveQuestionnair(qm)
                If silent = False Then
                    If res <> "" Then
                        QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_SOME_Q),
                                 LogTypes.LogTypInformation)
                    End If
                End If

            End If
            ' The "saved" message appears whenever the file loaded, even after the information
            ' message above.
            If silent = False AndAlso Not IsNothing(qm) Then
                QCMsgBox(
                TranslateHelper.Translate(TranslationConstants.TXT_SAVED) + qm.Description)
            End If
        Else
            If silent = False Then
                QCMsgBox(TranslateHelper.Translate(TranslationConstants.DB_NOT_ENABL), LogTypes.LogTypWarning)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves to the database in the model's current mode without suppressing messages. DataContext
    ''' must hold a model, because QuestionnaireMode is read before the Nothing check in the main
    ''' overload.
    ''' </summary>
    Private Sub saveQuestionnaireToDataBase()
        Dim qm As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
        saveQuestionnaireToDataBase(False, qm.QuestionnaireMode)
    End Sub

    ''' <summary>
    ''' Same as above, but the caller decides whether messages are shown.
    ''' </summary>
    Private Sub saveQuestionnaireToDataBase(silent As Boolean)
        Dim qm As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
        saveQuestionnaireToDataBase(silent, qm.QuestionnaireMode)
    End Sub

    ''' <summary>
    ''' Sets the model's mode to qlMode and fills a missing description from the selected-file text
    ''' box. It then strips empty choice answers before passing the model to saveModelToDataBase.
    ''' </summary>
    Private Sub saveQuestionnaireToDataBase(silent As Boolean, qlMode As QuestionnaireModel.ModeTypes)
        Dim qm As QuestionnaireModel = DirectCast(Me.DataContext, QuestionnaireModel)
        If qm IsNot Nothing Then
            If Not IsNothing(qlMode) Then
                qm.QuestionnaireMode = qlMode
            End If
            If String.IsNullOrEmpty(qm.Description) Then
                qm.Description = txt_selectedFile.Text
            End If
            DeleteEmptyEntries(qm)
            saveModelToDataBase(qm, silent, qlMode)
        Else
            ' Reached only when DataContext is not a model, because the other overloads would
            ' already have failed on a Nothing model.
            QCMsgBox("Error saving #1")
        End If
    End Sub
    ''' <summary>
    ''' Shared entry point so that code without a window can store a model. It delegates to the
    ''' model's own saveToDataBase, with edit mode as the default.
    ''' </summary>
    Public Shared Sub saveModelToDataBase(qm As QuestionnaireModel, silent As Boolean, Optional qlMode As QuestionnaireModel.ModeTypes = QuestionnaireModel.ModeTypes.EditMode)
        qm.saveToDataBase(silent, qlMode)
    End Sub

    ''' <summary>
    ''' Loads a file and shows its name without the "$autosave" marker, so "survey$autosave.qq" is
    ''' shown as "survey.qq". When loading fails or the file is a settings or container file, the
    ''' text box is cleared and False is returned.
    ''' </summary>
    Private Function LoadFile(filename As String) As Boolean
        If LoadFileByFormat(filename) Then
            txt_selectedFile.Text = (Path.GetFileName(filename)).Replace("$autosave", "")
            Return True
        Else
            txt_selectedFile.Text = ""
            Return False
        End If
    End Function

    Private Function LoadFileByFormat(filename As String) As Boolean
        Dim qlang As String
        Try
            ' The wait cursor is shown while loading, and the Finally block restores it on every
            ' return path, including early and failed ones.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Routes on substring matches, not on the final extension, and the first match wins,
            ' so "data.csv.qq" is treated as CSV. Both ".xlsx" and ".xls" go to the same Excel
            ' loader.
            If filename.ToLower.Contains(".csv") Then
                Return LoadFileCSV(filename)
            End If
            If filename.ToLower.Contains(".xlsx") Then
                Return LoadFileExcel(filename)
            End If
            If filename.ToLower.Contains(".xls") Then
                Return LoadFileExcel(filename)
            End If
            If filename.ToLower.Contains(".pdf") Then
                Return openPDF(filename)
            End If

            ' A settings file replaces the local configuration only after the user confirms. If
            ' the licence is then invalid, End terminates the whole application right after the
            ' alarm message.
            If filename.ToLower.Contains("__settings__.qq") Then
                Dim result As MsgBoxResult = QCMsgBoxQ(TranslateHelper.Translate("This Config File is changing your configuration! Do you want to proceed?"), "Config. Change", DisplayTypes.DisplayYesNo)
                If result = MsgBoxResult.Yes Then
                    LocalSettings.ReadSettingsFile(filename, False)
                    Lizenz.Initialize()
                    If Not Lizenz.Licensed Then
                        QCMsgBox(String.Format(TranslateHelper.Translate("Activation file {0} not valid!"), filename), LogTypes.LogTypAlarm)
                        End
                    End If
                    readFeatures()
                End If
                ' Settings and container files never become the open document, so False is
                ' returned even after they are applied.
                Return False
            End If

            ' A container file updates the question database after confirmation, with untranslated
            ' prompt text.
            If filename.ToLower.Contains("__container__.qq") Then
                Dim result As MsgBoxResult = QCMsgBoxQ("Update of the database of questions. Do you want to proceed?", "Database Update", DisplayTypes.DisplayYesNo)
                If result = MsgBoxResult.Yes Then
                    LoadContainer(filename)
                End If
                Return False
            End If

            ' All other names are loaded as questionnaires. A Nothing result is treated as a
            ' failed load without a message box.
            Dim qm As QuestionnaireModel = QuestionnaireSave.LoadQuestionnair(filename)
            If IsNothing(qm) Then Return False
            SetDataContext(qm)
            qlang = qm.LANGUAGE

            Dim lang As String = String.Empty
            ' Unlike the save path, a missing language here maps LocalSettings.LANGUAGE "1" to EN,
            ' "2" to DE and any other value to EN. Languages other than DE and EN are passed on
            ' unchanged.
            Select Case qlang
                Case "DE"
                    lang = qlang
                Case "EN"
                    lang = qlang
                Case ""
                    Select Case LocalSettings.LANGUAGE
                        Case "1"
                            lang = "EN"
                        Case "2"
                            lang = "DE"
                        Case Else
                            lang = "EN"
                    End Select
                Case Else
                    lang = qlang
            End Select

            SetQuestionnaireLanguage(lang, False)
            ' loadedFiles is keyed by the lower-cased path, so "A.qq" and "a.qq" are listed once,
            ' and the combo box gets the trimmed lower-case name.
            If Not loadedFiles.Contains(filename.ToLower) Then
                loadedFiles.Add(filename.ToLower)
                UpdateComboBox(filename.ToLower.Trim())

            End If

            ' The grid data source is rebuilt only outside answer mode, and the grid is then
            ' switched to answer mode either way.
            If Not _isAnswerMode Then
                SetGridDatasource(False, False, False)
            End If
            SetGridMode(True)
            helpFlag = "#answer"

            If (LocalSettings.colorstatus) Then
                datagrid.RowStyle =
                DirectCast(FindResource("DataGridDemoRowStyleColorActivated"),
                        System.Windows.Style)

            Else

                datagrid.RowStyle =
                            DirectCast(FindResource("DataGridDemoRowStyle"),
                            System.Windows.Style)
            End If

            Return True
        Catch ex As Exception
            ' The error text shows the file name, the translated message and the exception
            ' message, plus the inner exception when present, through Nz with "" as the fallback.
            QCMsgBox(filename + " " + TranslateHelper.Translate(TranslationConstants.TXT_ERROR_LOAD_FILE, selectedlanguage, "Couldn't load the specified file") + vbCr +
                     ex.Message + vbCr & Nz(ex.InnerException, ""), LogTypes.LogTypeError)
            Return False
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Function

End Class
