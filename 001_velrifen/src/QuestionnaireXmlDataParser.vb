Imports System.Globalization
Imports System.Text

''' <summary>
''' The native file format of questionnaires (.qq) and their answers (.qqa): an element for each
''' field of the questionnaire, of its questions and of their answer options.
''' </summary>
Public Class QuestionnaireXmlDataParser

    ''' <summary>
    ''' Names of public QuestionnaireModel properties, each written as a child element of the same
    ''' name in this order; none ends with "InternalId", so a missing QQGUID is handled by
    ''' XmlToQuestionnaire itself.
    ''' </summary>
    Private Shared ReadOnly HeaderFields As String() = {"QQGUID", "QQAGUID", "QuestionnaireModeString", "Description", "QQName", "QQAName", "QQAPartnerTitle", "QQEmail", "QQAEmail", "DateAndTime", "QQTelphone", "QQATelphone", "QQCompany", "QQACompany", "LK", "QQALK", "XID", "XNAME", "LANGUAGE", "QCTYPE", "QCVERSION"}
    ''' <summary>
    ''' QuestionInternalId is the only name here that FromElement counts as an id, and the
    ''' QuestionId element written from it is then replaced in QuestionnaireToXml.
    ''' </summary>
    Private Shared ReadOnly QuestionFields As String() = {"QuestionInternalId", "QuestionId", "BehaviourType", "QuestionText", "AnswerText", "Parent", "nLines", "nWidth", "Theme", "Criteria1", "Criteria2", "QM_language", "StatusAnswer", "StatusQuestion", "StatusLanguage"}
    Private Shared ReadOnly AnswerFields As String() = {"AnswerInternalId", "AnswerText"}
    ''' <summary>
    ''' Written inside a FontStyle child element of a question or answer element, and only when that
    ''' object has a FontStyle.
    ''' </summary>
    Private Shared ReadOnly FormatFields As String() = {"FontName", "FontSize", "FontDecoration"}

    ''' <summary>
    ''' Returns the whole questionnaire as one XML text, with questions and their answer options in
    ''' list order, which is the order XmlToQuestionnaire reads them back in.
    ''' </summary>
    Public Shared Function QuestionnaireToXml(ByVal q As QuestionnaireModel) As String
        Dim root = ToElement("Questionnaire", q, HeaderFields)
        For Each question As QuestionModel In q.Questions
            Dim element = ToElement("Question", question, QuestionFields)
            ' An InfoText question shows no id but keeps the one it has.
            element.SetElementValue("QuestionId", question.DirectQuestionId)
            AddFormat(element, question.FontStyle)
            For Each answer As AnswerModel In question.Answers
                Dim option_ = ToElement("Answer", answer, AnswerFields)
                AddFormat(option_, answer.FontStyle)
                element.Add(option_)
            Next
            root.Add(element)
        Next
        Dim sb As New StringBuilder
        Using writer As New QuestionnaireCsvDataParser.Utf8StringWriter(sb)
            ' Saving the root element, not just taking its text, makes the writer also emit the
            ' XML declaration.
            root.Save(writer)
        End Using
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Reads a questionnaire; with loadQuestions False only its header. Ids that the file lacks
    ''' are given here; after a read of the questions, modelChanged then tells the caller to write
    ''' the file again (a header alone must not replace the file).
    ''' </summary>
    Public Shared Function XmlToQuestionnaire(ByVal xml As String, ByRef modelChanged As Boolean, ByVal loadQuestions As Boolean, ByVal filePath As String) As QuestionnaireModel
        Dim root As XElement
        Try
            root = XElement.Parse(xml)
        Catch ex As Xml.XmlException
            ' Only malformed XML is wrapped with the file path; errors from FromElement while
            ' setting values still reach the caller unchanged.
            Throw New IO.InvalidDataException("Not a questionnaire file: " & filePath, ex)
        End Try
        Dim q As New QuestionnaireModel
        FromElement(root, q, HeaderFields)
        If Not q.QQGUID.HasValue Then
            q.QQGUID = Guid.NewGuid
            ' When the header has a QQGUID, modelChanged keeps the value that the caller passed
            ' in, and the reads below can only turn it True.
            modelChanged = loadQuestions
        End If
        If Not loadQuestions Then Return q
        For Each element In root.Elements("Question")
            Dim question As New QuestionModel
            ' Or, not OrElse, so FromElement still runs and fills the question after modelChanged
            ' is already True.
            modelChanged = modelChanged Or FromElement(element, question, QuestionFields)
            question.FontStyle = ReadFormat(element)
            For Each optionElement In element.Elements("Answer")
                Dim answer As New AnswerModel
                modelChanged = modelChanged Or FromElement(optionElement, answer, AnswerFields)
                answer.FontStyle = ReadFormat(optionElement)
                question.Answers.Add(answer)
            Next
            q.Questions.Add(question)
        Next
        Return q
    End Function

    Private Shared Function ToElement(ByVal name As String, ByVal source As Object, ByVal fields As String()) As XElement
        ' Properties that are Nothing get no element, so on reading they keep the new object's
        ' default; an empty string still gets an element and reads back as "".
        Return New XElement(name, From field In fields Let value = CallByName(source, field, CallType.Get)
                                  Where value IsNot Nothing Select New XElement(field, value))
    End Function

    Private Shared Sub AddFormat(ByVal element As XElement, ByVal format As FormatingModel)
        If format IsNot Nothing Then element.Add(ToElement("FontStyle", format, FormatFields))
    End Sub

    Private Shared Function ReadFormat(ByVal element As XElement) As FormatingModel
        Dim formatElement = element.Element("FontStyle")
        If formatElement Is Nothing Then Return Nothing
        Dim format As New FormatingModel
        FromElement(formatElement, format, FormatFields)
        Return format
    End Function

    ''' <summary>Sets each field that the element holds; True when an id field is missing.</summary>
    Private Shared Function FromElement(ByVal element As XElement, ByVal target As Object, ByVal fields As String()) As Boolean
        Dim idMissing = False
        For Each field In fields
            ' Element takes the first child with this name, and children that no field names are
            ' ignored.
            Dim value = element.Element(field)
            If value Is Nothing Then
                ' Matches QuestionInternalId and AnswerInternalId only; the id is flagged here but
                ' not set.
                idMissing = idMissing Or field.EndsWith("InternalId")
                Continue For
            End If
            ' Each field must name a public property of the target's type.
            Dim prop = target.GetType().GetProperty(field)
            ' Unwraps Nullable, so a Guid? or Integer? property is parsed as Guid or Integer.
            Dim type = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
            If type Is GetType(Guid) Then
                prop.SetValue(target, Guid.Parse(value.Value))
            ElseIf type.IsEnum Then
                ' Enum.Parse reads back the member name that ToElement wrote from the enum's text.
                prop.SetValue(target, [Enum].Parse(type, value.Value))
            Else
                ' Invariant culture, so a value written as "12.5" reads back as 12.5 under any
                ' user locale.
                prop.SetValue(target, Convert.ChangeType(value.Value, type, CultureInfo.InvariantCulture))
            End If
        Next
        Return idMissing
    End Function

End Class
