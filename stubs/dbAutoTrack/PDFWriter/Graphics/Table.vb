' Plain stand-in for the dbAutoTrack PDF library: colours, table styles and tables of rows and
' cells, drawn with PageGraphics.DrawTable. Cells hold text or form fields.
Imports System.Text
Imports dbAutoTrack.StandIn
Imports MultipleChoiceAnswer = dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer

Namespace dbAutoTrack.PDFWriter.Graphics

    ''' <summary>An RGB colour, 0 to 255 per component.</summary>
    Public Class RGBColor
        Friend ReadOnly R As Integer
        Friend ReadOnly G As Integer
        Friend ReadOnly B As Integer
        Friend IsTransparent As Boolean

        Public Sub New(red As Integer, green As Integer, blue As Integer)
            R = red
            G = green
            B = blue
        End Sub
    End Class

    ''' <summary>Predefined colours.</summary>
    Public NotInheritable Class PDFColor
        Private Sub New()
        End Sub

        ''' <summary>Nothing is drawn in this colour.</summary>
        Public Shared ReadOnly Transparent As New RGBColor(255, 255, 255) With {.IsTransparent = True}
        Public Shared ReadOnly Black As New RGBColor(0, 0, 0)
        Public Shared ReadOnly LightGray As New RGBColor(211, 211, 211)
        Public Shared ReadOnly Blue As New RGBColor(0, 0, 255)
    End Class

    ''' <summary>The look of table cells. Text is always wrapped to the cell and centred vertically.</summary>
    Public NotInheritable Class TableStyle
        Friend ReadOnly TextColor As RGBColor
        Friend ReadOnly Alignment As TextAlignment
        Friend ReadOnly BackColor As RGBColor
        Friend ReadOnly Border As Border

        ''' <summary>Left-aligned text; no background, no border.</summary>
        Public Sub New(font As PDFFont, fontSize As Single, textColor As RGBColor)
            Me.New(font, fontSize, textColor, TextAlignment.Left, System.Drawing.ContentAlignment.MiddleLeft, True, PDFColor.Transparent, Nothing, False)
        End Sub

        ''' <summary>
        ''' alignment places text horizontally, backColor fills the cell, border frames it;
        ''' verticalAlignment, wordWrap and doubleCorners are not used.
        ''' </summary>
        Public Sub New(font As PDFFont, fontSize As Single, textColor As RGBColor, alignment As TextAlignment,
                       verticalAlignment As System.Drawing.ContentAlignment, wordWrap As Boolean, backColor As RGBColor,
                       border As Border, doubleCorners As Boolean)
            Me.Font = font
            Me.FontSize = fontSize
            Me.TextColor = textColor
            Me.Alignment = alignment
            Me.BackColor = backColor
            Me.Border = border
        End Sub

        Public ReadOnly Property Font As PDFFont
        Public ReadOnly Property FontSize As Single
    End Class

    ''' <summary>
    ''' A table: column widths, rows, padding inside cells. Rows grow to fit their cells when
    ''' measured (MeasureHeight, Height, drawing); a table is never split across pages.
    ''' </summary>
    Public NotInheritable Class Table
        Friend ReadOnly Style As TableStyle

        Public Sub New(style As TableStyle)
            Me.Style = style
        End Sub

        ''' <summary>Column widths in points, left to right.</summary>
        Public ReadOnly Property Columns As New List(Of Single)
        Public ReadOnly Property Rows As New List(Of Row)
        ''' <summary>Space between a cell's edge and its content, in points.</summary>
        Public Property CellPadding As Single

        ''' <summary>The table style's border.</summary>
        Public ReadOnly Property Border As Border
            Get
                Return Style.Border
            End Get
        End Property

        ''' <summary>The sum of the row heights, after measuring.</summary>
        Public ReadOnly Property Height As Single
            Get
                MeasureHeight()
                Return Rows.Sum(Function(row) row.Height)
            End Get
        End Property

        ''' <summary>Places every row's cells in the columns and raises the row's Height to what they need.</summary>
        Public Sub MeasureHeight()
            For Each row As Row In Rows
                Dim column As Integer = 0
                Dim left As Single = 0
                For Each cell As Cell In row.Cells.Items
                    cell.Left = left
                    cell.Width = Columns.Skip(column).Take(cell.ColSpan).Sum()
                    row.Height = Math.Max(row.Height, cell.NeededHeight())
                    left += cell.Width
                    column += cell.ColSpan
                Next
            Next
        End Sub

        Friend Sub Render(ctx As RenderContext, x As Single, y As Single)
            MeasureHeight()
            For Each row As Row In Rows
                For Each cell As Cell In row.Cells.Items
                    cell.Render(ctx, x + cell.Left, y, row.Height)
                Next
                y += row.Height
            Next
        End Sub
    End Class

    ''' <summary>A table row; its cells use the row's style, else the table's.</summary>
    Public NotInheritable Class Row
        Friend ReadOnly Table As Table
        Friend ReadOnly Style As TableStyle

        ''' <summary>A row of table in the table's style (it still has to be added to table.Rows).</summary>
        Public Sub New(table As Table)
            Me.New(table, Nothing)
        End Sub

        ''' <summary>A row of table in style (it still has to be added to table.Rows).</summary>
        Public Sub New(table As Table, style As TableStyle)
            Me.Table = table
            Me.Style = If(style, table.Style)
            Cells = New CellCollection(Me)
        End Sub

        ''' <summary>Height in points; measuring only raises it.</summary>
        Public Property Height As Single
        ''' <summary>Not used: the stand-in never splits a row across pages.</summary>
        Public Property KeepTogether As Boolean
        Public ReadOnly Property Cells As CellCollection

        ''' <summary>Font size of the row's style.</summary>
        Public ReadOnly Property FontSize As Single
            Get
                Return Style.FontSize
            End Get
        End Property
    End Class

    ''' <summary>The cells of a row, left to right; every Add appends a cell and returns it.</summary>
    Public NotInheritable Class CellCollection
        Private ReadOnly _row As Row
        Friend ReadOnly Items As New List(Of Cell)

        Friend Sub New(row As Row)
            _row = row
        End Sub

        Private Function Append(cell As Cell) As Cell
            Items.Add(cell)
            Return cell
        End Function

        ''' <summary>A text cell one column wide.</summary>
        Public Function Add(text As String) As Cell
            Return Append(New Cell(_row, _row.Style) With {.Text = text})
        End Function

        ''' <summary>A text cell spanning colSpan columns, in style.</summary>
        Public Function Add(text As String, colSpan As Integer, style As TableStyle) As Cell
            Return Append(New Cell(_row, style) With {.Text = text, .ColSpan = colSpan})
        End Function

        ''' <summary>A text field named name holding value: multi-line when lines &gt; 1, narrowed to width points when width &gt; 0.</summary>
        Public Function AddFlatText(name As String, value As String, Optional lines As Integer = 1, Optional width As Integer = 0) As Cell
            Return Append(New Cell(_row, _row.Style) With {.Kind = CellKind.TextField, .Name = name, .Value = value, .LineCount = lines, .FieldWidth = width})
        End Function

        ''' <summary>A one-line text field (the stand-in does not restrict it to numbers).</summary>
        Public Function AddFlatTextNumaric(name As String, value As String, width As Integer) As Cell
            Return AddFlatText(name, value, 1, width)
        End Function

        ''' <summary>A one-line text field for a date (plain text).</summary>
        Public Function AddDateField(name As String, value As String, width As Integer) As Cell
            Return AddFlatText(name, value, 1, width)
        End Function

        ''' <summary>
        ''' One entry per answer, top to bottom: entry i gets a check box named by its key when
        ''' showCheckBox(i) is True, else only its text. name is not written.
        ''' </summary>
        Public Function AddMultiChoice(name As String, answers As Dictionary(Of String, MultipleChoiceAnswer), showCheckBox As List(Of Boolean)) As Cell
            Return Append(New Cell(_row, _row.Style) With {.Kind = CellKind.CheckBoxes, .Name = name, .Answers = answers, .ShowCheckBox = showCheckBox})
        End Function

        ''' <summary>
        ''' A radio group named name: a button for each entry whose showCheckBox flag is True (all
        ''' when showCheckBox is Nothing), its on state named by the entry's key; the first checked
        ''' entry is selected.
        ''' </summary>
        Public Function AddSingleChoice(name As String, answers As Dictionary(Of String, MultipleChoiceAnswer), showCheckBox As List(Of Boolean)) As Cell
            Return Append(New Cell(_row, _row.Style) With {.Kind = CellKind.RadioGroup, .Name = name, .Answers = answers, .ShowCheckBox = showCheckBox})
        End Function

        ''' <summary>A radio group named name with a button for every entry.</summary>
        Public Function AddYesNo(name As String, answers As Dictionary(Of String, MultipleChoiceAnswer)) As Cell
            Return AddSingleChoice(name, answers, Nothing)
        End Function
    End Class

    Friend Enum CellKind
        Text
        TextField
        CheckBoxes
        RadioGroup
    End Enum

    ''' <summary>A table cell: text or form fields.</summary>
    Public NotInheritable Class Cell
        Private Const BoxSize As Single = 9
        Private Const EntryHeight As Single = 15
        Private Const ContinuationHeight As Single = 12
        Private ReadOnly _row As Row
        Private ReadOnly _style As TableStyle
        Friend Kind As CellKind
        Friend Text As String
        Friend Name As String
        Friend Value As String
        Friend ColSpan As Integer = 1
        Friend LineCount As Integer
        Friend FieldWidth As Integer
        Friend Answers As Dictionary(Of String, MultipleChoiceAnswer)
        Friend ShowCheckBox As List(Of Boolean)
        ''' <summary>Set by Table.MeasureHeight: distance from the table's left edge, and width.</summary>
        Friend Left As Single
        Friend Width As Single

        Friend Sub New(row As Row, style As TableStyle)
            _row = row
            _style = style
        End Sub

        ''' <summary>Frame of this cell; Nothing uses the style's border.</summary>
        Public Property Border As Border
        ''' <summary>Background of this cell; Nothing uses the style's background.</summary>
        Public Property BackColor As RGBColor

        ''' <summary>Font size of the cell's style.</summary>
        Public ReadOnly Property FontSize As Single
            Get
                Return _style.FontSize
            End Get
        End Property

        Private ReadOnly Property Padding As Single
            Get
                Return _row.Table.CellPadding
            End Get
        End Property

        Private ReadOnly Property LineHeight As Single
            Get
                Return _style.FontSize * 1.15F
            End Get
        End Property

        ''' <summary>The choice entries' keys, each with whether it gets a box or button.</summary>
        Private Iterator Function Entries() As IEnumerable(Of KeyValuePair(Of String, Boolean))
            Dim i As Integer = 0
            For Each key As String In Answers.Keys
                Yield New KeyValuePair(Of String, Boolean)(key, ShowCheckBox Is Nothing OrElse ShowCheckBox(i))
                i += 1
            Next
        End Function

        ''' <summary>The text split at line feeds and wrapped at spaces to the cell's inner width.</summary>
        Private Function Lines() As List(Of String)
            Dim result As New List(Of String)
            For Each paragraph As String In If(Text, "").Replace(vbCr, "").Split(CChar(vbLf))
                Dim line As String = ""
                For Each word As String In paragraph.Split(" "c)
                    If line <> "" AndAlso _style.Font.GetTextWidth(line & " " & word, _style.FontSize) > Width - 2 * Padding Then
                        result.Add(line)
                        line = word
                    Else
                        line = If(line = "", word, line & " " & word)
                    End If
                Next
                result.Add(line)
            Next
            Return result
        End Function

        Friend Function NeededHeight() As Single
            Select Case Kind
                Case CellKind.Text
                    Return Lines().Count * LineHeight + 2 * Padding
                Case CellKind.TextField
                    Return Math.Max(1, LineCount) * LineHeight + 4 + 2 * Padding
                Case Else
                    Return Entries().Sum(Function(entry) If(entry.Value, EntryHeight, ContinuationHeight)) + 4
            End Select
        End Function

        Friend Sub Render(ctx As RenderContext, x As Single, top As Single, height As Single)
            ctx.FillRect(If(BackColor, _style.BackColor), x, top, Width, height)
            Select Case Kind
                Case CellKind.Text
                    Dim wrapped As List(Of String) = Lines()
                    Dim baseline As Single = top + (height - wrapped.Count * LineHeight) / 2 + _style.FontSize * 0.86F
                    For Each line As String In wrapped
                        Dim free As Single = Width - _style.Font.GetTextWidth(line, _style.FontSize)
                        Dim indent As Single = If(_style.Alignment = TextAlignment.Left, Padding, If(_style.Alignment = TextAlignment.Center, free / 2, free - Padding))
                        ctx.Text(_style.Font, _style.FontSize, _style.TextColor, x + indent, baseline, line)
                        baseline += LineHeight
                    Next
                Case CellKind.TextField
                    Dim boxWidth As Single = If(FieldWidth > 0, Math.Min(FieldWidth, Width - 2 * Padding), Width - 2 * Padding)
                    ctx.Field("<< /Type /Annot /Subtype /Widget /FT /Tx /T " & PdfText.TextString(Name) & " /V " & PdfText.TextString(Value) &
                              " /Rect " & ctx.Rect(x + Padding, top + Padding, boxWidth, height - 2 * Padding) & " /F 4 /DA (/Helv " & PdfText.Num(_style.FontSize) & " Tf 0 g)" &
                              If(LineCount > 1, " /Ff 4096", "") & " >>")
                Case Else
                    RenderChoices(ctx, x, top)
            End Select
            ctx.StrokeRect(If(Border, _style.Border), x, top, Width, height)
        End Sub

        ''' <summary>Check boxes named by their keys with /V /Yes or /Off, or a radio group whose /V is the selected key.</summary>
        Private Sub RenderChoices(ctx As RenderContext, x As Single, top As Single)
            Dim group As Integer = If(Kind = CellKind.RadioGroup, ctx.Output.Allocate(), 0)
            Dim kids As New StringBuilder()
            Dim selected As String = "Off"
            For Each entry As KeyValuePair(Of String, Boolean) In Entries()
                Dim answer As MultipleChoiceAnswer = Answers(entry.Key)
                Dim slot As Single = If(entry.Value, EntryHeight, ContinuationHeight)
                Dim rect As String = ctx.Rect(x + Padding, top + 2 + (slot - BoxSize) / 2, BoxSize, BoxSize)
                If entry.Value AndAlso group = 0 Then
                    Dim state As String = If(answer.IsChecked, "/Yes", "/Off")
                    ctx.Field("<< /Type /Annot /Subtype /Widget /FT /Btn /T " & PdfText.TextString(entry.Key) & " /V " & state & " /AS " & state & " /Rect " & rect & " /F 4" & ctx.BoxAppearance("Yes", "4") & " >>")
                ElseIf entry.Value Then
                    If answer.IsChecked AndAlso selected = "Off" Then selected = entry.Key
                    kids.Append(" " & ctx.Annotate("<< /Type /Annot /Subtype /Widget /Parent " & group & " 0 R /AS " & PdfText.Name(If(selected = entry.Key, entry.Key, "Off")) &
                                                   " /Rect " & rect & " /F 4" & ctx.BoxAppearance(entry.Key, "l") & " >>") & " 0 R")
                End If
                ctx.Text(_style.Font, _style.FontSize, _style.TextColor, x + Padding + BoxSize + 4, top + 2 + slot / 2 + _style.FontSize * 0.35F, answer.Answer)
                top += slot
            Next
            If group <> 0 Then
                ctx.Output.SetObject(group, "<< /FT /Btn /Ff 49152 /T " & PdfText.TextString(Name) & " /V " & PdfText.Name(selected) & " /Kids [" & kids.ToString() & " ] >>")
                ctx.Fields.Append(" " & group & " 0 R")
            End If
        End Sub
    End Class

End Namespace

Namespace dbAutoTrack.PDFEditor.Graphics.Elements.Table

    ''' <summary>An entry of a choice cell: its text and whether its box or button starts checked.</summary>
    Public NotInheritable Class MultipleChoiceAnswer
        Friend ReadOnly IsChecked As Boolean

        Public Sub New(answer As String, isChecked As Boolean)
            Me.Answer = answer
            Me.IsChecked = isChecked
        End Sub

        Public ReadOnly Property Answer As String
    End Class

End Namespace
