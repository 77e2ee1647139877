' Plain stand-in for the dbAutoTrack PDF library: a push button form field.
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter.Form

    ''' <summary>A push button made by PageGraphics.AddPdfButton.</summary>
    Public NotInheritable Class PdfButton
        Private ReadOnly _name As String
        Private ReadOnly _caption As String
        Private ReadOnly _bounds As System.Drawing.RectangleF
        Private ReadOnly _font As PDFFont
        Private ReadOnly _fontSize As Single
        Private ReadOnly _scripts As New List(Of String)

        Friend Sub New(name As String, caption As String, bounds As System.Drawing.RectangleF, font As PDFFont, fontSize As Single)
            _name = name
            _caption = caption
            _bounds = bounds
            _font = If(font, New PDFFont(StandardFonts.Helvetica, System.Drawing.FontStyle.Regular))
            _fontSize = fontSize
        End Sub

        ''' <summary>Adds JavaScript run when the button is pressed (several scripts run in order).</summary>
        Public Sub AddActionJavaScript(javaScript As String)
            If Not String.IsNullOrEmpty(javaScript) Then _scripts.Add(javaScript)
        End Sub

        Friend Sub Render(ctx As RenderContext)
            FieldWriter.PushButton(ctx, _name, _caption, _bounds.X, _bounds.Y, _bounds.Width, _bounds.Height, _font, _fontSize,
                                   String.Join(vbLf, _scripts))
        End Sub
    End Class

End Namespace
