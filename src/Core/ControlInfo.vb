' Holds the position, size, name and far-edge coordinates of a fake control as plain settable
' values, with Category and Description attributes that group and explain each one in a property
' grid.
Namespace Core
Public Class ControlInfo

    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The left location of the fake control.")> _
    Public Property X As Integer = 0

    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The top location of the fake control.")> _
    Public Property Y As Integer = 0

    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The height of the fake control.")> _
    Public Property H As Integer = 0

    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The width of the fake control.")> _
    Public Property W As Integer = 0

    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The name of the fake control.")> _
    Public Property Name As String = ""

    ''' <summary>
    ''' X2 and Y2 are stored like the other values and nothing here derives them, so code that
    ''' changes X, W, Y or H must set them too, e.g. X 10 and W 30 give X2 40.
    ''' </summary>
    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The left + width of the fake control.")> _
    Public Property X2 As Integer = 0

    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The top + height of the fake control.")> _
    Public Property Y2 As Integer = 0

    <System.ComponentModel.Category("Layout"), _
    System.ComponentModel.Description("The constructor of the controlinfo class.")> _
    Sub New()

    End Sub

End Class
End Namespace
