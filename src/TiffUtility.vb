Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports TiffCompression = Atalasoft.Imaging.Codec.TiffCompression
Imports Atalasoft.Imaging


Public Class TiffUtility

    ''' <summary>
    ''' Each page is written as its own file named docNumber-NNNN.tif, where NNNN is the 1-based
    ''' frame index plus PageCount, zero-padded to at least four digits. For example, PageCount
    ''' 3 with a two-page file gives -0004.tif and -0005.tif.
    ''' </summary>
    Public Sub SplitMultiPageTiff(ByVal multiPageFile As String, ByVal docNumber As String, _
            ByVal destinationPath As String, ByVal PageCount As Integer)

        Dim fileName As String
        Dim multiTiffBmp As Bitmap
        Dim imageEnc As ImageCodecInfo
        Dim encParams As New EncoderParameters(1)
        Dim frameCount As Integer
        Dim i As Integer
        Dim pageCnt As Integer

        imageEnc = Nothing

        ' The file name is appended to this path directly, so the path needs the trailing
        ' separator.
        If Not destinationPath.EndsWith("\") Then destinationPath += "\"

        'ImageCodecInfo is a class in System.Drawing.Imaging namespace 
        'it is used to obtain information for the built-in image Encoder such as file type
        'for each built in image encoder, Jpeg for example, there is a corresponding ImageCodecInfo class.
        'by using GetImageEncoders method you can access to these classes and use them

        For Each ice In ImageCodecInfo.GetImageEncoders
            ' The first encoder reporting the TIFF MIME type is used for every page.
            If ice.MimeType = "image/tiff" Then
                imageEnc = ice
                Exit For
            End If
        Next

        'EncoderParameters class is instanced with one member only as you can see
        'when you instance this class you need to construct it with avariable 
        'that indicate size of your EncoderParameter array, in our example it is 1
        'EncoderParameter class has several construcutor it is an overloaded class, 
        'for our tutorial we will need the sixth one which is described below.
        'primary there should be a encorder, an the encoder varaible in EncoderParameter 
        'constructor should be of type encoder, encoder is a class in system.drawings namespace
        'which keeps the GUID of different encoding parameters, as you might image compression
        'is one of this type of parameters; therefore, we have choosen to create an EncoderParameter 
        'and pass it to EncoderParameters class constructor
        encParams.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT4)

        'Sixth constractor in this recipe indicates that there is three variables to construct 
        'EncoderParameter Class. 
        'First variable is Member of the Encoder class which indicates that this encoder is compression
        'variable.
        'Second variable indicates the type of the compression, to find out all of them you may 
        'check EncoderValue class which is a member of system.drawing.imaging
        'check following sites for more details 
        'http://msdn2.microsoft.com/en-us/library/system.drawing.encoderparameter_ctor(VS.71).aspx
        'http://msdn2.microsoft.com/en-us/library/system.drawing.imaging.encoderparameter(VS.71).aspx

        If File.Exists(multiPageFile) Then
            Try
                'Load multipage tif to work with 
                'I loaded it as a bitmap, which is part of System.Drawing
                'as you see it is a derived class of Image class
                multiTiffBmp = CType(Image.FromFile(multiPageFile), Bitmap)
            Catch ex As Exception
                ' An unreadable file is logged and not rethrown. The bitmap stays Nothing, so
                ' the page loop below is skipped and no pages are written for this file.
                frmMain.WriteLogEntry(docNumber & "> could not open file " & multiPageFile & ". Unable to convert image.")
            End Try

            'GetFrameCount is a Bitmap (actually it is an Image) method returns number of pages(frames)
            'this is a function which returns the number of Frames you need to send it a FrameDimension 
            'member as its variable you can get this variable it self by calling Image.FrameDimension class
            'if you dont like to work with Image.FrameDimention you can construct it as I did as well
            '* Option 1
            '* Dim frameDmension as new FrameDimension(membership guid of current bitmap)

            '* Option 2
            '* Dim frameDmension as FrameDimension = multiTiffBmp.FrameDimensionsList()
            'In Option 2 it creates an array of available frame dimensions and we pass it to GetframeCount

            '* Option 3
            '* nPages = multiTiffBmp.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
            'I used option 3 for this recipe.

            If Not multiTiffBmp Is Nothing Then
                'One time you know number of frames, you are in complete control 
                'of working with them by using SelectActiveFrame you can jump toa ny page you wish.
                frameCount = multiTiffBmp.GetFrameCount(FrameDimension.Page)
                Try
                    For i = 1 To frameCount
                        pageCnt = i + PageCount
                        fileName = docNumber & "-" & pageCnt.ToString.PadLeft(4, "0"c) & ".tif"
                        ' SelectActiveFrame takes a zero-based index, hence i - 1.
                        multiTiffBmp.SelectActiveFrame(FrameDimension.Page, i - 1)
                        ' Saving the bitmap itself writes all of its frames, so a copy of the active frame is saved.
                        Using pageBmp As Bitmap = multiTiffBmp.Clone(New Rectangle(0, 0, multiTiffBmp.Width, multiTiffBmp.Height), multiTiffBmp.PixelFormat)
                            pageBmp.Save(destinationPath & fileName, imageEnc, encParams)
                        End Using
                        ' The counter is advanced only after Save returns for that page.
                        frmMain.iActualPageCount += 1
                    Next
                Finally
                    ' Image.FromFile keeps the source file locked until the bitmap is disposed, so it is
                    ' disposed even when a page cannot be saved.
                    multiTiffBmp.Dispose()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike SplitMultiPageTiff, pageCount is used as the page number itself. For example,
    ''' pageCount 7 gives docNumber-0007.tif.
    ''' </summary>
    Public Sub ConvertJpegToTiff(ByVal fileName As String, ByVal docNumber As String, _
          ByVal destinationPath As String, ByVal pageCount As Integer)

        Dim thresholdCommand As Atalasoft.Imaging.ImageProcessing.Document.AdaptiveThresholdCommand
        Dim tiffFileName As String
        Dim image As AtalaImage
        Dim tiffDir As Atalasoft.Imaging.Codec.Tiff.TiffDirectory
        Dim tiffFile As Atalasoft.Imaging.Codec.Tiff.TiffFile

        tiffFileName = destinationPath & "\" & docNumber & "-" & pageCount.ToString.PadLeft(4, "0"c) & ".tif"
        ' A file that cannot be read throws here and is not logged.
        image = New AtalaImage(fileName)

        'I am going to load the JPG file and do some processing and save it as tiff
        thresholdCommand = New Atalasoft.Imaging.ImageProcessing.Document.AdaptiveThresholdCommand
        ' Thresholding produces the black-and-white page that the Modified1D fax compression
        ' below is applied to. The loaded image is disposed once the thresholded one replaces it.
        Using source As AtalaImage = image
            image = thresholdCommand.Apply(source).Image
        End Using

        'Create new TiffDirectory based on the image and the TIFF compression
        tiffDir = New Atalasoft.Imaging.Codec.Tiff.TiffDirectory( _
            image, TiffCompression.Modified1D)

        Try
            'Create a TiffFile to hold our tiff image
            tiffFile = New Atalasoft.Imaging.Codec.Tiff.TiffFile
            'Add image to TiffFile Images collection and save to file
            tiffFile.Images.Add(tiffDir)
            tiffFile.Save(tiffFileName)
            ' The page is counted only once the TIFF file has been saved.
            frmMain.iActualPageCount += 1
        Finally
            ' The directory and the thresholded image are disposed even when Save throws, and the
            ' exception still reaches the caller.
            If Not tiffDir Is Nothing Then DirectCast(tiffDir, IDisposable).Dispose()
            image.Dispose()
        End Try

    End Sub

End Class
