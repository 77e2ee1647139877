' Plain stand-in for the dbAutoTrack PDF library: a border (line width, colour, style).
Imports dbAutoTrack.PDFWriter.Graphics

Namespace dbAutoTrack.PDFWriter

    Public NotInheritable Class Border
        Friend ReadOnly Width As Single
        Friend ReadOnly Color As RGBColor
        Friend ReadOnly Style As LineStyle

        ''' <summary>A border of width points in color (a transparent colour draws nothing).</summary>
        Public Sub New(width As Single, color As RGBColor, style As LineStyle)
            Me.Width = width
            Me.Color = color
            Me.Style = style
        End Sub
    End Class

End Namespace
