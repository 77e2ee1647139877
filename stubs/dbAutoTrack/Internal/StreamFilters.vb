' Plain stand-in for the dbAutoTrack PDF library: decoding of stream data (/FlateDecode with
' PNG predictors, /ASCIIHexDecode).
Imports dbAutoTrack.PDFWriter.Element

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class StreamFilters

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The stream of obj with its /Filter chain applied. Throws NotSupportedException for a
        ''' filter the stand-in does not know.
        ''' </summary>
        Friend Shared Function Decode(obj As PdfObject) As Byte()
            Dim data As Byte() = obj.StreamData
            Dim filters As List(Of PdfNode) = AsList(obj.Resolve(obj.Value.GetValue("Filter")), obj)
            Dim parms As PdfNode = obj.Value.GetValue("DecodeParms")
            If parms Is Nothing Then parms = obj.Value.GetValue("DP")
            Dim parmList As List(Of PdfNode) = AsList(obj.Resolve(parms), obj)
            For i As Integer = 0 To filters.Count - 1
                Dim parm As PdfNode = If(i < parmList.Count, parmList(i), Nothing)
                If parm IsNot Nothing AndAlso parm.Kind <> PdfNodeKind.Dictionary Then parm = Nothing
                Dim filterName As String = If(filters(i) Is Nothing, "", filters(i).Token)
                Select Case filterName
                    Case "FlateDecode", "Fl"
                        data = ApplyPredictor(Zlib.Decompress(data), parm, obj)
                    Case "ASCIIHexDecode", "AHx"
                        data = HexDecode(data)
                    Case Else
                        Throw New NotSupportedException("The dbAutoTrack stand-in cannot decode /" & filterName & " streams.")
                End Select
            Next
            Return data
        End Function

        ''' <summary>True when the stream has no filter or only /FlateDecode filters.</summary>
        Friend Shared Function IsFlateOnly(obj As PdfObject) As Boolean
            For Each f As PdfNode In AsList(obj.Resolve(obj.Value.GetValue("Filter")), obj)
                If f Is Nothing OrElse (f.Token <> "FlateDecode" AndAlso f.Token <> "Fl") Then Return False
            Next
            Return True
        End Function

        Private Shared Function AsList(node As PdfNode, obj As PdfObject) As List(Of PdfNode)
            Dim result As New List(Of PdfNode)
            If node Is Nothing OrElse node.Kind = PdfNodeKind.Null Then Return result
            If node.Kind = PdfNodeKind.Array Then
                For Each item As PdfNode In node.Items
                    result.Add(obj.Resolve(item))
                Next
            Else
                result.Add(node)
            End If
            Return result
        End Function

        Private Shared Function IntParm(parm As PdfNode, key As String, defaultValue As Integer, obj As PdfObject) As Integer
            If parm Is Nothing Then Return defaultValue
            Dim value As PdfNode = obj.Resolve(parm.GetValue(key))
            If value Is Nothing Then Return defaultValue
            Dim number As Long? = value.AsInteger()
            If number.HasValue Then Return CInt(number.Value)
            Return defaultValue
        End Function

        Private Shared Function ApplyPredictor(data As Byte(), parm As PdfNode, obj As PdfObject) As Byte()
            Dim predictor As Integer = IntParm(parm, "Predictor", 1, obj)
            If predictor <= 1 Then Return data
            If predictor < 10 Then Throw New NotSupportedException("The dbAutoTrack stand-in cannot undo TIFF predictors.")
            Dim colors As Integer = IntParm(parm, "Colors", 1, obj)
            Dim bits As Integer = IntParm(parm, "BitsPerComponent", 8, obj)
            Dim columns As Integer = IntParm(parm, "Columns", 1, obj)
            Dim bpp As Integer = Math.Max(1, (colors * bits + 7) \ 8)
            Dim rowLength As Integer = (colors * bits * columns + 7) \ 8
            Dim output As New List(Of Byte)(data.Length)
            Dim previous(rowLength - 1) As Byte
            Dim pos As Integer = 0
            While pos < data.Length
                Dim filterType As Integer = data(pos)
                pos += 1
                Dim row(rowLength - 1) As Byte
                Dim count As Integer = Math.Min(rowLength, data.Length - pos)
                Array.Copy(data, pos, row, 0, count)
                pos += count
                For i As Integer = 0 To rowLength - 1
                    Dim left As Integer = If(i >= bpp, row(i - bpp), 0)
                    Dim up As Integer = previous(i)
                    Dim upLeft As Integer = If(i >= bpp, previous(i - bpp), 0)
                    Dim add As Integer
                    Select Case filterType
                        Case 1 : add = left
                        Case 2 : add = up
                        Case 3 : add = (left + up) \ 2
                        Case 4 : add = Paeth(left, up, upLeft)
                        Case Else : add = 0
                    End Select
                    row(i) = CByte((row(i) + add) And &HFF)
                Next
                output.AddRange(row)
                previous = row
            End While
            Return output.ToArray()
        End Function

        Private Shared Function Paeth(a As Integer, b As Integer, c As Integer) As Integer
            Dim p As Integer = a + b - c
            Dim pa As Integer = Math.Abs(p - a)
            Dim pb As Integer = Math.Abs(p - b)
            Dim pc As Integer = Math.Abs(p - c)
            If pa <= pb AndAlso pa <= pc Then Return a
            If pb <= pc Then Return b
            Return c
        End Function

        Private Shared Function HexDecode(data As Byte()) As Byte()
            Dim result As New List(Of Byte)(data.Length \ 2)
            Dim high As Integer = -1
            For Each b As Byte In data
                If b = 62 Then Exit For ' >
                Dim value As Integer
                If b >= 48 AndAlso b <= 57 Then
                    value = b - 48
                ElseIf b >= 65 AndAlso b <= 70 Then
                    value = b - 55
                ElseIf b >= 97 AndAlso b <= 102 Then
                    value = b - 87
                Else
                    Continue For
                End If
                If high < 0 Then
                    high = value
                Else
                    result.Add(CByte(high * 16 + value))
                    high = -1
                End If
            Next
            If high >= 0 Then result.Add(CByte(high * 16))
            Return result.ToArray()
        End Function

    End Class

End Namespace
