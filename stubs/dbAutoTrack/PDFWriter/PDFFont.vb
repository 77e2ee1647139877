' Plain stand-in for the dbAutoTrack PDF library: fonts. Every font is written as the PDF
' standard font Helvetica (bold and italic variants chosen from the style); nothing is embedded.
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter

    Public NotInheritable Class PDFFont
        Friend ReadOnly IsBold As Boolean
        Friend ReadOnly IsItalic As Boolean

        ''' <summary>
        ''' A font like font: Helvetica, bold and/or oblique as font is. embed is accepted for
        ''' compatibility; the stand-in never embeds font programs.
        ''' </summary>
        Public Sub New(font As System.Drawing.Font, embed As Boolean)
            If font Is Nothing Then Throw New ArgumentNullException(NameOf(font))
            IsBold = font.Bold
            IsItalic = font.Italic
        End Sub

        ''' <summary>A standard font in the given style (bold and italic are honoured).</summary>
        Public Sub New(font As StandardFonts, style As System.Drawing.FontStyle)
            IsBold = (style And System.Drawing.FontStyle.Bold) <> 0
            IsItalic = (style And System.Drawing.FontStyle.Italic) <> 0
        End Sub

        ''' <summary>The PDF /BaseFont name.</summary>
        Friend ReadOnly Property BaseFont As String
            Get
                If IsBold AndAlso IsItalic Then Return "Helvetica-BoldOblique"
                If IsBold Then Return "Helvetica-Bold"
                If IsItalic Then Return "Helvetica-Oblique"
                Return "Helvetica"
            End Get
        End Property

        ''' <summary>Width in points of text set at fontSize (the widest line when text has line breaks).</summary>
        Public Function GetTextWidth(text As String, fontSize As Single) As Single
            If String.IsNullOrEmpty(text) Then Return 0
            Dim widest As Integer = 0
            Dim current As Integer = 0
            For Each c As Char In text
                If c = vbLf OrElse c = vbCr Then
                    current = 0
                Else
                    current += HelveticaMetrics.CharWidth(c, IsBold)
                    widest = Math.Max(widest, current)
                End If
            Next
            Return CSng(widest * fontSize / 1000.0)
        End Function
    End Class

End Namespace
