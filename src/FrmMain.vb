Option Strict Off
Option Explicit On

Partial Friend Class FrmMain
	Public Sub New()
		MyBase.New()
		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub
End Class
