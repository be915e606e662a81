Option Explicit On

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design


''' <summary>
''' The designer hides every property except a short list, so only those appear in the property
''' grid.
''' </summary>
<Designer(GetType(HeightMap.DirListDesigner))>
Public Class DirList : Inherits TreeView

    Private iml As New ImageList
    Private ReadOnly api As New API

    Private WithEvents MsgHandler As DriveMsgHandler
    Private _parentFormHandle As IntPtr
    Private _selectedPath As String

    Public ReadOnly Property ParentFormHandle As IntPtr
        Get
            Return _parentFormHandle
        End Get
    End Property

    Public ReadOnly Property SelectedPath As String
        Get
            Return _selectedPath
        End Get
    End Property

    ''' <summary>
    ''' The closed icon is added first and the open icon second, so they sit at image indexes 0 and
    ''' 1, the indexes Fill passes to Nodes.Add.
    ''' </summary>
    Sub New()
        MyBase.New()
        InitializeComponent()
        Me.ShowLines = False
        Me.ShowPlusMinus = False
        Dim info As New API.SHFILEINFO()
        Dim iclFolderClosed As System.Drawing.Icon
        API.SHGetFileInfo(Environment.GetEnvironmentVariable("WINDIR"), &H80, info, Marshal.SizeOf(info), &H101)
        iclFolderClosed = Icon.FromHandle(info.hIcon)
        iml.Images.Add("closed folder", iclFolderClosed)
        Dim iclFolderOpen As System.Drawing.Icon
        info = New API.SHFILEINFO()
        API.SHGetFileInfo(Environment.GetEnvironmentVariable("WINDIR"), &H80, info, Marshal.SizeOf(info), &H103)
        iclFolderOpen = Icon.FromHandle(info.hIcon)
        iml.Images.Add("open folder", iclFolderOpen)
        ImageList = iml
        ' SelectedPath must be set before Fill, because Fill with no node lists the root of
        ' SelectedPath.
        _selectedPath = CurDir()
        Fill()
        ExpandAndShowNode(Nodes, _selectedPath)
    End Sub

    ''' <summary>
    ''' In a container that is not yet on a Form, f is Nothing, and OnCreateControl comes back here
    ''' once the form shows. The handler subclasses the parent form to catch drive messages from
    ''' DriveList.
    ''' </summary>
    Protected Overrides Sub InitLayout()
        Dim f As Form = Me.FindForm()
        If f IsNot Nothing Then
            If MsgHandler IsNot Nothing Then MsgHandler.ReleaseHandle()
            _parentFormHandle = f.Handle
            MsgHandler = New DriveMsgHandler(ParentFormHandle)
        End If
        MyBase.InitLayout()
    End Sub

    Protected Overrides Sub OnCreateControl()
        If ParentFormHandle = Nothing Then InitLayout()
        MyBase.OnCreateControl()
    End Sub

    ''' <summary>
    ''' Each node's Name holds the full path, and selection and ExpandAndShowNode rely on it. A "*"
    ''' child is only a placeholder that shows the expander until the folder is opened. Folders that
    ''' can't be read are skipped, and if the whole listing fails the level stays empty.
    ''' </summary>
    Private Sub Fill(Optional ByVal dirNode As TreeNode = Nothing)
        Dim dinf As New DirectoryInfo(If(dirNode Is Nothing,
                                         Path.GetPathRoot(SelectedPath),
                                         dirNode.Name))
        Try
            For Each tmpdinf As DirectoryInfo In dinf.GetDirectories
                Try
                    Dim newNode As TreeNode = (If(dirNode Is Nothing, Nodes, dirNode.Nodes)) _
                                           .Add(tmpdinf.FullName, tmpdinf.Name, 0, 1)
                    If Directory.GetDirectories(tmpdinf.FullName).Count > 0 Then _
                   newNode.Nodes.Add("*") ' Will expand only if the directory has subdirs.
                Catch
                    ' Likely we don't have access (no read\list rights).
                    ' Ignoring.
                End Try
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Clearing first removes the placeholder before the real children are added. BeginUpdate and
    ''' EndUpdate keep the tree from redrawing once per added node.
    ''' </summary>
    Protected Overrides Sub OnBeforeExpand(ByVal e As TreeViewCancelEventArgs)
        ' If the currently expanded node is a dummy node, it has been expanded for
        ' the first time, so, delete all snippets and expand valid ones.
        If e.Node.Nodes(0).Text = "*" Then
            Me.BeginUpdate()
            e.Node.Nodes.Clear()
            Fill(e.Node)
            Me.EndUpdate()
        End If
        MyBase.OnBeforeExpand(e)
    End Sub

    ''' <summary>
    ''' GetFiles serves as a readability check: the path is sent only if listing succeeds, otherwise
    ''' "null" is sent and FileList shows nothing. FileList's handler on the parent form receives
    ''' &amp;H1002.
    ''' </summary>
    Protected Overrides Sub OnAfterSelect(e As System.Windows.Forms.TreeViewEventArgs)
        _selectedPath = e.Node.Name

        Try
            Directory.GetFiles(SelectedPath)

            If ParentFormHandle <> Nothing Then API.SendMessage(ParentFormHandle, &H1002, 0, SelectedPath)

        Catch ex As Exception
            If ParentFormHandle <> Nothing Then API.SendMessage(ParentFormHandle, &H1002, 0, "null")

        End Try

        MyBase.OnAfterSelect(e)
    End Sub

    ''' <summary>
    ''' OnBeforeExpand replaces the placeholder with real children before the recursion looks at
    ''' them. The deepest node whose path is the target or a folder above it ends up selected.
    ''' </summary>
    Private Sub ExpandAndShowNode(ByVal startNodes As TreeNodeCollection, ByVal path As String)
        For Each node As TreeNode In startNodes

            ' Compare non-realistical? If we are looking for the "mouse.png" in "c:\icons\other",
            ' we know that node c:\icons\other\bugs is bad.
            If (path & IO.Path.DirectorySeparatorChar).StartsWith(node.Name & IO.Path.DirectorySeparatorChar) Then
                ' Before the handle exists, as when the constructor calls this, Expand fires no
                ' OnBeforeExpand, so it is called here.
                If Not IsHandleCreated AndAlso node.GetNodeCount(False) > 0 Then OnBeforeExpand(New TreeViewCancelEventArgs(node, False, TreeViewAction.Expand))
                node.Expand()
                node.EnsureVisible()
                SelectedNode = node

                ' Check whether there're child nodes at all. If there are - recurse into children.
                If node.GetNodeCount(False) > 0 Then
                    ExpandAndShowNode(node.Nodes, path)
                Else
                    Return
                End If
            End If

        Next
    End Sub

    ''' <summary>
    ''' DriveList sends &amp;H1001 to the parent form. SendMessage is synchronous, so LParam is
    ''' valid only during this call, and the string is copied right away. It is read as ANSI, which
    ''' must match how API.SendMessage marshals it. The path is set before Fill because Fill lists
    ''' its root.
    ''' </summary>
    Private Sub MsgHandler_msgReceived(ByVal drive As IntPtr) Handles MsgHandler.MsgReceived
        _selectedPath = Marshal.PtrToStringAnsi(drive)
        Me.Nodes.Clear()

        Try
            Directory.GetFiles(SelectedPath)

            If ParentFormHandle <> Nothing Then API.SendMessage(ParentFormHandle, &H1002, 0, SelectedPath)

        Catch ex As Exception
            If ParentFormHandle <> Nothing Then API.SendMessage(ParentFormHandle, &H1002, 0, "null")

        End Try
        Me.Fill()
    End Sub

End Class

''' <summary>
''' Properties are removed while walking a snapshot list, so the dictionary is never changed during
''' its own enumeration. Names are kept on an exact match or a "name_" prefix.
''' </summary>
Public Class DirListDesigner : Inherits ControlDesigner

    Protected Overrides Sub PreFilterProperties(properties As System.Collections.IDictionary)

        MyBase.PreFilterProperties(properties)

        Dim entries = properties.Cast(Of DictionaryEntry).ToList

        Dim props = {
                     "Anchor",
                     "BackColor",
                     "BorderStyle",
                     "Dock",
                     "Enabled",
                     "Font",
                     "ForeColor",
                     "Location",
                     "Name",
                     "Size",
                     "TabIndex",
                     "TabStop",
                     "Visible"}

        For i = entries.Count - 1 To 0 Step -1


            If Not props.Any(Function(s) entries(i).Key.ToString.Trim = s OrElse entries(i).Key.ToString.Trim.StartsWith(s & "_")) Then
                properties.Remove(entries(i).Key.ToString)
            End If

        Next

    End Sub

End Class

''' <summary>
''' Subclasses the parent form's window. Several handlers may attach to the same form handle.
''' </summary>
Public Class DirMsgHandler : Inherits NativeWindow


    Public Event MsgReceived(ByVal dir As IntPtr)

    Public Sub New(ByVal handle As IntPtr)
        AssignHandle(handle)
    End Sub

    ''' <summary>
    ''' Every message is passed on, so the form still handles &amp;H1002 and everything else itself.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = &H1002 Then
            RaiseEvent MsgReceived(m.LParam)
        End If
        MyBase.WndProc(m)
    End Sub

End Class
