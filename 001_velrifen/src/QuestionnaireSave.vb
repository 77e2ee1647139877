' Writes questionnaires as XML to a file or an in-memory stream and reads them back from a file or
' a stream, with QuestionnaireXmlDataParser doing the XML conversion. Both save routines first
' stamp the source model's DateAndTime, copy ws.Lizenz.LK into LocalSettings.LK and save the
' settings. They then optionally make sure a user and company name are set through
' checkCompanyAndName. After that they work on a clone. Outside answer mode the clone gets the
' local LK and a new QQGUID, and it loses all answers and QQA fields. In answer mode it keeps
' everything and gains QQALK and a new QQAGUID.
Imports System.IO
Imports velrifen.MainWindow

Public Class QuestionnaireSave
    ''' <summary>
    ''' Does nothing when outputPath is Nothing or empty. When the name check fails it returns
    ''' without writing, but DateAndTime and LocalSettings have already been updated by then.
    ''' </summary>
    Public Shared Sub SaveQuestionnair(ByVal isAnswerMode As Boolean, ByVal q As QuestionnaireModel, ByVal outputPath As String, ByVal selectedlanguage As Integer, Optional pCheck As Boolean = True, Optional pSaveAsHidden As Boolean = False)

        If Not String.IsNullOrEmpty(outputPath) Then

            q.DateAndTime = Date.Now
            LocalSettings.LK = ws.Lizenz.LK
            LocalSettings.Save()

            If pCheck = True Then
                If Not checkCompanyAndName(selectedlanguage) Then Exit Sub
            End If

            ' Working on a clone keeps the caller's q intact, so answers and QQA fields cleared
            ' for the file stay in the model still in use.
            Dim outputQuestion As QuestionnaireModel = QuestionnaireCloner.Clone(q)
            Dim outString As String
 
            If Not isAnswerMode Then
                outputQuestion.LK = LocalSettings.LK
                ' A new QQGUID is drawn on every save outside answer mode, so saving the same
                ' questionnaire twice gives two files with different identifiers.
                outputQuestion.QQGUID = Guid.NewGuid
                outputQuestion.QQAGUID = Nothing
                For Each mQuestion As QuestionModel In outputQuestion.Questions
                    mQuestion.AnswerText = Nothing
                Next mQuestion
                outputQuestion.QQAName = Nothing
                outputQuestion.QQAEmail = Nothing
                outputQuestion.QQATelphone = Nothing
                outputQuestion.QQACompany = Nothing

            Else ' if designmode, then answer 
                outputQuestion.QQALK = LocalSettings.LK
                outputQuestion.QQAGUID = Guid.NewGuid

            End If

            outString = QuestionnaireXmlDataParser.QuestionnaireToXml(outputQuestion)

            ' StreamWriter opens the file with FileMode.Create, which is refused for an existing
            ' hidden file. Deleting first lets a file saved earlier with pSaveAsHidden be
            ' overwritten.
            If File.Exists(outputPath) Then File.Delete(outputPath)

            Using writer As StreamWriter = New StreamWriter(outputPath, False)
                writer.Write(outString)
            End Using
            If pSaveAsHidden = True Then

                ' SetAttributes replaces the whole attribute set, so the file ends up with Hidden
                ' as its only attribute.
                File.SetAttributes(outputPath, FileAttributes.Hidden)
            End If

        End If

    End Sub
    Public Shared Function SaveQuestionnair(ByVal isAnswerMode As Boolean, ByVal q As QuestionnaireModel, ByVal selectedlanguage As Integer, Optional pCheck As Boolean = True) As System.IO.Stream

        q.DateAndTime = Date.Now
        LocalSettings.LK = ws.Lizenz.LK
        LocalSettings.Save()

        If pCheck = True Then
            If Not checkCompanyAndName(selectedlanguage) Then Return Nothing
        End If

        Dim outputQuestion As QuestionnaireModel = QuestionnaireCloner.Clone(q)
        Dim outString As String
        If Not isAnswerMode Then
            outputQuestion.LK = LocalSettings.LK
            outputQuestion.QQGUID = Guid.NewGuid
            outputQuestion.QQAGUID = Nothing
            For Each mQuestion As QuestionModel In outputQuestion.Questions
                mQuestion.AnswerText = Nothing
            Next mQuestion
            outputQuestion.QQAName = Nothing
            outputQuestion.QQAEmail = Nothing
            outputQuestion.QQATelphone = Nothing
            outputQuestion.QQACompany = Nothing

        Else ' if designmode, then answer 
            outputQuestion.QQALK = LocalSettings.LK
            outputQuestion.QQAGUID = Guid.NewGuid

        End If

        outString = QuestionnaireXmlDataParser.QuestionnaireToXml(outputQuestion)
        ' The stream starts at position 0 and holds UTF-8 bytes without a byte order mark. When
        ' the name check fails, Nothing is returned instead.
        Return New MemoryStream(Text.Encoding.UTF8.GetBytes(outString))

    End Function


    Public Shared Function LoadQuestionnair(ByVal filePath As String) As QuestionnaireModel
        Return QuestionnaireSave.LoadQuestionnair(filePath, True)
    End Function
    Public Shared Function LoadQuestionnair(ByVal filePath As String, ByVal PloadQuestions As Boolean) As QuestionnaireModel
        Dim qModel As QuestionnaireModel = Nothing
        Dim modelChanged As Boolean = False

        Using reader As StreamReader = New StreamReader(filePath)
            Dim xmlString As String = reader.ReadToEnd
            ' The parser reports through modelChanged, passed by reference, whether it altered the
            ' model while reading. A changed model is written straight back to filePath, so
            ' loading can rewrite the file.
            qModel = QuestionnaireXmlDataParser.XmlToQuestionnaire(xmlString, modelChanged, PloadQuestions, filePath)
        End Using

        If modelChanged Then
            Dim outString As String = QuestionnaireXmlDataParser.QuestionnaireToXml(qModel)
            Using writer As StreamWriter = New StreamWriter(filePath, False)
                writer.Write(outString)
            End Using
        End If
        ' The file-name fallback is applied after any rewrite, so it exists only in memory. For a
        ' path ending in Survey1.xml the description becomes Survey1.
        If qModel.Description = "" Then
            qModel.Description = IO.Path.GetFileNameWithoutExtension(filePath)
        End If
        Return qModel
    End Function
    
    Public Shared Function LoadQuestionnair(ByVal fileStream As IO.Stream, PloadQuestions As Boolean) As QuestionnaireModel
        Dim qModel As QuestionnaireModel = Nothing

        Using reader As StreamReader = New StreamReader(fileStream)
            Dim xmlString As String = Trim(reader.ReadToEnd)
            xmlString = xmlString.Replace(vbCrLf, "")
            ' Each Replace pass removes one space after every '>', so '>   <' takes three passes
            ' before the loop ends. Text content that starts with a space loses it too, while tabs
            ' and bare line feeds are left alone.
            Do Until Not xmlString.Contains("> ")
                xmlString = xmlString.Replace("> ", ">")
            Loop
            Dim modelChanged As Boolean = False
            qModel = QuestionnaireXmlDataParser.XmlToQuestionnaire(xmlString, modelChanged, PloadQuestions, "")

        End Using
        If qModel.Description = "" Then
            qModel.Description = IO.Path.GetFileNameWithoutExtension("")
        End If
        Return qModel
    End Function

    Public Shared Function checkCompanyAndName(ByVal selectedlanguage As Object) As Boolean
        ' In Visual Basic a Nothing string compares equal to "", so an unset user name or company
        ' also triggers the prompt.
        If (LocalSettings.username = "") Or (LocalSettings.company = "") Then
            Dim errormessage As String = TranslateHelper.Translate(TranslationConstants.PLS_MAINTAIN_NAME, selectedlanguage, "Please maintain the company name & your name")
            MainWindow.QCMsgBox(errormessage, MainWindow.LogTypes.LogTypeError)

            Dim configwin = New ConfigForm(ProductTypes.ProdTypeAdvanced)
            ' ShowDialog blocks until the configuration form is closed, and both settings are
            ' checked again afterwards. True is returned only when both are filled by then.
            configwin.ShowDialog()
            configwin.Close()
            If (LocalSettings.username = "") Or (LocalSettings.company = "") Then
                MsgBox(TranslateHelper.Translate(TranslationConstants.FILE_NOT_SAVED, selectedlanguage, "The file was not saved"))
                Return False
            End If
        End If
        Return True
    End Function
End Class
