''' <summary>
''' Tests for clsImage display, Resize.resizeImageToLimit and mainForm's private resizeForm. Every
''' image comes from newImageFile as a solid red bitmap in a temp file and is shown in a picture box
''' that newPicBox places on a form. Single images are checked by the size of the shown image,
''' collections by sampling pixels of the composed bitmap, and resized files by their saved format.
''' The panel test writes mainForm's private fields by reflection before calling resizeForm, so
''' renaming those fields makes GetField return Nothing and the test throw.
''' </summary>
Public Class clsImageTests

    ' A picture box on a form, since showCollection draws through iPicBox.Parent.
    Private Function newPicBox(width As Int32, height As Int32) As PictureBox
        Dim form As New Form
        Dim picBox As New PictureBox With {.Size = New Size(width, height)}
        form.Controls.Add(picBox)
        Return picBox
    End Function

    ''' <summary>
    ''' The format's name becomes the extension, so a JPEG lands at the temp name plus ".Jpeg".
    ''' </summary>
    Private Function newImageFile(width As Int32, height As Int32, format As Imaging.ImageFormat) As String
        Dim path As String = IO.Path.GetTempFileName() + "." + format.ToString()
        Using bmap As New Bitmap(width, height), g As Graphics = Graphics.FromImage(bmap)
            ' Every pixel is red, which the grid test compares by ToArgb.
            g.Clear(Color.Red)
            bmap.Save(path, format)
        End Using
        Return path
    End Function

    <Fact>
    Public Sub bothPanelsShowTheFileFittedWithAndWithoutICM()
        Dim file As String = newImageFile(600, 400, Imaging.ImageFormat.Jpeg)
        Dim ICMon As New clsImage(newPicBox(300, 300), 0, 0, 0, 0, 40, True)
        Dim ICMoff As New clsImage(newPicBox(300, 300), 0, 0, 0, 0, 40, True)
        ICMon.imageFile = file
        ' A 600 x 400 file fitted into a 300 x 300 box scales by 0.5 to 300 x 200.
        Assert.True(ICMon.show(True))
        ICMoff.imageFile = file
        ' useICM is switched off before show, so both panels load the same file and differ only in
        ' ICM.
        ICMoff.useICM = False
        Assert.True(ICMoff.show(True))

        Assert.Equal(New Size(300, 200), ICMon.picBox.Image.Size)
        Assert.Equal(New Size(300, 200), ICMoff.picBox.Image.Size)
    End Sub

    <Fact>
    Public Sub showFitsLandscapeToWidthAndPortraitToHeightOrShowsFullSize()
        Dim img As New clsImage(newPicBox(300, 300))
        img.show(newImageFile(600, 400, Imaging.ImageFormat.Jpeg), True)
        Assert.Equal(New Size(300, 200), img.picBox.Image.Size)
        ' Portrait fits to height: 400 x 600 scaled by 0.5 gives 200 x 300.
        img.show(newImageFile(400, 600, Imaging.ImageFormat.Jpeg), True)
        Assert.Equal(New Size(200, 300), img.picBox.Image.Size)
        ' With False the file is shown at its own 600 x 400, larger than the box.
        img.show(newImageFile(600, 400, Imaging.ImageFormat.Bmp), False)
        Assert.Equal(New Size(600, 400), img.picBox.Image.Size)

        ' The named argument makes show without a flag keep the full size.
        Dim fullSize As New clsImage(newPicBox(300, 300), resizeImage:=False)
        fullSize.show(newImageFile(400, 600, Imaging.ImageFormat.Tiff))
        Assert.Equal(New Size(400, 600), fullSize.picBox.Image.Size)
    End Sub

    <Fact>
    Public Sub portraitPanelIsAsWideAsTheFittedImage()
        Dim form As New mainForm
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' What mainForm_Load and showImage set, without the file dialog.
        GetType(mainForm).GetField("ICMon", flags).SetValue(form, New clsImage(form.picICMon))
        GetType(mainForm).GetField("ICMoff", flags).SetValue(form, New clsImage(form.picICMoff))
        GetType(mainForm).GetField("marginSide", flags).SetValue(form, form.picICMon.Left)
        ' With a 0.5 ratio the fitted image is half as wide as the picture box is tall.
        GetType(mainForm).GetField("aspectRatio", flags).SetValue(form, 0.5F)
        GetType(mainForm).GetMethod("resizeForm", flags).Invoke(form, Nothing)

        ' Panel width less a margin on each side should equal that fitted width, within one pixel
        ' of rounding.
        Assert.InRange(form.pnlICMon.Width - 2 * form.picICMon.Left - form.picICMon.Height / 2, -1, 1)
    End Sub

    <Fact>
    Public Sub resizeImageToLimitWritesTheTargetsFormat()
        ' A 1000 x 1000 BMP holds about 4 MB, over the 1 MB limit.
        Dim source As String = newImageFile(1000, 1000, Imaging.ImageFormat.Bmp)
        For Each format As Imaging.ImageFormat In {Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png}
            Dim target As String = IO.Path.GetTempFileName() + "." + format.ToString()
            ' The limit is 1 and the returned value must be above zero and at most 1.
            Assert.InRange(Resize.resizeImageToLimit(source, target, SizeF.Empty, 1), 0.000001F, 1.0F)
            Using saved As Image = Image.FromFile(target)
                ' RawFormat shows the target was written as JPEG or PNG, whatever the BMP source
                ' was.
                Assert.Equal(format, saved.RawFormat)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub showReturnsFalseForAMissingFile()
        Dim img As New clsImage(newPicBox(300, 300))
        ' A missing file gives False and leaves no image in the box.
        Assert.False(img.show(IO.Path.Combine(IO.Path.GetTempPath(), "missing.jpg")))
        Assert.Null(img.picBox.Image)
    End Sub

    <Fact>
    Public Sub showCollectionOfNoneIsFalseAndOfOneShowsIt()
        Dim img As New clsImage(newPicBox(600, 600))
        Dim col As New Collection
        ' An empty Collection has nothing to lay out, so showCollection returns False.
        Assert.False(img.showCollection(col))

        col.Add(newImageFile(200, 100, Imaging.ImageFormat.Bmp))
        Assert.True(img.showCollection(col))
        ' One 200 x 100 item fills the 600 x 600 box by width, giving 600 x 300.
        Assert.Equal(New Size(600, 300), img.picBox.Image.Size)
    End Sub

    ' Square images on a 600 x 600 box with the 40 gutter: points as "x,y" that an image covers,
    ' and points that stay empty.
    <Theory>
    <InlineData(3, "86,300 300,300 513,300", "86,86 193,300")>
    <InlineData(4, "140,140 440,140 140,440 440,440", "290,140 140,290")>
    <InlineData(5, "86,86 486,86 286,286 86,486 486,486", "86,286 286,86")>
    <InlineData(6, "86,140 286,140 486,140 86,440 286,440 486,440", "86,290")>
    <InlineData(7, "86,86 286,86 286,286 86,486 486,486", "86,286 486,286")>
    <InlineData(8, "286,86 86,286 486,286 286,486", "286,286")>
    <InlineData(9, "86,86 286,86 486,86 86,286 286,286 486,486", "186,86 86,186")>
    Public Sub showCollectionLaysOutTheGrid(count As Int32, painted As String, empty As String)
        Dim img As New clsImage(newPicBox(600, 600))
        Dim file As String = newImageFile(100, 100, Imaging.ImageFormat.Bmp)
        Dim col As New Collection
        ' The same file is added count times, so every tile is the same red square.
        For i As Int32 = 1 To count
            col.Add(file)
        Next
        Assert.True(img.showCollection(col))

        Dim composed As Bitmap = CType(img.picBox.Image, Bitmap)
        For Each p As String In painted.Split(" "c)
            Dim xy() As String = p.Split(","c)
            ' A painted point must match red exactly, not just roughly.
            Assert.True(composed.GetPixel(CInt(xy(0)), CInt(xy(1))).ToArgb() = Color.Red.ToArgb(), "painted at " + p)
        Next
        For Each p As String In empty.Split(" "c)
            Dim xy() As String = p.Split(","c)
            ' Empty points have alpha 0, so the composed bitmap's background and gutters stay
            ' transparent.
            Assert.True(composed.GetPixel(CInt(xy(0)), CInt(xy(1))).A = 0, "empty at " + p)
        Next
    End Sub

End Class
