' Main window of an image-processing program. It loads and saves image files, shows the working
' image in a scrollable picture box, and applies point operations, linear and rank filters,
' morphology and geometric mappings through the RPS helper classes. Most operation handlers follow
' one path: check that an image is loaded through the box's Tag, get parameters from an InputBox
' loop or the shared FormParameter dialog, clone the current image into pubimg for a one-step
' undo, set pubCalcType, show progress with displayState, call the helper and put its image into
' the box. The mappings defined by picked points run in two phases: the first menu click arms
' picking, MouseUp collects alternating source and target clicks, and MouseUp calls the same
' handler again once enough pairs exist. State between handlers travels through pub-prefixed
' shared variables, the Tag of PictureBoxImage and two Graphics objects created once on Load.
Imports System.Drawing.Imaging

''' <summary>
''' PictureBoxImage holds the working image and also takes the clicks for point picking.
''' PictureBoxResult is only a drawing surface for histograms, statistics and image info. Handlers
''' hand data to each other through the shared pub-prefixed variables, the Tag of PictureBoxImage
''' and the reused pubWinPar dialog.
''' </summary>
Public Class FormRasterPS

    ''' <summary>
    ''' Runs once before the form is first shown. It sets up what the menu handlers rely on: scroll
    ''' bars inside the image box, the colour-space list, the two drawing surfaces, the picking flag
    ''' and the parameter dialog.
    ''' </summary>
    Private Sub FormRasterPS_Load(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles MyBase.Load

        ' enumLang.Deutsch selects German dialog texts in Open and Save; any other value gives
        ' English.
        pubLanguage = enumLang.English

        ' Docking together with Parent = PictureBoxImage puts the bars inside the image box along
        ' its bottom and right edges, so they cover part of the image area. Paint and
        ' setImageScrollBars subtract the bar sizes for that reason.
        HScrollBar1.Dock = DockStyle.Bottom
        VScrollBar1.Dock = DockStyle.Right
        HScrollBar1.Parent = PictureBoxImage
        VScrollBar1.Parent = PictureBoxImage

        ' The bars stay hidden until setImageScrollBars finds an image wider or taller than the
        ' box.
        HScrollBar1.Visible = False
        VScrollBar1.Visible = False

        ' The order of these four entries is the index that the Histogram and Statistics handlers
        ' branch on: 0 RGB, 1 CMY, 2 HSV, 3 HLS. Adding or reordering entries means changing both
        ' handlers.
        ComboBoxColorSpace.Items.Add("RGB")
        ComboBoxColorSpace.Items.Add("CMY")
        ComboBoxColorSpace.Items.Add("HSV")
        ComboBoxColorSpace.Items.Add("HLS")
        ' Selecting index 0 here keeps SelectedIndex from being -1 when the first histogram or
        ' statistics view is asked for.
        ComboBoxColorSpace.SelectedIndex = 0

        ' CreateGraphics gives surfaces that draw straight onto the controls. What they draw is
        ' not kept by the control and is painted over at its next repaint. objgr_image is used
        ' only for the pick marks, and objgr_result for all histogram, statistics and info plots.
        objgr_image = PictureBoxImage.CreateGraphics
        objgr_result = PictureBoxResult.CreateGraphics

        ' False means that the first click on Affine All, Projective or Bilinear starts point
        ' picking instead of mapping.
        pubpick_done = False
        ' One dialog instance serves every geometric handler. Each handler rewrites the labels,
        ' default texts, visibility, parCount and parLim before showing it, because the settings
        ' from the previous use stay in place.
        pubWinPar = New FormParameter

    End Sub

    ''' <summary>
    ''' Resets to the no-image state. The 1×1 bitmap keeps Image non-null so that setImageScrollBars
    ''' can read its size. Tag "" makes every operation handler and the Paint handler treat the box
    ''' as empty.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) _
                                           Handles NewToolStripMenuItem.Click

        Dim bmp_dummy As Bitmap

        bmp_dummy = New Bitmap(1, 1)
        PictureBoxImage.Image = bmp_dummy
        PictureBoxImage.Tag = ""

        ' Silver is also the background every histogram and statistics plot starts from, so the
        ' result box looks freshly cleared.
        objgr_result.Clear(Color.Silver)

        LabelState.Text = "State"
        LabelState.BackColor = Color.LightGoldenrodYellow

        ' With a 1×1 image both bars end up hidden and both Maximum values become 0.
        Call setImageScrollBars()

    End Sub

    ''' <summary>
    ''' Loads a file chosen in the dialog, converts indexed pixel formats, makes the bitmap the
    ''' working image and plots its info in the result box. pubimg is not touched, so a Step Back
    ''' after a load shows whatever the last operation saved, possibly from an earlier file.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                            Handles OpenToolStripMenuItem.Click

        Dim res As Integer
        Dim filename As String
        Dim objImageIndexed As RPSindexedImg = New RPSindexedImg
        Dim objHisto As RPShistogram = New RPShistogram
        Dim bmp As Bitmap

        ' The dialog opens in the program's start-up folder with an empty name each time, not in
        ' the folder of the previous file.
        filename = ""

        OpenFileDialog1.InitialDirectory = Application.StartupPath

        If pubLanguage = enumLang.Deutsch Then

            OpenFileDialog1.Filter = "Bilder (*.bmp;*.gif;*.jpg;*.png;*.tif;*.wmf)|" & _
                                     "*.bmp;*.gif;*.jpg;*.png;*.tif;*.wmf;|" & _
                                     " Windows Bitmap (*.bmp)|*.bmp|" & _
                                     " GIF (*.gif)|*.gif|" & _
                                     " JPEG (*.jpg)|*.jpg|" & _
                                     " Portable Network Graphics (*.png)|*.png|" & _
                                     " TIFF (*.tif)|*.tif|" & _
                                     " Windows Meta File (*.wmf)|*.wmf"

            OpenFileDialog1.Title = "Bild-Datei laden"

        Else

            OpenFileDialog1.Filter = "Images (*.bmp;*.gif;*.jpg;*.png;*.tif;*.wmf)|" & _
                                     "*.bmp;*.gif;*.jpg;*.png;*.tif;*.wmf;|" & _
                                     " Windows Bitmap (*.bmp)|*.bmp|" & _
                                     " GIF (*.gif)|*.gif|" & _
                                     " JPEG (*.jpg)|*.jpg|" & _
                                     " Portable Network Graphics (*.png)|*.png|" & _
                                     " TIFF (*.tif)|*.tif|" & _
                                     " Windows Meta File (*.wmf)|*.wmf"

            OpenFileDialog1.Title = "Load Image File"

        End If

        OpenFileDialog1.FileName = filename

        res = OpenFileDialog1.ShowDialog()

        filename = OpenFileDialog1.FileName

        ' Cancelling the dialog leaves the current image, the Tag and the result box unchanged.
        If res = Windows.Forms.DialogResult.Cancel Then Exit Sub

        '... convert RGB image from paletted/indexed
        ' Read from a copy in memory, so the file is not held open and can be saved over.
        bmp = New Bitmap(New IO.MemoryStream(IO.File.ReadAllBytes(filename)))

        ' The test goes by the name of the PixelFormat value. Format1bppIndexed, Format4bppIndexed
        ' and Format8bppIndexed end in "Indexed", so paletted files such as most GIFs go through
        ' convertFromIndexed, while 24- and 32-bit formats pass straight through.
        If bmp.PixelFormat.ToString.EndsWith("Indexed") Then

            ' displayState(0, ...) turns the label yellow, and DoEvents lets that repaint happen
            ' before the conversion occupies the UI thread. Every long operation in this form uses
            ' the same pair before its helper call.
            displayState(0, "Convert from Paletted/Indexed Image")

            Application.DoEvents()

            ' The converted bitmap replaces bmp, so the box and every later operation see only the
            ' non-indexed version.
            bmp = objImageIndexed.convertFromIndexed(bmp)

            displayState(1, "Convert from Paletted/Indexed Image")

        End If

        PictureBoxImage.Image = bmp
        ' "used" is the marker that every operation handler and Paint test against "". This is the
        ' only place it is set, so only a successful load enables the operations.
        PictureBoxImage.Tag = "used"

        ' Bars are sized for the new image before DoEvents lets the box repaint with it, so the
        ' first paint already uses the right visible area.
        Call setImageScrollBars()

        Application.DoEvents()

        ' The result box is not cleared here, so the info is drawn over whatever plot was there
        ' before.
        objHisto.plotImageInfo(objgr_result, bmp)

    End Sub

    ''' <summary>
    ''' Writes the image currently in the box. The format comes from the extension of the chosen
    ''' file name, and the dialog's selected filter entry is not read.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                            Handles SaveToolStripMenuItem.Click

        Dim res As Integer
        Dim filename As String
        Dim imgFormat As ImageFormat
        Dim SaveImage As Bitmap

        filename = ""

        SaveFileDialog1.InitialDirectory = Application.StartupPath

        If pubLanguage = enumLang.Deutsch Then

            SaveFileDialog1.Filter = "Windows Bitmap (*.bmp)|*.bmp|" & _
                                     " GIF (*.gif)|*.gif|" & _
                                     " JPEG (*.jpg)|*.jpg|" & _
                                     " Portable Network Graphics (*.png)|*.png|" & _
                                     " TIFF (*.tif)|*.tif|" & _
                                     " Windows Meta File (*.wmf)|*.wmf"

            SaveFileDialog1.Title = "Bild-Datei speichern"

        Else

            SaveFileDialog1.Filter = "Windows Bitmap (*.bmp)|*.bmp|" & _
                                     " GIF (*.gif)|*.gif|" & _
                                     " JPEG (*.jpg)|*.jpg|" & _
                                     " Portable Network Graphics (*.png)|*.png|" & _
                                     " TIFF (*.tif)|*.tif|" & _
                                     " Windows Meta File (*.wmf)|*.wmf"

            SaveFileDialog1.Title = "Save Image File"

        End If

        SaveFileDialog1.FileName = filename

        res = SaveFileDialog1.ShowDialog()

        filename = SaveFileDialog1.FileName

        If res = Windows.Forms.DialogResult.Cancel Then Exit Sub

        ' For "scan.TIF" the lowered extension ".tif" picks Tiff. "photo.jpeg" matches none of the
        ' six and is written as Bmp whatever its name says.
        imgFormat = ImageFormat.Bmp
        ' The extension is compared in lower case, so ".PNG" matches too. Anything else keeps the
        ' Bmp default set above.
        If filename.Substring(filename.LastIndexOf(".")).ToLower.CompareTo(".bmp") = 0 Then
            imgFormat = ImageFormat.Bmp
        ElseIf filename.Substring(filename.LastIndexOf(".")).ToLower.CompareTo(".gif") = 0 Then
            imgFormat = ImageFormat.Gif
        ElseIf filename.Substring(filename.LastIndexOf(".")).ToLower.CompareTo(".jpg") = 0 Then
            imgFormat = ImageFormat.Jpeg
        ElseIf filename.Substring(filename.LastIndexOf(".")).ToLower.CompareTo(".png") = 0 Then
            imgFormat = ImageFormat.Png
        ElseIf filename.Substring(filename.LastIndexOf(".")).ToLower.CompareTo(".tif") = 0 Then
            imgFormat = ImageFormat.Tiff
        ElseIf filename.Substring(filename.LastIndexOf(".")).ToLower.CompareTo(".wmf") = 0 Then
            imgFormat = ImageFormat.Wmf
        End If

        ' There is no Tag check here, so after New the 1×1 placeholder is what gets written.
        SaveImage = PictureBoxImage.Image
        SaveImage.Save(filename, imgFormat)

    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) _
                                            Handles ExitToolStripMenuItem.Click

        Close()

    End Sub

    ''' <summary>
    ''' Bins the working image in the colour space chosen in the combo box, plots its three channels
    ''' into the result box and then overlays the image info. The plotting calls receive no image,
    ''' so they work from what binnedHistogram left in the same objHisto instance. That is why they
    ''' are skipped when binning returns False.
    ''' </summary>
    Private Sub HistogramToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles HistogramToolStripMenuItem.Click

        Dim colorSpace As Integer
        Dim objHisto As RPShistogram = New RPShistogram
        Dim bmp_input As Bitmap
        Dim ans As Boolean
        Dim height As Integer

        ' Tag "" means no image is loaded, and so does a Tag still Nothing, which VB compares as
        ' equal to "". In that case the handler does nothing.
        If PictureBoxImage.Tag = "" Then Exit Sub

        colorSpace = ComboBoxColorSpace.SelectedIndex

        '----- Parameter einstellen
        bmp_input = PictureBoxImage.Image

        ' Clearing to Silver first removes the previous plot, because objgr_result keeps nothing
        ' between calls.
        objgr_result.Clear(Color.Silver)

        ' The plots get the result box's current height in pixels.
        height = PictureBoxResult.Height

        ' When binnedHistogram returns False no channel is drawn, but plotImageInfo still runs. A
        ' SelectedIndex outside 0 to 3 matches no branch and leaves only the info.
        If colorSpace = 0 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.RGB)
            ' In every colour space the third argument numbers the channels 1, 2 and 3 in the
            ' order listed, whatever their names.
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.Red, 1, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.Green, 2, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.Blue, 3, height)
        ElseIf colorSpace = 1 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.CMY)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.Cyan, 1, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.Magenta, 2, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.Yellow, 3, height)
        ElseIf colorSpace = 2 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.HSV)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.HSV_Hue, 1, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.HSV_Saturation, 2, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.HSV_Value, 3, height)
        ElseIf colorSpace = 3 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.HLS)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.HLS_Hue, 1, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.HLS_Luminance, 2, height)
            If ans = True Then objHisto.plotHistogram(objgr_result, enumChannel.HLS_Saturation, 3, height)
        End If

        objHisto.plotImageInfo(objgr_result, bmp_input)

    End Sub

    ''' <summary>
    ''' Same flow as the histogram view, with plotStatistics in place of plotHistogram. Binning, the
    ''' ans guard and the final info overlay are identical.
    ''' </summary>
    Private Sub StatisticsToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                  ByVal e As System.EventArgs) _
                                                  Handles StatisticsToolStripMenuItem.Click

        Dim colorSpace As Integer
        Dim objHisto As RPShistogram = New RPShistogram
        Dim bmp_input As Bitmap
        Dim ans As Boolean
        Dim height As Integer

        If PictureBoxImage.Tag = "" Then Exit Sub

        colorSpace = ComboBoxColorSpace.SelectedIndex

        '----- Parameter einstellen
        bmp_input = PictureBoxImage.Image

        objgr_result.Clear(Color.Silver)

        height = PictureBoxResult.Height

        ' The branch index follows the combo box order set in Load, exactly as in the histogram
        ' handler.
        If colorSpace = 0 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.RGB)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.Red, 1, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.Green, 2, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.Blue, 3, height)
        ElseIf colorSpace = 1 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.CMY)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.Cyan, 1, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.Magenta, 2, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.Yellow, 3, height)
        ElseIf colorSpace = 2 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.HSV)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.HSV_Hue, 1, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.HSV_Saturation, 2, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.HSV_Value, 3, height)
        ElseIf colorSpace = 3 Then
            ans = objHisto.binnedHistogram(bmp_input, enumChannel.HLS)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.HLS_Hue, 1, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.HLS_Luminance, 2, height)
            If ans = True Then objHisto.plotStatistics(objgr_result, enumChannel.HLS_Saturation, 3, height)
        End If

        ' As in the histogram view, the image info is drawn last, on top of the statistics.
        objHisto.plotImageInfo(objgr_result, bmp_input)

    End Sub

    ''' <summary>
    ''' Asks for one of three colour weightings and replaces the working image with a grayscale
    ''' version. The previous image stays in pubimg for Step Back.
    ''' </summary>
    Private Sub ToGrayscaleToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs) _
                                                   Handles ToGrayscaleToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim colorType As Integer
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        ' Starting at 0, outside 1 to 3, makes the loop body run at least once, so the prompt
        ' always appears.
        colorType = 0

        ' Text that Val would read only in part, such as "abc" or "0,5", is asked for again too.
        Do While (colorType < 1) Or (colorType > 3) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Type in Color Weighting Type:" & _
                               vbCrLf & "(1) Equal" & _
                               vbCrLf & "(2) Television" & _
                               vbCrLf & "(3) ITU-BT.709", _
                               "Grayscale Image", "1")

            ' Val reads the leading number and CInt rounds it: "2.7" gives 3 and "2.5" gives 2
            ' under banker's rounding. Cancel or an empty box gives "", Val turns that into 0 and
            ' the prompt returns, so this loop ends only with a choice of 1 to 3.
            colorType = CInt(Val(message))
        Loop

        '----- Original sichern
        If PictureBoxImage.Tag = "" Then Exit Sub

        bmp_input = PictureBoxImage.Image
        ' Clone gives pubimg its own bitmap, separate from the one the helper receives, so the
        ' undo copy is not affected by the operation. Every operation handler saves its undo copy
        ' this way.
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Grayscale Image")

        Application.DoEvents()

        ' The weighting number goes in exactly as typed, 1 to 3. The returned RPSimgResult carries
        ' ans for success and img for the new image.
        imgResult = pointTrafo.grayscaleImage(bmp_input, colorType)

        If imgResult.ans = True Then
            displayState(1, "Grayscale Image")
        Else
            displayState(-1, "Grayscale Image")
        End If

        ' img is put into the box whatever ans is. Only the label colour tells the user that the
        ' operation failed, and in every handler that ends this way the image in pubimg stays
        ' available through Step Back.
        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Needs no parameter, so it goes straight from the Tag check to the undo copy and the
    ''' conversion.
    ''' </summary>
    Private Sub ToBinaryToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                ByVal e As System.EventArgs) _
                                                Handles ToBinaryToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Binary Image")

        Application.DoEvents()

        imgResult = pointTrafo.binaryImage(bmp_input)

        If imgResult.ans = True Then
            displayState(1, "Binary Image")
        Else
            displayState(-1, "Binary Image")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Puts the copy saved by the last operation back into the box. Only one level is kept: this
    ''' handler does not change pubimg, so a second Step Back shows the same copy again, and each
    ''' new operation overwrites it.
    ''' </summary>
    Private Sub StepBackToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                ByVal e As System.EventArgs) _
                                                Handles StepBackToolStripMenuItem.Click

        If PictureBoxImage.Tag = "" Then Exit Sub

        ' All three calculation types restore pubimg the same way. pubCalcType pointOps is set by
        ' point operations and conversions, filtering by filters and geoTrafos by geometric mappings.
        If pubCalcType = enumCalcType.pointOps Then
            ' The box gets the pubimg object itself, not a copy. The next operation clones from it
            ' before working.
            PictureBoxImage.Image = pubimg
        ElseIf pubCalcType = enumCalcType.filtering Then
            PictureBoxImage.Image = pubimg
        ElseIf pubCalcType = enumCalcType.geoTrafos Then
            PictureBoxImage.Image = pubimg
        End If

    End Sub

    ''' <summary>
    ''' Parameterless point operation following the shared flow: Tag check, undo copy, yellow label,
    ''' helper call, result label and image.
    ''' </summary>
    Private Sub InvertImgToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles InvertImgToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.pointOps

        displayState(0, "Invert Image")

        Application.DoEvents()

        imgResult = pointTrafo.invertImage(bmp_input)

        If imgResult.ans = True Then
            displayState(1, "Invert Image")
        Else
            displayState(-1, "Invert Image")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Asks for a signed brightness change and passes direction and amount separately to
    ''' changeBrightness.
    ''' </summary>
    Private Sub ChangeBrightToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                    ByVal e As System.EventArgs) _
                                                    Handles ChangeBrightToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim changeVal As Integer
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        ' 256 lies just outside the accepted -255 to 255, which forces the first prompt.
        changeVal = 256

        ' Unlike most prompts here, Cancel or an empty box ends this loop. Val("") is 0, which is
        ' in range, and the empty text skips the number test, so the operation runs with a change
        ' of 0.
        Do While (changeVal < -255) Or (changeVal > 255) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Type in Change Value (-255 ... 0 ... +255):", "Change Brightness", "32")

            changeVal = CInt(Val(message))
        Loop

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Change Brightness")

        Application.DoEvents()

        ' The value is split into direction and magnitude: -40 becomes sign -1 and amount 40, +32
        ' becomes 1 and 32, and 0 gives sign 0 and amount 0.
        imgResult = pointTrafo.changeBrightness(bmp_input, Math.Sign(changeVal), Math.Abs(changeVal))

        If imgResult.ans = True Then
            displayState(1, "Change Brightness")
        Else
            displayState(-1, "Change Brightness")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Parameterless point operation. Only the helper call and the label text differ from Invert.
    ''' </summary>
    Private Sub AutoContrastToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                    ByVal e As System.EventArgs) _
                                                    Handles AutoContrastToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Auto Contrast")

        Application.DoEvents()

        imgResult = pointTrafo.autoContrast(bmp_input)

        If imgResult.ans = True Then
            displayState(1, "Auto Contrast")
        Else
            displayState(-1, "Auto Contrast")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Parameterless point operation with the same undo and state handling as Auto Contrast.
    ''' </summary>
    Private Sub HistoEqualToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                  ByVal e As System.EventArgs) _
                                                  Handles HistoEqualToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Histogram Equalization")

        Application.DoEvents()

        imgResult = pointTrafo.histoEqualization(bmp_input)

        If imgResult.ans = True Then
            displayState(1, "Histogram Equalization")
        Else
            displayState(-1, "Histogram Equalization")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Asks for a gamma value between 0.25 and 4.0 and passes it to gammaCorrection unchanged.
    ''' </summary>
    Private Sub GammaCorrToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles GammaCorrToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim gammaVal As Double
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        ' 0.0 is below the 0.25 minimum, which forces the first prompt. For the same reason Cancel
        ' or an empty box, which Val reads as 0, brings the prompt back.
        gammaVal = 0.0

        Do While (gammaVal < 0.25) Or (gammaVal > 4.0) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Type in Gamma Value (0.25 ... 1.0 ... 4.0):", "Gamma Correction", "0.45")

            ' Val parses a period as the decimal point: "0.45" and "2.2" pass, while "5" is above
            ' 4.0 and is asked for again.
            gammaVal = Val(message)
        Loop

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Gamma Correction")

        Application.DoEvents()

        imgResult = pointTrafo.gammaCorrection(bmp_input, gammaVal)

        If imgResult.ans = True Then
            displayState(1, "Gamma Correction")
        Else
            displayState(-1, "Gamma Correction")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Asks for a number of quantization steps and passes it to imageQuantization.
    ''' </summary>
    Private Sub QuantizationToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                    ByVal e As System.EventArgs) _
                                                    Handles QuantizationToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim quantType As Integer
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        quantType = 0

        ' Only the range 1 to 256 is checked, so a value such as 100 passes here as it is, even
        ' though the prompt lists powers of two. Cancel gives 0 and asks again.
        Do While (quantType < 1) Or (quantType > 256) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Type in Number of Steps (256|128|64|32|16|8|4|2|1):", "Image Quantization", "8")

            quantType = CInt(Val(message))
        Loop

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Image Quantization")

        Application.DoEvents()

        imgResult = pointTrafo.imageQuantization(bmp_input, quantType)

        If imgResult.ans = True Then
            displayState(1, "Image Quantization")
        Else
            displayState(-1, "Image Quantization")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Asks for a desaturation factor between 0 and 1 and passes it to imageDesaturation.
    ''' </summary>
    Private Sub DesaturationToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                    ByVal e As System.EventArgs) _
                                                    Handles DesaturationToolStripMenuItem.Click

        Dim pointTrafo As RPSpointOps = New RPSpointOps
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim desaturVal As Double
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        ' -1.0 forces the first prompt. As with brightness, Cancel gives 0.0, which is in range,
        ' so the operation then runs with factor 0.
        desaturVal = -1.0

        Do While (desaturVal < 0.0) Or (desaturVal > 1.0) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Type in Desaturation Factor (0.0 ... 0.5 ... 1.0):", "Image Desaturation", "0.5")

            desaturVal = Val(message)
        Loop

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.pointOps

        displayState(0, "Image Desaturation")

        Application.DoEvents()

        imgResult = pointTrafo.imageDesaturation(bmp_input, desaturVal)

        If imgResult.ans = True Then
            displayState(1, "Image Desaturation")
        Else
            displayState(-1, "Image Desaturation")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Filters without parameters share the pattern of the point operations, but set pubCalcType to
    ''' filtering.
    ''' </summary>
    Private Sub BoxFilterToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles BoxFilterToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Box Filter")

        Application.DoEvents()

        imgResult = filtering.boxFilter(bmp_input)

        If imgResult.ans = True Then
            displayState(1, "Box Filter")
        Else
            displayState(-1, "Box Filter")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Parameterless weighted filter. Only the enumWeightFilter value distinguishes it from the
    ''' Gauss and Laplace items.
    ''' </summary>
    Private Sub WeightedBoxToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs) _
                                                   Handles WeightedBoxToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Weighted Box Filter")

        Application.DoEvents()

        ' weightedFilter serves several menu items, and the second argument picks which one.
        imgResult = filtering.weightedFilter(bmp_input, enumWeightFilter.RoundFilter)

        If imgResult.ans = True Then
            displayState(1, "Weighted Box Filter")
        Else
            displayState(-1, "Weighted Box Filter")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Same call as the weighted box filter, with the 3×3 Gauss kernel.
    ''' </summary>
    Private Sub GaussFilterToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs) _
                                                   Handles GaussFilterToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Gauss Filter")

        Application.DoEvents()

        ' 3×3 here; Unsharp Masking uses the 5×5 variant of the same call.
        imgResult = filtering.weightedFilter(bmp_input, enumWeightFilter.GaussFilter_3x3)

        If imgResult.ans = True Then
            displayState(1, "Gauss Filter")
        Else
            displayState(-1, "Gauss Filter")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Sharpens in two passes: first a 3×3 Laplace filter of the working image, then
    ''' edgeSharpening, which gets an unfiltered copy, that Laplace result and the factor.
    ''' </summary>
    Private Sub EdgeSharpToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) _
                                                     Handles EdgeSharpToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim bmp_filtered As Bitmap
        Dim shapenVal As Double
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        ' 0.0 forces the first prompt. Cancel gives 0, which is below 0.25, so the prompt repeats
        ' until a factor from 0.25 to 4.0 is entered.
        shapenVal = 0.0

        Do While (shapenVal < 0.25) Or (shapenVal > 4.0) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Type in Sharpening Factor (0.25 ... 1.0 ... 4.0):", "Edge Sharpening", "1.0")

            shapenVal = Val(message)
        Loop

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        ' bmp_filtered is a second clone, passed to edgeSharpening as the unfiltered image beside
        ' the Laplace output. Nothing in this handler filters it, whatever its name suggests.
        bmp_filtered = bmp_input.Clone
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Edge Sharpening")

        Application.DoEvents()

        ' The Laplace result is only an intermediate. imgResult is overwritten by the next call,
        ' and the state label reflects only edgeSharpening's ans.
        imgResult = filtering.weightedFilter(bmp_input, enumWeightFilter.LaplaceFilter_3x3)

        imgResult = filtering.edgeSharpening(bmp_filtered, imgResult.img, shapenVal)

        If imgResult.ans = True Then
            displayState(1, "Edge Sharpening")
        Else
            displayState(-1, "Edge Sharpening")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Same two-pass shape as Edge Sharpening, with a 5×5 Gauss blur as the first pass and
    ''' unsharpMasking as the second. The default factor is 2.0 instead of 1.0, and the range is the
    ''' same 0.25 to 4.0.
    ''' </summary>
    Private Sub UnsharpMaskToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs) _
                                                   Handles UnsharpMaskToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim bmp_filtered As Bitmap
        Dim maskingVal As Double
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        maskingVal = 0.0

        Do While (maskingVal < 0.25) Or (maskingVal > 4.0) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Type in Sharpening Factor (0.25 ... 1.0 ... 4.0):", "Unsharp Masking", "2.0")

            maskingVal = Val(message)
        Loop

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        bmp_filtered = bmp_input.Clone
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Unsharp Masking")

        Application.DoEvents()

        ' Only the blurred image reaches unsharpMasking from this call, and its ans is overwritten
        ' by the next one.
        imgResult = filtering.weightedFilter(bmp_input, enumWeightFilter.GaussFilter_5x5)

        imgResult = filtering.unsharpMasking(bmp_filtered, imgResult.img, maskingVal)

        If imgResult.ans = True Then
            displayState(1, "Unsharp Masking")
        Else
            displayState(-1, "Unsharp Masking")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' The three rank filters differ only in the enumNonLinFilter value passed to
    ''' minmaxMedianFilter.
    ''' </summary>
    Private Sub MinFilterToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles MinFilterToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Minimum Filter")

        Application.DoEvents()

        ' No window size is passed, so whatever neighbourhood minmaxMedianFilter uses applies to
        ' Minimum, Maximum and Median alike.
        imgResult = filtering.minmaxMedianFilter(bmp_input, enumNonLinFilter.Minimum)

        If imgResult.ans = True Then
            displayState(1, "Minimum Filter")
        Else
            displayState(-1, "Minimum Filter")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    Private Sub MaxFilterToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles MaxFilterToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Maximum Filter")

        Application.DoEvents()

        imgResult = filtering.minmaxMedianFilter(bmp_input, enumNonLinFilter.Maximum)

        If imgResult.ans = True Then
            displayState(1, "Maximum Filter")
        Else
            displayState(-1, "Maximum Filter")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    Private Sub MedFilterToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles MedFilterToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Median Filter")

        Application.DoEvents()

        imgResult = filtering.minmaxMedianFilter(bmp_input, enumNonLinFilter.Median)

        If imgResult.ans = True Then
            displayState(1, "Median Filter")
        Else
            displayState(-1, "Median Filter")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Shows the 5×5 Laplace output directly, while Edge Sharpening uses the 3×3 one only as an
    ''' intermediate.
    ''' </summary>
    Private Sub LaplaceOperatorToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                       ByVal e As System.EventArgs) _
                                                       Handles LaplaceOperatorToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Laplace Filter")

        Application.DoEvents()

        imgResult = filtering.weightedFilter(bmp_input, enumWeightFilter.LaplaceFilter_5x5)

        If imgResult.ans = True Then
            displayState(1, "Laplace Filter")
        Else
            displayState(-1, "Laplace Filter")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' EdgeStrength selects which output gradientFilter returns, and both Sobel and Prewitt ask for
    ''' it.
    ''' </summary>
    Private Sub SobelOperatorToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) _
                                                     Handles SobelOperatorToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Sobel Operator")

        Application.DoEvents()

        ' Sobel and Prewitt differ only in the second argument.
        imgResult = filtering.gradientFilter(bmp_input, enumGradFilter.SobelFilter_3x3, enumGradOutput.EdgeStrength)

        If imgResult.ans = True Then
            displayState(1, "Sobel Operator")
        Else
            displayState(-1, "Sobel Operator")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    Private Sub PrewittOperatorToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                       ByVal e As System.EventArgs) _
                                                       Handles PrewittOperatorToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Prewitt Operator")

        Application.DoEvents()

        imgResult = filtering.gradientFilter(bmp_input, enumGradFilter.PrewittFilter_3x3, enumGradOutput.EdgeStrength)

        If imgResult.ans = True Then
            displayState(1, "Prewitt Operator")
        Else
            displayState(-1, "Prewitt Operator")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    Private Sub ErosionToolStripMenuItem_Click(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                               Handles ErosionToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Morphological Erosion")

        Application.DoEvents()

        ' The same 8-neighbourhood 3×3 element that Opening and Closing offer as choice 2.
        imgResult = filtering.morphologFilter(bmp_input, enumMorphOper.Erosion, enumMorphFilter.Neighbourhood8_3x3)

        If imgResult.ans = True Then
            displayState(1, "Morphological Erosion")
        Else
            displayState(-1, "Morphological Erosion")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Same fixed element as Erosion, with the Dilatation operation.
    ''' </summary>
    Private Sub DilatationToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                  ByVal e As System.EventArgs) _
                                                  Handles DilatationToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Morphological Dilatation")

        Application.DoEvents()

        imgResult = filtering.morphologFilter(bmp_input, enumMorphOper.Dilatation, enumMorphFilter.Neighbourhood8_3x3)

        If imgResult.ans = True Then
            displayState(1, "Morphological Dilatation")
        Else
            displayState(-1, "Morphological Dilatation")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Asks for a structuring element and then makes the two morphological calls described below on
    ''' the working image.
    ''' </summary>
    Private Sub OpeningToolStripMenuItem_Click(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                               Handles OpeningToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim filtElement As Integer
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        ' 0 forces the first prompt. Cancel returns 0 and the prompt repeats, so the loop ends
        ' only with one of the three elements.
        filtElement = 0

        Do While (filtElement < 1) Or (filtElement > 3) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Choose a Filter Element:" & _
                               vbCrLf & "(1) 4-Neighbourhood 3x3" & _
                               vbCrLf & "(2) 8-Neighbourhood 3x3" & _
                               vbCrLf & "(3) Disk-Formed 5x5", _
                               "Filter Element", "2")

            ' CInt(Val("2.6")) is 3, so a fractional entry rounds to a valid choice instead of
            ' being rejected.
            filtElement = CInt(Val(message))
        Loop

        ' Turns the menu choice into the element code passed to morphologFilter.
        If filtElement = 1 Then
            filtElement = enumMorphFilter.Neighbourhood4_3x3
        ElseIf filtElement = 2 Then
            filtElement = enumMorphFilter.Neighbourhood8_3x3
        ElseIf filtElement = 3 Then
            filtElement = enumMorphFilter.DiskFormedFilter_5x5
        End If

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Morphological Opening")

        Application.DoEvents()

        ' Opening passes Erosion before Dilatation, and Closing uses the
        ' reverse order. Only the second call's ans reaches the state label.
        imgResult = filtering.morphologFilter(bmp_input, enumMorphOper.Erosion, filtElement)

        imgResult = filtering.morphologFilter(bmp_input, enumMorphOper.Dilatation, filtElement)

        If imgResult.ans = True Then
            displayState(1, "Morphological Opening")
        Else
            displayState(-1, "Morphological Opening")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Identical to Opening except for the order of Dilatation and Erosion.
    ''' </summary>
    Private Sub ClosingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                               Handles ClosingToolStripMenuItem.Click

        Dim filtering As RPSfiltering = New RPSfiltering
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim filtElement As Integer
        Dim message As String

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Parameter einstellen
        message = "0"
        filtElement = 0

        Do While (filtElement < 1) Or (filtElement > 3) Or (message <> "" And Not pubIsNumber(message))
            message = InputBox("Choose a Filter Element:" & _
                               vbCrLf & "(1) 4-Neighbourhood 3x3" & _
                               vbCrLf & "(2) 8-Neighbourhood 3x3" & _
                               vbCrLf & "(3) Disk-Formed 5x5", _
                               "Filter Element", "2")

            filtElement = CInt(Val(message))
        Loop

        ' Same mapping from menu number to element as in Opening. filtElement is reused to hold
        ' the enum value.
        If filtElement = 1 Then
            filtElement = enumMorphFilter.Neighbourhood4_3x3
        ElseIf filtElement = 2 Then
            filtElement = enumMorphFilter.Neighbourhood8_3x3
        ElseIf filtElement = 3 Then
            filtElement = enumMorphFilter.DiskFormedFilter_5x5
        End If

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        '-----
        pubCalcType = enumCalcType.filtering

        displayState(0, "Morphological Closing")

        Application.DoEvents()

        imgResult = filtering.morphologFilter(bmp_input, enumMorphOper.Dilatation, filtElement)

        imgResult = filtering.morphologFilter(bmp_input, enumMorphOper.Erosion, filtElement)

        If imgResult.ans = True Then
            displayState(1, "Morphological Closing")
        Else
            displayState(-1, "Morphological Closing")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Reads dx and dy from the shared parameter dialog, each limited by the image size, then maps
    ''' the image through a bicubic interpolator.
    ''' </summary>
    Private Sub TranslationToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                   ByVal e As System.EventArgs) _
                                                   Handles TranslationToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.Translation
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim transVal1 As Double
        Dim transVal2 As Double

        If PictureBoxImage.Tag = "" Then Exit Sub

        ' The image is read before the dialog because its width and height set the limits below.
        bmp_input = PictureBoxImage.Image

        '----- Transformation
        pubWinPar.Text = "Geometric Translation"
        pubWinPar.LabelPar1.Text = "Translation dx (-width...+width)"
        pubWinPar.TextBoxPar1.Text = "5"
        pubWinPar.LabelPar2.Text = "Translation dy (-height...+height)"
        pubWinPar.TextBoxPar2.Text = "5"

        pubWinPar.LabelPar1.Visible = True
        pubWinPar.TextBoxPar1.Visible = True
        pubWinPar.LabelPar2.Visible = True
        pubWinPar.TextBoxPar2.Visible = True
        pubWinPar.LabelPar3.Visible = False
        pubWinPar.TextBoxPar3.Visible = False
        pubWinPar.LabelPar4.Visible = False
        pubWinPar.TextBoxPar4.Visible = False
        pubWinPar.LabelPar5.Visible = False
        pubWinPar.TextBoxPar5.Visible = False
        ' parCount tells the dialog how many fields are in use, and parLim(i, 1) and parLim(i, 2)
        ' carry the bounds named in field i's label. For a 640×480 image, dx may go from -640 to
        ' 640 and dy from -480 to 480.
        pubWinPar.parCount = 2
        pubWinPar.parLim(1, 1) = -bmp_input.Width
        pubWinPar.parLim(1, 2) = bmp_input.Width
        pubWinPar.parLim(2, 1) = -bmp_input.Height
        pubWinPar.parLim(2, 2) = bmp_input.Height

        ' ShowDialog blocks until the dialog closes. The handler continues only when parDone has
        ' reached parCount. Otherwise it leaves before pubimg, pubCalcType or the image is
        ' touched.
        pubWinPar.ShowDialog()
        pubWinPar.BringToFront()
        If pubWinPar.parDone < pubWinPar.parCount Then Exit Sub

        ' The text fields are read again with Val, so the values used are whatever the boxes hold
        ' when the dialog closes.
        transVal1 = Val(pubWinPar.TextBoxPar1.Text)
        transVal2 = Val(pubWinPar.TextBoxPar2.Text)

        '----- Original sichern
        ' Taken after the dialog, so discarding it keeps the previous undo image.
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        displayState(0, "Geometric Translation")

        Application.DoEvents()

        geoMapping = New RPSgeoMapping.Translation(transVal1, transVal2)
        ' Every geometric handler builds the same BicubicInterpolator(0.5) and passes it with the
        ' input image to the mapping's applyTo.
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Geometric Translation")
        Else
            displayState(-1, "Geometric Translation")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Two scale factors, each bounded by 0.1 and 10, with defaults of 2.0 in x and 0.5 in y.
    ''' </summary>
    Private Sub ScalingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) _
                                               Handles ScalingToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.Scaling
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim scaleVal1 As Double
        Dim scaleVal2 As Double

        ' Unlike Translation, the limits here are fixed numbers, so the image is read only after
        ' the dialog.
        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Transformation
        pubWinPar.Text = "Geometric Scaling"
        pubWinPar.LabelPar1.Text = "Scaling Factor sx (0.1...1.0...10.0)"
        pubWinPar.TextBoxPar1.Text = "2.0"
        pubWinPar.LabelPar2.Text = "Scaling Factor sy (0.1...1.0...10.0)"
        pubWinPar.TextBoxPar2.Text = "0.5"

        pubWinPar.LabelPar1.Visible = True
        pubWinPar.TextBoxPar1.Visible = True
        pubWinPar.LabelPar2.Visible = True
        pubWinPar.TextBoxPar2.Visible = True
        pubWinPar.LabelPar3.Visible = False
        pubWinPar.TextBoxPar3.Visible = False
        pubWinPar.LabelPar4.Visible = False
        pubWinPar.TextBoxPar4.Visible = False
        pubWinPar.LabelPar5.Visible = False
        pubWinPar.TextBoxPar5.Visible = False
        pubWinPar.parCount = 2
        pubWinPar.parLim(1, 1) = 0.1
        pubWinPar.parLim(1, 2) = 10.0
        pubWinPar.parLim(2, 1) = 0.1
        pubWinPar.parLim(2, 2) = 10.0

        pubWinPar.ShowDialog()
        pubWinPar.BringToFront()
        If pubWinPar.parDone < pubWinPar.parCount Then Exit Sub

        scaleVal1 = Val(pubWinPar.TextBoxPar1.Text)
        scaleVal2 = Val(pubWinPar.TextBoxPar2.Text)

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        displayState(0, "Geometric Scaling")

        Application.DoEvents()

        geoMapping = New RPSgeoMapping.Scaling(scaleVal1, scaleVal2)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Geometric Scaling")
        Else
            displayState(-1, "Geometric Scaling")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    Private Sub RotationToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                ByVal e As System.EventArgs) _
                                                Handles RotationToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.Rotation
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim rotateVal As Double

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Transformation
        pubWinPar.Text = "Geometric Rotation"
        pubWinPar.LabelPar1.Text = "Rotation Angle[deg] (-360...+360)"
        pubWinPar.TextBoxPar1.Text = "15"

        pubWinPar.LabelPar1.Visible = True
        pubWinPar.TextBoxPar1.Visible = True
        pubWinPar.LabelPar2.Visible = False
        pubWinPar.TextBoxPar2.Visible = False
        pubWinPar.LabelPar3.Visible = False
        pubWinPar.TextBoxPar3.Visible = False
        pubWinPar.LabelPar4.Visible = False
        pubWinPar.TextBoxPar4.Visible = False
        pubWinPar.LabelPar5.Visible = False
        pubWinPar.TextBoxPar5.Visible = False
        ' Only the first field is used. The others are hidden and parCount is 1, so one accepted
        ' value lets the handler continue.
        pubWinPar.parCount = 1
        pubWinPar.parLim(1, 1) = -360
        pubWinPar.parLim(1, 2) = 360

        pubWinPar.ShowDialog()
        pubWinPar.BringToFront()
        If pubWinPar.parDone < pubWinPar.parCount Then Exit Sub

        rotateVal = Val(pubWinPar.TextBoxPar1.Text)

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        displayState(0, "Geometric Rotation")

        Application.DoEvents()

        ' Degrees to radians: the default 15° becomes 2π·15/360 ≈ 0.2618.
        geoMapping = New RPSgeoMapping.Rotation(2 * Math.PI * rotateVal / 360)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Geometric Rotation")
        Else
            displayState(-1, "Geometric Rotation")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Two shear angles, bounded by -90° and +90°, with defaults of 10° and 20°.
    ''' </summary>
    Private Sub ShearToolStripMenuItem_Click(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                             Handles ShearToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.Shear
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim shearVal1 As Double
        Dim shearVal2 As Double

        If PictureBoxImage.Tag = "" Then Exit Sub

        '----- Transformation
        pubWinPar.Text = "Geometric Shear"
        pubWinPar.LabelPar1.Text = "Shear Angle[deg] bx (-90...+90)"
        pubWinPar.TextBoxPar1.Text = "10"
        pubWinPar.LabelPar2.Text = "Shear Angle[deg] by (-90...+90)"
        pubWinPar.TextBoxPar2.Text = "20"

        pubWinPar.LabelPar1.Visible = True
        pubWinPar.TextBoxPar1.Visible = True
        pubWinPar.LabelPar2.Visible = True
        pubWinPar.TextBoxPar2.Visible = True
        pubWinPar.LabelPar3.Visible = False
        pubWinPar.TextBoxPar3.Visible = False
        pubWinPar.LabelPar4.Visible = False
        pubWinPar.TextBoxPar4.Visible = False
        pubWinPar.LabelPar5.Visible = False
        pubWinPar.TextBoxPar5.Visible = False
        pubWinPar.parCount = 2
        pubWinPar.parLim(1, 1) = -90
        pubWinPar.parLim(1, 2) = 90
        pubWinPar.parLim(2, 1) = -90
        pubWinPar.parLim(2, 2) = 90

        pubWinPar.ShowDialog()
        pubWinPar.BringToFront()
        If pubWinPar.parDone < pubWinPar.parCount Then Exit Sub

        shearVal1 = Val(pubWinPar.TextBoxPar1.Text)
        shearVal2 = Val(pubWinPar.TextBoxPar2.Text)

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        displayState(0, "Geometric Shear")

        Application.DoEvents()

        ' Both angles become radians in the same way as in Rotation: 10° ≈ 0.1745 and 20° ≈
        ' 0.3491.
        geoMapping = New RPSgeoMapping.Shear(2 * Math.PI * shearVal1 / 360, 2 * Math.PI * shearVal2 / 360)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Geometric Shear")
        Else
            displayState(-1, "Geometric Shear")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Runs twice per use. The first call, with pubpick_done False, arms point picking and returns.
    ''' MouseUp collects three source and target pairs and calls this handler again with
    ''' pubpick_done True, and then it builds an affine mapping from the pairs and warps the image.
    ''' </summary>
    Private Sub AffineAllToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                 ByVal e As System.EventArgs) _
                                                 Handles AffineAllToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.AffineMapping
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim p1, p2, p3, q1, q2, q3 As Point2Ddbl
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        If Not pubpick_done Then
            MsgBox("Please pick 3 identical Points: each first from then to Location!", _
                    MsgBoxStyle.Information, "Identical Points")

            ' pubActiveFunc tells MouseUp which handler to call back and how many clicks to wait
            ' for. pubpick_count restarts at 0 so the source/target alternation starts with a
            ' source point, and both lists are emptied so the round reads only its own clicks.
            pubActiveFunc = enumActiveFunc.AffineAll
            pubpick_count = 0
            pubpick_points1.Clear()
            pubpick_points2.Clear()

            Exit Sub
        End If

        ' The flag is reset before anything else, so the next menu click starts a new picking
        ' round.
        pubpick_done = False

        ' Even-numbered clicks went to pubpick_points1 and odd ones to pubpick_points2. So p1 to
        ' p3 are the first click of each pair and q1 to q3 the second, and MouseUp calls back only
        ' after six clicks, so items 0 to 2 exist in both lists.
        p1 = pubpick_points1.Item(0)
        p2 = pubpick_points1.Item(1)
        p3 = pubpick_points1.Item(2)
        q1 = pubpick_points2.Item(0)
        q2 = pubpick_points2.Item(1)
        q3 = pubpick_points2.Item(2)

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        '----- Transformation
        displayState(0, "Geometric Affine-All")

        Application.DoEvents()

        ' Built from the targets to the picked sources, as the True flag says, so that each target
        ' pixel samples its source. Projective and Bilinear do the same.
        geoMapping = New RPSgeoMapping.AffineMapping(0, 0, 0, 0, 0, 0, True)
        geoMapping.makeMapping(q1, q2, q3, p1, p2, p3)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Geometric Affine-All")
        Else
            displayState(-1, "Geometric Affine-All")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Same two-phase flow as Affine All. The mapping is projective and needs four point pairs.
    ''' </summary>
    Private Sub ProjecMappingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) _
                                                     Handles ProjecMappingToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.ProjectiveMapping
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim p1, p2, p3, p4, q1, q2, q3, q4 As Point2Ddbl
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        ' Same two-phase flow as Affine All, with four pairs (eight clicks) and pubActiveFunc = Projective.
        If Not pubpick_done Then
            MsgBox("Please pick 4 identical Points: each first from then to Location!", _
                    MsgBoxStyle.Information, "Identical Points")

            pubActiveFunc = enumActiveFunc.Projective
            pubpick_count = 0
            pubpick_points1.Clear()
            pubpick_points2.Clear()

            Exit Sub
        End If

        pubpick_done = False

        ' Items 0 to 3 exist in both lists because MouseUp calls back only after eight clicks,
        ' four into each list.
        p1 = pubpick_points1.Item(0)
        p2 = pubpick_points1.Item(1)
        p3 = pubpick_points1.Item(2)
        p4 = pubpick_points1.Item(3)
        q1 = pubpick_points2.Item(0)
        q2 = pubpick_points2.Item(1)
        q3 = pubpick_points2.Item(2)
        q4 = pubpick_points2.Item(3)

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        '----- Transformation
        displayState(0, "Projective Mapping")

        Application.DoEvents()

        geoMapping = New RPSgeoMapping.ProjectiveMapping(0, 0, 0, 0, 0, 0, 0, 0, True)
        geoMapping.makeMapping(q1, q2, q3, q4, p1, p2, p3, p4)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Projective Mapping")
        Else
            displayState(-1, "Projective Mapping")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Same two-phase picking as Projective, with four pairs, but with a bilinear mapping built in
    ''' target-to-source order.
    ''' </summary>
    Private Sub BilinearMappingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                       ByVal e As System.EventArgs) _
                                                       Handles BilinearMappingToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.BilinearMapping
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim p1, p2, p3, p4, q1, q2, q3, q4 As Point2Ddbl
        Dim bmp_input As Bitmap

        If PictureBoxImage.Tag = "" Then Exit Sub

        If Not pubpick_done Then
            MsgBox("Please pick 4 identical Points: each first from then to Location!", _
                    MsgBoxStyle.Information, "Identical Points")

            pubActiveFunc = enumActiveFunc.Bilinear
            pubpick_count = 0
            pubpick_points1.Clear()
            pubpick_points2.Clear()

            Exit Sub
        End If

        pubpick_done = False

        p1 = pubpick_points1.Item(0)
        p2 = pubpick_points1.Item(1)
        p3 = pubpick_points1.Item(2)
        p4 = pubpick_points1.Item(3)
        q1 = pubpick_points2.Item(0)
        q2 = pubpick_points2.Item(1)
        q3 = pubpick_points2.Item(2)
        q4 = pubpick_points2.Item(3)

        '----- Original sichern
        bmp_input = PictureBoxImage.Image
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        '----- Transformation
        displayState(0, "Bilinear Mapping")

        Application.DoEvents()

        geoMapping = New RPSgeoMapping.BilinearMapping(0, 0, 0, 0, 0, 0, 0, 0, True)
        geoMapping.makeMapping(q1, q2, q3, q4, p1, p2, p3, p4)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Bilinear Mapping")
        Else
            displayState(-1, "Bilinear Mapping")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Takes centre, radius and angle from the dialog. The defaults put the centre in the middle of
    ''' the image and let the radius reach the corners.
    ''' </summary>
    Private Sub TwirlMappingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                    ByVal e As System.EventArgs) _
                                                    Handles TwirlMappingToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.TwirlMapping
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim twirlAngle, twirlRadius As Double
        Dim twirlCenterX As Double
        Dim twirlCenterY As Double

        If PictureBoxImage.Tag = "" Then Exit Sub

        bmp_input = PictureBoxImage.Image

        '----- Transformation
        pubWinPar.Text = "Twirl Mapping"
        pubWinPar.LabelPar1.Text = "Twirl Center in x (0...width)"
        ' For a 640×480 image the defaults are centre (320, 240) and radius √(320² + 240²) = 400.
        ' Int drops the fraction, so a width of 641 still gives 320.
        pubWinPar.TextBoxPar1.Text = Int(0.5 * bmp_input.Width).ToString
        pubWinPar.LabelPar2.Text = "Twirl Center in y (0...height)"
        pubWinPar.TextBoxPar2.Text = Int(0.5 * bmp_input.Height).ToString
        pubWinPar.LabelPar3.Text = "Twirl Radius (0...max(width,height))"
        pubWinPar.TextBoxPar3.Text = Int(Math.Sqrt((0.5 * bmp_input.Width) ^ 2 + (0.5 * bmp_input.Height) ^ 2)).ToString
        pubWinPar.LabelPar4.Text = "Twirl Angle[deg] (-90...+90)"
        pubWinPar.TextBoxPar4.Text = "45.0"

        pubWinPar.LabelPar1.Visible = True
        pubWinPar.TextBoxPar1.Visible = True
        pubWinPar.LabelPar2.Visible = True
        pubWinPar.TextBoxPar2.Visible = True
        pubWinPar.LabelPar3.Visible = True
        pubWinPar.TextBoxPar3.Visible = True
        pubWinPar.LabelPar4.Visible = True
        pubWinPar.TextBoxPar4.Visible = True
        pubWinPar.LabelPar5.Visible = False
        pubWinPar.TextBoxPar5.Visible = False
        pubWinPar.parCount = 4
        pubWinPar.parLim(1, 1) = 0
        pubWinPar.parLim(1, 2) = bmp_input.Width
        pubWinPar.parLim(2, 1) = 0
        pubWinPar.parLim(2, 2) = bmp_input.Height
        pubWinPar.parLim(3, 1) = 0
        ' The radius limit is the larger side, 640 in the example, so the default 400 is accepted.
        pubWinPar.parLim(3, 2) = Math.Max(bmp_input.Width, bmp_input.Height)
        pubWinPar.parLim(4, 1) = -90
        pubWinPar.parLim(4, 2) = 90

        pubWinPar.ShowDialog()
        pubWinPar.BringToFront()
        If pubWinPar.parDone < pubWinPar.parCount Then Exit Sub

        twirlCenterX = Val(pubWinPar.TextBoxPar1.Text)
        twirlCenterY = Val(pubWinPar.TextBoxPar2.Text)

        twirlRadius = Val(pubWinPar.TextBoxPar3.Text)
        twirlAngle = Val(pubWinPar.TextBoxPar4.Text)

        '----- Original sichern
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        displayState(0, "Twirl Mapping")

        Application.DoEvents()

        ' The constructor gets the angle converted to radians, 45° ≈ 0.7854, and True as its last
        ' argument, like the mappings built from picked points.
        geoMapping = New RPSgeoMapping.TwirlMapping(twirlCenterX, twirlCenterY, twirlAngle * Math.PI / 180, twirlRadius, True)
        ' makeInverseMapping is called before applyTo, as in Ripple and Sphere.
        geoMapping.makeInverseMapping(twirlCenterX, twirlCenterY, twirlAngle, twirlRadius)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Twirl Mapping")
        Else
            displayState(-1, "Twirl Mapping")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Wavelength and amplitude for each axis, each bounded below by 2 and above by the matching
    ''' image side.
    ''' </summary>
    Private Sub RippleMappingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) _
                                                     Handles RippleMappingToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.RippleMapping
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim rippleLenX, rippleLenY As Double
        Dim rippleAmplX, rippleAmplY As Double

        If PictureBoxImage.Tag = "" Then Exit Sub

        bmp_input = PictureBoxImage.Image

        '----- Transformation
        pubWinPar.Text = "Ripple Mapping"
        pubWinPar.LabelPar1.Text = "Ripple Wavelength in x (2...width)"
        pubWinPar.TextBoxPar1.Text = "120"
        pubWinPar.LabelPar2.Text = "Ripple Wavelength in y (2...height)"
        pubWinPar.TextBoxPar2.Text = "250"
        pubWinPar.LabelPar3.Text = "Ripple Amplitude in x (2...width)"
        pubWinPar.TextBoxPar3.Text = "10"
        pubWinPar.LabelPar4.Text = "Ripple Amplitude in y (2...height)"
        pubWinPar.TextBoxPar4.Text = "12"

        pubWinPar.LabelPar1.Visible = True
        pubWinPar.TextBoxPar1.Visible = True
        pubWinPar.LabelPar2.Visible = True
        pubWinPar.TextBoxPar2.Visible = True
        pubWinPar.LabelPar3.Visible = True
        pubWinPar.TextBoxPar3.Visible = True
        pubWinPar.LabelPar4.Visible = True
        pubWinPar.TextBoxPar4.Visible = True
        pubWinPar.LabelPar5.Visible = False
        pubWinPar.TextBoxPar5.Visible = False
        pubWinPar.parCount = 4
        pubWinPar.parLim(1, 1) = 2
        pubWinPar.parLim(1, 2) = bmp_input.Width
        pubWinPar.parLim(2, 1) = 2
        pubWinPar.parLim(2, 2) = bmp_input.Height
        pubWinPar.parLim(3, 1) = 2
        pubWinPar.parLim(3, 2) = bmp_input.Width
        pubWinPar.parLim(4, 1) = 2
        pubWinPar.parLim(4, 2) = bmp_input.Height

        pubWinPar.ShowDialog()
        pubWinPar.BringToFront()
        If pubWinPar.parDone < pubWinPar.parCount Then Exit Sub

        rippleLenX = Val(pubWinPar.TextBoxPar1.Text)
        rippleLenY = Val(pubWinPar.TextBoxPar2.Text)

        rippleAmplX = Val(pubWinPar.TextBoxPar3.Text)
        rippleAmplY = Val(pubWinPar.TextBoxPar4.Text)

        '----- Original sichern
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        displayState(0, "Ripple Mapping")

        Application.DoEvents()

        ' The constructor and makeInverseMapping take the values as x length, x amplitude, y
        ' length, y amplitude, while the dialog lists both lengths first and then both amplitudes.
        geoMapping = New RPSgeoMapping.RippleMapping(rippleLenX, rippleAmplX, rippleLenY, rippleAmplY, True)
        geoMapping.makeInverseMapping(rippleLenX, rippleAmplX, rippleLenY, rippleAmplY)

        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Ripple Mapping")
        Else
            displayState(-1, "Ripple Mapping")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Takes centre, radius and refraction index from the dialog and applies a sphere mapping built
    ''' from them.
    ''' </summary>
    Private Sub SphereMappingToolStripMenuItem_Click(ByVal sender As System.Object, _
                                                     ByVal e As System.EventArgs) _
                                                     Handles SphereMappingToolStripMenuItem.Click

        Dim geoInterp As RPSgeoInterp.PixelInterpolator
        Dim geoMapping As RPSgeoMapping.SphereMapping
        Dim imgResult As RPSimgResult = New RPSimgResult
        Dim bmp_input As Bitmap
        Dim sphereRadius, sphereRefractIndex As Double
        Dim sphereCenterX As Double
        Dim sphereCenterY As Double

        If PictureBoxImage.Tag = "" Then Exit Sub

        bmp_input = PictureBoxImage.Image

        '----- Transformation
        pubWinPar.Text = "Sphere Mapping"
        pubWinPar.LabelPar1.Text = "Sphere Center in x (0...width)"
        pubWinPar.TextBoxPar1.Text = Int(0.5 * bmp_input.Width).ToString
        pubWinPar.LabelPar2.Text = "Sphere Center in y (0...height)"
        pubWinPar.TextBoxPar2.Text = Int(0.5 * bmp_input.Height).ToString
        pubWinPar.LabelPar3.Text = "Sphere Radius (0...max(width,height))"
        ' The default radius is the smaller half side, 240 for a 640×480 image, so the default
        ' sphere fits inside the image. The limit allows up to the larger full side, 640.
        pubWinPar.TextBoxPar3.Text = Math.Min(Int(0.5 * bmp_input.Width), Int(0.5 * bmp_input.Height)).ToString
        pubWinPar.LabelPar4.Text = "Refraction Index (0.1...5.0)"
        pubWinPar.TextBoxPar4.Text = "1.8"

        pubWinPar.LabelPar1.Visible = True
        pubWinPar.TextBoxPar1.Visible = True
        pubWinPar.LabelPar2.Visible = True
        pubWinPar.TextBoxPar2.Visible = True
        pubWinPar.LabelPar3.Visible = True
        pubWinPar.TextBoxPar3.Visible = True
        pubWinPar.LabelPar4.Visible = True
        pubWinPar.TextBoxPar4.Visible = True
        pubWinPar.LabelPar5.Visible = False
        pubWinPar.TextBoxPar5.Visible = False
        pubWinPar.parCount = 4
        pubWinPar.parLim(1, 1) = 0
        pubWinPar.parLim(1, 2) = bmp_input.Width
        pubWinPar.parLim(2, 1) = 0
        pubWinPar.parLim(2, 2) = bmp_input.Height
        pubWinPar.parLim(3, 1) = 0
        pubWinPar.parLim(3, 2) = Math.Max(bmp_input.Width, bmp_input.Height)
        pubWinPar.parLim(4, 1) = 0.1
        pubWinPar.parLim(4, 2) = 5.0

        pubWinPar.ShowDialog()
        pubWinPar.BringToFront()
        If pubWinPar.parDone < pubWinPar.parCount Then Exit Sub

        sphereCenterX = Val(pubWinPar.TextBoxPar1.Text)
        sphereCenterY = Val(pubWinPar.TextBoxPar2.Text)

        sphereRadius = Val(pubWinPar.TextBoxPar3.Text)
        sphereRefractIndex = Val(pubWinPar.TextBoxPar4.Text)

        '----- Original sichern
        pubimg = bmp_input.Clone

        pubCalcType = enumCalcType.geoTrafos

        displayState(0, "Sphere Mapping")

        Application.DoEvents()

        geoMapping = New RPSgeoMapping.SphereMapping(sphereCenterX, sphereCenterY, sphereRadius, sphereRefractIndex, True)
        geoMapping.makeInverseMapping(sphereCenterX, sphereCenterY, sphereRadius, sphereRefractIndex)
        geoInterp = New RPSgeoInterp.BicubicInterpolator(0.5)
        imgResult = geoMapping.applyTo(bmp_input, geoInterp)

        If imgResult.ans = True Then
            displayState(1, "Sphere Mapping")
        Else
            displayState(-1, "Sphere Mapping")
        End If

        PictureBoxImage.Image = imgResult.img

    End Sub

    ''' <summary>
    ''' Sets the state label's text and colour. 0 adds " ..." on yellow, 1 adds " done" on lime and
    ''' -1 adds " failed" on red. Any other value leaves the label as it was. The label repaints
    ''' only when messages are processed, which is why callers follow state 0 with DoEvents.
    ''' </summary>
    Overloads Sub displayState(ByVal state As Integer, ByVal what As String)

        If state = 0 Then

            LabelState.Text = what & " ..."
            LabelState.BackColor = Color.Yellow

        ElseIf state = 1 Then

            LabelState.Text = what & " done"
            LabelState.BackColor = Color.Lime

        ElseIf state = -1 Then

            LabelState.Text = what & " failed"
            LabelState.BackColor = Color.Red

        End If

    End Sub

    ''' <summary>
    ''' Scrolling changes only the Value that Paint reads. Refresh repaints the box at once so the
    ''' visible part follows the bar, and the repaint also wipes any pick marks drawn through
    ''' objgr_image.
    ''' </summary>
    Private Sub HScrollBar1_Scroll(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.Forms.ScrollEventArgs) _
                                   Handles HScrollBar1.Scroll

        PictureBoxImage.Refresh()

    End Sub

    Private Sub VScrollBar1_Scroll(ByVal sender As System.Object, _
                                   ByVal e As System.Windows.Forms.ScrollEventArgs) _
                                   Handles VScrollBar1.Scroll

        PictureBoxImage.Refresh()

    End Sub

    ''' <summary>
    ''' Decides which bars the current image needs and sets their ranges, so that Paint can use the
    ''' two Values as the image pixel at the view's top-left corner. Open and New call it after
    ''' changing the image, and the operation handlers do not call it.
    ''' </summary>
    Sub setImageScrollBars()

        ' A bar is needed when the image is wider or taller than the box. Each visible bar takes
        ' space from the other direction, so each test is repeated with the other bar's size
        ' subtracted.
        HScrollBar1.Visible = PictureBoxImage.Image.Width > PictureBoxImage.Width
        VScrollBar1.Visible = PictureBoxImage.Image.Height > PictureBoxImage.Height

        If VScrollBar1.Visible Then HScrollBar1.Visible = PictureBoxImage.Image.Width > PictureBoxImage.Width - VScrollBar1.Width
        ' Example with a 400×300 box, a 410×290 image and 17-pixel bars: first only H is needed,
        ' since 410 > 400. H then takes 17 pixels of height, so 290 > 300 − 17 = 283 makes V
        ' needed too. H is not tested again afterwards, but this line acts only when H is already
        ' visible.
        If HScrollBar1.Visible Then VScrollBar1.Visible = PictureBoxImage.Image.Height > PictureBoxImage.Height - HScrollBar1.Height

        ' Value goes back to 0, so each new image starts at its top-left corner.
        HScrollBar1.Value = 0
        HScrollBar1.Minimum = 0
        ' Maximum is the last pixel index, and LargeChange below is the visible length. A WinForms
        ' scroll bar stops at Maximum − LargeChange + 1, so a 410-pixel image shown in 383 pixels
        ' can reach Value 27, which brings its last column, 409, into view.
        HScrollBar1.Maximum = PictureBoxImage.Image.Width - 1
        HScrollBar1.SmallChange = 5
        ' LargeChange is set only for a visible bar. A hidden bar cannot be scrolled, so Paint
        ' reads its Value of 0.
        If HScrollBar1.Visible Then
            If VScrollBar1.Visible Then
                HScrollBar1.LargeChange = PictureBoxImage.Width - VScrollBar1.Width
            Else
                HScrollBar1.LargeChange = PictureBoxImage.Width
            End If
        End If

        VScrollBar1.Value = 0
        VScrollBar1.Minimum = 0
        VScrollBar1.Maximum = PictureBoxImage.Image.Height - 1
        VScrollBar1.SmallChange = 5
        If VScrollBar1.Visible Then
            If HScrollBar1.Visible Then
                VScrollBar1.LargeChange = PictureBoxImage.Height - HScrollBar1.Height
            Else
                VScrollBar1.LargeChange = PictureBoxImage.Height
            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws the visible part of the working image at 1:1. The source rectangle starts at the
    ''' scroll values and has the same size as the destination, so nothing is scaled.
    ''' </summary>
    Private Sub PictureBoxImage_Paint(ByVal sender As System.Object, _
                                      ByVal e As System.Windows.Forms.PaintEventArgs) _
                                      Handles PictureBoxImage.Paint

        Dim hs_height, vs_width As Integer

        ' Clearing to white covers the whole box. With Tag "" that white is all that shows, which
        ' hides the 1×1 placeholder from New.
        e.Graphics.Clear(Color.White)

        If PictureBoxImage.Tag <> "" Then

            vs_width = 0
            hs_height = 0

            ' vs_width receives the vertical bar's width and hs_height the horizontal bar's
            ' height. These are the strips each docked bar covers inside the box.
            If VScrollBar1.Visible Then vs_width = VScrollBar1.Width
            If HScrollBar1.Visible Then hs_height = HScrollBar1.Height

            ' With H at 27 and V at 0, image column 27 lands on the box's left edge and the strips
            ' under the bars are left white.
            e.Graphics.DrawImage(PictureBoxImage.Image, _
                                 New Rectangle(0, 0, PictureBoxImage.Right - vs_width, PictureBoxImage.Bottom - hs_height), _
                                 New Rectangle(HScrollBar1.Value, VScrollBar1.Value, PictureBoxImage.Right - vs_width, PictureBoxImage.Bottom - hs_height), _
                                 GraphicsUnit.Pixel)

        End If

    End Sub

    ''' <summary>
    ''' Each mouse-up on the image adds a point, whether or not a picking round is active. Points
    ''' alternate between the two lists, so clicks 1, 3 and 5 are sources and clicks 2, 4 and 6 are
    ''' targets. When the count reaches twice the number of pairs the active mapping needs,
    ''' pubpick_done is set and that menu handler is called directly to finish the mapping.
    ''' </summary>
    Private Sub PictureBoxImage_MouseUp(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.MouseEventArgs) _
                                        Handles PictureBoxImage.MouseUp

        Dim p_picked As Point2Ddbl

        '----- Pick Points
        ' The scroll bar values give the image pixel under the view's corner, as in Paint.
        p_picked = New Point2Ddbl(e.X + HScrollBar1.Value, e.Y + VScrollBar1.Value)

        ' The parity of the running count decides the list. This is why the arming step resets
        ' pubpick_count to 0, so that a round starts with a source point.
        If (pubpick_count Mod 2) = 0 Then
            pubpick_points1.Add(p_picked)
        Else
            pubpick_points2.Add(p_picked)
        End If

        pubpick_count += 1

        ' Count − 1 of the source list is the newest pair's index. After a source click only that
        ' source is drawn, because the target list is one shorter. After a target click both
        ' points of the pair are drawn.
        Call Me.plotPickPoints(pubpick_points1.Count - 1)

        If pubActiveFunc = enumActiveFunc.AffineAll Then

            ' 2 × 3 = 6 clicks complete three pairs for the affine mapping. Projective and
            ' Bilinear wait for 2 × 4 = 8.
            If pubpick_count = 2 * 3 Then

                ' The flag must be True before the call. Otherwise the handler would start a new
                ' picking round instead of mapping.
                pubpick_done = True
                Me.AffineAllToolStripMenuItem_Click(sender, e)

            End If

        ElseIf pubActiveFunc = enumActiveFunc.Projective Then

            If pubpick_count = 2 * 4 Then

                pubpick_done = True
                Me.ProjecMappingToolStripMenuItem_Click(sender, e)

            End If

        ElseIf pubActiveFunc = enumActiveFunc.Bilinear Then

            If pubpick_count = 2 * 4 Then

                pubpick_done = True
                Me.BilinearMappingToolStripMenuItem_Click(sender, e)

            End If

        Else

            Exit Sub

        End If

    End Sub

    ''' <summary>
    ''' Marks the picked points from startIndex on, sources in magenta and targets in cyan. Image
    ''' coordinates are turned back into box coordinates by subtracting the scroll values, the
    ''' reverse of MouseUp. The marks go through objgr_image, so they are not part of the bitmap and
    ''' vanish at the next repaint.
    ''' </summary>
    Sub plotPickPoints(ByVal startIndex As Integer)

        Dim i, x_, y_ As Integer

        For i = startIndex To pubpick_points1.Count - 1
            x_ = Int(pubpick_points1.Item(i).getX()) - HScrollBar1.Value
            y_ = Int(pubpick_points1.Item(i).getY()) - VScrollBar1.Value
            ' A 1×1 ellipse drawn with a 1-pixel pen gives a dot of a few pixels at the click
            ' position, and a new Pen is created for each point.
            objgr_image.DrawEllipse(New Pen(Color.Magenta, 1), x_, y_, 1, 1)
        Next

        For i = startIndex To pubpick_points2.Count - 1
            x_ = Int(pubpick_points2.Item(i).getX()) - HScrollBar1.Value
            y_ = Int(pubpick_points2.Item(i).getY()) - VScrollBar1.Value
            objgr_image.DrawEllipse(New Pen(Color.Cyan, 1), x_, y_, 1, 1)
        Next

    End Sub

End Class
