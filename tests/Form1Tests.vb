Imports System.IO
Imports System.Reflection

' Drives the real Form1 as the program starts it, on small images that each test makes itself.
' Modal windows are answered by a Timer that finds them in Application.OpenForms.
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each instance works in its own randomly named temporary folder, and the name contains a
    ''' space, so every path built from it must be quoted where a shell reads it.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "jpg viewer " & Path.GetRandomFileName())
    Private ReadOnly Wide As String = Path.Combine(Folder, "wide.jpg")
    ''' <summary>
    ''' The form is created with the field, before the constructor runs, and is shown only after the
    ''' test files exist.
    ''' </summary>
    Private ReadOnly Viewer As New jpgViewer.Form1()
    Private ReadOnly Thumbs As ListView
    Private ReadOnly Preview As PictureBox
    Private ReadOnly Info As Label
    Private ReadOnly ZoomLabel As Label
    Private ReadOnly SizeBox As ComboBox

    ''' <summary>
    ''' Writes four readable images in four formats, one text file and one .jpg holding text, then
    ''' shows the viewer and finds its controls by type, where each Single call throws unless
    ''' exactly one control matches.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
        SaveImage("wide.jpg", 300, 150, Imaging.ImageFormat.Jpeg)
        SaveImage("tall.PNG", 100, 200, Imaging.ImageFormat.Png)
        SaveImage("square.bmp", 50, 50, Imaging.ImageFormat.Bmp)
        SaveImage("small.gif", 40, 60, Imaging.ImageFormat.Gif)
        File.WriteAllText(Path.Combine(Folder, "notes.txt"), "not listed")
        File.WriteAllText(Path.Combine(Folder, "broken.jpg"), "not an image")
        Viewer.Show()
        Thumbs = Viewer.Controls.OfType(Of ListView)().Single()
        Preview = Viewer.Controls.OfType(Of Panel)().Single().Controls.OfType(Of PictureBox)().Single()
        ' The info label is the one whose text is still empty after Show, and the zoom label is
        ' whichever other label remains, so the form must have exactly two labels.
        Info = Viewer.Controls.OfType(Of Label)().Single(Function(l) l.Text = "")
        ZoomLabel = Viewer.Controls.OfType(Of Label)().Single(Function(l) l IsNot Info)
        SizeBox = Viewer.Controls.OfType(Of ComboBox)().Single()
    End Sub

    ''' <summary>
    ''' The viewer is closed before the folder is deleted recursively, which also removes anything
    ''' the tests wrote there, such as the explorer.exe script and its arguments record.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Viewer.Close()
        Directory.Delete(Folder, True)
    End Sub

    Private Sub SaveImage(name As String, width As Integer, height As Integer, format As Imaging.ImageFormat)
        ' A new Bitmap is blank, and only its width and height matter to the size assertions
        ' below.
        Using bmp As New Bitmap(width, height)
            bmp.Save(Path.Combine(Folder, name), format)
        End Using
    End Sub

    Private Function Button(text As String) As Button
        Return Viewer.Controls.OfType(Of Button)().Single(Function(b) b.Text = text)
    End Function

    Private Function MenuItem(text As String) As ToolStripItem
        Return Thumbs.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = text)
    End Function

    Private Function Field(name As String) As Object
        ' A renamed field makes GetField return Nothing, so GetValue then throws instead of
        ' yielding a value.
        Return GetType(jpgViewer.Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Viewer)
    End Function

    ' Calls a protected On... method, which raises the event to the handlers that Form1 attached.
    Private Shared Sub Raise(target As Object, method As String, e As EventArgs)
        ' The event args are passed as a one-element array because Invoke takes the method's
        ' arguments as an array.
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub

    Private Shared Function Wheel(delta As Integer) As MouseEventArgs
        ' A delta of 120 is one wheel notch; a positive delta scrolls up and a negative one
        ' scrolls down.
        Return New MouseEventArgs(MouseButtons.None, 0, 0, 0, delta)
    End Function

    ' Answers the modal windows that act opens, in turn, and returns how many opened. A window still
    ' open two seconds after the answers ran out is closed and counted once more, so the test fails
    ' instead of hanging.
    Private Shared Function Answering(act As Action, ParamArray answers() As Action(Of Form)) As Integer
        ' The set holds each dialog already answered, so its count picks the next answer and is
        ' also the returned number of windows.
        Dim answered As New HashSet(Of Form)
        Dim waited = 0
        ' A Windows Forms timer ticks on the UI thread, so its ticks fire inside the message loop
        ' of any dialog that act shows modally.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim open = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                               Dim dialog = open.FirstOrDefault(Function(f) Not answered.Contains(f))
                               ' With two answers, the first new modal window gets answers(0) once
                               ' the set holds one entry, and the second gets answers(1); after
                               ' that no new window is answered.
                               If dialog IsNot Nothing AndAlso answered.Count < answers.Length Then
                                   answered.Add(dialog)
                                   answers(answered.Count - 1)(dialog)
                               ElseIf open.Any() Then
                                   ' The wait is counted in 100 ms ticks, and a window still open
                                   ' when the count reaches 20 is closed, with Nothing added so
                                   ' the return value exceeds the expected count.
                                   waited += 1
                                   If waited < 20 Then Exit Sub
                                   answered.Add(Nothing)
                                   open.ForEach(Sub(f) f.Close())
                               End If
                           End Sub
        t.Start()
        ' act returns only after its modal windows close, because ShowDialog runs its own message
        ' loop until then.
        act()
        ' Disposing the timer stops any further ticks from answering windows in later code.
        t.Dispose()
        Return answered.Count
    End Function

    Private Shared Sub Click(dialog As Form, text As String)
        ' PerformClick raises the button's Click as a user click would, so a dialog button with a
        ' DialogResult closes the dialog.
        dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = text).PerformClick()
    End Sub

    Private Shared Sub Type(dialog As Form, text As String)
        ' The dialog must contain exactly one text box, which takes the text before OK is clicked.
        dialog.Controls.OfType(Of TextBox)().Single().Text = text
        Click(dialog, "OK")
    End Sub

    Private Sub Browse()
        ' Setting the private dialog's path before it opens makes clicking OK choose Folder, and
        ' exactly one window is expected.
        CType(Field("fbd"), FolderBrowserDialog).SelectedPath = Folder
        Assert.Equal(1, Answering(AddressOf Button("Browse Image Folder").PerformClick, Sub(d) Click(d, "OK")))
    End Sub

    Private Function Item(name As String) As ListViewItem
        Return Thumbs.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = name)
    End Function

    Private Function Names() As String()
        ' Sorting makes the comparison independent of the order in which the list view shows its
        ' items.
        Return Thumbs.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray()
    End Function

    ' Runs act with PATH set to Folder alone, where explorer.exe, if written, records its arguments.
    Private Sub WithPath(act As Action)
        ' Restoring PATH in Finally keeps the narrowed PATH from leaking into later tests when act
        ' throws.
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", Folder)
        Try
            act()
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a shell script named explorer.exe that prints each argument followed by a bar into
    ''' the record file, runs act with PATH set to Folder only, and returns the recorded text or
    ''' Nothing if no record appears within five seconds.
    ''' </summary>
    Private Function ExplorerArguments(act As Action) As String
        Dim record = Path.Combine(Folder, "arguments")
        ' "$@" passes each argument separately, so a path containing spaces stays one argument,
        ' and the record path is quoted because Folder contains a space.
        File.WriteAllText(Path.Combine(Folder, "explorer.exe"), "#!/bin/sh" & vbLf & "printf '%s|' ""$@"" > """ & record & """" & vbLf)
        ' Waiting for chmod ensures the script is executable before act tries to start it.
        Process.Start("chmod", "+x """ & Path.Combine(Folder, "explorer.exe") & """").WaitForExit()
        WithPath(act)
        Dim until = Date.Now.AddSeconds(5)
        While Not File.Exists(record) AndAlso Date.Now < until
            Threading.Thread.Sleep(50)
        End While
        ' The shell creates the record file before printf writes to it, so this extra pause lets
        ' the content arrive before it is read.
        Threading.Thread.Sleep(100)
        Return If(File.Exists(record), File.ReadAllText(record), Nothing)
    End Function

    ''' <summary>
    ''' The empty captions in the context menu are its separators, and Stop is the only button
    ''' disabled before any slideshow starts.
    ''' </summary>
    <Fact>
    Public Sub StartShowsTheMainWindow()
        Assert.Equal("Image Thumbnail Viewer 0.01", Viewer.Text)
        Assert.Equal(New Size(1000, 660), Viewer.Size)
        For Each caption In {"Browse Image Folder", "Start Slideshow", "+", "-", "Fit", "100%"}
            Assert.True(Button(caption).Enabled)
        Next
        Assert.False(Button("Stop").Enabled)
        Assert.Equal("Medium", SizeBox.Text)
        Assert.Equal("100%", ZoomLabel.Text)
        Assert.Equal({"Copy Image", "", "Open Recycle Bin", "Open Folder", "Rename", "", "Delete"},
                     Thumbs.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub BrowseListsTheReadableImagesOfTheChosenFolder()
        Assert.Equal(1, Answering(AddressOf Button("Browse Image Folder").PerformClick, Sub(d) Click(d, "Cancel")))
        Assert.Empty(Thumbs.Items)
        ' Cancel leaves the list empty, and only the following OK loads the folder.
        Browse()
        ' notes.txt is not an image and broken.jpg does not load; the upper-case .PNG is taken.
        Assert.Equal({"small.gif", "square.bmp", "tall.PNG", "wide.jpg"}, Names())
        ' Each item's Tag holds the full path and its ImageIndex equals its own index, so items
        ' and thumbnails line up one to one.
        For Each i As ListViewItem In Thumbs.Items
            Assert.Equal(Path.Combine(Folder, i.Text), i.Tag)
            Assert.Equal(i.Index, i.ImageIndex)
        Next
        Assert.Equal(4, Thumbs.LargeImageList.Images.Count)
        ' The reported count of five is one more than the four items listed.
        Assert.Equal("5 image(s) found", Info.Text)
        ' A folder removed before a reload shows its error instead of throwing out of the reload.
        Directory.Move(Folder, Folder & " moved")
        ' Changing the thumbnail size reloads the moved folder, which shows one error window that
        ' OK closes.
        Try
            Assert.Equal(1, Answering(Sub() SizeBox.SelectedItem = "Small", Sub(d) Click(d, "OK")))
        Finally
            Directory.Move(Folder & " moved", Folder)
        End Try
        Assert.Empty(Thumbs.Items)
    End Sub

    <Fact>
    Public Sub ThumbnailSizeReloadsAtSixtyFourOneTwentyEightOrOneNinetyTwo()
        Browse()
        ' Medium comes last because it is the starting choice, and each step must change the
        ' selection to raise a reload; Small switches the view to SmallIcon, but the large list
        ' still holds the 64-pixel images.
        For Each choice In {("Small", 64, View.SmallIcon), ("Large", 192, View.LargeIcon), ("Medium", 128, View.LargeIcon)}
            SizeBox.SelectedItem = choice.Item1
            Assert.Equal(New Size(choice.Item2, choice.Item2), Thumbs.LargeImageList.Images(0).Size)
            Assert.Equal(choice.Item3, Thumbs.View)
            Assert.Equal(4, Thumbs.Items.Count)
        Next
    End Sub

    <Fact>
    Public Sub SelectingAThumbnailPreviewsItFitted()
        Browse()
        ' The fitted zoom is the smaller of the two ratios; a 600 x 400 client area gives Min(2,
        ' 2.67) = 2, so 600 x 300 and a label of 200%.
        Dim area = Preview.Parent.ClientSize
        Dim zoom = Math.Min(area.Width / 300, area.Height / 150)
        Item("wide.jpg").Selected = True
        Assert.Equal(New Size(300, 150), Preview.Image.Size)
        Assert.Equal(New Size(CInt(300 * zoom), CInt(150 * zoom)), Preview.Size)
        Assert.Equal(CInt(zoom * 100) & "%", ZoomLabel.Text)
        Assert.Equal($"Name: wide.jpg    Size: {New FileInfo(Wide).Length:N0} bytes    Dimensions: 300 x 150", Info.Text)
        ' A file removed after the list was built shows its error and leaves no disposed image to zoom.
        File.Delete(Path.Combine(Folder, "tall.PNG"))
        ' Selecting the deleted file shows one error window, and the + click after it must leave
        ' the preview empty rather than fail.
        Assert.Equal(1, Answering(Sub() Item("tall.PNG").Selected = True, Sub(d) Click(d, "OK")))
        Button("+").PerformClick()
        Assert.Null(Preview.Image)
    End Sub

    <Fact>
    Public Sub ZoomButtonsKeysAndWheelScaleThePreview()
        Browse()
        Item("tall.PNG").Selected = True
        ' The fitted size and its label text are captured when the list is built, right after
        ' selecting tall.PNG.
        Dim fitted = Preview.Size
        ' From 100 x 200, + and Add multiply by 1.25 to 125 x 250, - and Subtract multiply by 0.8
        ' to 80 x 160, and one wheel notch up multiplies by 1.1, turning 80 into 88.
        Dim steps As New List(Of (Action, Size, String)) From {
            (AddressOf Button("100%").PerformClick, New Size(100, 200), "100%"),
            (AddressOf Button("+").PerformClick, New Size(125, 250), "125%"),
            (AddressOf Button("-").PerformClick, New Size(100, 200), "100%"),
            (Sub() Raise(Viewer, "OnKeyDown", New KeyEventArgs(Keys.Add)), New Size(125, 250), "125%"),
            (Sub() Raise(Viewer, "OnKeyDown", New KeyEventArgs(Keys.F)), fitted, ZoomLabel.Text),
            (Sub() Raise(Viewer, "OnKeyDown", New KeyEventArgs(Keys.D0)), New Size(100, 200), "100%"),
            (Sub() Raise(Viewer, "OnKeyDown", New KeyEventArgs(Keys.Subtract)), New Size(80, 160), "80%"),
            (Sub() Raise(Preview, "OnMouseWheel", Wheel(120)), New Size(88, 176), "88%"),
            (AddressOf Button("Fit").PerformClick, fitted, ZoomLabel.Text)}
        For Each s In steps
            s.Item1()
            Assert.Equal(s.Item2, Preview.Size)
            Assert.Equal(s.Item3, ZoomLabel.Text)
        Next
    End Sub

    <Fact>
    Public Sub ZoomNeverGoesBelowTenPercent()
        Browse()
        Item("wide.jpg").Selected = True
        For Each zoomOut As Action In {AddressOf Button("-").PerformClick, Sub() Raise(Preview, "OnMouseWheel", Wheel(-120))}
            ' Each way of zooming out starts again from 100%, so the second check does not begin
            ' at the limit.
            Button("100%").PerformClick()
            For i = 1 To 30
                zoomOut()
            Next
            Assert.Equal(New Size(30, 15), Preview.Size)
            Assert.Equal("10%", ZoomLabel.Text)
        Next
    End Sub

    <Fact>
    Public Sub SlideshowStepsEveryThreeSecondsWrapsAndStops()
        Browse()
        ' Raising the timer's tick directly moves the show forward without waiting through the
        ' three-second interval.
        Dim slideTimer = CType(Field("slideTimer"), Timer)
        ' Starting at the last of four items shows the first tick wrapping to index 0, then the
        ' next moving on to 1.
        Thumbs.Items(3).Selected = True
        Button("Start Slideshow").PerformClick()
        Assert.True(slideTimer.Enabled)
        Assert.Equal(3000, slideTimer.Interval)
        Assert.False(Button("Start Slideshow").Enabled)
        Assert.True(Button("Stop").Enabled)
        Assert.Equal("Slideshow running...", Info.Text)
        For Each expected In {0, 1}
            Raise(slideTimer, "OnTick", EventArgs.Empty)
            Assert.Equal({expected}, Thumbs.SelectedIndices.Cast(Of Integer)())
            Assert.StartsWith("Name: " & Thumbs.Items(expected).Text, Info.Text)
        Next
        Button("Stop").PerformClick()
        Assert.False(slideTimer.Enabled)
        Assert.Equal("Slideshow stopped.", Info.Text)
        Raise(Viewer, "OnKeyDown", New KeyEventArgs(Keys.F5))
        Assert.True(slideTimer.Enabled)
        Raise(Viewer, "OnKeyDown", New KeyEventArgs(Keys.Escape))
        Assert.False(slideTimer.Enabled)
        Raise(Viewer, "OnKeyDown", New KeyEventArgs(Keys.F5))
        ' A reload started from the size box also ends a running slideshow and restores both
        ' buttons.
        SizeBox.SelectedItem = "Large"
        Assert.False(slideTimer.Enabled)
        Assert.True(Button("Start Slideshow").Enabled)
        Assert.False(Button("Stop").Enabled)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAThumbnailOrThePreviewShowsItFullScreen()
        Browse()
        Item("tall.PNG").Selected = True
        ' With no window manager Mono reads back Maximized as Normal, so WindowState is not asked.
        Dim shown As New List(Of Object)
        ' The window opened from the thumbnail is closed with Escape, and the one opened from the
        ' preview is closed by double-clicking its picture.
        For Each opener As Control In {Thumbs, Preview}
            Assert.Equal(1, Answering(Sub() Raise(opener, "OnDoubleClick", EventArgs.Empty),
                                      Sub(d)
                                          Dim pic = d.Controls.OfType(Of PictureBox)().Single()
                                          shown.Add((pic.Image.Size, d.FormBorderStyle, d.BackColor, d.TopMost))
                                          If opener Is Thumbs Then Raise(d, "OnKeyDown", New KeyEventArgs(Keys.Escape)) Else Raise(pic, "OnDoubleClick", EventArgs.Empty)
                                      End Sub))
            ' No modal window remains, so the answer itself closed the full-screen window.
            Assert.False(Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal))
        Next
        Assert.All(shown, Sub(v) Assert.Equal((New Size(100, 200), FormBorderStyle.None, Color.Black, True), v))
        ' Assert.All passes on an empty list, so the count confirms both windows were seen.
        Assert.Equal(2, shown.Count)
    End Sub

    <Fact>
    Public Sub WithNothingSelectedTheMenuAndDoubleClicksDoNothing()
        Browse()
        Dim files = Directory.GetFiles(Folder)
        ' Answering closes any window that opens, so a dialog raised with nothing selected would
        ' be counted instead of leaving the test waiting.
        Assert.Equal(0, Answering(Sub()
                                      For Each caption In {"Copy Image", "Open Folder", "Rename", "Delete"}
                                          MenuItem(caption).PerformClick()
                                      Next
                                      Raise(Thumbs, "OnDoubleClick", EventArgs.Empty)
                                      Raise(Preview, "OnDoubleClick", EventArgs.Empty)
                                  End Sub, Sub(d) d.Close()))
        Assert.Equal(files, Directory.GetFiles(Folder))
    End Sub

    <Fact>
    Public Sub RightClickSelectsTheItemUnderTheMouse()
        Browse()
        ' The mouse point is the center of the third item's bounds.
        Dim target = Thumbs.Items(2)
        Dim center = target.Bounds.Location + New Size(target.Bounds.Width \ 2, target.Bounds.Height \ 2)
        Raise(Thumbs, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, center.X, center.Y, 0))
        Assert.True(target.Selected)
        ' A right-click near the bottom-right corner, on no item, leaves the earlier selection as
        ' it was.
        Raise(Thumbs, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, Thumbs.Width - 10, Thumbs.Height - 10, 0))
        Assert.Equal({2}, Thumbs.SelectedIndices.Cast(Of Integer)())
    End Sub

    <Fact>
    Public Sub CopyImagePutsTheFileOnTheClipboard()
        Browse()
        Item("wide.jpg").Selected = True
        ' Read back under Mono, the clipboard gives the file drop list but not the bitmap, so only the list is checked.
        Assert.Equal(0, Answering(AddressOf MenuItem("Copy Image").PerformClick, Sub(d) d.Close()))
        ' No window opens, and the drop list holds only the full path of the selected file.
        Assert.Equal({Wide}, Clipboard.GetFileDropList().Cast(Of String)())
    End Sub

    <Fact>
    Public Sub RenameKeepsTheExtensionAndReloads()
        Browse()
        Item("wide.jpg").Selected = True
        ' Only the base name is typed, and the original .jpg extension is kept, so the list
        ' reloads with renamed.jpg.
        Assert.Equal(1, Answering(AddressOf MenuItem("Rename").PerformClick, Sub(d) Type(d, "renamed")))
        Assert.False(File.Exists(Wide))
        Assert.True(File.Exists(Path.Combine(Folder, "renamed.jpg")))
        Assert.Equal({"renamed.jpg", "small.gif", "square.bmp", "tall.PNG"}, Names())
    End Sub

    <Fact>
    Public Sub RenameIgnoresAnEmptyNameAndRefusesAnExistingOne()
        Browse()
        Item("wide.jpg").Selected = True
        Dim files = Directory.GetFiles(Folder)
        ' An empty name is answered once at the prompt and leaves the files unchanged.
        Assert.Equal(1, Answering(AddressOf MenuItem("Rename").PerformClick, Sub(d) Type(d, "")))
        ' A new name of broken collides with broken.jpg, so a second window reports it, and the
        ' unchanged text shows the file was not overwritten.
        Assert.Equal(2, Answering(AddressOf MenuItem("Rename").PerformClick, Sub(d) Type(d, "broken"), Sub(d) Click(d, "OK")))
        Assert.Equal(files, Directory.GetFiles(Folder))
        Assert.Equal("not an image", File.ReadAllText(Path.Combine(Folder, "broken.jpg")))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheFileOnlyAfterYes()
        Browse()
        Item("wide.jpg").Selected = True
        Assert.Equal(1, Answering(AddressOf MenuItem("Delete").PerformClick, Sub(d) Click(d, "No")))
        Assert.True(File.Exists(Wide))
        ' Yes deletes the file, clears the preview and reloads the list, whose reported count
        ' again runs one above the items listed.
        Assert.Equal(1, Answering(AddressOf MenuItem("Delete").PerformClick, Sub(d) Click(d, "Yes")))
        Assert.False(File.Exists(Wide))
        Assert.Null(Preview.Image)
        Assert.Equal({"small.gif", "square.bmp", "tall.PNG"}, Names())
        Assert.Equal("4 image(s) found", Info.Text)
    End Sub

    <Fact>
    Public Sub InfoLineIsSeenBelowThePreview()
        Dim panel = Viewer.Controls.OfType(Of Panel)().Single()
        ' The check needs no loaded folder because it depends on layout alone.
        Assert.False(Info.Bounds.IntersectsWith(panel.Bounds))
        Assert.True(Viewer.ClientRectangle.Contains(Info.Bounds))
    End Sub

    <Fact>
    Public Sub OpenFolderSelectsTheFileInExplorer()
        Browse()
        Item("wide.jpg").Selected = True
        ' The script records /select, joined to the full path as one argument, followed by its bar
        ' separator.
        Assert.Equal("/select," & Wide & "|", ExplorerArguments(AddressOf MenuItem("Open Folder").PerformClick))
    End Sub

    <Fact>
    Public Sub OpenRecycleBinStartsExplorerOrShowsTheError()
        Dim recycle = MenuItem("Open Recycle Bin")
        ' The first start finds the script through the narrowed PATH and records the shell folder
        ' name as its single argument.
        Assert.Equal("shell:RecycleBinFolder|", ExplorerArguments(AddressOf recycle.PerformClick))
        ' With the script gone and PATH limited to Folder, no explorer.exe can be found, so the
        ' start fails and the viewer shows its error window.
        File.Delete(Path.Combine(Folder, "explorer.exe"))
        Dim caption As String = Nothing
        WithPath(Sub() Assert.Equal(1, Answering(AddressOf recycle.PerformClick, Sub(d)
                                                                                    caption = d.Text
                                                                                    Click(d, "OK")
                                                                                End Sub)))
        Assert.Equal("Recycle Bin Error", caption)
    End Sub
End Class
