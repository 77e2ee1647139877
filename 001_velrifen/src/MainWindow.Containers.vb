' Moves questionnaire questions between the database and per-language XML container files, and
' keeps some window controls in step with the data. ExportContainer reads a language's translated
' questions whose status is not the configured OK status, attaches answer options to choice
' questions, and serializes the list to a file under Documents. LoadContainer reads such a file
' back, compares each question with the stored base text and, after the user confirms, saves the
' ones that differ. reload_Questions overlays one language's texts onto a questionnaire in memory,
' and LangComboLoadLanguages fills the language selector from the active languages.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Threading
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports DataGridCellInfo = System.Windows.Controls.DataGridCellInfo
Imports ADODB
Imports dbAutoTrack.PDFWriter
Imports System.Text
Imports System.Windows
Imports System.Windows.Media.Animation
Imports GalaSoft.MvvmLight.Messaging
Imports System.Runtime.InteropServices.Marshal
Imports velrifen.DBLayer
Imports System.Xml.Serialization

Partial Public Class MainWindow
    Inherits MahApps.Metro.Controls.MetroWindow


    ''' <summary>
    ''' Builds one container per call for PLanguage; any exception in the query, mapping,
    ''' serialization or write is caught at the end and shown through QCMsgBox, so the caller never
    ''' sees it.
    ''' </summary>
    Private Sub ExportContainer(PLanguage As String)
        Dim mQuestions = New List(Of QuestionModel)
        Try
            ' Questions already in this status are left out, so the container holds only
            ' translations still to be worked on; "OK" is used when the parameter is not set.
            Dim QuestionOKStatus As String = DBLayer.ReadParameter("QUESTION_OK_STATUS", "OK")
            ' The language is lowercased to match isocode, and single quotes in both values are
            ' doubled so they stay inside the SQL string literals.
            Dim rQuestion As ADODB.Recordset = _
               DBLayer.execute_Query("SELECT tbl_questions_t.qID, tbl_questions_t.qText, " _
                                     & " tbl_questions_t.qStatus, tbl_questions.qType, tbl_questions.qFormat" _
                                     & " FROM tbl_questions_t" _
                                     & " INNER JOIN tbl_questions ON tbl_questions_t.qID = tbl_questions.qID" _
                                     & " WHERE (((tbl_questions_t.[qStatus])<>'" & Replace(QuestionOKStatus, "'", "''") & "' ) and isocode = '" & PLanguage.ToLower.Replace("'", "''") & "');")
            ' A missing recordset is reported as a warning, but an empty result ends the export
            ' silently and writes no file.
            If IsNothing(rQuestion) Then
                QCMsgBox("No questions to be exported", LogTypes.LogTypWarning)
                Exit Sub
            End If
            If rQuestion.RecordCount = 0 Then
                Exit Sub
            End If
            rQuestion.MoveFirst()
            ' The loop runs RecordCount times and advances with MoveNext at its end, so each
            ' fetched row becomes exactly one QuestionModel.
            For i As Integer = 0 To rQuestion.RecordCount - 1 ' load all questions
                Dim Question As QuestionModel = New QuestionModel
                Dim QuestionFormat As String = Nz(rQuestion.Fields.Item("qFormat").Value, "")
                Question.QuestionInternalId = Guid.Parse(rQuestion.Fields.Item("qID").Value)
                Question.QuestionText = rQuestion.Fields.Item("qText").Value
                ' The language is stored uppercase in the model even though the query used
                ' lowercase, so "de" is exported as "DE".
                Question.QM_language = PLanguage.ToUpper
                ' Every exported question gets the fixed answer status "CONT", whatever is stored
                ' in the database.
                Question.StatusAnswer = "CONT"
                Question.StatusLanguage = rQuestion.Fields.Item("qStatus").Value
                ' The type is matched after ToUpper, so "Enum" and "ENUM" take the same branch. A
                ' type matching no Case still gets added, with only its text, ids and statuses
                ' set.
                Select Case rQuestion.Fields.Item("qtype").Value.ToString.ToUpper
                    Case "FLATTEXT"
                        Question.BehaviourType = QuestionType.FlatText
                        ' Text-like types take both line count and width from qFormat; date and
                        ' numeric fields below take only the width.
                        Question.nLines = QuestionnaireDBDataParser.format_lines(QuestionFormat)
                        Question.nWidth = QuestionnaireDBDataParser.format_width(QuestionFormat)
                    Case "CHAPTER"
                        Question.BehaviourType = QuestionType.Chapter
                        Question.nLines = QuestionnaireDBDataParser.format_lines(QuestionFormat)
                        Question.nWidth = QuestionnaireDBDataParser.format_width(QuestionFormat)
                    Case "ENUM"
                        Question.BehaviourType = QuestionType.Enumeration
                        Question.nLines = QuestionnaireDBDataParser.format_lines(QuestionFormat)
                        Question.nWidth = QuestionnaireDBDataParser.format_width(QuestionFormat)
                    Case "INFOTEXT"
                        Question.BehaviourType = QuestionType.InfoText
                        Question.nLines = QuestionnaireDBDataParser.format_lines(QuestionFormat)
                        Question.nWidth = QuestionnaireDBDataParser.format_width(QuestionFormat)
                    Case "DATEFIELD"
                        Question.BehaviourType = QuestionType.DateField
                        Question.nWidth = QuestionnaireDBDataParser.format_width(QuestionFormat)
                    Case "FLATTEXTNUMERIC"
                        Question.BehaviourType = QuestionType.FlatTextNumeric
                        Question.nWidth = QuestionnaireDBDataParser.format_width(QuestionFormat)
                    ' Both spellings of the numeric type map to FlatTextNumeric, so rows stored
                    ' with either one export the same way.
                    Case "FLATTEXTNUMARIC"
                        Question.BehaviourType = QuestionType.FlatTextNumeric
                        Question.nWidth = QuestionnaireDBDataParser.format_width(QuestionFormat)
                    Case "MULTICHOICE"
                        Question.BehaviourType = QuestionType.MultiChoice
                        ' Answer options come back ordered by seqno, so the container keeps the
                        ' display order of the choices.
                        Dim qAns As ADODB.Recordset = _
                            DBLayer.execute_Query("SELECT * FROM tbl_answeroptions where qid = '" & Question.QuestionInternalId.Value.ToString & "' order by seqno")
                        While Not qAns.EOF
                            Dim answer As AnswerModel = New AnswerModel
                            ' A null aID still produces an answer entry, so the option count in
                            ' the container matches the rows in tbl_answeroptions.
                            If qAns.Fields.Item("aID").Value IsNot System.DBNull.Value Then
                                answer.AnswerInternalId = Guid.Parse(qAns.Fields.Item("aID").Value)
                            Else
                                answer.AnswerInternalId = New Guid
                            End If
                            ' The translated option text for the question's language is looked up
                            ' first; only when that lookup returns Nothing does the base
                            ' Answertext column fill in, and a null base text leaves AnswerText
                            ' unset.
                            Dim AnswerText_t As String = DBLayer.LookUpQuery("SELECT Answertext FROM tbl_answeroptions_t where aid = '" _
                                                                              & answer.AnswerInternalId.ToString & "' and isocode = '" _
                                                                              & Question.QM_language.ToLower.Replace("'", "''") & "'", True)
                            If IsNothing(AnswerText_t) Then
                                If qAns.Fields.Item("Answertext").Value IsNot System.DBNull.Value Then
                                    answer.AnswerText = qAns.Fields.Item("Answertext").Value
                                End If
                            Else
                                answer.AnswerText = AnswerText_t
                            End If
                            Question.Answers.Add(answer)
                            qAns.MoveNext()
                        End While
                    ' Same loading as the multi-choice branch; only BehaviourType differs.
                    Case "SINGLECHOICE"
                        Question.BehaviourType = QuestionType.SingleChoice
                        Dim qAns As ADODB.Recordset = _
                            DBLayer.execute_Query("SELECT * FROM tbl_answeroptions where qid = '" & Question.QuestionInternalId.Value.ToString & "' order by seqno")
                        While Not qAns.EOF
                            Dim answer As AnswerModel = New AnswerModel
                            If qAns.Fields.Item("aID").Value IsNot System.DBNull.Value Then
                                answer.AnswerInternalId = Guid.Parse(qAns.Fields.Item("aID").Value)
                            Else
                                answer.AnswerInternalId = New Guid
                            End If
                            Dim AnswerText_t As String = DBLayer.LookUpQuery("SELECT Answertext FROM tbl_answeroptions_t where aid = '" _
                                                                              & answer.AnswerInternalId.ToString & "' and isocode = '" _
                                                                              & Question.QM_language.ToLower.Replace("'", "''") & "'", True)
                            If IsNothing(AnswerText_t) Then
                                If qAns.Fields.Item("Answertext").Value IsNot System.DBNull.Value Then
                                    answer.AnswerText = qAns.Fields.Item("Answertext").Value
                                End If
                            Else
                                answer.AnswerText = AnswerText_t
                            End If

                            Question.Answers.Add(answer)
                            qAns.MoveNext()
                        End While
                    ' Yes/no questions carry no answer rows and no format values.
                    Case "YESNO"
                        Question.BehaviourType = QuestionType.YesNo
                End Select
                mQuestions.Add(Question)

                rQuestion.MoveNext()
            Next
            ' Reports the count before serializing, so this message also appears when the later
            ' file write fails.
            QCMsgBox("Language: " & PLanguage.ToUpper & ", Number of questions exported: " & mQuestions.Count.ToString, LogTypes.LogTypInformation)

            Dim nSb As New System.Text.StringBuilder()
            Dim xSerializer As New System.Xml.Serialization.XmlSerializer(mQuestions.GetType())
            ' The serializer writes into nSb through this writer, and nSb's text is what goes to
            ' disk.
            Dim writer As StringWriter = New QuestionnaireCsvDataParser.Utf8StringWriter(nSb)
            xSerializer.Serialize(writer, mQuestions)
            ' The file goes to Documents\Velrifen. If that folder is missing, the write throws and
            ' the error is reported below.
            Dim containerdir = System.IO.Path.Combine(System.Environment.GetFolderPath _
                                                        (System.Environment.SpecialFolder.MyDocuments), "Velrifen")
            ' The file name is the lowercased language plus "__container__.qq", e.g. "DE" gives
            ' "de__container__.qq", so exporting the same language again overwrites the earlier
            ' file.
            File.WriteAllText(Path.Combine(containerdir, PLanguage.ToLower & "__container__.qq"), nSb.ToString)
        Catch ex As Exception
            QCMsgBox(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the export, this method has no Try block, so a missing file or malformed XML raises
    ''' to the caller, and the reader is not closed when Deserialize throws.
    ''' </summary>
    Private Sub LoadContainer(pPath As String)
        Dim mQuestions = New List(Of QuestionModel)
        Dim reader As StreamReader = New StreamReader(pPath)
        Dim xml As XmlSerializer = New XmlSerializer(mQuestions.GetType())
        mQuestions = xml.Deserialize(reader)
        reader.Close()

        Dim changeQuestion As List(Of QuestionModel) = New List(Of QuestionModel)
        ' A question counts as changed when no base text is stored for its id, or when the stored
        ' and incoming texts still differ after both pass through unformat.
        For i As Integer = 0 To mQuestions.Count - 1
            Dim searchQuestion = "SELECT qText FROM tbl_questions WHERE qID='" & mQuestions(i).QuestionInternalId.ToString & "'"
            Dim storedQuestionText = DBLayer.LookUpQuery(searchQuestion, True)
            If String.IsNullOrEmpty(storedQuestionText) Then
                changeQuestion.Add(mQuestions(i))
            ElseIf Not (unformat(storedQuestionText) = unformat(mQuestions(i).QuestionText)) Then
                changeQuestion.Add(mQuestions(i))
            End If
        Next

        If changeQuestion.Count > 0 Then
            Dim ChangeResults As String = ""
            ' Nothing is written until the user answers Yes; the prompt shows how many questions
            ' would be saved.
            Dim Result = QCMsgBoxQ(changeQuestion.Count.ToString & " Questions going to be changed. " &
                   "Do you want to proceed?", "Question change", DisplayTypes.DisplayYesNo)
            If Result = MsgBoxResult.Yes Then
                For i As Integer = 0 To changeQuestion.Count - 1
                    ' Each SaveQuestionDB result is turned into a string with CStr and appended,
                    ' so ChangeResults stays empty only if every save returned an empty value.
                    ChangeResults = ChangeResults & CStr(changeQuestion(i).SaveQuestionDB)
                Next
                ' The message depends on whether the joined SaveQuestionDB results are empty.
                ' Declining shows neither message.
                If ChangeResults = "" Then
                    QCMsgBox("Template questions were imported.")
                Else
                    QCMsgBox("The database was successfully updated.")
                End If
            End If
        Else
            QCMsgBox("All template questions are up to date.")
        End If
    End Sub
    ''' <summary>
    ''' A failed delete is logged as a warning and not rethrown, so callers go on either way; XEvent
    ''' is passed through to both log entries.
    ''' </summary>
    Private Sub DeleteFile(Datei As String, XEvent As String)
        Try
            My.Computer.FileSystem.DeleteFile(Datei)
            LogEntry("Autosave File deleted; " & Datei, LogTypes.LogTypInformation, XEvent)
        Catch ex As Exception
            LogEntry("Autosave File delete failed; " & Datei, LogTypes.LogTypWarning, XEvent)
        End Try
    End Sub
    Private Sub MainWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        ' The bar keeps a 600-unit margin to the window width, e.g. a window 1400 wide gives a bar
        ' 800 wide, and SetColoredBar then redraws it.
        ColoredBarResult.Width = Width - 600
        SetColoredBar()
    End Sub
    ''' <summary>
    ''' Questionnaire rows are read in seqencenumber order with their translations joined in; if
    ''' parsing yields Nothing the passed questionnaire is left untouched.
    ''' </summary>
    Private Sub reload_Questions(ByRef QM As QuestionnaireModel, lang As String)
        Dim QM2 As QuestionnaireModel = Nothing
        Dim rQuestion As ADODB.Recordset = _
                DBLayer.execute_Query("SELECT * FROM ((tbl_questlistitems INNER JOIN tbl_questlistheader ON " &
                                      "tbl_questlistitems.qlID = tbl_questlistheader.qlID) " &
                                      "INNER JOIN tbl_questions_t ON tbl_questlistitems.qID = " &
                                      "tbl_questions_t.qID) INNER JOIN tbl_questions ON " &
                                      "tbl_questlistitems.qID = " &
                                      "tbl_questions.qID WHERE (((tbl_questlistitems.qlID)='" & QM.QQGUID.ToString _
                                      & "')) ORDER BY tbl_questlistitems.seqencenumber;")
        QM2 = QuestionnaireDBDataParser.DBToQuestionnaire(rQuestion)
        If IsNothing(QM2) Then
            QCMsgBox("Error reloading questions from DB", LogTypes.LogTypeError)
            Exit Sub
        End If
        ' Each question is first marked as untranslated with a "TRANSLATE: " prefix and status
        ' "TRANS", and is overwritten only when the reloaded data holds the same question id in
        ' the requested language; if several rows match, the last one wins.
        For Each q In QM.Questions
            ' txtFromSelection is set before each text change, so code reacting to the change can
            ' tell it came from here.
            txtFromSelection = True
            q.QuestionText = "TRANSLATE: " & q.QuestionText
            q.StatusLanguage = "TRANS"
            q.QM_language = lang
            For Each q2 In QM2.Questions
                If q.QuestionInternalId = q2.QuestionInternalId And q2.QM_language = lang Then
                    txtFromSelection = True
                    q.QuestionText = q2.QuestionText
                    q.StatusLanguage = q2.StatusLanguage
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Replaces each of / \ : , # * with an underscore and keeps every other character, e.g.
    ''' "A/B:C#1" becomes "A_B_C_1".
    ''' </summary>
    Public Shared Function cleanFileName(FileName As String) As String
        Dim fn = FileName.Replace("/", "_")
        fn = fn.Replace("\", "_")
        fn = fn.Replace(":", "_")
        fn = fn.Replace(",", "_")
        fn = fn.Replace("#", "_")
        fn = fn.Replace("*", "_")
        Return fn
    End Function
    Private Sub LangComboLoadLanguages(selLang As String)

        ' Only languages flagged active are offered; if the query returns Nothing the combo keeps
        ' its current items and selection.
        Dim languageList As ADODB.Recordset = DBLayer.execute_Query("select * from tbl_langlist where active_data = true")
        If IsNothing(languageList) Then
        Else
            ' The selection is cleared before the items are, so the old choice does not survive
            ' the reload.
            LangCombo.SelectedItem = -1
            LangCombo.Items.Clear()
            While Not languageList.EOF
                ' Rows without an isocode are skipped. The uppercase code is used both as the
                ' Qlanguage code and as its display text.
                If languageList.Fields.Item("isocode").Value IsNot System.DBNull.Value Then
                    Dim isoCode = CStr(languageList.Fields.Item("isocode").Value)
                    Dim lang As Qlanguage = New Qlanguage(isoCode.ToUpper, isoCode.ToUpper)
                    LangCombo.Items.Add(lang)
                End If
                languageList.MoveNext()
            End While
            ' The wanted language is uppercased before comparing with the stored codes, so "de"
            ' selects "DE"; an empty selLang, or one with no match, leaves nothing selected.
            If selLang <> "" Then
                For i As Integer = 0 To LangCombo.Items.Count - 1
                    If selLang.ToUpper = LangCombo.Items(i).Code Then
                        LangCombo.SelectedIndex = i
                    End If
                Next
            End If
        End If
    End Sub
End Class
