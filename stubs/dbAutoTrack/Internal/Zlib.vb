' Plain stand-in for the dbAutoTrack PDF library: zlib framing (RFC 1950) around
' System.IO.Compression.DeflateStream, used for /FlateDecode streams.
Imports System.IO
Imports System.IO.Compression

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class Zlib

        Private Sub New()
        End Sub

        ''' <summary>Deflates data and wraps it in a zlib header and Adler-32 trailer.</summary>
        Friend Shared Function Compress(data As Byte()) As Byte()
            Using ms As New MemoryStream()
                ms.WriteByte(&H78)
                ms.WriteByte(&H9C)
                Using ds As New DeflateStream(ms, CompressionLevel.Optimal, True)
                    ds.Write(data, 0, data.Length)
                End Using
                Dim adler As UInteger = Adler32(data)
                ms.WriteByte(CByte((adler >> 24) And &HFFUI))
                ms.WriteByte(CByte((adler >> 16) And &HFFUI))
                ms.WriteByte(CByte((adler >> 8) And &HFFUI))
                ms.WriteByte(CByte(adler And &HFFUI))
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Inflates zlib data; raw deflate data without the two-byte zlib header is accepted too.
        ''' The Adler-32 trailer is not checked.
        ''' </summary>
        Friend Shared Function Decompress(data As Byte()) As Byte()
            Dim offset As Integer = 0
            If data.Length >= 2 AndAlso (data(0) And &HF) = 8 AndAlso ((CInt(data(0)) << 8) Or data(1)) Mod 31 = 0 Then
                offset = 2
            End If
            Using input As New MemoryStream(data, offset, data.Length - offset, False)
                Using ds As New DeflateStream(input, CompressionMode.Decompress)
                    Using output As New MemoryStream()
                        ds.CopyTo(output)
                        Return output.ToArray()
                    End Using
                End Using
            End Using
        End Function

        Private Shared Function Adler32(data As Byte()) As UInteger
            Const modAdler As UInteger = 65521UI
            Dim a As UInteger = 1UI
            Dim b As UInteger = 0UI
            For Each value As Byte In data
                a = (a + value) Mod modAdler
                b = (b + a) Mod modAdler
            Next
            Return (b << 16) Or a
        End Function

    End Class

End Namespace
