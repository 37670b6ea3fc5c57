Imports System.Drawing.Imaging

''' <summary>
''' The rules the jobs rest on: the parameter dialog, the prompts, the undo image, the Tag check
''' and the refusal of indexed images.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub ParameterDialogRefusesEmptyOutOfLimitsAndNonNumberFields()
        Dim frm As FormRasterPS = openForm(gradientImage(40, 30))
        Dim src As Bitmap = imageOf(frm)

        ' Each refused Save shows a message and leaves the dialog open; Discard ends it.
        answer(";5", "", "41;5", "", "abc;5", "", "0,5;5", "", Nothing)
        frm.TranslationToolStripMenuItem.PerformClick()

        Assert.Equal(0, answersLeft())
        Assert.True(samePixels(src, imageOf(frm)))
    End Sub

    <Theory>
    <InlineData("TranslationToolStripMenuItem")>
    <InlineData("TwirlMappingToolStripMenuItem")>
    <InlineData("RippleMappingToolStripMenuItem")>
    <InlineData("SphereMappingToolStripMenuItem")>
    Public Sub DiscardedDialogKeepsUndoImage(ByVal item As String)
        Dim frm As FormRasterPS = openForm(gradientImage(40, 30))
        Dim src As Bitmap = imageOf(frm)

        frm.InvertImgToolStripMenuItem.PerformClick()
        answer(Nothing)
        menuItem(frm, item).PerformClick()
        frm.StepBackToolStripMenuItem.PerformClick()

        Assert.True(samePixels(src, imageOf(frm)))
    End Sub

    <Fact>
    Public Sub PromptAsksAgainOutOfRange()
        Dim frm As FormRasterPS = openForm(newImage(4, 4, Color.FromArgb(200, 100, 50)))

        answer("256", "-256", "4x", "-40")
        frm.ChangeBrightToolStripMenuItem.PerformClick()

        Assert.Equal(0, answersLeft())
        Assert.Equal(Color.FromArgb(160, 60, 10), imageOf(frm).GetPixel(1, 1))
    End Sub

    <Fact>
    Public Sub OperationsWithoutImageDoNothing()
        Dim frm As FormRasterPS = openForm(Nothing)

        clickAllOperations(frm)
        Assert.Null(frm.PictureBoxImage.Image)

        frm = openForm(gradientImage(40, 30))
        frm.NewToolStripMenuItem.PerformClick()
        clickAllOperations(frm)
        Assert.Equal(1, frm.PictureBoxImage.Image.Width)
        Assert.Equal("State", frm.LabelState.Text)
    End Sub

    <Fact>
    Public Sub PointOperationRefusesIndexedImage()
        Dim filename As String = tempFile(".gif")

        openForm(Nothing)
        newImage(4, 4, Color.Red).Save(filename, ImageFormat.Gif)
        answer("")

        Assert.False(New RPSpointOps().invertImage(New Bitmap(filename)).ans)
        Assert.Equal(0, answersLeft())
    End Sub

    ''' <summary>
    ''' Clicks every item of the menus after File; a dialog that any of them shows fails the test.
    ''' </summary>
    Private Sub clickAllOperations(ByVal frm As FormRasterPS)
        Dim items As New Queue(Of ToolStripMenuItem)(frm.MenuStrip1.Items.Cast(Of ToolStripMenuItem).Skip(1))
        Dim item As ToolStripMenuItem
        Do While items.Count > 0
            item = items.Dequeue()
            If item.DropDownItems.Count = 0 Then item.PerformClick()
            For Each subItem As ToolStripMenuItem In item.DropDownItems
                items.Enqueue(subItem)
            Next
        Loop
    End Sub

End Class
