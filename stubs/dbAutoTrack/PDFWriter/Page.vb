' Plain stand-in for the dbAutoTrack PDF library: pages and drawing on them. Coordinates are
' points from the page's top-left corner; y grows downwards.
Imports System.IO
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter

    Public NotInheritable Class Page
        Private ReadOnly _width As Single
        Private ReadOnly _height As Single
        Private ReadOnly _graphics As New PageGraphics()

        ''' <summary>An empty page of the given size (A4: 595 x 842 points).</summary>
        Public Sub New(size As PageSize)
            _width = 595
            _height = 842
        End Sub

        Public ReadOnly Property Width As Single
            Get
                Return _width
            End Get
        End Property

        Public ReadOnly Property Height As Single
            Get
                Return _height
            End Get
        End Property

        ''' <summary>Draws on this page.</summary>
        Public ReadOnly Property Graphics As PageGraphics
            Get
                Return _graphics
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The drawing surface of a Page. Drawing is recorded and written by Document.Generate, in
    ''' call order; tables are laid out then, so changes to a table after DrawTable still count.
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
            If table Is Nothing Then Throw New ArgumentNullException(NameOf(table))
            _operations.Add(Sub(ctx) table.Render(ctx, x, y))
        End Sub

        ''' <summary>One line of text with its top at y.</summary>
        Public Sub DrawString(x As Single, y As Single, text As String, color As Graphics.RGBColor, font As PDFFont, fontSize As Single)
            If font Is Nothing Then Throw New ArgumentNullException(NameOf(font))
            _operations.Add(Sub(ctx) ctx.Text(font, fontSize, color, x, y + fontSize * 0.86, text))
        End Sub

        ''' <summary>
        ''' Draws image in the box x, y, width, height. ZoomToFit scales it to fit the box keeping
        ''' its aspect ratio; PictureAlignment.Left puts it at the box's left edge, centred
        ''' vertically. The image is copied now (at most four pixels per point).
        ''' </summary>
        Public Sub DrawImage(image As System.Drawing.Image, x As Single, y As Single, width As Single, height As Single,
                             alignment As PictureAlignment, sizeMode As SizeMode)
            If image Is Nothing Then Throw New ArgumentNullException(NameOf(image))
            If width <= 0 OrElse height <= 0 OrElse image.Width <= 0 OrElse image.Height <= 0 Then Return
            Dim scale As Double = Math.Min(width / CDbl(image.Width), height / CDbl(image.Height))
            Dim drawWidth As Double = image.Width * scale
            Dim drawHeight As Double = image.Height * scale
            Dim data As New ImageData(image, CInt(Math.Ceiling(drawWidth * 4)), CInt(Math.Ceiling(drawHeight * 4)))
            Dim top As Double = y + (height - drawHeight) / 2
            _operations.Add(Sub(ctx) ctx.Image(data, x, top, drawWidth, drawHeight))
        End Sub

        ''' <summary>Draws text with its top at x, y as a link to uri (underlined when underline is True).</summary>
        Public Sub DrawLinkToURI(uri As String, text As String, font As PDFFont, fontSize As Single, color As Graphics.RGBColor,
                                 x As Single, y As Single, underline As Boolean)
            If font Is Nothing Then Throw New ArgumentNullException(NameOf(font))
            _operations.Add(
                Sub(ctx)
                    Dim baseline As Double = y + fontSize * 0.86
                    Dim textWidth As Double = font.GetTextWidth(text, fontSize)
                    ctx.Text(font, fontSize, color, x, baseline, text)
                    If underline Then ctx.Line(color, Math.Max(0.5, fontSize / 18), x, baseline + fontSize * 0.12, x + textWidth, baseline + fontSize * 0.12)
                    Dim link As Integer = ctx.Output.Allocate()
                    ctx.SetAnnotation(link, "<< /Type /Annot /Subtype /Link /Rect " & ctx.RectArray(x, y, textWidth, fontSize * 1.15) &
                                      " /Border [0 0 0] /P " & RenderContext.Ref(ctx.PageObject) &
                                      " /A << /S /URI /URI " & PdfText.TextString(uri) & " >> >>")
                End Sub)
        End Sub

        ''' <summary>
        ''' Embeds the rest of data (read now, from its current position; the stream stays open)
        ''' as the file fileName, linked from a file attachment annotation in the box x, y, width,
        ''' height drawn with icon in color (its alpha becomes the annotation's opacity).
        ''' Written as: annotation &lt;&lt; /Subtype /FileAttachment /FS .. &gt;&gt;, then directly after it
        ''' the file specification &lt;&lt; /Type /Filespec /F (fileName) /UF (fileName) /EF &lt;&lt; /F .. &gt;&gt; &gt;&gt;,
        ''' then directly after that the stream &lt;&lt; /Type /EmbeddedFile /Params &lt;&lt; /Size n &gt;&gt; &gt;&gt;.
        ''' </summary>
        Public Sub DrawLinkToFileAttachment(fileName As String, data As Stream, icon As FileAttachmentIcon, color As System.Drawing.Color,
                                            x As Single, y As Single, width As Single, height As Single)
            If fileName Is Nothing Then Throw New ArgumentNullException(NameOf(fileName))
            If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
            Dim bytes As Byte()
            Using buffer As New MemoryStream()
                data.CopyTo(buffer)
                bytes = buffer.ToArray()
            End Using
            _operations.Add(
                Sub(ctx)
                    Dim annotation As Integer = ctx.Output.Allocate()
                    Dim fileSpec As Integer = ctx.Output.Allocate()
                    Dim embedded As Integer = ctx.Output.Allocate()
                    ctx.SetAnnotation(annotation, "<< /Type /Annot /Subtype /FileAttachment /Rect " & ctx.RectArray(x, y, width, height) &
                                      " /FS " & RenderContext.Ref(fileSpec) & " /Name /" & icon.ToString() &
                                      " /C [" & RenderContext.N(color.R / 255.0) & " " & RenderContext.N(color.G / 255.0) & " " & RenderContext.N(color.B / 255.0) & "]" &
                                      " /CA " & RenderContext.N(color.A / 255.0) & " /Contents " & PdfText.TextString(fileName) &
                                      " /P " & RenderContext.Ref(ctx.PageObject) & " >>")
                    ctx.Output.SetObject(fileSpec, "<< /Type /Filespec /F " & PdfText.TextString(fileName) & " /UF " & PdfText.TextString(fileName) &
                                         " /EF << /F " & RenderContext.Ref(embedded) & " >> >>")
                    ctx.Output.SetStreamObject(embedded, "/Type /EmbeddedFile /Params << /Size " & bytes.Length.ToString(Globalization.CultureInfo.InvariantCulture) & " >>",
                                               bytes, ctx.Compress)
                End Sub)
        End Sub

        ''' <summary>
        ''' A push button field named name showing caption in bounds (top-left based); actions
        ''' are added to the returned button.
        ''' </summary>
        Public Function AddPdfButton(name As String, caption As String, bounds As System.Drawing.RectangleF, font As PDFFont, fontSize As Single) As Form.PdfButton
            Dim button As New Form.PdfButton(name, caption, bounds, font, fontSize)
            _operations.Add(Sub(ctx) button.Render(ctx))
            Return button
        End Function
    End Class

End Namespace
