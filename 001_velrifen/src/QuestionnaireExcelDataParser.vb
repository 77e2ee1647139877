' Converts between a questionnaire model and one Excel worksheet through Office Interop, using a
' header row and one question per row from row 2. The columns are number, text, type, options,
' answer, theme and, outside edit mode, status. Export writes a type label and joins choice
' options with ";". Import reads the same columns back, splitting the options on ";" into answer
' models with new GUIDs, and then closes the workbook. addEscChar and Utf8StringWriter are
' standalone text helpers for quoted comma-separated values and UTF-8 string output.
Imports System.IO
Imports System.Text
Imports System.Linq
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Public Class QuestionnaireExcelDataParser

	Public Shared Function QuestionnaireToExcel(questionnaire As QuestionnaireModel) As Excel.Workbook

        Dim xlWB As Excel.Workbook = Nothing
        Dim isEditMode As Boolean = False

        ' In edit mode the answer text and status are cleared on the passed model's own questions,
        ' so a caller that needs them kept must pass a copy, as SaveQuestionnair does.
        If questionnaire.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode Then isEditMode = True   'if editmode remove answers and status from file

        For Each oQ In questionnaire.Questions
            If questionnaire.QuestionnaireMode = QuestionnaireModel.ModeTypes.EditMode Then '    just remove text-answers (not selected ones or others like numerical etc.)
                oQ.AnswerText = Nothing
                oQ.StatusAnswer = Nothing
            End If
        Next

        Try
            Dim missing As Object = System.Reflection.Missing.Value
            Dim excelApplication As New Excel.Application()

            ' The Excel window is shown only when ReadParameter returns "YES" for
            ' OPENEXCELFOREGROUND; SaveQuestionnair makes the same check to decide whether to
            ' close the workbook.
            If DBLayer.ReadParameter("OPENEXCELFOREGROUND", "YES") = "YES" Then
                excelApplication.Visible = True
            End If

			xlWB = excelApplication.Workbooks.Add(missing)
			' Row 1 of the first sheet holds the headers written below, and question i goes to row
			' i + 2; ExcelToQuestionnaire reads these same column positions.
			Dim xlWs As Excel.Worksheet = xlWB.Sheets(1)
            Dim Question As New QuestionModel
			xlWs.Cells(1, 1) = "Nbr."
			xlWs.Cells(1, 2) = "Question Text"
			xlWs.Cells(1, 3) = "Question Type"
			xlWs.Cells(1, 4) = "Answer Options"
			xlWs.Cells(1, 5) = "Answer Text"
            xlWs.Cells(1, 6) = "Theme"

            If isEditMode = False Then
                xlWs.Cells(1, 7) = "Status"
            End If

            xlWs.Columns(2).columnwidth = 30
            xlWs.Columns(4).columnwidth = 30
            xlWs.Columns(5).columnwidth = 30

            xlWs.Columns(2).WrapText = True
            xlWs.Columns(4).WrapText = True
            xlWs.Columns(5).WrapText = True

            ' The styled header band is A to F in edit mode and A to G otherwise, matching whether
            ' the Status header in column 7 was written.
            Dim xlHead As Excel.Range
            If isEditMode Then
                xlHead = xlWs.Range("A1", "F1")
            Else
                xlHead = xlWs.Range("A1", "G1")
            End If

            xlHead.Font.Bold = True
			xlHead.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)
			xlHead.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightBlue)

            
            For iCnt = 0 To questionnaire.Questions.Count - 1
                Question = questionnaire.Questions(iCnt)
                ' The leading apostrophe makes Excel keep the id as text, so an id like 1.10 is
                ' not turned into the number 1.1.
                xlWs.Cells(iCnt + 2, 1) = "'" & Question.QuestionId
                xlWs.Cells(iCnt + 2, 2) = Question.QuestionText

                Select Case Question.BehaviourType
                    Case QuestionType.FlatText
                        xlWs.Cells(iCnt + 2, 3) = "Text"
                    Case QuestionType.FlatTextNumeric
                        xlWs.Cells(iCnt + 2, 3) = "Numeric"
                    Case QuestionType.YesNo
                        xlWs.Cells(iCnt + 2, 3) = "Yes/No"
                    Case QuestionType.SingleChoice
                        xlWs.Cells(iCnt + 2, 3) = "Single Choice"
                        xlWs.Cells(iCnt + 2, 4) = ""

                        ' The cell starts as an empty string, so every option is appended after
                        ' the previous one, each followed by the ";" that the import splits on.
                        For Each Answer In Question.Answers
                            xlWs.Cells(iCnt + 2, 4) = xlWs.Cells(iCnt + 2, 4).Value + Answer.AnswerText + ";"
                        Next

                        ' Drops the trailing ";" left by the loop: options "Yes" and "No" build
                        ' "Yes;No;" and end as "Yes;No". With no options the trim is skipped.
                        If Question.Answers.Count > 0 Then xlWs.Cells(iCnt + 2, 4).Value = xlWs.Cells(iCnt + 2, 4).Value.Substring(0, xlWs.Cells(iCnt + 2, 4).Value.Length - 1)
                    Case QuestionType.DateField
                        xlWs.Cells(iCnt + 2, 3) = "Date"
                    Case QuestionType.MultiChoice
                        xlWs.Cells(iCnt + 2, 3) = "MultiChoice"
                        xlWs.Cells(iCnt + 2, 4) = ""

                        For Each Answer In Question.Answers
                            xlWs.Cells(iCnt + 2, 4) = xlWs.Cells(iCnt + 2, 4).Value + Answer.AnswerText + ";"
                        Next

                        If Question.Answers.Count > 0 Then xlWs.Cells(iCnt + 2, 4).Value = xlWs.Cells(iCnt + 2, 4).Value.Substring(0, xlWs.Cells(iCnt + 2, 4).Value.Length - 1)

                    Case QuestionType.Chapter
                        xlWs.Cells(iCnt + 2, 3) = "Chapter"
                    Case QuestionType.Enumeration
                        xlWs.Cells(iCnt + 2, 3) = "Enumeration"
                    Case QuestionType.InfoText
                        xlWs.Cells(iCnt + 2, 3) = "Info Text"

                End Select

                ' Column 5 receives the answer text, which is already Nothing in edit mode. Column
                ' 7 is filled only outside edit mode, in line with the headers.
                xlWs.Cells(iCnt + 2, 5) = Question.AnswerText
				xlWs.Cells(iCnt + 2, 6) = Question.Theme

                If isEditMode = False Then xlWs.Cells(iCnt + 2, 7) = Question.StatusAnswer
            Next
        Catch ex As Exception
            Throw ex
        End Try

        Return xlWB
    End Function


	''' <summary>
	''' A StringWriter over a caller's StringBuilder that reports UTF-8 as its Encoding instead of
	''' the UTF-16 a StringWriter normally reports. This matters to writers that emit their
	''' encoding, such as an XML declaration.
	''' </summary>
	Public Class Utf8StringWriter
		Inherits StringWriter

        Public Sub New(sb As StringBuilder)
            MyBase.New(sb)
        End Sub

        Public Overrides ReadOnly Property Encoding() As Encoding
            Get
                Return Encoding.UTF8
            End Get
        End Property
	End Class

	''' <summary>
	''' Prepares a value for a comma-separated line. Inner quotes are doubled, and the result is
	''' wrapped in quotes when it contains a comma or a quote: a"b,c becomes "a""b,c". Nothing is
	''' returned as Nothing.
	''' </summary>
	Public Shared Function addEscChar(data As String) As String
		If data Is Nothing Then
			Return Nothing
		End If

		data = data.Replace("""", """""")
		If data.Contains(",") OrElse data.Contains("""") Then
			data = """" & data & """"
		End If

		Return data
	End Function

    ''' <summary>
    ''' Reads rows 2 through UsedRange.Rows.Count of the sheet at the given index (default 1) into
    ''' one QuestionModel per row, each with language "en". The workbook is closed only after every
    ''' row has been read; an exception skips the Close.
    ''' </summary>
    Public Shared Function ExcelToQuestionnaire(wb As Workbook, Optional sheetname As Integer = 1) As QuestionnaireModel

        Dim questionnaire As New QuestionnaireModel
        Try

            Dim xlWs As Excel.Worksheet = wb.Sheets(sheetname)
            Dim Question As New QuestionModel
			Dim answers As Object

            For iCnt As Integer = 2 To xlWs.UsedRange.Rows.Count
                Question = New QuestionModel
                Question.QM_language = "en"
                Question.QuestionId = xlWs.Cells(iCnt, 1).Value
                Question.QuestionText = xlWs.Cells(iCnt, 2).Value

                ' Accepts both "Flat Text" and the "Text" label that QuestionnaireToExcel writes.
                ' Type text that matches no case leaves BehaviourType as QuestionModel initialises
                ' it.
                Select Case xlWs.Cells(iCnt, 3).Value
                    Case "Flat Text", "Text"
                        Question.BehaviourType = QuestionType.FlatText
                    Case "Numeric"
                        Question.BehaviourType = QuestionType.FlatTextNumeric
                    Case "Numeric"
                        Question.BehaviourType = QuestionType.FlatTextNumeric
                    Case "Yes/No"
                        Question.BehaviourType = QuestionType.YesNo
                    Case "Single Choice"
                        Question.BehaviourType = QuestionType.SingleChoice

                        ' Convert.ToString turns an empty cell into "", which Split returns as a
                        ' single empty option. "Yes;No" gives two options, each with a fresh GUID
                        ' as its internal id.
                        answers = Convert.ToString(xlWs.Cells(iCnt, 4).Value).Split(";")

                        Dim Answer As AnswerModel
                        For Each answertext As Object In answers
                            Answer = New AnswerModel
                            Answer.AnswerInternalId = Guid.NewGuid()
                            Answer.AnswerText = answertext
                            Question.Answers.Add(Answer)
                        Next

                    Case "Date"
                        Question.BehaviourType = QuestionType.DateField
                    Case "MultiChoice"
                        Question.BehaviourType = QuestionType.MultiChoice

                        answers = Convert.ToString(xlWs.Cells(iCnt, 4).Value).Split(";")


                        Dim Answer As AnswerModel
                        For Each answertext As Object In answers
                            Answer = New AnswerModel
                            Answer.AnswerInternalId = Guid.NewGuid()
                            Answer.AnswerText = answertext
                            Question.Answers.Add(Answer)
                        Next

                    Case "Chapter"
                        Question.BehaviourType = QuestionType.Chapter
                    Case "Enumeration"
                        Question.BehaviourType = QuestionType.Enumeration
                    Case "Info Text"
                        Question.BehaviourType = QuestionType.InfoText
                End Select

                ' Only column 5 supplies the answer text; the theme and status columns are not
                ' read back into the model.
                Question.AnswerText = xlWs.Cells(iCnt, 5).Value
                questionnaire.Questions.Add(Question)
            Next

            wb.Close()

        Catch ex As Exception
            Throw ex
        End Try
        Return questionnaire
    End Function

End Class
