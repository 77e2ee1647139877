Imports velrifen
Imports dbAutoTrack.PDFWriter
Imports dbAutoTrack.PDFWriter.Graphics
Imports Choice = dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer

''' <summary>
''' The PDF answer import. Exporter.m_CreatePDF reads its settings through the main window and
''' cannot load under Mono, so the form is written here with the cells it writes.
''' </summary>
Public Class AnswerImportTests

    <Fact>
    Public Sub ImportReadsTheFilledFormOfAnExportedQuestionnaire()
        ' Each question is keyed by a new Guid. Text fields are named Guid|T1, choice options
        ' Guid!optionGuid, and yes-no options Guid!Yes and Guid!No; the assertions below read back
        ' these same names.
        Dim qqid = Guid.NewGuid, text = Guid.NewGuid, single_ = Guid.NewGuid, multi = Guid.NewGuid, yesno = Guid.NewGuid
        Dim red = Guid.NewGuid, blue = Guid.NewGuid
        ' Each action fills one row. The single choice marks only Blue, the multiple choice marks
        ' both options, and the yes-no marks No.
        Dim rows As Action(Of Row)() = {Sub(r As Row) r.Cells.AddFlatText("QQAName", "Ann Answer"),
                    Sub(r As Row) r.Cells.AddFlatText("QQAEMail", "ann@example.org"),
                    Sub(r As Row) r.Cells.AddFlatText(text.ToString & "|T1", "free text"),
                    Sub(r As Row) r.Cells.AddSingleChoice(single_.ToString, New Dictionary(Of String, Choice) From {{single_.ToString & "!" & red.ToString, New Choice("Red", False)}, {single_.ToString & "!" & blue.ToString, New Choice("Blue", True)}}, New List(Of Boolean) From {True, True}),
                    Sub(r As Row) r.Cells.AddMultiChoice(multi.ToString, New Dictionary(Of String, Choice) From {{multi.ToString & "!" & red.ToString, New Choice("Red", True)}, {multi.ToString & "!" & blue.ToString, New Choice("Blue", True)}}, New List(Of Boolean) From {True, True}),
                    Sub(r As Row) r.Cells.AddYesNo(yesno.ToString, New Dictionary(Of String, Choice) From {{yesno.ToString & "!Yes", New Choice("Yes", False)}, {yesno.ToString & "!No", New Choice("No", True)}})}
        ' Import gets only the path, so every value asserted below must come from the written file
        ' alone.
        Dim answers = Importer.Import(WriteForm(qqid, rows))
        Assert.Equal(qqid, answers.QQID)
        ' The written file holds the id only as the document title and the version only in the
        ' producer string that WriteForm sets.
        Assert.Equal("2.1", answers.QCVERSION)
        Assert.Equal("Ann Answer", answers.QQAName)
        Assert.Equal("ann@example.org", answers.QQAEmail)
        Assert.Equal("free text", answers.Answers(text.ToString & "|T1").Value)
        Assert.Equal(PDFAnswerType.Str, answers.Answers(text.ToString & "|T1").Type)
        ' A choice answer lists the Guid after the "!" of each marked option, in option order, so
        ' the multiple choice gives Red then Blue.
        Assert.Equal({blue}, answers.Answers(single_.ToString).Answers)
        Assert.Equal({red, blue}, answers.Answers(multi.ToString).Answers)
        Assert.Equal(PDFAnswerType.Choice, answers.Answers(multi.ToString).Type)
        ' A yes-no answer is read as the text of its marked option.
        Assert.Equal("No", answers.Answers(yesno.ToString).Value)
    End Sub

    ''' <summary>Writes the questionnaire's form with one table row for each fill, as Exporter does, and returns its path.</summary>
    Private Shared Function WriteForm(ByVal qqid As Guid, ByVal rows As IEnumerable(Of Action(Of Row))) As String
        Dim doc As New Document With {.Title = qqid.ToString, .Producer = "Velrifen 2.1"}
        doc.Pages.Add(New Page(PageSize.A4))
        ' A single 500-wide column puts each field in its own row, one below the other.
        Dim table As New Table(New TableStyle(New PDFFont(StandardFonts.Helvetica, System.Drawing.FontStyle.Regular), 10, PDFColor.Black))
        table.Columns.Add(500)
        For Each fill In rows
            Dim row As New Row(table)
            fill(row)
            table.Rows.Add(row)
        Next
        doc.Pages(0).Graphics.DrawTable(40, 100, table)
        ' GetTempFileName creates an empty file, and FileMode.Create then overwrites it; the file
        ' is left for the caller.
        Dim path = IO.Path.GetTempFileName()
        Using fs As New IO.FileStream(path, IO.FileMode.Create)
            doc.Generate(fs)
        End Using
        Return path
    End Function

    <Fact>
    Public Sub ImportTakesTheAnswersAViewerAppendedWhenSavingTheForm()
        Dim single_ = Guid.NewGuid, red = Guid.NewGuid, blue = Guid.NewGuid, comment = Guid.NewGuid, poppler = Guid.NewGuid, pdfjs = Guid.NewGuid
        Dim path = WriteForm(Guid.NewGuid, {Sub(r As Row) r.Cells.AddFlatText("QQAName", "Ann"),
            Sub(r As Row) r.Cells.AddFlatText(comment.ToString & "|T1", "free text"),
            Sub(r As Row) r.Cells.AddFlatText(poppler.ToString & "|T1", "poppler"), Sub(r As Row) r.Cells.AddFlatText(pdfjs.ToString & "|T1", "pdfjs"),
            Sub(r As Row) r.Cells.AddSingleChoice(single_.ToString, New Dictionary(Of String, Choice) From {{single_.ToString & "!" & red.ToString, New Choice("Red", False)}, {single_.ToString & "!" & blue.ToString, New Choice("Blue", True)}}, New List(Of Boolean) From {True, True})})
        ' The viewer appends the changed fields under their own numbers, a line break escaped in a
        ' text value, UTF-16BE text as poppler (lower-case hex) and pdf.js (raw bytes in a literal)
        ' write it, and a new appearance stream whose length is an object of its own.
        Dim latin1 = Text.Encoding.GetEncoding("ISO-8859-1")
        ' Latin-1 maps each byte to exactly one character, so the text can be searched and
        ' appended without changing any byte of the original.
        Dim pdf = latin1.GetString(IO.File.ReadAllBytes(path))
        Dim update As New Text.StringBuilder
        ' Each match is one field object named by its /T entry. Singleline lets .*? cross lines
        ' and stop at the first endobj, and group 1 leaves out the leading line feed.
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(pdf, "\n([0-9]+ 0 obj\s*<<[^\n]*/T \((QQAName|" & single_.ToString & "|" & comment.ToString & "\|T1|" & poppler.ToString & "\|T1|" & pdfjs.ToString & "\|T1)\).*?endobj)", Text.RegularExpressions.RegexOptions.Singleline)
            ' The copies get new values: an escaped \n and escaped parentheses in the comment, the
            ' two encoded forms in the text fields, and the single choice switched from Blue to
            ' Red by swapping the option Guid.
            update.Append(m.Groups(1).Value.Replace("(Ann)", "(Ann Answer)").Replace("(free text)", "(first line\nsecond \(line\))").Replace("(poppler)", "<feff0042006f00620020004d00fc006c006c00650072>") _
                .Replace("(pdfjs)", "(" & ChrW(&HFE) & ChrW(&HFF) & ChrW(0) & "Z" & ChrW(0) & "o" & ChrW(0) & "\353)").Replace(blue.ToString, red.ToString)).Append(vbLf)
        Next
        ' Object 901 holds 3, which is the byte count of "q Q", and serves as the Length of stream
        ' object 900.
        update.Append("900 0 obj << /Length 901 0 R >> stream" & vbCrLf & "q Q" & vbCrLf & "endstream endobj" & vbLf & "901 0 obj 3 endobj" & vbLf)
        ' An xref with only the free head entry follows, and the file's last trailer is copied, so
        ' the appended objects read as a later revision.
        update.Append("xref" & vbLf & "0 1" & vbLf & "0000000000 65535 f " & vbLf & pdf.Substring(pdf.LastIndexOf("trailer")))
        IO.File.AppendAllText(path, update.ToString, latin1)

        Dim answers = Importer.Import(path)
        Assert.Equal("Ann Answer", answers.QQAName)
        Assert.Equal({red}, answers.Answers(single_.ToString).Answers)
        ' The escapes are undone: \n becomes a line feed, and \( and \) become plain parentheses.
        Assert.Equal("first line" & vbLf & "second (line)", answers.Answers(comment.ToString & "|T1").Value)
        Assert.Equal("Bob Müller", answers.Answers(poppler.ToString & "|T1").Value)
        Assert.Equal("Zoë", answers.Answers(pdfjs.ToString & "|T1").Value)
    End Sub

    <Fact>
    Public Sub MailWithoutAMailClientIsReportedAsFailed()
        Dim mail As New MAPI
        mail.AddAttachment(IO.Path.GetTempFileName())
        mail.AddRecipientTo("partner@example.org")
        ' A SendMailPopup result above 1 is what this test counts as failure.
        Assert.True(mail.SendMailPopup("Subject", "Body") > 1)
    End Sub

End Class
