Imports System.IO
Imports System.Reflection

' Drives the real Form1 as the program starts it, on small images that each test makes itself.
' Modal windows are answered by a Timer that finds them in Application.OpenForms.
Public Class Form1Tests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "jpg viewer " & Path.GetRandomFileName())
    Private ReadOnly Viewer As New jpgViewer.Form1()
    Private ReadOnly List As ListView
    Private ReadOnly Preview As PictureBox
    Private ReadOnly Info As Label

    Public Sub New()
        Directory.CreateDirectory(Folder)
        SaveImage("wide.jpg", 300, 150, Imaging.ImageFormat.Jpeg)
        SaveImage("tall.PNG", 100, 200, Imaging.ImageFormat.Png)
        SaveImage("square.bmp", 50, 50, Imaging.ImageFormat.Bmp)
        SaveImage("small.gif", 40, 60, Imaging.ImageFormat.Gif)
        File.WriteAllText(Path.Combine(Folder, "notes.txt"), "not listed")
        File.WriteAllText(Path.Combine(Folder, "broken.jpg"), "not an image")
        Viewer.Show()
        List = Viewer.Controls.OfType(Of ListView)().Single()
        Preview = Viewer.Controls.OfType(Of Panel)().Single().Controls.OfType(Of PictureBox)().Single()
        Info = Viewer.Controls.OfType(Of Label)().Single(Function(l) l.Text = "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Viewer.Close()
        Directory.Delete(Folder, True)
    End Sub

    Private Sub SaveImage(name As String, width As Integer, height As Integer, format As Imaging.ImageFormat)
        Using bmp As New Bitmap(width, height)
            bmp.Save(Path.Combine(Folder, name), format)
        End Using
    End Sub

    Private Function Button(text As String) As Button
        Return Viewer.Controls.OfType(Of Button)().Single(Function(b) b.Text = text)
    End Function

    Private Function MenuItem(text As String) As ToolStripItem
        Return List.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = text)
    End Function

    Private Function Field(name As String) As Object
        Return GetType(jpgViewer.Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Viewer)
    End Function

    ' Calls a private handler of Form1, or a protected On... method of a control, which raises its event.
    Private Shared Sub Raise(target As Object, method As String, e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {target, e}.Skip(If(method.StartsWith("On"), 1, 0)).ToArray())
    End Sub

    ' Runs answer on the next modal window that opens, and tells whether one opened.
    Private Function Answering(answer As Action(Of Form), act As Action) As Boolean
        Dim opened As Boolean = False
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                               If dialog Is Nothing Then Exit Sub
                               t.Stop()
                               opened = True
                               answer(dialog)
                           End Sub
        t.Start()
        act()
        Application.DoEvents()
        t.Dispose()
        Return opened
    End Function

    Private Shared Sub Click(dialog As Form, text As String)
        dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = text).PerformClick()
    End Sub

    Private Sub Browse()
        CType(Field("fbd"), FolderBrowserDialog).SelectedPath = Folder
        Assert.True(Answering(Sub(d) Click(d, "OK"), AddressOf Button("Browse Image Folder").PerformClick))
    End Sub

    Private Function Item(name As String) As ListViewItem
        Return List.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = name)
    End Function

    Private Function Names() As String()
        Return List.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray()
    End Function

    ' Runs act with PATH set to a folder whose explorer.exe records its arguments, and returns them.
    Private Function ExplorerArguments(act As Action) As String
        Dim bin = Path.Combine(Folder, "bin")
        Dim record = Path.Combine(bin, "arguments")
        Directory.CreateDirectory(bin)
        File.WriteAllText(Path.Combine(bin, "explorer.exe"), "#!/bin/sh" & vbLf & "printf '%s|' ""$@"" > """ & record & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "explorer.exe") & """").WaitForExit()
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin)
        Try
            act()
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        Dim until = Date.Now.AddSeconds(5)
        While Not File.Exists(record) AndAlso Date.Now < until
            Threading.Thread.Sleep(50)
        End While
        Threading.Thread.Sleep(100)
        Return If(File.Exists(record), File.ReadAllText(record), Nothing)
    End Function

    <Fact>
    Public Sub StartShowsTheMainWindow()
        Assert.Equal("Image Thumbnail Viewer 0.01", Viewer.Text)
        Assert.Equal(New Size(1000, 660), Viewer.Size)
        For Each caption In {"Browse Image Folder", "Start Slideshow", "+", "-", "Fit", "100%"}
            Assert.True(Button(caption).Enabled)
        Next
        Assert.False(Button("Stop").Enabled)
        Assert.Equal("Medium", Viewer.Controls.OfType(Of ComboBox)().Single().Text)
        Assert.Contains(Viewer.Controls.OfType(Of Label)(), Function(l) l.Text = "100%")
        Assert.Equal({"Copy Image", "", "Open Recycle Bin", "Open Folder", "Rename", "", "Delete"},
                     List.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub InfoLineIsSeenBelowThePreview()
        Dim panel = Viewer.Controls.OfType(Of Panel)().Single()
        Assert.False(Info.Bounds.IntersectsWith(panel.Bounds))
        Assert.True(Viewer.ClientRectangle.Contains(Info.Bounds))
    End Sub

    <Fact>
    Public Sub DoubleClickOnThePreviewOpensFullScreen()
        Browse()
        Item("wide.jpg").Selected = True
        Dim shown As Size
        Assert.True(Answering(Sub(fs)
                                  Dim pic = fs.Controls.OfType(Of PictureBox)().Single()
                                  shown = pic.Image.Size
                                  Raise(pic, "OnDoubleClick", EventArgs.Empty)
                              End Sub, Sub() Raise(Preview, "OnDoubleClick", EventArgs.Empty)))
        Assert.Equal(New Size(300, 150), shown)
        Assert.False(Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal))
    End Sub

    <Fact>
    Public Sub OpenFolderSelectsTheFileInExplorer()
        Browse()
        Item("wide.jpg").Selected = True
        Assert.Equal("/select," & Path.Combine(Folder, "wide.jpg") & "|",
                     ExplorerArguments(AddressOf MenuItem("Open Folder").PerformClick))
    End Sub

    <Fact>
    Public Sub OpenRecycleBinStartsExplorerOrShowsTheError()
        Browse()
        Item("wide.jpg").Selected = True
        Dim recycle = MenuItem("Open Recycle Bin")
        Assert.Equal("shell:RecycleBinFolder|", ExplorerArguments(AddressOf recycle.PerformClick))
        Dim caption As String = Nothing
        Dim oldPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", Folder)
        Try
            Assert.True(Answering(Sub(d)
                                      caption = d.Text
                                      Click(d, "OK")
                                  End Sub, AddressOf recycle.PerformClick))
        Finally
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        Assert.Equal("Recycle Bin Error", caption)
    End Sub
End Class
