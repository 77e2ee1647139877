' Plain stand-in for the dbAutoTrack PDF library: reads back the objects of a PDF that
' Document.Generate (or SavePDF) wrote, and writes them out again.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports dbAutoTrack.PDFWriter.Element
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter

    ''' <summary>
    ''' The indirect objects "n 0 obj &lt;&lt; ... &gt;&gt; [stream ... endstream] endobj" of a PDF, in
    ''' file order. Only files this stand-in wrote are read, with the updates that a viewer appends
    ''' when it saves a filled form: classic cross-reference tables, dictionaries whose streams are
    ''' uncompressed.
    ''' </summary>
    Public NotInheritable Class PDFEditor
        Private Shared ReadOnly ObjectHeader As New Regex("([0-9]+) [0-9]+ obj\s*")
        Private _objects As New List(Of PdfObject)
        ''' <summary>The trailer's /Root and /Info.</summary>
        Private _trailer As String

        ''' <summary>Stored only: SavePDF writes every stream as it was read.</summary>
        Public Property Compress As Boolean

        ''' <summary>Reads the PDF file at path.</summary>
        Public Sub ReadPdf(path As String)
            Load(File.ReadAllBytes(path))
        End Sub

        ''' <summary>Reads a PDF from the stream's current position to its end; the stream stays open.</summary>
        Public Sub ReadPdf(stream As Stream)
            Using buffer As New MemoryStream()
                stream.CopyTo(buffer)
                Load(buffer.ToArray())
            End Using
        End Sub

        ''' <summary>The newest version of each object read, in the order they first appear; a new list on every call.</summary>
        Public Function GetPdfObjects() As List(Of PdfObject)
            Return New List(Of PdfObject)(_objects)
        End Function

        ''' <summary>Writes the objects read as a PDF to stream, which stays open.</summary>
        Public Sub SavePDF(stream As Stream)
            Dim output As New PdfOutput()
            For Each obj As PdfObject In _objects
                output.SetObject(obj.Number, DictionaryText(obj.Entries), obj.StreamData)
            Next
            output.WriteTo(stream, _trailer)
        End Sub

        Private Shared Function DictionaryText(entries As List(Of KeyValuePair(Of String, String))) As String
            Dim sb As New StringBuilder("<<")
            For Each entry As KeyValuePair(Of String, String) In entries
                sb.Append(" /").Append(entry.Key).Append(" "c).Append(entry.Value)
            Next
            Return sb.Append(" >>").ToString()
        End Function

        Private Sub Load(data As Byte())
            Dim text As String = PdfText.Latin1String(data)
            _objects = New List(Of PdfObject)
            Dim m As Match = ObjectHeader.Match(text)
            While m.Success
                Dim obj As New PdfObject(Integer.Parse(m.Groups(1).Value))
                Dim pos As Integer = ReadDictionary(text, m.Index + m.Length, obj.Entries)
                pos = SkipWhite(text, pos)
                If String.CompareOrdinal(text, pos, "stream", 0, 6) = 0 Then
                    pos += If(text(pos + 6) = ControlChars.Cr, 8, 7) ' "stream" and its end of line
                    Dim length As Integer
                    If Not Integer.TryParse(obj.GetDictionaryItem("Length").RawData, length) Then
                        ' An indirect length ("n 0 R"): the data ends at the end of line before "endstream".
                        length = text.IndexOf("endstream", pos, StringComparison.Ordinal) - pos
                        If text(pos + length - 1) = ControlChars.Lf Then length -= 1
                        If text(pos + length - 1) = ControlChars.Cr Then length -= 1
                    End If
                    obj.StreamData = New Byte(length - 1) {}
                    Array.Copy(data, pos, obj.StreamData, 0, length)
                    pos += length
                End If
                ' An object written again by an appended update replaces its earlier version.
                Dim earlier As Integer = _objects.FindIndex(Function(o) o.Number = obj.Number)
                If earlier < 0 Then _objects.Add(obj) Else _objects(earlier) = obj
                m = ObjectHeader.Match(text, pos)
            End While
            Dim trailer As New List(Of KeyValuePair(Of String, String))
            ReadDictionary(text, text.LastIndexOf("trailer", StringComparison.Ordinal) + 7, trailer)
            _trailer = DictionaryText(trailer.FindAll(Function(e) e.Key = "Root" OrElse e.Key = "Info"))
        End Sub

        ''' <summary>
        ''' Adds the entries of the dictionary at pos to entries (keys without their slash, values
        ''' as written) and returns the position after it; a value that is no dictionary adds none.
        ''' </summary>
        Private Shared Function ReadDictionary(text As String, pos As Integer, entries As List(Of KeyValuePair(Of String, String))) As Integer
            pos = SkipWhite(text, pos)
            If String.CompareOrdinal(text, pos, "<<", 0, 2) <> 0 Then Return ValueEnd(text, pos)
            pos = SkipWhite(text, pos + 2)
            While text(pos) <> ">"c
                Dim keyEnd As Integer = ValueEnd(text, pos)
                Dim key As String = text.Substring(pos + 1, keyEnd - pos - 1)
                ' A value is one token, or several up to the next key (a reference "n g R").
                Dim valueStart As Integer = SkipWhite(text, keyEnd)
                Dim valueStop As Integer = ValueEnd(text, valueStart)
                pos = SkipWhite(text, valueStop)
                While text(pos) <> "/"c AndAlso text(pos) <> ">"c
                    valueStop = ValueEnd(text, pos)
                    pos = SkipWhite(text, valueStop)
                End While
                entries.Add(New KeyValuePair(Of String, String)(key, text.Substring(valueStart, valueStop - valueStart)))
            End While
            Return pos + 2
        End Function

        ''' <summary>The position after the token or value (string, dictionary, array) starting at pos.</summary>
        Private Shared Function ValueEnd(text As String, pos As Integer) As Integer
            Select Case text(pos)
                Case "("c
                    pos += 1
                    While text(pos) <> ")"c
                        If text(pos) = "\"c Then pos += 1
                        pos += 1
                    End While
                    Return pos + 1
                Case "<"c, "["c
                    If text(pos) = "<"c AndAlso text(pos + 1) <> "<"c Then Return text.IndexOf(">"c, pos) + 1
                    Dim close As String = If(text(pos) = "["c, "]", ">>")
                    pos = SkipWhite(text, pos + If(text(pos) = "["c, 1, 2))
                    While String.CompareOrdinal(text, pos, close, 0, close.Length) <> 0
                        pos = SkipWhite(text, ValueEnd(text, pos))
                    End While
                    Return pos + close.Length
                Case Else
                    pos += 1
                    While pos < text.Length AndAlso Not Char.IsWhiteSpace(text(pos)) AndAlso "()<>[]/".IndexOf(text(pos)) < 0
                        pos += 1
                    End While
                    Return pos
            End Select
        End Function

        Private Shared Function SkipWhite(text As String, pos As Integer) As Integer
            While pos < text.Length AndAlso Char.IsWhiteSpace(text(pos))
                pos += 1
            End While
            Return pos
        End Function

    End Class

    ''' <summary>Stream access for objects read by PDFEditor.</summary>
    Public NotInheritable Class PDFReader_gm

        Private Sub New()
        End Sub

        ''' <summary>The stream data of pObject (the stand-in's streams are never encoded, so pDecode changes nothing); Nothing when it has no stream.</summary>
        Public Shared Function ReadDecodeStream_gm(pObject As PdfObject, pDecode As Boolean) As Byte()
            Return pObject.StreamData
        End Function

    End Class

End Namespace

Namespace dbAutoTrack.PDFWriter.Element

    ''' <summary>An indirect object read by PDFEditor.ReadPdf: its dictionary entries and stream bytes.</summary>
    Public NotInheritable Class PdfObject
        Friend ReadOnly Number As Integer
        ''' <summary>Keys without their slash, values as written in the file.</summary>
        Friend ReadOnly Entries As New List(Of KeyValuePair(Of String, String))
        ''' <summary>Nothing for objects without a stream.</summary>
        Friend StreamData As Byte()

        Friend Sub New(number As Integer)
            Me.Number = number
        End Sub

        ''' <summary>The entry key (the name without its slash, e.g. "Type"), or Nothing.</summary>
        Public Function GetDictionaryItem(key As String) As PdfDictionaryItem
            For Each entry As KeyValuePair(Of String, String) In Entries
                If entry.Key = key Then Return New PdfDictionaryItem(entry.Value)
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>One dictionary entry's value.</summary>
    Public NotInheritable Class PdfDictionaryItem
        Private ReadOnly _text As String

        Friend Sub New(text As String)
            _text = text
        End Sub

        ''' <summary>
        ''' The value as text: a name without its slash ("/EmbeddedFile" gives "EmbeddedFile"), a
        ''' string decoded, anything else as written (a reference as "n 0 R").
        ''' </summary>
        Public ReadOnly Property RawData As String
            Get
                Return PdfText.DecodeValue(_text)
            End Get
        End Property
    End Class

End Namespace
