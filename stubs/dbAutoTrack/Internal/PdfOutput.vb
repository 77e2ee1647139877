' Plain stand-in for the dbAutoTrack PDF library: collects numbered objects and writes them
' as a PDF file with a classic cross-reference table.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class PdfOutput
        Private ReadOnly _objects As New SortedDictionary(Of Integer, Byte())
        Private ReadOnly _generations As New Dictionary(Of Integer, Integer)
        Private _next As Integer = 1

        ''' <summary>Reserves the next object number.</summary>
        Friend Function Allocate() As Integer
            Dim number As Integer = _next
            _next += 1
            Return number
        End Function

        ''' <summary>Sets object number to a value given as PDF text (7-bit).</summary>
        Friend Sub SetObject(number As Integer, value As String)
            SetRawObject(number, 0, PdfText.Latin1Bytes(value), Nothing)
        End Sub

        ''' <summary>
        ''' Sets a stream object. entries are the dictionary entries without "&lt;&lt; &gt;&gt;" and
        ''' without /Length; with compress the data is Flate-encoded and /Filter added.
        ''' </summary>
        Friend Sub SetStreamObject(number As Integer, entries As String, data As Byte(), compress As Boolean)
            If compress Then
                data = Zlib.Compress(data)
                entries &= " /Filter /FlateDecode"
            End If
            Dim dict As String = "<<" & entries & " /Length " & data.Length.ToString(CultureInfo.InvariantCulture) & ">>"
            SetRawObject(number, 0, PdfText.Latin1Bytes(dict), data)
        End Sub

        Friend Sub SetObject(number As Integer, value As String, streamData As Byte())
            SetRawObject(number, 0, PdfText.Latin1Bytes(value), streamData)
        End Sub

        Friend Sub WriteTo(stream As Stream, trailer As String)
            WriteTo(stream, "1.4", trailer.Substring(2, trailer.Length - 4))
        End Sub

        ''' <summary>Sets an object from its value bytes and optional stream bytes (written as given).</summary>
        Friend Sub SetRawObject(number As Integer, generation As Integer, value As Byte(), streamData As Byte())
            Using ms As New MemoryStream()
                WriteAscii(ms, number.ToString(CultureInfo.InvariantCulture) & " " & generation.ToString(CultureInfo.InvariantCulture) & " obj" & vbLf)
                ms.Write(value, 0, value.Length)
                If streamData IsNot Nothing Then
                    WriteAscii(ms, vbLf & "stream" & vbLf)
                    ms.Write(streamData, 0, streamData.Length)
                    WriteAscii(ms, vbLf & "endstream")
                End If
                WriteAscii(ms, vbLf & "endobj" & vbLf)
                _objects(number) = ms.ToArray()
            End Using
            _generations(number) = generation
            If number >= _next Then _next = number + 1
        End Sub

        ''' <summary>
        ''' Writes header, objects in number order, cross-reference table and trailer.
        ''' trailerEntries are the entries besides /Size.
        ''' </summary>
        Friend Sub WriteTo(stream As Stream, version As String, trailerEntries As String)
            Dim offset As Long = 0
            Dim offsets As New Dictionary(Of Integer, Long)
            Dim header As Byte() = PdfText.Latin1Bytes("%PDF-" & version & vbLf & "%" & ChrW(&HE2) & ChrW(&HE3) & ChrW(&HCF) & ChrW(&HD3) & vbLf)
            stream.Write(header, 0, header.Length)
            offset += header.Length
            Dim maxNumber As Integer = 0
            For Each entry As KeyValuePair(Of Integer, Byte()) In _objects
                offsets(entry.Key) = offset
                stream.Write(entry.Value, 0, entry.Value.Length)
                offset += entry.Value.Length
                maxNumber = Math.Max(maxNumber, entry.Key)
            Next
            Dim xref As New StringBuilder()
            xref.Append("xref" & vbLf & "0 ").Append((maxNumber + 1).ToString(CultureInfo.InvariantCulture)).Append(vbLf)
            xref.Append("0000000000 65535 f " & vbLf)
            For number As Integer = 1 To maxNumber
                Dim at As Long
                If offsets.TryGetValue(number, at) Then
                    xref.Append(at.ToString("D10", CultureInfo.InvariantCulture)).Append(" "c)
                    xref.Append(_generations(number).ToString("D5", CultureInfo.InvariantCulture)).Append(" n " & vbLf)
                Else
                    xref.Append("0000000000 00000 f " & vbLf)
                End If
            Next
            xref.Append("trailer" & vbLf & "<< /Size ").Append((maxNumber + 1).ToString(CultureInfo.InvariantCulture))
            xref.Append(" "c).Append(trailerEntries).Append(">>" & vbLf)
            xref.Append("startxref" & vbLf).Append(offset.ToString(CultureInfo.InvariantCulture)).Append(vbLf & "%%EOF" & vbLf)
            Dim tail As Byte() = PdfText.Latin1Bytes(xref.ToString())
            stream.Write(tail, 0, tail.Length)
        End Sub

        ''' <summary>Throws when a reserved number never got an object (a writer bug).</summary>
        Friend Sub CheckComplete()
            For number As Integer = 1 To _next - 1
                If Not _objects.ContainsKey(number) Then
                    Throw New InvalidOperationException("PDF object " & number.ToString(CultureInfo.InvariantCulture) & " was reserved but never written.")
                End If
            Next
        End Sub

        Private Shared Sub WriteAscii(stream As Stream, text As String)
            Dim bytes As Byte() = PdfText.Latin1Bytes(text)
            stream.Write(bytes, 0, bytes.Length)
        End Sub
    End Class

End Namespace
