<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
	Inherits System.Windows.Forms.Form

	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Public WithEvents List_cmd As System.Windows.Forms.Button
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.List_cmd = New System.Windows.Forms.Button
        Me.ClientSize = New System.Drawing.Size(411, 227)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "HeightMap"
        Me.Name = "FrmMain"
        Me.List_cmd.Text = "List"
        Me.List_cmd.Size = New System.Drawing.Size(106, 41)
        Me.List_cmd.Location = New System.Drawing.Point(140, 156)
        Me.List_cmd.TabIndex = 0
        Me.List_cmd.Name = "List_cmd"
        Me.Controls.Add(List_cmd)
    End Sub
End Class
