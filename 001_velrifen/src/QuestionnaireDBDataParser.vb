Imports ADODB

''' <summary>
''' Maps questions, their texts per language (tbl_questions_t), answer options and questionnaire
''' headers between the models and the database. Ids are stored as Guid.ToString gives them,
''' languages in lower case. tbl_questions keeps the text last saved in any language, as the
''' fallback for a language without its own text.
''' </summary>
Public Class QuestionnaireDBDataParser

    ''' <summary>qType values, indexed by QuestionType. FLATTEXTNUMARIC is the older spelling.</summary>
    Private Shared ReadOnly TypeNames As String() = {"FLATTEXT", "FLATTEXTNUMERIC", "FLATTEXTNUMARIC", "YESNO", "SINGLECHOICE", "MULTICHOICE", "DATEFIELD", "CHAPTER", "ENUM", "INFOTEXT"}

    ''' <summary>Columns of tbl_questlistheader and the QuestionnaireModel properties they hold.</summary>
    Friend Shared ReadOnly HeaderColumns As String() = {"qlID", "ql_type", "qq_description", "qq_Company", "qq_Name", "qq_Email", "qq_Telphone", "qq_DateTime", "qq_LK", "qq_language", "qc_type", "qc_version", "xid", "xname"}
    Friend Shared ReadOnly HeaderFields As String() = {"QQGUID", "QuestionnaireModeString", "Description", "QQCompany", "QQName", "QQEmail", "QQTelphone", "DateAndTime", "LK", "LANGUAGE", "QCTYPE", "QCVERSION", "XID", "XNAME"}

#Region "format"
    ''' <summary>
    ''' qFormat holds lines and width as "lines;width", so 3 lines of width 40 give "3;40".
    ''' </summary>
    Public Shared Function lines_format(ByVal q As QuestionModel) As String
        Return q.nLines & ";" & q.nWidth
    End Function

    ''' <summary>An empty or missing part gives 0.</summary>
    Public Shared Function format_lines(ByVal format As String) As Integer
        Return CInt(Val((format & ";").Split(";"c)(0)))
    End Function

    Public Shared Function format_width(ByVal format As String) As Integer
        Return CInt(Val((format & ";;").Split(";"c)(1)))
    End Function
#End Region

