' Plain stand-in for the dbAutoTrack PDF library: a document of pages written as PDF 1.4, and
' the drawing on its pages. Coordinates are points from a page's top-left corner; y grows
' downwards.
Imports System.IO
Imports System.Text
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter

    ''' <summary>
    ''' A PDF document. Generate writes the pages' text in Helvetica and Helvetica-Bold
    ''' (WinAnsiEncoding), boxes, images, links, attached files, an AcroForm with the form fields
    ''' (viewers draw the fields' values) and the document information &lt;&lt; /Title /Author
    ''' /Subject /Creator /Producer &gt;&gt; (entries that are Nothing are left out).
    ''' </summary>
    Public NotInheritable Class Document
        ''' <summary>Not used: the stand-in never signs.</summary>
        Public Property DigitalSignature As Object
        Public Property Creator As String
        Public Property Producer As String
        Public Property Author As String
        Public Property Subject As String
        Public Property Title As String
        ''' <summary>Stored only: the stand-in writes every stream uncompressed.</summary>
        Public Property Compress As Boolean
        Public ReadOnly Property Pages As New List(Of Page)

        ''' <summary>Writes the document as PDF to output, which stays open.</summary>
        Public Sub Generate(output As Stream)
            Dim ctx As New RenderContext()
            Dim pdf As PdfOutput = ctx.Output
            Dim pageTree As Integer = pdf.Allocate()
            Dim resources As Integer = pdf.Allocate()
            Dim kids As New StringBuilder()
            For Each page As Page In Pages
                ctx.BeginPage(page.Height)
                page.Graphics.Render(ctx)
                Dim contents As Integer = pdf.AddStream("", PdfText.Latin1Bytes(ctx.Content.ToString()))
                kids.Append(" " & pdf.Add("<< /Type /Page /Parent " & pageTree & " 0 R /MediaBox [0 0 " & PdfText.Num(page.Width) & " " & PdfText.Num(page.Height) &
                                          "] /Resources " & resources & " 0 R /Contents " & contents & " 0 R /Annots [" & ctx.Annotations.ToString() & " ] >>") & " 0 R")
            Next
            pdf.SetObject(resources, "<< /Font << /F1 " & ctx.Helvetica & " 0 R /F2 " & ctx.HelveticaBold & " 0 R >> /XObject <<" & ctx.Images.ToString() & " >> >>")
            pdf.SetObject(pageTree, "<< /Type /Pages /Kids [" & kids.ToString() & " ] /Count " & Pages.Count & " >>")
            Dim form As Integer = pdf.Add("<< /Fields [" & ctx.Fields.ToString() & " ] /NeedAppearances true /DA (/Helv 0 Tf 0 g) /DR << /Font << /Helv " & ctx.Helvetica & " 0 R /ZaDb " & ctx.ZapfDingbats & " 0 R >> >> >>")
            Dim catalog As Integer = pdf.Add("<< /Type /Catalog /Pages " & pageTree & " 0 R /AcroForm " & form & " 0 R >>")
            Dim info As Integer = pdf.Add("<<" & Entry("Title", Title) & Entry("Author", Author) & Entry("Subject", Subject) & Entry("Creator", Creator) & Entry("Producer", Producer) & " >>")
            pdf.WriteTo(output, "<< /Root " & catalog & " 0 R /Info " & info & " 0 R >>")
        End Sub

        Private Shared Function Entry(key As String, value As String) As String
            Return If(value Is Nothing, "", " /" & key & " " & PdfText.TextString(value))
        End Function
    End Class

    ''' <summary>A page; the stand-in's pages are always A4, 595 x 842 points.</summary>
    Public NotInheritable Class Page
        Public Sub New(size As PageSize)
        End Sub

        Public ReadOnly Property Width As Single = 595
        Public ReadOnly Property Height As Single = 842
        Public ReadOnly Property Graphics As New PageGraphics()
    End Class

    ''' <summary>
    ''' The drawing surface of a Page. Drawing is recorded and done by Document.Generate in call
    ''' order; tables are laid out then, so changes to a table after DrawTable still count.
    ''' </summary>
    Public NotInheritable Class PageGraphics
        Private ReadOnly _operations As New List(Of Action(Of RenderContext))

        Friend Sub New()
        End Sub

        Friend Sub Render(ctx As RenderContext)
            For Each operation As Action(Of RenderContext) In _operations
                operation(ctx)
            Next
        End Sub

        ''' <summary>Draws table with its top-left corner at x, y.</summary>
        Public Sub DrawTable(x As Single, y As Single, table As Graphics.Table)
            _operations.Add(Sub(ctx) table.Render(ctx, x, y))
        End Sub

        ''' <summary>One line of text with its top at y.</summary>
        Public Sub DrawString(x As Single, y As Single, text As String, color As Graphics.RGBColor, font As PDFFont, fontSize As Single)
            _operations.Add(Sub(ctx) ctx.Text(font, fontSize, color, x, y + fontSize * 0.86, text))
        End Sub

        ''' <summary>
        ''' Draws image (copied now) scaled to fit the box x, y, width, height keeping its aspect
        ''' ratio, at the box's left edge and centred vertically: one pixel per point, transparent
        ''' parts blended onto white.
        ''' </summary>
        Public Sub DrawImage(image As System.Drawing.Image, x As Single, y As Single, width As Single, height As Single, alignment As PictureAlignment, sizeMode As SizeMode)
            Dim scale As Double = Math.Min(width / image.Width, height / image.Height)
            Dim w As Integer = Math.Max(1, CInt(image.Width * scale))
            Dim h As Integer = Math.Max(1, CInt(image.Height * scale))
            Dim samples(w * h * 3 - 1) As Byte
            Using bitmap As New System.Drawing.Bitmap(image, w, h)
                For i As Integer = 0 To w * h - 1
                    Dim pixel As System.Drawing.Color = bitmap.GetPixel(i Mod w, i \ w)
                    samples(i * 3) = CByte(255 - (255 - pixel.R) * pixel.A \ 255)
                    samples(i * 3 + 1) = CByte(255 - (255 - pixel.G) * pixel.A \ 255)
                    samples(i * 3 + 2) = CByte(255 - (255 - pixel.B) * pixel.A \ 255)
                Next
            End Using
            _operations.Add(Sub(ctx) ctx.Image(samples, w, h, x, y + (height - h) / 2, w, h))
        End Sub

        ''' <summary>Draws text with its top at x, y as a link to uri, underlined when underline is True.</summary>
        Public Sub DrawLinkToURI(uri As String, text As String, font As PDFFont, fontSize As Single, color As Graphics.RGBColor, x As Single, y As Single, underline As Boolean)
            _operations.Add(
                Sub(ctx)
                    Dim width As Single = font.GetTextWidth(text, fontSize)
                    ctx.Text(font, fontSize, color, x, y + fontSize * 0.86, text)
                    If underline Then ctx.FillRect(color, x, y + fontSize, width, 0.5)
                    ctx.Annotate("<< /Type /Annot /Subtype /Link /Rect " & ctx.Rect(x, y, width, fontSize * 1.15) & " /Border [0 0 0] /A << /S /URI /URI " & PdfText.TextString(uri) & " >> >>")
                End Sub)
        End Sub

        ''' <summary>
        ''' Attaches the rest of data (read now; the stream stays open) as the file fileName, shown
        ''' by an icon annotation in the box x, y, width, height whose opacity is color's alpha.
        ''' The file specification &lt;&lt; /Type /Filespec /F (fileName) ... &gt;&gt; is written directly
        ''' before the stream &lt;&lt; /Type /EmbeddedFile ... &gt;&gt;.
        ''' </summary>
        Public Sub DrawLinkToFileAttachment(fileName As String, data As Stream, icon As FileAttachmentIcon, color As System.Drawing.Color, x As Single, y As Single, width As Single, height As Single)
            Dim bytes As New MemoryStream()
            data.CopyTo(bytes)
            _operations.Add(
                Sub(ctx)
                    Dim fileSpec As Integer = ctx.Output.Allocate()
                    ctx.Output.SetObject(fileSpec, "<< /Type /Filespec /F " & PdfText.TextString(fileName) & " /EF << /F " & ctx.Output.AddStream("/Type /EmbeddedFile", bytes.ToArray()) & " 0 R >> >>")
                    ctx.Annotate("<< /Type /Annot /Subtype /FileAttachment /Rect " & ctx.Rect(x, y, width, height) & " /FS " & fileSpec & " 0 R /Name /" & icon.ToString() & " /CA " & PdfText.Num(color.A / 255) & " >>")
                End Sub)
        End Sub

        ''' <summary>A push button field named name showing caption in bounds; actions are added to the button returned.</summary>
        Public Function AddPdfButton(name As String, caption As String, bounds As System.Drawing.RectangleF, font As PDFFont, fontSize As Single) As Form.PdfButton
            Dim button As New Form.PdfButton()
            _operations.Add(
                Sub(ctx)
                    ctx.FillRect(Graphics.PDFColor.LightGray, bounds.X, bounds.Y, bounds.Width, bounds.Height)
                    ctx.Text(font, fontSize, Graphics.PDFColor.Black, bounds.X + (bounds.Width - font.GetTextWidth(caption, fontSize)) / 2, bounds.Y + (bounds.Height + fontSize * 0.72) / 2, caption)
                    ctx.Field("<< /Type /Annot /Subtype /Widget /FT /Btn /Ff 65536 /T " & PdfText.TextString(name) & " /Rect " & ctx.Rect(bounds.X, bounds.Y, bounds.Width, bounds.Height) &
                              " /F 4 /A << /S /JavaScript /JS " & PdfText.TextString(button.Script) & " >> >>")
                End Sub)
            Return button
        End Function
    End Class

    ''' <summary>Page formats; the stand-in's pages are always A4.</summary>
    Public Enum PageSize
        A4
    End Enum

    ''' <summary>Standard fonts: Helvetica.</summary>
    Public Enum StandardFonts
        Helvetica
    End Enum

    ''' <summary>Border line styles: lines are always solid.</summary>
    Public Enum LineStyle
        Solid
    End Enum

    ''' <summary>Horizontal text alignment inside table cells.</summary>
    Public Enum TextAlignment
        Left
        Center
        Right
    End Enum

    ''' <summary>Horizontal placement of an image in its box: always at the left edge.</summary>
    Public Enum PictureAlignment
        Left
    End Enum

    ''' <summary>How an image is sized to its box: always scaled to fit, keeping its aspect ratio.</summary>
    Public Enum SizeMode
        ZoomToFit
    End Enum

    ''' <summary>Icon of a file attachment annotation (written as its /Name).</summary>
    Public Enum FileAttachmentIcon
        Graph
    End Enum

    ''' <summary>A font, written as Helvetica or Helvetica-Bold; nothing is embedded.</summary>
    Public NotInheritable Class PDFFont
        Friend ReadOnly IsBold As Boolean

        ''' <summary>Helvetica-Bold when font is bold, else Helvetica (embed is not used).</summary>
        Public Sub New(font As System.Drawing.Font, embed As Boolean)
            IsBold = font.Bold
        End Sub

        ''' <summary>Helvetica, bold when style has Bold.</summary>
        Public Sub New(font As StandardFonts, style As System.Drawing.FontStyle)
            IsBold = (style And System.Drawing.FontStyle.Bold) <> 0
        End Sub

        ''' <summary>Width in points of text set at fontSize (its widest line).</summary>
        Public Function GetTextWidth(text As String, fontSize As Single) As Single
            Dim widest As Integer = 0
            For Each line As String In If(text, "").Split(CChar(vbLf))
                widest = Math.Max(widest, line.Sum(Function(c) PdfText.Width(c, IsBold)))
            Next
            Return CSng(widest * fontSize / 1000)
        End Function
    End Class

    ''' <summary>A frame: line width in points and colour (a transparent colour draws nothing).</summary>
    Public NotInheritable Class Border
        Friend ReadOnly Width As Single
        Friend ReadOnly Color As Graphics.RGBColor

        Public Sub New(width As Single, color As Graphics.RGBColor, style As LineStyle)
            Me.Width = width
            Me.Color = color
        End Sub
    End Class

End Namespace

Namespace dbAutoTrack.PDFWriter.Form

    ''' <summary>A push button made by PageGraphics.AddPdfButton.</summary>
    Public NotInheritable Class PdfButton
        Friend Script As String = ""

        Friend Sub New()
        End Sub

        ''' <summary>Adds JavaScript run when the button is pressed (scripts run in the order added).</summary>
        Public Sub AddActionJavaScript(javaScript As String)
            Script &= javaScript & vbLf
        End Sub
    End Class

End Namespace
