' Plain stand-in for the dbAutoTrack PDF library: the look of table cells.
Namespace dbAutoTrack.PDFWriter.Graphics

    Public NotInheritable Class TableStyle
        Private ReadOnly _font As PDFFont
        Private ReadOnly _fontSize As Single
        Friend ReadOnly TextColor As RGBColor
        Friend ReadOnly Alignment As TextAlignment
        Friend ReadOnly VerticalAlignment As System.Drawing.ContentAlignment
        Friend ReadOnly WordWrap As Boolean
        Friend ReadOnly BackColor As RGBColor
        Friend ReadOnly Border As Border

        ''' <summary>Left-aligned, vertically centred, wrapped text; no background, no border.</summary>
        Public Sub New(font As PDFFont, fontSize As Single, textColor As RGBColor)
            Me.New(font, fontSize, textColor, TextAlignment.Left, System.Drawing.ContentAlignment.MiddleLeft, True, PDFColor.Transparent, Nothing, False)
        End Sub

        ''' <summary>
        ''' alignment places text horizontally; only the vertical part of verticalAlignment (top,
        ''' middle, bottom) is used. wordWrap breaks text to the cell width. backColor fills the
        ''' cell, border frames it (either may be transparent). doubleCorners is accepted for
        ''' compatibility and not used: corners are always drawn square.
        ''' </summary>
        Public Sub New(font As PDFFont, fontSize As Single, textColor As RGBColor, alignment As TextAlignment,
                       verticalAlignment As System.Drawing.ContentAlignment, wordWrap As Boolean, backColor As RGBColor,
                       border As Border, doubleCorners As Boolean)
            If font Is Nothing Then Throw New ArgumentNullException(NameOf(font))
            _font = font
            _fontSize = fontSize
            Me.TextColor = textColor
            Me.Alignment = alignment
            Me.VerticalAlignment = verticalAlignment
            Me.WordWrap = wordWrap
            Me.BackColor = backColor
            Me.Border = border
        End Sub

        Public ReadOnly Property Font As PDFFont
            Get
                Return _font
            End Get
        End Property

        Public ReadOnly Property FontSize As Single
            Get
                Return _fontSize
            End Get
        End Property
    End Class

End Namespace
