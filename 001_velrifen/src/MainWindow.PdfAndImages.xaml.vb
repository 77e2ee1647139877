' Backs the main questionnaire window: its constructor and shared helpers, the suggestion combo
' box for question text, PDF export and import, and the loading of language flag images from pack
' resources. Opening a PDF runs from mbOpenQuestionnairePdf_Click through openPDF. openPDF uses
' the ReadEmbeddedFiles overloads to go from path to editor to stream to the list of embedded
' files. It then calls Importer.Import, GetQuestionnaireModel and ApplyAnswers, and finally
' SetDataContext. Most handlers read the current QuestionnaireModel from DataContext and the
' current row from datagrid. The suggestion handlers share the showSuggestion, searchtxt and
' txtFromSelection flags.
#Region "Imports"

Imports System
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.IO
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Threading

#End Region ' Imports

Partial Public Class MainWindow
    Inherits MetroWindow

    ''' <summary>
    ''' Builds the window and gives it a new QuestionnaireModel before the first layout. It hands
    ''' this window to YesNoAnswer.m, stores the assembly version and copies the database switch
    ''' from LocalSettings into allowDB.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        DataContext = New QuestionnaireModel ' SizeChanged at the first layout reads it
        YesNoAnswer.m = Me
        ' _QCVersion is Shared, so every MainWindow instance writes the same field; all instances
        ' from one assembly write the same value.
        _QCVersion = Me.GetType().Assembly.GetName().Version.ToString()
        allowDB = LocalSettings.enableDB
    End Sub

    ''' <summary>
    ''' Returns DefaultValue for Nothing or DBNull, for example Nz(DBNull.Value, "") gives "". Or
    ''' evaluates both tests, and IsDBNull(Nothing) is False.
    ''' </summary>
    Public Shared Function Nz(ByVal Value As Object, Optional ByVal DefaultValue As Object = "") As Object
        If Value Is Nothing Or IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function


    Private _hasChanged As Boolean = False
    Private loadedFiles As New System.Collections.Generic.List(Of String)
    Private helpFlag As String = "#home"
    Private CheckLicense As Boolean = True
    ''' <summary>
    ''' btnQuestiondetails_Click compares this by enum order, so only levels at or above
    ''' ProdTypeAdvanced open the question details window.
    ''' </summary>
    Private productClass As ProductTypes = ProductTypes.ProdTypeBasic
    Private allowDB As Boolean = False
    Private allowALL As Boolean = False
    ''' <summary>
    ''' Gates the partner window and the questionnaire details window; while False, both handlers
    ''' only show a licence message.
    ''' </summary>
    Private SURVEYactive As Boolean = False

    ''' <summary>
    ''' Lets the user pick an entry from the list built by prepareComboLst, then loads it by its
    ''' Type. Any Type containing "DB" goes to LoadFileDB, and "File QQ" or "File QQA" go to
    ''' LoadFile with the resolved path. Any exception clears the selected-file text.
    ''' </summary>
    Private Sub btn_combobox_Click(sender As Object, e As RoutedEventArgs) Handles btn_combobox.Click
        Dim newWin As New comboboxgrid
        Try

            newWin.ItemSrc = prepareComboLst()
            newWin.WindowStartupLocation = WindowStartupLocation.CenterOwner
            ' A freshly created window is not loaded yet, so this shows the dialog modally, and
            ' the following lines run only after it closes.
            If newWin.IsLoaded = False Then newWin.ShowDialog()


            ' A command of 0 leaves the text box untouched and loads nothing.
            If newWin.command = 0 Then Exit Sub
            If Not newWin.dataGrid1.SelectedItem Is Nothing Then

                Dim fName As FileName = CType(newWin.dataGrid1.SelectedItem, FileName)
                txt_selectedFile.Text = fName.Name
                If fName.Type.Contains("DB") Then LoadFileDB(fName)

                If fName.Type = "File QQ" Or fName.Type = "File QQA" Then LoadFile(fName.GetFileName())

            End If
            ' Runs even when no row was selected, so the text box becomes read-only after any
            ' confirmed dialog.
            txt_selectedFile.IsReadOnly = True

        Catch ex As Exception
            QCMsgBox("btn_combobox_Click " & ex.Message, LogTypes.LogTypeError)
            txt_selectedFile.Text = ""
        End Try
    End Sub


    Private rightclicked As Boolean = False


    ''' <summary>
    ''' Searches the visual tree depth first and returns the first descendant of type T. When
    ''' childName is given, that descendant must also be a FrameworkElement with that Name. A T with
    ''' the wrong name is searched into as well, so a matching TextBox nested inside another TextBox
    ''' is still found. It returns Nothing for a Nothing parent or when nothing matches, for example
    ''' FindChild(Of TextBox)(cbox.Parent, "maintxt").
    ''' </summary>
    Public Shared Function FindChild(Of T As DependencyObject)(ByVal parent As DependencyObject, ByVal childName As String) As T
        If parent Is Nothing Then Return Nothing
        Dim foundChild As T = Nothing
        Dim childrenCount As Integer = VisualTreeHelper.GetChildrenCount(parent)
        For i As Integer = 0 To childrenCount - 1
            Dim child = VisualTreeHelper.GetChild(parent, i)
            Dim childType = TryCast(child, T)
            If childType Is Nothing Then
                foundChild = FindChild(Of T)(child, childName)
                If foundChild IsNot Nothing Then Exit For
            ElseIf Not [String].IsNullOrEmpty(childName) Then
                Dim frameworkElement = TryCast(child, FrameworkElement)
                If frameworkElement IsNot Nothing AndAlso frameworkElement.Name = childName Then
                    foundChild = DirectCast(child, T)
                    Exit For
                Else
                    foundChild = FindChild(Of T)(child, childName)
                    If foundChild IsNot Nothing Then Exit For
                End If
            Else
                foundChild = DirectCast(child, T)
                Exit For
            End If
        Next
        Return foundChild
    End Function

    Private insertedQuestionsLists As New ArrayList

    ''' <summary>
    ''' Exits when the grid has no current row. Otherwise it gathers the row's lst items whose Name
    ''' contains the typed text, then raises showSuggestion.
    ''' </summary>
    Private Sub txt1_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim s As TextBox = CType(sender, TextBox)
        Dim matches As New List(Of IdNameItem)

        Dim qm As QuestionModel = CType(datagrid.CurrentItem, QuestionModel)
        If qm Is Nothing Then Exit Sub

        For Each con As IdNameItem In qm.lst
            ' String.Contains is ordinal and case sensitive, and an empty text matches every item.
            If con.Name.Contains(s.Text) Then matches.Add(con)
        Next

        showSuggestion = True
    End Sub
    ''' <summary>
    ''' Keeps the typed text in searchtxt for the suggestion list and raises showSuggestion.
    ''' </summary>
    Private Sub QuestionIdBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        showSuggestion = True
        Dim textBox As TextBox = CType(sender, TextBox)
        searchtxt = textBox.Text
    End Sub
    Private Sub cbox_GotFocus(sender As Object, e As RoutedEventArgs)
        showSuggestion = True
    End Sub

    ''' <summary>
    ''' Replaces the current grid row's content with the question loaded from the database under the
    ''' chosen suggestion's Id, in the questionnaire's LANGUAGE. txtFromSelection marks the
    ''' resulting text change as coming from a selection rather than typing.
    ''' </summary>
    Private Sub cbox_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim qm As QuestionnaireModel = CType(DataContext, QuestionnaireModel)
        Dim cbox As ComboBox = CType(sender, ComboBox)
        txtFromSelection = True
        Dim s As TextBox = FindChild(Of TextBox)(cbox.Parent, "maintxt")
        Dim suggestion As IdNameItem = (cbox.SelectedItem)
        If suggestion IsNot Nothing Then
            Dim qmodel As QuestionModel = CType(datagrid.CurrentItem, QuestionModel)
            Dim newQM As QuestionModel = QuestionnaireDBDataParser.DBToQuestion(suggestion.Id.ToString, qm.LANGUAGE)
            txtFromSelection = True
            qmodel.QuestionText = newQM.QuestionText
            qmodel.BehaviourType = newQM.BehaviourType
            qmodel.CopyFrom(newQM)
        End If

        ' Hides the combo box and lowers showSuggestion even when the selection was cleared and
        ' nothing was copied.
        cbox.Visibility = Windows.Visibility.Hidden
        showSuggestion = False
    End Sub

    ''' <summary>
    ''' Stamps the creator's company, name, email and telephone from LocalSettings into the model,
    ''' so the exported PDF carries them. It proposes the Description as the file name inside a My
    ''' Documents subfolder, creating that folder if needed.
    ''' </summary>
    Private Sub mbSaveQuestionnairePdf_Click(sender As Object, e As RoutedEventArgs)
        If datagrid Is Nothing Then Exit Sub
        Dim qm As QuestionnaireModel = CType(DataContext, QuestionnaireModel)
        If qm Is Nothing Then Exit Sub

        qm.QQCompany = LocalSettings.company
        qm.QQName = LocalSettings.username
        qm.QQEmail = LocalSettings.email
        qm.QQTelphone = LocalSettings.telephone

        Dim saveFileDialog As New SaveFileDialog()
        saveFileDialog.FileName = qm.Description
        saveFileDialog.Filter = "PDF File (*.pdf)|*.pdf"
        Dim dir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\Velrifen\"
        If Not System.IO.Directory.Exists(dir) Then System.IO.Directory.CreateDirectory(dir)
        saveFileDialog.InitialDirectory = dir

        Dim result As System.Nullable(Of Boolean) = saveFileDialog.ShowDialog()
        ' The Nullable result equals True only when the user confirmed; cancel or Nothing skips
        ' the export.
        If result = True Then
            Dim logo As System.Drawing.Image
            Try
                ' Any failure loading the configured logo, such as a missing file or an unreadable
                ' image, falls back to the bundled placeholder image.
                logo = System.Drawing.Image.FromFile(LocalSettings.companyLogo)
            Catch ex As Exception
                logo = My.Resources.Resources.insertyourlogo
            End Try

            Exporter.m_CreatePDF(qm, saveFileDialog.FileName, CStr(selectedlanguage), logo, qm.Description, "", QMLanguage)
        End If
    End Sub

    Private Sub mbOpenQuestionnairePdf_Click(sender As Object, e As RoutedEventArgs)
        Dim dlg As New OpenFileDialog()
        dlg.FileName = "Document"
        dlg.Filter = "PDF File (*.pdf)|*.pdf"

        Dim dir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\Velrifen\"
        If Not System.IO.Directory.Exists(dir) Then System.IO.Directory.CreateDirectory(dir)
        dlg.InitialDirectory = dir

        Dim result As Nullable(Of Boolean) = dlg.ShowDialog()

        ' Only a confirmed dialog passes the chosen path to openPDF; its Boolean result is not
        ' used here.
        If result = True Then openPDF(dlg.FileName)
    End Sub

    Public Function ByteArrayToString(ByRef bytes() As Byte) As String
        ' Invalid UTF-8 bytes decode to the replacement character, so after the round trip in
        ' ReadEmbeddedFiles only valid UTF-8 content keeps its exact bytes.
        Return System.Text.Encoding.UTF8.GetString(bytes)
    End Function

    ''' <summary>
    ''' Holds one attachment: its file name, its extension with the dot (for example ".qq"), and its
    ''' decoded contents.
    ''' </summary>
    Public Structure EmbeddedFile
        Dim FileName As String
        Dim FileType As String
        Dim FileStream As MemoryStream
    End Structure

    ''' <summary>
    ''' Reads the PDF from disk into an editor and hands it to the editor overload.
    ''' </summary>
    Public Function ReadEmbeddedFiles(ByVal pPdfFile As String) As List(Of EmbeddedFile)
        Dim tDocument As New dbAutoTrack.PDFWriter.PDFEditor
        tDocument.ReadPdf(pPdfFile)
        Return ReadEmbeddedFiles(tDocument)
    End Function

    Public Function ReadEmbeddedFiles(ByVal pPdfDocument As dbAutoTrack.PDFWriter.PDFEditor) As List(Of EmbeddedFile)
        Dim ms As New System.IO.MemoryStream
        ' When Compress is set, it is switched off before saving into memory and is not restored,
        ' so the caller's editor stays uncompressed.
        If pPdfDocument.Compress = True Then pPdfDocument.Compress = False : pPdfDocument.SavePDF(ms) Else pPdfDocument.SavePDF(ms)
        Return ReadEmbeddedFiles(ms)
    End Function
    ''' <summary>
    ''' Re-reads the stream and returns one entry for each object whose Type entry is EmbeddedFile,
    ''' in object order; an empty list means no attachments.
    ''' </summary>
    Public Function ReadEmbeddedFiles(ByVal pPdfStream As System.IO.Stream) As List(Of EmbeddedFile)
        Dim tEmbeddedFiles As New List(Of EmbeddedFile)
        Dim tReader As New dbAutoTrack.PDFWriter.PDFEditor 'Need decode funktions so we load a document
        pPdfStream.Position = 0 ' This is important and also should work for predefined streams
        tReader.ReadPdf(pPdfStream)
        Dim tPdfObjects As List(Of dbAutoTrack.PDFWriter.Element.PdfObject)
        tPdfObjects = tReader.GetPdfObjects
        For i As Integer = 0 To tPdfObjects.Count - 1
            'We are searching for a Type = EmbeddedFile dictionary.
            'Because PDFWriter knows this type in all subtypes or collection types it is a typesave search
            If Not IsNothing(tPdfObjects.Item(i).GetDictionaryItem("Type")) Then
                ' Each match's stream is decoded and re-encoded as UTF-8 text into a fresh
                ' MemoryStream positioned at 0.
                If tPdfObjects.Item(i).GetDictionaryItem("Type").RawData = "EmbeddedFile" Then
                    'If we find a dictionary stream we need to decode the stream to access it data
                    Dim tDecodedBytes() As Byte = dbAutoTrack.PDFWriter.PDFReader_gm.ReadDecodeStream_gm(tPdfObjects.Item(i), True)
                    'Now the decoded stream can be written into our embedded file stream
                    Dim s As String = ByteArrayToString(tDecodedBytes)
                    Dim tStream As New System.IO.MemoryStream(New System.Text.UTF8Encoding().GetBytes(s))
                    Dim embeddedType As String
                    Dim embeddedName As String
                    Try
                        ' The name is taken from the F entry of the object just before the stream.
                        ' For "x\survey.qq" that gives name "survey.qq" and type ".qq". If that
                        ' lookup throws, for example when i is 0 or there is no F entry, both stay
                        ' blank.
                        embeddedType = tPdfObjects.Item(i - 1).GetDictionaryItem("F").RawData
                        embeddedName = System.IO.Path.GetFileName(embeddedType)
                        embeddedType = System.IO.Path.GetExtension(embeddedType)
                    Catch ex As Exception
                        embeddedName = ""
                        embeddedType = ""
                    End Try
                    Dim pEmbeddedFile As New EmbeddedFile With {.FileName = embeddedName, .FileType = embeddedType, .FileStream = tStream}
                    tEmbeddedFiles.Add(pEmbeddedFile)
                End If
            End If
        Next
        Return tEmbeddedFiles
    End Function

    ''' <summary>
    ''' Works in two phases. First, only the first attachment, if there is one, is read as a
    ''' questionnaire: it is saved to the database when that is enabled, or otherwise written to My
    ''' Documents as a .qq file. For example, "report.pdf" becomes "report.qq". Second, and only
    ''' with the database enabled, the answers are imported, matched to a questionnaire and
    ''' displayed. It returns True only when a model ends up shown.
    ''' </summary>
    Private Function openPDF(ByVal filename As Object) As Boolean
        Try
            Dim embfiles As List(Of EmbeddedFile) = ReadEmbeddedFiles(filename)

            If embfiles.Count > 0 Then
                If LocalSettings.enableDB Then    ' Mode 4
                    Dim embeddedModel As QuestionnaireModel = QuestionnaireSave.LoadQuestionnair(embfiles.Item(0).FileStream, True)
                    QuestionnaireSaveDB.SaveQuestionnair(embeddedModel)
                    embeddedModel.Cleanup()
                Else    ' Mode 2
                    Dim dir As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) & "\Velrifen\"
                    If Not System.IO.Directory.Exists(dir) Then System.IO.Directory.CreateDirectory(dir)
                    Dim embeddedModel As QuestionnaireModel = QuestionnaireSave.LoadQuestionnair(embfiles.Item(0).FileStream, True)
                    QuestionnaireSave.SaveQuestionnair(True, embeddedModel, dir & IO.Path.GetFileNameWithoutExtension(filename) & ".qq", selectedlanguage, False)
                    embeddedModel.Cleanup()
                End If
            End If

            If LocalSettings.enableDB Then

                Dim answers As PDFDescriptor
                answers = Importer.Import(filename)
                Dim model As QuestionnaireModel
                model = GetQuestionnaireModel(answers)
                If model IsNot Nothing Then
                    ' GetQuestionnaireModel fills XID only when the PDF's id matched a survey.
                    ' Such answers are applied read-only, the model is put in archive mode and the
                    ' window switches to answer mode; other answers stay editable.
                    If Nz(model.XID, "") <> "" Then
                        ApplyAnswers(model, answers, True)
                        model.QuestionnaireMode = QuestionnaireModel.ModeTypes.ArchiveMode
                        If _isAnswerMode = False Then switchAnswerMode()
                    Else
                        ApplyAnswers(model, answers, False)
                    End If

                    SetDataContext(model)
                    SetGridMode(True)
                    Return True
                Else
                    QCMsgBox("Questionnaire could not be found (ID:" & answers.QQID.ToString & ")", LogTypes.LogTypWarning)
                End If
            Else
                ' Without the database, the method reports and returns False even after the .qq
                ' file has been written.
                QCMsgBox(TranslateHelper.Translate(TranslationConstants.TXT_ENABL_DB))
            End If
            Return False

        Catch ex As Exception
            QCMsgBox(ex.Message, LogTypes.LogTypeError)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes imported answers onto the matching questions by PDFQuestionInternalId and sets every
    ''' question's read-only flag. Str answers are copied as text. Choice answers map each selected
    ''' Guid to its answer text and join the texts with "|", so Guids for "Yes" and "Maybe" become
    ''' "Yes|Maybe". Unknown Guids are skipped, and questions with no imported answer keep their
    ''' text.
    ''' </summary>
    Private Sub ApplyAnswers(ByVal qm As QuestionnaireModel, ByVal answers As PDFDescriptor, ByVal isreadonly As Boolean)
        Dim pdfAnswerCache As New Dictionary(Of String, PDFAnswer)
        For Each item As KeyValuePair(Of String, PDFAnswer) In answers.Answers
            pdfAnswerCache.Add(item.Key, item.Value)
        Next

        For Each question As QuestionModel In qm.Questions
            question.isreadonly = isreadonly
            If pdfAnswerCache.ContainsKey(question.PDFQuestionInternalId) Then
                Dim pdfAnswer As PDFAnswer = pdfAnswerCache.Item(question.PDFQuestionInternalId)
                If pdfAnswer.Type = PDFAnswerType.Str Then
                    question.AnswerText = pdfAnswer.Value
                Else
                    Dim answerIdText As New Dictionary(Of Guid, String)
                    For Each a As AnswerModel In question.Answers
                        ' Dictionary.Add throws on a repeated AnswerInternalId within one
                        ' question; the exception reaches openPDF's handler.
                        answerIdText.Add(a.AnswerInternalId, a.AnswerText)
                    Next

                    ' Cleared first so earlier text is not mixed in; if none of the Guids are
                    ' known, the answer stays empty.
                    question.AnswerText = String.Empty
                    For Each anId As Guid In pdfAnswer.Answers
                        Dim answer As String = Nothing
                        If answerIdText.TryGetValue(anId, answer) Then
                            If Not String.IsNullOrEmpty(question.AnswerText) Then
                                question.AnswerText &= "|" & answer
                            Else
                                question.AnswerText = answer
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the current questionnaire to a uniquely named PDF in the temp folder and shows it in
    ''' a non-modal viewer. The name is taken from GetTempFileName, which also creates an empty .tmp
    ''' file there.
    ''' </summary>
    Private Sub btnPrintForm_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim mItem As MenuItem = CType(sender, MenuItem)
            Dim qm As QuestionnaireModel = CType(DataContext, QuestionnaireModel)
            If qm Is Nothing Then Exit Sub
            Dim pdfFile As String = IO.Path.GetTempPath & cleanFileName(IO.Path.GetFileNameWithoutExtension(IO.Path.GetTempFileName) & ".pdf")
            SavePDFfile(qm, pdfFile)
            Dim pdfDialog As New PdfViewerView
            pdfDialog.SetPdfPath(pdfFile)
            pdfDialog.Show()
        Catch ex As Exception
            QCMsgBox(ex.Message, LogTypes.LogTypeError)
        End Try


    End Sub

    ''' <summary>
    ''' Treats the PDF's QQID first as a survey id. If the survey and its questionnaire load, the
    ''' PDF's ids, version and respondent details are copied in, and XNAME and XID are stamped from
    ''' the survey. Otherwise it loads the questionnaire directly by QQID, which may return Nothing.
    ''' </summary>
    Private Function GetQuestionnaireModel(ByVal answers As PDFDescriptor) As QuestionnaireModel
        If IsNothing(answers.QQID.ToString) Then
            Return Nothing
        End If
        Dim survey As SurveyModel = SurveyDBDataParser.DBTo1Survey(answers.QQID.ToString)
        If Not IsNothing(survey) Then
            Dim surveyQuestionnaire As QuestionnaireModel = QuestionnaireSaveDB.LoadQuestionnair(survey.SurveySQLId)
            If Not IsNothing(surveyQuestionnaire) Then
                LogEntry("Load PDF by SID", LogTypes.LogTypInformation, "SID:" & answers.QQID.ToString & " for QLID:" & survey.SurveySQLId)
                ' Update attributes from PDF to QM
                ' Copy ID's
                surveyQuestionnaire.QQGUID = answers.QQID

                surveyQuestionnaire.QCVERSION = answers.QCVERSION

                ' A PDF without a QQAGUID gets a fresh Guid, so every loaded answer set has an id.
                If IsNothing(answers.QQAGUID) Then
                    surveyQuestionnaire.QQAGUID = Guid.NewGuid
                Else
                    surveyQuestionnaire.QQAGUID = answers.QQAGUID
                End If
                surveyQuestionnaire.QQAName = answers.QQAName
                surveyQuestionnaire.QQAEmail = answers.QQAEmail
                surveyQuestionnaire.QQATelphone = answers.QQATelphone
                surveyQuestionnaire.QQACompany = answers.QQACompany
                surveyQuestionnaire.QQALK = answers.QQALK
                ' The PDF's language replaces the questionnaire's only when it is non-empty.
                If Nz(answers.LANGUAGE, "").ToString.Length > 0 Then surveyQuestionnaire.LANGUAGE = answers.LANGUAGE
                surveyQuestionnaire.XNAME = survey.SurveyText
                surveyQuestionnaire.XID = survey.SurveyGUID.ToString

                Return surveyQuestionnaire
            End If
        End If

        Return QuestionnaireSaveDB.LoadQuestionnair(answers.QQID)


    End Function

    Private Sub mbSaveQuestionnairetodb_Click(sender As Object, e As RoutedEventArgs)
        QCMsgBox("not implemented (1)")
    End Sub

    Private Sub btnInsertquestion_Click(sender As Object, e As RoutedEventArgs)
        QCMsgBox("not implemented (2)")
    End Sub

    ''' <summary>
    ''' Opens a modal details window for the selected row. It needs the product level at Advanced or
    ''' higher and a selected item whose type is exactly QuestionModel. A missing QM_language is
    ''' filled from the current questionnaire language first.
    ''' </summary>
    Private Sub btnQuestiondetails_Click(sender As Object, e As RoutedEventArgs)

        Try
            If productClass >= ProductTypes.ProdTypeAdvanced Then

                If datagrid.SelectedItem IsNot Nothing Then
                    If GetType(QuestionModel).Equals(datagrid.SelectedItem.GetType()) Then

                        Dim selectedQuestion As QuestionModel = CType(datagrid.SelectedItem, QuestionModel)
                        If IsNothing(selectedQuestion.QM_language) Then selectedQuestion.QM_language = GetLanguageQMstr()
                        Dim QuestionDetailswin As New QUESTIONNAIRE_details(selectedQuestion)
                        QuestionDetailswin.ShowDialog()
                    End If
                End If
            Else
                QCMsgBox("Not available")
            End If

        Catch ex As System.Exception
            QCMsgBox(ex.Message, LogTypes.LogTypeError)
        End Try

    End Sub


    Private Sub btnselectanswersfromDB_Click(sender As Object, e As RoutedEventArgs)
        AdaptAnswersDB()
    End Sub

    Private Sub btnloadanswersfromarchive_Click(sender As Object, e As RoutedEventArgs)
        QCMsgBox("not implemented (5)")
    End Sub

    Private Sub btnloadnewestanswersfromarchive_Click(sender As Object, e As RoutedEventArgs)
        QCMsgBox("not implemented (6)")
    End Sub


    Private Function ConvertImage(ByVal pImage As System.Drawing.Bitmap) As System.Windows.Media.ImageSource
        Dim tConverter As New ImageSourceConverter
        Return CType(tConverter.ConvertFrom(pImage), System.Windows.Media.ImageSource)
    End Function

    Public Shared Function LoadBitmapFromResourceS(pathInApplication As String, Optional assembly As Reflection.Assembly = Nothing) As BitmapImage
        If IsNothing(assembly) Then assembly = Reflection.Assembly.GetCallingAssembly()
        If pathInApplication.StartsWith("/") Then pathInApplication = pathInApplication.Substring(1)
        Return New BitmapImage(New Uri("pack://application:,,,/" & assembly.GetName.Name & ";component/" & pathInApplication, UriKind.Absolute))

    End Function

    ''' <summary>
    ''' Same URI scheme, but any failure while constructing the image falls back to Images/gb.png in
    ''' the same assembly.
    ''' </summary>
    Public Shared Function LoadBitmapFromResource(pathInApplication As String, Optional assembly As Reflection.Assembly = Nothing) As BitmapImage
        If IsNothing(assembly) Then assembly = Reflection.Assembly.GetCallingAssembly()

        If pathInApplication.StartsWith("/") Then pathInApplication = pathInApplication.Substring(1)
        Try
            Return New BitmapImage(New Uri("pack://application:,,,/" & assembly.GetName.Name & ";component/" & pathInApplication, UriKind.Absolute))
        Catch ex As Exception
            Return New BitmapImage(New Uri("pack://application:,,,/" & assembly.GetName.Name & ";component/Images/gb.png", UriKind.Absolute))
        End Try

    End Function


    Private comboBoxLanguage As String = ""
    ''' <summary>
    ''' Loads Images/&lt;langf&gt;.png as the flag background, with gb.png as the fallback, then
    ''' selects the LangCombo item whose Code equals langf in upper case. If several items match,
    ''' the last one wins; an empty langf changes no selection.
    ''' </summary>
    Public Sub SetLanguageFlag(ByVal langf As String)
        LanguageFlag.Background = Nothing
        Dim tBrush As New ImageBrush
        tBrush.ImageSource = LoadBitmapFromResource("Images/" & langf & ".png")
        LanguageFlag.Background = tBrush
        If langf <> "" Then
            For i As Integer = 0 To LangCombo.Items.Count - 1
                If langf.ToUpper = LangCombo.Items.Item(i).Code Then
                    LangCombo.SelectedIndex = i
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' DE, EN and ES map to fixed files, with EN using gb.png. Any other code becomes a lower-case
    ''' file name, for example "FR" becomes Images/fr.png. No fallback applies here.
    ''' </summary>
    Public Shared Function GetLanguageFlag(ByVal pLanguage As String) As ImageBrush
        Dim tBrush As New ImageBrush
        If pLanguage.ToUpper = "DE" Then
            tBrush.ImageSource = LoadBitmapFromResourceS("Images/de.png")
        ElseIf pLanguage.ToUpper = "EN" Then
            tBrush.ImageSource = LoadBitmapFromResourceS("Images/gb.png")
        ElseIf pLanguage.ToUpper = "ES" Then
            tBrush.ImageSource = LoadBitmapFromResourceS("Images/es.png")
        Else
            tBrush.ImageSource = LoadBitmapFromResourceS("Images/" & pLanguage.ToLower & ".png")

        End If
        GetLanguageFlag = tBrush

    End Function

    ''' <summary>
    ''' Shows the partner window non-modally, and only while SURVEYactive is set.
    ''' </summary>
    Private Sub mbMaintainpartner_Click(sender As Object, e As RoutedEventArgs)
        If SURVEYactive Then
            Try
                Dim partnerWin As New Partners
                partnerWin.Show()
            Catch ex As Exception
                QCMsgBox(ex.Message, LogTypes.LogTypeError)
            End Try
        Else : QCMsgBox("Survey Management is not active for this license type")
        End If
    End Sub

    Private Sub mbDisplayquestion_Click(sender As Object, e As RoutedEventArgs)
        QCMsgBox("Fehlt noch QuestionDetails")
    End Sub

    ''' <summary>
    ''' Passes the current DataContext model to a modal details window, and only while SURVEYactive
    ''' is set.
    ''' </summary>
    Private Sub mbDisplayDetails_Click(sender As Object, e As RoutedEventArgs)
        If SURVEYactive Then
            Try
                Dim qm As QuestionnaireModel = CType(DataContext, QuestionnaireModel)
                Dim QuestionnaireDetailswin As New QuestionnaireDetails
                QuestionnaireDetailswin.QM = qm
                QuestionnaireDetailswin.ShowDialog()
            Catch ex As Exception
                QCMsgBox(ex, True)
            End Try
        Else : QCMsgBox("Survey Management is not active for this license type")
        End If
    End Sub


#Region "General form layout"

#Region "Variables"

    Private Shared _QCVersion As String
    Private _fileslist As New List(Of FileName)
    Private Waitingtime As Object = 120
    ''' <summary>
    ''' Computed late-bound from the Object Waitingtime: 15 minus 120 gives -105, so lastcheck
    ''' starts 105 minutes before the window was created.
    ''' </summary>
    Private lastcheck As DateTime = Now.AddMinutes(15 - Waitingtime)

#End Region


#End Region

    Public ProdTypes() As String = {"Basic", "Advanced", "Manager", "Manager L2", "Manager L3", "Gold", "Debugger / TELMEDOR"}

    Private splashScreen As New SplashScreen
    ''' <summary>
    ''' showSuggestion, searchtxt and txtFromSelection are written by the suggestion text box and
    ''' combo box handlers above.
    ''' </summary>
    Private showSuggestion As Boolean = False
    Private searchtxt As String = ""
    Private txtFromSelection As Boolean = False
    Private SelectedstrPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Velrifen\"

    ''' <summary>
    ''' Field initializers run during construction, so this holds the SynchronizationContext of the
    ''' thread that created the window.
    ''' </summary>
    Public uiContext As SynchronizationContext = SynchronizationContext.Current

End Class
