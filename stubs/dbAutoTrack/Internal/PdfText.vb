' Plain stand-in for the dbAutoTrack PDF library: text encodings (WinAnsi, PDFDocEncoding,
' UTF-16BE text strings), PDF name escaping, number formatting and Helvetica widths.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class PdfText

        Private Sub New()
        End Sub

        ' Unicode characters of WinAnsiEncoding's 0x80-0x9F range; Nothing marks an unused code.
        Private Shared ReadOnly WinAnsiHigh As Char?() = {
            ChrW(&H20AC), Nothing, ChrW(&H201A), ChrW(&H192), ChrW(&H201E), ChrW(&H2026), ChrW(&H2020), ChrW(&H2021),
            ChrW(&H2C6), ChrW(&H2030), ChrW(&H160), ChrW(&H2039), ChrW(&H152), Nothing, ChrW(&H17D), Nothing,
            Nothing, ChrW(&H2018), ChrW(&H2019), ChrW(&H201C), ChrW(&H201D), ChrW(&H2022), ChrW(&H2013), ChrW(&H2014),
            ChrW(&H2DC), ChrW(&H2122), ChrW(&H161), ChrW(&H203A), ChrW(&H153), Nothing, ChrW(&H17E), ChrW(&H178)}

        ' Unicode characters of PDFDocEncoding's 0x18-0x1F and 0x80-0xA0 ranges (other codes are
        ' Latin-1); Nothing marks an undefined code.
        Private Shared ReadOnly PdfDocLow As Char() = {
            ChrW(&H2D8), ChrW(&H2C7), ChrW(&H2C6), ChrW(&H2D9), ChrW(&H2DD), ChrW(&H2DB), ChrW(&H2DA), ChrW(&H2DC)}
        Private Shared ReadOnly PdfDocHigh As Char?() = {
            ChrW(&H2022), ChrW(&H2020), ChrW(&H2021), ChrW(&H2026), ChrW(&H2014), ChrW(&H2013), ChrW(&H192), ChrW(&H2044),
            ChrW(&H2039), ChrW(&H203A), ChrW(&H2212), ChrW(&H2030), ChrW(&H201E), ChrW(&H201C), ChrW(&H201D), ChrW(&H2018),
            ChrW(&H2019), ChrW(&H201A), ChrW(&H2122), ChrW(&HFB01), ChrW(&HFB02), ChrW(&H141), ChrW(&H152), ChrW(&H160),
            ChrW(&H178), ChrW(&H17D), ChrW(&H131), ChrW(&H142), ChrW(&H153), ChrW(&H161), ChrW(&H17E), Nothing,
            ChrW(&H20AC)}

        ''' <summary>Formats a coordinate or size with a dot and at most three decimals.</summary>
        Friend Shared Function Num(value As Double) As String
            Dim rounded As Double = Math.Round(value, 3)
            If rounded = 0 Then rounded = 0 ' no "-0"
            Return rounded.ToString("0.###", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Text as WinAnsiEncoding bytes; characters it lacks become "?".</summary>
        Friend Shared Function ToWinAnsi(text As String) As Byte()
            Dim result(text.Length - 1) As Byte
            For i As Integer = 0 To text.Length - 1
                result(i) = WinAnsiCode(text(i))
            Next
            Return result
        End Function

        ''' <summary>True when every character of text exists in WinAnsiEncoding (line breaks count as such).</summary>
        Friend Shared Function IsWinAnsi(text As String) As Boolean
            If text Is Nothing Then Return True
            For Each c As Char In text
                If c <> vbLf AndAlso c <> vbCr AndAlso WinAnsiCode(c) = 63 AndAlso c <> "?"c Then Return False
            Next
            Return True
        End Function

        Private Shared Function WinAnsiCode(c As Char) As Byte
            Dim code As Integer = AscW(c)
            If code = 9 Then Return 32
            If (code >= 32 AndAlso code <= 126) OrElse (code >= 160 AndAlso code <= 255) Then Return CByte(code)
            For i As Integer = 0 To WinAnsiHigh.Length - 1
                If WinAnsiHigh(i).HasValue AndAlso WinAnsiHigh(i).Value = c Then Return CByte(128 + i)
            Next
            Return 63 ' "?"
        End Function

        ''' <summary>
        ''' A content-stream string operand "(...)" for WinAnsi bytes; anything outside printable
        ''' ASCII is written as an octal escape so content streams stay 7-bit.
        ''' </summary>
        Friend Shared Function ContentString(text As String) As String
            Dim sb As New StringBuilder("(")
            For Each b As Byte In ToWinAnsi(text)
                AppendLiteralByte(sb, b)
            Next
            Return sb.Append(")"c).ToString()
        End Function

        Private Shared Sub AppendLiteralByte(sb As StringBuilder, b As Byte)
            Select Case b
                Case 40, 41, 92 ' ( ) \
                    sb.Append("\"c).Append(ChrW(b))
                Case 10
                    sb.Append("\n")
                Case 13
                    sb.Append("\r")
                Case 32 To 126
                    sb.Append(ChrW(b))
                Case Else
                    sb.Append("\"c).Append(Convert.ToString(b, 8).PadLeft(3, "0"c))
            End Select
        End Sub

        ''' <summary>
        ''' A PDF text string: a literal string when the text is printable ASCII, otherwise a hex
        ''' string in UTF-16BE with byte order mark. Nothing is written as an empty string.
        ''' </summary>
        Friend Shared Function TextString(text As String) As String
            If text Is Nothing Then text = ""
            Dim ascii As Boolean = True
            For Each c As Char In text
                Dim code As Integer = AscW(c)
                If code > 126 OrElse (code < 32 AndAlso code <> 10 AndAlso code <> 13 AndAlso code <> 9) Then
                    ascii = False
                    Exit For
                End If
            Next
            If ascii Then Return ByteString(Latin1Bytes(text))
            Dim sb As New StringBuilder("<FEFF")
            For Each b As Byte In Encoding.BigEndianUnicode.GetBytes(text)
                sb.Append(b.ToString("X2", CultureInfo.InvariantCulture))
            Next
            Return sb.Append(">"c).ToString()
        End Function

        ''' <summary>A PDF string for raw bytes: literal when printable, otherwise hex.</summary>
        Friend Shared Function ByteString(bytes As Byte()) As String
            Dim printable As Boolean = True
            For Each b As Byte In bytes
                If (b < 32 AndAlso b <> 9 AndAlso b <> 10 AndAlso b <> 13) OrElse b > 126 Then
                    printable = False
                    Exit For
                End If
            Next
            Dim sb As New StringBuilder()
            If printable Then
                sb.Append("("c)
                For Each b As Byte In bytes
                    If b = 9 Then
                        sb.Append("\t")
                    Else
                        AppendLiteralByte(sb, b)
                    End If
                Next
                sb.Append(")"c)
            Else
                sb.Append("<"c)
                For Each b As Byte In bytes
                    sb.Append(b.ToString("X2", CultureInfo.InvariantCulture))
                Next
                sb.Append(">"c)
            End If
            Return sb.ToString()
        End Function

        ''' <summary>Decodes a PDF text string: UTF-16BE or UTF-8 with byte order mark, else PDFDocEncoding.</summary>
        Friend Shared Function DecodeTextString(bytes As Byte()) As String
            If bytes.Length >= 2 AndAlso bytes(0) = &HFE AndAlso bytes(1) = &HFF Then
                Return Encoding.BigEndianUnicode.GetString(bytes, 2, bytes.Length - 2)
            End If
            If bytes.Length >= 3 AndAlso bytes(0) = &HEF AndAlso bytes(1) = &HBB AndAlso bytes(2) = &HBF Then
                Return Encoding.UTF8.GetString(bytes, 3, bytes.Length - 3)
            End If
            Dim sb As New StringBuilder(bytes.Length)
            For Each b As Byte In bytes
                If b >= &H18 AndAlso b <= &H1F Then
                    sb.Append(PdfDocLow(b - &H18))
                ElseIf b >= &H80 AndAlso b <= &HA0 AndAlso PdfDocHigh(b - &H80).HasValue Then
                    sb.Append(PdfDocHigh(b - &H80).Value)
                Else
                    sb.Append(ChrW(b))
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>A PDF name token "/..." for text, escaping delimiters and non-ASCII (UTF-8) with #xx.</summary>
        Friend Shared Function Name(text As String) As String
            Dim sb As New StringBuilder("/")
            For Each b As Byte In Encoding.UTF8.GetBytes(text)
                If b < 33 OrElse b > 126 OrElse "()<>[]{}/%#".IndexOf(ChrW(b)) >= 0 Then
                    sb.Append("#"c).Append(b.ToString("X2", CultureInfo.InvariantCulture))
                Else
                    sb.Append(ChrW(b))
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>Name bytes (after #xx decoding) as text: UTF-8 when valid, else Latin-1.</summary>
        Friend Shared Function DecodeName(bytes As Byte()) As String
            Try
                Return New UTF8Encoding(False, True).GetString(bytes)
            Catch ex As DecoderFallbackException
                Return Latin1String(bytes, 0, bytes.Length)
            End Try
        End Function

        Friend Shared Function Latin1String(bytes As Byte()) As String
            Return Latin1String(bytes, 0, bytes.Length)
        End Function

        Friend Shared Function DecodeValue(text As String) As String
            If text.StartsWith("/") Then
                Dim bytes As New List(Of Byte)
                Dim i As Integer = 1
                While i < text.Length
                    If text(i) = "#"c Then
                        bytes.Add(Convert.ToByte(text.Substring(i + 1, 2), 16))
                        i += 3
                    Else
                        bytes.Add(CByte(AscW(text(i))))
                        i += 1
                    End If
                End While
                Return Encoding.UTF8.GetString(bytes.ToArray())
            End If
            If text.StartsWith("(") Then Return DecodeTextString(Latin1Bytes(Regex.Replace(text.Substring(1, text.Length - 2), "\\(.)", "$1")))
            If text.StartsWith("<") AndAlso Not text.StartsWith("<<") Then
                Dim hex As String = text.Substring(1, text.Length - 2)
                Dim bytes(hex.Length \ 2 - 1) As Byte
                For i As Integer = 0 To bytes.Length - 1
                    bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
                Next
                Return DecodeTextString(bytes)
            End If
            Return text
        End Function

        Friend Shared Function Latin1Bytes(text As String) As Byte()
            Dim result(text.Length - 1) As Byte
            For i As Integer = 0 To text.Length - 1
                result(i) = CByte(AscW(text(i)) And &HFF)
            Next
            Return result
        End Function

        Friend Shared Function Latin1String(bytes As Byte(), start As Integer, count As Integer) As String
            Dim chars(count - 1) As Char
            For i As Integer = 0 To count - 1
                chars(i) = ChrW(bytes(start + i))
            Next
            Return New String(chars)
        End Function

    End Class

    ''' <summary>Advance widths (1/1000 em) of the standard Helvetica and Helvetica-Bold fonts.</summary>
    Friend NotInheritable Class HelveticaMetrics

        Private Sub New()
        End Sub

        ' Codes 32 to 126.
        Private Shared ReadOnly Regular As Short() = {
            278, 278, 355, 556, 556, 889, 667, 191, 333, 333, 389, 584, 278, 333, 278, 278,
            556, 556, 556, 556, 556, 556, 556, 556, 556, 556, 278, 278, 584, 584, 584, 556,
            1015, 667, 667, 722, 722, 667, 611, 778, 722, 278, 500, 667, 556, 833, 722, 778,
            667, 778, 722, 667, 611, 722, 667, 944, 667, 667, 611, 278, 278, 278, 469, 556,
            333, 556, 556, 500, 556, 556, 278, 556, 556, 222, 222, 500, 222, 833, 556, 556,
            556, 556, 333, 500, 278, 556, 500, 722, 500, 500, 500, 334, 260, 334, 584}
        Private Shared ReadOnly Bold As Short() = {
            278, 333, 474, 556, 556, 889, 722, 238, 333, 333, 389, 584, 278, 333, 278, 278,
            556, 556, 556, 556, 556, 556, 556, 556, 556, 556, 333, 333, 584, 584, 584, 611,
            975, 722, 722, 722, 722, 667, 611, 778, 722, 278, 556, 722, 611, 833, 722, 778,
            667, 778, 722, 667, 611, 722, 667, 944, 667, 667, 611, 333, 278, 333, 584, 556,
            333, 556, 611, 556, 611, 556, 333, 611, 611, 278, 278, 556, 278, 889, 611, 611,
            611, 611, 389, 556, 333, 611, 556, 778, 556, 556, 500, 389, 280, 389, 584}

        ''' <summary>Width of one character; accented letters take their base letter's width.</summary>
        Friend Shared Function CharWidth(c As Char, isBold As Boolean) As Integer
            Dim table As Short() = If(isBold, Bold, Regular)
            Dim code As Integer = AscW(c)
            If code = 9 Then code = 32
            If code >= 32 AndAlso code <= 126 Then Return table(code - 32)
            Select Case code
                Case &HDF : Return 611              ' sharp s
                Case &H2013, &H20AC : Return 556    ' en dash, euro
                Case &H2014, &H2026, &H2030 : Return 1000
                Case &H2022 : Return 350
                Case &H2018, &H2019, &H201A : Return If(isBold, 278, 222)
                Case &H201C, &H201D, &H201E : Return If(isBold, 500, 333)
                Case &HB0 : Return 400
                Case &HA9, &HAE : Return 737
                Case &HD7, &HF7, &HB1, &HAC : Return 584
                Case &HC6 : Return 1000
                Case &HE6 : Return 889
            End Select
            Dim decomposed As String = c.ToString().Normalize(NormalizationForm.FormD)
            If decomposed.Length > 0 AndAlso AscW(decomposed(0)) >= 32 AndAlso AscW(decomposed(0)) <= 126 Then
                Return table(AscW(decomposed(0)) - 32)
            End If
            Return 556
        End Function

    End Class

End Namespace
