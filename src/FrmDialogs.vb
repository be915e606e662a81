' Checks the text typed into this dialog against a fixed string when OK is clicked, stores the
' outcome in Run_SW, writes the string to IrDA.ini beside the executable on a match, then closes.
' A shared default instance lets callers reach the form without holding a reference.
#Region "Imports 指示文"
Option Strict Off
Option Explicit On
Imports System
Imports System.Windows.Forms
#End Region

Partial Friend Class FrmDialogs
#Region "Windows フォーム デザイナーで生成されたコード "
	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' While DefInstance is constructing, this new form becomes the default instance;
			' otherwise only the startup form's first instance is adopted.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub
#End Region 
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FrmDialogs
	Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As FrmDialogs
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag makes the constructor store itself as the default, so a disposed form
                ' is replaced rather than reused.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New FrmDialogs
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As FrmDialogs)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region 

	Private Sub OK_cmd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OK_cmd.Click
        If PwdKey.Text = "QiP4thLl6Ao6xZ" Then
            Call WriteIni("Passwd", "Prompt", "QiP4thLl6Ao6xZ", Application.StartupPath & "\IrDA.ini")
			' Run_SW is 0 on a match and 2 for any other text, including empty.
			Run_SW = 0
		Else
			Run_SW = 2
		End If
		Me.Close()
	End Sub
End Class