#Region "read"
    ''' <summary>
    ''' The question with its text and answer options in language, falling back to the stored
    ''' base text. A qid without a row gives an empty new question.
    ''' </summary>
    Public Shared Function DBToQuestion(ByVal qid As String, ByVal language As String) As QuestionModel
        Dim rs As Recordset = DBLayer.execute_Query("SELECT * FROM tbl_questions WHERE qID = ?", {qid})
        If rs Is Nothing OrElse rs.EOF Then
            Return New QuestionModel
        End If
        Dim q As QuestionModel = DBToQuestionRow(rs)
        q.QM_language = language
        rs = DBLayer.execute_Query("SELECT qText, qStatus FROM tbl_questions_t WHERE qID = ? AND isocode = ?", {qid, LCase(language)})
        If Not rs.EOF Then
            q.QuestionText = Read(rs, "qText")
            q.StatusLanguage = Read(rs, "qStatus")
        End If
        LoadAnswerOptions(q)
        Return q
    End Function

    ''' <summary>
    ''' Reads a join of tbl_questlistitems, tbl_questlistheader and tbl_questions, with or without
    ''' tbl_questions_t: one question per row, the header from the first row. With
    ''' tbl_questions_t a row's text and language are the translation's, otherwise the base text in
    ''' the header language. Nothing for no recordset, no rows (the header can't be read then, so
    ''' Reorg marks it through its own model) or a row that can't be read.
    ''' </summary>
    Public Shared Function DBToQuestionnaire(ByVal rs As Recordset) As QuestionnaireModel
        If rs Is Nothing OrElse rs.EOF Then
            Return Nothing
        End If
        Dim qm As New QuestionnaireModel
        Try
            Do While Not rs.EOF
                If Not qm.QQGUID.HasValue Then
                    ReadFields(rs, qm, "tbl_questlistheader.", HeaderColumns, HeaderFields)
                End If
                Dim q As QuestionModel = DBToQuestionRow(rs)
                q.QM_language = qm.LANGUAGE
                If Read(rs, "isocode") IsNot Nothing Then
                    q.QM_language = UCase(Read(rs, "isocode"))
                    q.StatusLanguage = Read(rs, "tbl_questions_t.qStatus")
                End If
                ReadItem(rs, q)
                LoadAnswerOptions(q)
                qm.Questions.Add(q)
                rs.MoveNext()
            Loop
        Catch ex As Exception
            MainWindow.LogEntry(ex.Message, MainWindow.LogTypes.LogTypeError, "DBToQuestionnaire")
            Return Nothing
        End Try
        Return qm
    End Function

    ''' <summary>
    ''' The question of the current row: id, type, lines and width, question status and text. The
    ''' text is tbl_questions_t's when the row has it, otherwise tbl_questions'.
    ''' </summary>
    Private Shared Function DBToQuestionRow(ByVal rs As Recordset) As QuestionModel
        Dim q As New QuestionModel
        q.QuestionInternalId = Guid.Parse(Read(rs, "tbl_questions.qID"))
        q.QuestionText = Read(rs, "tbl_questions_t.qText")
        Dim type As Integer = Array.IndexOf(TypeNames, UCase(Read(rs, "qType")))
        If type >= 0 Then
            q.BehaviourType = If(type = QuestionType.FlatTextNumaric, QuestionType.FlatTextNumeric, CType(type, QuestionType))
        End If
        q.nLines = format_lines(Read(rs, "qFormat"))
        q.nWidth = format_width(Read(rs, "qFormat"))
        q.StatusQuestion = Read(rs, "tbl_questions.qStatus")
        Return q
    End Function

    ''' <summary>The questionnaire-specific fields of a question from its tbl_questlistitems row.</summary>
    Friend Shared Sub ReadItem(ByVal rs As Recordset, ByVal q As QuestionModel)
        q.QuestionId = Read(rs, "questionnumber")
        q.Theme = Read(rs, "theme")
        q.Parent = Read(rs, "parent")
        q.Criteria1 = Read(rs, "criteria1")
        q.Criteria2 = Read(rs, "criteria2")
    End Sub

    ''' <summary>Adds the options in seqno order, each in q.QM_language or else its base text.</summary>
    Private Shared Sub LoadAnswerOptions(ByVal q As QuestionModel)
        Dim rs As Recordset = DBLayer.execute_Query("SELECT aID, Answertext FROM tbl_answeroptions WHERE qID = ? ORDER BY seqno", {q.QuestionInternalId.ToString})
        Do While Not rs.EOF
            Dim answer As New AnswerModel
            answer.AnswerInternalId = Guid.Parse(rs.Fields("aID").Value)
            Dim t As Recordset = DBLayer.execute_Query("SELECT Answertext FROM tbl_answeroptions_t WHERE aID = ? AND isocode = ?", {answer.AnswerInternalId.ToString, LCase(q.QM_language)})
            Dim text As String = If(t.EOF, Nothing, Read(t, "Answertext"))
            text = If(text, Read(rs, "Answertext"))
            If text IsNot Nothing Then
                answer.AnswerText = text
            End If
            q.Answers.Add(answer)
            rs.MoveNext()
        Loop
    End Sub

    ''' <summary>
    ''' The value of a column, Nothing for NULL or a column the recordset lacks. A join names a
    ''' column that several of its tables have as "table.column", a single table by the column
    ''' alone, so "table.column" falls back to "column".
    ''' </summary>
    Friend Shared Function Read(ByVal rs As Recordset, ByVal name As String) As Object
        Try
            Return MainWindow.Nz(rs.Fields(name).Value, Nothing)
        Catch ex As Exception
            If name.Contains(".") Then
                Return Read(rs, name.Substring(name.IndexOf(".") + 1))
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets each property of fields from the column at the same place in columns, read as
    ''' prefix &amp; column; a NULL column leaves the property as it is.
    ''' </summary>
    Friend Shared Sub ReadFields(ByVal rs As Recordset, ByVal target As Object, ByVal prefix As String, ByVal columns As String(), ByVal fields As String())
        For i As Integer = 0 To columns.Length - 1
            Dim value As Object = Read(rs, prefix & columns(i))
            If value Is Nothing Then
                Continue For
            End If
            Dim prop = target.GetType().GetProperty(fields(i))
            Dim type As Type = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
            If type Is GetType(Guid) Then
                value = Guid.Parse(value)
            ElseIf type.IsEnum Then
                value = [Enum].Parse(type, value)
            Else
                value = CTypeDynamic(value, type)
            End If
            prop.SetValue(target, value)
        Next
    End Sub
#End Region

