' Lists the names of files in one directory that match Filter, starting with the current
' directory. Once the control is on a form, a DirMsgHandler subclasses the form's window and
' catches message &H1002 from DirList. That message carries either a new folder path or "null",
' and the list is refilled from it. Selecting an entry records its bare name. FileListDesigner
' limits the designer's property list to a fixed set that includes Filter.
Option Explicit On

Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design


<Designer(GetType(HeightMap.FileListDesigner))>
Public Class FileList : Inherits ListBox

    Private WithEvents MsgHandler As DirMsgHandler
    Private _parentFormHandle As IntPtr
    Private _selectedPath As String
    ''' <summary>
    ''' Holds only the file name; combine it with SelectedPath for a full path.
    ''' </summary>
    Private _selectedFile As String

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

    Public ReadOnly Property SelectedFile As String
        Get
            Return _selectedFile
        End Get
    End Property

    ''' <summary>
    ''' Split on "|" into several wildcards, e.g. "*.png|*.bmp" gives two patterns; the constructor
    ''' runs before any designer-set value, so it always lists with "*.*" and a new Filter applies
    ''' from the next directory message.
    ''' </summary>
    Public Property Filter As String = "*.*"

    Sub New()
        MyBase.New()
        _selectedPath = CurDir()

        Try
            ' Top level only, each path cut to its file name; any failure, such as an unreadable
            ' folder, leaves the list empty.
            Items.AddRange(Array.ConvertAll(My.Computer.FileSystem.GetFiles(SelectedPath, FileIO.SearchOption.SearchTopLevelOnly, Filter.Split("|")).ToArray,
                                            Function(f) Path.GetFileName(f)))
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' In a container that is not yet on a Form, f is Nothing, and OnCreateControl comes back here
    ''' once the form shows.
    ''' </summary>
    Protected Overrides Sub InitLayout()
        Dim f As Form = Me.FindForm()
        If f IsNot Nothing Then
            ' Releases an earlier hook before subclassing the form again, so a repeated InitLayout
            ' does not stack handlers.
            If MsgHandler IsNot Nothing Then MsgHandler.ReleaseHandle()
            _parentFormHandle = f.Handle
            MsgHandler = New DirMsgHandler(ParentFormHandle)
        End If
        ' Drops duplicates and names no longer found in SelectedPath, e.g. "a.txt", "a.txt",
        ' "gone.txt" with only a.txt on disk leaves "a.txt".
        RemoveDuds()
        MyBase.InitLayout()
    End Sub

    Protected Overrides Sub OnCreateControl()
        If ParentFormHandle = Nothing Then InitLayout()
        MyBase.OnCreateControl()
    End Sub

    Private Sub RemoveDuds()
        Dim s As String() = Items.Cast(Of String).Distinct _
                                                  .Where(Function(i) IsDirFile(i)) _
                                                  .ToArray
        Items.Clear()

        Items.AddRange(s)

    End Sub

    Private Function IsDirFile(ByVal f As String) As Boolean
        Return File.Exists(Path.Combine(SelectedPath, f))
    End Function

    Private Sub MsgHandler_msgReceived(ByVal dir As IntPtr) Handles MsgHandler.MsgReceived
        _selectedPath = Marshal.PtrToStringAnsi(dir)
        Me.Items.Clear()

        Try
            ' "null" is what DirList sends when the chosen folder can't be listed; the list then
            ' stays empty.
            If SelectedPath <> "null" Then _
               Items.AddRange(Array.ConvertAll(My.Computer.FileSystem.GetFiles(SelectedPath, FileIO.SearchOption.SearchTopLevelOnly, Filter.Split("|")).ToArray,
                                               Function(f) Path.GetFileName(f)))

        Catch

        End Try

    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As System.EventArgs)
        ' Clearing the selection keeps the previous name in SelectedFile.
        If SelectedIndex <> -1 Then _selectedFile = SelectedItem.ToString

        MyBase.OnSelectedIndexChanged(e)

    End Sub

End Class


Public Class FileListDesigner : Inherits ControlDesigner

    Protected Overrides Sub PreFilterProperties(properties As System.Collections.IDictionary)

        MyBase.PreFilterProperties(properties)

        Dim entries = properties.Cast(Of DictionaryEntry).ToList

        Dim props = {
                     "Anchor",
                     "BackColor",
                     "BorderStyle",
                     "Dock",
                     "Enabled",
                     "Filter",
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
