' Plain stand-in for the dbAutoTrack PDF library: tables of rows and cells, drawn with
' PageGraphics.DrawTable. Cells hold text or form fields.
Imports dbAutoTrack.StandIn
Imports MultipleChoiceAnswer = dbAutoTrack.PDFEditor.Graphics.Elements.Table.MultipleChoiceAnswer

Namespace dbAutoTrack.PDFWriter.Graphics

    ''' <summary>
    ''' A table: column widths, rows, padding inside cells. Row heights grow to fit their cells
    ''' when measured (MeasureHeight, Height, drawing); pages are never split.
    ''' </summary>
    Public NotInheritable Class Table
        Friend ReadOnly Style As TableStyle
        Private ReadOnly _columns As New List(Of Single)
        Private ReadOnly _rows As New List(Of Row)

        Public Sub New(style As TableStyle)
            If style Is Nothing Then Throw New ArgumentNullException(NameOf(style))
            Me.Style = style
        End Sub

        ''' <summary>Column widths in points, left to right.</summary>
        Public ReadOnly Property Columns As List(Of Single)
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property Rows As List(Of Row)
            Get
                Return _rows
            End Get
        End Property

        ''' <summary>Space between a cell's edge and its content, in points (default 0).</summary>
        Public Property CellPadding As Single = 0

        ''' <summary>The table style's border (Nothing when the style has none).</summary>
        Public ReadOnly Property Border As Border
            Get
                Return Style.Border
            End Get
        End Property

        ''' <summary>The sum of the row heights, after measuring.</summary>
        Public ReadOnly Property Height As Single
            Get
                MeasureHeight()
                Dim total As Single = 0
                For Each row As Row In _rows
                    total += row.Height
                Next
                Return total
            End Get
        End Property

        ''' <summary>Raises every row's Height to what its cells need (it never shrinks a row).</summary>
        Public Sub MeasureHeight()
            For Each row As Row In _rows
                Dim column As Integer = 0
                Dim needed As Single = 0
                For Each cell As Cell In row.Cells.Items
                    needed = Math.Max(needed, cell.NeededHeight(ColumnWidth(column, cell.ColSpan)))
                    column += cell.ColSpan
                Next
                If needed > row.Height Then row.Height = needed
            Next
        End Sub

        ''' <summary>Width of span columns starting at first (missing columns count 0).</summary>
        Friend Function ColumnWidth(first As Integer, span As Integer) As Single
            Dim total As Single = 0
            For i As Integer = first To first + span - 1
                If i >= 0 AndAlso i < _columns.Count Then total += _columns(i)
            Next
            Return total
        End Function

        Friend Sub Render(ctx As RenderContext, x As Single, y As Single)
            MeasureHeight()
            Dim top As Double = y
            For Each row As Row In _rows
                Dim left As Double = x
                Dim column As Integer = 0
                For Each cell As Cell In row.Cells.Items
                    Dim width As Single = ColumnWidth(column, cell.ColSpan)
                    cell.Render(ctx, left, top, width, row.Height)
                    left += width
                    column += cell.ColSpan
                Next
                top += row.Height
            Next
        End Sub
    End Class

    ''' <summary>A table row; its cells use the row's style, else the table's.</summary>
    Public NotInheritable Class Row
        Friend ReadOnly OwnerTable As Table
        Friend ReadOnly Style As TableStyle
        Private ReadOnly _cells As CellCollection

        ''' <summary>A row of table in the table's style (it still has to be added to table.Rows).</summary>
        Public Sub New(table As Table)
            Me.New(table, Nothing)
        End Sub

        ''' <summary>A row of table in style (it still has to be added to table.Rows).</summary>
        Public Sub New(table As Table, style As TableStyle)
            If table Is Nothing Then Throw New ArgumentNullException(NameOf(table))
            OwnerTable = table
            Me.Style = style
            _cells = New CellCollection(Me)
        End Sub

        ''' <summary>Height in points; 0 until set or measured. Measuring only raises it.</summary>
        Public Property Height As Single

        ''' <summary>Accepted for compatibility: the stand-in never splits a row (or a table) across pages.</summary>
        Public Property KeepTogether As Boolean

        Public ReadOnly Property Cells As CellCollection
            Get
                Return _cells
            End Get
        End Property

        ''' <summary>Font size of the row's style.</summary>
        Public ReadOnly Property FontSize As Single
            Get
                Return EffectiveStyle.FontSize
            End Get
        End Property

        Friend ReadOnly Property EffectiveStyle As TableStyle
            Get
                Return If(Style, OwnerTable.Style)
            End Get
        End Property
    End Class

    ''' <summary>The cells of a row, left to right; every Add appends one cell.</summary>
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
            Return Append(New Cell(_row, CellKind.Text, text, 1, Nothing))
        End Function

        ''' <summary>A text cell spanning colSpan columns, in style.</summary>
        Public Function Add(text As String, colSpan As Integer, style As TableStyle) As Cell
            Return Append(New Cell(_row, CellKind.Text, text, Math.Max(1, colSpan), style))
        End Function

        ''' <summary>
        ''' A text field named name holding value. lines &gt; 1 makes it multi-line; width &gt; 0
        ''' narrows it to width points (it never exceeds the cell).
        ''' </summary>
        Public Function AddFlatText(name As String, value As String, Optional lines As Integer = 1, Optional width As Integer = 0) As Cell
            Return Append(New Cell(_row, CellKind.TextField, Nothing, 1, Nothing) With {
                .FieldName = name, .FieldValue = value, .FieldLines = lines, .FieldWidth = width})
        End Function

        ''' <summary>A one-line text field that accepts only numeric keystrokes (in viewers running JavaScript).</summary>
        Public Function AddFlatTextNumaric(name As String, value As String, width As Integer) As Cell
            Return Append(New Cell(_row, CellKind.NumericField, Nothing, 1, Nothing) With {
                .FieldName = name, .FieldValue = value, .FieldLines = 1, .FieldWidth = width})
        End Function

        ''' <summary>A one-line text field for a date (plain text; no date format is imposed).</summary>
        Public Function AddDateField(name As String, value As String, width As Integer) As Cell
            Return Append(New Cell(_row, CellKind.DateField, Nothing, 1, Nothing) With {
                .FieldName = name, .FieldValue = value, .FieldLines = 1, .FieldWidth = width})
        End Function

        ''' <summary>
        ''' One entry per answer, top to bottom. Entry i gets a check box named by its key when
        ''' showCheckBox(i) is True (missing flags count as True), else only its text. name is
        ''' the question's name and is not written (the boxes are separate fields).
        ''' </summary>
        Public Function AddMultiChoice(name As String, answers As Dictionary(Of String, MultipleChoiceAnswer), showCheckBox As List(Of Boolean)) As Cell
            Return Append(New Cell(_row, CellKind.MultiChoice, Nothing, 1, Nothing) With {
                .FieldName = name, .Answers = answers, .ShowCheckBox = showCheckBox})
        End Function

        ''' <summary>
        ''' A radio group named name: one button per entry whose showCheckBox flag is True, its
        ''' on state named by the entry's key; the first checked entry is selected.
        ''' </summary>
        Public Function AddSingleChoice(name As String, answers As Dictionary(Of String, MultipleChoiceAnswer), showCheckBox As List(Of Boolean)) As Cell
            Return Append(New Cell(_row, CellKind.SingleChoice, Nothing, 1, Nothing) With {
                .FieldName = name, .Answers = answers, .ShowCheckBox = showCheckBox})
        End Function

        ''' <summary>A radio group named name with a button for every entry (as AddSingleChoice).</summary>
        Public Function AddYesNo(name As String, answers As Dictionary(Of String, MultipleChoiceAnswer)) As Cell
            Return Append(New Cell(_row, CellKind.YesNo, Nothing, 1, Nothing) With {
                .FieldName = name, .Answers = answers})
        End Function
    End Class

    ''' <summary>A table cell: text or a form field.</summary>
    Public NotInheritable Class Cell
        Private Const BoxSize As Double = 9
        Private Const EntryHeight As Double = 15
        Private Const ContinuationHeight As Double = 12

        Friend ReadOnly OwnerRow As Row
        Friend ReadOnly Kind As CellKind
        Friend ReadOnly Text As String
        Friend ReadOnly ColSpan As Integer
        Friend ReadOnly Style As TableStyle
        Friend FieldName As String
        Friend FieldValue As String
        Friend FieldLines As Integer
        Friend FieldWidth As Integer
        Friend Answers As Dictionary(Of String, MultipleChoiceAnswer)
        Friend ShowCheckBox As List(Of Boolean)

        Friend Sub New(row As Row, kind As CellKind, text As String, colSpan As Integer, style As TableStyle)
            OwnerRow = row
            Me.Kind = kind
            Me.Text = text
            Me.ColSpan = colSpan
            Me.Style = style
        End Sub

        ''' <summary>Frame of this cell; Nothing uses the style's border.</summary>
        Public Property Border As Border

        ''' <summary>Background of this cell; Nothing uses the style's background.</summary>
        Public Property BackColor As RGBColor

        ''' <summary>Font size of the cell's style.</summary>
        Public ReadOnly Property FontSize As Single
            Get
                Return EffectiveStyle.FontSize
            End Get
        End Property

        Friend ReadOnly Property EffectiveStyle As TableStyle
            Get
                Return If(Style, OwnerRow.EffectiveStyle)
            End Get
        End Property

        Private ReadOnly Property Padding As Single
            Get
                Return OwnerRow.OwnerTable.CellPadding
            End Get
        End Property

        ''' <summary>Entries of a choice cell with their check box flag, in order.</summary>
        Private Function Entries() As List(Of KeyValuePair(Of String, Boolean))
            Dim result As New List(Of KeyValuePair(Of String, Boolean))
            If Answers Is Nothing Then Return result
            Dim i As Integer = 0
            For Each key As String In Answers.Keys
                Dim show As Boolean = Kind = CellKind.YesNo OrElse ShowCheckBox Is Nothing OrElse i >= ShowCheckBox.Count OrElse ShowCheckBox(i)
                result.Add(New KeyValuePair(Of String, Boolean)(key, show))
                i += 1
            Next
            Return result
        End Function

        Private ReadOnly Property ChoiceInset As Double
            Get
                Return Math.Min(Padding, 2)
            End Get
        End Property

        Friend Function NeededHeight(width As Single) As Single
            Dim style As TableStyle = EffectiveStyle
            Dim lineHeight As Double = TextLayout.LineHeight(style.FontSize)
            Select Case Kind
                Case CellKind.Text
                    Dim lines As Integer = TextLayout.Lines(Text, style.Font, style.FontSize, width - 2 * Padding, style.WordWrap).Count
                    Return CSng(Math.Max(1, lines) * lineHeight + 2 * Padding)
                Case CellKind.TextField, CellKind.NumericField, CellKind.DateField
                    Return CSng(Math.Max(1, FieldLines) * lineHeight + 4 + 2 * Padding)
                Case Else
                    Dim total As Double = 2 * ChoiceInset
                    For Each entry As KeyValuePair(Of String, Boolean) In Entries()
                        total += If(entry.Value, EntryHeight, ContinuationHeight)
                    Next
                    Return CSng(total)
            End Select
        End Function

        Friend Sub Render(ctx As RenderContext, x As Double, top As Double, width As Double, height As Double)
            Dim style As TableStyle = EffectiveStyle
            ctx.FillRect(If(BackColor, style.BackColor), x, top, width, height)
            Select Case Kind
                Case CellKind.Text
                    RenderText(ctx, style, x, top, width, height)
                Case CellKind.TextField, CellKind.NumericField, CellKind.DateField
                    Dim inner As Double = Math.Max(0, width - 2 * Padding)
                    Dim fieldWidth As Double = If(FieldWidth > 0, Math.Min(FieldWidth, inner), inner)
                    FieldWriter.TextField(ctx, FieldName, FieldValue, x + Padding, top + Padding, fieldWidth, Math.Max(0, height - 2 * Padding),
                                          style.FontSize, Kind = CellKind.TextField AndAlso FieldLines > 1, Kind = CellKind.NumericField)
                Case Else
                    RenderChoices(ctx, style, x, top)
            End Select
            ctx.StrokeRect(If(Border, style.Border), x, top, width, height)
        End Sub

        Private Sub RenderText(ctx As RenderContext, style As TableStyle, x As Double, top As Double, width As Double, height As Double)
            Dim lines As List(Of String) = TextLayout.Lines(Text, style.Font, style.FontSize, width - 2 * Padding, style.WordWrap)
            Dim lineHeight As Double = TextLayout.LineHeight(style.FontSize)
            Dim block As Double = lines.Count * lineHeight
            Dim blockTop As Double
            Select Case style.VerticalAlignment
                Case System.Drawing.ContentAlignment.TopLeft, System.Drawing.ContentAlignment.TopCenter, System.Drawing.ContentAlignment.TopRight
                    blockTop = top + Padding
                Case System.Drawing.ContentAlignment.BottomLeft, System.Drawing.ContentAlignment.BottomCenter, System.Drawing.ContentAlignment.BottomRight
                    blockTop = top + height - Padding - block
                Case Else
                    blockTop = top + (height - block) / 2
            End Select
            For i As Integer = 0 To lines.Count - 1
                Dim lineWidth As Double = style.Font.GetTextWidth(lines(i), style.FontSize)
                Dim lineX As Double
                Select Case style.Alignment
                    Case TextAlignment.Center
                        lineX = x + (width - lineWidth) / 2
                    Case TextAlignment.Right
                        lineX = x + width - Padding - lineWidth
                    Case Else
                        lineX = x + Padding
                End Select
                ctx.Text(style.Font, style.FontSize, style.TextColor, lineX, blockTop + i * lineHeight + style.FontSize * 0.86, lines(i))
            Next
        End Sub

        Private Sub RenderChoices(ctx As RenderContext, style As TableStyle, x As Double, top As Double)
            Dim slotTop As Double = top + ChoiceInset
            Dim boxX As Double = x + Padding
            Dim labelX As Double = boxX + BoxSize + 4
            Dim buttons As New List(Of FieldWriter.RadioButton)
            Dim selected As String = Nothing
            For Each entry As KeyValuePair(Of String, Boolean) In Entries()
                Dim answer As MultipleChoiceAnswer = Answers(entry.Key)
                Dim slot As Double = If(entry.Value, EntryHeight, ContinuationHeight)
                If entry.Value Then
                    Dim boxTop As Double = slotTop + (slot - BoxSize) / 2
                    If Kind = CellKind.MultiChoice Then
                        FieldWriter.CheckBox(ctx, entry.Key, answer IsNot Nothing AndAlso answer.IsChecked, boxX, boxTop, BoxSize)
                    Else
                        buttons.Add(New FieldWriter.RadioButton With {.Export = entry.Key, .X = boxX, .Top = boxTop})
                        If selected Is Nothing AndAlso answer IsNot Nothing AndAlso answer.IsChecked Then selected = entry.Key
                    End If
                End If
                If answer IsNot Nothing Then
                    ctx.Text(style.Font, style.FontSize, style.TextColor, labelX, slotTop + slot / 2 + style.FontSize * 0.35, answer.Answer)
                End If
                slotTop += slot
            Next
            If buttons.Count > 0 Then FieldWriter.RadioGroup(ctx, FieldName, buttons, selected, BoxSize)
        End Sub
    End Class

End Namespace

Namespace dbAutoTrack.StandIn

    Friend Enum CellKind
        Text
        TextField
        NumericField
        DateField
        MultiChoice
        SingleChoice
        YesNo
    End Enum

End Namespace
