Imports System.Drawing
Imports System.Windows.Forms
Imports HeightMap

''' <summary>
''' The file controls on one form: choosing a drive reloads the folders, choosing a folder lists its
''' images.
''' </summary>
Module Example

    Sub Main()
        Dim form As New Form With {.Text = "HeightMap file controls", .ClientSize = New Size(520, 400)}
        Dim drives As New DriveList With {.Location = New Point(8, 8), .Size = New Size(250, 24)}
        Dim folders As New DirList With {.Location = New Point(8, 40), .Size = New Size(250, 352)}
        Dim files As New FileList With {.Location = New Point(266, 8), .Size = New Size(246, 384), .Filter = "*.bmp|*.png|*.jpg"}
        form.Controls.AddRange({drives, folders, files})
        Application.Run(form)
    End Sub

End Module
