' Plain stand-in for the dbAutoTrack PDF library: the PDF object syntax (values, a parser for
' them and their serialisation) used by the reading side.
Imports System.Globalization
Imports System.Text

Namespace dbAutoTrack.StandIn

    Friend Enum PdfNodeKind
        Dictionary
        Array
        Name
        [String]
        Number
        [Boolean]
        Null
        Reference
        Keyword
    End Enum

    ''' <summary>One parsed PDF value.</summary>
    Friend NotInheritable Class PdfNode
        Friend Kind As PdfNodeKind
        ''' <summary>Decoded name, or the token text of a number, boolean, null or keyword.</summary>
        Friend Token As String
        ''' <summary>The bytes of a string, escapes resolved.</summary>
        Friend Bytes As Byte()
        ''' <summary>Array elements, or dictionary values in the order of Keys.</summary>
        Friend Items As List(Of PdfNode)
        Friend Keys As List(Of String)
        Friend RefNumber As Integer
        Friend RefGeneration As Integer
        ' Where the value was read from, for the raw text of arrays and dictionaries.
        Friend SourceData As Byte()
        Friend SourceStart As Integer
        Friend SourceLength As Integer

        Friend Sub New(kind As PdfNodeKind)
            Me.Kind = kind
            If kind = PdfNodeKind.Dictionary Then Keys = New List(Of String)
            If kind = PdfNodeKind.Dictionary OrElse kind = PdfNodeKind.Array Then Items = New List(Of PdfNode)
        End Sub

        Friend Shared Function NewNumber(value As Long) As PdfNode
            Return New PdfNode(PdfNodeKind.Number) With {.Token = value.ToString(CultureInfo.InvariantCulture)}
        End Function

        ''' <summary>The value of a dictionary key (without "/"), or Nothing.</summary>
        Friend Function GetValue(key As String) As PdfNode
            If Kind <> PdfNodeKind.Dictionary Then Return Nothing
            Dim index As Integer = Keys.IndexOf(key)
            If index < 0 Then Return Nothing
            Return Items(index)
        End Function

        Friend Sub SetValue(key As String, value As PdfNode)
            Dim index As Integer = Keys.IndexOf(key)
            If index < 0 Then
                Keys.Add(key)
                Items.Add(value)
            Else
                Items(index) = value
            End If
        End Sub

        Friend Sub RemoveValue(key As String)
            Dim index As Integer = Keys.IndexOf(key)
            If index >= 0 Then
                Keys.RemoveAt(index)
                Items.RemoveAt(index)
            End If
        End Sub

        ''' <summary>The integer value of a number, or Nothing.</summary>
        Friend Function AsInteger() As Long?
            If Kind <> PdfNodeKind.Number Then Return Nothing
            Dim result As Double
            If Double.TryParse(Token, NumberStyles.Float, CultureInfo.InvariantCulture, result) Then Return CLng(Math.Truncate(result))
            Return Nothing
        End Function

        ''' <summary>
        ''' The text callers see as RawData: a name without its slash, a string decoded to text,
        ''' a reference as "n g R", other scalars as written, arrays and dictionaries as their
        ''' source text.
        ''' </summary>
        Friend Function RawText() As String
            Select Case Kind
                Case PdfNodeKind.Name, PdfNodeKind.Number, PdfNodeKind.Boolean, PdfNodeKind.Null, PdfNodeKind.Keyword
                    Return Token
                Case PdfNodeKind.String
                    Return PdfText.DecodeTextString(Bytes)
                Case PdfNodeKind.Reference
                    Return RefNumber.ToString(CultureInfo.InvariantCulture) & " " & RefGeneration.ToString(CultureInfo.InvariantCulture) & " R"
                Case Else
                    If SourceData IsNot Nothing Then Return PdfText.Latin1String(SourceData, SourceStart, SourceLength)
                    Dim sb As New StringBuilder()
                    Serialize(sb)
                    Return sb.ToString()
            End Select
        End Function

        ''' <summary>Writes the value in PDF syntax (7-bit text).</summary>
        Friend Sub Serialize(sb As StringBuilder)
            Select Case Kind
                Case PdfNodeKind.Dictionary
                    sb.Append("<<")
                    For i As Integer = 0 To Keys.Count - 1
                        sb.Append(PdfText.Name(Keys(i))).Append(" "c)
                        Items(i).Serialize(sb)
                    Next
                    sb.Append(">>")
                Case PdfNodeKind.Array
                    sb.Append("["c)
                    For i As Integer = 0 To Items.Count - 1
                        If i > 0 Then sb.Append(" "c)
                        Items(i).Serialize(sb)
                    Next
                    sb.Append("]"c)
                Case PdfNodeKind.Name
                    sb.Append(PdfText.Name(Token))
                Case PdfNodeKind.String
                    sb.Append(PdfText.ByteString(Bytes))
                Case PdfNodeKind.Reference
                    sb.Append(RawText())
                Case Else
                    sb.Append(Token)
            End Select
        End Sub
    End Class

    ''' <summary>Reads PDF values from a byte array.</summary>
    Friend NotInheritable Class PdfParser
        Private Const MaxDepth As Integer = 256
        Private ReadOnly _data As Byte()
        Private _pos As Integer

        Friend Sub New(data As Byte(), position As Integer)
            _data = data
            _pos = position
        End Sub

        Friend Property Position As Integer
            Get
                Return _pos
            End Get
            Set(value As Integer)
                _pos = value
            End Set
        End Property

        Friend Shared Function IsWhite(b As Byte) As Boolean
            Return b = 0 OrElse b = 9 OrElse b = 10 OrElse b = 12 OrElse b = 13 OrElse b = 32
        End Function

        Friend Shared Function IsDelimiter(b As Byte) As Boolean
            Select Case b
                Case 40, 41, 60, 62, 91, 93, 123, 125, 47, 37 ' ( ) < > [ ] { } / %
                    Return True
            End Select
            Return False
        End Function

        Private Function AtEnd() As Boolean
            Return _pos >= _data.Length
        End Function

        ''' <summary>Skips white space and comments.</summary>
        Friend Sub SkipWhite()
            While _pos < _data.Length
                Dim b As Byte = _data(_pos)
                If IsWhite(b) Then
                    _pos += 1
                ElseIf b = 37 Then ' %
                    While _pos < _data.Length AndAlso _data(_pos) <> 10 AndAlso _data(_pos) <> 13
                        _pos += 1
                    End While
                Else
                    Exit While
                End If
            End While
        End Sub

        ''' <summary>Consumes the keyword word if it comes next (after white space).</summary>
        Friend Function TryKeyword(word As String) As Boolean
            SkipWhite()
            If _pos + word.Length > _data.Length Then Return False
            For i As Integer = 0 To word.Length - 1
                If _data(_pos + i) <> AscW(word(i)) Then Return False
            Next
            Dim after As Integer = _pos + word.Length
            If after < _data.Length AndAlso Not IsWhite(_data(after)) AndAlso Not IsDelimiter(_data(after)) Then Return False
            _pos = after
            Return True
        End Function

        ''' <summary>Parses the next value. Throws FormatException at the end of the data.</summary>
        Friend Function ParseValue() As PdfNode
            Return ParseValue(0)
        End Function

        Private Function ParseValue(depth As Integer) As PdfNode
            If depth > MaxDepth Then Throw New FormatException("PDF value nested too deeply.")
            SkipWhite()
            If AtEnd() Then Throw New FormatException("Unexpected end of PDF data.")
            Dim start As Integer = _pos
            Dim b As Byte = _data(_pos)
            Dim node As PdfNode
            Select Case b
                Case 60 ' <
                    If _pos + 1 < _data.Length AndAlso _data(_pos + 1) = 60 Then
                        node = ParseDictionary(depth)
                    Else
                        node = ParseHexString()
                    End If
                Case 91 ' [
                    node = ParseArray(depth)
                Case 40 ' (
                    node = ParseLiteralString()
                Case 47 ' /
                    node = ParseName()
                Case 41, 62, 93, 123, 125 ' stray ) > ] { }
                    _pos += 1
                    node = New PdfNode(PdfNodeKind.Keyword) With {.Token = ChrW(b).ToString()}
                Case Else
                    node = ParseRegular()
            End Select
            node.SourceData = _data
            node.SourceStart = start
            node.SourceLength = _pos - start
            Return node
        End Function

        Private Function ParseDictionary(depth As Integer) As PdfNode
            Dim node As New PdfNode(PdfNodeKind.Dictionary)
            _pos += 2
            Do
                SkipWhite()
                If AtEnd() Then Exit Do
                If _data(_pos) = 62 AndAlso _pos + 1 < _data.Length AndAlso _data(_pos + 1) = 62 Then
                    _pos += 2
                    Exit Do
                End If
                If _data(_pos) <> 47 Then
                    ' Not a key: a damaged dictionary. Stop at object keywords, skip anything else.
                    If IsObjectKeyword() Then Exit Do
                    ParseValue(depth + 1)
                    Continue Do
                End If
                Dim key As PdfNode = ParseName()
                SkipWhite()
                If AtEnd() Then Exit Do
                If _data(_pos) = 62 AndAlso _pos + 1 < _data.Length AndAlso _data(_pos + 1) = 62 Then
                    node.SetValue(key.Token, New PdfNode(PdfNodeKind.Null) With {.Token = "null"})
                    Continue Do
                End If
                If IsObjectKeyword() Then Exit Do
                node.SetValue(key.Token, ParseValue(depth + 1))
            Loop
            Return node
        End Function

        Private Function ParseArray(depth As Integer) As PdfNode
            Dim node As New PdfNode(PdfNodeKind.Array)
            _pos += 1
            Do
                SkipWhite()
                If AtEnd() Then Exit Do
                If _data(_pos) = 93 Then
                    _pos += 1
                    Exit Do
                End If
                If IsObjectKeyword() Then Exit Do
                node.Items.Add(ParseValue(depth + 1))
            Loop
            Return node
        End Function

        ''' <summary>True when the next token ends an object (a damaged container must stop there).</summary>
        Private Function IsObjectKeyword() As Boolean
            Dim saved As Integer = _pos
            Dim result As Boolean = TryKeyword("endobj") OrElse TryKeyword("stream") OrElse TryKeyword("endstream") OrElse TryKeyword("obj")
            _pos = saved
            Return result
        End Function

        Private Function ParseName() As PdfNode
            _pos += 1
            Dim bytes As New List(Of Byte)
            While _pos < _data.Length AndAlso Not IsWhite(_data(_pos)) AndAlso Not IsDelimiter(_data(_pos))
                Dim b As Byte = _data(_pos)
                If b = 35 AndAlso _pos + 2 < _data.Length AndAlso IsHex(_data(_pos + 1)) AndAlso IsHex(_data(_pos + 2)) Then
                    bytes.Add(CByte(HexValue(_data(_pos + 1)) * 16 + HexValue(_data(_pos + 2))))
                    _pos += 3
                Else
                    bytes.Add(b)
                    _pos += 1
                End If
            End While
            Return New PdfNode(PdfNodeKind.Name) With {.Token = PdfText.DecodeName(bytes.ToArray())}
        End Function

        Private Function ParseLiteralString() As PdfNode
            _pos += 1
            Dim bytes As New List(Of Byte)
            Dim nesting As Integer = 0
            While _pos < _data.Length
                Dim b As Byte = _data(_pos)
                _pos += 1
                Select Case b
                    Case 40
                        nesting += 1
                        bytes.Add(b)
                    Case 41
                        If nesting = 0 Then Exit While
                        nesting -= 1
                        bytes.Add(b)
                    Case 13 ' an end of line in a string reads as a line feed
                        If _pos < _data.Length AndAlso _data(_pos) = 10 Then _pos += 1
                        bytes.Add(10)
                    Case 92 ' \
                        If _pos >= _data.Length Then Exit While
                        Dim e As Byte = _data(_pos)
                        _pos += 1
                        Select Case e
                            Case 110 : bytes.Add(10)  ' n
                            Case 114 : bytes.Add(13)  ' r
                            Case 116 : bytes.Add(9)   ' t
                            Case 98 : bytes.Add(8)    ' b
                            Case 102 : bytes.Add(12)  ' f
                            Case 13                   ' line continuation
                                If _pos < _data.Length AndAlso _data(_pos) = 10 Then _pos += 1
                            Case 10
                            Case 48 To 55             ' octal, up to three digits
                                Dim value As Integer = e - 48
                                For k As Integer = 1 To 2
                                    If _pos < _data.Length AndAlso _data(_pos) >= 48 AndAlso _data(_pos) <= 55 Then
                                        value = value * 8 + (_data(_pos) - 48)
                                        _pos += 1
                                    End If
                                Next
                                bytes.Add(CByte(value And &HFF))
                            Case Else                 ' \( \) \\ and unknown escapes: the character
                                bytes.Add(e)
                        End Select
                    Case Else
                        bytes.Add(b)
                End Select
            End While
            Return New PdfNode(PdfNodeKind.String) With {.Bytes = bytes.ToArray()}
        End Function

        Private Function ParseHexString() As PdfNode
            _pos += 1
            Dim bytes As New List(Of Byte)
            Dim high As Integer = -1
            While _pos < _data.Length
                Dim b As Byte = _data(_pos)
                _pos += 1
                If b = 62 Then Exit While
                If Not IsHex(b) Then Continue While
                If high < 0 Then
                    high = HexValue(b)
                Else
                    bytes.Add(CByte(high * 16 + HexValue(b)))
                    high = -1
                End If
            End While
            If high >= 0 Then bytes.Add(CByte(high * 16))
            Return New PdfNode(PdfNodeKind.String) With {.Bytes = bytes.ToArray()}
        End Function

        Private Function ReadRegularToken() As String
            Dim start As Integer = _pos
            While _pos < _data.Length AndAlso Not IsWhite(_data(_pos)) AndAlso Not IsDelimiter(_data(_pos))
                _pos += 1
            End While
            Return PdfText.Latin1String(_data, start, _pos - start)
        End Function

        Private Shared Function IsUnsignedInteger(token As String) As Boolean
            If token.Length = 0 OrElse token.Length > 10 Then Return False
            For Each c As Char In token
                If c < "0"c OrElse c > "9"c Then Return False
            Next
            Return True
        End Function

        Private Function ParseRegular() As PdfNode
            Dim token As String = ReadRegularToken()
            If token.Length = 0 Then
                _pos += 1 ' cannot happen for valid input; make progress anyway
                Return New PdfNode(PdfNodeKind.Keyword) With {.Token = ""}
            End If
            If IsUnsignedInteger(token) Then
                ' "n g R" is a reference.
                Dim saved As Integer = _pos
                SkipWhite()
                Dim second As String = ReadRegularToken()
                If IsUnsignedInteger(second) Then
                    SkipWhite()
                    If _pos < _data.Length AndAlso _data(_pos) = 82 Then ' R
                        Dim after As Integer = _pos + 1
                        If after >= _data.Length OrElse IsWhite(_data(after)) OrElse IsDelimiter(_data(after)) Then
                            _pos = after
                            Return New PdfNode(PdfNodeKind.Reference) With {
                                .RefNumber = Integer.Parse(token, CultureInfo.InvariantCulture),
                                .RefGeneration = Integer.Parse(second, CultureInfo.InvariantCulture)}
                        End If
                    End If
                End If
                _pos = saved
                Return New PdfNode(PdfNodeKind.Number) With {.Token = token}
            End If
            Select Case token
                Case "true", "false"
                    Return New PdfNode(PdfNodeKind.Boolean) With {.Token = token}
                Case "null"
                    Return New PdfNode(PdfNodeKind.Null) With {.Token = token}
            End Select
            Dim number As Double
            If Double.TryParse(token, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                Return New PdfNode(PdfNodeKind.Number) With {.Token = token}
            End If
            Return New PdfNode(PdfNodeKind.Keyword) With {.Token = token}
        End Function

        Private Shared Function IsHex(b As Byte) As Boolean
            Return (b >= 48 AndAlso b <= 57) OrElse (b >= 65 AndAlso b <= 70) OrElse (b >= 97 AndAlso b <= 102)
        End Function

        Private Shared Function HexValue(b As Byte) As Integer
            If b <= 57 Then Return b - 48
            If b <= 70 Then Return b - 55
            Return b - 87
        End Function
    End Class

End Namespace
