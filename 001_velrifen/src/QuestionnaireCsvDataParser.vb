' Converts a questionnaire to and from comma-separated text, one question per line after a header.
' QuestionnaireToCsv writes id, internal id, text, type, the answers joined by ";", answer text,
' theme and status, and addEscChar quotes only the fields that contain a comma. CsvToQuestionnaire
' splits the text into lines and each line on commas, and it relies on Rework to hide the commas
' inside a quoted question text first. The two directions therefore agree only for lines in the
' layout QuestionnaireToCsv produces.
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports Microsoft.VisualBasic.FileIO

Public Class QuestionnaireCsvDataParser

    ''' <summary>
    ''' Reports UTF-8 where a plain StringWriter reports UTF-16. Writers that record an encoding,
    ''' such as the XML declaration written by XmlSerializer, read this property.
    ''' </summary>
    Public Class Utf8StringWriter
        Inherits StringWriter
        Public Sub New(ByVal sb As StringBuilder)
            MyBase.New(sb)
        End Sub
        Public Overrides ReadOnly Property Encoding As Encoding
            Get
                Return System.Text.Encoding.UTF8
            End Get
        End Property
    End Class

#Region "Obect to CSV"

    Public Shared Function QuestionnaireToCsv(ByVal questionnaire As QuestionnaireModel) As String

        Dim csv As String
        csv = String.Empty
        ' CsvToQuestionnaire skips this first line and never uses its column names.
        csv = " QuestionId" & vbTab & ",QuestionInternalId," & vbTab & "QuestionText" & vbTab & ",BehaviourType" & vbTab & ",Answers,AnswerText  ,Theme, StatusAnswer" + Environment.NewLine

        For Each q As QuestionModel In questionnaire.Questions

            csv += q.QuestionId + ","
            csv += q.QuestionInternalId.ToString + ","

            csv += addEscChar(q.QuestionText) + ","

            ' Types without answers write their name and an answers field holding one space, so
            ' the answers column is always present for them.
            Select Case q.BehaviourType
                Case QuestionType.FlatText
                    csv += "FlatText, ,"
                Case QuestionType.FlatTextNumeric
                    csv += "FlatTextNumeric, ,"
                Case QuestionType.YesNo
                    csv += "YesNo, ,"
                Case QuestionType.SingleChoice
                    csv += "SingleChoice,"
                    Dim answers As String = ""
                    For Each answer As AnswerModel In q.Answers

                        answers += answer.AnswerText + ";"
                    Next
                    ' The Count check avoids Substring(0, -1) on an empty list. Answers Red and
                    ' Blue give SingleChoice,Red;Blue, and a joined list that contains a comma is
                    ' quoted as a whole.
                    If q.Answers.Count > 0 Then answers = answers.Substring(0, answers.Length - 1)

                    csv += addEscChar(answers) + ","
                Case QuestionType.DateField
                    csv += "DateField, ,"
                Case QuestionType.Chapter
                    csv += "Chapter, ,"
                Case QuestionType.Enumeration
                    csv += "Enumeration, ,"
                Case QuestionType.InfoText
                    csv += "InfoText, ,"
                Case QuestionType.MultiChoice
                    csv += "MultiChoice,"
                    Dim answers As String = ""
                    For Each answer As AnswerModel In q.Answers

                        answers += answer.AnswerText + ";"
                    Next
                    If q.Answers.Count > 0 Then answers = answers.Substring(0, answers.Length - 1)
                    csv += addEscChar(answers) + ","
            End Select
            csv += addEscChar(q.AnswerText) + ","
            csv += addEscChar(q.Theme) + ","
            ' Status also ends with a comma, so each row splits into nine fields with the last one
            ' empty; the reader uses indexes 0 to 7.
            csv += addEscChar(q.StatusAnswer) + ","
            csv += Environment.NewLine
        Next

        Return csv

    End Function

    ''' <summary>
    ''' Wraps the value in quotes, doubling its embedded quotes, only when it holds a comma, so a,"b"
    ''' becomes "a,""b""". Nothing stays Nothing, which concatenates as an empty field.
    ''' </summary>
    Public Shared Function addEscChar(ByVal data As String) As String
        If data Is Nothing Then
            Return Nothing
        End If
        If data.Contains(",") Then
            data = """" & data.Replace("""", """""") & """"
        End If
        Return data
    End Function

#End Region


