' Stand-in for Atalasoft DotImage, the commercial imaging SDK that TiffUtility.ConvertJpegToTiff
' uses and that no package registry here serves. It holds only the members that TiffUtility
' calls: images are read with System.Drawing and TIFF files are written with LibTiff.NET.

Namespace Atalasoft.Imaging

    ''' <summary>An image held as the brightness of each pixel, 0 (black) to 255 (white), row by row.</summary>
    Public Class AtalaImage
        Implements IDisposable

        Friend ReadOnly Width As Integer
        Friend ReadOnly Height As Integer
        Friend Gray As Byte()

        ''' <summary>Loads the image; throws when the file cannot be read as an image.</summary>
        Public Sub New(ByVal fileName As String)
            Using bmp As New Bitmap(fileName)
                Width = bmp.Width
                Height = bmp.Height
                Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
                Dim row(Width * 3 - 1) As Byte
                ReDim Gray(Width * Height - 1)
                For y = 0 To Height - 1
                    Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length)
                    For x = 0 To Width - 1
                        ' The row is stored blue, green, red.
                        Gray(y * Width + x) = CByte((row(3 * x + 2) * 299 + row(3 * x + 1) * 587 + row(3 * x) * 114) \ 1000)
                    Next
                Next
                bmp.UnlockBits(data)
            End Using
        End Sub

        Friend Sub New(ByVal width As Integer, ByVal height As Integer, ByVal gray As Byte())
            Me.Width = width
            Me.Height = height
            Me.Gray = gray
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Gray = Nothing
        End Sub

    End Class

End Namespace

Namespace Atalasoft.Imaging.ImageProcessing

    Public Class CommandResult
        Public ReadOnly Image As AtalaImage

        Friend Sub New(ByVal image As AtalaImage)
            Me.Image = image
        End Sub
    End Class

End Namespace

Namespace Atalasoft.Imaging.ImageProcessing.Document

    ''' <summary>
    ''' Makes a black-and-white image: a pixel turns black when it is darker than the mean brightness
    ''' of the square around it (an eighth of the image's longer side) by more than 15 percent.
    ''' </summary>
    Public Class AdaptiveThresholdCommand

        Public Function Apply(ByVal image As AtalaImage) As CommandResult
            Dim w = image.Width, h = image.Height
            Dim half = Math.Max(1, Math.Max(w, h) \ 16)
            ' sums(y, x) is the sum of the pixels above and left of (x, y).
            Dim sums(h, w) As Long
            For y = 1 To h
                Dim rowSum As Long = 0
                For x = 1 To w
                    rowSum += image.Gray((y - 1) * w + x - 1)
                    sums(y, x) = sums(y - 1, x) + rowSum
                Next
            Next
            Dim result(w * h - 1) As Byte
            For y = 0 To h - 1
                Dim y0 = Math.Max(0, y - half), y1 = Math.Min(h, y + half + 1)
                For x = 0 To w - 1
                    Dim x0 = Math.Max(0, x - half), x1 = Math.Min(w, x + half + 1)
                    Dim total = sums(y1, x1) - sums(y0, x1) - sums(y1, x0) + sums(y0, x0)
                    Dim count = CLng(y1 - y0) * (x1 - x0)
                    result(y * w + x) = If(image.Gray(y * w + x) * count * 100 < total * 85, CByte(0), CByte(255))
                Next
            Next
            Return New CommandResult(New AtalaImage(w, h, result))
        End Function

    End Class

End Namespace

Namespace Atalasoft.Imaging.Codec

    ''' <summary>The values are the TIFF Compression tag's own.</summary>
    Public Enum TiffCompression
        Modified1D = Compression.CCITTRLE
    End Enum

End Namespace

Namespace Atalasoft.Imaging.Codec.Tiff

    Public Class TiffDirectory
        Implements IDisposable

        Friend Image As AtalaImage
        Friend ReadOnly Compression As TiffCompression

        Public Sub New(ByVal image As AtalaImage, ByVal compression As TiffCompression)
            Me.Image = image
            Me.Compression = compression
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Image = Nothing
        End Sub

    End Class

    Public Class TiffFile

        Public ReadOnly Property Images As New List(Of TiffDirectory)

        ''' <summary>Writes each directory as a page of one bit a pixel, with that directory's compression.</summary>
        Public Sub Save(ByVal fileName As String)
            Using tif = BitMiracle.LibTiff.Classic.Tiff.Open(fileName, "w")
                If tif Is Nothing Then Throw New IOException("Cannot create " & fileName)
                For Each directory In Images
                    Dim img = directory.Image
                    tif.SetField(TiffTag.IMAGEWIDTH, img.Width)
                    tif.SetField(TiffTag.IMAGELENGTH, img.Height)
                    tif.SetField(TiffTag.BITSPERSAMPLE, 1)
                    tif.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                    tif.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE)
                    tif.SetField(TiffTag.COMPRESSION, CType(directory.Compression, Compression))
                    tif.SetField(TiffTag.ROWSPERSTRIP, img.Height)
                    Dim row((img.Width + 7) \ 8 - 1) As Byte
                    For y = 0 To img.Height - 1
                        Array.Clear(row, 0, row.Length)
                        For x = 0 To img.Width - 1
                            ' With MINISWHITE a set bit is a black pixel.
                            If img.Gray(y * img.Width + x) < 128 Then row(x \ 8) = row(x \ 8) Or CByte(&H80 >> (x Mod 8))
                        Next
                        tif.WriteScanline(row, y)
                    Next
                    tif.WriteDirectory()
                Next
            End Using
        End Sub

    End Class

End Namespace
