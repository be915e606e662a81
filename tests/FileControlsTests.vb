Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' DriveList, DirList and FileList on a shown form, on a folder made as the current directory; their
''' messages go through API.SendMessage and the user32 stand-in.
''' </summary>
Public Class FileControlsTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, since the Guid in "N" form adds
    ''' 32 hex digits with no hyphens, so leftovers from another run never collide with it.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "HeightMapTests" & Guid.NewGuid.ToString("N"))
    Private ReadOnly form As New Form
    Private ReadOnly drives As DriveList
    Private ReadOnly dirs As DirList
    Private ReadOnly files As FileList

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test starts from this same tree: a.png,
    ''' b.jpg and c.txt at the top, m.png and n.txt in maps, and an empty old folder. The current
    ''' directory is set before the controls are made because DirList opens on it.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Path.Combine(folder, "maps", "old"))
        For Each name In {"a.png", "b.jpg", "c.txt", "maps/m.png", "maps/n.txt"}
            File.WriteAllText(Path.Combine(folder, name), "")
        Next
        Directory.SetCurrentDirectory(folder)
        drives = New DriveList
        dirs = New DirList
        files = New FileList With {.Filter = "*.png|*.jpg"}
        form.Controls.AddRange({drives, dirs, files})
        form.Show()
        ' Lets the shown form work through its pending messages before any test inspects the
        ' controls.
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(folder, True)
    End Sub

    ''' <summary>
    ''' Sorted because the tests don't depend on the order in which FileList adds its items.
    ''' </summary>
    Private Function Listed() As String()
        Return files.Items.Cast(Of String).OrderBy(Function(f) f).ToArray
    End Function

    ''' <summary>
    ''' Find with searchAllChildren matches node names, which here are full paths; Single fails the
    ''' test when the folder is missing from the tree or appears twice.
    ''' </summary>
    Private Function Node(ByVal folderPath As String) As TreeNode
        Return dirs.Nodes.Find(folderPath, True).Single
    End Function

    <Fact>
    Public Sub DriveListSelectsTheCurrentDriveAndChoosingItReloadsFromItsRoot()
        Assert.Equal("Local Disk (/)", drives.SelectedItem)
        ' Going through -1 makes index 0 a real change of selection even when it was already
        ' selected.
        drives.SelectedIndex = -1
        drives.SelectedIndex = 0
        Assert.Equal("\", dirs.SelectedPath)
        ' Root folders are compared as sorted sets, so the order of the nodes isn't checked.
        Assert.Equal(Directory.GetDirectories("/").OrderBy(Function(d) d),
                     dirs.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).OrderBy(Function(d) d))
        Assert.Equal("\", files.SelectedPath)
        ' One GetFiles call per pattern of FileList's "*.png|*.jpg" filter, reduced to bare file
        ' names as FileList shows them.
        Assert.Equal(Directory.GetFiles("/", "*.png").Concat(Directory.GetFiles("/", "*.jpg")).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f),
                     Listed())
    End Sub

    <Fact>
    Public Sub DirListOpensTheCurrentFolderAndSendsTheChosenFolderToFileList()
        Assert.Equal(Drawing.Color.Black, dirs.LineColor)
        Assert.Equal(folder, dirs.SelectedNode.Name)
        Assert.True(dirs.SelectedNode.IsExpanded)
        Dim maps = Node(Path.Combine(folder, "maps"))
        ' An unexpanded folder holds a single "*" child, which Expand replaces with its real
        ' subfolders.
        Assert.Equal("*", maps.Nodes.Cast(Of TreeNode).Single.Text)
        maps.Expand()
        Dim old = maps.Nodes.Cast(Of TreeNode).Single
        Assert.Equal(Path.Combine(folder, "maps", "old"), old.Name)
        dirs.SelectedNode = maps
        ' Only m.png: n.txt fails the filter and the subfolder old isn't listed.
        Assert.Equal({"m.png"}, Listed())
        ' A folder gone since the tree showed it can't be listed: FileList is cleared.
        Directory.Delete(old.Name)
        dirs.SelectedNode = old
        ' The path becomes the string "null", not Nothing.
        Assert.Equal("null", files.SelectedPath)
        Assert.Empty(Listed())
    End Sub

    <Fact>
    Public Sub FileListListsTheFilesMatchingItsFilterAndSelectsOne()
        ' The root folder is already selected at start, so selecting maps first makes the second
        ' assignment a change that relists.
        dirs.SelectedNode = Node(Path.Combine(folder, "maps"))
        dirs.SelectedNode = Node(folder)
        Assert.Equal({"a.png", "b.jpg"}, Listed())
        ' SelectedFile gives the bare name, not a path.
        files.SelectedIndex = files.Items.IndexOf("b.jpg")
        Assert.Equal("b.jpg", files.SelectedFile)
    End Sub

    <Fact>
    Public Sub ControlsPutInAContainerBeforeItIsOnTheFormTalkOnceTheFormShows()
        Using boxed As New Form
            Dim panel As New Panel, boxedDirs As New DirList, boxedFiles As New FileList With {.Filter = "*.png"}
            ' The panel gets its controls before it is on any form.
            panel.Controls.AddRange({New DriveList, boxedDirs, boxedFiles})
            boxed.Controls.Add(panel)
            boxed.Show()
            Application.DoEvents()
            boxedDirs.SelectedNode = boxedDirs.Nodes.Find(Path.Combine(folder, "maps"), True).Single
            Assert.Equal({"m.png"}, boxedFiles.Items.Cast(Of String))
        End Using
    End Sub

End Class

''' <summary>
''' Each designer, in a designer host, keeps only its listed properties.
''' </summary>
Public Class DesignerTests

    <Fact>
    Public Sub DesignersKeepOnlyTheirListedProperties()
        ' CreateComponent sites each control in the designer host, so its designer's property
        ' filtering shows through TypeDescriptor.GetProperties.
        Using surface As New DesignSurface(GetType(Form))
            Dim host = DirectCast(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim kept = Function(t As Type) TypeDescriptor.GetProperties(host.CreateComponent(t)).Cast(Of PropertyDescriptor).Select(Function(p) p.Name).OrderBy(Function(n) n, StringComparer.Ordinal).ToArray
            Dim common = {"Anchor", "BackColor", "Dock", "Enabled", "Font", "ForeColor", "Location", "Name", "Size", "TabIndex", "TabStop", "Visible"}
            Assert.Equal(common.Concat({"BorderStyle", "Filter"}).OrderBy(Function(n) n, StringComparer.Ordinal), kept(GetType(FileList)))
            Assert.Equal(common.Concat({"BorderStyle"}).OrderBy(Function(n) n, StringComparer.Ordinal), kept(GetType(DirList)))
            ' The common list is already in ordinal order, so DriveList's list needs no extra
            ' sorting.
            Assert.Equal(common, kept(GetType(DriveList)))
        End Using
    End Sub

End Class
