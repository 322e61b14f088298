''' <summary>
''' Loads one bitmap through its parent, fits it into a cell with Resize.setImageSize, and draws it
''' centred in that cell onto the parent picture box's image. setSize must run before show, because
''' show uses the cell size and position that setSize stores.
''' </summary>
Public Class clsImageComponent
    Private iParent As clsImage = Nothing

    Private iBitMap As Bitmap = Nothing
    Private iCellSize As SizeF
    Private iImageSize As SizeF
    Private iPosition As PointF

    Public ReadOnly Property imageSize() As SizeF
        Get
            Return iImageSize
        End Get
    End Property

    Public Sub New(ByVal parent As clsImage, ByVal filePath As String)
        iParent = parent
        iBitMap = iParent.getBitmap(filePath, iImageSize)
    End Sub

    Public Function setSize(ByVal width As Single, ByVal height As Single, ByVal x As Int32, ByVal y As Int32) As Single
        'fit the image into its cell, keeping its aspect ratio
        iCellSize = New SizeF(width, height)
        iPosition = New PointF(x, y)
        iImageSize = Resize.setImageSize(iBitMap, iCellSize)
        Return iImageSize.Width
    End Function

    Public Sub show()
        'calculate the position of the image to be displayed
        Dim x As Single = iPosition.X + (iCellSize.Width - iImageSize.Width) / 2
        Dim y As Single = iPosition.Y + (iCellSize.Height - iImageSize.Height) / 2
        Dim g As Graphics = Graphics.FromImage(iParent.picBox.Image)
        g.DrawImage(iBitMap, x, y, iImageSize.Width, iImageSize.Height)
        g.Dispose()


    End Sub

End Class
