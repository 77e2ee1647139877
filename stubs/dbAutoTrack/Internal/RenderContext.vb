' Plain stand-in for the dbAutoTrack PDF library: state and drawing helpers while
' Document.Generate turns pages into PDF objects.
Imports System.Globalization
Imports System.Text
Imports dbAutoTrack.PDFWriter
Imports dbAutoTrack.PDFWriter.Graphics

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class RenderContext
        Friend ReadOnly Output As PdfOutput
        Friend ReadOnly Compress As Boolean
        ''' <summary>Top-level form fields of the document (for /AcroForm /Fields).</summary>
        Friend ReadOnly Fields As New List(Of Integer)
        ''' <summary>Set when a field appearance could not show its text (characters outside WinAnsi).</summary>
        Friend NeedAppearances As Boolean

        Private ReadOnly _fontObjects As New Dictionary(Of String, Integer)
        Private ReadOnly _fontNames As New Dictionary(Of String, String)
        Private ReadOnly _imageNames As New Dictionary(Of String, String)
        Private ReadOnly _imageObjects As New Dictionary(Of String, Integer)

        ' The page being drawn.
        Friend PageObject As Integer
        Friend PageHeight As Single
        Friend Content As StringBuilder
        Friend Annotations As List(Of Integer)

        Friend Sub New(output As PdfOutput, compress As Boolean)
            Me.Output = output
            Me.Compress = compress
        End Sub

        Friend Sub BeginPage(pageObject As Integer, pageHeight As Single)
            Me.PageObject = pageObject
            Me.PageHeight = pageHeight
            Content = New StringBuilder()
            Annotations = New List(Of Integer)
        End Sub

        ''' <summary>PDF y (from the bottom) for a distance top from the page's top edge.</summary>
        Friend Function Y(top As Double) As Double
            Return PageHeight - top
        End Function

        Friend Shared Function N(value As Double) As String
            Return PdfText.Num(value)
        End Function

        ''' <summary>"[x1 y1 x2 y2]" for a box given from the top-left corner.</summary>
        Friend Function RectArray(x As Double, top As Double, width As Double, height As Double) As String
            Return "[" & N(x) & " " & N(Y(top + height)) & " " & N(x + width) & " " & N(Y(top)) & "]"
        End Function

        Friend Shared Function ColorOperands(color As RGBColor) As String
            Return N(color.R / 255.0) & " " & N(color.G / 255.0) & " " & N(color.B / 255.0)
        End Function

        Friend Shared Function IsVisible(color As RGBColor) As Boolean
            Return color IsNot Nothing AndAlso Not color.IsTransparent
        End Function

        ''' <summary>Object number of a standard font (created once per document).</summary>
        Friend Function FontObject(baseFont As String) As Integer
            Dim number As Integer
            If Not _fontObjects.TryGetValue(baseFont, number) Then
                number = Output.Allocate()
                _fontObjects(baseFont) = number
            End If
            Return number
        End Function

        ''' <summary>Resource name ("F1", ...) of a font for page content.</summary>
        Friend Function FontResource(font As PDFFont) As String
            Dim name As String = Nothing
            If Not _fontNames.TryGetValue(font.BaseFont, name) Then
                name = "F" & (_fontNames.Count + 1).ToString(CultureInfo.InvariantCulture)
                _fontNames(font.BaseFont) = name
                FontObject(font.BaseFont)
            End If
            Return name
        End Function

        ''' <summary>Resource name ("Im1", ...) of an image; equal images share one object.</summary>
        Friend Function ImageResource(image As ImageData) As String
            Dim name As String = Nothing
            If _imageNames.TryGetValue(image.Key, name) Then Return name
            name = "Im" & (_imageNames.Count + 1).ToString(CultureInfo.InvariantCulture)
            Dim number As Integer = Output.Allocate()
            Dim entries As String = "/Type /XObject /Subtype /Image /Width " & image.Width.ToString(CultureInfo.InvariantCulture) &
                " /Height " & image.Height.ToString(CultureInfo.InvariantCulture) & " /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /FlateDecode"
            If image.Alpha IsNot Nothing Then
                Dim mask As Integer = Output.Allocate()
                Output.SetStreamObject(mask, "/Type /XObject /Subtype /Image /Width " & image.Width.ToString(CultureInfo.InvariantCulture) &
                    " /Height " & image.Height.ToString(CultureInfo.InvariantCulture) & " /ColorSpace /DeviceGray /BitsPerComponent 8 /Filter /FlateDecode", image.Alpha, False)
                entries &= " /SMask " & mask.ToString(CultureInfo.InvariantCulture) & " 0 R"
            End If
            Output.SetStreamObject(number, entries, image.Rgb, False)
            _imageNames(image.Key) = name
            _imageObjects(name) = number
            Return name
        End Function

        ''' <summary>The resource dictionary shared by all pages.</summary>
        Friend Function PageResources() As String
            Dim sb As New StringBuilder("<< /ProcSet [/PDF /Text /ImageC]")
            If _fontNames.Count > 0 Then
                sb.Append(" /Font <<")
                For Each entry As KeyValuePair(Of String, String) In _fontNames
                    sb.Append(" /").Append(entry.Value).Append(" "c).Append(Ref(_fontObjects(entry.Key)))
                Next
                sb.Append(" >>")
            End If
            If _imageObjects.Count > 0 Then
                sb.Append(" /XObject <<")
                For Each entry As KeyValuePair(Of String, Integer) In _imageObjects
                    sb.Append(" /").Append(entry.Key).Append(" "c).Append(Ref(entry.Value))
                Next
                sb.Append(" >>")
            End If
            Return sb.Append(" >>").ToString()
        End Function

        ''' <summary>Resources of form field appearances and of /AcroForm /DR.</summary>
        Friend Function FieldResources() As String
            Return "<< /Font << /Helv " & Ref(FontObject("Helvetica")) & " /ZaDb " & Ref(FontObject("ZapfDingbats")) & " >> >>"
        End Function

        ''' <summary>Writes the font objects used; call once after all pages.</summary>
        Friend Sub Finish()
            For Each entry As KeyValuePair(Of String, Integer) In _fontObjects
                Dim encoding As String = If(entry.Key = "ZapfDingbats", "", " /Encoding /WinAnsiEncoding")
                Output.SetObject(entry.Value, "<< /Type /Font /Subtype /Type1 /BaseFont " & PdfText.Name(entry.Key) & encoding & " >>")
            Next
        End Sub

        Friend Shared Function Ref(number As Integer) As String
            Return number.ToString(CultureInfo.InvariantCulture) & " 0 R"
        End Function

        ' --- page content ---

        Friend Sub FillRect(color As RGBColor, x As Double, top As Double, width As Double, height As Double)
            If Not IsVisible(color) OrElse width <= 0 OrElse height <= 0 Then Return
            Content.Append("q ").Append(ColorOperands(color)).Append(" rg ")
            Content.Append(N(x)).Append(" "c).Append(N(Y(top + height))).Append(" "c).Append(N(width)).Append(" "c).Append(N(height)).Append(" re f Q" & vbLf)
        End Sub

        Friend Sub StrokeRect(border As Border, x As Double, top As Double, width As Double, height As Double)
            If border Is Nothing OrElse Not IsVisible(border.Color) OrElse border.Width <= 0 Then Return
            Content.Append("q ").Append(N(border.Width)).Append(" w ").Append(ColorOperands(border.Color)).Append(" RG ")
            Content.Append(N(x)).Append(" "c).Append(N(Y(top + height))).Append(" "c).Append(N(width)).Append(" "c).Append(N(height)).Append(" re S Q" & vbLf)
        End Sub

        Friend Sub Line(color As RGBColor, lineWidth As Double, x1 As Double, top1 As Double, x2 As Double, top2 As Double)
            If Not IsVisible(color) Then Return
            Content.Append("q ").Append(N(lineWidth)).Append(" w ").Append(ColorOperands(color)).Append(" RG ")
            Content.Append(N(x1)).Append(" "c).Append(N(Y(top1))).Append(" m ").Append(N(x2)).Append(" "c).Append(N(Y(top2))).Append(" l S Q" & vbLf)
        End Sub

        ''' <summary>One line of text with its baseline at distance baselineTop from the page top.</summary>
        Friend Sub Text(font As PDFFont, size As Single, color As RGBColor, x As Double, baselineTop As Double, value As String)
            If String.IsNullOrEmpty(value) OrElse Not IsVisible(color) Then Return
            Content.Append("BT /").Append(FontResource(font)).Append(" "c).Append(N(size)).Append(" Tf ")
            Content.Append(ColorOperands(color)).Append(" rg ")
            Content.Append(N(x)).Append(" "c).Append(N(Y(baselineTop))).Append(" Td ")
            Content.Append(PdfText.ContentString(value)).Append(" Tj ET" & vbLf)
        End Sub

        Friend Sub Image(image As ImageData, x As Double, top As Double, width As Double, height As Double)
            Dim name As String = ImageResource(image)
            Content.Append("q ").Append(N(width)).Append(" 0 0 ").Append(N(height)).Append(" "c)
            Content.Append(N(x)).Append(" "c).Append(N(Y(top + height))).Append(" cm /").Append(name).Append(" Do Q" & vbLf)
        End Sub

        ' --- annotations and form fields ---

        ''' <summary>Writes an annotation dictionary (given as text) on the current page.</summary>
        Friend Sub SetAnnotation(number As Integer, dictionary As String)
            Output.SetObject(number, dictionary)
            Annotations.Add(number)
        End Sub

        ''' <summary>A form XObject used as a widget appearance; returns its object number.</summary>
        Friend Function Appearance(width As Double, height As Double, content As String) As Integer
            Dim number As Integer = Output.Allocate()
            Output.SetStreamObject(number, "/Type /XObject /Subtype /Form /BBox [0 0 " & N(width) & " " & N(height) & "] /Resources " & FieldResources(),
                                   PdfText.Latin1Bytes(content), Compress)
            Return number
        End Function

    End Class

End Namespace
