''' <summary>
''' The jobs of Geom. Trafo, with their parameter dialogs and picked point pairs.
''' </summary>
Public Class GeoTests

    ''' <summary>
    ''' Each mapping samples the source at its mapped point: x, y of the result shows srcX, srcY
    ''' of the input.
    ''' </summary>
    <Theory>
    <InlineData("TranslationToolStripMenuItem", "5;5", 15, 15, 10, 10)>
    <InlineData("ScalingToolStripMenuItem", "2.0;0.5", 10, 5, 5, 10)>
    <InlineData("TwirlMappingToolStripMenuItem", "", 20, 15, 20, 15)>
    <InlineData("RippleMappingToolStripMenuItem", "20;20;3;3", 0, 5, 3, 5)>
    <InlineData("SphereMappingToolStripMenuItem", "", 20, 15, 20, 15)>
    Public Sub MappingSamplesSource(ByVal item As String, ByVal reply As String, ByVal x As Integer, ByVal y As Integer, ByVal srcX As Integer, ByVal srcY As Integer)
        ' openForm shows a fresh main window and loads the gradient through File > Open; pixel x,
        ' y of that image is (4x, 4y, 128), so e.g. source (10, 10) is (40, 40, 128).
        Dim frm As FormRasterPS = openForm(gradientImage(40, 30))
        ' imageOf hands back a clone, so src keeps the input after the job replaces the box's
        ' image.
        Dim src As Bitmap = imageOf(frm)

        ' The reply is queued before the click because the dialog is modal; the module's timer
        ' types its ";"-separated fields into the text boxes in name order and presses OK, and an
        ' empty reply types nothing.
        answer(reply)
        menuItem(frm, item).PerformClick()

        Assert.Equal(Color.Lime, frm.LabelState.BackColor)
        Assert.False(samePixels(src, imageOf(frm)))
        ' For the translation row, result (15, 15) must show source (10, 10), which is (40, 40,
        ' 128); for scaling by 2.0 and 0.5, result (10, 5) shows source (5, 10); near allows one
        ' unit per channel.
        Assert.True(near(src.GetPixel(srcX, srcY), imageOf(frm).GetPixel(x, y)))
    End Sub

    <Fact>
    Public Sub RotationKeepsWhiteAreaWhite()
        Dim frm As FormRasterPS = openForm(newImage(60, 40, Color.White))

        answer("15")
        frm.RotationToolStripMenuItem.PerformClick()

        ' The 15 degrees typed into the prompt, in radians 2π · 15 / 360 ≈ 0.262;
        ' assertWhiteInside applies this mapping to each result pixel to find its point in the
        ' input.
        assertWhiteInside(imageOf(frm), New RPSgeoMapping.Rotation(2 * Math.PI * 15 / 360).getInverse())
    End Sub

    <Fact>
    Public Sub ShearKeepsWhiteAreaWhite()
        Dim frm As FormRasterPS = openForm(newImage(60, 40, Color.White))

        answer("10;20")
        frm.ShearToolStripMenuItem.PerformClick()

        assertWhiteInside(imageOf(frm), New RPSgeoMapping.Shear(2 * Math.PI * 10 / 360, 2 * Math.PI * 20 / 360).getInverse())
    End Sub

    <Fact>
    Public Sub AffineAllRoundsUseTheirOwnPicks()
        Dim frm As FormRasterPS = openForm(gradientImage(40, 30))
        Dim src As Bitmap = imageOf(frm)
        Dim shifted As Bitmap

        answer("")
        frm.AffineAllToolStripMenuItem.PerformClick()
        ' Three pairs, each target 3 pixels right of its source, (5,5)→(8,5), (20,5)→(23,5),
        ' (5,20)→(8,20), make a shift by 3 in x, so result (13, 10) must equal source (10, 10)
        ' exactly.
        pickPairs(frm, 5, 5, 8, 5, 20, 5, 23, 5, 5, 20, 8, 20)
        shifted = imageOf(frm)
        Assert.Equal("Geometric Affine-All done", frm.LabelState.Text)
        Assert.Equal(src.GetPixel(10, 10), shifted.GetPixel(13, 10))

        ' A second round whose pairs leave every point in place.
        answer("")
        frm.AffineAllToolStripMenuItem.PerformClick()
        ' Every target equals its source, so the image must stay as it is; were the first round's
        ' picks reused, it would shift by 3 again and samePixels would fail.
        pickPairs(frm, 5, 5, 5, 5, 20, 5, 20, 5, 5, 20, 5, 20)
        Assert.True(samePixels(shifted, imageOf(frm)))
    End Sub

    <Fact>
    Public Sub ProjectiveMappingTakesPicksToTargets()
        Dim frm As FormRasterPS = openForm(gradientImage(40, 30))
        Dim src As Bitmap = imageOf(frm)

        answer("")
        frm.ProjecMappingToolStripMenuItem.PerformClick()
        ' The four corners of the rectangle 10..30 × 10..25, each moved 3 pixels right, so result
        ' (18, 15) shows source (15, 15).
        pickPairs(frm, 10, 10, 13, 10, 30, 10, 33, 10, 30, 25, 33, 25, 10, 25, 13, 25)

        Assert.Equal("Projective Mapping done", frm.LabelState.Text)
        Assert.True(near(src.GetPixel(15, 15), imageOf(frm).GetPixel(18, 15)))
    End Sub

    <Fact>
    Public Sub PicksOnScrolledImageTakeImagePixels()
        Dim img As Bitmap = newImage(800, 40, Color.Black)
        Dim frm As FormRasterPS

        Graphics.FromImage(img).FillRectangle(Brushes.White, 80, 0, 10, 40)
        frm = openForm(img)
        ' Scrolled by 80, box x 0 is image x 80; read as image points, the picks (80,0)→(80,0),
        ' (90,0)→(100,0), (80,10)→(80,10) give x' = 80 + 2(x − 80), so result x 95 samples 87.5
        ' inside the stripe 80..89, while read as box points they would give x' = 2x and sample
        ' 47.5, which is black.
        frm.HScrollBar1.Value = 80

        ' Pairs that double the width from the view's left edge, where the white stripe starts.
        answer("")
        frm.AffineAllToolStripMenuItem.PerformClick()
        pickPairs(frm, 0, 0, 0, 0, 10, 0, 20, 0, 0, 10, 0, 10)

        Assert.True(near(Color.White, imageOf(frm).GetPixel(95, 20)))
    End Sub

    <Fact>
    Public Sub BilinearMappingRunsAndStepsBack()
        Dim frm As FormRasterPS = openForm(gradientImage(40, 30))
        Dim src As Bitmap = imageOf(frm)

        answer("")
        frm.BilinearMappingToolStripMenuItem.PerformClick()
        ' The top corners stay and the bottom corners move 4 pixels inward, (30,25)→(26,25) and
        ' (10,25)→(14,25), so result (26, 25) shows source (30, 25).
        pickPairs(frm, 10, 10, 10, 10, 30, 10, 30, 10, 30, 25, 26, 25, 10, 25, 14, 25)

        Assert.Equal("Bilinear Mapping done", frm.LabelState.Text)
        Assert.True(near(src.GetPixel(30, 25), imageOf(frm).GetPixel(26, 25)))
        frm.StepBackToolStripMenuItem.PerformClick()
        Assert.True(samePixels(src, imageOf(frm)))
    End Sub

    <Fact>
    Public Sub BilinearMakeMappingTakesSquareToTrapezoid()
        Dim P() As Point2Ddbl = {New Point2Ddbl(0, 0), New Point2Ddbl(10, 0), New Point2Ddbl(10, 10), New Point2Ddbl(0, 10)}
        Dim Q() As Point2Ddbl = {New Point2Ddbl(0, 0), New Point2Ddbl(10, 0), New Point2Ddbl(8, 10), New Point2Ddbl(2, 10)}
        Dim geoMapping As New RPSgeoMapping.BilinearMapping(0, 0, 0, 0, 0, 0, 0, 0, True)
        Dim i As Integer

        geoMapping.makeMapping(P(0), P(1), P(2), P(3), Q(0), Q(1), Q(2), Q(3))

        For i = 0 To 3
            ' The return value is dropped and P(i) is read afterwards, so the check relies on
            ' applyTo moving the point it is given; 9 is the decimal precision Assert.Equal uses
            ' for doubles.
            geoMapping.applyTo(P(i))
            Assert.Equal(Q(i).getX(), P(i).getX(), 9)
            Assert.Equal(Q(i).getY(), P(i).getY(), 9)
        Next i
    End Sub

    ''' <summary>
    ''' Every pixel whose source point lies 2 pixels or more inside the white input is white still.
    ''' </summary>
    Private Sub assertWhiteInside(ByVal img As Bitmap, ByVal geoMapping As RPSgeoMapping.Mapping)
        Dim x, y As Integer
        Dim pnt As Point2Ddbl
        For y = 0 To img.Height - 1
            For x = 0 To img.Width - 1
                pnt = geoMapping.applyTo(New Point2Ddbl(x, y))
                ' Source points closer than 2 pixels to a border are skipped; for the 60 × 40
                ' images, x must lie in 2..57 and y in 2..37.
                If pnt.getX() >= 2 And pnt.getY() >= 2 And pnt.getX() <= img.Width - 3 And pnt.getY() <= img.Height - 3 Then
                    Assert.True(near(Color.White, img.GetPixel(x, y)), "pixel " & x & ", " & y & ": " & img.GetPixel(x, y).ToString())
                End If
            Next x
        Next y
    End Sub

    Private Function near(ByVal a As Color, ByVal b As Color) As Boolean
        ' CInt widens before subtracting so a negative difference of two Byte values cannot
        ' overflow; alpha is not compared.
        Return Math.Abs(CInt(a.R) - b.R) <= 1 And Math.Abs(CInt(a.G) - b.G) <= 1 And Math.Abs(CInt(a.B) - b.B) <= 1
    End Function

End Class
