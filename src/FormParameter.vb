''' <summary>
''' A dialog that collects up to five numeric parameters from text boxes, checks the first parCount
''' of them against the bounds in parLim, and reports the outcome through parDone before closing.
''' parCount and parLim are read only when Save is clicked, so they must be set before the user
''' presses it, and parDone is read after the form closes.
''' </summary>
Public Class FormParameter

    ''' <summary>
    ''' For parameter i, parLim(i, 1) is its lower bound and parLim(i, 2) its upper bound, both
    ''' inclusive; row 0 and column 0 are never read.
    ''' </summary>
    Public parLim(5, 2) As Double
    Public parCount As Integer
    ''' <summary>
    ''' Set to parCount on a successful save and to 0 on discard.
    ''' </summary>
    Public parDone As Integer

    Private Sub FormParameter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSave.Click
        Dim parEmpty(5) As Boolean
        Dim friC As Integer
        Dim parV(5) As Double
        ' The empty entry at index 0 keeps each index equal to its text box number.
        Dim parText() As String = {"", TextBoxPar1.Text, TextBoxPar2.Text, TextBoxPar3.Text, TextBoxPar4.Text, TextBoxPar5.Text}

        If TextBoxPar1.Text = "" Then parEmpty(1) = True
        If TextBoxPar2.Text = "" Then parEmpty(2) = True
        If TextBoxPar3.Text = "" Then parEmpty(3) = True
        If TextBoxPar4.Text = "" Then parEmpty(4) = True
        If TextBoxPar5.Text = "" Then parEmpty(5) = True

        ' Only the first parCount boxes are required; with parCount = 3, boxes 4 and 5 may stay
        ' empty.
        For friC = 1 To parCount
            If parEmpty(friC) = True Then
                MsgBox("Please enter " & friC.ToString & ". Parameter!", MsgBoxStyle.Information, "Missing Input")
                Exit Sub
            End If
        Next

        parV(1) = Val(TextBoxPar1.Text)
        parV(2) = Val(TextBoxPar2.Text)
        parV(3) = Val(TextBoxPar3.Text)
        parV(4) = Val(TextBoxPar4.Text)
        parV(5) = Val(TextBoxPar5.Text)

        For friC = 1 To parCount
            ' Val yields 0 for unparseable text and 1 for "1,5", so such text is refused before
            ' the limits are checked.
            If Not pubIsNumber(parText(friC)) Or parV(friC) < parLim(friC, 1) Or parV(friC) > parLim(friC, 2) Then
                MsgBox("Please enter " & friC.ToString & ". Parameter: " & parLim(friC, 1) & "..." & parLim(friC, 2), MsgBoxStyle.Information, "Wrong Input")
                Exit Sub
            End If
        Next

        ' A nonzero parDone is the only sign that every required value passed.
        parDone = parCount

        Me.Close()

    End Sub

    Private Sub ButtonDiscard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDiscard.Click
        parDone = 0

        Me.Close()

    End Sub

End Class
