' Displays image files in a PictureBox. A single file goes through the show overloads to showImage
' and getBitmap, which loads it, fits it to the box when resizing is on, and turns it by its EXIF
' orientation. showCollection lays out two to nine files on one grid bitmap. It gives each
' clsImageComponent a size and position, then calls show on each one. Settings held in the fields,
' such as the file, resize flag, colour management and margins, persist between calls and apply to
' the next display.
Option Compare Text


Public Class clsImage
    Private iPicBox As PictureBox = Nothing

    Private iImageFile As String = ""
    ''' <summary>
    ''' Passed to Image.FromStream as the embedded colour management flag.
    ''' </summary>
    Private iUseICM As Boolean = True
    ''' <summary>
    ''' The margins and gutter are read only by showCollection, which subtracts the margins from the
    ''' box and leaves gutters between cells.
    ''' </summary>
    Private iLeftMargin As Int32 = 0
    Private iRightMargin As Int32 = 0
    Private iTopMargin As Int32 = 0
    Private iBottomMargin As Int32 = 0
    Private iGutter As Int32 = 0
    ''' <summary>
    ''' When True, single images are fitted to the picture box; when False an empty size is passed
    ''' on and the image keeps its own pixel size.
    ''' </summary>
    Private iResize As Boolean = True

    Private iImageWidth As Int32
    Private iImageHeight As Int32

    Public WriteOnly Property imageFile As String
        Set(ByVal value As String)
            iImageFile = value
        End Set
    End Property

    Public WriteOnly Property useICM As Boolean
        Set(ByVal value As Boolean)
            iUseICM = value
        End Set
    End Property

    Public WriteOnly Property backColour As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            ' Writes straight to the picture box, which the constructor always assigns.
            iPicBox.BackColor = value
        End Set
    End Property

    Public ReadOnly Property picBox As PictureBox
        Get
            Return iPicBox
        End Get
    End Property

    ''' <summary>
    ''' The gutter defaults to 40 here, although the field starts at 0.
    ''' </summary>
    Public Sub New(picBox As PictureBox, Optional leftMargin As Int32 = 0, Optional rightMargin As Int32 = 0, Optional topMargin As Int32 = 0, Optional bottomMargin As Int32 = 0, Optional gutter As Int32 = 40, Optional resizeImage As Boolean = True)
        iPicBox = picBox
        iPicBox.BackColor = Color.Black
        iLeftMargin = leftMargin
        iRightMargin = rightMargin
        iTopMargin = topMargin
        iBottomMargin = bottomMargin
        iGutter = gutter
        iResize = resizeImage
    End Sub
    
    Public Function show() As Boolean
        Return showImage()
    End Function

    ''' <summary>
    ''' The file and resize values passed to these overloads are stored, so they also apply to later
    ''' calls of show with no arguments.
    ''' </summary>
    Public Function show(resize As Boolean) As Boolean
        iResize = resize
        Return showImage()
    End Function

    Public Function show(imagefile As String) As Boolean
        iImageFile = imagefile
        Return showImage()
    End Function

    Public Function show(imagefile As String, resize As Boolean) As Boolean
        iImageFile = imagefile
        iResize = resize
        Return showImage()
    End Function

    ''' <summary>
    ''' Returns False when the file is missing or cannot be read; the picture box image is then set
    ''' to Nothing.
    ''' </summary>
    Private Function showImage() As Boolean
        'display a single image in a picture box
        Dim bmapSize As New SizeF
        If iResize Then bmapSize = iPicBox.Size

        Dim bMap As Bitmap = getBitmap(iImageFile, bmapSize)
        iPicBox.Image = bMap
        Return bMap IsNot Nothing
    End Function

    Friend Function getBitmap(imgfile As String, newBMsize As SizeF) As Bitmap

        Dim oldImage As Image = Nothing
        Dim orientation As Int32 = 0

        ' A missing file returns Nothing with no message, unlike a read error below.
        If Not FileIO.FileSystem.FileExists(imgfile) Then Return Nothing

        Dim FS As IO.FileStream = Nothing
        Dim oldImgDisplay As Bitmap
        Try
            FS = New IO.FileStream(imgfile, IO.FileMode.Open, IO.FileAccess.Read)
            oldImage = Image.FromStream(FS, iUseICM, True)

            'get orientation
            For Each item As System.Drawing.Imaging.PropertyItem In oldImage.PropertyItems
                ' Tag 0x112 is the EXIF Orientation tag; only the first byte of its value is read,
                ' and 0 remains if the tag is absent.
                If item.Id = &H112 Then
                    orientation = item.Value(0)
                    Exit For
                End If
            Next

            oldImgDisplay = New Bitmap(oldImage)

        Catch ex As Exception
            ' The error is shown to the user and Nothing is returned, so showImage reports False.
            MsgBox("Error displaying " + imgfile + vbCr + ex.Message)
            Return Nothing
        Finally
            ' The stream stays open until the copy above: the image is read from it lazily.
            If oldImage IsNot Nothing Then oldImage.Dispose()
            If FS IsNot Nothing Then FS.Close()
        End Try

        iPicBox.SizeMode = PictureBoxSizeMode.CenterImage

        Dim newBMap As Bitmap
        ' A 90 or 270 degree turn below swaps the sides, so the fit uses the swapped box.
        If orientation = 6 Or orientation = 8 Then newBMsize = New SizeF(newBMsize.Height, newBMsize.Width)
        If newBMsize.IsEmpty Then
            ' An empty size, both sides zero, gives a full-size copy, so the source bitmap can be
            ' disposed just after.
            newBMap = New Bitmap(oldImgDisplay)
        Else
            newBMap = Resize.resizeBmap(oldImgDisplay, newBMsize)
        End If
        oldImgDisplay.Dispose()

        'rotate according to exif orientation flag
        Select Case orientation
            Case 3 'rotate 180
                newBMap.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Case 6 'rotate 90
                newBMap.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Case 8 'rotate 270
                newBMap.RotateFlip(RotateFlipType.Rotate270FlipNone)

        End Select

        Return newBMap

    End Function

    ''' <summary>
    ''' Returns False for an empty collection and hands a single item to show. Collection indexes
    ''' start at 1.
    ''' </summary>
    Public Function showCollection(col As Collection) As Boolean
        'display several images on one bitmap
        Dim imgCol As New Collection

        If col.Count = 0 Then Return False

        If col.Count = 1 Then Return show(col(1))

        'create bitmap to hold all images
        Dim gridSize As SizeF = New SizeF(iPicBox.Width - iLeftMargin - iRightMargin, iPicBox.Height - iTopMargin - iBottomMargin)
        ' The grid bitmap is the picture box size minus the margins, created with the parent
        ' control's graphics.
        iPicBox.Image = New Bitmap(CType(gridSize.Width, Int32), CType(gridSize.Height, Int32), iPicBox.Parent.CreateGraphics())

        For i As Int32 = 1 To col.Count
            Dim cIMG As New clsImageComponent(Me, CStr(col(i)))
            imgCol.Add(cIMG)
        Next

        Dim x As Int32 = 0
        Dim y As Int32 = 0

        Select Case col.Count
            Case 2, 3   '1 row
                ' Example: width 1000, gutter 40 and three images give cellWidth CInt(920/3) =
                ' 307.
                Dim cellWidth As Int32 = CInt((gridSize.Width - iGutter * (imgCol.Count - 1)) / imgCol.Count)
                Dim rowWidth As Int32

                'get total width of all images at 40% of full height
                For Each cImg As clsImageComponent In imgCol
                    ' First pass: each image is sized at most cellWidth wide and 40% of the grid
                    ' height, and what setSize returns is summed into rowWidth.
                    rowWidth += cImg.setSize(cellWidth, CSng(gridSize.Height * 0.4), 0, 0)
                Next

                'scale to fit total width
                For Each cimg As clsImageComponent In imgCol
                    ' Second pass: the width left over after gutters and rowWidth is shared
                    ' equally, and x moves on by each image's width plus one gutter.
                    cimg.setSize(cimg.imageSize.Width + (gridSize.Width - iGutter * (imgCol.Count - 1) - rowWidth) / imgCol.Count, gridSize.Height, x, 0)
                    x = CInt(x + cimg.imageSize.Width + iGutter)
                Next

            Case 4          '2 rows of 2
                For Each cImg As clsImageComponent In imgCol
                    cImg.setSize((gridSize.Width - iGutter) / 2, (gridSize.Height - iGutter) / 2, x, y)
                    x = CInt(x + (gridSize.Width / 2))

                    ' With width 1000, x is 500 after the first image (250 < 500) and 1000 after
                    ' the second (500 >= 500). x then resets to 0 and y moves to half the height.
                    If (x / 2) >= CInt(gridSize.Width / 2) Then
                        x = 0
                        y = CInt(gridSize.Height / 2)
                    End If
                Next

            Case 5          '3 
                ' Five images form an X on a three-by-three grid: the four corners and the centre.
                ' Collection items are Object, so these setsize calls bind at run time.
                imgCol(1).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, 0, 0)
                imgCol(2).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, gridSize.Width * 2 / 3, 0)
                imgCol(3).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, gridSize.Width / 3, gridSize.Height / 3)
                imgCol(4).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, 0, gridSize.Height * 2 / 3)
                imgCol(5).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, gridSize.Width * 2 / 3, gridSize.Height * 2 / 3)

            Case 6          '2 rows of 3
                For Each cImg As clsImageComponent In imgCol
                    cImg.setSize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter) / 2, x, y)
                    x = CInt(x + (gridSize.Width / 3))
                    ' The one-pixel allowance absorbs rounding: with width 1000, x goes 333, 666,
                    ' 999, and 999 >= 999 starts the second row.
                    If x >= gridSize.Width - 1 Then
                        x = 0
                        y = CInt(gridSize.Height / 2)
                    End If
                Next

            ' Seven images: a full top row, one centred image, then a full bottom row.
            Case 7
                'row 1
                For i As Int32 = 1 To 3
                    imgCol(i).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, x, 0)
                    x = CInt(x + (gridSize.Width / 3))
                Next

                '1x2x1
                imgCol(4).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, gridSize.Width / 3, gridSize.Height / 3)

                x = 0
                'row 3
                For i As Int32 = 5 To 7
                    imgCol(i).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, x, gridSize.Height * 2 / 3)
                    x = CInt(x + (gridSize.Width / 3))
                Next

            ' Eight images: the middle row has images at left and right with the centre left
            ' empty.
            Case 8
                'row 1
                For i As Int32 = 1 To 3
                    imgCol(i).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, x, 0)
                    x = CInt(x + (gridSize.Width / 3))
                Next

                '1x2x1
                imgCol(4).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, 0, gridSize.Height / 3)
                imgCol(5).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, gridSize.Width * 2 / 3, gridSize.Height / 3)

                x = 0
                'row 3
                For i As Int32 = 6 To 8
                    imgCol(i).setsize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, x, gridSize.Height * 2 / 3)
                    x = CInt(x + (gridSize.Width / 3))
                Next

            Case 9
                For Each cImg As clsImageComponent In imgCol
                    cImg.setSize((gridSize.Width - iGutter * 2) / 3, (gridSize.Height - iGutter * 2) / 3, x, y)
                    x = CInt(x + (gridSize.Width / 3))
                    If x >= gridSize.Width - 1 Then
                        x = 0
                        ' Each wrap moves y down a third of the grid height, giving three rows of
                        ' three.
                        y = CInt(y + gridSize.Height / 3)
                    End If
                Next

        End Select

        ' Counts above nine match no case, so their components get no size or position before show
        ' is called.
        For Each cImg As clsImageComponent In imgCol
            cImg.show()
        Next
        Return True

    End Function

End Class
