' Plain stand-in for the dbAutoTrack PDF library: numbered objects written as a PDF file, the
' drawing on a page's content, and the text encodings and font widths they need.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports dbAutoTrack.PDFWriter
Imports dbAutoTrack.PDFWriter.Graphics

Namespace dbAutoTrack.StandIn

    ''' <summary>Collects numbered objects and writes them as PDF 1.4 with a cross-reference table.</summary>
    Friend NotInheritable Class PdfOutput
        Private ReadOnly _objects As New Dictionary(Of Integer, Byte())
        Private _last As Integer

        ''' <summary>Reserves the next object number.</summary>
        Friend Function Allocate() As Integer
            _last += 1
            Return _last
        End Function

        ''' <summary>Sets object number to value (a dictionary as PDF text), followed by streamData unless that is Nothing.</summary>
        Friend Sub SetObject(number As Integer, value As String, Optional streamData As Byte() = Nothing)
            Using ms As New MemoryStream()
                Write(ms, number & " 0 obj" & vbLf & value & vbLf)
                If streamData IsNot Nothing Then
                    Write(ms, "stream" & vbLf)
                    ms.Write(streamData, 0, streamData.Length)
                    Write(ms, vbLf & "endstream" & vbLf)
                End If
                Write(ms, "endobj" & vbLf)
                _objects(number) = ms.ToArray()
            End Using
            _last = Math.Max(_last, number)
        End Sub

        ''' <summary>Adds an object; returns its number.</summary>
        Friend Function Add(value As String) As Integer
            Dim number As Integer = Allocate()
            SetObject(number, value)
            Return number
        End Function

        ''' <summary>Adds a stream object whose dictionary has entries besides /Length; returns its number.</summary>
        Friend Function AddStream(entries As String, data As Byte()) As Integer
            Dim number As Integer = Allocate()
            SetObject(number, "<<" & If(entries = "", "", " " & entries) & " /Length " & data.Length & " >>", data)
            Return number
        End Function

        ''' <summary>Writes the objects in number order; trailer is the trailer dictionary without /Size.</summary>
        Friend Sub WriteTo(stream As Stream, trailer As String)
            Dim offset As Long = Write(stream, "%PDF-1.4" & vbLf & "%" & ChrW(&HE2) & ChrW(&HE3) & ChrW(&HCF) & ChrW(&HD3) & vbLf)
            Dim xref As New StringBuilder("xref" & vbLf & "0 " & (_last + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For number As Integer = 1 To _last
                Dim obj As Byte() = Nothing
                If _objects.TryGetValue(number, obj) Then
                    xref.Append(offset.ToString("D10") & " 00000 n " & vbLf)
                    stream.Write(obj, 0, obj.Length)
                    offset += obj.Length
                Else
                    xref.Append("0000000000 00000 f " & vbLf)
                End If
            Next
            xref.Append("trailer" & vbLf & "<< /Size " & (_last + 1) & trailer.Substring(2) & vbLf & "startxref" & vbLf & offset & vbLf & "%%EOF" & vbLf)
            Write(stream, xref.ToString())
        End Sub

        Private Shared Function Write(stream As Stream, text As String) As Integer
            Dim bytes As Byte() = PdfText.Latin1Bytes(text)
            stream.Write(bytes, 0, bytes.Length)
            Return bytes.Length
        End Function
    End Class

    ''' <summary>
    ''' What Document.Generate needs while it turns the pages into objects: the output, the fonts
    ''' (F1 Helvetica, F2 Helvetica-Bold; ZaDb for check boxes), the form fields and images so far, and the page being
    ''' drawn. Distances are given from the page's top edge, as callers do.
    ''' </summary>
    Friend NotInheritable Class RenderContext
        Friend ReadOnly Output As New PdfOutput()
        Friend ReadOnly Helvetica As Integer = Output.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
        Friend ReadOnly HelveticaBold As Integer = Output.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica-Bold /Encoding /WinAnsiEncoding >>")
        Friend ReadOnly ZapfDingbats As Integer = Output.Add("<< /Type /Font /Subtype /Type1 /BaseFont /ZapfDingbats >>")
        ''' <summary>Top-level form fields, for /AcroForm /Fields.</summary>
        Friend ReadOnly Fields As New StringBuilder()
        ''' <summary>Image resources of all pages, for /XObject.</summary>
        Friend ReadOnly Images As New StringBuilder()
        ' Appearances of an unchecked and a checked box (check boxes and radio buttons).
        Private ReadOnly _boxOff As Integer = Output.AddStream("/Type /XObject /Subtype /Form /BBox [0 0 9 9]", PdfText.Latin1Bytes("1 g 0 0 9 9 re f 0 G 0.5 0.5 8 8 re S"))
        Private ReadOnly _boxOn As Integer = Output.AddStream("/Type /XObject /Subtype /Form /BBox [0 0 9 9]", PdfText.Latin1Bytes("1 g 0 0 9 9 re f 0 G 0.5 0.5 8 8 re S 0 g 2 2 5 5 re f"))

        Friend PageHeight As Single
        Friend Content As StringBuilder
        Friend Annotations As StringBuilder

        Friend Sub BeginPage(height As Single)
            PageHeight = height
            Content = New StringBuilder()
            Annotations = New StringBuilder()
        End Sub

        ''' <summary>PDF's y (from the bottom) of the distance top from the page's top edge.</summary>
        Private Function Y(top As Double) As String
            Return PdfText.Num(PageHeight - top)
        End Function

        ''' <summary>"[x1 y1 x2 y2]" of a box given by its top-left corner.</summary>
        Friend Function Rect(x As Double, top As Double, width As Double, height As Double) As String
            Return "[" & PdfText.Num(x) & " " & Y(top + height) & " " & PdfText.Num(x + width) & " " & Y(top) & "]"
        End Function

        Private Function Box(x As Double, top As Double, width As Double, height As Double) As String
            Return PdfText.Num(x) & " " & Y(top + height) & " " & PdfText.Num(width) & " " & PdfText.Num(height) & " re "
        End Function

        Private Shared Function Rgb(color As RGBColor) As String
            Return PdfText.Num(color.R / 255) & " " & PdfText.Num(color.G / 255) & " " & PdfText.Num(color.B / 255)
        End Function

        ''' <summary>Fills a box; Nothing or a transparent colour draws nothing.</summary>
        Friend Sub FillRect(color As RGBColor, x As Double, top As Double, width As Double, height As Double)
            If color IsNot Nothing AndAlso Not color.IsTransparent Then Content.Append(Rgb(color) & " rg " & Box(x, top, width, height) & "f" & vbLf)
        End Sub

        ''' <summary>Frames a box; Nothing or a transparent colour draws nothing.</summary>
        Friend Sub StrokeRect(border As Border, x As Double, top As Double, width As Double, height As Double)
            If border IsNot Nothing AndAlso Not border.Color.IsTransparent Then Content.Append(PdfText.Num(border.Width) & " w " & Rgb(border.Color) & " RG " & Box(x, top, width, height) & "S" & vbLf)
        End Sub

        ''' <summary>One line of text with its baseline at baselineTop.</summary>
        Friend Sub Text(font As PDFFont, size As Single, color As RGBColor, x As Double, baselineTop As Double, value As String)
            If String.IsNullOrEmpty(value) OrElse color.IsTransparent Then Return
            Content.Append("BT /F" & If(font.IsBold, 2, 1) & " " & PdfText.Num(size) & " Tf " & Rgb(color) & " rg " & PdfText.Num(x) & " " & Y(baselineTop) & " Td " & PdfText.ContentString(value) & " Tj ET" & vbLf)
        End Sub

        ''' <summary>Draws an image of 8-bit RGB samples (rows top to bottom) in a box.</summary>
        Friend Sub Image(samples As Byte(), pixelWidth As Integer, pixelHeight As Integer, x As Double, top As Double, width As Double, height As Double)
            Dim number As Integer = Output.AddStream("/Type /XObject /Subtype /Image /Width " & pixelWidth & " /Height " & pixelHeight & " /ColorSpace /DeviceRGB /BitsPerComponent 8", samples)
            Images.Append(" /Im" & number & " " & number & " 0 R")
            Content.Append("q " & PdfText.Num(width) & " 0 0 " & PdfText.Num(height) & " " & PdfText.Num(x) & " " & Y(top + height) & " cm /Im" & number & " Do Q" & vbLf)
        End Sub

        ''' <summary>Adds an annotation (a dictionary as PDF text) to the page; returns its number.</summary>
        Friend Function Annotate(dictionary As String) As Integer
            Dim number As Integer = Output.Add(dictionary)
            Annotations.Append(" " & number & " 0 R")
            Return number
        End Function

        ''' <summary>Adds a widget annotation that is a form field of its own.</summary>
        Friend Sub Field(dictionary As String)
            Fields.Append(" " & Annotate(dictionary) & " 0 R")
        End Sub

        ''' <summary>
        ''' The look of a check box or radio button whose on state is named onState: for viewers
        ''' that draw it themselves a frame and glyph (ZapfDingbats "4" a check mark, "l" a dot).
        ''' </summary>
        Friend Function BoxAppearance(onState As String, glyph As String) As String
            Return " /DA (/ZaDb 0 Tf 0 g) /MK << /BC [0 0 0] /CA (" & glyph & ") >> /BS << /W 1 >> /AP << /N << " & PdfText.Name(onState) & " " & _boxOn & " 0 R /Off " & _boxOff & " 0 R >> >>"
        End Function
    End Class

    ''' <summary>Numbers, strings and names in PDF syntax, and Helvetica's widths.</summary>
    Friend NotInheritable Class PdfText
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
        ' The characters of WinAnsiEncoding's codes 128 to 159 ("?" where unused).
        Private Const WinAnsiHigh As String = "€?‚ƒ„…†‡ˆ‰Š‹Œ?Ž??‘’“”•–—˜™š›œ?žŸ"
        ' Widths (1/1000 em) of the codes 32 to 126 in Helvetica and Helvetica-Bold.
        Private Shared ReadOnly RegularWidths As Short() = {
            278, 278, 355, 556, 556, 889, 667, 191, 333, 333, 389, 584, 278, 333, 278, 278,
            556, 556, 556, 556, 556, 556, 556, 556, 556, 556, 278, 278, 584, 584, 584, 556,
            1015, 667, 667, 722, 722, 667, 611, 778, 722, 278, 500, 667, 556, 833, 722, 778,
            667, 778, 722, 667, 611, 722, 667, 944, 667, 667, 611, 278, 278, 278, 469, 556,
            333, 556, 556, 500, 556, 556, 278, 556, 556, 222, 222, 500, 222, 833, 556, 556,
            556, 556, 333, 500, 278, 556, 500, 722, 500, 500, 500, 334, 260, 334, 584}
        Private Shared ReadOnly BoldWidths As Short() = {
            278, 333, 474, 556, 556, 889, 722, 238, 333, 333, 389, 584, 278, 333, 278, 278,
            556, 556, 556, 556, 556, 556, 556, 556, 556, 556, 333, 333, 584, 584, 584, 611,
            975, 722, 722, 722, 722, 667, 611, 778, 722, 278, 556, 722, 611, 833, 722, 778,
            667, 778, 722, 667, 611, 722, 667, 944, 667, 667, 611, 333, 278, 333, 584, 556,
            333, 556, 611, 556, 611, 556, 333, 611, 611, 278, 278, 556, 278, 889, 611, 611,
            611, 611, 389, 556, 333, 611, 556, 778, 556, 556, 500, 389, 280, 389, 584}

        Private Sub New()
        End Sub

        ''' <summary>Width of c in 1/1000 em (556 outside ASCII, 0 for control characters).</summary>
        Friend Shared Function Width(c As Char, bold As Boolean) As Integer
            If c < " "c Then Return 0
            If c > "~"c Then Return 556
            Return If(bold, BoldWidths, RegularWidths)(AscW(c) - 32)
        End Function

        ''' <summary>A coordinate or size with a dot and at most two decimals.</summary>
        Friend Shared Function Num(value As Double) As String
            Return Math.Round(value, 2).ToString("0.##", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Latin1Bytes(text As String) As Byte()
            Return Latin1.GetBytes(text)
        End Function

        Friend Shared Function Latin1String(bytes As Byte()) As String
            Return Latin1.GetString(bytes)
        End Function

        ''' <summary>A content stream string "(...)" of text in WinAnsiEncoding ("?" for what it lacks), octal escapes beyond ASCII.</summary>
        Friend Shared Function ContentString(text As String) As String
            Dim sb As New StringBuilder("(")
            For Each c As Char In text
                Dim code As Integer = AscW(c)
                If code > 126 AndAlso code < 160 OrElse code > 255 Then code = If(WinAnsiHigh.IndexOf(c) < 0, 63, WinAnsiHigh.IndexOf(c) + 128)
                If code < 32 OrElse code > 126 Then
                    sb.Append("\" & Convert.ToString(code, 8).PadLeft(3, "0"c))
                Else
                    sb.Append(If("()\".IndexOf(ChrW(code)) >= 0, "\", "") & ChrW(code))
                End If
            Next
            Return sb.Append(")").ToString()
        End Function

        ''' <summary>A PDF text string: literal when it is printable ASCII, else UTF-16BE in hex with byte order mark.</summary>
        Friend Shared Function TextString(text As String) As String
            If text Is Nothing Then text = ""
            If text.All(Function(c) c >= " "c AndAlso c <= "~"c) Then Return "(" & text.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ")"
            Return "<FEFF" & BitConverter.ToString(Encoding.BigEndianUnicode.GetBytes(text)).Replace("-", "") & ">"
        End Function

        ''' <summary>A PDF name "/..." for text, its UTF-8 bytes outside "!" to "~" and delimiters written #xx.</summary>
        Friend Shared Function Name(text As String) As String
            Dim sb As New StringBuilder("/")
            For Each b As Byte In Encoding.UTF8.GetBytes(text)
                sb.Append(If(b < 33 OrElse b > 126 OrElse "()<>[]{}/%#".IndexOf(ChrW(b)) >= 0, "#" & b.ToString("X2"), ChrW(b).ToString()))
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' A value as written by Name or TextString decoded to text (a name without its slash), and
        ''' a text string with the byte order mark as UTF-16BE in a literal or in hex of either case;
        ''' anything else is returned as written.
        ''' </summary>
        Friend Shared Function DecodeValue(text As String) As String
            If text.StartsWith("/") Then
                Dim bytes As New List(Of Byte)
                Dim i As Integer = 1
                While i < text.Length
                    bytes.Add(If(text(i) = "#"c, Convert.ToByte(text.Substring(i + 1, 2), 16), CByte(AscW(text(i)))))
                    i += If(text(i) = "#"c, 3, 1)
                End While
                Return Encoding.UTF8.GetString(bytes.ToArray())
            End If
            If text.StartsWith("(") Then
                Dim literal As String = Regex.Replace(text.Substring(1, text.Length - 2), "\\(?:([0-7]{1,3})|(\r\n|[\s\S]))", AddressOf DecodeEscape)
                ' A literal whose bytes start with the byte order mark holds UTF-16BE text.
                If Not literal.StartsWith(ChrW(&HFE) & ChrW(&HFF), StringComparison.Ordinal) Then Return literal
                Return Encoding.BigEndianUnicode.GetString(Latin1Bytes(literal), 2, literal.Length - 2)
            End If
            If text.StartsWith("<FEFF", StringComparison.OrdinalIgnoreCase) Then
                Dim bytes(text.Length \ 2 - 4) As Byte
                For i As Integer = 0 To bytes.Length - 1
                    bytes(i) = Convert.ToByte(text.Substring(5 + i * 2, 2), 16)
                Next
                Return Encoding.BigEndianUnicode.GetString(bytes)
            End If
            Return text
        End Function

        ''' <summary>A literal string's escape as PDF defines it: \n \r \t \b \f, octal \ddd, and a
        ''' backslash before an end of line that continues the line; any other character stands for itself.</summary>
        Private Shared Function DecodeEscape(m As Match) As String
            If m.Groups(1).Success Then Return ChrW(Convert.ToInt32(m.Groups(1).Value, 8) And &HFF)
            Select Case m.Groups(2).Value
                Case "n" : Return vbLf
                Case "r" : Return vbCr
                Case "t" : Return vbTab
                Case "b" : Return vbBack
                Case "f" : Return vbFormFeed
                Case vbCr, vbLf, vbCrLf : Return ""
            End Select
            Return m.Groups(2).Value
        End Function
    End Class

End Namespace
