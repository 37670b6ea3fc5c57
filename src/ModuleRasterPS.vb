Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Module ModuleRasterPS

    '##########################################################
    Public Enum enumChannel
        ''' <summary>
        ''' Members are compared by number elsewhere, so their values matter: binnedHistogram treats
        ''' everything up to CMY (15) as 0..255 data and larger values as 0..1 data, and the plot
        ''' functions test ranges such as Red..Blue or Cyan..Yellow. Single components map to
        ''' histogram columns by their last digit: Gray to 0, Red, Cyan and the two hues to 1, the
        ''' second component of each space to 2, the third to 3, and Alpha to 4.
        ''' </summary>
        Gray = 0            ' Farbe je Einzelkanal
        Red = 1
        Green = 2
        Blue = 3
        Alpha = 4
        ''' <summary>
        ''' The combined values ending in 5 (RGB, CMY, HSV, HLS) make binnedHistogram fill columns 1
        ''' to 3 in one pass; the plot functions then show one component at a time.
        ''' </summary>
        RGB = 5             ' Summe aller Kanäle
        Cyan = 11
        Magenta = 12
        Yellow = 13
        CMY = 15
        HSV_Hue = 21        ' Farbton
        HSV_Saturation = 22
        HSV_Value = 23
        ''' <summary>
        ''' The HSV and HLS members lie above CMY, so their components arrive as fractions 0..1 and
        ''' are binned after multiplying by RPShistogram.BN.
        ''' </summary>
        HSV = 25
        HLS_Hue = 31
        HLS_Luminance = 32
        HLS_Saturation = 33
        HLS = 35
    End Enum
    '##########################################################
    Public Enum enumGrayColorWeight
        ''' <summary>
        ''' Picks the weights grayscaleImage gives R, G and B. Equal averages the three, and
        ''' Television and ITU_BT_709 use luma weights; values outside 1..3 fall back to Equal.
        ''' </summary>
        Equal = 1
        Television = 2
        ITU_BT_709 = 3
    End Enum
    '##########################################################
    Public Enum enumMorphOper
        ''' <summary>
        ''' Only the sign is used: morphologFilter takes the minimum for a negative value and the
        ''' maximum otherwise, and shifts each sample by Math.Sign of it.
        ''' </summary>
        Erosion = -1
        Dilatation = 1
    End Enum
    '##########################################################
    Public Enum enumMorphFilter
        ''' <summary>
        ''' Selects the structuring element in morphologFilter: 20 is the 3x3 cross, 30 the full 3x3
        ''' square, and 50 a 5x5 square with its four corners cut. Any other value falls back to the
        ''' cross.
        ''' </summary>
        Neighbourhood4_3x3 = 20
        Neighbourhood8_3x3 = 30
        DiskFormedFilter_5x5 = 50
    End Enum
    '##########################################################
    Public Enum enumNonLinFilter
        ''' <summary>
        ''' minmaxMedianFilter tests only for -1 and 1, so every other value, not just 0, gives the
        ''' median.
        ''' </summary>
        Minimum = -1
        Median = 0
        Maximum = 1
    End Enum
    '##########################################################
    Public Enum enumWeightFilter
        ''' <summary>
        ''' Selects the kernel in weightedFilter. A value outside this list uses a 3x3 kernel of 0.1
        ''' with 0.2 in the centre, whose weights also sum to 1.
        ''' </summary>
        RoundFilter = 30
        GaussFilter_3x3 = 31
        LaplaceFilter_3x3 = 32
        GaussFilter_5x5 = 51
        LaplaceFilter_5x5 = 52
    End Enum
    '##########################################################
    Public Enum enumGradFilter
        ''' <summary>
        ''' Selects the mask in gradientFilter; any value other than these two uses the Sobel mask.
        ''' </summary>
        SobelFilter_3x3 = 31
        PrewittFilter_3x3 = 32
    End Enum
    '##########################################################
    Public Enum enumGradOutput
        ''' <summary>
        ''' Chooses what gradientFilter writes: the clamped gradient magnitude, or the gradient
        ''' angle scaled to 0..255.
        ''' </summary>
        EdgeStrength = 0
        EdgeOrientation = 1
    End Enum
    '##########################################################
    '##########################################################

    Public Class RPSimgResult
        ''' <summary>
        ''' Carries the outcome of the image operations here. ans is False when an operation refused
        ''' its input (indexed format or histogram failure), and img is then an unchanged clone of
        ''' the input; otherwise ans is True and img holds the processed picture.
        ''' </summary>
        Public ans As Boolean
        Public img As Bitmap
    End Class

    ''' <summary>
    ''' Bridges 8-bit indexed bitmaps and color values: it reads a pixel through the palette, and it
    ''' writes a gray level by looking up a palette slot chosen in advance by preparePaletteIndex.
    ''' </summary>
    Public Class RPSindexedImg

        ''' <summary>
        ''' Lookup table from a gray level 0..255 to the palette slot nearest that gray.
        ''' SetIndexedPixel reads it, so preparePaletteIndex must run on the same bitmap's palette
        ''' before any write.
        ''' </summary>
        Public paletteIndex(255) As Integer


        ''' <summary>
        ''' Locks a 1x1 rectangle at (x, y), treats the first byte at Scan0 as the palette index and
        ''' returns that palette entry. The lock is needed because Scan0 points into pixel memory
        ''' only while the bits are locked.
        ''' </summary>
        Public Function GetIndexedPixel(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer) As Color
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(x, y, 1, 1), ImageLockMode.[ReadOnly], bmp.PixelFormat)
            Dim col As Color = bmp.Palette.Entries(Marshal.ReadByte(bd.Scan0))
            ' Every LockBits must be paired with UnlockBits before the bitmap is used again. The
            ' byte was read first because Scan0 is no longer valid after unlocking.
            bmp.UnlockBits(bd)
            Return col
        End Function

        ''' <summary>
        ''' Only c.R picks the slot, so the method suits gray colors where R, G and B are equal; for
        ''' (200, 100, 50) it writes the slot chosen for gray level 200. One byte at the locked
        ''' pixel's address is overwritten, and ReadWrite access keeps the change on unlock.
        ''' </summary>
        Public Sub SetIndexedPixel(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal c As Color)
            'prepare index
            Dim paleteIndex As Integer
            paleteIndex = Me.paletteIndex(c.R)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(x, y, 1, 1), ImageLockMode.[ReadWrite], bmp.PixelFormat)
            Marshal.WriteByte(bd.Scan0, CByte(paleteIndex))
            bmp.UnlockBits(bd)
        End Sub

        ''' <summary>
        ''' Fills paletteIndex: for each gray level r it scans palette entries 0..255 and keeps the
        ''' one with the smallest squared RGB distance to (r, r, r). For r = 128, an entry (130,
        ''' 126, 128) scores 4 + 4 + 0 = 8, while an exact (128, 128, 128) scores 0 and ends the
        ''' search at once. The palette must have 256 entries, since Entries(g) is read for every g
        ''' up to 255.
        ''' </summary>
        Public Sub preparePaletteIndex(ByVal bmp As Bitmap)
            Dim r, g As Integer
            Dim col As System.Drawing.Color
            Dim dr, dg, db As Integer
            Dim distance As Integer
            Dim minDistance As Integer = Int32.MaxValue
            Dim minIndex As Integer = 0
            Dim amax As Integer = 255
            For r = 0 To amax
                For g = 0 To amax
                    col = bmp.Palette.Entries(g)
                    dr = r - col.R
                    dg = r - col.G
                    db = r - col.B
                    distance = dr * dr + dg * dg + db * db
                    ' An exact match cannot be beaten, so the inner loop stops and minIndex keeps
                    ' that slot.
                    If distance = 0 Then
                        minIndex = g
                        Exit For
                    End If
                    ' Strict less-than means ties go to the lowest palette index.
                    If distance < minDistance Then
                        minDistance = distance
                        minIndex = g
                    End If
                Next
                If minIndex >= 256 Then minIndex = 255
                paletteIndex(r) = minIndex
                ' Both trackers are reset per gray level; without this, the best distance from the
                ' previous level would block matches for the next one.
                minDistance = Int32.MaxValue
                minIndex = 0
            Next
        End Sub

        ''' <summary>
        ''' Makes a 24bpp RGB copy of a bitmap by drawing it onto a fresh bitmap of the same pixel
        ''' size. The point and filter functions refuse indexed formats, so an indexed image can go
        ''' through them after this step. The caller owns the returned bitmap and disposes it.
        ''' </summary>
        Public Function convertFromIndexed(ByVal img As Bitmap) As Bitmap
            Dim width As Integer = img.Width
            Dim height As Integer = img.Height
            Dim dest As Bitmap = New Bitmap(width, height, Imaging.PixelFormat.Format24bppRgb)
            ' The Graphics is disposed right after drawing to free its GDI+ handle; dest stays
            ' valid.
            Dim g As Graphics = Graphics.FromImage(dest)
            g.DrawImageUnscaled(img, 0, 0)
            g.Dispose()

            Return dest
        End Function


    End Class


    ' #################################################################
    ' RPShistogram: Histogramm
    ' #################################################################
    Public Class RPShistogram

        ''' <summary>
        ''' amax is the top value of an 8-bit channel and bounds the per-bin loops that compute the
        ''' statistics.
        ''' </summary>
        Private amax As Integer = 255
        ''' <summary>
        ''' K is the number of input levels and B the number of bins; with both at 256, value v goes
        ''' into bin v·B/K = v. HA is sized from B when the object is built, so changing B
        ''' afterwards does not resize it.
        ''' </summary>
        Public K As Integer = 256
        Public B As Integer = 256
        ''' <summary>
        ''' Scale for channels whose values are fractions 0..1 (HSV, HLS): value t goes to bin t·BN,
        ''' so 0..1 spans bins 0..250 and 1.0 stays below B.
        ''' </summary>
        Public BN As Integer = 250
        ''' <summary>
        ''' Counts per bin and per column, with rows 0..B (257 rows). Column 0 is gray, columns 1 to
        ''' 3 are the three components of the chosen space, and column 4 is alpha. Counts are only
        ''' ever added, so each caller here builds a fresh RPShistogram per image.
        ''' </summary>
        Public HA(B, 4) As Integer
        ''' <summary>
        ''' Row 1 holds each column's minimum and row 2 its maximum, as integers; row 0 is not used.
        ''' autoContrast reads rows 1 and 2.
        ''' </summary>
        Public HE(2, 4) As Integer
        ''' <summary>
        ''' hbins is the pixel height of the tallest histogram bar and hmarg the gap between bands;
        ''' together they put the baseline of band pos at y = pos · 140.
        ''' </summary>
        Private hbins As Integer = 120
        Private hmarg As Integer = 20


        ''' <summary>
        ''' Per-column statistics that binnedHistogram writes and plotStatistics reads, so
        ''' plotStatistics shows zeros until binnedHistogram has run on the same instance.
        ''' </summary>
        Private mean(4) As Double
        Private std(4) As Double
        Private Ex(4) As Double
        Private Sc(4) As Double
        Private En(4) As Double


        ' #############################################################
        Public Function binnedHistogram(ByVal img As Bitmap, ByVal channel As Integer) As Boolean
            ' ---------------------------------------------------------
            ' Histogramm des Bilds bilden
            ' ---------------------------------------------------------
            Dim ta(4), tb As Double
            ' Holds the sum of squares per column; after the pixel loop it is overwritten with the
            ' variance and reused that way for the fourth-moment normalisation.
            Dim ta_old(4) As Double
            Dim iw(2) As Integer
            ' Relative frequency of each bin per column, built from HA after counting.
            Dim ihist(4, amax) As Double
            Dim hmap, smin(4), smax(4) As Integer
            Dim nbtot As Integer
            Dim i, w, h, x, y, ntel As Integer
            Dim p As System.Drawing.Color
            ' ---------------------------------------------------------
            Dim obj_color As New RPScolorSpace
            ' Receives the three components returned by the RPScolorSpace conversions.
            Dim iwconv(2) As Double
            ' ---------------------------------------------------------

            w = img.Width
            h = img.Height

            ' - Array initialiseren -----------------------------------
            For ntel = 0 To 4
                ' The minimum starts at the top value and the maximum at 0, so the first pixel's
                ' value replaces both. mean serves as the running sum until it is divided by the
                ' pixel count.
                smin(ntel) = amax : smax(ntel) = 0 : mean(ntel) = 0 : ta_old(ntel) = 0
            Next ntel

            ' Visits every pixel with GetPixel. Only the ta entries belonging to the chosen
            ' channel are written and the others stay 0, so those other columns count every pixel
            ' in bin 0 and carry no useful statistics.
            For y = 0 To h - 1
                For x = 0 To w - 1
                    p = img.GetPixel(x, y)
                    ' Each branch writes only its own columns: the single components Red..Alpha
                    ' fill one column, and the combined RGB, CMY, HSV and HLS values fill columns
                    ' 1 to 3.
                    If channel = enumChannel.Gray Then
                        ' Gray is the plain mean of R, G and B, kept as a Double, so (100, 50, 30)
                        ' gives 60.
                        ta(0) = (Int(p.R) + Int(p.G) + Int(p.B)) / 3
                    ElseIf channel = enumChannel.Red Then
                        ta(1) = Int(p.R)
                    ElseIf channel = enumChannel.Green Then
                        ta(2) = Int(p.G)
                    ElseIf channel = enumChannel.Blue Then
                        ta(3) = Int(p.B)
                    ElseIf channel = enumChannel.Alpha Then
                        ta(4) = Int(p.A)
                    ElseIf channel = enumChannel.RGB Then
                        ta(1) = Int(p.R) : ta(2) = Int(p.G) : ta(3) = Int(p.B)
                    ElseIf channel = enumChannel.CMY Then
                        iw(0) = Int(p.R) : iw(1) = Int(p.G) : iw(2) = Int(p.B)
                        ' RGBtoCMY returns 255 minus each component, still in 0..255, so CMY uses
                        ' the same binning as RGB; (200, 100, 50) becomes (55, 155, 205).
                        iwconv = obj_color.RGBtoCMY(iw)
                        ta(1) = iwconv(0) : ta(2) = iwconv(1) : ta(3) = iwconv(2)
                    ElseIf channel = enumChannel.HSV Then
                        iw(0) = Int(p.R) : iw(1) = Int(p.G) : iw(2) = Int(p.B)
                        ' RGBtoHSV returns hue, saturation and value, each in 0..1, which is why
                        ' HSV is binned with BN.
                        iwconv = obj_color.RGBtoHSV(iw)
                        ta(1) = iwconv(0) : ta(2) = iwconv(1) : ta(3) = iwconv(2)
                    ElseIf channel = enumChannel.HLS Then
                        iw(0) = Int(p.R) : iw(1) = Int(p.G) : iw(2) = Int(p.B)
                        ' RGBtoHLS returns hue, luminance and saturation in 0..1, in that order,
                        ' so column 2 holds luminance.
                        iwconv = obj_color.RGBtoHLS(iw)
                        ta(1) = iwconv(0) : ta(2) = iwconv(1) : ta(3) = iwconv(2)
                    End If

                    ' All five columns are updated for every pixel, whether or not the channel
                    ' wrote to them.
                    For ntel = 0 To 4
                        If channel <= enumChannel.CMY Then
                            ' Channels up to CMY carry values 0..255: gray, RGB, alpha and CMY.
                            ' Assigning the Double to the Integer hmap rounds to the nearest
                            ' integer, so a gray mean of 10.67 lands in bin 11.
                            hmap = ta(ntel) * B / K
                        Else
                            ' Fractions are spread over 0..250: a hue of 0.0556 gives 13.9, stored
                            ' as bin 14.
                            hmap = ta(ntel) * BN
                        End If

                        ' A bin outside 0..B-1 stops the whole call with a message and False.
                        ' Counts already added for earlier pixels stay in HA, so the object is not
                        ' reused after a failure.
                        If (hmap >= 0 And hmap < B) Then
                            HA(hmap, ntel) += 1
                        Else
                            MsgBox("Array not appropriate for Color Value", MsgBoxStyle.Exclamation, "Error")
                            Return False
                        End If

                        ' smin and smax are Integer arrays, so a fractional value is rounded when
                        ' stored; a gray mean of 60.4 is kept as 60.
                        If ta(ntel) < smin(ntel) Then smin(ntel) = ta(ntel)
                        If ta(ntel) > smax(ntel) Then smax(ntel) = ta(ntel)
                        ' A running sum and a sum of squares give mean and variance in one pass,
                        ' without keeping the pixel values.
                        mean(ntel) += ta(ntel)
                        ta_old(ntel) += ta(ntel) ^ 2
                    Next ntel
                Next x
            Next y

            ' nbtot is the pixel count. With one pixel, nbtot - 1 is 0 and the variance becomes a
            ' Double 0/0, so the standard deviation and the moments come out as NaN rather than
            ' raising an error.
            nbtot = w * h
            For ntel = 0 To 4
                ' Copies min and max into HE, where autoContrast reads them as the stretch limits.
                HE(1, ntel) = smin(ntel) : HE(2, ntel) = smax(ntel)
                mean(ntel) = mean(ntel) / nbtot
                ' Sample variance from the running sums, (Σt² − n·mean²)/(n − 1). Values 2 and 4
                ' give (20 − 18)/1 = 2 and a standard deviation of 1.414.
                ta_old(ntel) = (ta_old(ntel) - nbtot * mean(ntel) ^ 2) / (nbtot - 1)
                std(ntel) = Math.Sqrt(ta_old(ntel))

                ' Only bins 0..255 enter the frequency table; the extra row 256 of HA is left out.
                For i = 0 To amax
                    ' The share of bin i in all pixels.
                    ihist(ntel, i) = HA(i, ntel) / nbtot
                    ' Empty bins get 1e-10 so that Math.Log below never sees 0; each such bin adds
                    ' about 3.3e-9 bits to the entropy.
                    If ihist(ntel, i) = 0 Then ihist(ntel, i) = 0.0000000001
                Next i
            Next ntel

            ' Skewness, excess and entropy are computed from the binned frequencies, not from the
            ' pixels, so for 0..1 channels they work on bin positions i/BN rather than on exact
            ' values.
            For ntel = 0 To 4
                Ex(ntel) = 0
                Sc(ntel) = 0
                En(ntel) = 0
                For i = 0 To amax
                    ' tb is the value a bin stands for: the bin number itself for 0..255 channels,
                    ' or bin/250 for fraction channels.
                    If channel <= enumChannel.CMY Then
                        tb = i
                    Else
                        tb = i / BN
                    End If
                    ' Third central moment weighted by bin frequency; dividing by std³ below turns
                    ' it into skewness, which is positive when the long tail lies above the mean.
                    Sc(ntel) += (tb - mean(ntel)) ^ 3 * ihist(ntel, i)
                    Ex(ntel) += (tb - mean(ntel)) ^ 4 * ihist(ntel, i)
                    ' Shannon entropy in bits, −Σ p·log₂ p: two equally full bins give about 1
                    ' bit, and 256 equally full bins give 8. The > 0 test always passes after the
                    ' 1e-10 floor.
                    If ihist(ntel, i) > 0 Then En(ntel) -= ihist(ntel, i) * Math.Log(ihist(ntel, i)) / Math.Log(2)
                Next
                Sc(ntel) = Sc(ntel) / std(ntel) ^ 3
                ' ta_old holds the variance at this point, so the fourth moment over variance²
                ' minus 3 gives excess kurtosis, which is 0 for a normal distribution.
                Ex(ntel) = Ex(ntel) / ta_old(ntel) ^ 2 - 3
            Next


            Return True
        End Function


        ' #####################################################
        ' Plot Histogramm
        ' #####################################################
        Public Sub plotHistogram(ByVal objgr_result As Graphics, _
            ByVal channel As Integer, _
            ByVal pos As Integer, _
            ByVal vmax As Integer)

            ' Draws one column of HA as vertical bars in band pos, scaled so the tallest bar is
            ' hbins pixels high, then adds a baseline and a title. HA must first have been filled
            ' by binnedHistogram on this instance.
            Dim i, sw, oy, oyt, ntel, boxw As Integer
            Dim sbrush As New SolidBrush(Color.Black)
            Dim stit As String


            ' Bands 1..3 have their baselines at y = 140, 280 and 420; any other pos falls back to
            ' the first band.
            If pos < 1 Or pos > 3 Then pos = 1

            ' The title names the color space from the channel range; the single component values
            ' and the combined value of one space share a title.
            If channel = enumChannel.Gray Or channel = enumChannel.Alpha Then
                stit = "Histogram"
            ElseIf channel >= enumChannel.Red And channel <= enumChannel.Blue _
                Or channel = enumChannel.RGB Then
                stit = "Histogram (RGB)"
            ElseIf channel >= enumChannel.Cyan And channel <= enumChannel.Yellow _
                Or channel = enumChannel.CMY Then
                stit = "Histogram (CMY)"
            ElseIf channel >= enumChannel.HSV_Hue And channel <= enumChannel.HSV_Value _
                Or channel = enumChannel.HSV Then
                stit = "Histogram (HSV)"
            ElseIf channel >= enumChannel.HLS_Hue And channel <= enumChannel.HLS_Saturation _
                Or channel = enumChannel.HLS Then
                stit = "Histogram (HLS)"
            Else
                stit = "Histogram"
            End If

            ' Picks the bar color and the HA column; Gray uses ntel = channel, which is 0. The
            ' combined values RGB, CMY, HSV and HLS match no branch, which leaves the black brush
            ' and column 0.
            If channel = enumChannel.Gray Then
                sbrush = New SolidBrush(Color.Black) : ntel = channel
            ElseIf channel = enumChannel.Red Then
                sbrush = New SolidBrush(Color.Red) : ntel = 1
            ElseIf channel = enumChannel.Green Then
                sbrush = New SolidBrush(Color.Green) : ntel = 2
            ElseIf channel = enumChannel.Blue Then
                sbrush = New SolidBrush(Color.Blue) : ntel = 3
            ElseIf channel = enumChannel.Alpha Then
                sbrush = New SolidBrush(Color.Black) : ntel = 4
            ElseIf channel = enumChannel.Cyan Then
                sbrush = New SolidBrush(Color.Cyan) : ntel = 1
            ElseIf channel = enumChannel.Magenta Then
                sbrush = New SolidBrush(Color.Magenta) : ntel = 2
            ElseIf channel = enumChannel.Yellow Then
                sbrush = New SolidBrush(Color.Yellow) : ntel = 3
            ElseIf channel = enumChannel.HSV_Hue Then
                sbrush = New SolidBrush(Color.Purple) : ntel = 1
            ElseIf channel = enumChannel.HSV_Saturation Then
                sbrush = New SolidBrush(Color.Olive) : ntel = 2
            ElseIf channel = enumChannel.HSV_Value Then
                sbrush = New SolidBrush(Color.Orange) : ntel = 3
            ElseIf channel = enumChannel.HLS_Hue Then
                sbrush = New SolidBrush(Color.Orchid) : ntel = 1
            ElseIf channel = enumChannel.HLS_Luminance Then
                sbrush = New SolidBrush(Color.Khaki) : ntel = 2
            ElseIf channel = enumChannel.HLS_Saturation Then
                sbrush = New SolidBrush(Color.Teal) : ntel = 3
            End If

            sw = 1
            oy = pos * (hbins + hmarg)
            oyt = 0

            ' The tallest bar sets the scale. An empty column leaves oyt at 0, and the method
            ' returns before drawing, which also avoids dividing by zero.
            For i = 0 To B - 1
                If HA(i, ntel) > oyt Then oyt = HA(i, ntel)
            Next i
            If oyt = 0 Then Exit Sub
            For i = 0 To B - 1
                Dim boxh, box_x As Integer
                ' With K = B = 256, each bin is one pixel wide at x = i. Bar height is count /
                ' tallest · hbins, so a count of 300 against a tallest count of 1200 gives 30
                ' pixels.
                box_x = K / B * i
                boxh = HA(i, ntel) / oyt * hbins

                boxw = Int(K / B)
                ' FillRectangle starts at the top-left corner, so the top is oy − boxh and the bar
                ' grows up from the baseline; sw shifts everything one pixel to the right.
                objgr_result.FillRectangle(sbrush, sw + box_x, oy - boxh, boxw, boxh)
            Next i

            ' The baseline spans all B bins, from x = 1 to x = 257.
            objgr_result.DrawLine(New Pen(Color.Black), sw, oy, sw + boxw * B, oy)
            ' The title is always drawn at the top-left corner, whatever band was used.
            objgr_result.DrawString(stit, New Font(FontFamily.GenericSerif, 10), _
                Brushes.Black, 0, 0)

        End Sub


        ''' <summary>
        ''' Writes mean, standard deviation, skewness, excess and entropy of one column as five text
        ''' lines, 20 pixels apart, just above the baseline of band pos and in the channel's color.
        ''' The values come from the last binnedHistogram call on this instance.
        ''' </summary>
        Public Sub plotStatistics(ByVal objgr_result As Graphics, _
            ByVal channel As Integer, _
            ByVal pos As Integer, _
            ByVal vmax As Integer)
            Dim ntel As Integer
            Dim sbrush As New SolidBrush(Color.Black)
            Dim stit As String
            Dim xtxt, ylint, oy As Integer

            ' Uses the same band layout as plotHistogram, so the statistics for band pos fill the
            ' 100 pixels just above that band's baseline.
            If pos < 1 Or pos > 3 Then pos = 1
            If channel = enumChannel.Gray Or channel = enumChannel.Alpha Then
                stit = "Statistical Data"
            ElseIf channel >= enumChannel.Red And channel <= enumChannel.Blue _
                Or channel = enumChannel.RGB Then
                stit = "Statistical Data (RGB)"
            ElseIf channel >= enumChannel.Cyan And channel <= enumChannel.Yellow _
                Or channel = enumChannel.CMY Then
                stit = "Statistical Data (CMY)"
            ElseIf channel >= enumChannel.HSV_Hue And channel <= enumChannel.HSV_Value _
                Or channel = enumChannel.HSV Then
                stit = "Statistical Data (HSV)"
            ElseIf channel >= enumChannel.HLS_Hue And channel <= enumChannel.HLS_Saturation _
                Or channel = enumChannel.HLS Then
                stit = "Statistical Data (HLS)"
            Else
                stit = "Histogram"
            End If

            ' Uses the same channel-to-column choice as plotHistogram, so both plots of one
            ' channel show the same column.
            If channel = enumChannel.Gray Then
                sbrush = New SolidBrush(Color.Black) : ntel = channel
            ElseIf channel = enumChannel.Red Then
                sbrush = New SolidBrush(Color.Red) : ntel = 1
            ElseIf channel = enumChannel.Green Then
                sbrush = New SolidBrush(Color.Green) : ntel = 2
            ElseIf channel = enumChannel.Blue Then
                sbrush = New SolidBrush(Color.Blue) : ntel = 3
            ElseIf channel = enumChannel.Alpha Then
                sbrush = New SolidBrush(Color.Black) : ntel = 4
            ElseIf channel = enumChannel.Cyan Then
                sbrush = New SolidBrush(Color.Cyan) : ntel = 1
            ElseIf channel = enumChannel.Magenta Then
                sbrush = New SolidBrush(Color.Magenta) : ntel = 2
            ElseIf channel = enumChannel.Yellow Then
                sbrush = New SolidBrush(Color.Yellow) : ntel = 3
            ElseIf channel = enumChannel.HSV_Hue Then
                sbrush = New SolidBrush(Color.Purple) : ntel = 1
            ElseIf channel = enumChannel.HSV_Saturation Then
                sbrush = New SolidBrush(Color.Olive) : ntel = 2
            ElseIf channel = enumChannel.HSV_Value Then
                sbrush = New SolidBrush(Color.Orange) : ntel = 3
            ElseIf channel = enumChannel.HLS_Hue Then
                sbrush = New SolidBrush(Color.Orchid) : ntel = 1
            ElseIf channel = enumChannel.HLS_Luminance Then
                sbrush = New SolidBrush(Color.Khaki) : ntel = 2
            ElseIf channel = enumChannel.HLS_Saturation Then
                sbrush = New SolidBrush(Color.Teal) : ntel = 3
            End If

            ylint = 20
            xtxt = 5


            oy = pos * (hbins + hmarg)

            ' The lines run from oy − 100 down to oy − 20. Format with "0.00" rounds to two
            ' decimals, so a mean of 10.666 shows as 10.67.
            objgr_result.DrawString("Mean Val.: " & Format(mean(ntel), "0.00"), _
                New Font(FontFamily.GenericSerif, 10), sbrush, xtxt, oy - 5 * ylint)

            objgr_result.DrawString("Std Dev.  : " & Format(std(ntel), "0.00"), _
                New Font(FontFamily.GenericSerif, 10), sbrush, xtxt, oy - 4 * ylint)

            objgr_result.DrawString("Scewness: " & Format(Sc(ntel), "0.00"), _
                New Font(FontFamily.GenericSerif, 10), sbrush, xtxt, oy - 3 * ylint)

            objgr_result.DrawString("Excess      : " & Format(Ex(ntel), "0.00"), _
                New Font(FontFamily.GenericSerif, 10), sbrush, xtxt, oy - 2 * ylint)

            objgr_result.DrawString("Entropy    : " & Format(En(ntel), "0.00"), _
                New Font(FontFamily.GenericSerif, 10), sbrush, xtxt, oy - 1 * ylint)

            objgr_result.DrawString(stit, New Font(FontFamily.GenericSerif, 10), _
                Brushes.Black, 0, 0)

        End Sub

        ' #####################################################
        ' Plot Image Info
        ' #####################################################
        Public Sub plotImageInfo(ByVal objgr_result As Graphics, ByVal img As Bitmap)

            ' Writes the width, height, pixel format name and horizontal resolution of img as a
            ' five-line text block.
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height
            Dim iformat = img.PixelFormat.ToString()
            ' Only the horizontal resolution is shown, as a plain number of pixels per inch.
            Dim res As String = img.HorizontalResolution.ToString

            Dim ylint, xtxt, oy As Integer

            ylint = 20
            xtxt = 5
            ' Band 4 puts the info block below the three histogram bands, from y = 460 to y = 540.
            oy = 4 * (hbins + hmarg)

            objgr_result.DrawString("Image Info", _
                New Font(FontFamily.GenericSerif, 10), _
                Brushes.Black, _
                xtxt, oy - 5 * ylint)

            objgr_result.DrawString("- Width : " & w.ToString, _
                New Font(FontFamily.GenericSerif, 10), _
                Brushes.Black, _
                xtxt, oy - 4 * ylint)

            objgr_result.DrawString("- Height: " & h.ToString, _
                New Font(FontFamily.GenericSerif, 10), _
                Brushes.Black, _
                xtxt, oy - 3 * ylint)

            objgr_result.DrawString("- Format: " & iformat, _
                New Font(FontFamily.GenericSerif, 10), _
                Brushes.Black, _
                xtxt, oy - 2 * ylint)

            objgr_result.DrawString("- Resol. : " & res, _
                New Font(FontFamily.GenericSerif, 10), _
                Brushes.Black, _
                xtxt, oy - 1 * ylint)

        End Sub
    End Class

    ' ##########################################################################
    ' RPSCOLORSPACE: CONVERSION OF DIFFERENT COLOR SPACES
    ' ##########################################################################
    Public Class RPScolorSpace

        ''' <summary>
        ''' Top value of an 8-bit channel; RGBtoHSV, RGBtoHLS, HLStoRGB, RGBtoCMY and CMYtoRGB scale
        ''' with it, while HSVtoRGB declares its own amax of 256.
        ''' </summary>
        Private amax As Integer = 255

        ' -----------------------------------------------------
        ' RGB to HSV
        ' -----------------------------------------------------
        Public Function RGBtoHSV(ByVal a() As Integer) As Double()


            ' Takes R, G, B in a(0..2) as 0..255 and returns hue, saturation and value, each 0..1,
            ' in that order. Value is max/255, saturation is chroma over max, and hue depends on
            ' which component is largest.
            Dim cv(2) As Double
            Dim r, g, b As Integer
            Dim red, green, blue As Double
            ' ---------------------------------------
            Dim vmax, vmin, delta As Integer
            Dim h As Double
            Dim hue, sat, val As Double


            ' #################################
            r = a(0) : g = a(1) : b = a(2)

            ' For (200, 100, 50): vmax is 200, vmin 50 and delta 150, so value = 0.784 and
            ' saturation = 0.75.
            vmax = Math.Max(r, Math.Max(g, b))
            vmin = Math.Min(r, Math.Min(g, b))
            delta = vmax - vmin

            val = vmax / amax

            ' Black has vmax 0, so saturation is set to 0 instead of dividing by zero.
            If (vmax > 0) Then
                sat = delta / vmax
            Else
                sat = 0
            End If

            ' Gray pixels (delta 0) have no hue and get 0.
            If (delta > 0) Then
                red = (vmax - r) / delta
                green = (vmax - g) / delta
                blue = (vmax - b) / delta

                ' Red wins ties, then green. For (200, 100, 50): green = 0.667, blue = 1, h =
                ' 0.333 sectors, which is 0.0556 after dividing by 6.
                If (r = vmax) Then
                    h = blue - green
                ElseIf (g = vmax) Then
                    h = red - blue + 2.0
                ElseIf (b = vmax) Then
                    h = green - red + 4.0
                End If

                ' A negative sector occurs when red is largest and blue beats green: (200, 50,
                ' 100) gives green 1, blue 0.667 and h = −0.333, which becomes 5.667 and a hue of
                ' 0.944.
                If (h < 0) Then h = h + 6
                hue = h / 6.0
            Else
                hue = 0
            End If

            cv(0) = hue : cv(1) = sat : cv(2) = val

            Return cv
        End Function

        ' -----------------------------------------------------
        ' HSV to RGB
        ' -----------------------------------------------------
        Public Function HSVtoRGB(ByVal cv() As Double) As Integer()

            ' Inverse of RGBtoHSV: hue, saturation and value 0..1 in cv(0..2) give R, G, B as
            ' integers 0..255 in ergv(0..2). Scaling uses the local amax of 256 with a cap of 255,
            ' so 1.0 maps to 255.
            Dim ergv(2) As Integer
            Dim r, g, b As Integer
            Dim red, green, blue As Double
            ' ---------------------------------------
            Dim amax As Integer = 256
            Dim hue, sat, val As Double
            Dim h, f As Double
            Dim colmax, colmin, col2, col3 As Double
            Dim i As Integer
            ' #################################


            hue = cv(0) : sat = cv(1) : val = cv(2)
            ' Mod 6 wraps a hue of exactly 1.0 back to sector 0; Mod binds looser than the
            ' multiplication.
            h = 6.0 * hue Mod 6
            ' i is the sector 0..5 and f the position inside it. A hue of 0.0556 gives h = 0.333,
            ' i = 0 and f = 0.333.
            i = Fix(h)
            f = h - i
            ' The four candidate levels: colmax is the value, col2 the lowest level v(1 − s), col3
            ' falls across the sector and colmin rises. With s 0.75, v 0.784 and f 0.333: col2 is
            ' 0.196, col3 0.588 and colmin 0.392.
            colmax = val
            col2 = (1.0 - sat) * val
            col3 = (1.0 - sat * f) * val
            colmin = (1.0 - sat * (1.0 - f)) * val

            ' Each sector fixes which component is largest, which is lowest and which moves.
            ' Sector 0 in the example gives red 0.784, green 0.392 and blue 0.196.
            Select Case i
                Case 0
                    red = colmax : green = colmin : blue = col2
                Case 1
                    red = col3 : green = colmax : blue = col2
                Case 2
                    red = col2 : green = colmax : blue = colmin
                Case 3
                    red = col2 : green = col3 : blue = colmax
                Case 4
                    red = colmin : green = col2 : blue = colmax
                Case 5
                    red = colmax : green = col2 : blue = col3
            End Select

            ' Math.Round rounds half to even. The example becomes 0.784·256 = 200.7 → 201, 100.4 →
            ' 100 and 50.2 → 50, that is (201, 100, 50).
            r = Math.Min(Math.Round(red * amax), amax - 1)
            g = Math.Min(Math.Round(green * amax), amax - 1)
            b = Math.Min(Math.Round(blue * amax), amax - 1)

            ergv(0) = r : ergv(1) = g : ergv(2) = b

            Return ergv
        End Function

        ' -----------------------------------------------------
        ' RGB to HLS
        ' -----------------------------------------------------
        Public Function RGBtoHLS(ByVal a() As Integer) As Double()

            ' Takes R, G, B 0..255 and returns hue, luminance and saturation, each 0..1, in that
            ' order.
            Dim cv(2) As Double
            Dim red, green, blue As Double
            ' ---------------------------------------
            Dim rdist, gdist, bdist, sm As Double
            Dim hue As Double


            ' ---------------------------------------
            Dim maxVal As Double
            Dim smallestColor, colorDifference As Double
            Dim HLS_hue, luminance, saturation As Double
            ' #################################
            red = a(0) / amax : green = a(1) / amax : blue = a(2) / amax

            maxVal = Math.Max(red, Math.Max(green, blue))
            smallestColor = Math.Min(red, Math.Min(green, blue))
            colorDifference = maxVal - smallestColor

            ' luminance
            luminance = (maxVal + smallestColor) / 2
            ' saturation
            If (luminance > 0.0 And luminance < 1.0) Then
                If (luminance <= 0.5) Then
                    sm = luminance
                Else
                    sm = 1.0 - luminance
                End If
                saturation = 0.5 * colorDifference / sm
            Else : saturation = 0.0
            End If

            'hue
            If (maxVal > 0.0 And colorDifference > 0.0) Then
                rdist = (maxVal - red) / colorDifference
                gdist = (maxVal - green) / colorDifference
                bdist = (maxVal - blue) / colorDifference

                If (red = maxVal) Then  'between yellow & magenta
                    HLS_hue = bdist - gdist
                ElseIf (green = maxVal) Then   ' between cyan & yellow
                    HLS_hue = rdist - bdist + 2.0
                ElseIf (blue = maxVal) Then   ' between magenta & cyan
                    HLS_hue = gdist - rdist + 4.0
                End If

                If (HLS_hue < 0.0) Then HLS_hue = HLS_hue + 6.0
                hue = HLS_hue / 6.0
            Else : hue = 0.0
            End If

            cv(0) = hue : cv(1) = luminance : cv(2) = saturation

            Return cv
        End Function
        ' -----------------------------------------------------
        ' HLS to RGB
        ' -----------------------------------------------------
        Public Function HLStoRGB(ByVal cv() As Double) As Integer()


            ' Inverse of RGBtoHLS: hue, luminance and saturation in cv(0..2) give R, G, B in
            ' ergv(0..2).
            Dim ergv(2) As Integer
            Dim r, g, b As Double
            ' ----------------------------------------------
            Dim hue, sat, val As Double
            Dim lig As Double
            Dim h, f As Double
            Dim i As Integer
            Dim p1, p2, p3, p4 As Double
            ' ##############################
            ' Kopie
            hue = cv(0) : lig = cv(1) : sat = cv(2)
            ' Luminance at or beyond either end gives pure black or pure white, whatever hue and
            ' saturation say.
            If (lig <= 0.0) Then
                r = 0.0 : g = 0.0 : b = 0.0
            ElseIf (lig >= 1.0) Then
                r = 1.0 : g = 1.0 : b = 1.0
            Else
                h = 6.0 * hue Mod 6
                i = Fix(h)
                f = h - i
                ' val is half the chroma, s·min(L, 1 − L). p2 is the largest component and p3 the
                ' smallest, while p1 falls and p4 rises across the sector. For L 0.49 and s 0.6:
                ' val is 0.294, p2 0.784 and p3 0.196, and at f 0.333 p4 = 0.392.
                If (lig <= 0.5) Then
                    val = sat * lig
                Else
                    val = sat * (1 - lig)
                End If
                p2 = lig + val
                p3 = lig - val
                p1 = p2 - (p2 - p3) * f
                p4 = p3 + (p2 - p3) * f

                'select color
                Select Case i
                    ' Sector 0 has red largest and green rising; the example gives (0.784, 0.392,
                    ' 0.196).
                    Case 0
                        r = p2 : g = p4 : b = p3
                    Case 1
                        r = p1 : g = p2 : b = p3
                    Case 2
                        r = p3 : g = p2 : b = p4
                    Case 3
                        r = p3 : g = p1 : b = p2
                    Case 4
                        r = p4 : g = p3 : b = p2
                    Case 5
                        r = p2 : g = p3 : b = p1
                End Select

            End If

            ' Multiplying by 255 and storing into Integer rounds, so the example gives (200, 100,
            ' 50). No clamp is applied, so inputs outside 0..1 can give values outside 0..255.
            ergv(0) = r * amax : ergv(1) = g * amax : ergv(2) = b * amax

            Return ergv
        End Function

        ' -----------------------------------------------------
        ' RGB to YUV
        ' -----------------------------------------------------
        Public Function RGBtoYUV(ByVal a() As Integer) As Double()

            ' Y, U and V are dot products of the RGB triple with the rows of cvYUV. The U and V
            ' rows sum to 0, so any gray gives U = V = 0. For inputs 0..255, Y spans 0..255, U
            ' about ±111 and V about ±157.
            Dim ranz, i As Integer
            Dim cv(2) As Double
            Dim cvYUV(2, 2) As Double
            Dim y, u, v As Double

            ' ranz is the last index of the three components, so each loop covers indices 0..2.
            ranz = 2

            ' #################################
            cvYUV(0, 0) = 0.299 : cvYUV(0, 1) = 0.587 : cvYUV(0, 2) = 0.114
            cvYUV(1, 0) = -0.147 : cvYUV(1, 1) = -0.289 : cvYUV(1, 2) = 0.436
            cvYUV(2, 0) = 0.615 : cvYUV(2, 1) = -0.515 : cvYUV(2, 2) = -0.1

            y = 0
            For i = 0 To ranz
                y = y + cvYUV(0, i) * a(i)
            Next

            u = 0
            For i = 0 To ranz
                u = u + cvYUV(1, i) * a(i)
            Next

            v = 0
            For i = 0 To ranz
                v = v + cvYUV(2, i) * a(i)
            Next

            cv(0) = y : cv(1) = u : cv(2) = v

            Return cv
        End Function

        ' -----------------------------------------------------
        ' YUV to RGB
        ' -----------------------------------------------------
        Public Function YUVtoRGB(ByVal a() As Double) As Integer()

            ' Inverse of RGBtoYUV: Y, U, V in a(0..2) give R, G, B. The first column is all 1, so
            ' a gray (Y, 0, 0) returns (Y, Y, Y). Storing into Integer rounds and nothing is
            ' clamped, so out-of-range U and V can yield values outside 0..255, which callers
            ' clamp before Color.FromArgb.
            Dim ranz, i As Integer
            Dim ergv(2) As Integer
            Dim cvYUV(2, 2) As Double
            Dim r_a, g_a, b_a As Double

            ranz = 2

            ' #################################
            cvYUV(0, 0) = 1 : cvYUV(0, 1) = 0 : cvYUV(0, 2) = 1.14
            cvYUV(1, 0) = 1 : cvYUV(1, 1) = -0.395 : cvYUV(1, 2) = -0.581
            cvYUV(2, 0) = 1 : cvYUV(2, 1) = 2.032 : cvYUV(2, 2) = 0

            r_a = 0
            For i = 0 To ranz
                r_a = r_a + cvYUV(0, i) * a(i)
            Next
            g_a = 0
            For i = 0 To ranz
                g_a = g_a + cvYUV(1, i) * a(i)
            Next
            b_a = 0
            For i = 0 To ranz
                b_a = b_a + cvYUV(2, i) * a(i)
            Next

            ergv(0) = r_a : ergv(1) = g_a : ergv(2) = b_a

            Return ergv
        End Function

        ' -----------------------------------------------------
        ' RGB to YCC
        ' -----------------------------------------------------
        Public Function RGBtoYCC(ByVal a() As Integer) As Double()

            ' Same scheme with the YCbCr rows. Cb and Cr carry no offset, so they are centred on 0
            ' and span about ±127.5 for inputs 0..255; white gives (255, 0, 0).
            Dim ranz, i As Integer
            Dim cv(2) As Double
            Dim cvYCbCr(2, 2) As Double
            Dim y, cb, cr As Double

            ranz = 2

            ' #################################
            cvYCbCr(0, 0) = 0.299 : cvYCbCr(0, 1) = 0.587 : cvYCbCr(0, 2) = 0.114
            cvYCbCr(1, 0) = -0.169 : cvYCbCr(1, 1) = -0.331 : cvYCbCr(1, 2) = 0.5
            cvYCbCr(2, 0) = 0.5 : cvYCbCr(2, 1) = -0.419 : cvYCbCr(2, 2) = -0.081

            y = 0
            For i = 0 To ranz
                y = y + cvYCbCr(0, i) * a(i)
            Next

            cb = 0
            For i = 0 To ranz
                cb = cb + cvYCbCr(1, i) * a(i)
            Next

            cr = 0
            For i = 0 To ranz
                cr = cr + cvYCbCr(2, i) * a(i)
            Next

            cv(0) = y : cv(1) = cb : cv(2) = cr

            Return cv
        End Function

        ' -----------------------------------------------------
        ' YCC to RGB
        ' -----------------------------------------------------
        Public Function YCCtoRGB(ByVal a() As Double) As Integer()

            ' Inverse of RGBtoYCC with the matching coefficients; like YUVtoRGB, it rounds results
            ' to Integer but does not clamp them.
            Dim ranz, i As Integer
            Dim ergv(2) As Integer
            Dim cvYCbCr(2, 2) As Double
            Dim r_a, g_a, b_a As Double

            ranz = 2

            ' #################################
            cvYCbCr(0, 0) = 1 : cvYCbCr(0, 1) = 0 : cvYCbCr(0, 2) = 1.403
            cvYCbCr(1, 0) = 1 : cvYCbCr(1, 1) = -0.344 : cvYCbCr(1, 2) = -0.714
            cvYCbCr(2, 0) = 1 : cvYCbCr(2, 1) = 1.773 : cvYCbCr(2, 2) = 0

            r_a = 0
            For i = 0 To ranz
                r_a = r_a + cvYCbCr(0, i) * a(i)
            Next

            g_a = 0
            For i = 0 To ranz
                g_a = g_a + cvYCbCr(1, i) * a(i)
            Next

            b_a = 0
            For i = 0 To ranz
                b_a = b_a + cvYCbCr(2, i) * a(i)
            Next


            ergv(0) = r_a : ergv(1) = g_a : ergv(2) = b_a


            Return ergv
        End Function

        ' -----------------------------------------------------
        ' RGB to CMY
        ' -----------------------------------------------------
        Public Function RGBtoCMY(ByVal a() As Integer) As Double()
            ' Each component is subtracted from 255, so (200, 100, 50) gives (55, 155, 205).
            ' Applying CMYtoRGB to the result gives the input back.
            Dim cv(2) As Double
            Dim r_o, g_o, b_o As Integer
            Dim r_a, g_a, b_a As Double

            r_o = a(0) : g_o = a(1) : b_o = a(2)

            r_a = amax - r_o
            g_a = amax - g_o
            b_a = amax - b_o

            cv(0) = r_a : cv(1) = g_a : cv(2) = b_a

            Return cv
        End Function


        ' -----------------------------------------------------
        ' CMY to RGB
        ' -----------------------------------------------------
        Public Function CMYtoRGB(ByVal cv() As Double) As Integer()
            ' Mirror of RGBtoCMY; the Double values are rounded when stored as Integer, so
            ' fractional CMY inputs give whole RGB values.
            Dim ergv(2) As Integer
            Dim r, g, b As Integer
            Dim r_o, g_o, b_o As Double

            r_o = cv(0) : g_o = cv(1) : b_o = cv(2)

            r = amax - r_o
            g = amax - g_o
            b = amax - b_o

            ergv(0) = r : ergv(1) = g : ergv(2) = b

            Return ergv
        End Function

    End Class


    ' ##############################################################################
    ' Class: RPSpointOps
    ' ##############################################################################
    Public Class RPSpointOps

        ''' <summary>
        ''' amax is the top channel value, used for clamping and inversion; K is the number of
        ''' levels, which imageQuantization divides to get its step width.
        ''' </summary>
        Private amax As Integer = 255   '255: 8 bit; 65535: 16 bit
        Private K As Integer = 256
        Public imgbak As Bitmap

        ' -------------------------------------------------------
        ' Invert
        ' -------------------------------------------------------
        Function invertImage(ByVal img As Bitmap) As RPSimgResult

            ' Replaces each component by 255 minus itself, in place on img, so (200, 100, 50)
            ' becomes (55, 155, 205). The caller's img and the clone in the result both hold the
            ' inverted picture.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            ' Indexed formats are recognised by a PixelFormat name ending in "Indexed" (for
            ' example Format8bppIndexed), because SetPixel cannot write them. After a message box,
            ' the input comes back unchanged with ans False.
            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If

            ' ### original ############################
            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)
                    a(1) = amax - Int(col.R)
                    a(2) = amax - Int(col.G)
                    a(3) = amax - Int(col.B)

                    ' FromArgb with three arguments makes an opaque color, so any transparency in
                    ' the input is dropped.
                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ' The clone is taken after processing, so result.img and the caller's img start out
            ' identical, and both bitmaps need disposing.
            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function


        ' -------------------------------------------------------
        ' Grayscale
        ' -------------------------------------------------------
        Function grayscaleImage(ByVal img As Bitmap, ByVal wtype As Integer) As RPSimgResult

            ' Turns each pixel into a weighted mean of R, G and B, written to all three components
            ' in place on img; wtype picks the weights.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim w As Double() = New Double(3) {}
            Dim gr As Integer

            Dim x, y As Integer
            Dim wx As Integer = img.Width
            Dim hy As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If

            ' ### original ############################
            If wtype = enumGrayColorWeight.Equal Then
                w(1) = 1.0 : w(2) = 1.0 : w(3) = 1.0
            ElseIf wtype = enumGrayColorWeight.Television Then
                ' The two luma weight sets each sum to 1, so dividing by the weight sum below
                ' matters only for Equal, where it turns the sum of three into a mean.
                w(1) = 0.299 : w(2) = 0.587 : w(3) = 0.114
            ElseIf wtype = enumGrayColorWeight.ITU_BT_709 Then
                w(1) = 0.2125 : w(2) = 0.7154 : w(3) = 0.0721
            Else
                w(1) = 1.0 : w(2) = 1.0 : w(3) = 1.0
            End If


            For y = 0 To hy - 1
                For x = 0 To wx - 1
                    col = img.GetPixel(x, y)
                    ' Int drops the fraction. (200, 100, 50) with the Television weights gives
                    ' 59.8 + 58.7 + 5.7 = 124.2 and thus 124; with Equal weights it gives 350/3 =
                    ' 116.7 and thus 116.
                    gr = Int((w(1) * Int(col.R) + w(2) * Int(col.G) + w(3) * Int(col.B)) / (w(1) + w(2) + w(3)))
                    a(1) = gr
                    a(2) = gr
                    a(3) = gr

                    colnew = Color.FromArgb(a(1), a(2), a(3))
                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If
                Next x
            Next y

            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function

        ' -------------------------------------------------------
        ' Binary Image
        ' -------------------------------------------------------
        Function binaryImage(ByVal img As Bitmap) As RPSimgResult

            ' Thresholds the plain mean of R, G and B at 128 and writes black or white in place on
            ' img.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim gr As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ### original ############################

            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)
                    gr = Int((Int(col.R) + Int(col.G) + Int(col.B)) / 3)
                    ' Means 0..127 become black and 128..255 white; (200, 100, 50) has a mean of
                    ' 116 and turns black.
                    If gr < 128 Then
                        a(1) = 0 : a(2) = 0 : a(3) = 0
                    Else
                        a(1) = amax : a(2) = amax : a(3) = amax
                    End If

                    colnew = Color.FromArgb(a(1), a(2), a(3))
                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If
                Next x
            Next y


            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function


        ' -------------------------------------------------------
        ' Bildhelligkeit erhoehen bzw. reduzieren
        '  - Vorzeichen: -1 oder 1; Verschiebung: 0 ... 255
        ' -------------------------------------------------------
        Function changeBrightness(ByVal img As Bitmap, ByVal sgn As Integer, ByVal ashft As Integer) As RPSimgResult

            ' Adds sgn·ashft to every component and clamps to 0..255, in place on img.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim cn As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ### original ############################
            If sgn <> -1 And sgn <> 1 Then sgn = 1
            If ashft > amax Then ashft = amax
            If ashft < 0 Then ashft = 0


            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)
                    a(1) = Int(col.R) + sgn * ashft
                    a(2) = Int(col.G) + sgn * ashft
                    a(3) = Int(col.B) + sgn * ashft

                    ' Each component is clamped on its own: (250, 100, 5) shifted by +20 gives
                    ' (255, 120, 25), and by -20 gives (230, 80, 0).
                    For cn = 1 To 3
                        If (a(cn) > amax) Then a(cn) = amax
                        If (a(cn) < 0) Then a(cn) = 0
                    Next cn

                    colnew = Color.FromArgb(a(1), a(2), a(3))
                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If
                Next x
            Next y

            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function

        ' -------------------------------------------------------
        ' Automatischer Kontrastausgleich im Farbraum
        ' -------------------------------------------------------
        Function autoContrast(ByVal img As Bitmap) As RPSimgResult

            ' Stretches each of R, G and B linearly so that its smallest value in the image
            ' becomes 0 and its largest 255; the limits come from an RGB histogram built first.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3), hmin(4), hmax(4) As Integer
            Dim cn As Integer
            Dim histo_obj As New RPShistogram
            Dim flgview As Boolean

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If

            ' binnedHistogram with RGB fills columns 1 to 3 with R, G and B, and their minima and
            ' maxima land in HE.
            flgview = histo_obj.binnedHistogram(img, enumChannel.RGB)

            If Not flgview Then
                MsgBox("Not possible for this Image", MsgBoxStyle.Information, "Histogram Error")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If

            For cn = 1 To 3
                hmin(cn) = histo_obj.HE(1, cn)
                hmax(cn) = histo_obj.HE(2, cn)
                ' A channel with a single value would give a zero range. Raising the maximum by
                ' one keeps the division defined, and a channel that is 80 everywhere maps to 0.
                If hmax(cn) <= hmin(cn) Then hmax(cn) = hmin(cn) + 1
            Next cn

            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)
                    ' The / operator yields a Double, and storing it in an Integer rounds half to
                    ' even: with min 50 and max 200, a value of 125 gives 75·255/150 = 127.5 and
                    ' becomes 128. The clamp below matters only if a pixel lies outside the
                    ' measured range.
                    a(1) = (((Int(col.R) - hmin(1)) * amax) / (hmax(1) - hmin(1)))
                    a(2) = (((Int(col.G) - hmin(2)) * amax) / (hmax(2) - hmin(2)))
                    a(3) = (((Int(col.B) - hmin(3)) * amax) / (hmax(3) - hmin(3)))
                    For cn = 1 To 3
                        If (a(cn) > amax) Then a(cn) = amax
                        If (a(cn) < 0) Then a(cn) = 0
                    Next cn


                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y


            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function


        ' -------------------------------------------------------
        ' Histogram Equalization
        ' -------------------------------------------------------
        Function histoEqualization(ByVal img As Bitmap) As RPSimgResult

            ' Maps each component through its channel's cumulative histogram so that values spread
            ' over 0..255; R, G and B are equalised separately.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim hx(,) As Integer
            Dim cn, imax, xdim As Integer
            Dim flgview As Boolean
            Dim histo_obj As New RPShistogram

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If

            ' The RGB histogram gives per-channel counts in HA columns 1 to 3.
            flgview = histo_obj.binnedHistogram(img, enumChannel.RGB)

            If Not flgview Then
                MsgBox("Not possible for this Image", MsgBoxStyle.Information, "Histogram Error")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' determine cumulative frequency
            ReDim hx(histo_obj.B, 3)

            ' Row 0 seeds the running sum; from row 1 on, hx(i) = hx(i − 1) + HA(i), the number of
            ' pixels at or below value i. Column 0 is never used.
            hx(0, 1) = histo_obj.HA(0, 1)
            hx(0, 2) = histo_obj.HA(0, 2)
            hx(0, 3) = histo_obj.HA(0, 3)

            For xdim = 1 To histo_obj.B - 1
                For cn = 1 To 3
                    hx(xdim, cn) = histo_obj.HA(xdim, cn)
                    hx(xdim, cn) = hx(xdim - 1, cn) + hx(xdim, cn)
                Next cn
            Next xdim


            ' imax is the pixel count, which is also the last value of each cumulative column.
            imax = w * h

            ' image processing
            ' ---------------------------------------------------------------
            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)
                    ' xdim = u; hval = f(u):
                    xdim = col.R * histo_obj.B / histo_obj.K
                    ' New value = cumulative count · 255 / pixel count. It never exceeds 255
                    ' because the cumulative count ends at w · h. Example: 40 of 100 pixels at or
                    ' below this value give 40 · 255 / 100 = 102. The product is taken as Long,
                    ' since an Integer overflows past about 8.4 million pixels.
                    a(1) = (CLng(hx(xdim, 1)) * (histo_obj.K - 1)) / imax
                    ' With B = K, the bin index equals the component value.
                    xdim = col.G * histo_obj.B / histo_obj.K
                    a(2) = (CLng(hx(xdim, 2)) * (histo_obj.K - 1)) / imax
                    xdim = col.B * histo_obj.B / histo_obj.K
                    a(3) = (CLng(hx(xdim, 3)) * (histo_obj.K - 1)) / imax

                    colnew = Color.FromArgb(a(1), a(2), a(3))
                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function

        ' -------------------------------------------------------
        ' Gammakorrektur
        '  - Primaerfarben als Gamma-Wert
        ' -------------------------------------------------------
        Function gammaCorrection(ByVal img As Bitmap, ByVal gamma As Double) As RPSimgResult

            ' Applies out = 255·(in/255)^gamma to each component in place on img, through a lookup
            ' table built once.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim y0, y1 As Double
            ' Lookup table from input level to output level; it has 256 entries because amax is
            ' 255.
            Dim pt(amax) As Integer
            Dim yi As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ----------------------------------------------------------------
            If gamma < 0 Then gamma = 0

            ' Building the table costs 256 powers instead of three per pixel. Gamma 0.5 maps 64 to
            ' 128 (0.251^0.5 = 0.501), and gamma 2 maps 128 to 64. A gamma of 0 makes every entry
            ' 255, because any number to the power 0 is 1, including 0.
            For yi = 0 To amax
                y0 = yi / amax
                y1 = y0 ^ gamma

                ' Math.Round rounds half to even; the result always lies in 0..255, since y0 does.
                pt(yi) = Math.Round(y1 * amax)
            Next yi

            ' ----------------------------------------------------------------

            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)

                    a(1) = pt(col.R)
                    a(2) = pt(col.G)
                    a(3) = pt(col.B)

                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function

        ' -------------------------------------------------------
        ' Quantisierung
        '  - Anzahl der Farbstufen je Kanal
        ' -------------------------------------------------------
        Function imageQuantization(ByVal img As Bitmap, ByVal numSteps As Integer) As RPSimgResult

            ' Reduces each component to a few levels, in place on img, with a lookup table that
            ' sends every input to the nearest multiple of the step width K/numSteps, capped at
            ' 255.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim pt(amax) As Integer
            Dim yi, ansteps, colstart, colend, color_step, val_b As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ----------------------------------------------------------------
            If numSteps < 1 Then numSteps = 1
            ' numSteps is clamped to 1..256, so the step width is never 0.
            If numSteps > 256 Then numSteps = 256

            ' With numSteps 4, color_step is 64 and colend 32, so the first band 0..31 maps to 0
            ' and each later band is centred on a multiple of 64.
            color_step = Fix(K / numSteps)
            colstart = 0
            colend = Fix(color_step / 2)
            ansteps = 1
            val_b = 0

            For yi = 0 To amax
                ' The table is zeroed before the bands are filled in.
                pt(yi) = 0
            Next

            ' Each pass fills one band with val_b, then moves the band and the level up one step.
            ' For numSteps 4 the bands are 0..31 → 0, 32..95 → 64, 96..159 → 128 and 160..223 →
            ' 192, and the tail 224..255 goes to 255, so four steps yield five output levels.
            While ansteps <= numSteps
                For yi = colstart To colend - 1
                    pt(yi) = val_b
                Next
                colstart = colend
                colend = colend + color_step
                val_b = val_b + color_step

                ' Caps the level at 255, since a step of 64 would reach 256 after the fourth band.
                If val_b > amax Then
                    val_b = amax
                End If


                ansteps = ansteps + 1
            End While

            ' Inputs above the last band go to the top value.
            For yi = colstart To amax
                pt(yi) = amax
            Next
            ' ----------------------------------------------------------------

            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)

                    a(1) = pt(col.R)
                    a(2) = pt(col.G)
                    a(3) = pt(col.B)

                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function


        ' -------------------------------------------------------
        ' Desaturation
        ' - Saettigungsfaktor zwischen 0 und 1
        ' -------------------------------------------------------
        Function imageDesaturation(ByVal img As Bitmap, ByVal dfac As Double) As RPSimgResult

            ' Blends each pixel, in place on img, between its gray mean and its original color by
            ' factor dfac: 0 gives gray, and 1 leaves the pixel unchanged.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim gr, cn As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ### original ############################
            If dfac < 0 Then dfac = 0
            ' Clamping dfac to 0..1 keeps the blend between gray and the original, so values stay
            ' in 0..255; the clamp below is a second guard.
            If dfac > 1 Then dfac = 1

            For y = 0 To h - 1
                For x = 0 To w - 1
                    col = img.GetPixel(x, y)


                    gr = Int((Int(col.R) + Int(col.G) + Int(col.B)) / 3)
                    ' (200, 100, 50) has gray 116; with dfac 0.5 it becomes (158, 108, 83).
                    a(1) = Math.Round(gr + dfac * (Int(col.R) - gr))
                    a(2) = Math.Round(gr + dfac * (Int(col.G) - gr))
                    a(3) = Math.Round(gr + dfac * (Int(col.B) - gr))


                    For cn = 1 To 3
                        If (a(cn) > amax) Then a(cn) = amax
                        If (a(cn) < 0) Then a(cn) = 0
                    Next cn

                    colnew = Color.FromArgb(a(1), a(2), a(3))
                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If
                Next x
            Next y

            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function


    End Class


    ' ##############################################################################
    ' Class: RPSfiltering
    ' ##############################################################################
    Public Class RPSfiltering

        ''' <summary>
        ''' Same constants as RPSpointOps; amax is the clamp limit for filter output.
        ''' </summary>
        Private amax As Integer = 255   '255: 8 bit; 65535: 16 bit
        Private K As Integer = 256
        Public imgbak As Bitmap

        ' -------------------------------------------------------
        ' Boxfilter Average
        ' -------------------------------------------------------
        Function boxFilter(ByVal img As Bitmap) As RPSimgResult

            ' Replaces every inner pixel by the rounded mean of its 3x3 neighbourhood, per
            ' component.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim i As Integer

            Dim x, y, xx, yy As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            Dim ifilter As Bitmap
            Dim hfil(2, 2) As Double
            ' flt holds the per-channel sums in indices 1..3.
            Dim flt() As Integer = New Integer(3) {}

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If

            ' ----------------------------------------
            ifilter = img.Clone

            ' 2 Dimensional array
            hfil(0, 0) = 1.0 : hfil(0, 1) = 1.0 : hfil(0, 2) = 1.0
            hfil(1, 0) = 1.0 : hfil(1, 1) = 1.0 : hfil(1, 2) = 1.0
            hfil(2, 0) = 1.0 : hfil(2, 1) = 1.0 : hfil(2, 2) = 1.0

            ' ### original ############################
            For y = 1 To h - 2
                ' Row and column 0 and the last row and column are skipped and keep their values,
                ' since their 3x3 neighbourhood would leave the image. Reads go to ifilter, the
                ' copy taken before the loop, so pixels already written into img never enter a
                ' later average.
                For x = 1 To w - 2

                    flt(1) = 0 : flt(2) = 0 : flt(3) = 0
                    For yy = -1 To 1
                        For xx = -1 To 1
                            col = ifilter.GetPixel(x + xx, y + yy)
                            flt(1) = flt(1) + Int(col.R)
                            flt(2) = flt(2) + Int(col.G)
                            flt(3) = flt(3) + Int(col.B)

                        Next xx
                    Next yy


                    For i = 1 To 3
                        ' Nine values of at most 255 sum to at most 2295, so the mean stays in
                        ' 0..255 without clamping; a sum of 1000 gives 111.
                        a(i) = Math.Round(flt(i) / 9)
                    Next i

                    ' new color
                    ' ----------------------------------------
                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If
                Next x
            Next y

            ' The working copy is disposed here; img itself now holds the filtered pixels.
            ifilter.Dispose()
            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg

        End Function


        ' --------------------------------------------------------
        ' weightedFilter
        ' --------------------------------------------------------
        Function weightedFilter(ByVal img As Bitmap, ByVal filnum As Integer) As RPSimgResult

            ' Convolves every inner pixel with the kernel picked by filnum, divides by filscal and
            ' clamps to 0..255. filsize is the kernel width minus one, so the radius is filsize /
            ' 2.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim i As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            Dim ifilter As Bitmap
            Dim hfil(,) As Double
            Dim flt() As Integer = New Integer(3) {}
            Dim filsize, filscal As Integer
            Dim Hgauss3(2, 2), Hlaplace3(2, 2), Hgauss5(4, 4), Hlaplace5(4, 4), Hround3(2, 2) As Double
            Dim xs, ys As Integer

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ----------------------------------------
            ifilter = img.Clone

            ' 2 Dimensional array
            If filnum = enumWeightFilter.RoundFilter Then
                ' The round kernel's weights add up to 1, so its divisor is 1; the 3x3 Gauss
                ' kernel adds up to 6 and the 5x5 one to 57, matching their filscal values.
                filsize = 2 : filscal = 1

                Hround3(0, 0) = 0.075 : Hround3(0, 1) = 0.125 : Hround3(0, 2) = 0.075
                Hround3(1, 0) = 0.125 : Hround3(1, 1) = 0.2 : Hround3(1, 2) = 0.125
                Hround3(2, 0) = 0.075 : Hround3(2, 1) = 0.125 : Hround3(2, 2) = 0.075

                hfil = Hround3
            ElseIf filnum = enumWeightFilter.GaussFilter_3x3 Then
                filsize = 2 : filscal = 6

                Hgauss3(0, 0) = 0.0 : Hgauss3(0, 1) = 1.0 : Hgauss3(0, 2) = 0.0
                Hgauss3(1, 0) = 1.0 : Hgauss3(1, 1) = 2.0 : Hgauss3(1, 2) = 1.0
                Hgauss3(2, 0) = 0.0 : Hgauss3(2, 1) = 1.0 : Hgauss3(2, 2) = 0.0

                hfil = Hgauss3
            ElseIf filnum = enumWeightFilter.LaplaceFilter_3x3 Then
                ' Laplace kernels add up to 0, and filscal 0 means no division; on a flat area
                ' they give 0.
                filsize = 2 : filscal = 0

                Hlaplace3(0, 0) = 0.0 : Hlaplace3(0, 1) = 1.0 : Hlaplace3(0, 2) = 0.0
                Hlaplace3(1, 0) = 1.0 : Hlaplace3(1, 1) = -4.0 : Hlaplace3(1, 2) = 1.0
                Hlaplace3(2, 0) = 0.0 : Hlaplace3(2, 1) = 1.0 : Hlaplace3(2, 2) = 0.0

                hfil = Hlaplace3
            ElseIf filnum = enumWeightFilter.GaussFilter_5x5 Then
                filsize = 4 : filscal = 57

                Hgauss5(0, 0) = 0 : Hgauss5(0, 1) = 1 : Hgauss5(0, 2) = 2 : Hgauss5(0, 3) = 1 : Hgauss5(0, 4) = 0
                Hgauss5(1, 0) = 1 : Hgauss5(1, 1) = 3 : Hgauss5(1, 2) = 5 : Hgauss5(1, 3) = 3 : Hgauss5(1, 4) = 1
                Hgauss5(2, 0) = 2 : Hgauss5(2, 1) = 5 : Hgauss5(2, 2) = 9 : Hgauss5(2, 3) = 5 : Hgauss5(2, 4) = 2
                Hgauss5(3, 0) = 1 : Hgauss5(3, 1) = 3 : Hgauss5(3, 2) = 5 : Hgauss5(3, 3) = 3 : Hgauss5(3, 4) = 1
                Hgauss5(4, 0) = 0 : Hgauss5(4, 1) = 1 : Hgauss5(4, 2) = 2 : Hgauss5(4, 3) = 1 : Hgauss5(4, 4) = 0

                hfil = Hgauss5
            ElseIf filnum = enumWeightFilter.LaplaceFilter_5x5 Then
                filsize = 4 : filscal = 0

                Hlaplace5(0, 0) = 0 : Hlaplace5(0, 1) = 0 : Hlaplace5(0, 2) = -1 : Hlaplace5(0, 3) = 0 : Hlaplace5(0, 4) = 0
                Hlaplace5(1, 0) = 0 : Hlaplace5(1, 1) = -1 : Hlaplace5(1, 2) = -2 : Hlaplace5(1, 3) = -1 : Hlaplace5(1, 4) = 0
                Hlaplace5(2, 0) = -1 : Hlaplace5(2, 1) = -2 : Hlaplace5(2, 2) = 16 : Hlaplace5(2, 3) = -2 : Hlaplace5(2, 4) = -1
                Hlaplace5(3, 0) = 0 : Hlaplace5(3, 1) = -1 : Hlaplace5(3, 2) = -2 : Hlaplace5(3, 3) = -1 : Hlaplace5(3, 4) = 0
                Hlaplace5(4, 0) = 0 : Hlaplace5(4, 1) = 0 : Hlaplace5(4, 2) = -1 : Hlaplace5(4, 3) = 0 : Hlaplace5(4, 4) = 0

                hfil = Hlaplace5
            Else
                filsize = 2 : filscal = 1

                Hround3(0, 0) = 0.1 : Hround3(0, 1) = 0.1 : Hround3(0, 2) = 0.1
                Hround3(1, 0) = 0.1 : Hround3(1, 1) = 0.2 : Hround3(1, 2) = 0.1
                Hround3(2, 0) = 0.1 : Hround3(2, 1) = 0.1 : Hround3(2, 2) = 0.1

                hfil = Hround3
            End If

            ' ### original ############################
            For y = (filsize / 2) To ((h - 1) - (filsize / 2)) Step 1
                ' The loops stop filsize / 2 pixels short of each edge, one pixel for 3x3 kernels
                ' and two for 5x5; those borders keep their input values.
                For x = (filsize / 2) To ((w - 1) - (filsize / 2)) Step 1

                    flt(1) = 0 : flt(2) = 0 : flt(3) = 0
                    For ys = (0 - (filsize / 2)) To (filsize / 2) Step 1
                        For xs = (0 - (filsize / 2)) To (filsize / 2) Step 1
                            col = ifilter.GetPixel(x + xs, y + ys)

                            ' Each product is truncated by Int before it is added: with the round
                            ' kernel, a red of 100 under weight 0.075 contributes 7, not 7.5, so
                            ' the sum is one of truncated products.
                            flt(1) = flt(1) + Int(col.R * hfil(ys + filsize / 2, xs + filsize / 2))
                            flt(2) = flt(2) + Int(col.G * hfil(ys + filsize / 2, xs + filsize / 2))
                            flt(3) = flt(3) + Int(col.B * hfil(ys + filsize / 2, xs + filsize / 2))

                        Next xs
                    Next ys

                    For i = 1 To 3
                        ' For the Laplace kernels the raw sum is used. A centre of 100 with four
                        ' neighbours of 90 gives 360 − 400 = −40, which the clamp turns into 0, so
                        ' only positive responses show.
                        If filscal <> 0 Then
                            a(i) = Math.Round(flt(i) / filscal)
                        Else
                            a(i) = flt(i)
                        End If

                        If (a(i) > amax) Then a(i) = amax
                        If (a(i) < 0) Then a(i) = 0
                    Next i

                    ' new color
                    ' ----------------------------------------
                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If


                Next x
            Next y

            ' The working copy is disposed; img holds the result.
            ifilter.Dispose()
            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function

        ' --------------------------------------------------------
        ' minmaxMedianFilter
        ' --------------------------------------------------------
        Function minmaxMedianFilter(ByVal img As Bitmap, ByVal filnum As Integer) As RPSimgResult

            ' Replaces every inner pixel by the minimum, maximum or median of its 3x3
            ' neighbourhood, each component on its own, so an output pixel can combine components
            ' taken from different neighbours.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3) As Integer
            Dim i As Integer

            Dim x, y, xx, yy As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            Dim ifilter As Bitmap
            Dim flt() As Integer = New Integer(3) {}
            Dim listRed As New List(Of Integer)
            Dim listGreen As New List(Of Integer)
            Dim listBlue As New List(Of Integer)

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ----------------------------------------
            ifilter = img.Clone

            ' ### original ############################
            For y = 1 To h - 2
                For x = 1 To w - 2
                    ' For minimum and maximum the centre pixel seeds the running values; it is
                    ' visited again inside the loop, which does not change the result.
                    col = ifilter.GetPixel(x, y)

                    If filnum = enumNonLinFilter.Minimum Or filnum = enumNonLinFilter.Maximum Then
                        flt(1) = Int(col.R) : flt(2) = Int(col.G) : flt(3) = Int(col.B)
                    Else
                        ' The median lists are cleared per pixel, so each holds exactly the nine
                        ' neighbourhood values before sorting.
                        listRed.Clear() : listGreen.Clear() : listBlue.Clear()
                    End If

                    For yy = -1 To 1
                        For xx = -1 To 1
                            col = ifilter.GetPixel(x + xx, y + yy)

                            If filnum = enumNonLinFilter.Minimum Then
                                If (Int(col.R) < flt(1)) Then flt(1) = Int(col.R)
                                If (Int(col.G) < flt(2)) Then flt(2) = Int(col.G)
                                If (Int(col.B) < flt(3)) Then flt(3) = Int(col.B)
                            ElseIf filnum = enumNonLinFilter.Maximum Then
                                If (Int(col.R) > flt(1)) Then flt(1) = Int(col.R)
                                If (Int(col.G) > flt(2)) Then flt(2) = Int(col.G)
                                If (Int(col.B) > flt(3)) Then flt(3) = Int(col.B)
                            Else
                                listRed.Add(Int(col.R))
                                listGreen.Add(Int(col.G))
                                listBlue.Add(Int(col.B))
                            End If
                        Next xx
                    Next yy

                    If filnum = enumNonLinFilter.Minimum Or filnum = enumNonLinFilter.Maximum Then
                        For i = 1 To 3
                            a(i) = flt(i)
                        Next i
                    Else
                        listRed.Sort()
                        ' Index 4 of the nine sorted values is the median. Any filnum other than
                        ' Minimum and Maximum selects it.
                        a(1) = listRed(4)
                        ' Green and blue are sorted and picked the same way as red.
                        listGreen.Sort()
                        a(2) = listGreen(4)
                        listBlue.Sort()
                        a(3) = listBlue(4)
                    End If

                    ' new color
                    ' ----------------------------------------
                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ifilter.Dispose()
            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function

        ' -------------------------------------------------------------------------
        ' Sharpening Filtering
        ' -------------------------------------------------------------------------
        Function unsharpMasking(ByVal imgOrig As Bitmap, ByVal imgFilter As Bitmap, ByVal sfac As Double) As RPSimgResult

            ' Sharpens by adding sfac times the difference between imgOrig and imgFilter to
            ' imgOrig, and writes the result into imgFilter. imgOrig is only read and must be at
            ' least as large as imgFilter.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, color_filter, colnew As Color
            Dim r As Integer
            Dim a(3) As Integer

            Dim x, y As Integer
            Dim w As Integer = imgFilter.Width
            Dim h As Integer = imgFilter.Height

            If imgFilter.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = imgFilter.Clone
                Return ergimg
            End If


            ' ### original ############################
            If sfac < 0 Then sfac = 0
            ' The outer one-pixel border is left alone and keeps imgFilter's values.
            For y = 1 To h - 2
                For x = 1 To w - 2

                    col = imgOrig.GetPixel(x, y)
                    color_filter = imgFilter.GetPixel(x, y)

                    ' An original of 120 with a filtered value of 100 and sfac 0.5 gives 120 +
                    ' 0.5·20 = 130. The Double result is rounded when stored in the Integer array,
                    ' then clamped below.
                    a(1) = Int(col.R) + sfac * (Int(col.R) - Int(color_filter.R))
                    a(2) = Int(col.G) + sfac * (Int(col.G) - Int(color_filter.G))
                    a(3) = Int(col.B) + sfac * (Int(col.B) - Int(color_filter.B))

                    For r = 1 To 3
                        If (a(r) > amax) Then a(r) = amax
                        If (a(r) < 0) Then a(r) = 0
                    Next r

                    colnew = Color.FromArgb(a(1), a(2), a(3))

                    If imgFilter.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(imgFilter, x, y, colnew)
                    Else
                        imgFilter.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ergimg.ans = True : ergimg.img = imgFilter.Clone
            Return ergimg

        End Function

        ' -------------------------------------------------------------------------
        ' Edge Sharpening
        ' -------------------------------------------------------------------------
        Function edgeSharpening(ByVal imgOrig As Bitmap, ByVal imgFilter As Bitmap, ByVal sfac As Double) As RPSimgResult
            ' Subtracts sfac times imgFilter from imgOrig, per component, and writes the clamped
            ' result into imgFilter; the border row and column keep imgFilter's values.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew, colfilter As Color
            Dim r, x, y As Integer
            Dim a(3) As Integer

            Dim w As Integer = imgFilter.Width
            Dim h As Integer = imgFilter.Height

            If imgFilter.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = imgFilter.Clone
                Return ergimg
            End If

            ' ### original ############################
            If sfac < 0 Then sfac = 0
            For y = 1 To h - 2
                For x = 1 To w - 2

                    col = imgOrig.GetPixel(x, y)
                    colfilter = imgFilter.GetPixel(x, y)

                    ' An original of 120 with a filter value of 40 and sfac 0.5 gives 100; a
                    ' filter value of 0 leaves the original.
                    a(1) = Int(col.R) - sfac * Int(colfilter.R)
                    a(2) = Int(col.G) - sfac * Int(colfilter.G)
                    a(3) = Int(col.B) - sfac * Int(colfilter.B)

                    For r = 1 To 3
                        If (a(r) > amax) Then a(r) = amax
                        If (a(r) < 0) Then a(r) = 0
                    Next r


                    colnew = Color.FromArgb(a(1), a(2), a(3))
                    If imgFilter.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(imgFilter, x, y, colnew)
                    Else
                        imgFilter.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ergimg.ans = True : ergimg.img = imgFilter.Clone
            Return ergimg
        End Function

        ' -------------------------------------------------------------------------
        ' Gradient Filter
        ' -------------------------------------------------------------------------
        Function gradientFilter(ByVal img As Bitmap, ByVal filnum As Integer, ByVal strengthOrOrient As Integer) As RPSimgResult
            ' Applies the chosen mask and its transpose to every inner pixel to get horizontal and
            ' vertical gradients per component, then writes either their magnitude or their angle.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3), angle(3) As Integer

            Dim i As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            Dim ifilter As Bitmap
            Dim hfil(,) As Double
            Dim acc(6) As Integer
            Dim filsize, filscal As Integer
            Dim HSOBEL_horizonMask(2, 2), Hprewitt(2, 2) As Double
            Dim xs, ys As Integer

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ----------------------------------------
            ifilter = img.Clone

            ' 2 Dimensional array
            If filnum = enumGradFilter.SobelFilter_3x3 Then
                filsize = 2 : filscal = 0

                ' Rows of the mask run down the image and columns across it, so this mask responds
                ' to changes along x; the Sobel form weights the middle row double.
                HSOBEL_horizonMask(0, 0) = -1.0 : HSOBEL_horizonMask(0, 1) = 0.0 : HSOBEL_horizonMask(0, 2) = 1.0
                HSOBEL_horizonMask(1, 0) = -2.0 : HSOBEL_horizonMask(1, 1) = 0.0 : HSOBEL_horizonMask(1, 2) = 2.0
                HSOBEL_horizonMask(2, 0) = -1.0 : HSOBEL_horizonMask(2, 1) = 0.0 : HSOBEL_horizonMask(2, 2) = 1.0

                hfil = HSOBEL_horizonMask
            ElseIf filnum = enumGradFilter.PrewittFilter_3x3 Then
                filsize = 2 : filscal = 0

                Hprewitt(0, 0) = -1.0 : Hprewitt(0, 1) = 0.0 : Hprewitt(0, 2) = 1.0
                Hprewitt(1, 0) = -1.0 : Hprewitt(1, 1) = 0.0 : Hprewitt(1, 2) = 1.0
                Hprewitt(2, 0) = -1.0 : Hprewitt(2, 1) = 0.0 : Hprewitt(2, 2) = 1.0

                hfil = Hprewitt
            Else
                filsize = 2 : filscal = 0

                HSOBEL_horizonMask(0, 0) = -1.0 : HSOBEL_horizonMask(0, 1) = 0.0 : HSOBEL_horizonMask(0, 2) = 1.0
                HSOBEL_horizonMask(1, 0) = -2.0 : HSOBEL_horizonMask(1, 1) = 0.0 : HSOBEL_horizonMask(1, 2) = 2.0
                HSOBEL_horizonMask(2, 0) = -1.0 : HSOBEL_horizonMask(2, 1) = 0.0 : HSOBEL_horizonMask(2, 2) = 1.0

                hfil = HSOBEL_horizonMask
            End If

            ' ### original ############################
            For y = (filsize / 2) To ((h - 1) - (filsize / 2)) Step 1
                For x = (filsize / 2) To ((w - 1) - (filsize / 2)) Step 1

                    ' acc(1..3) collect the x gradient for R, G and B, and acc(4..6) the y
                    ' gradient.
                    acc(1) = 0 : acc(2) = 0 : acc(3) = 0
                    acc(4) = 0 : acc(5) = 0 : acc(6) = 0

                    For ys = (0 - (filsize / 2)) To (filsize / 2) Step 1
                        For xs = (0 - (filsize / 2)) To (filsize / 2) Step 1
                            col = ifilter.GetPixel(x + xs, y + ys)

                            acc(1) = acc(1) + Int(col.R * hfil(ys + filsize / 2, xs + filsize / 2))
                            acc(2) = acc(2) + Int(col.G * hfil(ys + filsize / 2, xs + filsize / 2))
                            acc(3) = acc(3) + Int(col.B * hfil(ys + filsize / 2, xs + filsize / 2))
                            ' Swapping the indices reads the mask transposed, which turns the x
                            ' derivative into the y derivative without a second array.
                            acc(4) = acc(4) + Int(col.R * hfil(xs + filsize / 2, ys + filsize / 2))
                            acc(5) = acc(5) + Int(col.G * hfil(xs + filsize / 2, ys + filsize / 2))
                            acc(6) = acc(6) + Int(col.B * hfil(xs + filsize / 2, ys + filsize / 2))
                        Next xs
                    Next ys

                    For i = 1 To 3
                        If filscal <> 0 Then
                            a(i) = Int(Math.Sqrt(acc(i) ^ 2.0 + acc(i + 3) ^ 2.0) / filscal)
                            angle(i) = Math.Atan2(acc(i + 3), acc(i)) / (2 * Math.PI) * 255
                        Else
                            ' The magnitude is √(gx² + gy²), so gx 30 and gy 40 give 50. The angle
                            ' Atan2(gy, gx) in −π..π is scaled by 255/2π: a gradient along +x
                            ' gives 0, and one along +y gives 63.75, stored as 64. Negative angles
                            ' clamp to 0.
                            a(i) = Int(Math.Sqrt(acc(i) ^ 2.0 + acc(i + 3) ^ 2.0))
                            angle(i) = Math.Atan2(acc(i + 3), acc(i)) / (2 * Math.PI) * 255
                        End If

                        ' A sharp step from 0 to 255 gives a Sobel magnitude of 4 · 255 = 1020, so
                        ' strong edges saturate at 255.
                        If (a(i) > amax) Then a(i) = amax
                        If (a(i) < 0) Then a(i) = 0
                        If (angle(i) > amax) Then angle(i) = amax
                        If (angle(i) < 0) Then angle(i) = 0
                    Next i

                    If strengthOrOrient = enumGradOutput.EdgeOrientation Then
                        colnew = Color.FromArgb(angle(1), angle(2), angle(3))
                    Else
                        colnew = Color.FromArgb(a(1), a(2), a(3))
                    End If

                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ifilter.Dispose()
            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg

        End Function

        ' --------------------------------------------------------
        ' Morpholog Filter
        ' --------------------------------------------------------
        Function morphologFilter(ByVal img As Bitmap, ByVal type As Integer, ByVal filnum As Integer) As RPSimgResult

            ' Grayscale erosion (type < 0) or dilation (otherwise) with the structuring element
            ' picked by filnum: each inner pixel becomes the minimum or maximum of the element's
            ' shifted neighbour values, per component.
            Dim ergimg As New RPSimgResult
            Dim imgindexed As New RPSindexedImg
            Dim col, colnew As Color
            Dim a(3), b(3) As Integer
            Dim i As Integer

            Dim x, y As Integer
            Dim w As Integer = img.Width
            Dim h As Integer = img.Height

            Dim ifilter As Bitmap
            Dim hfil(,) As Double
            Dim flt() As Integer = New Integer(3) {}
            Dim filsize, filelems As Integer
            Dim Hsquare3(2, 2), Hdiamond5(4, 4), Hround3(2, 2), Hcircle5(4, 4), Hdiskformed5(4, 4) As Double
            Dim xs, ys As Integer

            If img.PixelFormat.ToString().EndsWith("Indexed") Then
                MsgBox("Not possible for this Image Format", MsgBoxStyle.Information, "Incompatible Format")
                ergimg.ans = False : ergimg.img = img.Clone
                Return ergimg
            End If


            ' ----------------------------------------
            ifilter = img.Clone

            ' 2 Dimensional array
            If filnum = enumMorphFilter.Neighbourhood4_3x3 Then
                ' filsize 2 gives a radius of 1; the 5x5 element below uses filsize 4 for a radius
                ' of 2.
                filsize = 2 : filelems = 5

                Hsquare3(0, 0) = 0 : Hsquare3(0, 1) = 1 : Hsquare3(0, 2) = 0
                Hsquare3(1, 0) = 1 : Hsquare3(1, 1) = 1 : Hsquare3(1, 2) = 1
                Hsquare3(2, 0) = 0 : Hsquare3(2, 1) = 1 : Hsquare3(2, 2) = 0

                hfil = Hsquare3
            ElseIf filnum = enumMorphFilter.Neighbourhood8_3x3 Then
                filsize = 2 : filelems = 9

                Hround3(0, 0) = 1 : Hround3(0, 1) = 1 : Hround3(0, 2) = 1
                Hround3(1, 0) = 1 : Hround3(1, 1) = 1 : Hround3(1, 2) = 1
                Hround3(2, 0) = 1 : Hround3(2, 1) = 1 : Hround3(2, 2) = 1

                hfil = Hround3
            ElseIf filnum = enumMorphFilter.DiskFormedFilter_5x5 Then
                ' The 5x5 element is a square with its four corners set to 0.
                filsize = 4 : filelems = 9

                Hdiskformed5(0, 0) = 0 : Hdiskformed5(0, 1) = 1 : Hdiskformed5(0, 2) = 1 : Hdiskformed5(0, 3) = 1 : Hdiskformed5(0, 4) = 0
                Hdiskformed5(1, 0) = 1 : Hdiskformed5(1, 1) = 1 : Hdiskformed5(1, 2) = 1 : Hdiskformed5(1, 3) = 1 : Hdiskformed5(1, 4) = 1
                Hdiskformed5(2, 0) = 1 : Hdiskformed5(2, 1) = 1 : Hdiskformed5(2, 2) = 1 : Hdiskformed5(2, 3) = 1 : Hdiskformed5(2, 4) = 1
                Hdiskformed5(3, 0) = 1 : Hdiskformed5(3, 1) = 1 : Hdiskformed5(3, 2) = 1 : Hdiskformed5(3, 3) = 1 : Hdiskformed5(3, 4) = 1
                Hdiskformed5(4, 0) = 0 : Hdiskformed5(4, 1) = 1 : Hdiskformed5(4, 2) = 1 : Hdiskformed5(4, 3) = 1 : Hdiskformed5(4, 4) = 0

                hfil = Hdiskformed5
            Else
                filsize = 2 : filelems = 5

                Hround3(0, 0) = 0 : Hround3(0, 1) = 1 : Hround3(0, 2) = 0
                Hround3(1, 0) = 1 : Hround3(1, 1) = 1 : Hround3(1, 2) = 1
                Hround3(2, 0) = 0 : Hround3(2, 1) = 1 : Hround3(2, 2) = 0

                hfil = Hround3
            End If

            ' ### original ############################
            For y = ((filsize / 2) + 0) To ((h - 1) - (filsize / 2)) Step 1
                ' Borders of width filsize / 2 are skipped and keep their input values.
                For x = ((filsize / 2) + 0) To ((w - 1) - (filsize / 2)) Step 1

                    ' Erosion starts from the top value, so any sample lowers it; dilation starts
                    ' from 0, so any sample raises it.
                    If type < 0 Then
                        b(1) = amax : b(2) = amax : b(3) = amax
                    Else
                        b(1) = 0 : b(2) = 0 : b(3) = 0
                    End If

                    For ys = (0 - (filsize / 2)) To (filsize / 2) Step 1
                        For xs = (0 - (filsize / 2)) To (filsize / 2) Step 1
                            ' Cells weighted 0 lie outside the element and take no part.
                            If hfil(ys + filsize / 2, xs + filsize / 2) = 0 Then Continue For
                            col = ifilter.GetPixel(x + xs, y + ys)

                            ' Each cell of the element takes part with its value shifted by
                            ' Sign(type) times its weight, so cells weighted 1 move by one.
                            flt(1) = Int(col.R) + Math.Sign(type) * (hfil(ys + filsize / 2, xs + filsize / 2))
                            flt(2) = Int(col.G) + Math.Sign(type) * (hfil(ys + filsize / 2, xs + filsize / 2))
                            flt(3) = Int(col.B) + Math.Sign(type) * (hfil(ys + filsize / 2, xs + filsize / 2))

                            ' With samples 100, 80 and 90 under weight 1, erosion sees 99, 79 and
                            ' 89 and keeps 79, while dilation sees 101, 81 and 91 and keeps 101. A
                            ' type of 0 adds no shift and takes the plain maximum.
                            If type < 0 Then
                                For i = 1 To 3
                                    If (flt(i) < b(i)) Then b(i) = flt(i)
                                Next i
                            Else
                                For i = 1 To 3
                                    If (flt(i) > b(i)) Then b(i) = flt(i)
                                Next i
                            End If
                        Next xs
                    Next ys

                    For i = 1 To 3
                        a(i) = b(i)
                        ' The ±1 shift can reach −1 or 256, so the result is clamped back to
                        ' 0..255.
                        If (a(i) > amax) Then a(i) = amax
                        If (a(i) < 0) Then a(i) = 0
                    Next i

                    ' new color
                    ' ----------------------------------------
                    colnew = Color.FromArgb(a(1), a(2), a(3))
                    If img.PixelFormat.ToString().EndsWith("Indexed") Then
                        imgindexed.SetIndexedPixel(img, x, y, colnew)
                    Else
                        img.SetPixel(x, y, colnew)
                    End If

                Next x
            Next y

            ifilter.Dispose()
            ergimg.ans = True : ergimg.img = img.Clone
            Return ergimg
        End Function


    End Class

    ''' <summary>
    ''' Groups the pixel interpolators that Mapping.applyTo uses to read a source image at
    ''' non-integer coordinates; the subclasses return opaque colors and treat pixels outside the
    ''' image as black.
    ''' </summary>
    Public Class RPSgeoInterp

        'interpolation algorithm to calculate new color of image
        Public Class PixelInterpolator

            'Source Image
            Private img As Bitmap

            ''' <summary>
            ''' Stores the source image. Each subclass overrides this to set its own img field, and
            ''' Mapping.applyTo calls it before any getInterpolatedPixel.
            ''' </summary>
            Public Overridable Sub setImageProcessor(ByVal img As Bitmap)
                Me.img = img
            End Sub

            ''' <summary>
            ''' The base returns an uninitialised Color, with all components and alpha at 0; a
            ''' usable interpolator overrides this.
            ''' </summary>
            Public Overridable Function getInterpolatedPixel(ByVal pnt As Point2Ddbl) As Color
                Dim col As Color
                Return col
            End Function
        End Class

        ' Nearest Neighbour Interpolator
        ' --------------------------------------------------------------
        Public Class NearestNeighbourInterpolator
            Inherits PixelInterpolator

            'Source Image
            Private img As Bitmap

            Public Overrides Sub setImageProcessor(ByVal img As Bitmap)
                Me.img = img
            End Sub

            ''' <summary>
            ''' Returns the source pixel nearest the point. Math.Round rounds half to even, so 2.5
            ''' goes to 2 and 3.5 to 4, and (3.6, 1.2) reads pixel (4, 1). Positions outside the
            ''' image give black.
            ''' </summary>
            Public Overrides Function getInterpolatedPixel(ByVal pnt As Point2Ddbl) As Color
                Dim x As Integer = CInt(Math.Round(pnt.getX))
                Dim y As Integer = CInt(Math.Round(pnt.getY))

                If x >= 0 And y >= 0 And x < img.Width And y < img.Height Then
                    Return img.GetPixel(x, y)
                Else
                    Return Color.Black
                End If

            End Function
        End Class

        ' Bilinear Interpolator
        ' --------------------------------------------------------------
        Public Class BilinearInterpolator
            Inherits PixelInterpolator

            'Source Image
            Private img As Bitmap

            Public Overrides Sub setImageProcessor(ByVal img As Bitmap)
                Me.img = img
            End Sub

            ''' <summary>
            ''' Blends the four pixels around the point by distance: the integer parts of x and y
            ''' pick the top-left pixel, and the fractions weight the blend.
            ''' </summary>
            Public Overrides Function getInterpolatedPixel(ByVal pnt As Point2Ddbl) As Color
                Dim x, y As Double
                Dim xi, yi As Integer
                Dim ax, ay As Double
                Dim col00, col10, col01, col11, interpolatedColor As Color
                Dim u00(), u01(), u10(), u11(), intVals() As Integer
                Dim iv As Integer
                Dim acu1, acu2 As Double

                x = pnt.getX
                y = pnt.getY

                ' Math.Floor, not truncation, is used, so −0.5 gives −1 and the point still lies
                ' between its two neighbours.
                xi = CInt(Math.Floor(x))
                yi = CInt(Math.Floor(y))


                ax = x - xi
                ay = y - yi


                ' Each corner outside the image counts as black, so samples near the edges fade
                ' toward black.
                col00 = Color.Black
                If xi >= 0 And yi >= 0 And xi < img.Width And yi < img.Height Then col00 = img.GetPixel(xi, yi)
                col10 = Color.Black
                If (xi + 1 >= 0) And yi >= 0 And xi + 1 < (img.Width) And yi < img.Height Then col10 = img.GetPixel(xi + 1, yi)
                col01 = Color.Black
                If xi >= 0 And yi + 1 >= 0 And xi < img.Width And yi + 1 < img.Height Then col01 = img.GetPixel(xi, yi + 1)
                col11 = Color.Black
                If xi + 1 >= 0 And yi + 1 >= 0 And xi + 1 < img.Width And yi + 1 < img.Height Then col11 = img.GetPixel(xi + 1, yi + 1)

                u00 = New Integer(2) {}
                u00(0) = col00.R : u00(1) = col00.G : u00(2) = col00.B
                u10 = New Integer(2) {}
                u10(0) = col10.R : u10(1) = col10.G : u10(2) = col10.B
                u01 = New Integer(2) {}
                u01(0) = col01.R : u01(1) = col01.G : u01(2) = col01.B
                u11 = New Integer(2) {}
                u11(0) = col11.R : u11(1) = col11.G : u11(2) = col11.B

                intVals = New Integer(2) {}
                For iv = 0 To 2 Step 1
                    ' Interpolates along x in the top row and in the bottom row, then along y
                    ' between them. With ax 0.25, a top row of 100/200 gives 125 and a bottom row
                    ' of 0/100 gives 25, and ay 0.5 then gives 75; Int drops any fraction.
                    acu1 = u00(iv) + ax * (u10(iv) - u00(iv))
                    acu2 = u01(iv) + ax * (u11(iv) - u01(iv))
                    intVals(iv) = Int(acu1 + ay * (acu2 - acu1))
                Next

                interpolatedColor = Color.FromArgb(intVals(0), intVals(1), intVals(2))
                Return interpolatedColor
            End Function

        End Class

        ' Bicubic Interpolator
        ' --------------------------------------------------------------
        Public Class BicubicInterpolator
            Inherits PixelInterpolator

            Private img As Bitmap
            ''' <summary>
            ''' Shape parameter of the cubic kernel; the constructor overwrites the initial 1 with
            ''' the value passed in.
            ''' </summary>
            Private a As Double = 1

            Sub New(ByVal a As Double)
                Me.a = a
            End Sub

            Public Overrides Sub setImageProcessor(ByVal img As Bitmap)
                Me.img = img
            End Sub

            ''' <summary>
            ''' Evaluates a separable 4x4 cubic filter around the point: each row's four pixels are
            ''' weighted by cubic of their x distance, and the four row sums by cubic of their y
            ''' distance.
            ''' </summary>
            Public Overrides Function getInterpolatedPixel(ByVal pnt As Point2Ddbl) As Color
                Dim col, interpolatedColor As Color
                Dim intCtr, intVals() As Integer
                Dim ctr_row, ctr_col, xi, yi As Integer
                Dim x, y As Double
                Dim valI(), valII() As Double
                Dim clr_x, clr_y As Integer

                x = pnt.getX
                y = pnt.getY

                xi = CInt(Math.Floor(x))
                yi = CInt(Math.Floor(y))

                valI = New Double(2) {}
                valI(0) = 0 : valI(1) = 0 : valI(2) = 0
                valII = New Double(2) {}

                intVals = New Integer(2) {}
                ' Rows run from yi − 1 to yi + 2 and columns from xi − 1 to xi + 2, so the
                ' distances to the sample lie in 0..2, where the kernel can be non-zero.
                For ctr_row = 0 To 3 Step 1
                    clr_y = yi - 1 + ctr_row
                    valII(0) = 0 : valII(1) = 0 : valII(2) = 0
                    For ctr_col = 0 To 3 Step 1
                        clr_x = xi - 1 + ctr_col

                        col = Color.Black
                        ' Pixels outside the image count as black, as in the bilinear case.
                        If clr_x >= 0 And clr_y >= 0 And clr_x < img.Width And clr_y < img.Height Then col = img.GetPixel(clr_x, clr_y)
                        valII(0) = valII(0) + (col.R) * cubic(x - clr_x)
                        valII(1) = valII(1) + (col.G) * cubic(x - clr_x)
                        valII(2) = valII(2) + (col.B) * cubic(x - clr_x)

                    Next ctr_col

                    valI(0) = valI(0) + valII(0) * cubic(y - clr_y)
                    valI(1) = valI(1) + valII(1) * cubic(y - clr_y)
                    valI(2) = valI(2) + valII(2) * cubic(y - clr_y)

                Next ctr_row

                ' Each channel is clamped to 0..255 on its own. The negative lobes of the kernel
                ' can push sums past either end near strong edges.
                For intCtr = 0 To 2
                    If valI(intCtr) > 255 Then valI(intCtr) = 255
                    If valI(intCtr) < 0 Then valI(intCtr) = 0
                    intVals(intCtr) = Int(valI(intCtr))
                Next intCtr

                interpolatedColor = Color.FromArgb(intVals(0), intVals(1), intVals(2))
                Return interpolatedColor
            End Function

            ''' <summary>
            ''' Piecewise cubic weight by distance: 1 at distance 0, 0 at 1 and at 2, and 0 beyond
            ''' 2, so the filter passes exactly through the pixel values. With a = 1, distance 0.5
            ''' gives 0.625 and distance 1.5 gives −0.125, and the four weights for a sample halfway
            ''' between pixels sum to 1.
            ''' </summary>
            Public Function cubic(ByVal x As Double) As Double
                If x < 0 Then
                    x = -x
                End If

                Dim temp As Double = 0.0

                If x < 1 Then
                    temp = (-a + 2) * x * x * x + (a - 3) * x * x + 1
                ElseIf x < 2 Then
                    temp = -a * x * x * x + 5 * a * x * x - 8 * a * x + 4 * a
                End If

                Return temp

            End Function

        End Class

        ' BitchellNetravali Interpolator
        ' --------------------------------------------------------------
        Public Class BitchellNetravaliInterpolator
            Inherits PixelInterpolator

            Private img As Bitmap

            Public Overrides Sub setImageProcessor(ByVal img As Bitmap)
                Me.img = img
            End Sub

            ''' <summary>
            ''' Same 4x4 separable scheme as BicubicInterpolator, but with the mitchellNetravali
            ''' weights.
            ''' </summary>
            Public Overrides Function getInterpolatedPixel(ByVal pnt As Point2Ddbl) As Color
                Dim col, interpolatedColor As Color
                Dim intCtr, intVals() As Integer
                Dim ctr_clmn, ctr_row, xi, yi As Integer
                Dim x, y As Double
                Dim valI(), valII() As Double
                Dim clr_x, clr_y As Integer

                x = pnt.getX
                y = pnt.getY

                xi = CInt(Math.Floor(x))
                yi = CInt(Math.Floor(y))

                valI = New Double(2) {}
                valI(0) = 0 : valI(1) = 0 : valI(2) = 0
                valII = New Double(2) {}

                intVals = New Integer(2) {}
                For ctr_row = 0 To 3 Step 1
                    clr_y = yi - 1 + ctr_row
                    valII(0) = 0 : valII(1) = 0 : valII(2) = 0
                    For ctr_clmn = 0 To 3 Step 1
                        clr_x = xi - 1 + ctr_clmn

                        col = Color.Black
                        If clr_x >= 0 And clr_y >= 0 And clr_x < img.Width And clr_y < img.Height Then col = img.GetPixel(clr_x, clr_y)
                        valII(0) = valII(0) + (col.R) * mitchellNetravali(x - clr_x)
                        valII(1) = valII(1) + (col.G) * mitchellNetravali(x - clr_x)
                        valII(2) = valII(2) + (col.B) * mitchellNetravali(x - clr_x)

                    Next ctr_clmn

                    valI(0) = valI(0) + valII(0) * mitchellNetravali(y - clr_y)
                    valI(1) = valI(1) + valII(1) * mitchellNetravali(y - clr_y)
                    valI(2) = valI(2) + valII(2) * mitchellNetravali(y - clr_y)

                Next ctr_row

                ' As in the bicubic case, each channel is clamped to 0..255 on its own.
                For intCtr = 0 To 2
                    If valI(intCtr) > 255 Then valI(intCtr) = 255
                    If valI(intCtr) < 0 Then valI(intCtr) = 0
                    intVals(intCtr) = Int(valI(intCtr))
                Next intCtr

                interpolatedColor = Color.FromArgb(intVals(0), intVals(1), intVals(2))
                Return interpolatedColor
            End Function

            ''' <summary>
            ''' The Mitchell-Netravali kernel with B = C = 1/3, written over a common denominator of
            ''' 18. It gives 16/18 ≈ 0.889 at distance 0 and 1/18 at distance 1, so the weights for
            ''' a sample on a pixel still sum to 1 but blend that pixel with its neighbours, which
            ''' softens the result slightly.
            ''' </summary>
            Public Function mitchellNetravali(ByVal x As Double) As Double
                If (x < 0) Then x = -x
                Dim tmp As Double = 0.0

                If (x < 1) Then
                    tmp = 21 * x * x * x - 36 * x * x + 16
                ElseIf (x < 2) Then
                    tmp = -7 * x * x * x + 36 * x * x - 60 * x + 32
                End If
                Return tmp / 18
            End Function
        End Class

    End Class

    ''' <summary>
    ''' Groups coordinate mappings, each of which ends up taking a point in the output image to the
    ''' source position that Mapping.applyTo samples.
    ''' </summary>
    Public Class RPSgeoMapping

        ' geometric transformation base class
        ' --------------------------------------------------------------
        Public MustInherit Class Mapping

            ''' <summary>
            ''' True means applyTo(point) already goes from output to source coordinates; forward
            ''' mappings built with False are inverted by LinearMapping.getInverse before use.
            ''' </summary>
            Public isInverse As Boolean = True

            ''' <summary>
            ''' Maps one point. LinearMapping and the non-affine subclasses move the given point in
            ''' place and return it, while AffineMapping returns a new one.
            ''' </summary>
            Public MustOverride Function applyTo(ByVal pnt As Point2Ddbl) As Point2Ddbl


            ''' <summary>
            ''' Builds an output the same size as img. For each output pixel it maps the pixel's
            ''' coordinates to source coordinates and asks intPol for the color there; positions
            ''' that land at infinity, such as a projective map with a zero divisor produces, become
            ''' black.
            ''' </summary>
            Public Overridable Function applyTo(ByVal img As Bitmap, ByVal intPol As RPSgeoInterp.PixelInterpolator) As RPSimgResult
                Dim x, y As Integer
                Dim cn As Color
                Dim erg As New RPSimgResult
                Dim imgmap As RPSgeoMapping.Mapping

                ' The clone serves only as a canvas of the same size and format, and every pixel
                ' is overwritten. SetPixel throws for indexed pixel formats, so img must not be
                ' indexed.
                Dim ergimg As Bitmap = img.Clone
                ' getInverse returns Me for a mapping flagged isInverse, which already maps output
                ' coordinates to source coordinates. LinearMapping overrides it to invert a forward
                ' mapping such as Translation; the other mappings must be built as inverse ones.
                imgmap = getInverse()
                intPol.setImageProcessor(img)

                Dim w As Integer = img.Width
                Dim h As Integer = img.Height
                ' One point object is reused for the whole image, and setLocation resets it for
                ' each pixel; this matters because mappings that move the point in place would
                ' otherwise feed the previous result back in.
                Dim pnt As New Point2Ddbl(0, 0)

                For y = 0 To h - 1
                    For x = 0 To w - 1
                        pnt.setLocation(x, y)
                        pnt = imgmap.applyTo(pnt)
                        If Not Double.IsInfinity(pnt.getX()) And Not Double.IsInfinity(pnt.getY()) Then
                            cn = intPol.getInterpolatedPixel(pnt)
                        Else
                            cn = Color.Black
                        End If
                        ergimg.SetPixel(x, y, cn)
                    Next x
                Next

                erg.ans = True
                erg.img = ergimg
                Return erg
            End Function

            Public Overridable Function getInverse() As Mapping
                If Me.isInverse Then
                    Return (Me)
                Else
                    Return (Me)
                End If
            End Function

            ''' <summary>
            ''' MemberwiseClone makes a shallow copy that keeps the runtime type, so a Translation
            ''' duplicates as a Translation. The fields here are Doubles and a Boolean, so the copy
            ''' is independent. On an exception a message is shown and Nothing is returned.
            ''' </summary>
            Public Function duplicate() As Mapping
                Try
                    Return DirectCast(Me.MemberwiseClone(), Mapping)
                Catch e As Exception
                    MsgBox("Error by cloning", MsgBoxStyle.Exclamation, "Error")
                End Try
                Return Nothing
            End Function
        End Class

        'Translation
        ' --------------------------------------------------------------
        Public Class Translation
            Inherits RPSgeoMapping.AffineMapping

            ''' <summary>
            ''' Moves the image by (dx, dy). It is built as a forward map (isInverse False), so
            ''' applyTo inverts it, and output pixel (15, 5) with dx = 10, dy = 0 samples source (5,
            ''' 5).
            ''' </summary>
            Public Sub New(ByVal dx As Double, ByVal dy As Double)
                MyBase.New(1, 0, dx, 0, 1, dy, False)
            End Sub
        End Class

        'Scaling
        ' --------------------------------------------------------------
        Public Class Scaling
            Inherits RPSgeoMapping.AffineMapping

            ''' <summary>
            ''' Scales about the origin, the top-left corner: with sx = 2, the inverse takes output
            ''' x 10 to source x 5, so the picture doubles in width and its right half falls outside
            ''' the output.
            ''' </summary>
            Public Sub New(ByVal sx As Double, ByVal sy As Double)
                MyBase.New(sx, 0, 0, 0, sy, 0, False)
            End Sub
        End Class

        'Rotation
        ' --------------------------------------------------------------
        Public Class Rotation
            Inherits RPSgeoMapping.AffineMapping

            ''' <summary>
            ''' Rotates by alpha radians about the top-left corner, not the image centre. With y
            ''' pointing down, a positive alpha turns the picture clockwise on screen.
            ''' </summary>
            Public Sub New(ByVal alpha As Double)
                MyBase.New(Math.Cos(alpha), -Math.Sin(alpha), 0, Math.Sin(alpha), Math.Cos(alpha), 0, False)
            End Sub
        End Class

        'Shear
        ' --------------------------------------------------------------
        Public Class Shear
            Inherits RPSgeoMapping.AffineMapping

            ''' <summary>
            ''' Shears with x' = x + bx·y and y' = by·x + y.
            ''' </summary>
            Public Sub New(ByVal bx As Double, ByVal by As Double)
                MyBase.New(1, bx, 0, by, 1, 0, False)
            End Sub
        End Class


        '--------------------------------------------------------------
        ' linear mapping base class
        Public Class LinearMapping
            Inherits Mapping

            ''' <summary>
            ''' The nine entries of a 3x3 matrix in homogeneous coordinates: row 1 gives x, row 2
            ''' gives y and row 3 the common divisor; a31 and a32 are 0 for affine maps.
            ''' </summary>
            Public a11 As Double
            Public a12 As Double
            Public a13 As Double
            Public a21 As Double
            Public a22 As Double
            Public a23 As Double
            Public a31 As Double
            Public a32 As Double
            Public a33 As Double

            ''' <summary>
            ''' The default constructor gives the identity, with isInverse left at True.
            ''' </summary>
            Public Sub New()
                a11 = 1
                a22 = 1
                a33 = 1
            End Sub

            Public Sub New(ByVal a11 As Double, ByVal a12 As Double, ByVal a13 As Double, ByVal a21 As Double, ByVal a22 As Double, _
            ByVal a23 As Double, ByVal a31 As Double, ByVal a32 As Double, ByVal a33 As Double, ByVal inv As Boolean)
                Me.a11 = a11
                Me.a12 = a12
                Me.a13 = a13
                Me.a21 = a21
                Me.a22 = a22
                Me.a23 = a23
                Me.a31 = a31
                Me.a32 = a32
                Me.a33 = a33
                Me.isInverse = inv
            End Sub

            Public Sub Update(ByVal a11 As Double, ByVal a12 As Double, ByVal a13 As Double, _
            ByVal a21 As Double, ByVal a22 As Double, ByVal a23 As Double, _
            ByVal a31 As Double, ByVal a32 As Double, ByVal a33 As Double)
                Me.a11 = a11
                Me.a12 = a12
                Me.a13 = a13
                Me.a21 = a21
                Me.a22 = a22
                Me.a23 = a23
                Me.a31 = a31
                Me.a32 = a32
                Me.a33 = a33
            End Sub

            ''' <summary>
            ''' Divides by v = a31·x + a32·y + a33, which is 1 for affine matrices; a zero divisor
            ''' gives infinities, which Mapping.applyTo turns into black pixels. The point passed in
            ''' is changed and returned.
            ''' </summary>
            Public Overrides Function applyTo(ByVal pnt As Point2Ddbl) As Point2Ddbl
                Dim x As Double = pnt.getX()
                Dim y As Double = pnt.getY()
                Dim xs As Double
                Dim ys As Double
                Dim v As Double

                v = a31 * x + a32 * y + a33
                xs = (a11 * x + a12 * y + a13) / v
                ys = (a21 * x + a22 * y + a23) / v

                pnt.setLocation(xs, ys)

                Return pnt

            End Function

            Public Overrides Function getInverse() As Mapping
                ' A mapping that already takes output to source coordinates is used as it is.
                If isInverse Then Return Me
                ' The copy keeps the runtime type, so the inverse of a Translation is still a
                ' Translation object.
                Dim inv As LinearMapping = DirectCast(duplicate(), LinearMapping)
                ' d is the determinant, and each entry below is a cofactor over d (the adjugate).
                ' A singular matrix gives d = 0 and infinite or NaN entries. For a translation by
                ' 10 in x, d = 1 and inv.a13 = (0 − 10)/1 = −10.
                Dim d As Double = a11 * a22 * a33 + a12 * a23 * a31 + a13 * a21 * a32 _
                - a11 * a23 * a32 _
                - a12 * a21 * a33 _
                - a13 * a22 * a31

                inv.a11 = (a22 * a33 - a23 * a32) / d
                inv.a12 = (a13 * a32 - a12 * a33) / d
                inv.a13 = (a12 * a23 - a13 * a22) / d
                inv.a21 = (a23 * a31 - a21 * a33) / d
                inv.a22 = (a11 * a33 - a13 * a31) / d
                inv.a23 = (a13 * a21 - a11 * a23) / d
                inv.a31 = (a21 * a32 - a22 * a31) / d
                inv.a32 = (a12 * a31 - a11 * a32) / d
                inv.a33 = (a11 * a22 - a12 * a21) / d

                ' The copy is flagged as inverse, so a later getInverse on it returns it
                ' unchanged.
                inv.isInverse = Not isInverse

                Return inv
            End Function

            ''' <summary>
            ''' Returns B × this, which applies this mapping first and B second: concat on a scaling
            ''' by 2 with a translation by 10 as B sends x 3 to 16. The copy keeps this instance's
            ''' runtime type and isInverse flag.
            ''' </summary>
            Public Function concat(ByVal B As LinearMapping) As LinearMapping
                Dim reslt As LinearMapping = DirectCast(duplicate(), LinearMapping)

                reslt.a11 = B.a11 * a11 + B.a12 * a21 + B.a13 * a31
                reslt.a12 = B.a11 * a12 + B.a12 * a22 + B.a13 * a32
                reslt.a13 = B.a11 * a13 + B.a12 * a23 + B.a13 * a33

                reslt.a21 = B.a21 * a11 + B.a22 * a21 + B.a23 * a31
                reslt.a22 = B.a21 * a12 + B.a22 * a22 + B.a23 * a32
                reslt.a23 = B.a21 * a13 + B.a22 * a23 + B.a23 * a33

                reslt.a31 = B.a31 * a11 + B.a32 * a21 + B.a33 * a31
                reslt.a32 = B.a31 * a12 + B.a32 * a22 + B.a33 * a32
                reslt.a33 = B.a31 * a13 + B.a32 * a23 + B.a33 * a33

                Return reslt
            End Function

        End Class

        'affine mapping
        ' --------------------------------------------------------------
        Public Class AffineMapping
            Inherits LinearMapping
            ''' <summary>
            ''' Fixes the bottom row to (0, 0, 1), so applyTo needs no division.
            ''' </summary>
            Public Sub New(ByVal a11 As Double, ByVal a12 As Double, ByVal a13 As Double, _
            ByVal a21 As Double, ByVal a22 As Double, ByVal a23 As Double, ByVal inv As Boolean)
                MyBase.New(a11, a12, a13, a21, a22, a23, 0, 0, 1, inv)
            End Sub

            ''' <summary>
            ''' Solves for the affine map that takes A1, A2, A3 to B1, B2, B3 by Cramer's rule. t is
            ''' minus twice the signed area of the A triangle, so collinear A points give t = 0 and
            ''' infinite coefficients. For A = (0,0), (1,0), (0,1) and B = (2,3), (4,3), (2,5), t =
            ''' −1 and the result is x' = 2x + 2, y' = 2y + 3. The coefficients are also written
            ''' into this instance.
            ''' </summary>
            Public Function makeMapping(ByVal A1 As Point2Ddbl, ByVal A2 As Point2Ddbl, ByVal A3 As Point2Ddbl, ByVal B1 As Point2Ddbl, ByVal B2 As Point2Ddbl, ByVal B3 As Point2Ddbl) As AffineMapping
                Dim x1 As Double = A1.getX()
                Dim x2 As Double = A2.getX()
                Dim x3 As Double = A3.getX()
                Dim y1 As Double = A1.getY()
                Dim y2 As Double = A2.getY()
                Dim y3 As Double = A3.getY()

                Dim X1_ As Double = B1.getX()
                Dim X2_ As Double = B2.getX()
                Dim X3_ As Double = B3.getX()
                Dim Y1_ As Double = B1.getY()
                Dim Y2_ As Double = B2.getY()
                Dim Y3_ As Double = B3.getY()

                Dim t As Double = x1 * (y3 - y2) + x2 * (y1 - y3) + x3 * (y2 - y1)
                Dim a11 As Double = (y1 * (X2_ - X3_) + y2 * (X3_ - X1_) + y3 * (X1_ - X2_)) / t
                Dim a12 As Double = (x1 * (X3_ - X2_) + x2 * (X1_ - X3_) + x3 * (X2_ - X1_)) / t
                Dim a21 As Double = (y1 * (Y2_ - Y3_) + y2 * (Y3_ - Y1_) + y3 * (Y1_ - Y2_)) / t
                Dim a22 As Double = (x1 * (Y3_ - Y2_) + x2 * (Y1_ - Y3_) + x3 * (Y2_ - Y1_)) / t
                Dim a13 As Double = (x1 * (y3 * X2_ - y2 * X3_) + x2 * (y1 * X3_ - y3 * X1_) + x3 * (y2 * X1_ - y1 * X2_)) / t
                Dim a23 As Double = (x1 * (y3 * Y2_ - y2 * Y3_) + x2 * (y1 * Y3_ - y3 * Y1_) + x3 * (y2 * Y1_ - y1 * Y2_)) / t

                Me.Update(a11, a12, a13, a21, a22, a23, 0, 0, 0)
                ' The returned map is a forward one (isInverse False), so Mapping.applyTo inverts
                ' it; when warping an image, the A points lie in the source and the B points in
                ' the output.
                Return New AffineMapping(a11, a12, a13, a21, a22, a23, False)
            End Function

            ''' <summary>
            ''' Returns a new point and leaves the argument untouched, unlike LinearMapping.applyTo.
            ''' </summary>
            Public Overrides Function applyTo(ByVal pnt As Point2Ddbl) As Point2Ddbl
                Dim xs, ys As Double
                Dim x As Double = pnt.getX()
                Dim y As Double = pnt.getY()

                xs = a11 * x + a12 * y + a13
                ys = a21 * x + a22 * y + a23

                Dim pnt2 As New Point2Ddbl(0, 0)
                pnt2.setLocation(xs, ys)

                Return pnt2
            End Function

            ''' <summary>
            ''' Overloads with the same parameter list hides the base getInverse rather than
            ''' overriding it, so this runs only when called on a variable typed AffineMapping;
            ''' Mapping.applyTo reaches LinearMapping.getInverse instead. It inverts the 2x2 part
            ''' and adjusts the offset, so a scaling by (2, 4) gives b11 = 0.5 and b22 = 0.25.
            ''' </summary>
            Public Overloads Function getInverse() As AffineMapping
                Dim d As Double = a11 * a22 - a12 * a21
                Dim b11 As Double = a22 / d
                Dim b12 As Double = -a12 / d
                Dim b13 As Double = (a12 * a23 - a13 * a22) / d
                Dim b21 As Double = -a21 / d
                Dim b22 As Double = a11 / d
                Dim b23 As Double = (a13 * a21 - a11 * a23) / d

                Return New AffineMapping(b11, b12, b13, b21, b22, b23, True)
            End Function

        End Class


        ' ProjectiveMapping
        ' --------------------------------------------------------------
        Public Class ProjectiveMapping
            Inherits LinearMapping

            ''' <summary>
            ''' The divisor row is (a31, a32, 1).
            ''' </summary>
            Public Sub New(ByVal a11 As Double, ByVal a12 As Double, ByVal a13 As Double, ByVal a21 As Double, ByVal a22 As Double, _
            ByVal a23 As Double, ByVal a31 As Double, ByVal a32 As Double, ByVal inv As Boolean)
                MyBase.New(a11, a12, a13, a21, a22, a23, a31, a32, 1.0, inv)
            End Sub

            ''' <summary>
            ''' Builds the projective map that takes the unit square corners (0,0), (1,0), (1,1),
            ''' (0,1) to A1, A2, A3, A4. The a31 and a32 terms come from how far the quad departs
            ''' from a parallelogram: for the square (0,0), (2,0), (2,2), (0,2) both are 0, and the
            ''' map is a scaling by 2. A degenerate quad (d = 0) gives infinite coefficients. The
            ''' coefficients are also written into this instance.
            ''' </summary>
            Public Function makeMapping(ByVal A1 As Point2Ddbl, ByVal A2 As Point2Ddbl, ByVal A3 As Point2Ddbl, ByVal A4 As Point2Ddbl) As ProjectiveMapping
                Dim x1 As Double = A1.getX()
                Dim x2 As Double = A2.getX()
                Dim x3 As Double = A3.getX()
                Dim x4 As Double = A4.getX()
                Dim y1 As Double = A1.getY()
                Dim y2 As Double = A2.getY()
                Dim y3 As Double = A3.getY()
                Dim y4 As Double = A4.getY()

                Dim d As Double = (x2 - x3) * (y4 - y3) - (x4 - x3) * (y2 - y3)
                Dim a31 As Double = ((x1 - x2 + x3 - x4) * (y4 - y3) - (y1 - y2 + y3 - y4) * (x4 - x3)) / d
                Dim a32 As Double = ((y1 - y2 + y3 - y4) * (x2 - x3) - (x1 - x2 + x3 - x4) * (y2 - y3)) / d

                Dim a11 As Double = x2 - x1 + a31 * x2
                Dim a12 As Double = x4 - x1 + a32 * x4
                Dim a13 As Double = x1

                Dim a21 As Double = y2 - y1 + a31 * y2
                Dim a22 As Double = y4 - y1 + a32 * y4
                Dim a23 As Double = y1

                Update(a11, a12, a13, a21, a22, a23, a31, a32, 0)
                Return New ProjectiveMapping(a11, a12, a13, a21, a22, a23, a31, a32, False)
            End Function

            Public Function makeMapping(ByVal A1 As Point2Ddbl, ByVal A2 As Point2Ddbl, ByVal A3 As Point2Ddbl, ByVal A4 As Point2Ddbl, _
                                          ByVal B1 As Point2Ddbl, ByVal B2 As Point2Ddbl, ByVal B3 As Point2Ddbl, ByVal B4 As Point2Ddbl) As ProjectiveMapping
                ' A takes the unit square to the first quad and B to the second, so inverting A
                ' and then applying B takes quad A to quad B.
                Dim A As ProjectiveMapping = makeMapping(A1, A2, A3, A4)
                Dim B As ProjectiveMapping = makeMapping(B1, B2, B3, B4)
                ' A's flag is False, so getInverse really inverts it and flags the copy True.
                ' concat copies that flag, which is why it is reset to False below, making
                ' Mapping.applyTo invert the combined map once more.
                Dim T As LinearMapping = CType(A.getInverse(), LinearMapping)
                Dim result As LinearMapping = T.concat(B)
                result.isInverse = False
                Update(result.a11, result.a12, result.a13, result.a21, result.a22, result.a23, result.a31, result.a32, result.a33)
                ' result is a copy of T, which is itself a copy of A, so its runtime type is
                ' ProjectiveMapping and the cast holds.
                Return DirectCast(result, ProjectiveMapping)
            End Function
        End Class


        ' Bilinear Mapping
        ' --------------------------------------------------------------
        Public Class BilinearMapping
            Inherits Mapping

            ''' <summary>
            ''' Coefficients of x' = a1·x + a2·y + a3·x·y + a4 and y' = b1·x + b2·y + b3·x·y + b4.
            ''' </summary>
            Private a1 As Double
            Private a2 As Double
            Private a3 As Double
            Private a4 As Double
            Private b1 As Double
            Private b2 As Double
            Private b3 As Double
            Private b4 As Double

            Public Sub New(ByVal a1 As Double, ByVal a2 As Double, ByVal a3 As Double, ByVal a4 As Double, _
            ByVal b1 As Double, ByVal b2 As Double, ByVal b3 As Double, ByVal b4 As Double, ByVal inv As Boolean)
                Me.a1 = a1
                Me.a2 = a2
                Me.a3 = a3
                Me.a4 = a4
                Me.b1 = b1
                Me.b2 = b2
                Me.b3 = b3
                Me.b4 = b4
                Me.isInverse = inv
            End Sub

            ''' <summary>
            ''' Takes P1..P4 to Q1..Q4: row i of M holds x, y, x·y and 1 of Pi, so M·a gives the X
            ''' values and M·b the Y values of Q1..Q4. Like ProjectiveMapping.makeMapping, this also
            ''' writes the coefficients into this instance.
            ''' </summary>
            Public Function makeMapping(ByVal P1 As Point2Ddbl, ByVal P2 As Point2Ddbl, ByVal P3 As Point2Ddbl, ByVal P4 As Point2Ddbl, _
                                        ByVal Q1 As Point2Ddbl, ByVal Q2 As Point2Ddbl, ByVal Q3 As Point2Ddbl, ByVal Q4 As Point2Ddbl) As BilinearMapping
                Dim P() As Point2Ddbl = {P1, P2, P3, P4}
                Dim Q() As Point2Ddbl = {Q1, Q2, Q3, Q4}
                Dim M As Matrix(Of Double) = Matrix(Of Double).Build.Dense(4, 4)
                Dim X As Vector(Of Double) = Vector(Of Double).Build.Dense(4)
                Dim Y As Vector(Of Double) = Vector(Of Double).Build.Dense(4)
                Dim i As Integer

                For i = 0 To 3
                    M(i, 0) = P(i).getX() : M(i, 1) = P(i).getY() : M(i, 2) = P(i).getX() * P(i).getY() : M(i, 3) = 1
                    X(i) = Q(i).getX() : Y(i) = Q(i).getY()
                Next i

                ' The same matrix serves both solves, since only the right-hand sides differ: X
                ' gives the a coefficients and Y the b coefficients.
                Dim a As Vector(Of Double) = M.Solve(X)
                Dim b As Vector(Of Double) = M.Solve(Y)

                Me.a1 = a(0) : Me.a2 = a(1) : Me.a3 = a(2) : Me.a4 = a(3)
                Me.b1 = b(0) : Me.b2 = b(1) : Me.b3 = b(2) : Me.b4 = b(3)

                Return New BilinearMapping(a1, a2, a3, a4, b1, b2, b3, b4, False)
            End Function

            ''' <summary>
            ''' BilinearMapping has no getInverse of its own, so Mapping.applyTo uses these
            ''' coefficients directly from output to source. With a1 = b2 = 1 and the other x, y and
            ''' x·y terms 0, the map reduces to a shift by (a4, b4).
            ''' </summary>
            Public Overrides Function applyTo(ByVal pnt As Point2Ddbl) As Point2Ddbl
                Dim xs, ys As Double
                Dim x As Double = pnt.getX()
                Dim y As Double = pnt.getY()

                xs = a1 * x + a2 * y + a3 * x * y + a4
                ys = b1 * x + b2 * y + b3 * x * y + b4

                pnt.setLocation(xs, ys)
                Return pnt
            End Function

        End Class


        'Twirl Mapping
        'rotation with a variable center angle
        ' --------------------------------------------------------------
        Public Class TwirlMapping
            Inherits Mapping

            ''' <summary>
            ''' Centre, twist angle in radians, and radius of the affected disc.
            ''' </summary>
            Private xc, yc, angle, rad As Double

            Public Sub New(ByVal xc As Double, ByVal yc As Double, ByVal angle As Double, ByVal rad As Double, ByVal inv As Boolean)
                Me.xc = xc
                Me.yc = yc
                Me.angle = angle
                Me.rad = rad
                Me.isInverse = inv
            End Sub

            ''' <summary>
            ''' Returns a new mapping flagged as inverse and leaves this one unchanged;
            ''' Mapping.applyTo then uses it as it stands.
            ''' </summary>
            Public Function makeInverseMapping(ByVal xc As Double, ByVal yc As Double, ByVal angle As Double, ByVal rad As Double) As TwirlMapping
                Return New TwirlMapping(xc, yc, angle, rad, True)
            End Function

            Public Overrides Function applyTo(ByVal pnt As Point2Ddbl) As Point2Ddbl
                ' The local rad is the point's distance from the centre and shadows the field,
                ' which is read as Me.rad.
                Dim rad, dx, dy As Double

                Dim x As Double = pnt.getX()
                Dim y As Double = pnt.getY()

                dx = x - xc
                dy = y - yc
                rad = Math.Sqrt(dx * dx + dy * dy)

                ' Inside the disc, the point turns about the centre by angle·(Me.rad − r)/Me.rad:
                ' the full angle at the centre and nothing at the rim. With a radius of 100 and an
                ' angle of π/2, a point 50 away turns by π/4. Points at or beyond the rim come
                ' back unchanged.
                If (rad < Me.rad) Then
                    Dim alpha As Double = Math.Atan2(dy, dx) + angle * (Me.rad - rad) / Me.rad
                    Dim xs As Double = xc + rad * Math.Cos(alpha)
                    Dim ys As Double = yc + rad * Math.Sin(alpha)
                    pnt.setLocation(xs, ys)
                End If

                Return pnt
            End Function

        End Class

        'Ripple Mapping
        ' --------------------------------------------------------------
        Public Class RippleMapping
            Inherits Mapping

            ''' <summary>
            ''' The wavelengths are stored divided by 2π, so that Sin(y / xWavel) completes one
            ''' cycle every xWavel pixels.
            ''' </summary>
            Private xWavel, yWavel, xAmpl, yAmpl As Double

            Public Sub New(ByVal xWavel As Double, ByVal xAmpl As Double, ByVal yWavel As Double, ByVal yAmpl As Double, ByVal inv As Boolean)
                Me.xWavel = xWavel / (2.0 * Math.PI)
                Me.yWavel = yWavel / (2.0 * Math.PI)
                Me.xAmpl = xAmpl
                Me.yAmpl = yAmpl
                Me.isInverse = inv
            End Sub

            Public Function makeInverseMapping(ByVal xWavel As Double, ByVal xAmpl As Double, ByVal yWavel As Double, ByVal yAmpl As Double) As RippleMapping
                Return New RippleMapping(xWavel, xAmpl, yWavel, yAmpl, True)
            End Function

            Public Overrides Function applyTo(ByVal pnt As Point2Ddbl) As Point2Ddbl
                Dim xs, ys As Double
                Dim x As Double = pnt.getX()
                Dim y As Double = pnt.getY()

                ' x is displaced by a sine of y, and y by a sine of x. With an x wavelength of 40
                ' and an amplitude of 5, a pixel at y = 10 samples 5 pixels to the right, since
                ' Sin(π/2) = 1.
                xs = x + xAmpl * Math.Sin(y / xWavel)
                ys = y + yAmpl * Math.Sin(x / yWavel)

                pnt.setLocation(xs, ys)
                Return pnt
            End Function

        End Class

        ' Sphere Mapping
        ' --------------------------------------------------------------
        Public Class SphereMapping
            Inherits Mapping

            ''' <summary>
            ''' Centre and radius of the lens, plus refIdx, the ratio that sets how strongly rays
            ''' bend.
            ''' </summary>
            Private xc, yc, rad, refIdx As Double

            Public Sub New(ByVal xc As Double, ByVal yc As Double, ByVal rad As Double, ByVal refIdx As Double, ByVal inv As Boolean)
                Me.xc = xc
                Me.yc = yc
                Me.rad = rad
                Me.refIdx = refIdx
                Me.isInverse = inv
            End Sub

            Public Function makeInverseMapping(ByVal xc As Double, ByVal yc As Double, ByVal rad As Double, ByVal refIdx As Double) As SphereMapping
                Return New SphereMapping(xc, yc, rad, refIdx, True)
            End Function

            ''' <summary>
            ''' Treats the disc as a hemisphere of height z = √(rad² − r²) and bends each axis
            ''' separately: the surface angle along an axis is scaled by 1 − 1/refIdx, and the
            ''' sample moves by z times the tangent of the result. With rad 100 and refIdx 2, a
            ''' point 60 right of the centre has z 80, alpha1 = asin(0.6) = 0.644 and alpha2 =
            ''' 0.322, so it samples about 26.7 pixels to the left. refIdx 1 leaves every point
            ''' unchanged, and points outside the disc and the centre itself come back as they are.
            ''' </summary>
            Public Overrides Function applyTo(ByVal pnt As Point2Ddbl) As Point2Ddbl
                Dim xb As Double = (pnt.getX() - xc)
                Dim xb2 As Double = xb * xb
                Dim yb As Double = (pnt.getY() - yc)
                Dim yb2 As Double = yb * yb
                Dim rad2 As Double = rad * rad
                Dim dist As Double = xb * xb + yb * yb

                If dist > 0 And dist < rad2 Then
                    Dim d As Double = rad2 - dist
                    Dim z As Double = Math.Sqrt(d)
                    Dim alpha1 As Double = Math.Asin(xb / Math.Sqrt(xb2 + d))
                    Dim alpha2 As Double = alpha1 - alpha1 * (1 / refIdx)
                    Dim xs As Double = pnt.getX() - z * Math.Tan(alpha2)
                    Dim beta1 As Double = Math.Asin(yb / Math.Sqrt(yb2 + d))
                    Dim beta2 As Double = beta1 - beta1 * (1 / refIdx)
                    Dim ys As Double = pnt.getY() - z * Math.Tan(beta2)
                    pnt.setLocation(xs, ys)
                End If

                Return pnt
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Mutable point of two Doubles. Several mappings change it in place through setLocation, so a
    ''' caller that needs the original coordinates copies them before mapping.
    ''' </summary>
    Public Class Point2Ddbl
        Private x, y As Double
        Sub New(ByVal x As Double, ByVal y As Double)
            Me.x = x
            Me.y = y
        End Sub

        Public Sub setLocation(ByVal x As Double, ByVal y As Double)
            Me.x = x
            Me.y = y
        End Sub

        Public Function getX() As Double
            Return x
        End Function

        Public Function getY() As Double
            Return y
        End Function
    End Class


End Module
