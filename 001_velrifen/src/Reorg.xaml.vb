' Checks questionnaire headers of type QQ or QQA and repairs missing question translations. For
' each header with a non-empty id, and only when the text option is checked, ReorgQuestions
' reloads the questionnaire from the database. If it can't be read or has no questions, it can be
' marked for deletion. Otherwise each question without a row in tbl_questions_t for the
' questionnaire's language gets one inserted, along with its answer options. Every step is logged
' through RLogEntry to the main log under "REORG" and to a report window.
Imports System.Windows
Imports System.Windows.Threading

Public Class Reorg

    ''' <summary>
    ''' Report window kept for the life of this window; RunReorg resets its text at the start of
    ''' each run and RLogEntry appends to it.
    ''' </summary>
    Dim fReport As New FormInternal

    Private Sub btnQuit_Click(sender As Object, e As RoutedEventArgs) Handles btnQuit.Click
        Close()
    End Sub

    Private Sub btnStart_Click(sender As Object, e As RoutedEventArgs) Handles btnStart.Click
        ' RunReorg runs on the UI thread, so the wait cursor stays until the whole scan returns.
        Cursor = System.Windows.Input.Cursors.Wait
        RunReorg()
        Cursor = System.Windows.Input.Cursors.Arrow
    End Sub

    Private Sub RunReorg()
        fReport.Text = "Reorganisation"
        fReport.txtBox.Text = "Reorganisation of database entries " + Now
        Dim rst = DBLayer.execute_Query("SELECT tbl_questlistheader.qlID, tbl_questlistheader.qq_description, tbl_questlistheader.qq_DateTime, tbl_questlistheader.ql_type  FROM tbl_questlistheader where ql_type='QQ' or ql_type='QQA'")
        If Not IsNothing(rst) Then
            While rst.EOF <> True
                Dim QQGuid As String = ""
                Dim hashKey As String
                Dim GuID As System.Guid
                ' Rows whose first field is Nothing or empty are skipped.
                If Not IsNothing(rst.Fields(0).Value) Then
                    QQGuid = rst.Fields(0).Value

                End If
                If QQGuid = "" Then
                    rst.MoveNext()
                    Continue While
                End If

                ' Parsing and re-formatting normalises the id, e.g.
                ' "{0A1B2C3D-0000-0000-0000-000000000000}" becomes
                ' "0a1b2c3d-0000-0000-0000-000000000000". Only hex digits and hyphens then reach
                ' the SQL built in ReorgQuestions.
                GuID = System.Guid.Parse(QQGuid)
                hashKey = GuID.ToString
                ' An unchecked or indeterminate box compares as not True, so the loop still walks
                ' every row but does nothing with it. A Nothing mark-deletion value converts to
                ' False.
                If CheckBoxReorgText.IsChecked = True Then
                    ReorgQuestions(hashKey, MainWindow.Nz(rst.Fields(1).Value, ""), CheckBoxReorgMarkDeletion.IsChecked)
                End If

                rst.MoveNext()
            End While
        End If
        RLogEntry("Reorganisation done at " + Now, MainWindow.LogTypes.LogTypInformation)
    End Sub

    Private Sub ReorgQuestions(ByVal pQQGUID As String, ByVal description As String, ByVal markDeletion As Boolean)
        Try

            '------------------------------------------
            ' Questionnaires
            '------------------------------------------
            Dim qm As QuestionnaireModel = Nothing
            Dim rst2 As ADODB.Recordset
            RLogEntry("*************** Check Questionnaire " + description + " ", MainWindow.LogTypes.LogTypInformation)

            ' Joins items, header and questions for one questionnaire, ordered by sequence number,
            ' so the questions load in questionnaire order.
            rst2 = DBLayer.execute_Query("SELECT * FROM (tbl_questlistitems INNER JOIN tbl_questlistheader ON tbl_questlistitems.qlID = tbl_questlistheader.qlID) INNER JOIN tbl_questions ON tbl_questlistitems.qID = tbl_questions.qID WHERE (((tbl_questlistitems.qlID)='" + pQQGUID + "')) ORDER BY tbl_questlistitems.seqencenumber;")
            qm = QuestionnaireDBDataParser.DBToQuestionnaire(rst2)
            ' A Nothing result is treated as unreadable. With marking on, a new model holding only
            ' the GUID, description and Deleted mode is written back.
            If IsNothing(qm) = True Then
                RLogEntry("Error reloading questions from DB " + description + " -> Repair or Delete", MainWindow.LogTypes.LogTypeError)
                If markDeletion = True Then
                    Dim qm2 = New QuestionnaireModel
                    qm2.QQGUID = System.Guid.Parse(pQQGUID)
                    qm2.Description = description
                    qm2.QuestionnaireMode = QuestionnaireModel.ModeTypes.Deleted
                    QuestionnaireDBDataParser.QuestionnaireToDB(qm2)
                    RLogEntry("Questionnaire" + description + " marked for deletion", MainWindow.LogTypes.LogTypeError)
                End If

            Else
                RLogEntry("Check questions for " + description + " ", MainWindow.LogTypes.LogTypInformation)
                ' A readable questionnaire with zero questions is flagged by setting "DEL" on the
                ' loaded model itself before saving it.
                If qm.Questions.Count = 0 Then
                    RLogEntry("Questionnaire" + description + " without Questions!", MainWindow.LogTypes.LogTypeError)
                    If markDeletion = True Then
                        qm.QuestionnaireModeString = "DEL"
                        QuestionnaireDBDataParser.QuestionnaireToDB(qm)
                        RLogEntry("Questionnaire" + description + " marked for deletion", MainWindow.LogTypes.LogTypeError)
                    End If
                Else
                    '------------------------------------------
                    'Questions
                    '------------------------------------------
                    Dim hashKeyQ As String
                    Dim GuIDQ As System.Guid
                    For Each q In qm.Questions
                        Dim isCheck As String

                        GuIDQ = System.Guid.Parse(q.QuestionInternalId.ToString)
                        hashKeyQ = GuIDQ.ToString
                        ' Looks for a translation row in the questionnaire's language, lowercased.
                        ' Nothing from LookUpQuery means none exists, so one is inserted below.
                        isCheck = DBLayer.LookUpQuery("SELECT  tbl_questions_t.qID FROM tbl_questions_t WHERE (((tbl_questions_t.qID)='" + hashKeyQ + "') AND ((tbl_questions_t.isocode)='" + qm.LANGUAGE.ToLower.Replace("'", "''") + "'));", True)
                        If IsNothing(isCheck) Then
                            RLogEntry("Insert questions into DB for " + description + " Question: " + q.QuestionText + " Language: " + qm.LANGUAGE, MainWindow.LogTypes.LogTypWarning)

                            Dim kText As String
                            ' The text is cut to at most 254 characters before unformat: a
                            ' 300-character text keeps characters 0 to 253, and a 40-character
                            ' text is kept whole.
                            kText = MainWindow.unformat(MainWindow.Nz(q.QuestionText.ToString, "").ToString.Substring(0, Math.Min(q.QuestionText.ToString.Length, 254)))
                            ' Single quotes are doubled in each value, and the row is stamped with
                            ' qStatus "REORG".
                            DBLayer.execute_Command("INSERT INTO tbl_questions_t ( qID, qText, kText, isocode, qStatus) values ('" + q.QuestionInternalId.ToString.Replace("'", "''") + "','" + q.QuestionText.Replace("'", "''") + "','" + kText.Replace("'", "''") + "','" + qm.LANGUAGE.ToLower.Replace("'", "''") + "','REORG')")
                            ' The question is tagged with the questionnaire's language before its
                            ' answer options are written.
                            q.QM_language = qm.LANGUAGE
                            QuestionnaireDBDataParser.QuestionAnswerOptionsToDb(q)
                        Else
                            RLogEntry("Question is OK: " + q.QuestionText + " Language: " + qm.LANGUAGE, MainWindow.LogTypes.LogTypInformation)
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            ' A failure shows an error box and ends only this questionnaire; RunReorg goes on with
            ' the next header.
            MainWindow.QCMsgBox(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Moving the selection to the end and scrolling keeps the latest line visible. Show runs on
    ''' every entry, so the report window appears with the first message.
    ''' </summary>
    Private Sub RLogEntry(ByVal RText As String, ByVal logType As MainWindow.LogTypes)
        MainWindow.LogEntry(RText, logType, "REORG")
        fReport.txtBox.Text = fReport.txtBox.Text + vbCrLf + RText
        fReport.txtBox.SelectionStart = Len(fReport.txtBox.Text)
        fReport.txtBox.ScrollToCaret()
        fReport.txtBox.Focus()
        fReport.Show()
    End Sub

    Private Sub Reorg_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        InitializeComponent()
    End Sub

    Private Sub CheckBoxReorgText_Click(sender As Object, e As RoutedEventArgs) Handles CheckBoxReorgText.Click
        ' Returns early if the mark-deletion box isn't assigned yet.
        If IsNothing(CheckBoxReorgMarkDeletion) Then
            Return
        End If
        ' Marking for deletion only happens inside the text reorganisation, so unchecking text
        ' also clears and disables it.
        If CheckBoxReorgText.IsChecked = False Then
            CheckBoxReorgMarkDeletion.IsChecked = False
            CheckBoxReorgMarkDeletion.IsEnabled = False
        Else
            CheckBoxReorgMarkDeletion.IsEnabled = True
        End If
    End Sub
End Class
