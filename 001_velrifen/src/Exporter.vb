' Renders a questionnaire model as a fillable A4 PDF with the dbAutoTrack PDF writer and writes it
' to a file. m_CreatePDF drives the work: it pages through the questions, asking m_BuildTable for
' one table per page; m_BuildTable appends rows through m_CreateRow and advances a shared question
' index by reference until that page's height budget is spent. Every page then gets the logo and
' title band and the footer. The first page also gets the contact header table and an embedded
' copy of the questionnaire, and the last page may get a mail button. Once the page count is
' known, a date and page-number block is added to every page. Fonts, labels and colours come from
' questionnaire-type parameters with built-in defaults, colours through ReadParameterColor.
Imports System.Drawing
Imports System.IO
Imports dbAutoTrack.PDFWriter

Public Class Exporter
    ''' <summary>
    ''' Default background for the heading rows, chapter cells and enumeration cells whenever their
    ''' colour parameter is unset; all three components are 241 on the 0–255 scale, a pale grey.
    ''' </summary>
    Public Shared VeryLightGray As New dbAutoTrack.PDFWriter.Graphics.RGBColor(241, 241, 241)

    ''' <summary>
    ''' Builds the choice entries for a multi- or single-choice row, splitting each answer at its
    ''' line breaks so every visual line becomes its own entry. pShowCheckBox receives one flag per
    ''' entry in insertion order: True for an answer's first line and False for each continuation
    ''' line. Example: an answer "A[br]B[br]C" at index 1 yields the id-keyed entry for A, plus
    ''' entries keyed "11" and "12" for B and C, with flags True, False, False.
    ''' </summary>
    Private Shared Function GetAnswers(dRow As QuestionModel, ByRef pShowCheckBox As List(Of Boolean)) As Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer)
        pShowCheckBox = New List(Of Boolean)
        Dim dict As New Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer)
        ' Jede Zeile, wenn sie mit einer Checkbox versehen ist, kann aus mehreren Zeilen bestehen (wegen Textumbruch)
        ' in diesem Fall wird gekennzeichnet (pShowCheckBox = False), in welchen Zeilen keine Checkbox erscheint.

        For i = 0 To dRow.Answers.Count - 1
            ' The [br] marker and the platform newline are both folded into a single LF so the
            ' later Split on vbLf finds every break; this writes back into the model's answers,
            ' which stay normalised after the call.
            dRow.Answers(i).AnswerText = dRow.Answers(i).AnswerText.Replace("[br]", vbLf)
            dRow.Answers(i).AnswerText = dRow.Answers(i).AnswerText.Replace(Environment.NewLine, vbLf)
        Next

        ' A missing stored answer is treated as an empty string, so no answer with non-empty text
        ' starts checked.
        Dim answerText As String = If(Not IsNothing(dRow.AnswerText), dRow.AnswerText, "")

        For q As Integer = 0 To dRow.Answers.Count - 1
            Dim textsplit() As String = dRow.Answers(q).AnswerText.Split(vbLf)
            ' The first line is checked when the stored answer text contains this answer's whole
            ' normalised text as a substring; e.g. a stored "Red, Blue" checks both "Red" and
            ' "Blue".
            Dim mc As New dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer(textsplit(0), answerText.Contains(dRow.Answers(q).AnswerText))
            ' Key is the question's PDF id, "!", then the answer id. AnswerInternalId must have a
            ' value because .Value is read, and Dictionary.Add throws on a repeated key.
            dict.Add(dRow.PDFQuestionInternalId & "!" & dRow.Answers(q).AnswerInternalId.Value.ToString(), mc)
            pShowCheckBox.Add(True)
            For d As Integer = 1 To textsplit.Count - 1
                Dim mcd As New dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer(textsplit(d), False)
                dict.Add(q.ToString + d.ToString, mcd)
                pShowCheckBox.Add(False)
            Next
        Next

        Return dict
    End Function

    ''' <summary>
    ''' Variant without line splitting: one entry per answer, keyed by the question's internal id
    ''' (which must have a value) and the answer id. Each entry is checked by the same substring
    ''' test on the stored answer text, and answer texts are again normalised to LF in the model.
    ''' </summary>
    Private Shared Function GetAnswers(dRow As QuestionModel) As Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer)
        Dim dict As New Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer)
        For i = 0 To dRow.Answers.Count - 1
            dRow.Answers(i).AnswerText = dRow.Answers(i).AnswerText.Replace("[br]", vbLf)
            dRow.Answers(i).AnswerText = dRow.Answers(i).AnswerText.Replace(Environment.NewLine, vbLf)
        Next

        For Each answer As AnswerModel In dRow.Answers
            Dim answerText As String = If(Not IsNothing(dRow.AnswerText), dRow.AnswerText, "")
            Dim mc As New dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer(answer.AnswerText, answerText.Contains(answer.AnswerText))
            dict.Add(dRow.QuestionInternalId.Value.ToString & "!" & answer.AnswerInternalId.Value.ToString(), mc)
        Next

        Return dict
    End Function

    ''' <summary>
    ''' Builds the two entries of a yes/no row from the translated Yes and No labels, with English
    ''' words as default. An entry is checked only when the stored answer equals that label exactly
    ''' (ordinal, case-sensitive), so text in another language or case leaves both unchecked. Keys
    ''' join the question id and the label, so identical Yes and No translations would make the
    ''' second Add throw.
    ''' </summary>
    Private Shared Function GetAnswers(dRow As QuestionModel, lang As String) As Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer)
        Dim dict As New Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer)

        Dim textYes As Boolean = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_YES, lang, "Yes").Equals(dRow.AnswerText)
        Dim textNo As Boolean = TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, lang, "No").Equals(dRow.AnswerText)

        dict.Add(dRow.QuestionInternalId.Value.ToString & "!" & TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_YES, lang, "Yes"), New dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer(TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_YES, lang, "Yes"), textYes))
        dict.Add(dRow.QuestionInternalId.Value.ToString & "!" & TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, lang, "No"), New dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer(TranslateHelper.Translate(TranslationConstants.QUWS_WINDOW_BUTTON_NO, lang, "No"), textNo))

        Return dict
    End Function

    ''' <summary>
    ''' Writes the complete PDF to outputfile. Header labels and the date culture use the
    ''' questionnaire's own language, or pLanguage when the questionnaire has none. pHeaderText
    ''' becomes the centred title on every page and pFooterText the footer slogan.
    ''' </summary>
    Public Shared Sub m_CreatePDF(ByVal questionnaire As QuestionnaireModel, ByVal outputfile As String, ByVal lang As String, ByVal pImage As Image, ByVal pHeaderText As String, ByVal pFooterText As String, Optional pLanguage As String = Nothing)
        ' The questionnaire is cleaned before anything is counted, so Questions.Count in the page
        ' loop and in the mail-button check reflects the cleaned list.
        questionnaire.RemoveEmptyLines()

        Dim page As Integer = 0
        Dim lLanguage As String
        If String.IsNullOrEmpty(questionnaire.LANGUAGE) Then
            lLanguage = pLanguage
        Else
            lLanguage = questionnaire.LANGUAGE
        End If

        ' An empty or missing footer text is replaced by the questionnaire type's SLOGAN
        ' parameter, with a built-in sentence as last resort.
        If MainWindow.Nz(pFooterText, "") = "" Then
            pFooterText = DBLayer.ReadQCTypeParameter(questionnaire, "SLOGAN", "Velrifen – Simple Communication between Business Partners", True)
        End If
        Dim culture As Globalization.CultureInfo
        ' Only "DE" selects German formatting; "EN" and every other value, Nothing included, use
        ' British English, which decides the month names in the date block.
        Select Case lLanguage
            Case "DE"
                culture = New Globalization.CultureInfo("de-DE")
            Case "EN"
                culture = New Globalization.CultureInfo("en-GB")
            Case Else
                culture = New Globalization.CultureInfo("en-GB")
        End Select
        ' Create a new Document to work with.
        Dim doc As New Document()
        ' Without a caller logo a bundled placeholder image is drawn, so m_DrawHeader2 always gets
        ' an image to scale.
        If IsNothing(pImage) Then
            pImage = My.Resources.insertyourlogo
        End If

        doc.DigitalSignature = Nothing

        ' Metadata: creator carries the local user name, producer the questionnaire version,
        ' author the answering company and title the questionnaire GUID.
        doc.Creator = "Velrifen " & LocalSettings.username
        doc.Producer = "Velrifen " & questionnaire.QCVERSION
        doc.Author = questionnaire.QQACompany
        doc.Subject = questionnaire.Description
        doc.Title = questionnaire.QQGUID.GetValueOrDefault.ToString

        ' Used only to read the A4 page height for the budgets below.
        Dim pageSize As New dbAutoTrack.PDFWriter.Page(dbAutoTrack.PDFWriter.PageSize.A4)
        Dim iCounter As Integer = 0
        ' Height budgets for question rows: the first page reserves room for logo, header table
        ' and footer, later pages only for logo and footer. If the library reports A4 as 842 units
        ' high, the first budget is 842 − 355 = 487 and the follow-up budget 842 − 253 = 589.
        Dim maxHeight As Integer = CInt(pageSize.Height - 100 - 100 - 105 - 50)
        Dim maxHeight_next As Integer = CInt(pageSize.Height - 100 - 75 - 50 - 5 - 10 - 13)
        ' Top of the question table: 245 on the first page, below the header table drawn at y =
        ' 100, and 100 on later pages.
        Dim iStartY As Integer = 245
        Dim iStartY_next As Integer = 100
        page = 0
        ' iCounter is the index of the next question to place, and m_BuildTable advances it by
        ' reference. Because the first row on a page is always kept, each pass places at least one
        ' question, so the loop ends. With no questions, no page is created.
        Do While iCounter < questionnaire.Questions.Count
            ' One fresh A4 page per pass; doc.Pages(page) below refers to it because page counts
            ' passes from 0.
            doc.Pages.Add(New dbAutoTrack.PDFWriter.Page(dbAutoTrack.PDFWriter.PageSize.A4))

            If page = 0 Then
                ' The first page carries the serialized questionnaire as an embedded file named
                ' xml.qq; the fully transparent colour and the zero-size rectangle keep its
                ' annotation invisible.
                Dim aStream As Stream = QuestionnaireSave.SaveQuestionnair(True, questionnaire, 0, False)
                doc.Pages(0).Graphics.DrawLinkToFileAttachment("xml.qq", aStream, dbAutoTrack.PDFWriter.FileAttachmentIcon.Graph, System.Drawing.Color.FromArgb(0, 255, 255, 255), 0, 0, 0, 0)
            End If

            ' Fills one table from iCounter onward within this page's budget and leaves iCounter
            ' on the first question that did not fit.
            Dim table As dbAutoTrack.PDFWriter.Graphics.Table = m_BuildTable(questionnaire, lang, iCounter, If(page = 0, maxHeight, maxHeight_next))

            ' DRAW HEADERTABLE
            Dim headerTable As dbAutoTrack.PDFWriter.Graphics.Table = m_DrawHeader(questionnaire, lLanguage)
            ' Logo and title go on every page, while the contact header table built above is drawn
            ' on the first page only.
            m_DrawHeader2(doc.Pages(page), pImage, pHeaderText, questionnaire)
            If page = 0 Then
                doc.Pages(page).Graphics.DrawTable(40, 100, headerTable)
            End If
            doc.Pages(page).Graphics.DrawTable(40, If(page = 0, iStartY, iStartY_next), table)

            'Mailbutton
            If (iCounter = questionnaire.Questions.Count AndAlso DBLayer.ReadParameter("PDFMAILBUTTON") = "YES") Then
                ' Reached only on the pass that placed the last question, i.e. the final page, and
                ' only when PDFMAILBUTTON is exactly "YES"; the subject template's {0} receives
                ' the questionnaire description.
                Dim mailSubject As String = String.Format(DBLayer.ReadParameter("MAILSUBJECT", "Questionnaire {0}"), questionnaire.Description)
                Dim mailBody As String = DBLayer.ReadQCTypeParameter(questionnaire, "PDFMAILBODY", "Unsere Antwort", True)
                Dim btnText As String = DBLayer.ReadQCTypeParameter(questionnaire, "PDFMAILBUTTONTEXT", TranslateHelper.Translate(TranslationConstants.PDF_MAILBUTTON, lLanguage))
                ' The button sits 10 units below the bottom of this page's question table,
                ' left-aligned with it at x = 40, and is 130 wide and 18 high.
                Dim sendMailButton As dbAutoTrack.PDFWriter.Form.PdfButton = doc.Pages(page).Graphics.AddPdfButton("pdfperMail", btnText, New RectangleF(40, If(page = 0, iStartY, iStartY_next) + table.Height + 10, 130, 18), New PDFFont(StandardFonts.Helvetica, FontStyle.Regular), 10)
                ' Passing True makes the script mail the PDF itself to the questionnaire's e-mail
                ' address, with an empty CC.
                Dim mailJavaScript As String = GenerateJavaScriptForEmail(questionnaire.QQEmail, mailSubject, mailBody, "", True)
                sendMailButton.AddActionJavaScript(mailJavaScript)
            End If

            ' DRAW FOOTER
            m_DrawFooter(doc.Pages(page), pFooterText, questionnaire)
            page = page + 1
        Loop

        ' Page information is drawn after the loop because the total page count is known only once
        ' every page exists; numbering is 1-based.
        For i As Integer = 0 To doc.Pages.Count - 1
            m_DrawPageInformation(doc.Pages(i), i + 1, doc.Pages.Count, questionnaire, culture)
        Next
        doc.Compress = False

        ' FileMode.Create replaces an existing file of the same name.
        Dim fs As Stream = New FileStream(outputfile, FileMode.Create, FileAccess.Write)
        doc.Generate(fs)

        fs.Flush()
        fs.Close()
    End Sub

    ''' <summary>
    ''' Copies any Image into a Bitmap and delegates to the Bitmap overload.
    ''' </summary>
    Public Shared Function ResizeImage(SourceImage As Image, TargetWidth As Integer, TargetHeight As Integer) As System.Drawing.Bitmap
        Return ResizeImage(New Bitmap(SourceImage), TargetWidth, TargetHeight)
    End Function

    ''' <summary>
    ''' Scales bmSource into a TargetWidth × TargetHeight ARGB bitmap, keeping its aspect ratio and
    ''' centring it, and leaves the uncovered bands as the new bitmap's initial pixels. Example: a
    ''' 200×100 source (ratio 2) into 120×80 (ratio 1.5) gives h = floor(120 / 2) = 60 and y =
    ''' floor((80 − 60) / 2) = 10, so the image is drawn at (0, 10, 120, 60).
    ''' </summary>
    Public Shared Function ResizeImage(bmSource As Bitmap, TargetWidth As Integer, TargetHeight As Integer) As System.Drawing.Bitmap
        Dim bmDestination As New Bitmap(TargetWidth, TargetHeight, Imaging.PixelFormat.Format32bppArgb)

        Dim SourceRatio As Double = bmSource.Width / bmSource.Height
        Dim TargetRatio As Double = bmDestination.Width / bmDestination.Height

        Dim x As Integer = 0
        Dim y As Integer = 0
        Dim w As Integer = bmDestination.Width
        Dim h As Integer = bmDestination.Height

        ' Equal ratios fill the whole target. A wider target narrows the drawn width and centres
        ' it horizontally: 100×200 into 120×80 gives w = floor(0.5 × 80) = 40 and x = 40. A taller
        ' target narrows the height and centres it vertically.
        If TargetRatio = SourceRatio Then
        ElseIf TargetRatio > SourceRatio Then
            w = Convert.ToInt32(Math.Floor(SourceRatio * h))
            x = Convert.ToInt32(Math.Floor(CDbl(bmDestination.Width - w) / 2))
        Else
            h = Convert.ToInt32(Math.Floor(1 / SourceRatio * w))
            y = Convert.ToInt32(Math.Floor(CDbl(bmDestination.Height - h) / 2))
        End If
        ' Bicubic interpolation with SourceOver compositing draws the scaled image onto the
        ' destination; the Using block disposes the Graphics before the bitmap goes back to the
        ' caller, who then owns it.
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmDestination)
            With g
                .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                .PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                .CompositingMode = Drawing2D.CompositingMode.SourceOver
                .DrawImage(bmSource, x, y, w, h)
            End With
        End Using
        Return bmDestination
    End Function

    'Generates the Adobe Java Script for Email
    Private Shared Function GenerateJavaScriptForEmail(pToAddress As String, pHeader As String, pBody As String, Optional pToCCAddress As String = "", Optional pAttachPDF As Boolean = False) As String
        ' Produces four variable assignments followed by one mail call in the PDF viewer's
        ' JavaScript. With pAttachPDF the document mails itself through this.mailDoc; otherwise
        ' app.mailMsg sends a plain message. bUI true opens the mail dialog for the user to
        ' confirm. Every value goes through EscapeJavaScriptText, so quotes or line breaks cannot
        ' end the single-quoted literals early. An empty CC still declares cCCAddr as '' so the
        ' call's reference resolves.
        Return _
            "var cToAddr = '" & EscapeJavaScriptText(pToAddress) & "';" & vbCrLf &
            If(pToCCAddress <> "", "var cCCAddr = '" & EscapeJavaScriptText(pToCCAddress) & "';" & vbCrLf, "var cCCAddr = '';") &
            "var cSubLine = '" & EscapeJavaScriptText(pHeader) & "';" & vbCrLf &
            "var cBody = '" & EscapeJavaScriptText(pBody) & "';" & vbCrLf & If(pAttachPDF = True, "this.mailDoc({bUI: true, cTo: cToAddr, cCc: cCCAddr, cSubject: cSubLine, cMsg: cBody});", "app.mailMsg({bUI: true, cTo: cToAddr, cCc: cCCAddr, cSubject: cSubLine, cMsg: cBody});")
    End Function

    ''' <summary>
    ''' Escapes backslashes, single quotes, CR and LF for a single-quoted JavaScript literal;
    ''' Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeJavaScriptText(pValue As String) As String
        If pValue Is Nothing Then Return ""
        ' Backslashes are doubled first so the backslashes added by the later replacements are not
        ' doubled again; e.g. it's becomes it\'s and a\b becomes a\\b.
        Return pValue.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    ''' <summary>
    ''' Draws the top band of one page: the logo at (40, 10) zoomed into a 90×60 box, and the title
    ''' in a single-cell, 300-wide table centred horizontally at y = 8. Titles over 50 characters
    ''' use size 16 instead of 20; pTitle must not be Nothing because its Length is read. Returns
    ''' the same page.
    ''' </summary>
    Private Shared Function m_DrawHeader2(pPage As Page, pImg As Image, pTitle As String, questionnaire As QuestionnaireModel) As Page
        ' Size and font names come from the SIZE10, FONTBOLD and FONTREG parameters with 10 and
        ' Arial as defaults; a SIZE10 value that is not a number makes CType throw.
        Dim fontsize As Single = CType(DBLayer.ReadQCTypeParameter(questionnaire, "SIZE10", "10", True), Single)
        Dim fontboldname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTBOLD", "Arial", True), fontsize, System.Drawing.FontStyle.Bold)
        Dim fontregname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTREG", "Arial", True), fontsize, System.Drawing.FontStyle.Regular)


        Dim iHeight As Integer = Math.Min(80, pImg.Height)
        Dim iWidth As Integer = Math.Min(120, pImg.Width)
        pPage.Graphics.DrawImage(pImg, 40, 10, 90, 60, PictureAlignment.Left, SizeMode.ZoomToFit)
        Dim headerFont As New dbAutoTrack.PDFWriter.PDFFont(fontboldname, False)
        Dim linestylePage As New dbAutoTrack.PDFWriter.Border(1, ReadParameterColor("TABLEHEADERBORDERCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, questionnaire), dbAutoTrack.PDFWriter.LineStyle.Solid)
        Dim ts As New dbAutoTrack.PDFWriter.Graphics.TableStyle(headerFont, If(pTitle.Length > 50, 16, 20), ReadParameterColor("TABLEHEADERBACKCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire), TextAlignment.Center, System.Drawing.ContentAlignment.MiddleCenter, True, dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, linestylePage, False)
        Dim TitleTable As New dbAutoTrack.PDFWriter.Graphics.Table(ts)
        Dim width As Integer = 300
        TitleTable.Columns.Add(width)
        Dim rowHeader As New dbAutoTrack.PDFWriter.Graphics.Row(TitleTable)
        rowHeader.Cells.Add(pTitle)
        TitleTable.Rows.Add(rowHeader)
        ' Centring: a 300-wide table starts at Width / 2 − 150.
        pPage.Graphics.DrawTable(pPage.Width / 2 - width / 2, 8, TitleTable)
        Return pPage
    End Function

    ''' <summary>
    ''' Draws the top-right block of one page in a 100-wide, right-aligned table at x = Width − 120,
    ''' y = 9: a date row, an optional version row and a current/total page row.
    ''' </summary>
    Private Shared Function m_DrawPageInformation(pPage As dbAutoTrack.PDFWriter.Page, pCurrentPage As Integer, pTotalPages As Integer, questionnaire As QuestionnaireModel, pCulture As Globalization.CultureInfo) As dbAutoTrack.PDFWriter.Page
        Dim fontsize As Single = CType(DBLayer.ReadQCTypeParameter(questionnaire, "SIZE10", "10", True), Single)

        Dim datumstr As String
        Dim versionstr As String
        Dim seitestr As String
        ' Default labels follow questionnaire.LANGUAGE (case-insensitive), not the caller's
        ' fallback language; DE and EN leave the version label empty, and every other language
        ' gets one.
        Select Case If(questionnaire.LANGUAGE, "").ToUpper
            Case "DE"
                datumstr = "Datum: "
                versionstr = ""
                seitestr = "Seite: "
            Case "EN"
                datumstr = "Date: "
                versionstr = ""
                seitestr = "Page: "
            Case Else
                datumstr = "Date: "
                versionstr = "Version: "
                seitestr = "Page: "
        End Select
        ' Each label can be replaced per questionnaire type through SDATUM, SVERSION and SPAGE; a
        ' non-empty SVERSION brings the version row back for DE and EN.
        datumstr = DBLayer.ReadQCTypeParameter(questionnaire, "SDATUM", datumstr)
        versionstr = DBLayer.ReadQCTypeParameter(questionnaire, "SVERSION", versionstr)
        seitestr = DBLayer.ReadQCTypeParameter(questionnaire, "SPAGE", seitestr)

        Dim fontboldname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTBOLD", "Arial", True), fontsize, System.Drawing.FontStyle.Bold)
        Dim fontregname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTREG", "Arial", True), fontsize, System.Drawing.FontStyle.Regular)

        Dim fontbold As New dbAutoTrack.PDFWriter.PDFFont(fontboldname, False)

        'datum
        Dim linestylePage As New dbAutoTrack.PDFWriter.Border(1, ReadParameterColor("TABLERIHTTOPBORDERCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, questionnaire), dbAutoTrack.PDFWriter.LineStyle.Solid)
        Dim ts As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontbold, fontsize, ReadParameterColor("TABLERIHTTOPTEXTCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.LightGray, questionnaire), TextAlignment.Right, System.Drawing.ContentAlignment.MiddleRight, True, ReadParameterColor("TABLERIHTTOPBORDERCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, questionnaire), linestylePage, False)

        Dim dateTable As New dbAutoTrack.PDFWriter.Graphics.Table(ts)
        Dim width As Integer = 100
        dateTable.Columns.Add(width)

        Dim rowDate As New dbAutoTrack.PDFWriter.Graphics.Row(dateTable)
        ' Today's date is formatted in pCulture as day, abbreviated month and year, so the month
        ' name is German only for the de-DE culture.
        rowDate.Cells.Add(datumstr & Today.ToString("d. MMM, yyyy", pCulture))
        dateTable.Rows.Add(rowDate)
        ' The version row appears only when its label is non-empty, so a German or English
        ' questionnaire shows two rows unless SVERSION supplies a label.
        If MainWindow.Nz(versionstr, "") <> "" Then
            Dim rowVersion As New dbAutoTrack.PDFWriter.Graphics.Row(dateTable)
            ' Shows the running application's assembly version, not the questionnaire version
            ' written to the producer field.
            rowVersion.Cells.Add(versionstr + My.Application.Info.Version.ToString)
            dateTable.Rows.Add(rowVersion)
        End If
        Dim rowSeite As New dbAutoTrack.PDFWriter.Graphics.Row(dateTable)

        ' pCurrentPage is 1-based, so the third of five pages shows 3/5 after the label.
        rowSeite.Cells.Add(seitestr & pCurrentPage.ToString & "/" & pTotalPages.ToString)
        dateTable.Rows.Add(rowSeite)

        pPage.Graphics.DrawTable(pPage.Width - 20 - width, 9, dateTable)
        Return pPage
    End Function

    ''' <summary>
    ''' Draws the bottom band of one page: the slogan centred in a 300-wide table 28 units above the
    ''' bottom edge, a caption at the left, the bundled logo beside it at x = 58, and a web link 100
    ''' units from the right edge. Each colour can be overridden by a parameter.
    ''' </summary>
    Private Shared Function m_DrawFooter(pPage As dbAutoTrack.PDFWriter.Page, pSentence As String, questionnaire As QuestionnaireModel) As dbAutoTrack.PDFWriter.Page
        Dim fontsize As Single = CType(DBLayer.ReadQCTypeParameter(questionnaire, "SIZE10", "10", True), Single)
        Dim fontboldname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTBOLD", "Arial", True), fontsize, System.Drawing.FontStyle.Bold)
        Dim fontregname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTREG", "Arial", True), fontsize, System.Drawing.FontStyle.Regular)


        Dim fontBold As New dbAutoTrack.PDFWriter.PDFFont(fontboldname, False)
        Dim fontReg As New dbAutoTrack.PDFWriter.PDFFont(fontregname, False)

        Dim linestylePage As New dbAutoTrack.PDFWriter.Border(1, ReadParameterColor("FOOTERTABLEBORDERCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, questionnaire), dbAutoTrack.PDFWriter.LineStyle.Solid)
        Dim ts As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontBold, 9, ReadParameterColor("FOOTERTABLETEXTCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.LightGray, questionnaire), TextAlignment.Center, System.Drawing.ContentAlignment.MiddleCenter, True, dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, linestylePage, False)

        Dim SloganTable As New dbAutoTrack.PDFWriter.Graphics.Table(ts)
        Dim width As Integer = 300
        SloganTable.Columns.Add(width)

        Dim rowSlogan As New dbAutoTrack.PDFWriter.Graphics.Row(SloganTable)
        rowSlogan.Cells.Add(pSentence)
        SloganTable.Rows.Add(rowSlogan)
        pPage.Graphics.DrawTable(pPage.Width / 2 - width / 2, pPage.Height - 28, SloganTable)

        ' The caption comes from the global MADEWITH parameter rather than a questionnaire-type
        ' one.
        Dim strDrawnText As String = DBLayer.ReadParameter("MADEWITH", "made with")
        pPage.Graphics.DrawString(8, pPage.Height - 20, strDrawnText, ReadParameterColor("FOOTERTEXTCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.LightGray, questionnaire), fontBold, 9)
        pPage.Graphics.DrawImage(My.Resources.QC_Logo, 58, pPage.Height - 32, 25, 25, PictureAlignment.Left, SizeMode.ZoomToFit)
        pPage.Graphics.DrawLinkToURI("http://www.velrifen.example", "www.velrifen.example", fontReg, 9, ReadParameterColor("FOOTERWWWVELRIFENCOMCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Blue, questionnaire), pPage.Width - 100, pPage.Height - 20, True)

        Return pPage
    End Function

    ''' <summary>
    ''' Builds, but does not draw, the first-page contact table: a heading row naming the
    ''' questioning and the answering party, then rows for company, name, e-mail and telephone. Each
    ''' row holds a label, the questioner's value and an empty fillable field for the answering
    ''' party, named QQACompany, QQAName, QQAEMail and QQATelephone.
    ''' </summary>
    Private Shared Function m_DrawHeader(questionnaire As QuestionnaireModel, pLanguage As String) As dbAutoTrack.PDFWriter.Graphics.Table
        Dim fontsize As Single = CType(DBLayer.ReadQCTypeParameter(questionnaire, "SIZE10", "10", True), Single)
        Dim fontboldname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTBOLD", "Arial", True), fontsize, System.Drawing.FontStyle.Bold)
        Dim fontregname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTREG", "Arial", True), fontsize, System.Drawing.FontStyle.Regular)


        Dim fontBold As New dbAutoTrack.PDFWriter.PDFFont(fontboldname, False)
        Dim fontReg As New dbAutoTrack.PDFWriter.PDFFont(fontregname, False)

        Dim linestylePage As New dbAutoTrack.PDFWriter.Border(1, ReadParameterColor("HEADERTABLEFRAMECOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire), dbAutoTrack.PDFWriter.LineStyle.Solid)

        Dim ts0 As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontBold, 8, ReadParameterColor("HEADERLINECOLOR1", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire))
        ' ts1 styles the heading row in bold on a light background; ts3 styles the data rows in
        ' regular text on a transparent background; both use the HEADERTABLEFRAMECOLOR border.
        Dim ts1 As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontBold, 8, ReadParameterColor("HEADERLINECOLOR2", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire), TextAlignment.Left, System.Drawing.ContentAlignment.MiddleCenter, True, ReadParameterColor("HEADERLINEBACKCOLOR", VeryLightGray, questionnaire), linestylePage, False)
        Dim ts3 As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontReg, 8, ReadParameterColor("HEADERLINECOLOR3", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire), TextAlignment.Left, System.Drawing.ContentAlignment.MiddleCenter, True, dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, linestylePage, False)

        Dim HeaderTable As New dbAutoTrack.PDFWriter.Graphics.Table(ts0)
        HeaderTable.CellPadding = 4
        Call m_CreateColumns2(HeaderTable)

        Dim rowa As New dbAutoTrack.PDFWriter.Graphics.Row(HeaderTable, ts1)
        rowa.Height = 25
        ' The first heading cell stays empty so the two party labels sit above the value column
        ' and the field column.
        rowa.Cells.Add("")
        Dim sQuestioning = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_QUESTIONING_COMPANY", TranslateHelper.Translate(TranslationConstants.PDF_QUESTIONING_COMPANY, pLanguage))
        rowa.Cells.Add(sQuestioning)
        Dim sAnswering = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_ANSWERING_COMPANY", TranslateHelper.Translate(TranslationConstants.PDF_ANSWERING_COMPANY, pLanguage))
        rowa.Cells.Add(sAnswering)
        HeaderTable.Rows.Add(rowa)

        ' Each label/value/field row has a fixed 28-unit height and is kept together.
        Dim row0 As New dbAutoTrack.PDFWriter.Graphics.Row(HeaderTable, ts3) With {.Height = 28, .KeepTogether = True}
        Dim sCompany As String = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_COMPANY", TranslateHelper.Translate(TranslationConstants.PDF_COMPANY, pLanguage))
        row0.Cells.Add(sCompany)
        row0.Cells.Add(questionnaire.QQCompany)
        row0.Cells.AddFlatText("QQACompany", "")
        HeaderTable.Rows.Add(row0)

        Dim row1 As New dbAutoTrack.PDFWriter.Graphics.Row(HeaderTable, ts3) With {.Height = 28, .KeepTogether = True}
        Dim sName As String = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_NAME", TranslateHelper.Translate(TranslationConstants.PDF_NAME, pLanguage))
        row1.Cells.Add(sName)
        row1.Cells.Add(questionnaire.QQName)
        row1.Cells.AddFlatText("QQAName", "")
        HeaderTable.Rows.Add(row1)

        Dim row2 As New dbAutoTrack.PDFWriter.Graphics.Row(HeaderTable, ts3) With {.Height = 28, .KeepTogether = True}
        Dim sEMail As String = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_EMAIL", TranslateHelper.Translate(TranslationConstants.PDF_EMAIL, pLanguage))
        row2.Cells.Add(sEMail)
        row2.Cells.Add(questionnaire.QQEmail)
        row2.Cells.AddFlatText("QQAEMail", "")
        HeaderTable.Rows.Add(row2)

        Dim row3 As New dbAutoTrack.PDFWriter.Graphics.Row(HeaderTable, ts3) With {.Height = 28, .KeepTogether = True}
        Dim sTelephone As String = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_TELEPHONE", TranslateHelper.Translate(TranslationConstants.PDF_TELEPHONE, pLanguage))
        row3.Cells.Add(sTelephone)
        row3.Cells.Add(questionnaire.QQTelphone)
        row3.Cells.AddFlatText("QQATelephone", "")
        HeaderTable.Rows.Add(row3)

        Return HeaderTable
    End Function

    ''' <summary>
    ''' Builds one page's question table: the heading row, then one row per question from position
    ''' onward until the summed row heights exceed height. position is ByRef; on return it names the
    ''' first question not on this page, or Questions.Count when all fitted. Example: a budget of
    ''' 487 with rows of 200, 200 and 150 keeps two rows (400); the third raises the sum to 550 and
    ''' is removed, and position stays on it. The 25-unit heading row is not counted against the
    ''' budget.
    ''' </summary>
    Private Shared Function m_BuildTable(questionnaire As QuestionnaireModel, lang As String, ByRef position As Integer, ByRef height As Integer) As dbAutoTrack.PDFWriter.Graphics.Table
        Dim usedHeight As Integer = 0
        ' Rows and headings are translated with the questionnaire's own LANGUAGE.
        Dim pLanguage As String = questionnaire.LANGUAGE

        Dim fontsize As Single = CType(DBLayer.ReadQCTypeParameter(questionnaire, "SIZE10", "10", True), Single)
        Dim fontsize10 As Single = CType(DBLayer.ReadQCTypeParameter(questionnaire, "SIZE10", "10", True), Single)
        Dim fontboldname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTBOLD", "Arial", True), fontsize, System.Drawing.FontStyle.Bold)
        Dim fontregname As System.Drawing.Font = New System.Drawing.Font(DBLayer.ReadQCTypeParameter(questionnaire, "FONTREG", "Arial", True), fontsize, System.Drawing.FontStyle.Regular)

        Dim doubleCorners As Boolean = False

        Dim fontBold As New dbAutoTrack.PDFWriter.PDFFont(fontboldname, False)
        Dim fontReg As New dbAutoTrack.PDFWriter.PDFFont(fontregname, False)
        Dim linestylePage As New dbAutoTrack.PDFWriter.Border(1, ReadParameterColor("MAINHEADERBORDERCOLOR", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire), dbAutoTrack.PDFWriter.LineStyle.Solid)

        Dim ts0 As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontBold, fontsize10, ReadParameterColor("MAINHEADERFRAMETEXTCOLOR1", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire))
        Dim ts1 As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontBold, fontsize10, ReadParameterColor("MAINHEADERFRAMETEXTCOLOR2", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire), TextAlignment.Left, System.Drawing.ContentAlignment.MiddleCenter, True, ReadParameterColor("MAINHEADERLINEBACKCOLOR", VeryLightGray, questionnaire), linestylePage, False)
        Dim ts3 As New dbAutoTrack.PDFWriter.Graphics.TableStyle(fontReg, fontsize10, ReadParameterColor("MAINHEADERFRAMETEXTCOLOR3", dbAutoTrack.PDFWriter.Graphics.PDFColor.Black, questionnaire), TextAlignment.Left, System.Drawing.ContentAlignment.MiddleCenter, True, dbAutoTrack.PDFWriter.Graphics.PDFColor.Transparent, linestylePage, False)


        Dim Table As New dbAutoTrack.PDFWriter.Graphics.Table(ts0)
        Table.CellPadding = 4
        ' Same 60/235/250 widths as the header table, 545 in total, so both tables line up at x =
        ' 40.
        Call m_CreateColumns(Table)


        Call m_CreateRowHeadings(Table, ts1, pLanguage, questionnaire)

        For i = position To questionnaire.Questions.Count - 1
            Dim dRow As QuestionModel = questionnaire.Questions(i)
            ' RowHeight is the larger of the estimated and measured height of the new row, which
            ' m_CreateRow has already appended to Table.
            Dim RowHeight As Integer = m_CreateRow(Table, dRow, ts3, pLanguage, questionnaire)
            usedHeight += RowHeight

            ' The row that overflowed is taken out again and position is left on it, so that
            ' question opens the next page; a row taller than the whole budget stays on its own page.
            If (usedHeight > height) And usedHeight > RowHeight Then
                Try
                    Table.Rows.RemoveAt(Table.Rows.Count - 1)
                Catch ex As Exception

                End Try
                Exit For
            End If

            ' Advanced only for rows that stay, which lets the caller's loop resume at the
            ' overflowing question.
            position += 1
        Next

        Return Table
    End Function

    ''' <summary>
    ''' Widths of the number, question and answer columns.
    ''' </summary>
    Private Shared Sub m_CreateColumns(table As dbAutoTrack.PDFWriter.Graphics.Table)
        table.Columns.Add(60)
        table.Columns.Add(235)
        table.Columns.Add(250)
    End Sub

    ''' <summary>
    ''' Kept identical to m_CreateColumns; changing one without the other misaligns the first-page
    ''' header table and the question table.
    ''' </summary>
    Private Shared Sub m_CreateColumns2(table As dbAutoTrack.PDFWriter.Graphics.Table)
        table.Columns.Add(60)
        table.Columns.Add(235)
        table.Columns.Add(250)
    End Sub

    ''' <summary>
    ''' Appends one question row to table and returns its height for the page budget. The height
    ''' starts at 28 and is recomputed per question type from the line count or the number of choice
    ''' entries. After the row is added, the table is measured and the larger of the estimate and
    ''' the measured last row is returned.
    ''' </summary>
    Private Shared Function m_CreateRow(table As dbAutoTrack.PDFWriter.Graphics.Table, dRow As QuestionModel, style As dbAutoTrack.PDFWriter.Graphics.TableStyle, lang As String, questionnaire As QuestionnaireModel) As Integer
        Dim row As New dbAutoTrack.PDFWriter.Graphics.Row(table, style)
        Dim rowHeight As Integer = 28
        row.KeepTogether = True

        Dim nLines As Integer = dRow.nLines
        Dim nWidth As Integer = dRow.nWidth

        ' Without a stored line count, the answer's text width at the style's font size is divided
        ' by 220 and rounded up: a width of 500 gives ceil(2.27) = 3 lines. At least one line is
        ' used in every case.
        If nLines = 0 And Not IsNothing(dRow.AnswerText) Then
            Dim len As Single = style.Font.GetTextWidth(dRow.AnswerText, style.FontSize)
            nLines = Math.Ceiling(len / 220)
        End If

        If nLines = 0 Then
            nLines = 1
        End If

        Select Case dRow.BehaviourType
            ' Date questions keep the default 28-unit height, with a date field in the answer
            ' column.
            Case QuestionType.DateField
                '"Spalte 1-3"

                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText)
                Dim cell2 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.AddDateField(dRow.PDFQuestionInternalId.ToString, dRow.AnswerText, nWidth)
                cell2.Border = table.Border
            ' Chapter text spans the question and answer columns on a parameterised background;
            ' height is 18 plus (font size + 2) per line, e.g. size 10 and 3 lines give 18 + 36 =
            ' 54.
            Case QuestionType.Chapter
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText, 2, style)
                Dim color As dbAutoTrack.PDFWriter.Graphics.RGBColor = ReadParameterColor("CHAPTERFRAMECOLOR", VeryLightGray, questionnaire)
                cell1.BackColor = color
                rowHeight = 18 + (cell1.FontSize + 2) * nLines '.Chapter
            ' Same layout and height formula as Chapter, coloured by ENUMFRAMECOLOR.
            Case QuestionType.Enumeration
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText, 2, style)
                Dim color As dbAutoTrack.PDFWriter.Graphics.RGBColor = ReadParameterColor("ENUMFRAMECOLOR", VeryLightGray, questionnaire)
                cell1.BackColor = color
                rowHeight = 18 + (cell1.FontSize + 2) * nLines
            ' Info text spans all three columns, with no id or input field, and keeps the 28
            ' height.
            Case QuestionType.InfoText
                Dim cell As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText, 3, style)
            Case QuestionType.FlatText
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText)
                ' A fillable text field named by the question's PDF id and sized by nLines and
                ' nWidth; its height follows the chapter formula using the field cell's font size.
                Dim cell2 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.AddFlatText(dRow.PDFQuestionInternalId, dRow.AnswerText, nLines, nWidth)
                cell2.Border = table.Border
                rowHeight = 18 + (cell2.FontSize + 2) * nLines '.FlatText

            ' Both numeric spellings are handled alike: a numeric field, with the height formula
            ' taken from the row's font size.
            Case QuestionType.FlatTextNumeric
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText)
                Dim cell2 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.AddFlatTextNumaric(dRow.PDFQuestionInternalId, dRow.AnswerText, nWidth)
                cell2.Border = table.Border
                rowHeight = 18 + (row.FontSize + 2) * nLines '.FlatTextNumeric

            Case QuestionType.FlatTextNumaric
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText)
                Dim cell2 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.AddFlatTextNumaric(dRow.PDFQuestionInternalId, dRow.AnswerText, nWidth)
                cell2.Border = table.Border
                rowHeight = 18 + (row.FontSize + 2) * nLines '.FlatTextNumeric

            Case QuestionType.MultiChoice
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText)
                Dim ShowAnswerCheckbox As List(Of Boolean) = Nothing
                Dim answers As Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer) = GetAnswers(dRow, ShowAnswerCheckbox)
                Dim nX As Integer = CountNewLines(answers)
                Dim empty As Integer = 0
                For i As Integer = 0 To ShowAnswerCheckbox.Count - 1
                    If ShowAnswerCheckbox(i) = False Then
                        empty += 1
                    End If
                Next
                ' Height allows 15 per entry, continuation lines included, plus 5, minus 3 per
                ' continuation line; e.g. two answers, one spanning two lines, give 3 entries and
                ' 1 continuation: max(28, 45) + 5 − 3 = 47.
                rowHeight = Math.Max(rowHeight, (15 * answers.Count)) + 5 - (empty * 3)
                Dim cell2 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.AddMultiChoice(dRow.PDFQuestionInternalId, answers, ShowAnswerCheckbox)
                cell2.Border = table.Border
            Case QuestionType.SingleChoice
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText)
                Dim ShowAnswerCheckbox As List(Of Boolean) = Nothing
                Dim answers As Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer) = GetAnswers(dRow, ShowAnswerCheckbox)
                Dim nX As Integer = CountNewLines(answers)
                Dim empty As Integer = 0
                For i As Integer = 0 To ShowAnswerCheckbox.Count - 1
                    If ShowAnswerCheckbox(i) = False Then
                        empty += 1
                    End If
                Next
                ' Same formula with 10 added instead of 5, so the example above gives 52.
                rowHeight = Math.Max(rowHeight, (15 * answers.Count)) + 10 - (empty * 3)
                Dim cell2 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.AddSingleChoice(dRow.PDFQuestionInternalId, answers, ShowAnswerCheckbox)
                cell2.Border = table.Border

            Case QuestionType.YesNo
                Dim cell0 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionId)
                Dim cell1 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.Add(dRow.QuestionText)
                Dim answers As Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer) = GetAnswers(dRow, lang)
                ' A yes/no row always has two entries, so its height is max(28, 30) + 5 = 35.
                rowHeight = Math.Max(rowHeight, (15 * answers.Count)) + 5
                Dim cell2 As dbAutoTrack.PDFWriter.Graphics.Cell = row.Cells.AddYesNo(dRow.PDFQuestionInternalId, answers)
                cell2.Border = table.Border


        End Select


        ' The estimate is set before measuring; a question type not listed above leaves a row
        ' without cells at the default 28.
        row.Height = rowHeight
        table.Rows.Add(row)

        ' After MeasureHeight, the last row's Height (the row just added) is read back; returning
        ' the larger value keeps the page budget from undercounting a row whose content needs more
        ' room.
        table.MeasureHeight()
        Dim rowCount As Integer = table.Rows.Count
        Dim h As Single = table.Rows(rowCount - 1).Height
        Return Math.Max(rowHeight, h)
    End Function

    ''' <summary>
    ''' Sums the line breaks over the answer texts of all entries.
    ''' </summary>
    Private Shared Function CountNewLines(pDictionary As Dictionary(Of String, dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer)) As Integer
        Dim Lines As Integer = 0
        For sx As Integer = 0 To pDictionary.Keys.Count - 1
            Lines += CountNewLines(pDictionary(pDictionary.Keys(sx)).Answer)
        Next
        Return Lines
    End Function

    Private Shared Function CountNewLines(pString As String) As Integer
        ' Counts breaks as pieces minus one: a, LF, b, LF, c splits into 3 pieces and gives 2. A
        ' Nothing string throws.
        Dim Lines() As String = pString.Split(vbLf)
        Return Lines.Count - 1
    End Function

    ''' <summary>
    ''' Adds the 25-unit heading row for the number, question and answer columns, each label taken
    ''' from a questionnaire-type parameter or, failing that, from its translation.
    ''' </summary>
    Private Shared Sub m_CreateRowHeadings(table As dbAutoTrack.PDFWriter.Graphics.Table, style As dbAutoTrack.PDFWriter.Graphics.TableStyle, pLanguage As String, questionnaire As QuestionnaireModel)

        Dim row As New dbAutoTrack.PDFWriter.Graphics.Row(table, style) With {.Height = 25}
        Dim sAnswer As String
        Dim sNumber As String
        Dim sQuestion As String

        sNumber = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_NUMBER", TranslateHelper.Translate(TranslationConstants.PDF_NUMBER, pLanguage))
        sQuestion = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_QUESTION", TranslateHelper.Translate(TranslationConstants.PDF_QUESTION, pLanguage))
        sAnswer = DBLayer.ReadQCTypeParameter(questionnaire, "PDF_ANSWER", TranslateHelper.Translate(TranslationConstants.PDF_ANSWER, pLanguage))


        row.Cells.Add(sNumber)
        row.Cells.Add(sQuestion)
        row.Cells.Add(sAnswer)

        table.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Reads a colour parameter in the fixed-width form RRR?GGG?BBB. Characters 0–2, 4–6 and 8–10
    ''' are decimal components and positions 3 and 7 are skipped, e.g. "012,128,255" gives (12, 128,
    ''' 255). An unset parameter is logged as information and yields defaultRGB. A too-short text,
    ''' non-digits or a value over 255 throw inside the Try and yield light grey instead of the
    ''' default.
    ''' </summary>
    Private Shared Function ReadParameterColor(COLORNAME As String, defaultRGB As dbAutoTrack.PDFWriter.Graphics.RGBColor, questionnaire As QuestionnaireModel) As dbAutoTrack.PDFWriter.Graphics.RGBColor
        Try
            Dim ColorValue As String = DBLayer.ReadQCTypeParameter(questionnaire, COLORNAME)
            If ColorValue = "" Then
                MainWindow.LogEntry("PDF: optional Color-Parameter not set: " & COLORNAME, MainWindow.LogTypes.LogTypInformation, questionnaire.QCTYPE.ToString.ToUpper & "|" & COLORNAME)
                Return defaultRGB
            End If

            Dim rc, gc, bc As Byte
            rc = CByte(ColorValue.Substring(0, 3))
            gc = CByte(ColorValue.Substring(4, 3))
            bc = CByte(ColorValue.Substring(8, 3))

            Return New dbAutoTrack.PDFWriter.Graphics.RGBColor(rc, gc, bc)
        Catch ex As Exception
            Return dbAutoTrack.PDFWriter.Graphics.PDFColor.LightGray
        End Try
    End Function

End Class
