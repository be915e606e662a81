Imports System.IO
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    <Fact>
    Public Sub MainWithWrongKeyShowsLicenceDialogThenMainFormWithoutList()
        ' The INI file sits in the startup folder, holding a wrong key and a use path.
        Dim ini = Path.Combine(Application.StartupPath, INIfile)
        File.WriteAllText(ini, "[Passwd]" & vbLf & "Prompt=wrong" & vbLf & "[UsePath]" & vbLf & "Prompt=/tmp/maps/" & vbLf)
        Dim sawDialog = False, mainShown = False, listVisible = True
        ' Runs whenever Main's message loop goes idle: it answers the licence dialog with an empty
        ' key, then closes the main form once it is visible so Main can return; OpenForms is
        ' copied because closing a form changes it.
        Dim answer As EventHandler =
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form).ToArray
                    If TypeOf f Is FrmDialogs Then
                        sawDialog = True
                        DirectCast(f, FrmDialogs).PwdKey.Text = ""
                        DirectCast(f, FrmDialogs).OK_cmd.PerformClick()
                    ElseIf TypeOf f Is FrmMain AndAlso f.Visible Then
                        mainShown = True
                        listVisible = DirectCast(f, FrmMain).List_cmd.Visible
                        f.Close()
                    End If
                Next
            End Sub
        AddHandler Application.Idle, answer
        Try
            Main()
        Finally
            RemoveHandler Application.Idle, answer
            File.Delete(ini)
        End Try
        Assert.True(sawDialog)
        ' After a wrong key Run_SW is 2 and the main form hides List_cmd, while Use_Path still
        ' comes from the INI file.
        Assert.Equal(2, Run_SW)
        Assert.Equal("/tmp/maps/", Use_Path)
        Assert.True(mainShown)
        Assert.False(listVisible)
    End Sub

End Class
