' Builds a window at runtime that lists the images of one folder as thumbnails, previews the
' selected one at an adjustable zoom and runs a timed slideshow over the list. Choosing a folder
' or a thumbnail size rebuilds the list through LoadThumbnails, and each item's Tag holds the full
' file path that SelectedFile hands to the context-menu, full-screen and copy actions. Selecting
' an item, whether by click, right-click or slideshow tick, loads the preview, which then fits it
' to the panel. Zoom state lives in ZoomFactor and OriginalImage, and every zoom path ends in
' ApplyZoom. Rename and delete change the folder on disk and then rebuild the whole list.
Imports System.Collections.Specialized
Imports System.IO

Public Class Form1
    Private btnBrowse As Button
    Private lvThumbnails As ListView
    Private imgList As ImageList
    Private picPreview As PictureBox
    Private lblInfo As Label
    Private fbd As FolderBrowserDialog
    Private cboThumbSize As ComboBox
    ''' <summary>
    ''' Empty until a folder is chosen; LoadThumbnails does nothing while it is empty.
    ''' </summary>
    Private CurrentFolder As String = ""
    Private cmsThumbs As ContextMenuStrip
    Private mnuOpenFolder As ToolStripMenuItem
    Private mnuRename As ToolStripMenuItem
    Private mnuDelete As ToolStripMenuItem
    Private mnuRecycleBin As ToolStripMenuItem
    Private mnuCopyImage As ToolStripMenuItem
    Private btnSlideShow As Button
    Private btnStopSlideShow As Button
    Private slideTimer As Timer
    ''' <summary>
    ''' Index of the item the slideshow last showed; -1 means the next tick shows item 0.
    ''' </summary>
    Private slideIndex As Integer = -1
    ''' <summary>
    ''' Milliseconds between slides, read once when the timer is created.
    ''' </summary>
    Private slideDelay As Integer = 3000
    Private pnlPreview As Panel
    Private btnZoomIn As Button
    Private btnZoomOut As Button
    Private btnFit As Button
    Private btnActual As Button
    Private lblZoom As Label
    ''' <summary>
    ''' Scale from image pixels to preview pixels; 1.0 shows the image at actual size.
    ''' </summary>
    Private ZoomFactor As Double = 1.0
    ''' <summary>
    ''' The same object as picPreview.Image while a preview is shown, so disposing either one
    ''' disposes both.
    ''' </summary>
    Private OriginalImage As Image
    ''' <summary>
    ''' Lower-case extensions; LoadThumbnails lowers each file's extension before comparing, so
    ''' ".JPG" also matches.
    ''' </summary>
    Private ReadOnly SupportedExtensions As String() = {
            ".jpg", ".jpeg", ".png", ".bmp", ".gif", ".tif", ".tiff", ".ico"
        }

    Public Sub New()
        InitializeComponent()
        Me.Text = "Image Thumbnail Viewer 0.01"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Font = New System.Drawing.Font("Consolas", 10)
        ' Set after the font: Mono scales the form for the new font under AutoScaleMode.Font.
        Me.Size = New Size(1000, 660)
        ' KeyPreview lets Form1_KeyDown see keys before the focused control does, so the shortcuts
        ' work while the list has focus.
        Me.KeyPreview = True
        AddHandler Me.KeyDown, AddressOf Form1_KeyDown
        CreateControls()
    End Sub

    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Escape
                BtnStopSlideShow_Click(Nothing, EventArgs.Empty)

            Case Keys.F5
                BtnSlideShow_Click(Nothing, EventArgs.Empty)

            ' D0 is the top-row zero key, while Add and Subtract below are the numeric keypad
            ' keys.
            Case Keys.D0
                BtnActual_Click(Nothing, EventArgs.Empty)

            Case Keys.F
                BtnFit_Click(Nothing, EventArgs.Empty)

            Case Keys.Add
                BtnZoomIn_Click(Nothing, EventArgs.Empty)

            Case Keys.Subtract
                BtnZoomOut_Click(Nothing, EventArgs.Empty)

        End Select
    End Sub

    Private Sub CreateControls()
        btnBrowse = New Button()
        btnBrowse.Text = "Browse Image Folder"
        btnBrowse.Location = New Point(10, 10)
        btnBrowse.Size = New Size(170, 40)
        AddHandler btnBrowse.Click, AddressOf BtnBrowse_Click

        btnSlideShow = New Button()
        btnSlideShow.Text = "Start Slideshow"
        btnSlideShow.Location = New Point(320, 10)
        btnSlideShow.Size = New Size(140, 40)
        AddHandler btnSlideShow.Click, AddressOf BtnSlideShow_Click

        btnStopSlideShow = New Button()
        btnStopSlideShow.Text = "Stop"
        btnStopSlideShow.Location = New Point(470, 10)
        btnStopSlideShow.Size = New Size(90, 40)
        btnStopSlideShow.Enabled = False
        AddHandler btnStopSlideShow.Click, AddressOf BtnStopSlideShow_Click

        btnZoomIn = New Button()
        btnZoomIn.Text = "+"
        btnZoomIn.Location = New Point(580, 10)
        btnZoomIn.Size = New Size(45, 40)

        btnZoomOut = New Button()
        btnZoomOut.Text = "-"
        btnZoomOut.Location = New Point(630, 10)
        btnZoomOut.Size = New Size(45, 40)

        btnFit = New Button()
        btnFit.Text = "Fit"
        btnFit.Location = New Point(680, 10)
        btnFit.Size = New Size(70, 40)

        btnActual = New Button()
        btnActual.Text = "100%"
        btnActual.Location = New Point(760, 10)
        btnActual.Size = New Size(80, 40)

        lblZoom = New Label()
        lblZoom.Text = "100%"
        lblZoom.Location = New Point(850, 18)
        lblZoom.Size = New Size(80, 25)

        AddHandler btnZoomIn.Click, AddressOf BtnZoomIn_Click
        AddHandler btnZoomOut.Click, AddressOf BtnZoomOut_Click
        AddHandler btnFit.Click, AddressOf BtnFit_Click
        AddHandler btnActual.Click, AddressOf BtnActual_Click

        Me.Controls.Add(btnZoomIn)
        Me.Controls.Add(btnZoomOut)
        Me.Controls.Add(btnFit)
        Me.Controls.Add(btnActual)
        Me.Controls.Add(lblZoom)

        slideTimer = New Timer()
        slideTimer.Interval = slideDelay
        AddHandler slideTimer.Tick, AddressOf SlideTimer_Tick

        Me.Controls.Add(btnSlideShow)
        Me.Controls.Add(btnStopSlideShow)

        imgList = New ImageList()
        imgList.ImageSize = New Size(96, 96)
        imgList.ColorDepth = ColorDepth.Depth32Bit

        lvThumbnails = New ListView()
        lvThumbnails.Location = New Point(10, 60)
        lvThumbnails.Size = New Size(400, 540)
        lvThumbnails.View = View.LargeIcon
        lvThumbnails.LargeImageList = imgList
        lvThumbnails.SmallImageList = imgList
        lvThumbnails.MultiSelect = False
        AddHandler lvThumbnails.SelectedIndexChanged, AddressOf LvThumbnails_SelectedIndexChanged

        pnlPreview = New Panel()
        pnlPreview.Location = New Point(430, 60)
        pnlPreview.Size = New Size(540, 540)
        pnlPreview.BorderStyle = BorderStyle.FixedSingle
        pnlPreview.AutoScroll = True

        picPreview = New PictureBox()
        picPreview.Location = New Point(0, 0)
        ' StretchImage draws the image at whatever size ApplyZoom gives the box, and the
        ' AutoScroll panel scrolls when that size exceeds it.
        picPreview.SizeMode = PictureBoxSizeMode.StretchImage

        pnlPreview.Controls.Add(picPreview)

        AddHandler picPreview.MouseWheel, AddressOf PicPreview_MouseWheel
        AddHandler picPreview.DoubleClick, AddressOf PicPreview_DoubleClick

        AddHandler lvThumbnails.DoubleClick, AddressOf LvThumbnails_DoubleClick

        AddHandler lvThumbnails.MouseDown,
            AddressOf lvThumbnails_MouseDown

        lblInfo = New Label()
        lblInfo.Location = New Point(10, 602)
        lblInfo.Size = New Size(960, 19)

        cboThumbSize = New ComboBox()
        With cboThumbSize
            .Location = New Point(200, 25)
            .Size = New Size(100, 30)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add("Small")
            .Items.Add("Medium")
            .Items.Add("Large")
            ' Set before the SelectedIndexChanged handler is attached, so no reload runs while the
            ' form is being built.
            .SelectedIndex = 1
        End With
        AddHandler cboThumbSize.SelectedIndexChanged, AddressOf cboThumbSize_SelectedIndexChanged

        fbd = New FolderBrowserDialog()

        mnuOpenFolder = New ToolStripMenuItem("Open Folder")
        mnuRename = New ToolStripMenuItem("Rename")
        mnuDelete = New ToolStripMenuItem("Delete")
        mnuRecycleBin = New ToolStripMenuItem("Open Recycle Bin")
        mnuCopyImage = New ToolStripMenuItem("Copy Image")
        cmsThumbs = New ContextMenuStrip()
        cmsThumbs.Items.Add(New ToolStripSeparator())
        cmsThumbs.Items.Add(mnuRecycleBin)
        cmsThumbs.Items.Add(mnuOpenFolder)
        cmsThumbs.Items.Add(mnuRename)
        cmsThumbs.Items.Add(New ToolStripSeparator())
        cmsThumbs.Items.Add(mnuDelete)

        ' Inserting at 0 puts Copy Image at the top, ahead of the separator, Recycle Bin, Open
        ' Folder, Rename, a second separator and Delete.
        cmsThumbs.Items.Insert(0, mnuCopyImage)
        AddHandler mnuRecycleBin.Click, AddressOf OpenRecycleBin_Click
        AddHandler mnuOpenFolder.Click, AddressOf OpenFolder_Click
        AddHandler mnuRename.Click, AddressOf Rename_Click
        AddHandler mnuDelete.Click, AddressOf Delete_Click
        AddHandler mnuCopyImage.Click, AddressOf CopyImage_Click
        lvThumbnails.ContextMenuStrip = cmsThumbs

        Me.Controls.Add(cboThumbSize)
        Me.Controls.Add(btnBrowse)
        Me.Controls.Add(lvThumbnails)
        Me.Controls.Add(pnlPreview)
        Me.Controls.Add(lblInfo)
    End Sub
    ''' <summary>
    ''' Each wheel notch scales by 10% in the direction of Delta: 1.0 becomes 1.1, then 1.21, and
    ''' one notch back from 1.0 gives about 0.909.
    ''' </summary>
    Private Sub PicPreview_MouseWheel(sender As Object, e As MouseEventArgs)

        If OriginalImage Is Nothing Then Exit Sub

        If e.Delta > 0 Then
            ZoomFactor *= 1.10
        Else
            ZoomFactor /= 1.10
        End If

        If ZoomFactor < 0.1 Then ZoomFactor = 0.1
        ApplyZoom()
    End Sub
    ''' <summary>
    ''' Resizes the picture box rather than the image, so the zoom never alters OriginalImage; an
    ''' 800x600 image at 0.5 becomes a 400x300 box and the label reads 50%.
    ''' </summary>
    Private Sub ApplyZoom()

        If OriginalImage Is Nothing Then Exit Sub

        picPreview.Width = CInt(OriginalImage.Width * ZoomFactor)
        picPreview.Height = CInt(OriginalImage.Height * ZoomFactor)

        lblZoom.Text = CInt(ZoomFactor * 100) & "%"

    End Sub

    ''' <summary>
    ''' No upper limit is applied here; only the zoom-out paths clamp at 0.1.
    ''' </summary>
    Private Sub BtnZoomIn_Click(sender As Object, e As EventArgs)
        ZoomFactor *= 1.25
        ApplyZoom()
    End Sub

    Private Sub BtnZoomOut_Click(sender As Object, e As EventArgs)
        ZoomFactor /= 1.25
        If ZoomFactor < 0.1 Then ZoomFactor = 0.1
        ApplyZoom()
    End Sub

    Private Sub BtnActual_Click(sender As Object, e As EventArgs)
        ZoomFactor = 1
        ApplyZoom()
    End Sub

    Private Sub BtnFit_Click(sender As Object, e As EventArgs)
        FitImageToWindow()
    End Sub

    ''' <summary>
    ''' Takes the smaller of the two axis ratios so the whole image fits, enlarging small images as
    ''' well: a 1000x500 image in a 500x500 client area gives 0.5 and 1.0, so zoom 0.5 and a 500x250
    ''' box.
    ''' </summary>
    Private Sub FitImageToWindow()

        If OriginalImage Is Nothing Then Exit Sub

        Dim scaleX As Double = pnlPreview.ClientSize.Width / OriginalImage.Width
        Dim scaleY As Double = pnlPreview.ClientSize.Height / OriginalImage.Height

        ZoomFactor = Math.Min(scaleX, scaleY)

        ApplyZoom()
    End Sub

    ''' <summary>
    ''' With an item selected, the first tick moves to the item after it; from the last of 5 items
    ''' (index 4) the tick steps to 5 and wraps to 0.
    ''' </summary>
    Private Sub BtnSlideShow_Click(sender As Object, e As EventArgs)

        If lvThumbnails.Items.Count = 0 Then Exit Sub

        If lvThumbnails.SelectedItems.Count > 0 Then
            slideIndex = lvThumbnails.SelectedItems(0).Index
        Else
            ' The first tick steps from -1 to the first item.
            slideIndex = -1
        End If

        slideTimer.Start()

        btnSlideShow.Enabled = False
        btnStopSlideShow.Enabled = True

        lblInfo.Text = "Slideshow running..."
    End Sub

    Private Sub BtnStopSlideShow_Click(sender As Object, e As EventArgs)

        slideTimer.Stop()

        btnSlideShow.Enabled = True
        btnStopSlideShow.Enabled = False

        lblInfo.Text = "Slideshow stopped."

    End Sub

    ''' <summary>
    ''' Selecting the item raises SelectedIndexChanged, which loads the preview; MultiSelect is off,
    ''' so the previous selection is dropped.
    ''' </summary>
    Private Sub SlideTimer_Tick(sender As Object, e As EventArgs)

        If lvThumbnails.Items.Count = 0 Then Exit Sub

        slideIndex += 1

        If slideIndex >= lvThumbnails.Items.Count Then
            slideIndex = 0
        End If

        lvThumbnails.Items(slideIndex).Selected = True
        lvThumbnails.Items(slideIndex).Focused = True
        lvThumbnails.Items(slideIndex).EnsureVisible()
    End Sub

    Private Sub LvThumbnails_DoubleClick(sender As Object, e As EventArgs)

        Dim filePath As String = SelectedFile()
        If String.IsNullOrEmpty(filePath) Then Exit Sub

        ShowFullScreen(filePath)
    End Sub

    Private Sub PicPreview_DoubleClick(sender As Object, e As EventArgs)
        Dim filePath As String = SelectedFile()

        If String.IsNullOrEmpty(filePath) Then Exit Sub

        ShowFullScreen(filePath)
    End Sub

    ''' <summary>
    ''' Opens a separate borderless, maximized, topmost black window showing the file scaled to fit,
    ''' and blocks until Escape or a double-click closes it.
    ''' </summary>
    Private Sub ShowFullScreen(filePath As String)

        Try
            Dim fs As New Form()
            fs.WindowState = FormWindowState.Maximized
            fs.FormBorderStyle = FormBorderStyle.None
            fs.BackColor = Color.Black
            fs.KeyPreview = True
            fs.TopMost = True

            Dim pic As New PictureBox()
            pic.Dock = DockStyle.Fill
            pic.SizeMode = PictureBoxSizeMode.Zoom
            pic.BackColor = Color.Black

            Using img As Image = Image.FromFile(filePath)
                ' The clone outlives the Using block, which disposes the image loaded from the
                ' file; the FormClosed handler below disposes the clone.
                pic.Image = CType(img.Clone(), Image)
            End Using

            fs.Controls.Add(pic)

            AddHandler fs.KeyDown,
        Sub(s, ev)
            If ev.KeyCode = Keys.Escape Then
                fs.Close()
            End If
        End Sub

            AddHandler pic.DoubleClick,
        Sub()
            fs.Close()
        End Sub
            AddHandler fs.FormClosed,
        Sub()
            If pic.Image IsNot Nothing Then
                pic.Image.Dispose()
            End If
        End Sub
            fs.ShowDialog()
            ' Closing a modal form only hides it, so its window and controls are released here.
            fs.Dispose()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Full Screen Viewer",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Puts both the bitmap and the file path on the clipboard, so a paste gives pixels to targets
    ''' that take images and the file to targets that take file drops.
    ''' </summary>
    Private Sub CopyImage_Click(sender As Object, e As EventArgs)

        Dim filePath As String = SelectedFile()

        If String.IsNullOrEmpty(filePath) Then Exit Sub

        Try

            Dim data As New DataObject()


            Using img As Image = Image.FromFile(filePath)
                data.SetImage(CType(img.Clone(), Image))
            End Using

            Dim files As New StringCollection()
            files.Add(filePath)
            data.SetFileDropList(files)

            ' True keeps the data on the clipboard after the application exits.
            Clipboard.SetDataObject(data, True)

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub


    Private Sub OpenRecycleBin_Click(sender As Object, e As EventArgs)
        Try
            Dim psi As New ProcessStartInfo()
            psi.FileName = "explorer.exe"
            ' shell:RecycleBinFolder is the Windows shell name that opens the Recycle Bin in
            ' Explorer.
            psi.Arguments = "shell:RecycleBinFolder"
            psi.UseShellExecute = True

            ' The Using only releases the process handle; it does not wait for Explorer.
            Using p As Process = Process.Start(psi)
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                    "Recycle Bin Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Right-click selects the item under the cursor so the context menu acts on it, which also
    ''' loads it into the preview; a click on empty space keeps the previous selection.
    ''' </summary>
    Private Sub lvThumbnails_MouseDown(sender As Object, e As MouseEventArgs)

        If e.Button <> MouseButtons.Right Then Exit Sub

        Dim clickedItem As ListViewItem = lvThumbnails.GetItemAt(e.X, e.Y)

        If clickedItem IsNot Nothing Then
            clickedItem.Selected = True
            clickedItem.Focused = True
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when nothing is selected; every caller checks with IsNullOrEmpty before
    ''' using the path.
    ''' </summary>
    Private Function SelectedFile() As String

        If lvThumbnails.SelectedItems.Count = 0 Then
            Return Nothing
        End If

        Return lvThumbnails.SelectedItems(0).Tag.ToString()

    End Function

    Private Sub OpenFolder_Click(sender As Object, e As EventArgs)
        Dim filePath = SelectedFile()

        If String.IsNullOrEmpty(filePath) Then Exit Sub

        ' "/select," opens the containing folder with the file highlighted; the path is quoted so
        ' spaces in it survive.
        Using p As Process = Process.Start("explorer.exe", "/select,""" & filePath & """")
        End Using
    End Sub

    Private Sub Rename_Click(sender As Object, e As EventArgs)
        Dim filePath = SelectedFile()
        If String.IsNullOrEmpty(filePath) Then Exit Sub

        Dim currentName As String = Path.GetFileNameWithoutExtension(filePath)
        ' InputBox returns an empty string on Cancel, which the whitespace check below treats as
        ' no rename.
        Dim newName As String = InputBox("Enter a new filename:", "Rename File", currentName)

        If String.IsNullOrWhiteSpace(newName) Then Exit Sub

        ' The old extension is kept: renaming C:\pics\cat.jpg to "dog" targets C:\pics\dog.jpg.
        Dim newFilePath As String = Path.Combine(Path.GetDirectoryName(filePath), newName & Path.GetExtension(filePath))

        If File.Exists(newFilePath) Then
            MessageBox.Show("A file with that name already exists.")
            Exit Sub
        End If

        Try
            File.Move(filePath, newFilePath)
            ' The list is rebuilt from disk, so the renamed file shows in its new sort position
            ' and the selection is cleared.
            LoadThumbnails()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Delete_Click(sender As Object, e As EventArgs)
        Dim filePath As String = SelectedFile()
        If String.IsNullOrEmpty(filePath) Then Exit Sub

        Dim result As DialogResult = MessageBox.Show(
            "Move this image to the Recycle Bin?" & Environment.NewLine &
            Path.GetFileName(filePath),
            "Delete Image",
            MessageBoxButtons.YesNo,
            MessageBoxIcon.Question)

        If result <> DialogResult.Yes Then Exit Sub

        Try
            ' OriginalImage is cleared along with the box because it is the same disposed object,
            ' keeping the zoom handlers from using it.
            If picPreview.Image IsNot Nothing Then
                picPreview.Image.Dispose()
                picPreview.Image = Nothing
                OriginalImage = Nothing
            End If

            ' OnlyErrorDialogs skips Windows' own confirmation, since the Yes/No box above already
            ' asked.
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(
            filePath,
            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
            Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)

            lblInfo.Text = ""
            LoadThumbnails()

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                    "Delete Error",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Error)
        End Try
    End Sub


    Private Sub cboThumbSize_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' Medium and Large both use LargeIcon; only the image size set in LoadThumbnails tells
        ' them apart.
        Select Case cboThumbSize.Text
            Case "Small"
                lvThumbnails.View = View.SmallIcon
            Case Else
                lvThumbnails.View = View.LargeIcon
        End Select

        LoadThumbnails()
    End Sub

    Private Sub BtnBrowse_Click(sender As Object, e As EventArgs)
        If fbd.ShowDialog() = DialogResult.OK Then

            lvThumbnails.Items.Clear()
            imgList.Images.Clear()

            CurrentFolder = fbd.SelectedPath

            LoadThumbnails()

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list and the image list together from the top level of CurrentFolder, stopping
    ''' any slideshow first because slideIndex would point into the old list.
    ''' </summary>
    Private Sub LoadThumbnails()

        If CurrentFolder = "" Then Exit Sub

        slideTimer.Stop()
        btnSlideShow.Enabled = True
        btnStopSlideShow.Enabled = False

        lvThumbnails.BeginUpdate()
        lvThumbnails.Items.Clear()
        imgList.Images.Clear()

        Dim thumbSize As Integer

        Select Case cboThumbSize.Text
            Case "Small"
                thumbSize = 64
            Case "Large"
                thumbSize = 192
            Case Else
                thumbSize = 128
        End Select

        ' Setting ImageSize after the clear means every thumbnail added below is stored at this
        ' size.
        imgList.ImageSize = New Size(thumbSize, thumbSize)

        Dim files As String()
        Try
            files =
            Directory.GetFiles(CurrentFolder) _
          .Where(Function(f)
                     Return SupportedExtensions.Contains(
                         Path.GetExtension(f).ToLower())
                 End Function).ToArray()
        Catch ex As Exception
            ' A folder that cannot be listed or is gone leaves the list empty, and EndUpdate lets it
            ' redraw.
            lvThumbnails.EndUpdate()
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        lblInfo.Text = $"{files.Length} image(s) found"

        Dim index As Integer = 0

        For Each file In files

            Try

                Using img As Image = Image.FromFile(file)
                    ' Both sides are thumbSize, so the thumbnail is stretched to a square whatever
                    ' the image's aspect ratio.
                    Dim thumb As Image = img.GetThumbnailImage(
                    thumbSize,
                    thumbSize,
                    Nothing,
                    IntPtr.Zero)

                    imgList.Images.Add(thumb)

                    ' index counts only images that loaded, so each item's image index matches the
                    ' position its thumbnail just took in imgList.
                    Dim item As New ListViewItem(Path.GetFileName(file), index)

                    item.Tag = file

                    lvThumbnails.Items.Add(item)

                    ' A file that fails to open is skipped by the empty Catch, so the list can
                    ' hold fewer items than the count shown in lblInfo.
                    index += 1
                End Using
            Catch
            End Try

        Next

        lvThumbnails.EndUpdate()

    End Sub

    ''' <summary>
    ''' Also fires when the selection is cleared, which the count check ignores; every load ends
    ''' with a fit-to-window zoom.
    ''' </summary>
    Private Sub LvThumbnails_SelectedIndexChanged(
    sender As Object,
    e As EventArgs)

        If lvThumbnails.SelectedItems.Count = 0 Then Exit Sub

        Dim filePath As String =
        lvThumbnails.SelectedItems(0).Tag.ToString()

        Try

            If picPreview.Image IsNot Nothing Then
                picPreview.Image.Dispose()
                ' OriginalImage is the same object. Both are cleared, so a file that fails to load
                ' below leaves no disposed image to paint or zoom.
                picPreview.Image = Nothing
                OriginalImage = Nothing
            End If

            Using img As Image = Image.FromFile(filePath)

                If OriginalImage IsNot Nothing Then
                    OriginalImage.Dispose()
                End If

                ' The clone lets the Using block dispose the image it loaded from the file while
                ' the preview keeps its own copy.
                OriginalImage = CType(img.Clone(), Image)

                picPreview.Image = OriginalImage

                FitImageToWindow()
            End Using

            Dim fi As New FileInfo(filePath)

            ' N0 adds group separators using the current culture, for example 1234567 bytes shows
            ' as 1,234,567.
            lblInfo.Text =
            $"Name: {fi.Name}    " &
            $"Size: {fi.Length:N0} bytes    " &
            $"Dimensions: {picPreview.Image.Width} x {picPreview.Image.Height}"
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
End Class
