Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms
Imports Xunit

Public Class HelperTests

    ''' <summary>
    ''' Values are on a 0 to 240 scale: the pure primaries give hues 0, 80 and 160 at saturation 240
    ''' and lightness 120, while grey has saturation 0.
    ''' </summary>
    <Theory>
    <InlineData(255, 0, 0, 0, 240, 120)>
    <InlineData(0, 255, 0, 80, 240, 120)>
    <InlineData(0, 0, 255, 160, 240, 120)>
    <InlineData(128, 128, 128, 160, 0, 121)>
    <InlineData(255, 200, 200, 0, 240, 215)>
    Public Sub RGBtoHSLGivesHueSaturationAndLightnessOn240Scale(r As Integer, g As Integer, b As Integer, hue As Short, sat As Short, lum As Short)
        Dim hsl = RGBtoHSL(RGB(r, g, b))
        Assert.Equal({hue, sat, lum}, {hsl.Hue, hsl.Sat, hsl.Lum})
    End Sub

    <Fact>
    Public Sub EmbossDrawsWhiteAndGreenText()
        Using box As New PictureBox With {.Size = New Size(120, 40)}
            ' Emboss sets box.Image to a bitmap with the text drawn at the given offsets.
            Emboss(box, "HeightMap", 30, 30)
            Dim image = DirectCast(box.Image, Bitmap)
            ' The colours of the pixels, without their alpha: the text is drawn smoothed.
            Dim colours = (From x In Enumerable.Range(0, image.Width), y In Enumerable.Range(0, image.Height)
                           Select image.GetPixel(x, y).ToArgb And &HFFFFFF).ToList
            Assert.Contains(Color.White.ToArgb And &HFFFFFF, colours)
            ' QBColor(2) is converted from its OLE colour so that it compares with the bitmap's
            ' pixels.
            Assert.Contains(ColorTranslator.FromOle(QBColor(2)).ToArgb And &HFFFFFF, colours)
        End Using
    End Sub

End Class
