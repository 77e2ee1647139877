' Stand-in for Microsoft.Office.Interop.Excel (Excel automation), which can't be had here. There
' is no Excel behind it: cell values are kept in memory, Workbook.SaveAs writes them to a plain
' XML file (sheet name, row, column, value and its .NET type) and Workbooks.Open reads such a file
' back. A visible application shows its unsaved workbooks as such files in the temporary folder.
' Formatting members only store what they are given. Only the members velrifen calls are here.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlVAlign
        xlVAlignCenter = -4108
    End Enum

    Public Class Application
        Private ReadOnly _workbooks As New Workbooks

        ''' <summary>
        ''' There is no Excel window: while True, each workbook held that was never saved to a file
        ''' is shown to the user by writing it to the temporary folder, when this is set and again
        ''' whenever one of its sheets is selected.
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return _workbooks.Shown
            End Get
            Set(ByVal value As Boolean)
                _workbooks.Shown = value
                If value Then _workbooks.List.ForEach(Sub(wb) wb.Show())
            End Set
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property
    End Class

    Public Class Workbooks
        ''' <summary>The open workbooks.</summary>
        Friend ReadOnly List As New List(Of Workbook)
        ''' <summary>Whether the application is visible.</summary>
        Friend Shown As Boolean

        ''' <summary>A new workbook with one empty sheet, "Sheet1". The template is ignored.</summary>
        Public Function Add(ByVal Template As Object) As Workbook
            Dim wb As New Workbook(Me)
            wb.Sheets.Add()
            Return wb
        End Function

        ''' <summary>Reads a file written by Workbook.SaveAs.</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            Dim wb As New Workbook(Me) With {.Saved = True}
            For Each xs In XDocument.Load(Filename).Root.Elements("sheet")
                Dim ws As Worksheet = wb.Sheets.Add()
                ws.Name = xs.@name
                For Each xc In xs.Elements("cell")
                    Dim t As Type = Type.GetType(xc.@type)
                    ws.SetValue(CInt(xc.@row), CInt(xc.@col), Convert.ChangeType(xc.@value, t, CultureInfo.InvariantCulture))
                Next
            Next
            Return wb
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly _owner As Workbooks
        Private ReadOnly _sheets As New Sheets(Me)
        Private ReadOnly _properties As New Microsoft.Office.Core.DocumentProperties
        ''' <summary>Whether it was read from or written to a file of the user's.</summary>
        Friend Saved As Boolean
        ''' <summary>Where Show writes it, chosen on its first showing.</summary>
        Private _shownFile As String

        Friend Sub New(ByVal owner As Workbooks)
            _owner = owner
            owner.List.Add(Me)
        End Sub

        Public ReadOnly Property Sheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        ''' <summary>Title, Subject and so on; only kept in memory.</summary>
        Public ReadOnly Property BuiltinDocumentProperties As Object
            Get
                Return _properties
            End Get
        End Property

        ''' <summary>Writes every non-empty cell to Filename as XML, whatever its extension.</summary>
        Public Sub SaveAs(ByVal Filename As String)
            Write(Filename)
            Saved = True
        End Sub

        ''' <summary>While the application is visible and it was never saved, writes it to its file in the temporary folder.</summary>
        Friend Sub Show()
            If Not _owner.Shown OrElse Saved Then Return
            If _shownFile Is Nothing Then _shownFile = IO.Path.Combine(IO.Path.GetTempPath(), "Book-" & Guid.NewGuid().ToString("N") & ".xml")
            Write(_shownFile)
        End Sub

        Private Sub Write(ByVal Filename As String)
            Dim root As New XElement("workbook")
            For Each ws In _sheets.List
                Dim xs As New XElement("sheet", New XAttribute("name", If(ws.Name, "")))
                For Each kv In ws.Values
                    xs.Add(New XElement("cell",
                                        New XAttribute("row", kv.Key.Item1),
                                        New XAttribute("col", kv.Key.Item2),
                                        New XAttribute("type", kv.Value.GetType().FullName),
                                        New XAttribute("value", Convert.ToString(kv.Value, CultureInfo.InvariantCulture))))
                Next
                root.Add(xs)
            Next
            Call New XDocument(root).Save(Filename)
        End Sub

        ''' <summary>Drops it from the application's workbooks; there is no Excel window to close.</summary>
        Public Sub Close()
            _owner.List.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Friend ReadOnly List As New List(Of Worksheet)
        Private ReadOnly _owner As Workbook

        Friend Sub New(ByVal owner As Workbook)
            _owner = owner
        End Sub

        ''' <summary>The sheet at a 1-based position.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Worksheet
            Get
                Return List(Index - 1)
            End Get
        End Property

        ''' <summary>Adds an empty sheet at the end, named "SheetN".</summary>
        Public Function Add() As Worksheet
            Dim ws As New Worksheet With {.Owner = _owner}
            ws.Name = "Sheet" & (List.Count + 1)
            List.Add(ws)
            Return ws
        End Function
    End Class

    Public Class Worksheet
        Friend Const MaxRow As Integer = 1048576
        Friend Const MaxCol As Integer = 16384
        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Friend Owner As Workbook

        Public Property Name As String

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, "cells")
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, "columns")
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxCol, "rows")
            End Get
        End Property

        ''' <summary>From Cell1 to Cell2; each is an address such as "B3" or a Range.</summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim a As Range = ToCell(Cell1)
                Dim b As Range = If(Cell2 Is Nothing, a, ToCell(Cell2))
                Return New Range(Me, Math.Min(a.R1, b.R1), Math.Min(a.C1, b.C1), Math.Max(a.R2, b.R2), Math.Max(a.C2, b.C2), "cells")
            End Get
        End Property

        ''' <summary>From the first to the last row and column holding a value; A1 when empty.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                If Values.Count = 0 Then Return New Range(Me, 1, 1, 1, 1, "cells")
                Dim r1 = MaxRow, c1 = MaxCol, r2 = 1, c2 = 1
                For Each k In Values.Keys
                    r1 = Math.Min(r1, k.Item1) : r2 = Math.Max(r2, k.Item1)
                    c1 = Math.Min(c1, k.Item2) : c2 = Math.Max(c2, k.Item2)
                Next
                Return New Range(Me, r1, c1, r2, c2, "cells")
            End Get
        End Property

        ''' <summary>Brings it to the front: its workbook is shown again, as it stands now.</summary>
        Public Sub [Select]()
            Owner.Show()
        End Sub

        Friend Function GetValue(ByVal row As Integer, ByVal col As Integer) As Object
            Dim v As Object = Nothing
            Values.TryGetValue(Tuple.Create(row, col), v)
            Return v
        End Function

        ''' <summary>Nothing or "" empties the cell. A leading apostrophe is dropped, as Excel takes it to mean text.</summary>
        Friend Sub SetValue(ByVal row As Integer, ByVal col As Integer, ByVal value As Object)
            If TypeOf value Is String AndAlso CStr(value).StartsWith("'") Then value = CStr(value).Substring(1)
            If value Is Nothing OrElse (TypeOf value Is String AndAlso CStr(value) = "") Then
                Values.Remove(Tuple.Create(row, col))
            Else
                Values(Tuple.Create(row, col)) = value
            End If
        End Sub

        Private Function ToCell(ByVal cell As Object) As Range
            If TypeOf cell Is Range Then Return DirectCast(cell, Range)
            Dim address As String = CStr(cell).Replace("$", "").ToUpperInvariant()
            Dim col = 0, i = 0
            While i < address.Length AndAlso Char.IsLetter(address(i))
                col = col * 26 + (AscW(address(i)) - AscW("A"c) + 1)
                i += 1
            End While
            Dim row = Integer.Parse(address.Substring(i), CultureInfo.InvariantCulture)
            Return New Range(Me, row, col, row, col, "cells")
        End Function
    End Class

    ''' <summary>
    ''' A block of cells of one sheet, from (R1, C1) to (R2, C2). Made by Cells, Columns or Rows,
    ''' which decides what a single index in Item means.
    ''' </summary>
    Public Class Range
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer
        Friend ReadOnly Kind As String
        Private _font As Font
        Private _interior As Interior

        Friend Sub New(ByVal sheet As Worksheet, ByVal r1 As Integer, ByVal c1 As Integer, ByVal r2 As Integer, ByVal c2 As Integer, ByVal kind As String)
            Me.Sheet = sheet
            Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
            Me.Kind = kind
        End Sub

        ''' <summary>
        ''' Item(row, column) is one cell, counted from this range's top left, from 1. A single
        ''' index is a whole column of Columns, a whole row of Rows, else the n-th cell row by row.
        ''' Assigning to it sets that cell's Value.
        ''' </summary>
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Dim n As Integer = CInt(RowIndex)
                If ColumnIndex IsNot Nothing Then
                    Dim r = R1 + n - 1, c = C1 + CInt(ColumnIndex) - 1
                    Return New Range(Sheet, r, c, r, c, "cells")
                ElseIf Kind = "columns" Then
                    Return New Range(Sheet, R1, C1 + n - 1, R2, C1 + n - 1, "columns")
                ElseIf Kind = "rows" Then
                    Return New Range(Sheet, R1 + n - 1, C1, R1 + n - 1, C2, "rows")
                Else
                    Dim width = C2 - C1 + 1
                    Dim r = R1 + (n - 1) \ width, c = C1 + (n - 1) Mod width
                    Return New Range(Sheet, r, c, r, c, "cells")
                End If
            End Get
            Set(ByVal value As Object)
                DirectCast(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        ''' <summary>The value of the top-left cell; Nothing when it is empty. Setting it sets that cell.</summary>
        Public Property Value As Object
            Get
                Return Sheet.GetValue(R1, C1)
            End Get
            Set(ByVal value As Object)
                Sheet.SetValue(R1, C1, value)
            End Set
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, R1, C1, R2, C2, "rows")
            End Get
        End Property

        ''' <summary>Rows of Rows, columns of Columns, else cells.</summary>
        Public ReadOnly Property Count As Integer
            Get
                If Kind = "rows" Then Return R2 - R1 + 1
                If Kind = "columns" Then Return C2 - C1 + 1
                Return (R2 - R1 + 1) * (C2 - C1 + 1)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                If _font Is Nothing Then _font = New Font
                Return _font
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                If _interior Is Nothing Then _interior = New Interior
                Return _interior
            End Get
        End Property

        ''' <summary>Formatting: only stored on this Range object.</summary>
        Public Property ColumnWidth As Double
        Public Property WrapText As Boolean
        Public Property Orientation As Integer
        Public Property HorizontalAlignment As Object
    End Class

    ''' <summary>Only stored.</summary>
    Public Class Font
        Public Property Bold As Boolean
        Public Property Italic As Boolean
        Public Property Size As Double
        Public Property Color As Integer
    End Class

    ''' <summary>Only stored.</summary>
    Public Class Interior
        Public Property Color As Integer
    End Class

End Namespace

Namespace Microsoft.Office.Core

    ''' <summary>Workbook.BuiltinDocumentProperties: a property by name, made on first use.</summary>
    Public Class DocumentProperties
        Private ReadOnly _items As New Dictionary(Of String, DocumentProperty)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal Index As Object) As DocumentProperty
            Get
                Dim key As String = CStr(Index)
                If Not _items.ContainsKey(key) Then _items(key) = New DocumentProperty
                Return _items(key)
            End Get
        End Property
    End Class

    Public Class DocumentProperty
        Public Property Value As Object
    End Class

End Namespace
