' Shows one user-chosen image twice, once through a clsImage with useICM left as constructed and
' once with useICM set to False, each drawn into its own picture box inside a panel. Load measures
' margins and border sizes from the designer layout, sets tooltips, then calls showImage.
' showImage picks the file, feeds both clsImage objects and calls resizeForm, which places the
' panels by aspect ratio and redraws both. A double-click repeats the selection, and cancelling it
' closes the form.
Option Compare Text
Public Class mainForm

    Inherits System.Windows.Forms.Form
    Private Const gutter As Integer = 10
    ''' <summary>
    ''' Width divided by height of the loaded image. Above 1 the panels are stacked; otherwise they
    ''' sit side by side.
    ''' </summary>
    Dim aspectRatio As Single = 1

    '-----------------------------------------------------------------------
    Private ICMon, ICMoff As clsImage

    ''' <summary>
    ''' Margins are taken from picICMon's designer position inside pnlICMon. Borders are the outer
    ''' size minus the client size.
    ''' </summary>
    Private marginTop, marginSide, marginBottom, FormBorderTop, FormBorderSide As Integer
    Private Sub mainForm_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick, pnlICMoff.DoubleClick, pnlICMon.DoubleClick, lblICMon.DoubleClick, lblICMoff.DoubleClick, picICMon.DoubleClick, picICMoff.DoubleClick
        ' A cancelled dialog returns False, so cancelling on any double-click closes the form.
        If Not showImage() Then Me.Close()
    End Sub

    Private Sub mainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With picICMon
            marginSide = .Left
            marginTop = .Top
            marginBottom = (pnlICMon.Height) - .Height - .Top
        End With
        FormBorderTop = Me.Height - Me.ClientRectangle.Height
        FormBorderSide = Me.Width - Me.ClientRectangle.Width

        Dim s As String = "Double click anywhere to select a new image"
        ToolTip.SetToolTip(Me, s)
        ToolTip.SetToolTip(pnlICMon, s)
        ToolTip.SetToolTip(lblICMon, s)
        ToolTip.SetToolTip(pnlICMoff, s)
        ToolTip.SetToolTip(lblICMoff, s)

        ' The result is ignored, so cancelling at startup leaves an empty form open.
        Call showImage()
    End Sub
    '=========================================================================================
    Private Function showImage() As Boolean
        Dim imageFile As String = ""
        Dim fileChooser As New OpenFileDialog

        With fileChooser
            .InitialDirectory = My.Application.Info.DirectoryPath
            .Filter = "image files|*.jpg;*.tiff;*.bmp;*.jpeg;*.tif"
            If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                Return False
            End If
            imageFile = .FileName
        End With

        ICMon = New clsImage(picICMon, 0, 0, 0, 0, 40, True)  'places and scales image into defined rectangle, maintaining scale and alignment
        ICMoff = New clsImage(picICMoff, 0, 0, 0, 0, 40, True)  'places and scales image into defined rectangle, maintaining scale and alignment

        Me.Cursor = Cursors.WaitCursor
        ' ... and show them both       
        With ICMon
            .imageFile = imageFile
            ' A file that cannot be read has been reported by show: pick another.
            If Not .show(True) Then
                Me.Cursor = Cursors.Default
                ' Recursion reopens the chooser, and its result is passed straight back.
                ' Cancelling there returns False to the caller. Each unreadable pick adds one call
                ' level.
                Return showImage()
            End If
            ' For example, a 1600×1200 image gives 1.333 and the stacked layout.
            aspectRatio = .picBox.Image.Width / .picBox.Image.Height
        End With
        With ICMoff
            .imageFile = imageFile
            .useICM = False
            ' The result is not checked, because the same file was just read successfully above.
            .show(True)
        End With
        resizeForm()
        Me.Cursor = Cursors.Default
        Return True
    End Function
    '=========================================================================================
    Private Sub mainForm_Resize(ByVal sender As Object, ByVal e As EventArgs)
        resizeForm()
    End Sub
    '-----------------------------------------------------------------------------
    Private Sub resizeForm()
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub
        ' Detached so that setting Height and Width below cannot re-enter this method. It is
        ' reattached at the end; that is the first point where mainForm_Resize gets wired.
        RemoveHandler Me.Resize, AddressOf mainForm_Resize

        pnlICMon.Top = 0
        pnlICMon.Left = 0

        If aspectRatio > 1 Then
            Me.Height = My.Computer.Screen.WorkingArea.Height
            pnlICMon.Height = Me.ClientRectangle.Height / 2
            ' For example, picture height 400, ratio 1.5 and marginSide 8 give 600 + 16 = 616.
            pnlICMon.Width = picICMon.Height * aspectRatio + marginSide * 2
            pnlICMoff.Top = pnlICMon.Height
            pnlICMoff.Left = 0
            Me.Width = pnlICMon.Width + 5

        Else  ' portrait
            Me.Height = My.Computer.Screen.WorkingArea.Height
            pnlICMon.Height = Me.ClientRectangle.Height
            pnlICMon.Width = picICMon.Height * aspectRatio + marginSide * 2
            pnlICMoff.Top = 0
            pnlICMoff.Left = pnlICMon.Width
            Me.Width = pnlICMon.Width * 2 + 5

        End If
        pnlICMoff.Width = pnlICMon.Width
        pnlICMoff.Height = pnlICMon.Height
        ' Both images are redrawn to fit the new panel sizes.
        ICMon.show(True)
        ICMoff.show(True)
        CenterToScreen()
        AddHandler Me.Resize, AddressOf mainForm_Resize
    End Sub

End Class
