Imports ADODB

''' <summary>
''' Saves and loads whole questionnaires in the database: the header (tbl_questlistheader), one
''' tbl_questlistitems row per question in order, the questions with their texts and answer
''' options, and for a questionnaire in answer or archive mode its answers (tbl_answerheader and
''' tbl_answeritems, keyed by QQAGUID).
''' </summary>
Public Class QuestionnaireSaveDB

    ''' <summary>Columns of tbl_answerheader and the QuestionnaireModel properties they hold.</summary>
    Private Shared ReadOnly AnswerColumns As String() = {"aID", "qqID", "qq_description", "qq_DateTime", "qqa_DateTime", "qqa_Name", "qqa_Email", "qqa_Telphone", "qqa_Company", "qqa_LK", "qqa_title"}
    Private Shared ReadOnly AnswerFields As String() = {"QQAGUID", "QQGUID", "Description", "DateAndTime", "DateAndTime", "QQAName", "QQAEmail", "QQATelphone", "QQACompany", "QQALK", "QQAPartnerTitle"}

    ''' <summary>
    ''' Returns "" when saved, "ERROR" when a write failed (the error is shown), and otherwise the
    ''' ids of questions whose stored text in this language was different and is now replaced.
    ''' Missing ids are given here, as when saving a file. Each question's texts are stored under
    ''' the questionnaire's language, which is set as its QM_language.
    ''' </summary>
    Public Shared Function SaveQuestionnair(ByVal q As QuestionnaireModel) As String
        Dim res As String = ""
        Try
            If Not q.QQGUID.HasValue Then
                q.QQGUID = Guid.NewGuid
            End If
            Dim qlid As String = q.QQGUID.ToString
            If Not QuestionnaireDBDataParser.QuestionnaireToDB(q) OrElse
               Not QuestionnaireDBDataParser.Run("DELETE FROM tbl_questlistitems WHERE qlID = ?", qlid) Then
                Return "ERROR"
            End If
            For i As Integer = 0 To q.Questions.Count - 1
                Dim question As QuestionModel = q.Questions(i)
                question.QM_language = q.LANGUAGE
                res &= question.SaveQuestionDB()
                If Not QuestionnaireDBDataParser.QuestionAnswerOptionsToDb(question) OrElse
                   Not QuestionnaireDBDataParser.Run("INSERT INTO tbl_questlistitems (qlID, qID, seqencenumber, questionnumber, theme, parent, criteria1, criteria2) VALUES (?, ?, ?, ?, ?, ?, ?, ?)",
                                                     qlid, question.QuestionInternalId.ToString, i, question.DirectQuestionId, question.Theme, question.Parent, question.Criteria1, question.Criteria2) Then
                    Return "ERROR"
                End If
            Next
            If q.IsRunMode() AndAlso Not SaveAnswers(q) Then
                Return "ERROR"
            End If
        Catch ex As Exception
            MainWindow.QCMsgBox(ex, True)
            Return "ERROR"
        End Try
        Return res
    End Function

    ''' <summary>
    ''' A new answer header starts with today's answerdate and status RECEIVED; saving again keeps
    ''' both and replaces the answers.
    ''' </summary>
    Private Shared Function SaveAnswers(ByVal q As QuestionnaireModel) As Boolean
        If Not q.QQAGUID.HasValue Then
            q.QQAGUID = Guid.NewGuid
        End If
        Dim aid As String = q.QQAGUID.ToString
        Dim old As Recordset = QuestionnaireDBDataParser.SaveRow("tbl_answerheader", AnswerColumns, QuestionnaireDBDataParser.FieldValues(q, AnswerFields))
        If old Is Nothing Then
            Return False
        End If
        Dim ok As Boolean = True
        If old.EOF Then
            ok = QuestionnaireDBDataParser.Run("UPDATE tbl_answerheader SET answerdate = ?, sastatus = ? WHERE aID = ?", Now, "RECEIVED", aid)
        End If
        ok = ok And QuestionnaireDBDataParser.Run("DELETE FROM tbl_answeritems WHERE aID = ?", aid)
        For i As Integer = 0 To q.Questions.Count - 1
            Dim question As QuestionModel = q.Questions(i)
            ok = ok And QuestionnaireDBDataParser.Run("INSERT INTO tbl_answeritems (aID, qID, seqencenumber, answertext, answstatus) VALUES (?, ?, ?, ?, ?)",
                                                      aid, question.QuestionInternalId.ToString, i, question.AnswerText, question.StatusAnswer)
        Next
        Return ok
    End Function

    ''' <summary>
    ''' An entry of the database list: "DB QQA" is an answer set (qqguid is its aID), any other
    ''' type a questionnaire (qqguid is its qlID).
    ''' </summary>
    Public Shared Function LoadQuestionnair(ByVal fn As FileName) As QuestionnaireModel
        If fn.Type = "DB QQA" Then
            Return LoadQuestionnairAnswers(fn.qqguid)
        End If
        Return LoadQuestionnair(fn.qqguid)
    End Function

    Public Shared Function LoadQuestionnair(ByVal qlid As Guid?) As QuestionnaireModel
        Return LoadQuestionnair(qlid.ToString)
    End Function

    ''' <summary>
    ''' The questionnaire with this qlID, its questions in the header's language; Nothing when there
    ''' is no such header.
    ''' </summary>
    Public Shared Function LoadQuestionnair(ByVal qlid As String) As QuestionnaireModel
        Dim rs As Recordset = DBLayer.execute_Query("SELECT * FROM tbl_questlistheader WHERE qlID = ?", {qlid})
        If rs Is Nothing OrElse rs.EOF Then
            Return Nothing
        End If
        Dim qm As New QuestionnaireModel
        QuestionnaireDBDataParser.ReadFields(rs, qm, "", QuestionnaireDBDataParser.HeaderColumns, QuestionnaireDBDataParser.HeaderFields)
        rs = DBLayer.execute_Query("SELECT * FROM tbl_questlistitems WHERE qlID = ? ORDER BY seqencenumber", {qlid})
        Do While Not rs.EOF
            Dim q As QuestionModel = QuestionnaireDBDataParser.DBToQuestion(rs.Fields("qID").Value, qm.LANGUAGE)
            QuestionnaireDBDataParser.ReadItem(rs, q)
            qm.Questions.Add(q)
            rs.MoveNext()
        Loop
        Return qm
    End Function

    ''' <summary>
    ''' The answer set with this aID: its questionnaire (qqID) with the respondent's fields, and each
    ''' question's answer text and status. Nothing when the answer set or its questionnaire is
    ''' missing.
    ''' </summary>
    Public Shared Function LoadQuestionnairAnswers(ByVal aid As String) As QuestionnaireModel
        Dim rs As Recordset = DBLayer.execute_Query("SELECT * FROM tbl_answerheader WHERE aID = ?", {aid})
        If rs Is Nothing OrElse rs.EOF Then
            Return Nothing
        End If
        Dim qm As QuestionnaireModel = LoadQuestionnair(CStr(rs.Fields("qqID").Value))
        If qm Is Nothing Then
            Return Nothing
        End If
        QuestionnaireDBDataParser.ReadFields(rs, qm, "", AnswerColumns, AnswerFields)
        rs = DBLayer.execute_Query("SELECT * FROM tbl_answeritems WHERE aID = ?", {aid})
        Do While Not rs.EOF
            For Each q As QuestionModel In qm.Questions
                If q.QuestionInternalId.ToString = rs.Fields("qID").Value Then
                    q.AnswerText = QuestionnaireDBDataParser.Read(rs, "answertext")
                    q.StatusAnswer = QuestionnaireDBDataParser.Read(rs, "answstatus")
                End If
            Next
            rs.MoveNext()
        Loop
        Return qm
    End Function

    ''' <summary>The questionnaires whose items include question q, as entries of the database list.</summary>
    Public Shared Function loadQuestionnaires(ByVal q As QuestionModel) As List(Of FileName)
        Dim list As New List(Of FileName)
        Dim rs As Recordset = DBLayer.execute_Query("SELECT DISTINCT tbl_questlistheader.qlID, tbl_questlistheader.qq_description, tbl_questlistheader.qq_DateTime, tbl_questlistheader.ql_type FROM tbl_questlistheader INNER JOIN tbl_questlistitems ON tbl_questlistheader.qlID = tbl_questlistitems.qlID WHERE tbl_questlistitems.qID = ? ORDER BY tbl_questlistheader.qq_description", {q.QuestionInternalId.ToString})
        Do While Not rs.EOF
            Dim fn As New FileName("")
            fn.qqguid = rs.Fields("qlID").Value
            fn.Name = MainWindow.Nz(rs.Fields("qq_description").Value, "")
            ' As in the main window's list, a questionnaire of type QQA is "DB QQ*", since "DB QQA"
            ' stands for an answer set.
            fn.Type = If(rs.Fields("ql_type").Value = "QQA", "DB QQ*", "DB " & rs.Fields("ql_type").Value)
            fn.QQDate = MainWindow.Nz(rs.Fields("qq_DateTime").Value, "")
            list.Add(fn)
            rs.MoveNext()
        Loop
        Return list
    End Function

End Class
