' Shows every logical drive in an owner-drawn drop-down list with its shell icon and display name,
' starting on the drive of the current directory. Choosing a drive sends custom message &H1001
' with its root, such as "D:\", to the parent form's window. There a DriveMsgHandler that
' subclasses the form raises MsgReceived for DirList. The form handle comes from InitLayout, or
' from OnCreateControl once the control reaches a form. DriveListDesigner trims the designer's
' property list to a fixed set of names.
Option Explicit On

Imports System.IO
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.Design


<Designer(GetType(HeightMap.DriveListDesigner))>
Public Class DriveList : Inherits ComboBox

    ''' <summary>
    ''' Images are keyed by drive display name, the same text added to Items, so OnDrawItem can find
    ''' each icon by the item's text.
    ''' </summary>
    Private iml As New ImageList
    Private ReadOnly api As New API

    Private _parentFormHandle As IntPtr
    Private _selectedDrive As String

    Private ReadOnly Property ParentFormHandle As IntPtr
        Get
            Return _parentFormHandle
        End Get
    End Property

    Private ReadOnly Property SelectedDrive As String
        Get
            Return _selectedDrive
        End Get
    End Property

    Sub New()
        MyBase.New()
        Dim drives() As String = Directory.GetLogicalDrives()
        For i As Integer = 0 To drives.Length - 1
            Dim s As String = drives(i)
            Dim info As New API.SHFILEINFO
            ' The flags ask the shell for the small icon and the display name, a label ending in
            ' the drive letter such as "(C:)", which the selection code later parses.
            API.SHGetFileInfo(s, &H80, info, Marshal.SizeOf(info), &H701)
            Dim icnDisk As System.Drawing.Icon = Icon.FromHandle(info.hIcon)
            iml.Images.Add(info.szDisplayName, icnDisk)
            Items.Add(info.szDisplayName)
        Next
        DropDownStyle = ComboBoxStyle.DropDownList
        DrawMode = DrawMode.OwnerDrawVariable
        ItemHeight = iml.ImageSize.Height
        MaxDropDownItems = drives.Count

        Dim driveNames() = Items.Cast(Of String).ToArray

        ' Picks the item for the current directory's drive: CurDir "c:\work" gives root "c:\",
        ' then "C:", matching an item ending in "(C:)"; with no match FindIndex returns -1 and
        ' nothing is selected.
        SelectedIndex = Array.FindIndex(driveNames, Function(s) s.EndsWith("(" & Path.GetPathRoot(CurDir).ToUpper.TrimEnd("\") & ")"))

    End Sub

    ''' <summary>
    ''' In a container that is not yet on a Form, f is Nothing, and OnCreateControl comes back here
    ''' once the form shows.
    ''' </summary>
    Protected Overrides Sub InitLayout()
        Dim f As Form = Me.FindForm()
        If f IsNot Nothing Then _parentFormHandle = f.Handle
        MyBase.InitLayout()
    End Sub

    Protected Overrides Sub OnCreateControl()
        If ParentFormHandle = Nothing Then InitLayout()
        MyBase.OnCreateControl()
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        If e.Index <> -1 Then
            e.Graphics.DrawImage(iml.Images(Items(e.Index).ToString), e.Bounds.Left, e.Bounds.Top)
            e.Graphics.DrawString(Items(e.Index).ToString, Font, System.Drawing.Brushes.Black, 18, e.Bounds.Top + 4)
        End If
        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As System.EventArgs)
        If SelectedIndex = -1 Then
            MyBase.OnSelectedIndexChanged(e)
            Exit Sub
        End If

        ' Takes the letter inside the parentheses, e.g. "Local Disk (C:)" gives "C:"; a name with
        ' no such part yields an empty group, so the sent root would be just "\".
        Dim drv As String = New Regex("\(([A-Z]:)\)").Match(SelectedItem.ToString).Groups(1).Value

        _selectedDrive = drv & "\"

        ' DirList's DriveMsgHandler reads LParam as an ANSI string, then clears and refills its
        ' tree from this root.
        API.SendMessage(ParentFormHandle, &H1001, 0, SelectedDrive)

        MyBase.OnSelectedIndexChanged(e)

    End Sub

End Class

Public Class DriveListDesigner : Inherits ControlDesigner

    Protected Overrides Sub PreFilterProperties(properties As System.Collections.IDictionary)

        MyBase.PreFilterProperties(properties)

        Dim entries = properties.Cast(Of DictionaryEntry).ToList

        Dim props = {
                     "Anchor",
                     "BackColor",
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

Public Class DriveMsgHandler : Inherits NativeWindow

    Public Event MsgReceived(ByVal drive As IntPtr)

    Public Sub New(ByVal handle As IntPtr)
        AssignHandle(handle)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Every message, handled or not, is passed on to the base so the form's own window
        ' procedure still runs.
        If m.Msg = &H1001 Then
            RaiseEvent MsgReceived(m.LParam)
        End If
        MyBase.WndProc(m)
    End Sub

End Class
