Option Strict Off
Option Explicit On

Module SubModule
    ''' <summary>
    ''' Settings file name; every read and write in this module joins it to the application startup
    ''' folder.
    ''' </summary>
    Public Const INIfile As String = "IrDA.ini"
    Declare Function GetPrivateProfileString& Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName$, ByVal lpKeyName$, ByVal lpDefault$, ByVal lpReturnedString$, ByVal nSize&, ByVal lpFileName$)
    Declare Function WritePrivateProfileString& Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName$, ByVal lpKeyName$, ByVal lpString$, ByVal lpFileName$)

    Public Run_SW As Integer = 1
    Public Selecting As Boolean
    Public SelX
    Public SelY As Integer

    Public SelectHeight As Object, SelectWidth As Object, SelectTop As Object, SelectLeft As Double, BSelectHeight As Object, BSelectWidth As Object, BSelectTop As Object, BSelectLeft As Double

    Public SelectPicX
    Public SelectPicY As Short

    '----- 座標点構造 ----------
    Public Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Public P As POINTAPI

    '----- ＨＳＬ色構造 ----------
    Public Structure HSLCol
        Public Hue As Short '色相（すべてのHSL色空間はここの円（色相環）にマッピングされ、色は次の通り色相（Hue）に応じた名前で定義されます: Red = 0 (または240), Yellow = 40, Green = 80, Cyan = 120, Blue = 160, Magenta = 200)
        Public Sat As Short '「彩度（Sat）:色の量であり、明度（Lum）に依存している。すべてのHSL色空間は0（完全に灰色である黒および白）を下限とし、100パーセントの色調（0や白を加えない明るさのもとでの最も純粋な色）が上限となります）
        Public Lum As Short '明度（Lum)が0パーセントのときは黒であり白を取り扱わない。100パーセントのときは白であり、色はなし」
    End Structure

    Public Const SRCCOPY As Integer = &HCC0020
    Declare Function StretchBlt Lib "gdi32" (ByVal hDC As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, _
                        ByVal hSrcDC As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal nSrcWidth As Integer, ByVal nSrcHeight As Integer, _
                        ByVal dwRop As Integer) As Integer

    Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer
    Declare Function Polygon Lib "gdi32" (ByVal hdc As Integer, ByRef Points As POINTAPI, ByVal PointNum As Integer) As Integer
    Declare Function SetPolyFillMode Lib "gdi32" (ByVal hdc As Integer, ByVal nPolyFillMode As Integer) As Integer
    Declare Function GetPixel Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
    Declare Function SetPixelV Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer) As Integer

    Private Const RGBMAX As Short = &HFFs             ' Maximum value for RGB.
    Public Const HSLMAX As Short = &HF0s            ' Note that H, S, and L must be
    ''' <summary>
    ''' Evaluates to 160 (240 * 2 \ 3), the hue given to greys.
    ''' </summary>
    Private Const UNDEFINED As Short = (HSLMAX * 2 \ 3) ' Hue is undefined if Saturation is 0 (grey-scale)
    Private SSS As Double ' カラー彩度
    Private HHH As Double ' カラー色相
    Private LLL As Double ' カラー輝度

    Public In_Fig_Path As String        '2002/04/17
    Public Use_Path As String
    Public Const PasswordKey As String = "PASSWORD_KEY_PLACEHOLDER"
    Public Function GetPassword() As String
        '----- パスワード取得 ------
        On Error GoTo ErrorHandle
        ' If the key is missing, ReadINI returns an empty string.
        GetPassword = ReadINI("Passwd", "Prompt", Application.StartupPath & "\" & INIfile)
Exit_GetPassword:
        Exit Function
ErrorHandle:
        ' Any error returns the text form of True instead of a settings value.
        GetPassword = True
        GoTo Exit_GetPassword
    End Function
    <STAThread()> _
    Public Sub Main()
        ' Run_SW stays 1 unless the stored password equals the key, and only 0 shows the command
        ' list.
        If GetPassword() = PasswordKey Then
            Run_SW = 0
        Else
            FrmDialogs.DefInstance.ShowDialog()
        End If
        '''''2009/07/08
        Use_Path = ReadINI("UsePath", "Prompt", Application.StartupPath & "\" & INIfile)
        ' An empty read compares equal to Nothing, so a missing UsePath falls back to the startup
        ' folder with a trailing backslash.
        If Use_Path = Nothing Then
            Use_Path = Application.StartupPath & "\"
        End If
        If Run_SW = 0 Then
            FrmMain.List_cmd.Visible = True '''''TEST ON

        Else
            FrmMain.List_cmd.Visible = False '''''TEST ON
        End If
        FrmMain.ShowDialog()
    End Sub
    Function ReadINI(ByVal section As String, ByVal Key As String, ByVal FileName As String) As String
        ' The API writes at most 1023 characters plus a terminating Chr(0), and Left cuts the text
        ' there.
        Dim s As String = Space(1024), lSize As Integer
        lSize = GetPrivateProfileString(section, Key, "", s, Len(s), FileName)
        ReadINI = Left(s, InStr(s, Chr(0)) - 1)
    End Function
    Public Sub WriteIni(ByVal section As String, ByVal Key As String, ByVal Param As String, ByVal FileName As String)
        Dim i As Integer
        i = WritePrivateProfileString(section, Key, Param, FileName)
    End Sub

    Function Emboss(ByRef FormEmboss As PictureBox, ByRef A As String, ByRef X As Single, ByRef Y As Single) As String
        Dim G As Graphics, myFont As Font
        myFont = New Font("ＭＳ 明朝", 12, FontStyle.Bold)
        With FormEmboss
            ' A new blank bitmap replaces the current image on every call, so earlier drawing is
            ' lost.
            .Image = New Bitmap(.Width, .Height)
            G = Graphics.FromImage(.Image)
        End With
        ' Coordinates are divided by 15, so X = 300 draws at 20.
        G.DrawString(A, myFont, New SolidBrush                    _
                (ColorTranslator.FromOle(QBColor(15))), _
                 X / 15, Y / 15)
        ' The green copy is drawn second, offset by 15 and 8 units (1 and about 0.53 after
        ' division), so it lies over the white one and leaves a white edge.
        G.DrawString(A, myFont, New SolidBrush           _
                (ColorTranslator.FromOle(QBColor(2))), _
                 (X + 15) / 15, (Y + 8) / 15)
    End Function

    Function RGBtoHSL(ByRef RGBCol As Integer) As HSLCol
        '----- RGBカラーからHSLカラーへ変換 -----
        Dim LHSLCol As HSLCol
        Dim R As Short, G As Short, B As Short ' immutable RGB values

        Dim rDelta As Double ' intermediate value: % of spread from max
        Dim gDelta As Double ' intermediate value: % of spread from max
        Dim bDelta As Double ' intermediate value: % of spread from max

        'Get the Red (R) Green (G) and Blue (B) values from the RGB color
        R = RgbRed(RGBCol)
        G = RgbGreen(RGBCol)
        B = RgbBlue(RGBCol)

        'Find the brightest color: If(HasName RGB = MAX, Then luminosity = 1 or 100% (see HSL for more info)
        Dim MaxColor As Short = IMax(IMax(R, G), B) ' find MAX(R, G, B)
        Dim MinColor As Short = IMin(IMin(R, G), B) ' find MIN(R, G, B)

        Dim Delta As Integer = MaxColor - MinColor
        Dim MaxPlusMin As Integer = MaxColor + MinColor

        ' Lightness is on a 0..240 scale; black and white (max 255, min 0) give (255 * 240 + 255)
        ' / 510 = 120.5.
        LLL = ((MaxPlusMin * HSLMAX) + RGBMAX) / (2 * RGBMAX) ' calculate luminosity


        ' Delta is nonzero in the Else branch, so the divisions below cannot divide by zero.
        If (MaxColor = MinColor) Then 'If R = G = B, then there is no color...
            SSS = 0 'Saturation = 0...
            HHH = UNDEFINED 'And hue is undefined...
        Else 'Else there is a color...
            If (LLL <= HSLMAX / 2) Then 'Get saturation (S) value...
                SSS = ((Delta * HSLMAX) + 0.5) / MaxPlusMin
            Else
                SSS = ((Delta * HSLMAX) + 0.5) / (2 * RGBMAX - MaxPlusMin)
            End If
            ' Get Hue (H) value...
            rDelta = (((MaxColor - R) * (HSLMAX / 6)) + 0.5) / Delta
            gDelta = (((MaxColor - G) * (HSLMAX / 6)) + 0.5) / Delta
            bDelta = (((MaxColor - B) * (HSLMAX / 6)) + 0.5) / Delta
            ' On a tie the first matching case wins, in the order red, green, blue.
            Select Case MaxColor
                Case R
                    HHH = bDelta - gDelta
                Case G
                    ' Pure green (0, 255, 0) gives 80 + 40 - 40 = 80, matching Green = 80 above.
                    HHH = (HSLMAX \ 3) + rDelta - bDelta
                Case B
                    HHH = ((2 * HSLMAX) \ 3) + gDelta - rDelta
            End Select
            ' A red hue can come out negative; adding 240 wraps it into 0..240.
            If (HHH < 0) Then
                HHH += HSLMAX
            End If
        End If
        'Return the resulting HSL color
        LHSLCol.Hue = HHH
        LHSLCol.Sat = SSS
        LHSLCol.Lum = LLL
        RGBtoHSL = LHSLCol
    End Function
    Private Function IMax(ByRef a As Short, ByRef b As Short) As Short
        IMax = (CShort(IIf(a > b, a, b)))
    End Function

    Private Function IMin(ByRef a As Short, ByRef b As Short) As Short
        IMin = CShort(IIf(a < b, a, b))
    End Function

    Function RgbRed(ByRef RGBCol As Integer) As Short
        ' The low byte is red, so &H123456 gives red &H56.
        RgbRed = RGBCol And &HFFs 'Return red component from RGB color
    End Function

    Function RgbGreen(ByRef RGBCol As Integer) As Short
        ' Masking and then dividing by 256 gives the middle byte; &H123456 gives green &H34.
        RgbGreen = (RGBCol And &HFF00) \ &H100 ' Return green component from RGB color
    End Function

    Function RgbBlue(ByRef RGBCol As Integer) As Short
        ' &H123456 gives blue &H12.
        RgbBlue = (RGBCol And &HFF0000) \ &H10000 ' Return blue component from RGB color
    End Function


End Module
