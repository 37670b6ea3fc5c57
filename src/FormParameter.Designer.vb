<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormParameter
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelPar1 = New System.Windows.Forms.Label()
        Me.TextBoxPar1 = New System.Windows.Forms.TextBox()
        Me.LabelPar2 = New System.Windows.Forms.Label()
        Me.TextBoxPar2 = New System.Windows.Forms.TextBox()
        Me.LabelPar3 = New System.Windows.Forms.Label()
        Me.TextBoxPar3 = New System.Windows.Forms.TextBox()
        Me.LabelPar4 = New System.Windows.Forms.Label()
        Me.TextBoxPar4 = New System.Windows.Forms.TextBox()
        Me.LabelPar5 = New System.Windows.Forms.Label()
        Me.TextBoxPar5 = New System.Windows.Forms.TextBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonDiscard = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelPar1
        '
        Me.LabelPar1.AutoSize = True
        Me.LabelPar1.Location = New System.Drawing.Point(24, 20)
        Me.LabelPar1.Name = "LabelPar1"
        Me.LabelPar1.Size = New System.Drawing.Size(61, 13)
        Me.LabelPar1.TabIndex = 0
        Me.LabelPar1.Text = "Parameter1"
        '
        'TextBoxPar1
        '
        Me.TextBoxPar1.Location = New System.Drawing.Point(206, 17)
        Me.TextBoxPar1.Name = "TextBoxPar1"
        Me.TextBoxPar1.Size = New System.Drawing.Size(61, 20)
        Me.TextBoxPar1.TabIndex = 1
        '
        'LabelPar2
        '
        Me.LabelPar2.AutoSize = True
        Me.LabelPar2.Location = New System.Drawing.Point(24, 52)
        Me.LabelPar2.Name = "LabelPar2"
        Me.LabelPar2.Size = New System.Drawing.Size(61, 13)
        Me.LabelPar2.TabIndex = 2
        Me.LabelPar2.Text = "Parameter2"
        '
        'TextBoxPar2
        '
        Me.TextBoxPar2.Location = New System.Drawing.Point(206, 49)
        Me.TextBoxPar2.Name = "TextBoxPar2"
        Me.TextBoxPar2.Size = New System.Drawing.Size(61, 20)
        Me.TextBoxPar2.TabIndex = 3
        '
        'LabelPar3
        '
        Me.LabelPar3.AutoSize = True
        Me.LabelPar3.Location = New System.Drawing.Point(24, 84)
        Me.LabelPar3.Name = "LabelPar3"
        Me.LabelPar3.Size = New System.Drawing.Size(61, 13)
        Me.LabelPar3.TabIndex = 4
        Me.LabelPar3.Text = "Parameter3"
        '
        'TextBoxPar3
        '
        Me.TextBoxPar3.Location = New System.Drawing.Point(206, 81)
        Me.TextBoxPar3.Name = "TextBoxPar3"
        Me.TextBoxPar3.Size = New System.Drawing.Size(61, 20)
        Me.TextBoxPar3.TabIndex = 5
        '
        'LabelPar4
        '
        Me.LabelPar4.AutoSize = True
        Me.LabelPar4.Location = New System.Drawing.Point(24, 116)
        Me.LabelPar4.Name = "LabelPar4"
        Me.LabelPar4.Size = New System.Drawing.Size(61, 13)
        Me.LabelPar4.TabIndex = 6
        Me.LabelPar4.Text = "Parameter4"
        '
        'TextBoxPar4
        '
        Me.TextBoxPar4.Location = New System.Drawing.Point(206, 113)
        Me.TextBoxPar4.Name = "TextBoxPar4"
        Me.TextBoxPar4.Size = New System.Drawing.Size(61, 20)
        Me.TextBoxPar4.TabIndex = 7
        '
        'LabelPar5
        '
        Me.LabelPar5.AutoSize = True
        Me.LabelPar5.Location = New System.Drawing.Point(24, 148)
        Me.LabelPar5.Name = "LabelPar5"
        Me.LabelPar5.Size = New System.Drawing.Size(61, 13)
        Me.LabelPar5.TabIndex = 8
        Me.LabelPar5.Text = "Parameter5"
        '
        'TextBoxPar5
        '
        Me.TextBoxPar5.Location = New System.Drawing.Point(206, 145)
        Me.TextBoxPar5.Name = "TextBoxPar5"
        Me.TextBoxPar5.Size = New System.Drawing.Size(61, 20)
        Me.TextBoxPar5.TabIndex = 9
        '
        'ButtonSave
        '
        Me.ButtonSave.Location = New System.Drawing.Point(206, 189)
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.Size = New System.Drawing.Size(61, 34)
        Me.ButtonSave.TabIndex = 10
        Me.ButtonSave.Text = "Save"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'ButtonDiscard
        '
        Me.ButtonDiscard.Location = New System.Drawing.Point(27, 189)
        Me.ButtonDiscard.Name = "ButtonDiscard"
        Me.ButtonDiscard.Size = New System.Drawing.Size(58, 34)
        Me.ButtonDiscard.TabIndex = 11
        Me.ButtonDiscard.Text = "Discard"
        Me.ButtonDiscard.UseVisualStyleBackColor = True
        '
        'FormParameter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(293, 247)
        Me.Controls.Add(Me.ButtonDiscard)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.TextBoxPar5)
        Me.Controls.Add(Me.LabelPar5)
        Me.Controls.Add(Me.TextBoxPar4)
        Me.Controls.Add(Me.LabelPar4)
        Me.Controls.Add(Me.TextBoxPar3)
        Me.Controls.Add(Me.LabelPar3)
        Me.Controls.Add(Me.TextBoxPar2)
        Me.Controls.Add(Me.LabelPar2)
        Me.Controls.Add(Me.TextBoxPar1)
        Me.Controls.Add(Me.LabelPar1)
        Me.Name = "FormParameter"
        Me.Text = "Parameter Input"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelPar1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPar1 As System.Windows.Forms.TextBox
    Friend WithEvents LabelPar2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPar2 As System.Windows.Forms.TextBox
    Friend WithEvents LabelPar3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPar3 As System.Windows.Forms.TextBox
    Friend WithEvents LabelPar4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPar4 As System.Windows.Forms.TextBox
    Friend WithEvents LabelPar5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPar5 As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSave As System.Windows.Forms.Button
    Friend WithEvents ButtonDiscard As System.Windows.Forms.Button
End Class
