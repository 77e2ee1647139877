' Plain stand-in for the dbAutoTrack PDF library: reads a PDF file's indirect objects and
' writes them out again.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports dbAutoTrack.PDFWriter.Element
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter

    ''' <summary>
    ''' Holds the indirect objects of a PDF. ReadPdf scans the whole file for "n g obj ... endobj"
    ''' (with an optional stream), expands compressed object streams (/Type /ObjStm) and keeps,
    ''' for every object number, the version written last (incremental updates), at the place
    ''' of its first version; so objects keep the order of the file.
    ''' </summary>
    Public NotInheritable Class PDFEditor
        Private Shared ReadOnly ObjectOrTrailer As New Regex(
            "(?<![0-9])([0-9]{1,10})[\x00\t\n\f\r ]+([0-9]{1,5})[\x00\t\n\f\r ]+obj(?=[\x00\t\n\f\r ()<>\[\]{}/%]|$)|(?<![A-Za-z])trailer(?![A-Za-z])",
            RegexOptions.CultureInvariant)

        Private _objects As New List(Of PdfObject)
        Private ReadOnly _trailer As New PdfNode(PdfNodeKind.Dictionary)
        Private _version As String = "1.4"
        Private _loaded As Boolean

        ''' <summary>
        ''' Used by SavePDF: False writes /FlateDecode streams decoded (uncompressed), True
        ''' writes every stream as it was read.
        ''' </summary>
        Public Property Compress As Boolean

        ''' <summary>Reads the PDF file at path.</summary>
        Public Sub ReadPdf(path As String)
            Load(File.ReadAllBytes(path))
        End Sub

        ''' <summary>Reads a PDF from the stream's current position to its end; the stream stays open.</summary>
        Public Sub ReadPdf(stream As Stream)
            If stream Is Nothing Then Throw New ArgumentNullException(NameOf(stream))
            Using buffer As New MemoryStream()
                stream.CopyTo(buffer)
                Load(buffer.ToArray())
            End Using
        End Sub

        ''' <summary>The objects read, in file order (see the class remarks); a new list on every call.</summary>
        Public Function GetPdfObjects() As List(Of PdfObject)
            Return New List(Of PdfObject)(_objects)
        End Function

        ''' <summary>
        ''' Writes the objects read as a PDF with a fresh cross-reference table to stream, which
        ''' stays open. Object streams and cross-reference streams are not written: the objects
        ''' they held are written as plain objects.
        ''' </summary>
        Public Sub SavePDF(stream As Stream)
            If stream Is Nothing Then Throw New ArgumentNullException(NameOf(stream))
            If Not _loaded Then Throw New InvalidOperationException("No PDF has been read.")
            Dim output As New PdfOutput()
            For Each obj As PdfObject In _objects
                Dim type As PdfNode = obj.Value.GetValue("Type")
                If type IsNot Nothing AndAlso type.Kind = PdfNodeKind.Name AndAlso (type.Token = "ObjStm" OrElse type.Token = "XRef") Then Continue For
                Dim text As New StringBuilder()
                If obj.StreamData Is Nothing Then
                    obj.Value.Serialize(text)
                    output.SetRawObject(obj.Number, obj.Generation, PdfText.Latin1Bytes(text.ToString()), Nothing)
                Else
                    Dim dict As PdfNode = CopyDictionary(obj.Value)
                    Dim data As Byte() = obj.StreamData
                    If Not Compress AndAlso dict.GetValue("Filter") IsNot Nothing AndAlso StreamFilters.IsFlateOnly(obj) Then
                        Try
                            data = StreamFilters.Decode(obj)
                            dict.RemoveValue("Filter")
                            dict.RemoveValue("DecodeParms")
                            dict.RemoveValue("DP")
                        Catch ex As Exception When TypeOf ex Is InvalidDataException OrElse TypeOf ex Is IOException OrElse TypeOf ex Is NotSupportedException
                            data = obj.StreamData ' undecodable: keep it as it was
                        End Try
                    End If
                    dict.SetValue("Length", PdfNode.NewNumber(data.Length))
                    dict.Serialize(text)
                    output.SetRawObject(obj.Number, obj.Generation, PdfText.Latin1Bytes(text.ToString()), data)
                End If
            Next
            Dim trailer As New StringBuilder()
            For Each key As String In New String() {"Root", "Info", "ID", "Encrypt"}
                Dim value As PdfNode = _trailer.GetValue(key)
                If value IsNot Nothing Then
                    trailer.Append(PdfText.Name(key)).Append(" "c)
                    value.Serialize(trailer)
                    trailer.Append(" "c)
                End If
            Next
            output.WriteTo(stream, _version, trailer.ToString())
        End Sub

        Private Shared Function CopyDictionary(node As PdfNode) As PdfNode
            Dim copy As New PdfNode(PdfNodeKind.Dictionary)
            If node.Kind = PdfNodeKind.Dictionary Then
                For i As Integer = 0 To node.Keys.Count - 1
                    copy.SetValue(node.Keys(i), node.Items(i))
                Next
            End If
            Return copy
        End Function

        Private Sub Load(data As Byte())
            Dim text As String = PdfText.Latin1String(data, 0, data.Length)
            Dim header As Match = Regex.Match(text.Substring(0, Math.Min(text.Length, 1024)), "%PDF-([0-9]\.[0-9])")
            _version = If(header.Success, header.Groups(1).Value, "1.4")
            _trailer.Keys.Clear()
            _trailer.Items.Clear()

            Dim found As New List(Of PdfObject)
            Dim pendingLengths As New List(Of KeyValuePair(Of PdfObject, PdfNode))
            Dim pos As Integer = 0
            While pos < data.Length
                Dim m As Match = ObjectOrTrailer.Match(text, pos)
                If Not m.Success Then Exit While
                Dim parser As New PdfParser(data, m.Index + m.Length)
                Try
                    If Not m.Groups(1).Success Then
                        MergeTrailer(parser.ParseValue())
                        pos = parser.Position
                        Continue While
                    End If
                    Dim obj As New PdfObject(Integer.Parse(m.Groups(1).Value), Integer.Parse(m.Groups(2).Value), parser.ParseValue())
                    If parser.TryKeyword("stream") Then
                        pos = ReadStream(data, text, parser.Position, obj, pendingLengths)
                        parser.Position = pos
                    End If
                    parser.TryKeyword("endobj")
                    pos = Math.Max(parser.Position, m.Index + m.Length)
                    found.Add(obj)
                    Dim type As PdfNode = obj.Value.GetValue("Type")
                    If type IsNot Nothing AndAlso type.Kind = PdfNodeKind.Name AndAlso type.Token = "XRef" Then MergeTrailer(obj.Value)
                Catch ex As FormatException
                    pos = m.Index + m.Length ' damaged object: go on after its header
                End Try
            End While

            ' Latest version of each number, at the place of its first version.
            Dim byNumber As New Dictionary(Of Integer, PdfObject)
            For Each obj As PdfObject In found
                byNumber(obj.Number) = obj
                obj.Owner = byNumber
            Next
            For Each pending As KeyValuePair(Of PdfObject, PdfNode) In pendingLengths
                Dim length As PdfNode = pending.Key.Resolve(pending.Value)
                Dim value As Long? = If(length Is Nothing, Nothing, length.AsInteger())
                If value.HasValue AndAlso value.Value >= 0 AndAlso value.Value < pending.Key.StreamData.Length Then
                    Dim trimmed(CInt(value.Value) - 1) As Byte
                    Array.Copy(pending.Key.StreamData, trimmed, trimmed.Length)
                    pending.Key.StreamData = trimmed
                End If
            Next
            found = ExpandObjectStreams(found, byNumber)

            Dim firstIndex As New Dictionary(Of Integer, Integer)
            Dim result As New List(Of PdfObject)
            For Each obj As PdfObject In found
                Dim index As Integer
                If firstIndex.TryGetValue(obj.Number, index) Then
                    result(index) = obj
                Else
                    firstIndex(obj.Number) = result.Count
                    result.Add(obj)
                End If
            Next
            byNumber.Clear()
            For Each obj As PdfObject In result
                byNumber(obj.Number) = obj
                obj.Owner = byNumber
            Next
            _objects = result
            _loaded = True
        End Sub

        ''' <summary>Reads the stream data starting at start; returns the position after "endstream".</summary>
        Private Shared Function ReadStream(data As Byte(), text As String, start As Integer, obj As PdfObject,
                                           pendingLengths As List(Of KeyValuePair(Of PdfObject, PdfNode))) As Integer
            ' "stream" is followed by CR LF or LF (a lone CR is tolerated).
            If start < data.Length AndAlso data(start) = 13 Then start += 1
            If start < data.Length AndAlso data(start) = 10 Then start += 1
            Dim lengthNode As PdfNode = obj.Value.GetValue("Length")
            Dim declared As Long? = If(lengthNode Is Nothing, Nothing, lengthNode.AsInteger())
            If declared.HasValue AndAlso declared.Value >= 0 AndAlso start + declared.Value <= data.Length Then
                Dim check As New PdfParser(data, CInt(start + declared.Value))
                If check.TryKeyword("endstream") Then
                    obj.StreamData = Slice(data, start, CInt(declared.Value))
                    Return check.Position
                End If
            End If
            ' No usable /Length: the data ends before the next "endstream".
            Dim endIndex As Integer = text.IndexOf("endstream", start, StringComparison.Ordinal)
            Dim after As Integer
            If endIndex < 0 Then
                endIndex = data.Length
                after = data.Length
            Else
                after = endIndex + "endstream".Length
            End If
            Dim dataEnd As Integer = endIndex
            If dataEnd > start AndAlso data(dataEnd - 1) = 10 Then dataEnd -= 1
            If dataEnd > start AndAlso data(dataEnd - 1) = 13 Then dataEnd -= 1
            obj.StreamData = Slice(data, start, dataEnd - start)
            If lengthNode IsNot Nothing AndAlso lengthNode.Kind = PdfNodeKind.Reference Then
                pendingLengths.Add(New KeyValuePair(Of PdfObject, PdfNode)(obj, lengthNode))
            End If
            Return after
        End Function

        Private Shared Function Slice(data As Byte(), start As Integer, count As Integer) As Byte()
            Dim result(count - 1) As Byte
            Array.Copy(data, start, result, 0, count)
            Return result
        End Function

        Private Sub MergeTrailer(node As PdfNode)
            If node Is Nothing OrElse node.Kind <> PdfNodeKind.Dictionary Then Return
            For Each key As String In New String() {"Root", "Info", "ID", "Encrypt"}
                Dim value As PdfNode = node.GetValue(key)
                If value IsNot Nothing Then _trailer.SetValue(key, value)
            Next
        End Sub

        ''' <summary>Inserts the objects held by each /Type /ObjStm stream right after it.</summary>
        Private Shared Function ExpandObjectStreams(found As List(Of PdfObject), byNumber As Dictionary(Of Integer, PdfObject)) As List(Of PdfObject)
            Dim result As New List(Of PdfObject)(found.Count)
            For Each obj As PdfObject In found
                result.Add(obj)
                Dim type As PdfNode = obj.Value.GetValue("Type")
                If obj.StreamData Is Nothing OrElse type Is Nothing OrElse type.Token <> "ObjStm" Then Continue For
                Try
                    Dim decoded As Byte() = StreamFilters.Decode(obj)
                    Dim countNode As PdfNode = obj.Resolve(obj.Value.GetValue("N"))
                    Dim firstNode As PdfNode = obj.Resolve(obj.Value.GetValue("First"))
                    If countNode Is Nothing OrElse firstNode Is Nothing Then Continue For
                    Dim count As Long = countNode.AsInteger().GetValueOrDefault()
                    Dim first As Long = firstNode.AsInteger().GetValueOrDefault()
                    Dim header As New PdfParser(decoded, 0)
                    For k As Long = 1 To count
                        Dim numberNode As PdfNode = header.ParseValue()
                        Dim offsetNode As PdfNode = header.ParseValue()
                        Dim number As Long? = numberNode.AsInteger()
                        Dim offset As Long? = offsetNode.AsInteger()
                        If Not number.HasValue OrElse Not offset.HasValue Then Exit For
                        Dim inner As New PdfParser(decoded, CInt(first + offset.Value))
                        Dim contained As New PdfObject(CInt(number.Value), 0, inner.ParseValue())
                        contained.Owner = byNumber
                        result.Add(contained)
                    Next
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidDataException OrElse TypeOf ex Is IOException OrElse
                                           TypeOf ex Is NotSupportedException OrElse TypeOf ex Is IndexOutOfRangeException
                    ' An unreadable object stream contributes no objects.
                End Try
            Next
            Return result
        End Function

    End Class

    ''' <summary>Stream decoding for objects read by PDFEditor.</summary>
    Public NotInheritable Class PDFReader_gm

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The stream data of pObject: with pDecode True after applying its /Filter chain
        ''' (/FlateDecode with PNG predictors, /ASCIIHexDecode; other filters throw
        ''' NotSupportedException), with pDecode False as stored. Nothing when the object has no
        ''' stream.
        ''' </summary>
        Public Shared Function ReadDecodeStream_gm(pObject As PdfObject, pDecode As Boolean) As Byte()
            If pObject Is Nothing Then Throw New ArgumentNullException(NameOf(pObject))
            If pObject.StreamData Is Nothing Then Return Nothing
            If Not pDecode Then Return CType(pObject.StreamData.Clone(), Byte())
            Return StreamFilters.Decode(pObject)
        End Function

    End Class

End Namespace
