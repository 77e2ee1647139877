' Plain stand-in for the dbAutoTrack PDF library: line breaking for cell text and field
' appearances.
Imports dbAutoTrack.PDFWriter

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class TextLayout

        Private Sub New()
        End Sub

        ''' <summary>Line height used for text set at fontSize.</summary>
        Friend Shared Function LineHeight(fontSize As Single) As Double
            Return fontSize * 1.15
        End Function

        ''' <summary>
        ''' The lines of text: split at line breaks and, with wrap, broken at spaces (or inside a
        ''' word too long for a line) so no line is wider than maxWidth.
        ''' </summary>
        Friend Shared Function Lines(text As String, font As PDFFont, fontSize As Single, maxWidth As Double, wrap As Boolean) As List(Of String)
            Dim result As New List(Of String)
            If String.IsNullOrEmpty(text) Then Return result
            Dim paragraphs As String() = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
            For Each paragraph As String In paragraphs
                If Not wrap OrElse maxWidth <= 0 OrElse font.GetTextWidth(paragraph, fontSize) <= maxWidth Then
                    result.Add(paragraph)
                    Continue For
                End If
                Dim line As String = ""
                For Each word As String In paragraph.Split(" "c)
                    Dim candidate As String = If(line.Length = 0, word, line & " " & word)
                    If font.GetTextWidth(candidate, fontSize) <= maxWidth Then
                        line = candidate
                        Continue For
                    End If
                    If line.Length > 0 Then result.Add(line)
                    line = word
                    ' A word wider than the line is broken between characters.
                    While line.Length > 1 AndAlso font.GetTextWidth(line, fontSize) > maxWidth
                        Dim fit As Integer = 1
                        While fit < line.Length AndAlso font.GetTextWidth(line.Substring(0, fit + 1), fontSize) <= maxWidth
                            fit += 1
                        End While
                        result.Add(line.Substring(0, fit))
                        line = line.Substring(fit)
                    End While
                Next
                result.Add(line)
            Next
            Return result
        End Function

    End Class

End Namespace
