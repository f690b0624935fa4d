''' <summary>
''' The jobs of TiffUtility and of the main window, through the default instance of frmMain that
''' TiffUtility reports to. Run under Xvfb: the tests create the form.
''' </summary>
Public Class TiffUtilityTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own random folder for
    ''' inputs, pages and log, and Dispose removes it afterwards.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ' The program appends "\" and the page's name to the destination, which makes one file name
    ' under Mono: keeping the destination inside the test folder keeps the pages there too.
    Private ReadOnly destination As String = Path.Combine(folder, "pages")

    Public Sub New()
        Directory.CreateDirectory(folder)
        ' Pointing LogPath at the test folder makes WriteLogEntry append ZENRATOR.log there, where
        ' LogText reads it back.
        ZENRATOR.My.MySettings.Default.LogPath = folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, so it also removes the pages subfolder and the files written by
        ' the helpers.
        Directory.Delete(folder, True)
    End Sub

    Private ReadOnly Property MainForm As frmMain
        Get
            ' The same default form is returned on each access, so a page count or text set
            ' through it is the one the assertions later read.
            Return ZENRATOR.My.MyProject.Forms.frmMain
        End Get
    End Property

    Private Function PagePath(ByVal name As String) As String
        Return destination & "\" & name
    End Function

    Private Function LogText() As String
        Return File.ReadAllText(Path.Combine(folder, "ZENRATOR.log"))
    End Function

    ''' <summary>Writes an RGB TIFF of two pages, 300x200 and 200x150.</summary>
    Private Function WriteTwoPageTiff() As String
        Dim fileName = Path.Combine(folder, "scan.tif")
        Using tif = Tiff.Open(fileName, "w")
            ' The pages have different sizes so that AssertOnePage can tell which page landed in
            ' which numbered file.
            For Each size In {New Size(300, 200), New Size(200, 150)}
                tif.SetField(TiffTag.IMAGEWIDTH, size.Width)
                tif.SetField(TiffTag.IMAGELENGTH, size.Height)
                tif.SetField(TiffTag.BITSPERSAMPLE, 8)
                tif.SetField(TiffTag.SAMPLESPERPIXEL, 3)
                tif.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB)
                tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
                tif.SetField(TiffTag.ROWSPERSTRIP, size.Height)
                ' The row is all zeros, so every pixel is black; only the page count and sizes
                ' matter here.
                Dim row(size.Width * 3 - 1) As Byte
                For y = 0 To size.Height - 1
                    tif.WriteScanline(row, y)
                Next
                ' WriteDirectory closes the current page, so the next round of SetField calls
                ' starts a second page.
                tif.WriteDirectory()
            Next
        End Using
        Return fileName
    End Function

    ''' <summary>Writes a light page with a dark bar from x 40 to 47.</summary>
    Private Function WriteJpeg(ByVal name As String) As String
        Dim fileName = Path.Combine(folder, name)
        Using bmp As New Bitmap(160, 100), g = Graphics.FromImage(bmp)
            g.Clear(Color.FromArgb(220, 220, 220))
            g.FillRectangle(New SolidBrush(Color.FromArgb(30, 30, 30)), 40, 20, 8, 60)
            bmp.Save(fileName, ImageFormat.Jpeg)
        End Using
        Return fileName
    End Function

    Private Sub AssertOnePage(ByVal fileName As String, ByVal width As Integer, ByVal height As Integer)
        Using tif = Tiff.Open(fileName, "r")
            Assert.Equal(width, tif.GetField(TiffTag.IMAGEWIDTH)(0).ToInt())
            Assert.Equal(height, tif.GetField(TiffTag.IMAGELENGTH)(0).ToInt())
            ' Exactly one directory shows that the page was split out on its own.
            Assert.Equal(1, CInt(tif.NumberOfDirectories()))
        End Using
    End Sub

    <Fact>
    Public Sub SplitMultiPageTiff_WritesEachPageAsItsOwnFileNumberedAfterPageCount()
        ' The default form outlives each test, so its count is reset to stop an earlier test's
        ' pages from leaking in.
        MainForm.iActualPageCount = 0

        Dim tiffUtil As New TiffUtility
        ' Three pages are taken as already written, so the two pages are expected as 0004 and
        ' 0005.
        tiffUtil.SplitMultiPageTiff(WriteTwoPageTiff(), "doc", destination, 3)

        AssertOnePage(PagePath("doc-0004.tif"), 300, 200)
        AssertOnePage(PagePath("doc-0005.tif"), 200, 150)
        Assert.Equal(2, MainForm.iActualPageCount)
    End Sub

    <Fact>
    Public Sub SplitMultiPageTiff_LogsAFileThatIsNoImageAndWritesNoPage()
        Dim fileName = Path.Combine(folder, "broken.tif")
        ' Plain text under a .tif name cannot be opened as an image, which drives the logged
        ' failure path.
        File.WriteAllText(fileName, "no image")

        Dim tiffUtil As New TiffUtility
        tiffUtil.SplitMultiPageTiff(fileName, "doc", destination, 0)

        Assert.False(File.Exists(PagePath("doc-0001.tif")))
        Assert.Contains("doc> could not open file " & fileName & ". Unable to convert image.", LogText())
    End Sub

    <Fact>
    Public Sub ConvertJpegToTiff_WritesAThresholdedFaxPageNamedByPageCount()
        MainForm.iActualPageCount = 0

        Dim tiffUtil As New TiffUtility
        ' Here 7 is the page's own number, which is why ConvertDocument passes iActualPageCount +
        ' 1.
        tiffUtil.ConvertJpegToTiff(WriteJpeg("photo.jpg"), "doc", destination, 7)

        Using tif = Tiff.Open(PagePath("doc-0007.tif"), "r")
            Assert.Equal(1, tif.GetField(TiffTag.BITSPERSAMPLE)(0).ToInt())
            ' In the TIFF Compression tag, 2 is CCITT modified Huffman RLE, which
            ' TiffCompression.Modified1D maps to.
            Assert.Equal(2, tif.GetField(TiffTag.COMPRESSION)(0).ToInt())
        End Using
        Using page As New Bitmap(PagePath("doc-0007.tif"))
            ' The window half is 160 \ 16 = 10, so at (43, 50) the 21x21 square holds 8 columns of
            ' bar at 30 and 13 of background at 220. That gives a mean of about 148, and 30 is
            ' below 85 percent of it, so the pixel is black. At (120, 50) the whole square is 220,
            ' so the pixel stays white.
            Assert.Equal(Color.Black.ToArgb(), page.GetPixel(43, 50).ToArgb())
            Assert.Equal(Color.White.ToArgb(), page.GetPixel(120, 50).ToArgb())
        End Using
        Assert.Equal(1, MainForm.iActualPageCount)
    End Sub

    <Fact>
    Public Sub ConvertDocument_NumbersThePagesAcrossTheFilesAndGoesOnPastAnUnreadableOne()
        Dim unreadable = Path.Combine(folder, "unreadable.jpg")
        ' The unreadable file sits between the others, so the JPEG must still come out as 0003,
        ' right after the TIFF's two pages.
        File.WriteAllText(unreadable, "no image")
        MainForm.txtDocNumber.Text = "doc"
        MainForm.txtDestination.Text = destination

        MainForm.ConvertDocument({WriteTwoPageTiff(), unreadable, WriteJpeg("photo.jpg")})

        AssertOnePage(PagePath("doc-0001.tif"), 300, 200)
        AssertOnePage(PagePath("doc-0002.tif"), 200, 150)
        AssertOnePage(PagePath("doc-0003.tif"), 160, 100)
        Assert.Equal(3, MainForm.iActualPageCount)
        Assert.Contains("doc> " & unreadable, LogText())
        Assert.Contains("doc> 3 pages written", LogText())
    End Sub

End Class
