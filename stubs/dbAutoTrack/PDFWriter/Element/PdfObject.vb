' Plain stand-in for the dbAutoTrack PDF library: one indirect object read from a PDF file.
Imports dbAutoTrack.StandIn

Namespace dbAutoTrack.PDFWriter.Element

    ''' <summary>
    ''' An indirect object "n g obj ... endobj" of a PDF read by PDFEditor.ReadPdf: its value and,
    ''' for stream objects, the stream bytes as stored in the file (still encoded).
    ''' </summary>
    Public NotInheritable Class PdfObject
        Friend ReadOnly Number As Integer
        Friend ReadOnly Generation As Integer
        Friend ReadOnly Value As PdfNode
        ''' <summary>The stream bytes as stored (filters not applied); Nothing for objects without a stream.</summary>
        Friend StreamData As Byte()
        ''' <summary>All objects of the same file by number, to resolve references.</summary>
        Friend Owner As Dictionary(Of Integer, PdfObject)

        Friend Sub New(number As Integer, generation As Integer, value As PdfNode)
            Me.Number = number
            Me.Generation = generation
            Me.Value = value
        End Sub

        ''' <summary>
        ''' The entry key of the object's dictionary (a stream's dictionary for stream objects),
        ''' or Nothing when the object is no dictionary or has no such entry. key is the name
        ''' without its slash, e.g. "Type"; a leading slash is ignored.
        ''' </summary>
        Public Function GetDictionaryItem(key As String) As PdfDictionaryItem
            If key Is Nothing Then Return Nothing
            If key.StartsWith("/", StringComparison.Ordinal) Then key = key.Substring(1)
            Dim node As PdfNode = Value.GetValue(key)
            If node Is Nothing Then Return Nothing
            Return New PdfDictionaryItem(node)
        End Function

        ''' <summary>Follows a reference to the object it names; other values are returned as they are.</summary>
        Friend Function Resolve(node As PdfNode) As PdfNode
            Dim hops As Integer = 0
            While node IsNot Nothing AndAlso node.Kind = PdfNodeKind.Reference AndAlso Owner IsNot Nothing AndAlso hops < 32
                Dim target As PdfObject = Nothing
                If Not Owner.TryGetValue(node.RefNumber, target) Then Return Nothing
                node = target.Value
                hops += 1
            End While
            Return node
        End Function
    End Class

    ''' <summary>One dictionary entry's value.</summary>
    Public NotInheritable Class PdfDictionaryItem
        Private ReadOnly _node As PdfNode

        Friend Sub New(node As PdfNode)
            _node = node
        End Sub

        ''' <summary>
        ''' The value as text: a name without its slash ("/EmbeddedFile" gives "EmbeddedFile",
        ''' #xx escapes resolved, UTF-8), a string decoded to text (UTF-16BE with byte order mark,
        ''' else PDFDocEncoding), a number, boolean or null as written, a reference as "n g R",
        ''' an array or dictionary as its source text.
        ''' </summary>
        Public ReadOnly Property RawData As String
            Get
                Return _node.RawText()
            End Get
        End Property
    End Class

End Namespace
