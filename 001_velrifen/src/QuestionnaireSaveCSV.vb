' Saves a questionnaire as a CSV file through QuestionnaireCsvDataParser and loads one back.
' Saving works on the result of QuestionnaireCloner.Clone, clears the answers in edit mode, and
' then tries to open the file in Excel.
Imports System
Imports System.Runtime.InteropServices
Imports System.IO


Public Class QuestionnaireSaveCSV

    Public Shared Sub SaveQuestionnair(ByVal q As QuestionnaireModel, ByVal outputPath As String)

        Dim qq As QuestionnaireModel
        qq = Nothing

        ' An empty path writes nothing and skips the Excel launch.
        If Not String.IsNullOrEmpty(outputPath) Then
            qq = QuestionnaireCloner.Clone(q)
            ' In edit mode the answer text and status are blanked in qq, so the file holds only
            ' the questions.
            If qq.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode Then

                For Each qst In qq.Questions
                    qst.AnswerText = Nothing
                    qst.StatusAnswer = Nothing
                Next

            End If

            Dim data = QuestionnaireCsvDataParser.QuestionnaireToCsv(qq)

            ' False makes the writer overwrite any existing file.
            Using sw As New StreamWriter(outputPath, False)
                sw.Write(data)
            End Using

            ' open file in excel if possible
            Try
                ' This runs after the writer is closed. A failure to start Excel is ignored.
                Process.Start("excel", outputPath)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Shared Function LoadQuestionnair(ByVal filePath As String) As QuestionnaireModel

        Dim q As QuestionnaireModel
        q = Nothing

        Using sr As New StreamReader(filePath)
            Dim data As String = sr.ReadToEnd()
            q = QuestionnaireCsvDataParser.CsvToQuestionnaire(data)
        End Using

        Return q
    End Function

End Class