#Region "CSV to Object"
    Public Shared Function CsvToQuestionnaire(ByVal csv As String) As QuestionnaireModel
        Dim questionnaire As New QuestionnaireModel
        Dim sr As StringReader = New StringReader(csv)
        Dim headerline As String
        Dim Lines As String()
        Try


            ' Splitting on LF and then stripping CR from each line lets LF and CRLF files read the
            ' same way.
            Lines = csv.Split(vbLf)
            Dim headerArr As String()
            Dim table As System.Data.DataTable = New System.Data.DataTable()
            headerArr = Lines(0).Split(",")

            For Each headerCol As String In headerArr
                table.Columns.Add(New System.Data.DataColumn)
            Next

            Dim q As QuestionModel
            q = New QuestionModel
            headerline = ""
            For i As Integer = 1 To (Lines.Length - 1)
                q = New QuestionModel

                Dim line As String
                line = Lines(i)
                Dim LQtext As String

                LQtext = ""
                headerline = line.Replace(vbCr, "")
                Rework(headerline, LQtext)

                Dim rowArr As String()

                rowArr = headerline.Split(",")
                ' Lines with fewer than four fields are skipped, such as the empty piece after the
                ' final newline. A line that passes must still have at least eight fields, since
                ' indexes 5 to 7 are read below; otherwise the exception is rethrown to the
                ' caller.
                If rowArr.Length >= 4 Then
                    q.QuestionId = rowArr(0)
                    Try
                        ' An id that isn't a valid Guid, blank ones included, is replaced by a
                        ' fresh Guid, so such a question gets a new id on every load.
                        q.QuestionInternalId = Guid.Parse(rowArr(1))
                    Catch ex As Exception
                        q.QuestionInternalId = Guid.NewGuid()
                    End Try

                    ' When Rework found the question text quoted, the span's text is used instead
                    ' of the split field.
                    If LQtext = "" OrElse Not rowArr(2).StartsWith("""") Then
                        q.QuestionText = rowArr(2)
                    Else
                        q.QuestionText = LQtext
                    End If


                    ' Type names are matched case-sensitively, and FlatTextNumaric is accepted as
                    ' well as FlatTextNumeric. An unknown name leaves BehaviourType at its default
                    ' and loads no answers.
                    Select Case rowArr(3)
                        Case "FlatText"
                            q.BehaviourType = QuestionType.FlatText
                        Case "FlatTextNumaric"
                            q.BehaviourType = QuestionType.FlatTextNumeric
                        Case "FlatTextNumeric"
                            q.BehaviourType = QuestionType.FlatTextNumeric
                        Case "YesNo"
                            q.BehaviourType = QuestionType.YesNo
                        Case "SingleChoice"
                            q.BehaviourType = QuestionType.SingleChoice
                            Dim aLine As String
                            aLine = rowArr(4)
                            Dim aArr As String()
                            ' An answer text that contains ";" comes back as two answers, and an
                            ' empty field gives one answer with empty text. Each answer gets a new
                            ' Guid because the file stores none.
                            aArr = aLine.Split(";")
                            Dim answer As AnswerModel
                            For Each aLine1 In aArr
                                answer = New AnswerModel
                                answer.AnswerInternalId = Guid.NewGuid
                                answer.AnswerText = aLine1
                                q.Answers.Add(answer)
                            Next
                        Case "DateField"
                            q.BehaviourType = QuestionType.DateField
                        Case "MultiChoice"
                            q.BehaviourType = QuestionType.MultiChoice
                            Dim aLine As String
                            aLine = rowArr(4)
                            Dim aArr As String()
                            aArr = aLine.Split(";")
                            Dim answer As AnswerModel
                            For Each aLine1 In aArr
                                answer = New AnswerModel
                                answer.AnswerInternalId = Guid.NewGuid
                                answer.AnswerText = aLine1
                                q.Answers.Add(answer)
                            Next
                        Case "Chapter"
                            q.BehaviourType = QuestionType.Chapter
                        Case "Enumeration"
                            q.BehaviourType = QuestionType.Enumeration
                        Case "InfoText"
                            q.BehaviourType = QuestionType.InfoText
                    End Select

                    ' These three fields are taken exactly as split; unlike the question text,
                    ' they are never unquoted.
                    q.AnswerText = rowArr(5)
                    q.Theme = rowArr(6)
                    q.StatusAnswer = rowArr(7)
                    questionnaire.Questions.Add(q)
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try

        Return questionnaire
    End Function
    ''' <summary>
    ''' Handles only the first span between a ,", and the next ", in the line, and only when it
    ''' starts after position 0. Commas inside it become spaces so Split(",") keeps the column
    ''' count, and text taken from inside the span comes back through QText with its quotes undoubled.
    ''' </summary>
    Private Shared Sub Rework(ByRef finalLine As String, ByRef QText As String)

        Dim StartPos As Integer
        Dim StartString As String
        Dim EndString As String
        Dim quotedPart, NEWstring As String

        StartString = ",""" 'fixed subtring (marking start position)
        EndString = """," 'fixed subtring (marking end position)

        StartPos = finalLine.IndexOf(StartString) ' Start position
        Dim EndPos = finalLine.IndexOf(EndString) ' End position

        If (StartPos > 0 And EndPos > StartPos) Then
            quotedPart = finalLine.Substring(StartPos, EndPos - StartPos)
            NEWstring = quotedPart.Substring(2, quotedPart.Length - 2)
            NEWstring = NEWstring.Replace(",", " ") ' remove comma from string (to get proper CSV line)
            ' Replace swaps every occurrence of the span text in the line, not only the one at
            ' StartPos.
            finalLine = finalLine.Replace(quotedPart.Substring(2, quotedPart.Length - 2), NEWstring)
            QText = quotedPart.Substring(2, quotedPart.Length - 2).Replace("""""", """") ' String in "  chars with comma
        End If

    End Sub

#End Region

End Class
