Imports velrifen

''' <summary>
''' The questionnaire files. Under Mono no question text can be set (its setter reports errors
''' through the main window), so the questions here have none.
''' </summary>
Public Class QuestionnaireFileTests

    ''' <summary>
    ''' Builds one question per QuestionType value, numbered from 1 with nLines equal to that
    ''' number, so each type's fields are written and read. Only the two choice types get answers,
    ''' and the second answer has its own font.
    ''' </summary>
    Private Shared Function SampleQuestionnaire() As QuestionnaireModel
        Dim q As New QuestionnaireModel With {.QQGUID = Guid.NewGuid, .QQAGUID = Guid.NewGuid, .Description = "Sample", .LANGUAGE = "EN", .QQCompany = "Asking Ltd",
                                              .QQAName = "Ann Answer", .QQAPartnerTitle = PartnerTitle.FEMALE, .XID = "X1", .QCVERSION = "1.0",
                                              .QuestionnaireMode = QuestionnaireModel.ModeTypes.AnswerMode}
        Dim n = 1
        For Each type As QuestionType In [Enum].GetValues(GetType(QuestionType))
            Dim question As New QuestionModel With {.QuestionId = CStr(n), .BehaviourType = type, .AnswerText = "answer " & n, .Theme = "T" & n, .nLines = n, .nWidth = 30, .StatusAnswer = "PASSED"}
            If type = QuestionType.SingleChoice Or type = QuestionType.MultiChoice Then
                question.Answers.Add(New AnswerModel With {.AnswerText = "Red"})
                question.Answers.Add(New AnswerModel With {.AnswerText = "Blue", .FontStyle = New FormatingModel With {.FontName = "Arial", .FontSize = 9}})
            End If
            q.Questions.Add(question)
            n += 1
        Next
        Return q
    End Function

    <Fact>
    Public Sub NativeFormatKeepsEveryFieldOfEachQuestionType()
        Dim q = SampleQuestionnaire()
        Dim changed = False
        ' True asks for the questions as well. changed must stay False, since every value needed
        ' is already in the written XML.
        Dim loaded = QuestionnaireXmlDataParser.XmlToQuestionnaire(QuestionnaireXmlDataParser.QuestionnaireToXml(q), changed, True, "")
        Assert.False(changed)
        For Each field In {"QQGUID", "QQAGUID", "Description", "LANGUAGE", "QQCompany", "QQAName", "QQAPartnerTitle", "XID", "QCVERSION", "QuestionnaireMode"}
            ' CallByName reads each named property late-bound, so one loop compares header fields
            ' of different types.
            Assert.Equal(CallByName(q, field, CallType.Get), CallByName(loaded, field, CallType.Get))
        Next
        Assert.Equal(q.Questions.Count, loaded.Questions.Count)
        For i = 0 To q.Questions.Count - 1
            For Each field In {"QuestionId", "QuestionInternalId", "BehaviourType", "AnswerText", "Theme", "nLines", "nWidth", "StatusAnswer"}
                Assert.Equal(CallByName(q.Questions(i), field, CallType.Get), CallByName(loaded.Questions(i), field, CallType.Get))
            Next
            ' Answers are compared in order, as their text joined with their internal id.
            Assert.Equal(q.Questions(i).Answers.Select(Function(a) a.AnswerText & a.AnswerInternalId.ToString), loaded.Questions(i).Answers.Select(Function(a) a.AnswerText & a.AnswerInternalId.ToString))
        Next
        ' The font size on the second answer of the multiple choice must come back as 9.
        Assert.Equal(9, loaded.Questions.First(Function(x) x.BehaviourType = QuestionType.MultiChoice).Answers(1).FontStyle.FontSize)
    End Sub

    <Fact>
    Public Sub IdsMissingFromAFileAreGivenAndReportedForWritingBack()
        Dim changed = False
        ' Only the questionnaire id and one question's type are given, and the type is read by its
        ' enum name.
        Dim xml = "<Questionnaire><QQGUID>" & Guid.NewGuid.ToString & "</QQGUID><Question><BehaviourType>FlatTextNumaric</BehaviourType></Question></Questionnaire>"
        Dim loaded = QuestionnaireXmlDataParser.XmlToQuestionnaire(xml, changed, True, "")
        ' changed reports that the missing internal id was given, so the caller knows to write the
        ' file back.
        Assert.True(changed)
        Assert.True(loaded.Questions(0).QuestionInternalId.HasValue)
        Assert.Equal(QuestionType.FlatTextNumaric, loaded.Questions(0).BehaviourType)
        ' Written back, the file loads unchanged; the header alone leaves the questions out.
        changed = False
        ' False reads only the header, so the questions are left out even though they are in the
        ' XML.
        Dim again = QuestionnaireXmlDataParser.XmlToQuestionnaire(QuestionnaireXmlDataParser.QuestionnaireToXml(loaded), changed, False, "")
        Assert.False(changed)
        Assert.Empty(again.Questions)
        ' Text that isn't XML ends in InvalidDataException.
        Assert.Throws(Of IO.InvalidDataException)(Function() QuestionnaireXmlDataParser.XmlToQuestionnaire("not xml", changed, True, "x.qq"))
    End Sub

    <Fact>
    Public Sub ListingAFileReadsItsHeaderWithoutWritingIt()
        Dim path = IO.Path.GetTempFileName
        Dim xml = "<Questionnaire><Description>Old</Description><Question><QuestionId>1</QuestionId></Question></Questionnaire>"
        IO.File.WriteAllText(path, xml)
        ' With False the questions are not read, and the file stays byte for byte as written.
        Assert.Equal("Old", QuestionnaireSave.LoadQuestionnair(path, False).Description)
        Assert.Equal(xml, IO.File.ReadAllText(path))
        ' Opening it reads the questions, gives the missing ids and writes them back.
        Assert.Single(QuestionnaireSave.LoadQuestionnair(path, True).Questions)
        ' The file gains a QQGUID element, which shows the given ids were written back.
        Assert.Contains("<QQGUID>", IO.File.ReadAllText(path))
    End Sub

    <Fact>
    Public Sub SavedAnswersKeepTheQuestionnaireTypeAndTitle()
        Dim path = IO.Path.GetTempFileName
        Dim q As New QuestionnaireModel With {.QCTYPE = "AUD", .QQAPartnerTitle = PartnerTitle.COMPANY}
        ' The questionnaire type and the partner title must survive the saved answers file.
        QuestionnaireSave.SaveQuestionnair(True, q, path, 0, False)
        Dim loaded = QuestionnaireSave.LoadQuestionnair(path)
        Assert.Equal("AUD", loaded.QCTYPE)
        Assert.Equal(PartnerTitle.COMPANY, loaded.QQAPartnerTitle)
    End Sub

    <Fact>
    Public Sub CsvImportKeepsTheWholeQuotedText()
        ' Rework is private and shared, so it is called by reflection. Its two arguments are
        ' ByRef, and Invoke writes the changed values back into args.
        Dim rework = GetType(QuestionnaireCsvDataParser).GetMethod("Rework", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim args As Object() = {"1,id,""a,""""b"""""",FlatText, ,x,,OPEN,", ""}
        rework.Invoke(Nothing, args)
        ' The quoted field's text comes out with its doubled quotes undone and its comma kept,
        ' giving a,"b".
        Assert.Equal("a,""b""", args(1))
        ' In the line, the comma inside the quotes becomes a space, so splitting on commas still
        ' finds each field in its place.
        Assert.Equal("1,id,""a """"b"""""",FlatText, ,x,,OPEN,", args(0))
    End Sub

    <Fact>
    Public Sub CsvExportQuotesTheWholeAnswerListAndLeavesUnquotedTextAsItIs()
        Dim q As New QuestionnaireModel
        Dim question As New QuestionModel With {.QuestionId = "1", .BehaviourType = QuestionType.SingleChoice, .AnswerText = "say ""hi"""}
        question.Answers.Add(New AnswerModel With {.AnswerText = "a"})
        question.Answers.Add(New AnswerModel With {.AnswerText = "c,d"})
        q.Questions.Add(question)
        ' The answers are joined with ";" and the whole list is quoted. The text holds quotes but
        ' no comma, so it is written as it is.
        Assert.Contains(",SingleChoice,""a;c,d"",say ""hi"",", QuestionnaireCsvDataParser.QuestionnaireToCsv(q))
    End Sub

End Class
