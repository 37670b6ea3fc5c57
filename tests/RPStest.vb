<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives FormRasterPS as its user does: a shown main window, its menu items clicked, its
''' prompts and dialogs answered, its image box clicked.
''' </summary>
Module RPStest

    Private objAnswers As New Queue(Of String)
    Private objTimer As Timer
    Private objAnswering As Form

    ''' <summary>
    ''' Closes the windows of the test before, shows a new main window and, unless img is Nothing,
    ''' opens img through File > Open. From here on a dialog that finds no answer fails the test.
    ''' </summary>
    Function openForm(ByVal img As Bitmap) As FormRasterPS
        Dim frm As New FormRasterPS
        Dim filename As String

        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        objAnswers.Clear()
        If objTimer IsNot Nothing Then objTimer.Dispose()
        objTimer = New Timer With {.Interval = 50}
        AddHandler objTimer.Tick, AddressOf answerDialog
        objTimer.Start()

        frm.StartPosition = FormStartPosition.Manual
        frm.Location = Point.Empty
        frm.Show()
        Application.DoEvents()
        If img IsNot Nothing Then
            filename = tempFile(".png")
            img.Save(filename, Imaging.ImageFormat.Png)
            answer(filename)
            frm.OpenToolStripMenuItem.PerformClick()
        End If
        Return frm
    End Function

    ''' <summary>
    ''' Queues the answers to the next dialogs. An answer goes into the dialog's text boxes in the
    ''' order of their names (";" between them; "" types nothing) and presses OK, Open or Save;
    ''' Nothing presses Cancel or Discard.
    ''' </summary>
    Sub answer(ByVal ParamArray replies() As String)
        ' answer(Nothing) hands in Nothing as the whole array.
        If replies Is Nothing Then replies = {Nothing}
        For Each r As String In replies
            objAnswers.Enqueue(r)
        Next
    End Sub

    Function answersLeft() As Integer
        Return objAnswers.Count
    End Function

    Private Sub answerDialog(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlg As Form = Nothing
        Dim reply As String
        Dim boxes As List(Of Control)
        Dim keys() As String
        Dim i As Integer

        For Each f As Form In Application.OpenForms
            If f.Modal And f.Visible And f.DialogResult = DialogResult.None Then dlg = f
        Next
        If dlg Is Nothing Or dlg Is objAnswering Then Exit Sub
        If objAnswers.Count = 0 Then
            objTimer.Stop()
            Throw New InvalidOperationException("Unanswered dialog: " & dlg.Text)
        End If

        reply = objAnswers.Dequeue()
        boxes = allControls(dlg).Where(Function(c) c.Visible And (TypeOf c Is TextBox Or TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)).OrderBy(Function(c) c.Name).ToList()
        If reply <> "" Then
            For i = 0 To reply.Split(";"c).Length - 1
                boxes(i).Text = reply.Split(";"c)(i)
            Next
        End If

        keys = If(reply Is Nothing, {"Cancel", "Discard"}, {"OK", "Open", "Save"})
        objAnswering = dlg
        ' Pressed after this tick ends, so that a dialog the button opens is answered too.
        dlg.BeginInvoke(New MethodInvoker(Sub()
                                              allControls(dlg).OfType(Of Button).First(Function(b) keys.Contains(b.Text)).PerformClick()
                                              objAnswering = Nothing
                                          End Sub))
    End Sub

    Private Function allControls(ByVal parent As Control) As List(Of Control)
        Dim found As New List(Of Control)
        For Each c As Control In parent.Controls
            found.Add(c)
            found.AddRange(allControls(c))
        Next
        Return found
    End Function

    ''' <summary>
    ''' Clicks the image box at x, y as the mouse does.
    ''' </summary>
    Sub clickImage(ByVal frm As FormRasterPS, ByVal x As Integer, ByVal y As Integer)
        Dim onMouseUp = GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        onMouseUp.Invoke(frm.PictureBoxImage, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    ''' <summary>
    ''' Picks point pairs on the image box: x, y of a source point, then x, y of its target, and so on.
    ''' </summary>
    Sub pickPairs(ByVal frm As FormRasterPS, ByVal ParamArray xy() As Integer)
        Dim i As Integer
        For i = 0 To xy.Length - 1 Step 2
            clickImage(frm, xy(i), xy(i + 1))
        Next i
    End Sub

    Function menuItem(ByVal frm As FormRasterPS, ByVal name As String) As ToolStripMenuItem
        Return CType(GetType(FormRasterPS).GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), ToolStripMenuItem)
    End Function

    Function tempFile(ByVal extension As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "RasterPS-" & Guid.NewGuid().ToString("N") & extension)
    End Function

    ''' <summary>
    ''' A w × h image in one colour.
    ''' </summary>
    Function newImage(ByVal w As Integer, ByVal h As Integer, ByVal col As Color) As Bitmap
        Dim bmp As New Bitmap(w, h, Imaging.PixelFormat.Format24bppRgb)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(col)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' What the screen shows of a control, as the user sees it.
    ''' </summary>
    Function screenOf(ByVal ctl As Control) As Bitmap
        Dim bmp As New Bitmap(ctl.Width, ctl.Height)
        Application.DoEvents()
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(ctl.PointToScreen(Point.Empty), Point.Empty, ctl.Size)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' A w × h image whose pixel x, y is (4x, 4y, 128).
    ''' </summary>
    Function gradientImage(ByVal w As Integer, ByVal h As Integer) As Bitmap
        Dim bmp As Bitmap = newImage(w, h, Color.Black)
        Dim x, y As Integer
        For y = 0 To h - 1
            For x = 0 To w - 1
                bmp.SetPixel(x, y, Color.FromArgb(4 * x, 4 * y, 128))
            Next x
        Next y
        Return bmp
    End Function

    Function imageOf(ByVal frm As FormRasterPS) As Bitmap
        Return CType(frm.PictureBoxImage.Image, Bitmap).Clone()
    End Function

    Function samePixels(ByVal a As Bitmap, ByVal b As Bitmap) As Boolean
        Dim x, y As Integer
        If a.Width <> b.Width Or a.Height <> b.Height Then Return False
        For y = 0 To a.Height - 1
            For x = 0 To a.Width - 1
                If a.GetPixel(x, y).ToArgb() <> b.GetPixel(x, y).ToArgb() Then Return False
            Next x
        Next y
        Return True
    End Function

End Module
