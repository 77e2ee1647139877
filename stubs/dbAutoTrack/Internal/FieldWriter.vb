' Plain stand-in for the dbAutoTrack PDF library: writes form fields (AcroForm widgets) with
' appearance streams.
'
' Layout (what an importer reads back):
'   text field  << /Type /Annot /Subtype /Widget /FT /Tx /T (name) /V (value) ... >>
'               multi-line fields add /Ff 4096; numeric fields a keystroke JavaScript (/AA).
'   check box   << /Type /Annot /Subtype /Widget /FT /Btn /T (name) /V /Yes|/Off /AS /Yes|/Off ... >>
'   radio group << /FT /Btn /Ff 49152 /T (name) /V /<export>|/Off /Kids [...] >>, written
'               directly before its kid widgets << /Subtype /Widget /Parent .. /AS /<export>|/Off ... >>;
'               each kid's export (on-state) name is the answer's key.
'   push button << /Type /Annot /Subtype /Widget /FT /Btn /Ff 65536 /T (name) /A << /S /JavaScript ... >> >>
Imports System.Text
Imports dbAutoTrack.PDFWriter.Graphics

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class FieldWriter

        Private Sub New()
        End Sub

        Private Shared Function N(value As Double) As String
            Return PdfText.Num(value)
        End Function

        Private Shared Function DefaultAppearance(fontName As String, fontSize As Single) As String
            Return "(/" & fontName & " " & N(fontSize) & " Tf 0 g)"
        End Function

        ''' <summary>A text field in the box (top-left corner x, top; page coordinates from the top).</summary>
        Friend Shared Sub TextField(ctx As RenderContext, name As String, value As String, x As Double, top As Double, width As Double, height As Double,
                                    fontSize As Single, multiline As Boolean, numeric As Boolean)
            If value Is Nothing Then value = ""
            If Not PdfText.IsWinAnsi(value) Then ctx.NeedAppearances = True
            Dim field As Integer = ctx.Output.Allocate()
            Dim dict As New StringBuilder("<< /Type /Annot /Subtype /Widget /FT /Tx")
            dict.Append(" /T ").Append(PdfText.TextString(name))
            dict.Append(" /V ").Append(PdfText.TextString(value))
            dict.Append(" /Rect ").Append(ctx.RectArray(x, top, width, height))
            dict.Append(" /F 4 /P ").Append(RenderContext.Ref(ctx.PageObject))
            dict.Append(" /DA ").Append(DefaultAppearance("Helv", fontSize))
            dict.Append(" /MK << /BC [0.6 0.6 0.6] /BG [1 1 1] >> /BS << /W 1 /S /S >>")
            If multiline Then dict.Append(" /Ff 4096")
            If numeric Then
                ' Keystrokes other than digits, signs, separators and blanks are refused.
                dict.Append(" /AA << /K << /S /JavaScript /JS ")
                dict.Append(PdfText.TextString("if (!event.willCommit && event.change.length > 0) { event.rc = /^[0-9.,+\- ]*$/.test(event.change); }"))
                dict.Append(" >> >>")
            End If
            Dim ap As Integer = ctx.Appearance(width, height, TextAppearance(value, width, height, fontSize, multiline))
            dict.Append(" /AP << /N ").Append(RenderContext.Ref(ap)).Append(" >> >>")
            ctx.SetAnnotation(field, dict.ToString())
            ctx.Fields.Add(field)
        End Sub

        Private Shared Function BoxBackground(width As Double, height As Double, borderGray As String) As String
            Return "q 1 g 0 0 " & N(width) & " " & N(height) & " re f Q q " & borderGray & " G 1 w 0.5 0.5 " &
                N(Math.Max(0, width - 1)) & " " & N(Math.Max(0, height - 1)) & " re S Q" & vbLf
        End Function

        Private Shared Function TextAppearance(value As String, width As Double, height As Double, fontSize As Single, multiline As Boolean) As String
            Dim sb As New StringBuilder(BoxBackground(width, height, "0.6"))
            sb.Append("/Tx BMC q 1 1 ").Append(N(Math.Max(0, width - 2))).Append(" "c).Append(N(Math.Max(0, height - 2))).Append(" re W n" & vbLf)
            If value.Length > 0 Then
                Dim helvetica As New PDFWriter.PDFFont(PDFWriter.StandardFonts.Helvetica, System.Drawing.FontStyle.Regular)
                Dim lines As List(Of String) = TextLayout.Lines(value, helvetica, fontSize, width - 4, multiline)
                Dim lineHeight As Double = TextLayout.LineHeight(fontSize)
                Dim baseline As Double
                If multiline Then
                    baseline = height - 2 - fontSize * 0.86
                Else
                    baseline = (height - fontSize * 0.72) / 2
                    If lines.Count > 1 Then lines = New List(Of String) From {String.Join(" ", lines)}
                End If
                sb.Append("BT /Helv ").Append(N(fontSize)).Append(" Tf 0 g 2 ").Append(N(baseline)).Append(" Td" & vbLf)
                For i As Integer = 0 To lines.Count - 1
                    If i > 0 Then sb.Append("0 ").Append(N(-lineHeight)).Append(" Td ")
                    sb.Append(PdfText.ContentString(lines(i))).Append(" Tj" & vbLf)
                Next
                sb.Append("ET" & vbLf)
            End If
            sb.Append("Q EMC" & vbLf)
            Return sb.ToString()
        End Function

        ''' <summary>A check box of size x size points; its on state is named Yes.</summary>
        Friend Shared Sub CheckBox(ctx As RenderContext, name As String, isChecked As Boolean, x As Double, top As Double, size As Double)
            Dim field As Integer = ctx.Output.Allocate()
            Dim state As String = If(isChecked, "/Yes", "/Off")
            Dim onAp As Integer = ctx.Appearance(size, size, BoxBackground(size, size, "0") & CheckMark(size))
            Dim offAp As Integer = ctx.Appearance(size, size, BoxBackground(size, size, "0"))
            Dim dict As New StringBuilder("<< /Type /Annot /Subtype /Widget /FT /Btn")
            dict.Append(" /T ").Append(PdfText.TextString(name))
            dict.Append(" /V ").Append(state).Append(" /AS ").Append(state)
            dict.Append(" /Rect ").Append(ctx.RectArray(x, top, size, size))
            dict.Append(" /F 4 /P ").Append(RenderContext.Ref(ctx.PageObject))
            dict.Append(" /DA (/ZaDb 0 Tf 0 g) /MK << /BC [0 0 0] /BG [1 1 1] /CA (4) >> /BS << /W 1 /S /S >>")
            dict.Append(" /AP << /N << /Yes ").Append(RenderContext.Ref(onAp)).Append(" /Off ").Append(RenderContext.Ref(offAp)).Append(" >> >> >>")
            ctx.SetAnnotation(field, dict.ToString())
            ctx.Fields.Add(field)
        End Sub

        Private Shared Function CheckMark(size As Double) As String
            Dim glyphSize As Double = size * 0.8
            ' ZapfDingbats "4" (a check mark) is 0.76 em wide.
            Return "q 0 g BT /ZaDb " & N(glyphSize) & " Tf " & N((size - 0.76 * glyphSize) / 2) & " " & N((size - 0.7 * glyphSize) / 2) & " Td (4) Tj ET Q" & vbLf
        End Function

        ''' <summary>One radio button of a group: export is its on-state name.</summary>
        Friend Structure RadioButton
            Friend Export As String
            Friend X As Double
            Friend Top As Double
        End Structure

        ''' <summary>
        ''' A radio group named name whose buttons (size x size points) are buttons; selected is
        ''' the export name of the selected button or Nothing.
        ''' </summary>
        Friend Shared Sub RadioGroup(ctx As RenderContext, name As String, buttons As List(Of RadioButton), selected As String, size As Double)
            Dim parent As Integer = ctx.Output.Allocate()
            Dim kids As New List(Of Integer)
            For i As Integer = 0 To buttons.Count - 1
                kids.Add(ctx.Output.Allocate())
            Next
            Dim parentDict As New StringBuilder("<< /FT /Btn /Ff 49152")
            parentDict.Append(" /T ").Append(PdfText.TextString(name))
            parentDict.Append(" /V ").Append(If(selected Is Nothing, "/Off", PdfText.Name(selected)))
            parentDict.Append(" /Kids [")
            For Each kid As Integer In kids
                parentDict.Append(" "c).Append(RenderContext.Ref(kid))
            Next
            parentDict.Append(" ] >>")
            ctx.Output.SetObject(parent, parentDict.ToString())
            ctx.Fields.Add(parent)

            Dim offAp As Integer = ctx.Appearance(size, size, Circle(size, False))
            Dim onAp As Integer = ctx.Appearance(size, size, Circle(size, True))
            For i As Integer = 0 To buttons.Count - 1
                Dim button As RadioButton = buttons(i)
                Dim state As String = If(selected IsNot Nothing AndAlso selected = button.Export, PdfText.Name(button.Export), "/Off")
                Dim dict As New StringBuilder("<< /Type /Annot /Subtype /Widget /Parent ")
                dict.Append(RenderContext.Ref(parent))
                dict.Append(" /AS ").Append(state)
                dict.Append(" /Rect ").Append(ctx.RectArray(button.X, button.Top, size, size))
                dict.Append(" /F 4 /P ").Append(RenderContext.Ref(ctx.PageObject))
                dict.Append(" /DA (/ZaDb 0 Tf 0 g) /MK << /BC [0 0 0] /BG [1 1 1] /CA (l) >> /BS << /W 1 /S /S >>")
                dict.Append(" /AP << /N << ").Append(PdfText.Name(button.Export)).Append(" "c).Append(RenderContext.Ref(onAp))
                dict.Append(" /Off ").Append(RenderContext.Ref(offAp)).Append(" >> >> >>")
                ctx.SetAnnotation(kids(i), dict.ToString())
            Next
        End Sub

        Private Shared Function Circle(size As Double, filled As Boolean) As String
            Dim center As Double = size / 2
            Dim sb As New StringBuilder()
            sb.Append("q 1 g ").Append(CirclePath(center, center - 0.5)).Append(" f Q" & vbLf)
            sb.Append("q 0 G 0.75 w ").Append(CirclePath(center, center - 0.5)).Append(" S Q" & vbLf)
            If filled Then sb.Append("q 0 g ").Append(CirclePath(center, size * 0.22)).Append(" f Q" & vbLf)
            Return sb.ToString()
        End Function

        Private Shared Function CirclePath(center As Double, radius As Double) As String
            Dim k As Double = radius * 0.5523
            Dim c As Double = center
            Dim r As Double = radius
            Return N(c + r) & " " & N(c) & " m " &
                N(c + r) & " " & N(c + k) & " " & N(c + k) & " " & N(c + r) & " " & N(c) & " " & N(c + r) & " c " &
                N(c - k) & " " & N(c + r) & " " & N(c - r) & " " & N(c + k) & " " & N(c - r) & " " & N(c) & " c " &
                N(c - r) & " " & N(c - k) & " " & N(c - k) & " " & N(c - r) & " " & N(c) & " " & N(c - r) & " c " &
                N(c + k) & " " & N(c - r) & " " & N(c + r) & " " & N(c - k) & " " & N(c + r) & " " & N(c) & " c"
        End Function

        ''' <summary>A push button showing caption that runs javaScript when pressed.</summary>
        Friend Shared Sub PushButton(ctx As RenderContext, name As String, caption As String, x As Double, top As Double, width As Double, height As Double,
                                     font As PDFWriter.PDFFont, fontSize As Single, javaScript As String)
            If caption Is Nothing Then caption = ""
            If Not PdfText.IsWinAnsi(caption) Then ctx.NeedAppearances = True
            Dim field As Integer = ctx.Output.Allocate()
            Dim textWidth As Double = font.GetTextWidth(caption, fontSize)
            Dim ap As New StringBuilder()
            ap.Append("q 0.85 g 0 0 ").Append(N(width)).Append(" "c).Append(N(height)).Append(" re f Q" & vbLf)
            ap.Append("q 0.4 G 1 w 0.5 0.5 ").Append(N(width - 1)).Append(" "c).Append(N(height - 1)).Append(" re S Q" & vbLf)
            ap.Append("BT /Helv ").Append(N(fontSize)).Append(" Tf 0 g ").Append(N((width - textWidth) / 2)).Append(" "c)
            ap.Append(N((height - fontSize * 0.72) / 2)).Append(" Td ").Append(PdfText.ContentString(caption)).Append(" Tj ET" & vbLf)
            Dim apNumber As Integer = ctx.Appearance(width, height, ap.ToString())
            Dim dict As New StringBuilder("<< /Type /Annot /Subtype /Widget /FT /Btn /Ff 65536")
            dict.Append(" /T ").Append(PdfText.TextString(name))
            dict.Append(" /Rect ").Append(ctx.RectArray(x, top, width, height))
            dict.Append(" /F 4 /P ").Append(RenderContext.Ref(ctx.PageObject))
            dict.Append(" /DA ").Append(DefaultAppearance("Helv", fontSize))
            dict.Append(" /MK << /BG [0.85 0.85 0.85] /BC [0.4 0.4 0.4] /CA ").Append(PdfText.TextString(caption)).Append(" >>")
            If Not String.IsNullOrEmpty(javaScript) Then
                dict.Append(" /A << /S /JavaScript /JS ").Append(PdfText.TextString(javaScript)).Append(" >>")
            End If
            dict.Append(" /AP << /N ").Append(RenderContext.Ref(apNumber)).Append(" >> >>")
            ctx.SetAnnotation(field, dict.ToString())
            ctx.Fields.Add(field)
        End Sub

    End Class

End Namespace
