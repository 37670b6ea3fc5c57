Imports System.Drawing.Imaging

''' <summary>
''' One test for each job of the main window, run as its user runs it.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub StartShowsMenusAndColourSpaces()
        Dim frm As FormRasterPS = openForm(Nothing)

        ' The assembly's entry point must be declared in FormRasterPS, so this window is what the
        ' program starts.
        Assert.Same(GetType(FormRasterPS), GetType(FormRasterPS).Assembly.EntryPoint.DeclaringType)
        Assert.Equal({"File", "Basics", "Point Operations", "Filtering", "Geom. Trafo"}, frm.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        Assert.Equal({"RGB", "CMY", "HSV", "HLS"}, frm.ComboBoxColorSpace.Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub NewEmptiesBoxAndPanel()
        Dim frm As FormRasterPS = openForm(newImage(40, 30, Color.Red))

        frm.NewToolStripMenuItem.PerformClick()

        ' After New, Tag is "" where Open leaves "used", and the box holds a 1-pixel-wide image
        ' rather than Nothing.
        Assert.Equal("", frm.PictureBoxImage.Tag)
        Assert.Equal(1, frm.PictureBoxImage.Image.Width)
        Assert.Equal("State", frm.LabelState.Text)
        ' Every screen pixel of the result panel from row 440 to its bottom must be Silver, the
        ' opposite of the check after Open, so New clears what Open drew there.
        Assert.Equal(0, countNot(screenOf(frm.PictureBoxResult), Color.Silver, 440))
    End Sub

    <Fact>
    Public Sub OpenConvertsIndexedImageAndShowsImageInfo()
        Dim frm As FormRasterPS = openForm(Nothing)
        Dim filename As String = tempFile(".gif")

        newImage(40, 30, Color.Red).Save(filename, ImageFormat.Gif)
        ' Saving as GIF gives an 8-bit indexed file, the precondition for the conversion checked
        ' below.
        Assert.Equal(PixelFormat.Format8bppIndexed, New Bitmap(filename).PixelFormat)
        answer(filename)
        frm.OpenToolStripMenuItem.PerformClick()

        Assert.Equal("used", frm.PictureBoxImage.Tag)
        ' Open must turn the indexed image into 24-bit RGB.
        Assert.Equal(PixelFormat.Format24bppRgb, frm.PictureBoxImage.Image.PixelFormat)
        ' Compared with the colour decoded from the GIF itself rather than Color.Red, so palette
        ' rounding in the saved file cannot fail the test.
        Assert.Equal(New Bitmap(filename).GetPixel(5, 5).ToArgb(), imageOf(frm).GetPixel(5, 5).ToArgb())
        Assert.NotEqual(0, countNot(screenOf(frm.PictureBoxResult), Color.Silver, 440))
    End Sub

    <Fact>
    Public Sub SaveWritesFormatOfExtension()
        Dim frm As FormRasterPS = openForm(gradientImage(40, 30))
        Dim filename As String = tempFile(".png")

        ' Only the file name is typed, so the .png extension alone has to select the format.
        answer(filename)
        frm.SaveToolStripMenuItem.PerformClick()

        ' Using disposes the loaded bitmap so it lets go of the temp file.
        Using saved As New Bitmap(filename)
            Assert.Equal(ImageFormat.Png, saved.RawFormat)
            Assert.True(samePixels(imageOf(frm), saved))
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesWindow()
        Dim frm As FormRasterPS = openForm(Nothing)

        frm.ExitToolStripMenuItem.PerformClick()

        ' Exit must dispose the window, not just hide it.
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub ScrollBarsMoveLargeImage()
        Dim img As Bitmap = newImage(1000, 800, Color.Blue)
        Dim shown As Bitmap
        Dim frm As FormRasterPS

        ' Blue on x 0..299, white from 300 to the right edge.
        Graphics.FromImage(img).FillRectangle(Brushes.White, 300, 0, 700, 800)
        frm = openForm(img)
        Assert.True(frm.HScrollBar1.Visible And frm.VScrollBar1.Visible)
        ' 999 is the image width minus 1, the largest image x.
        Assert.Equal(999, frm.HScrollBar1.Maximum)

        ' Scrolled 300 pixels, box pixel (20, 20) shows image (320, 20), which is white, where
        ' unscrolled it would be blue; DrawToBitmap renders the box itself rather than copying the
        ' screen.
        frm.HScrollBar1.Value = 300
        shown = New Bitmap(frm.PictureBoxImage.Width, frm.PictureBoxImage.Height)
        frm.PictureBoxImage.DrawToBitmap(shown, New Rectangle(Point.Empty, shown.Size))

        Assert.Equal(Color.White.ToArgb(), shown.GetPixel(20, 20).ToArgb())
    End Sub

    <Fact>
    Public Sub HistogramPlotsEachChannel()
        Dim frm As FormRasterPS = openForm(newImage(40, 30, Color.Red))
        Dim panel As Bitmap

        frm.HistogramToolStripMenuItem.PerformClick()
        panel = screenOf(frm.PictureBoxResult)

        ' Red 255 fills the last bin of the first band, blue 0 the first bin of the third.
        Assert.Equal(Color.Red.ToArgb(), panel.GetPixel(1 + 255, 100).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), panel.GetPixel(1, 380).ToArgb())
    End Sub

    <Fact>
    Public Sub StatisticsOfKnownImages()
        Dim halves As Bitmap = newImage(20, 10, Color.Black)
        ' A uniform grey of 100 gives mean 100 and entropy 0 bits.
        Dim uniform() As Double = statistics(newImage(20, 10, Color.FromArgb(100, 100, 100)))
        Dim halved() As Double
        Dim frm As FormRasterPS

        ' Left half black, right half white: 100 pixels each at 0 and 255.
        Graphics.FromImage(halves).FillRectangle(Brushes.White, 10, 0, 10, 10)
        halved = statistics(halves)
        ' mean, Scewness, Excess, Entropy
        Assert.Equal(100.0, uniform(0), 1)
        Assert.Equal(0.0, uniform(3), 1)
        ' Mean (0 + 255) / 2 = 127.5; skewness 0 by symmetry; two equal spikes have kurtosis 1, so
        ' excess 1 − 3 = −2; two equally likely values carry 1 bit of entropy; precision 1 means
        ' one decimal place.
        Assert.Equal(127.5, halved(0), 1)
        Assert.Equal(0.0, halved(1), 1)
        Assert.Equal(-2.0, halved(2), 1)
        Assert.Equal(1.0, halved(3), 1)

        frm = openForm(halves)
        frm.StatisticsToolStripMenuItem.PerformClick()
        ' Rows 40 to 139 of the panel must not be all Silver after Statistics.
        Assert.NotEqual(0, countNot(screenOf(frm.PictureBoxResult), Color.Silver, 40, 140))
    End Sub

    <Fact>
    Public Sub ToGrayscaleWeightsChannels()
        Dim frm As FormRasterPS = openForm(newImage(4, 4, Color.FromArgb(200, 100, 50)))

        answer("2")
        frm.ToGrayscaleToolStripMenuItem.PerformClick()

        ' 124 matches the weights 0.299, 0.587 and 0.114: 59.8 + 58.7 + 5.7 = 124.2.
        Assert.Equal(Color.FromArgb(124, 124, 124), imageOf(frm).GetPixel(1, 1))
    End Sub

    <Fact>
    Public Sub ToBinaryThresholdsMean()
        Dim img As Bitmap = newImage(2, 1, Color.FromArgb(128, 128, 127))
        Dim frm As FormRasterPS

        ' The two pixels differ by one in blue only, with channel means 127.67 and 128, so one
        ' unit decides on which side of the threshold each falls.
        img.SetPixel(1, 0, Color.FromArgb(128, 128, 128))
        frm = openForm(img)
        frm.ToBinaryToolStripMenuItem.PerformClick()

        Assert.Equal(Color.FromArgb(0, 0, 0), imageOf(frm).GetPixel(0, 0))
        Assert.Equal(Color.FromArgb(255, 255, 255), imageOf(frm).GetPixel(1, 0))
    End Sub

    <Fact>
    Public Sub StepBackRestoresImageBeforeLastOperation()
        Dim frm As FormRasterPS = openForm(gradientImage(20, 10))
        Dim before As Bitmap = imageOf(frm)

        frm.InvertImgToolStripMenuItem.PerformClick()
        frm.StepBackToolStripMenuItem.PerformClick()

        Assert.True(samePixels(before, imageOf(frm)))
    End Sub

    <Fact>
    Public Sub InvertImage()
        Dim frm As FormRasterPS = openForm(newImage(4, 4, Color.FromArgb(200, 100, 50)))

        frm.InvertImgToolStripMenuItem.PerformClick()

        ' 255 − 200 = 55, 255 − 100 = 155, 255 − 50 = 205.
        Assert.Equal(Color.FromArgb(55, 155, 205), imageOf(frm).GetPixel(1, 1))
        Assert.Equal("Invert Image done", frm.LabelState.Text)
        Assert.Equal(Color.Lime, frm.LabelState.BackColor)
    End Sub

    <Fact>
    Public Sub ChangeBrightnessClampsChannels()
        Dim frm As FormRasterPS = openForm(newImage(4, 4, Color.FromArgb(200, 100, 50)))

        answer("100")
        frm.ChangeBrightToolStripMenuItem.PerformClick()

        ' 200 + 100 = 300 clamps to 255, while 100 + 100 = 200 and 50 + 100 = 150 stay in range.
        Assert.Equal(Color.FromArgb(255, 200, 150), imageOf(frm).GetPixel(1, 1))
    End Sub

    <Fact>
    Public Sub AutoContrastStretchesToFullRange()
        Dim img As Bitmap = newImage(2, 1, Color.FromArgb(50, 60, 70))
        Dim frm As FormRasterPS

        ' Red spans 50..200, green 60..100, blue 70..80; only stretching each channel between its
        ' own minimum and maximum sends both pixels to 0 and 255, since one shared range 50..200
        ' would map green 60 to 17.
        img.SetPixel(1, 0, Color.FromArgb(200, 100, 80))
        frm = openForm(img)
        frm.AutoContrastToolStripMenuItem.PerformClick()

        Assert.Equal(Color.FromArgb(0, 0, 0), imageOf(frm).GetPixel(0, 0))
        Assert.Equal(Color.FromArgb(255, 255, 255), imageOf(frm).GetPixel(1, 0))
    End Sub

    <Fact>
    Public Sub HistogramEqualizationMapsCumulativeShare()
        Dim img As Bitmap = newImage(10, 10, Color.FromArgb(200, 200, 200))
        Dim frm As FormRasterPS

        ' Four columns of ten rows: 40 dark pixels, the other 60 at 200.
        Graphics.FromImage(img).FillRectangle(New SolidBrush(Color.FromArgb(10, 10, 10)), 0, 0, 4, 10)
        frm = openForm(img)
        frm.HistoEqualToolStripMenuItem.PerformClick()

        ' 40 of 100 pixels at or below 10 give 40 · 255 / 100 = 102.
        Assert.Equal(Color.FromArgb(102, 102, 102), imageOf(frm).GetPixel(0, 0))
        ' All 100 pixels lie at or below 200, so the bright level maps to 255.
        Assert.Equal(Color.FromArgb(255, 255, 255), imageOf(frm).GetPixel(9, 9))

        ' 2903 × 2901 pixels: the full count times 255 lies past the Integer range.
        frm = openForm(newImage(2903, 2901, Color.FromArgb(200, 200, 200)))
        frm.HistoEqualToolStripMenuItem.PerformClick()
        Assert.Equal(Color.FromArgb(255, 255, 255), imageOf(frm).GetPixel(2902, 2900))
    End Sub

    <Fact>
    Public Sub GammaCorrection()
        Dim frm As FormRasterPS = openForm(newImage(4, 4, Color.FromArgb(64, 64, 64)))

        answer("0.5")
        frm.GammaCorrToolStripMenuItem.PerformClick()

        ' 64 / 255 ≈ 0.251, raised to 0.5 gives ≈ 0.501, and × 255 ≈ 127.8, so 128; with the
        ' exponent 1 / 0.5 it would be 16.
        Assert.Equal(Color.FromArgb(128, 128, 128), imageOf(frm).GetPixel(1, 1))
    End Sub

    <Fact>
    Public Sub QuantizationKeepsStepLevels()
        Dim frm As FormRasterPS = openForm(gradientImage(64, 4))

        answer("4")
        frm.QuantizationToolStripMenuItem.PerformClick()

        ' Red runs 0, 4, …, 252 along x and Distinct keeps first-seen order, so the levels must
        ' appear rising, with 252 landing on 255.
        Assert.Equal({0, 64, 128, 192, 255}, Enumerable.Range(0, 64).Select(Function(x) CInt(imageOf(frm).GetPixel(x, 0).R)).Distinct())
    End Sub

    <Fact>
    Public Sub DesaturationBlendsTowardMean()
        Dim frm As FormRasterPS = openForm(newImage(4, 4, Color.FromArgb(200, 100, 50)))

        answer("0.5")
        frm.DesaturationToolStripMenuItem.PerformClick()

        ' Mean (200 + 100 + 50) / 3 ≈ 116.67; halfway toward it, 200 → 158.3, 100 → 108.3 and 50 →
        ' 83.3, giving 158, 108, 83.
        Assert.Equal(Color.FromArgb(158, 108, 83), imageOf(frm).GetPixel(1, 1))
    End Sub

    ''' <summary>
    ''' A lone white pixel in the middle of a black 9 × 9 image, run through a filter menu item:
    ''' what the middle and its right neighbour become.
    ''' </summary>
    <Theory>
    <InlineData("BoxFilterToolStripMenuItem", Nothing, 28, 28)>
    <InlineData("WeightedBoxToolStripMenuItem", Nothing, 51, 31)>
    <InlineData("GaussFilterToolStripMenuItem", Nothing, 85, 42)>
    <InlineData("MinFilterToolStripMenuItem", Nothing, 0, 0)>
    <InlineData("MaxFilterToolStripMenuItem", Nothing, 255, 255)>
    <InlineData("MedFilterToolStripMenuItem", Nothing, 0, 0)>
    <InlineData("ErosionToolStripMenuItem", Nothing, 0, 0)>
    <InlineData("DilatationToolStripMenuItem", Nothing, 255, 255)>
    <InlineData("OpeningToolStripMenuItem", "2", 1, 1)>
    <InlineData("ClosingToolStripMenuItem", "2", 254, 0)>
    Public Sub FilterSpreadsLonePixel(ByVal item As String, ByVal reply As String, ByVal middle As Integer, ByVal neighbour As Integer)
        Dim img As Bitmap = newImage(9, 9, Color.Black)
        Dim frm As FormRasterPS

        img.SetPixel(4, 4, Color.White)
        frm = openForm(img)
        ' Rows with no reply must show no dialog, since a dialog with no queued answer fails the
        ' test.
        If reply IsNot Nothing Then answer(reply)
        menuItem(frm, item).PerformClick()

        ' For the 3 × 3 box filter, 255 / 9 ≈ 28 at the middle and at the neighbour, since both
        ' windows hold the white pixel once.
        Assert.Equal(middle, imageOf(frm).GetPixel(4, 4).R)
        Assert.Equal(neighbour, imageOf(frm).GetPixel(5, 4).R)
        ' Every queued reply must have been taken by a dialog.
        Assert.Equal(0, answersLeft())
    End Sub

    <Fact>
    Public Sub OpeningLeavesCornersOutsideElement()
        Dim img As Bitmap = newImage(9, 9, Color.Black)
        Dim frm As FormRasterPS

        ' A 3 × 3 white square covering x and y 3..5.
        Graphics.FromImage(img).FillRectangle(Brushes.White, 3, 3, 3, 3)
        frm = openForm(img)
        answer("1")
        frm.OpeningToolStripMenuItem.PerformClick()

        ' Erosion with the 4-neighbourhood keeps only the middle; dilation grows it to a cross.
        Assert.Equal(255, imageOf(frm).GetPixel(4, 3).R)
        Assert.Equal(1, imageOf(frm).GetPixel(3, 3).R)
    End Sub

    ''' <summary>
    ''' A vertical edge from 100 to 150 between columns 7 and 8 of a 16 × 16 image: what the flat
    ''' column 2 and the edge columns 7 and 8 become.
    ''' </summary>
    <Theory>
    <InlineData("EdgeSharpToolStripMenuItem", "1.0", 100, 50, 150)>
    <InlineData("UnsharpMaskToolStripMenuItem", "2.0", 100, 70, 180)>
    <InlineData("LaplaceOperatorToolStripMenuItem", Nothing, 0, 0, 250)>
    <InlineData("SobelOperatorToolStripMenuItem", Nothing, 0, 200, 200)>
    <InlineData("PrewittOperatorToolStripMenuItem", Nothing, 0, 150, 150)>
    Public Sub FilterAnswersEdge(ByVal item As String, ByVal reply As String, ByVal flat As Integer, ByVal left As Integer, ByVal right As Integer)
        Dim img As Bitmap = newImage(16, 16, Color.FromArgb(100, 100, 100))
        Dim frm As FormRasterPS

        ' Columns 8..15 at 150, columns 0..7 at 100.
        Graphics.FromImage(img).FillRectangle(New SolidBrush(Color.FromArgb(150, 150, 150)), 8, 0, 8, 16)
        frm = openForm(img)
        If reply IsNot Nothing Then answer(reply)
        menuItem(frm, item).PerformClick()

        ' Sobel weighs the column difference 1 + 2 + 1 = 4 times, 4 × 50 = 200, and Prewitt 1 + 1
        ' + 1 = 3 times, 150; columns 7 and 8 both straddle the edge, while the flat column 2
        ' gives 0.
        Assert.Equal(flat, imageOf(frm).GetPixel(2, 8).R)
        Assert.Equal(left, imageOf(frm).GetPixel(7, 8).R)
        Assert.Equal(right, imageOf(frm).GetPixel(8, 8).R)
    End Sub

    ''' <summary>
    ''' Pixels of bmp in rows top to bottom − 1 that are not col.
    ''' </summary>
    Private Function countNot(ByVal bmp As Bitmap, ByVal col As Color, ByVal top As Integer, Optional ByVal bottom As Integer = -1) As Integer
        Dim x, y, n As Integer
        ' A negative bottom, the default, means up to the last row.
        If bottom < 0 Then bottom = bmp.Height
        For y = top To bottom - 1
            For x = 0 To bmp.Width - 1
                If bmp.GetPixel(x, y).ToArgb() <> col.ToArgb() Then n += 1
            Next x
        Next y
        Return n
    End Function

    ''' <summary>
    ''' The figures that Statistics prints for the red channel of img.
    ''' </summary>
    Private Function statistics(ByVal img As Bitmap) As Double()
        Dim objHisto As New RPShistogram
        objHisto.binnedHistogram(img, 5)
        ' Reads element 1 of the private Double array fields mean, Sc, Ex and En through
        ' reflection, in that order, so callers index them 0 to 3.
        Return {"mean", "Sc", "Ex", "En"}.Select(Function(n) CType(GetType(RPShistogram).GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objHisto), Double())(1)).ToArray()
    End Function

End Class
