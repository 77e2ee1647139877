' Plain stand-in for the dbAutoTrack PDF library: an image turned into 8-bit RGB samples (and
' an alpha mask when it has transparency), Flate-encoded for an image XObject.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

Namespace dbAutoTrack.StandIn

    Friend NotInheritable Class ImageData
        Friend ReadOnly Width As Integer
        Friend ReadOnly Height As Integer
        ''' <summary>Flate-encoded RGB samples.</summary>
        Friend ReadOnly Rgb As Byte()
        ''' <summary>Flate-encoded alpha samples, Nothing when the image is opaque.</summary>
        Friend ReadOnly Alpha As Byte()
        ''' <summary>Identifies equal images, so a logo drawn on every page is stored once.</summary>
        Friend ReadOnly Key As String

        ''' <summary>
        ''' Copies source, scaled down when it has more than maxWidth x maxHeight pixels (keeping
        ''' its aspect ratio).
        ''' </summary>
        Friend Sub New(source As System.Drawing.Image, maxWidth As Integer, maxHeight As Integer)
            If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
            Dim scale As Double = Math.Min(1.0, Math.Min(maxWidth / CDbl(source.Width), maxHeight / CDbl(source.Height)))
            Width = Math.Max(1, CInt(Math.Round(source.Width * scale)))
            Height = Math.Max(1, CInt(Math.Round(source.Height * scale)))
            Dim argb(Width * Height * 4 - 1) As Byte
            Using bitmap As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitmap)
                    g.CompositingMode = CompositingMode.SourceCopy
                    g.InterpolationMode = InterpolationMode.HighQualityBicubic
                    g.PixelOffsetMode = PixelOffsetMode.HighQuality
                    Using attributes As New ImageAttributes()
                        attributes.SetWrapMode(WrapMode.TileFlipXY)
                        g.DrawImage(source, New Rectangle(0, 0, Width, Height), 0, 0, source.Width, source.Height, GraphicsUnit.Pixel, attributes)
                    End Using
                End Using
                Dim data As BitmapData = bitmap.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                Try
                    For row As Integer = 0 To Height - 1
                        Marshal.Copy(IntPtr.Add(data.Scan0, row * data.Stride), argb, row * Width * 4, Width * 4)
                    Next
                Finally
                    bitmap.UnlockBits(data)
                End Try
            End Using
            ' Memory order of Format32bppArgb is B, G, R, A.
            Dim rgbSamples(Width * Height * 3 - 1) As Byte
            Dim alphaSamples(Width * Height - 1) As Byte
            Dim opaque As Boolean = True
            For i As Integer = 0 To Width * Height - 1
                rgbSamples(i * 3) = argb(i * 4 + 2)
                rgbSamples(i * 3 + 1) = argb(i * 4 + 1)
                rgbSamples(i * 3 + 2) = argb(i * 4)
                alphaSamples(i) = argb(i * 4 + 3)
                If alphaSamples(i) <> 255 Then opaque = False
            Next
            Rgb = Zlib.Compress(rgbSamples)
            If Not opaque Then Alpha = Zlib.Compress(alphaSamples)
            Using sha As SHA256 = SHA256.Create()
                Key = Width.ToString() & "x" & Height.ToString() & ":" & Convert.ToBase64String(sha.ComputeHash(argb))
            End Using
        End Sub
    End Class

End Namespace