#Region "write"
    ''' <summary>Writes the header row of tbl_questlistheader, not the questions.</summary>
    Public Shared Function QuestionnaireToDB(ByVal qm As QuestionnaireModel) As Boolean
        Return SaveRow("tbl_questlistheader", HeaderColumns, FieldValues(qm, HeaderFields)) IsNot Nothing
    End Function

    ''' <summary>
    ''' Replaces the options of q in tbl_answeroptions by q.Answers, in their order, and stores
    ''' their texts for q.QM_language in tbl_answeroptions_t.
    ''' </summary>
    Public Shared Function QuestionAnswerOptionsToDb(ByVal q As QuestionModel) As Boolean
        Dim qid As String = q.QuestionInternalId.ToString
        Dim ok As Boolean = Run("DELETE FROM tbl_answeroptions WHERE qID = ?", qid)
        For i As Integer = 0 To q.Answers.Count - 1
            Dim answer As AnswerModel = q.Answers(i)
            ok = ok And Run("INSERT INTO tbl_answeroptions (aID, qID, seqno, Answertext) VALUES (?, ?, ?, ?)", answer.AnswerInternalId.ToString, qid, i, answer.AnswerText)
            ok = ok And SaveRow("tbl_answeroptions_t", {"aID", "isocode", "Answertext"}, {answer.AnswerInternalId.ToString, LCase(q.QM_language), answer.AnswerText}, 2) IsNot Nothing
        Next
        Return ok
    End Function

    ''' <summary>The row of tbl_questions: text, type, format (see lines_format) and question status.</summary>
    Public Shared Sub Save_tbl_question(ByVal q As QuestionModel, ByVal pBehaviour As String, ByVal pline As String, ByRef Query As String)
        SaveRow("tbl_questions", {"qID", "qText", "qType", "qFormat", "qStatus"}, {q.QuestionInternalId.ToString, q.QuestionText, pBehaviour, pline, q.StatusQuestion})
    End Sub

    ''' <summary>
    ''' The row of tbl_questions_t for language: text, kText (unformatted, from the first 254
    ''' characters) and language status. When the row existed with another text, the question id
    ''' and a space are appended to Query, which so tells the caller that stored texts changed.
    ''' </summary>
    Public Shared Sub Save_tbl_questionLang(ByVal q As QuestionModel, ByVal pBehaviour As String, ByVal pline As String, ByRef Query As String, ByVal language As String)
        Dim text As String = MainWindow.Nz(q.QuestionText, "")
        Dim kText As String = MainWindow.unformat(text.Substring(0, Math.Min(text.Length, 254)))
        Dim old As Recordset = SaveRow("tbl_questions_t", {"qID", "isocode", "qText", "kText", "qStatus"}, {q.QuestionInternalId.ToString, LCase(language), q.QuestionText, kText, MainWindow.Nz(q.StatusLanguage, "")}, 2)
        If old IsNot Nothing AndAlso Not old.EOF AndAlso MainWindow.Nz(Read(old, "qText"), "") <> text Then
            Query &= q.QuestionInternalId.ToString & " "
        End If
    End Sub

    ''' <summary>
    ''' Updates the row of table whose first keys columns hold the first keys values, or inserts
    ''' it when there is none. Returns the row as it was before (no rows after an insert), or
    ''' Nothing when a statement failed.
    ''' </summary>
    Friend Shared Function SaveRow(ByVal table As String, ByVal columns As String(), ByVal values As Object(), Optional ByVal keys As Integer = 1) As Recordset
        Dim where As String = String.Join(" AND ", columns.Take(keys).Select(Function(c) c & " = ?"))
        Dim keyValues As Object() = values.Take(keys).ToArray
        Dim old As Recordset = DBLayer.execute_Query("SELECT * FROM " & table & " WHERE " & where, keyValues)
        If old Is Nothing Then
            Return Nothing
        End If
        Dim sql As String
        If old.EOF Then
            sql = "INSERT INTO " & table & " (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", columns.Select(Function(c) "?")) & ")"
        Else
            sql = "UPDATE " & table & " SET " & String.Join(", ", columns.Skip(keys).Select(Function(c) c & " = ?")) & " WHERE " & where
            values = values.Skip(keys).Concat(keyValues).ToArray
        End If
        If DBLayer.execute_Query(sql, values) Is Nothing Then
            Return Nothing
        End If
        Return old
    End Function

    ''' <summary>Runs one parameterised statement; False when it failed, which is already shown.</summary>
    Friend Shared Function Run(ByVal sql As String, ByVal ParamArray values As Object()) As Boolean
        Return DBLayer.execute_Query(sql, values) IsNot Nothing
    End Function

    ''' <summary>The values of the named properties of source, in order.</summary>
    Friend Shared Function FieldValues(ByVal source As Object, ByVal fields As String()) As Object()
        Return fields.Select(Function(f) CallByName(source, f, CallType.Get)).ToArray
    End Function
#End Region

End Class
