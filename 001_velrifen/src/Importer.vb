''' <summary>
''' Reads the answers of a questionnaire PDF that Exporter.m_CreatePDF wrote: the answerer's form
''' fields, one field per question named by its PDFQuestionInternalId, and the document
''' information, whose Title is the questionnaire's QQGUID.
''' </summary>
Public Class Importer

    Public Shared Function Import(ByVal filename As String) As PDFDescriptor
        Dim reader As New dbAutoTrack.PDFWriter.PDFEditor
        reader.ReadPdf(filename)
        Dim result As New PDFDescriptor
        For Each obj In reader.GetPdfObjects
            Dim name = Raw(obj, "T")
            If name Is Nothing Then
                ' The document information: Title is the QQGUID, Producer "Velrifen " & QCVERSION.
                If Raw(obj, "Title") IsNot Nothing AndAlso Raw(obj, "Producer") IsNot Nothing Then
                    Dim id As Guid
                    If Guid.TryParse(Raw(obj, "Title"), id) Then result.QQID = id
                    result.QCVERSION = Raw(obj, "Producer").Replace("Velrifen ", "")
                End If
                Continue For
            End If
            Dim value = Raw(obj, "V")
            Select Case name
                Case "QQACompany" : result.QQACompany = value
                Case "QQAName" : result.QQAName = value
                Case "QQAEMail" : result.QQAEmail = value
                Case "QQATelephone" : result.QQATelphone = value
                Case Else
                    If value Is Nothing OrElse value = "Off" Then Continue For
                    If Raw(obj, "FT") = "Tx" Then
                        result.Answers(name) = New PDFAnswer With {.Type = PDFAnswerType.Str, .Value = value}
                    ElseIf name.Contains("!") Then
                        ' A ticked check box of a multiple choice: "question!option".
                        AddChoice(result, name.Substring(0, name.LastIndexOf("!"c)), name.Substring(name.LastIndexOf("!"c) + 1))
                    Else
                        ' A radio group: its value is "question!option" for a single choice and
                        ' "question!label" for Yes/No, whose label is the answer text.
                        Dim choice = value.Substring(value.LastIndexOf("!"c) + 1)
                        Dim id As Guid
                        If Guid.TryParse(choice, id) Then
                            AddChoice(result, name, choice)
                        Else
                            result.Answers(name) = New PDFAnswer With {.Type = PDFAnswerType.Str, .Value = choice}
                        End If
                    End If
            End Select
        Next
        Return result
    End Function

    Private Shared Function Raw(ByVal obj As dbAutoTrack.PDFWriter.Element.PdfObject, ByVal key As String) As String
        Dim item = obj.GetDictionaryItem(key)
        Return If(item Is Nothing, Nothing, item.RawData)
    End Function

    Private Shared Sub AddChoice(ByVal result As PDFDescriptor, ByVal question As String, ByVal answerId As String)
        If Not result.Answers.ContainsKey(question) Then result.Answers(question) = New PDFAnswer With {.Type = PDFAnswerType.Choice}
        result.Answers(question).Answers.Add(Guid.Parse(answerId))
    End Sub

End Class

''' <summary>What a questionnaire PDF holds: its ids, the answerer and the answers by question.</summary>
Public Class PDFDescriptor
    Public Property QQID As Guid?
    Public Property QCVERSION As String
    Public Property QQAGUID As Guid?
    Public Property QQAName As String
    Public Property QQAEmail As String
    Public Property QQATelphone As String
    Public Property QQACompany As String
    Public Property QQALK As String
    Public Property LANGUAGE As String
    Public Property Answers As New Dictionary(Of String, PDFAnswer)
End Class

''' <summary>One question's answer: a text, or the ids of the ticked options.</summary>
Public Class PDFAnswer
    Public Property Type As PDFAnswerType
    Public Property Value As String
    Public Property Answers As New List(Of Guid)
End Class

Public Enum PDFAnswerType
    Str
    Choice
End Enum
