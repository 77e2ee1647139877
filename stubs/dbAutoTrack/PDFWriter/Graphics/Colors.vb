' Plain stand-in for the dbAutoTrack PDF library: colours.
Namespace dbAutoTrack.PDFWriter.Graphics

    ''' <summary>An RGB colour, 0 to 255 per component.</summary>
    Public Class RGBColor
        Friend ReadOnly R As Integer
        Friend ReadOnly G As Integer
        Friend ReadOnly B As Integer
        Friend ReadOnly IsTransparent As Boolean

        Public Sub New(red As Integer, green As Integer, blue As Integer)
            Me.New(red, green, blue, False)
        End Sub

        Friend Sub New(red As Integer, green As Integer, blue As Integer, transparent As Boolean)
            If red < 0 OrElse red > 255 Then Throw New ArgumentOutOfRangeException(NameOf(red))
            If green < 0 OrElse green > 255 Then Throw New ArgumentOutOfRangeException(NameOf(green))
            If blue < 0 OrElse blue > 255 Then Throw New ArgumentOutOfRangeException(NameOf(blue))
            R = red
            G = green
            B = blue
            IsTransparent = transparent
        End Sub
    End Class

    ''' <summary>Predefined colours.</summary>
    Public NotInheritable Class PDFColor
        Private Sub New()
        End Sub

        ''' <summary>Nothing is drawn in this colour.</summary>
        Public Shared ReadOnly Transparent As New RGBColor(255, 255, 255, True)
        Public Shared ReadOnly Black As New RGBColor(0, 0, 0)
        Public Shared ReadOnly LightGray As New RGBColor(211, 211, 211)
        Public Shared ReadOnly Blue As New RGBColor(0, 0, 255)
    End Class

End Namespace
