' Plain stand-in for the dbAutoTrack PDF library: a document of pages written as PDF 1.4.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter

    ''' <summary>
    ''' A PDF document. Generate writes PDF 1.4: the pages' text in the standard Helvetica
    ''' fonts (WinAnsiEncoding), images, links, file attachments, an AcroForm with the form fields
    ''' and a document information dictionary &lt;&lt; /Title /Author /Subject /Creator /Producer
    ''' /CreationDate &gt;&gt; (entries that are Nothing are left out).
    ''' </summary>
    Public NotInheritable Class Document
        Private ReadOnly _pages As New List(Of Page)

        ''' <summary>Must stay Nothing: the stand-in cannot sign (Generate throws NotSupportedException otherwise).</summary>
        Public Property DigitalSignature As Object

        Public Property Creator As String
        Public Property Producer As String
        Public Property Author As String
        Public Property Subject As String
        Public Property Title As String

        ''' <summary>True Flate-encodes page contents, appearances and embedded files; images are always Flate-encoded.</summary>
        Public Property Compress As Boolean

        Public ReadOnly Property Pages As List(Of Page)
            Get
                Return _pages
            End Get
        End Property

        ''' <summary>
        ''' Writes the document as PDF to output, which stays open. Throws
        ''' InvalidOperationException when there are no pages (viewers reject such a file).
        ''' </summary>
        Public Sub Generate(output As Stream)
            If output Is Nothing Then Throw New ArgumentNullException(NameOf(output))
            If DigitalSignature IsNot Nothing Then Throw New NotSupportedException("The dbAutoTrack stand-in cannot sign documents.")
            If _pages.Count = 0 Then Throw New InvalidOperationException("A PDF needs at least one page: add a Page before Generate.")

            Dim pdf As New PdfOutput()
            Dim catalog As Integer = pdf.Allocate()
            Dim pageTree As Integer = pdf.Allocate()
            Dim info As Integer = pdf.Allocate()
            Dim resources As Integer = pdf.Allocate()
            Dim ctx As New RenderContext(pdf, Compress)

            Dim kids As New StringBuilder()
            For Each page As Page In _pages
                Dim pageObject As Integer = pdf.Allocate()
                Dim contents As Integer = pdf.Allocate()
                ctx.BeginPage(pageObject, page.Height)
                page.Graphics.Render(ctx)
                pdf.SetStreamObject(contents, "", PdfText.Latin1Bytes(ctx.Content.ToString()), Compress)
                Dim dict As New StringBuilder("<< /Type /Page /Parent ")
                dict.Append(RenderContext.Ref(pageTree)).Append(" /MediaBox [0 0 ").Append(PdfText.Num(page.Width)).Append(" "c).Append(PdfText.Num(page.Height)).Append("]")
                dict.Append(" /Resources ").Append(RenderContext.Ref(resources)).Append(" /Contents ").Append(RenderContext.Ref(contents))
                If ctx.Annotations.Count > 0 Then
                    dict.Append(" /Annots [")
                    For Each annotation As Integer In ctx.Annotations
                        dict.Append(" "c).Append(RenderContext.Ref(annotation))
                    Next
                    dict.Append(" ]")
                End If
                pdf.SetObject(pageObject, dict.Append(" >>").ToString())
                kids.Append(" "c).Append(RenderContext.Ref(pageObject))
            Next

            Dim acroForm As String = ""
            If ctx.Fields.Count > 0 Then
                Dim form As Integer = pdf.Allocate()
                Dim fields As New StringBuilder("<< /Fields [")
                For Each field As Integer In ctx.Fields
                    fields.Append(" "c).Append(RenderContext.Ref(field))
                Next
                fields.Append(" ]")
                ' Viewers are asked to redraw fields only when an appearance could not show its text.
                If ctx.NeedAppearances Then fields.Append(" /NeedAppearances true")
                fields.Append(" /DA (/Helv 0 Tf 0 g) /DR ").Append(ctx.FieldResources()).Append(" >>")
                pdf.SetObject(form, fields.ToString())
                acroForm = " /AcroForm " & RenderContext.Ref(form)
            End If
            ctx.Finish()
            pdf.SetObject(resources, ctx.PageResources())
            pdf.SetObject(pageTree, "<< /Type /Pages /Kids [" & kids.ToString() & " ] /Count " & _pages.Count.ToString(CultureInfo.InvariantCulture) & " >>")
            pdf.SetObject(info, InfoDictionary())
            pdf.SetObject(catalog, "<< /Type /Catalog /Pages " & RenderContext.Ref(pageTree) & acroForm & " >>")
            pdf.CheckComplete()

            Dim id As String = Guid.NewGuid().ToString("N").ToUpperInvariant()
            pdf.WriteTo(output, "1.4", "/Root " & RenderContext.Ref(catalog) & " /Info " & RenderContext.Ref(info) & " /ID [<" & id & "> <" & id & ">] ")
        End Sub

        Private Function InfoDictionary() As String
            Dim sb As New StringBuilder("<<")
            AppendText(sb, "Title", Title)
            AppendText(sb, "Author", Author)
            AppendText(sb, "Subject", Subject)
            AppendText(sb, "Creator", Creator)
            AppendText(sb, "Producer", Producer)
            Dim now As DateTimeOffset = DateTimeOffset.Now
            Dim offset As TimeSpan = now.Offset
            Dim zone As String = If(offset = TimeSpan.Zero, "Z",
                If(offset < TimeSpan.Zero, "-", "+") & Math.Abs(offset.Hours).ToString("00", CultureInfo.InvariantCulture) & "'" &
                Math.Abs(offset.Minutes).ToString("00", CultureInfo.InvariantCulture) & "'")
            Dim stamp As String = "D:" & now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture) & zone
            sb.Append(" /CreationDate (").Append(stamp).Append(") /ModDate (").Append(stamp).Append(")")
            Return sb.Append(" >>").ToString()
        End Function

        Private Shared Sub AppendText(sb As StringBuilder, key As String, value As String)
            If value Is Nothing Then Return
            sb.Append(" /").Append(key).Append(" "c).Append(PdfText.TextString(value))
        End Sub
    End Class

End Namespace
