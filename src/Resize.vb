' Shrinks, recompresses and thumbnails image files with GDI+. resizeImageToLimit re-encodes a file
' through convertImageFile at falling quality until it fits a limit in megabytes. convertImageFile
' loads the source, can fit it to a box through resizeBmap and setImageSize, copies its metadata
' and saves it with the encoder getCodec picks from the output extension. Option Compare Text
' makes the extension tests ignore case.
Option Compare Text
Option Explicit On

Imports System.Drawing.Imaging
Imports System.IO

Public Module Resize
    ''' <summary>
    ''' Returns 0 without writing savePath if the source is already within limit. Otherwise it
    ''' encodes at quality, then quality minus 10, while the result is over limit and quality is
    ''' above 10; from 100 that is at most nine tries, 100 down to 20, and the last size is
    ''' returned.
    ''' </summary>
    Friend Function resizeImageToLimit(imageFile As String, savePath As String, newImageSize As SizeF, limit As Single, Optional quality As Int32 = 100) As Single
        Dim szMb As Single = FileIO.FileSystem.GetFileInfo(imageFile).Length / 1024 / 1024
        If szMb <= limit Then Return 0

        ' The temporary name takes savePath's extension so the encoder matches the target format,
        ' and the placeholder file GetTempFileName created is removed.
        Dim tempFile As String = IO.Path.GetTempFileName
        Dim fNameOutput As String = IO.Path.ChangeExtension(tempFile, IO.Path.GetExtension(savePath))
        FileIO.FileSystem.DeleteFile(tempFile)

        Do While (quality > 10 And szMb > limit)

            If FileIO.FileSystem.FileExists(fNameOutput) Then FileIO.FileSystem.DeleteFile(fNameOutput, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
            ' Each try re-encodes the original imageFile, so losses do not stack between passes; a
            ' 0 from a failed read also ends the loop.
            szMb = convertImageFile(imageFile, fNameOutput, newImageSize, quality)

            quality -= 10
        Loop

        FileIO.FileSystem.CopyFile(fNameOutput, savePath, True)
        FileIO.FileSystem.DeleteFile(fNameOutput, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)

        Return szMb

    End Function

    ''' <summary>
    ''' Returns the saved size in megabytes, or 0 if the source cannot be read. An empty newBMSize
    ''' keeps the pixel size; JPEG gets the quality value, TIFF gets LZW, other formats use encoder
    ''' defaults.
    ''' </summary>
    Private Function convertImageFile(imageFile As String, savePath As String, newBMSize As SizeF, Optional quality As Int32 = 100) As Single
        Dim oldImage As Image = Nothing
        Dim FS As FileStream = Nothing
        Dim oldImgDisplay As Bitmap
        Try
            FS = New FileStream(imageFile, FileMode.Open, FileAccess.Read)
            oldImage = Image.FromStream(FS, True, True)
            ' The Bitmap copy is taken before the Finally closes the stream.
            oldImgDisplay = New Bitmap(oldImage)
        Catch ex As Exception
            Return 0
        Finally
            If Not FS Is Nothing Then FS.Close()
        End Try

        If FileIO.FileSystem.FileExists(savePath) Then
            FileIO.FileSystem.DeleteFile(savePath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)
        End If


        Dim newBMap As Bitmap
        If newBMSize.IsEmpty Then
            newBMap = oldImgDisplay
        Else
            newBMap = Resize.resizeBmap(oldImgDisplay, newBMSize)
        End If

        Dim qualityAdjust As New Imaging.EncoderParameters(1)
        If isJpeg(savePath) Then
            qualityAdjust.Param(0) = New EncoderParameter(Encoder.Quality, CLng(quality))
        ElseIf isTiff(savePath) Then
            qualityAdjust.Param(0) = New EncoderParameter(Encoder.Compression, CLng(EncoderValue.CompressionLZW))
        Else
            qualityAdjust = Nothing
        End If

        ' Copying property items carries metadata such as EXIF tags into the output.
        For Each item As PropertyItem In oldImage.PropertyItems
            newBMap.SetPropertyItem(item)
        Next

        ' Both the encoder and its parameters follow savePath's extension.
        newBMap.Save(savePath, getCodec(savePath), qualityAdjust)


        oldImage.Dispose()
        oldImgDisplay.Dispose()
        newBMap.Dispose()
        Return FileIO.FileSystem.GetFileInfo(savePath).Length / 1024 / 1024

    End Function

    Friend Function resizeBmap(oldBmap As Bitmap, targetSize As SizeF) As Bitmap
        ' Example: a 4000x3000 source fitted to 800x800 becomes 800x600, drawn with bicubic
        ' interpolation.
        Dim newSize As SizeF = setImageSize(oldBmap, targetSize)

        Dim result As Bitmap = New Bitmap(CType(newSize.Width, Integer), CType(newSize.Height, Integer))

        If oldBmap.HorizontalResolution > 0 Then result.SetResolution(oldBmap.HorizontalResolution, oldBmap.VerticalResolution)
        Dim g As Graphics = Graphics.FromImage(result)

        g.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        g.DrawImage(oldBmap, 0, 0, CType(newSize.Width, Integer), CType(newSize.Height, Integer))

        g.Dispose()
        Return result
    End Function

    ''' <summary>
    ''' Returns a square canvas with the whole image centred in it; thumbSize 100 and aspect 2 draws
    ''' it 100x50 at y=25, aspect 0.5 draws it 50x100 at x=25.
    ''' </summary>
    Friend Function makeThumbnail(fn As String, thumbSize As Int32) As Bitmap
        'create Images
        Dim ThumbBitMap As Bitmap
        Dim FullSizedBitmap As Bitmap = CType(Bitmap.FromFile(fn), Bitmap)

        ThumbBitMap = New Bitmap(thumbSize, thumbSize)

        ThumbBitMap.SetResolution(72, 72)
        Dim g As Graphics = Graphics.FromImage(ThumbBitMap)
        If aspectRatio(FullSizedBitmap) > 1 Then
            'landscape
            g.DrawImage(FullSizedBitmap, 0, CType((thumbSize - thumbSize / aspectRatio(FullSizedBitmap)) / 2, Single), thumbSize, CType(thumbSize / aspectRatio(FullSizedBitmap), Single))

        Else
            g.DrawImage(FullSizedBitmap, CType((thumbSize - thumbSize * aspectRatio(FullSizedBitmap)) / 2, Single), 0, CType(thumbSize * aspectRatio(FullSizedBitmap), Single), thumbSize)
        End If
        g.Dispose()

        FullSizedBitmap.Dispose()
        Return ThumbBitMap
    End Function


    ''' <summary>
    ''' Keeps the aspect ratio: an image wider in proportion than the box is width-bound, otherwise
    ''' height-bound. Example: 4000x3000 (1.333) in 1000x500 (2.0) is height-bound, giving 667x500
    ''' after rounding.
    ''' </summary>
    Friend Function setImageSize(bitmap As Bitmap, imgSize As SizeF) As SizeF
        Dim newImgSize As SizeF
        If aspectRatio(bitmap) > imgSize.Width / imgSize.Height Then
            'constrained by total width
            newImgSize.Width = imgSize.Width
            newImgSize.Height = CType(newImgSize.Width / aspectRatio(bitmap), Int32)
        Else
            newImgSize.Height = imgSize.Height
            newImgSize.Width = CType(newImgSize.Height * aspectRatio(bitmap), Int32)
        End If
        Return newImgSize
    End Function

    ''' <summary>
    ''' Returns 0 if the file cannot be opened as a bitmap.
    ''' </summary>
    Friend Function getAspectRatio(imagefile As String) As Single
        Dim bm As Bitmap
        Try
            bm = New Bitmap(imagefile)
        Catch ex As Exception
            Return 0
        End Try
        getAspectRatio = aspectRatio(bm)
        bm.Dispose()
    End Function

    Friend Function aspectRatio(bitmap As Bitmap) As Single
        Return CType(bitmap.Width / bitmap.Height, Single)
    End Function

    Friend Function isJpeg(fName As String) As Boolean
        Return Path.GetExtension(fName) = ".jpg" Or Path.GetExtension(fName) = ".jpeg"
    End Function
    Friend Function isTiff(fName As String) As Boolean
        Return Path.GetExtension(fName) = ".tif" Or Path.GetExtension(fName) = ".tiff"
    End Function

    Friend Function getCodec(imageFile As String) As Imaging.ImageCodecInfo
        ' The extension becomes the MIME subtype, so .png gives image/png, with .jpg and .tif
        ' mapped to jpeg and tiff first; Nothing is returned if no installed encoder matches.
        Dim fileType As String = Path.GetExtension(imageFile).ToLower.TrimStart("."c)

        If isJpeg(imageFile) Then fileType = "jpeg"
        If isTiff(imageFile) Then fileType = "tiff"

        For Each codec As Imaging.ImageCodecInfo In Imaging.ImageCodecInfo.GetImageEncoders
            If codec.MimeType = "image/" + fileType Then
                Return codec
            End If
        Next
        Return Nothing
    End Function

End Module
