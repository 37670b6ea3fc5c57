<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRasterPS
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRasterPS))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.PictureBoxImage = New System.Windows.Forms.PictureBox
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BasicsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HistogramToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatisticsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ConvertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToGrayscaleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToBinaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StepBackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PointOpsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InvertImgToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChangeBrightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AutoContrastToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HistoEqualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GammaCorrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.QuantizationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DesaturationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FiltersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SmoothFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BoxFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WeightedBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GaussFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DifferFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EdgeSharpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UnsharpMaskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NonLinearFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MinFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MaxFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MedFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EdgeOperatorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LaplaceOperatorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SobelOperatorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrewittOperatorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MorphFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ErosionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DilatationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpeningToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ClosingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GeoTrafoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AffineMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TranslationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ScalingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RotationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AffineAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProjecMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NonLinearMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BilinearMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TwirlMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RippleMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SphereMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.PictureBoxResult = New System.Windows.Forms.PictureBox
        Me.LabelState = New System.Windows.Forms.Label
        Me.ComboBoxColorSpace = New System.Windows.Forms.ComboBox
        CType(Me.PictureBoxImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.PictureBoxResult, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'PictureBoxImage
        '
        Me.PictureBoxImage.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.PictureBoxImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBoxImage.Location = New System.Drawing.Point(26, 43)
        Me.PictureBoxImage.Name = "PictureBoxImage"
        Me.PictureBoxImage.Size = New System.Drawing.Size(715, 570)
        Me.PictureBoxImage.TabIndex = 0
        Me.PictureBoxImage.TabStop = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.BasicsToolStripMenuItem, Me.PointOpsToolStripMenuItem, Me.FiltersToolStripMenuItem, Me.GeoTrafoToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1067, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.NewToolStripMenuItem.Text = "New"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SaveToolStripMenuItem.Text = "Save"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'BasicsToolStripMenuItem
        '
        Me.BasicsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HistogramToolStripMenuItem, Me.StatisticsToolStripMenuItem, Me.ConvertToolStripMenuItem, Me.StepBackToolStripMenuItem})
        Me.BasicsToolStripMenuItem.Name = "BasicsToolStripMenuItem"
        Me.BasicsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.BasicsToolStripMenuItem.Text = "Basics"
        '
        'HistogramToolStripMenuItem
        '
        Me.HistogramToolStripMenuItem.Name = "HistogramToolStripMenuItem"
        Me.HistogramToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.HistogramToolStripMenuItem.Text = "Histogram"
        '
        'StatisticsToolStripMenuItem
        '
        Me.StatisticsToolStripMenuItem.Name = "StatisticsToolStripMenuItem"
        Me.StatisticsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.StatisticsToolStripMenuItem.Text = "Statistics"
        '
        'ConvertToolStripMenuItem
        '
        Me.ConvertToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToGrayscaleToolStripMenuItem, Me.ToBinaryToolStripMenuItem})
        Me.ConvertToolStripMenuItem.Name = "ConvertToolStripMenuItem"
        Me.ConvertToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ConvertToolStripMenuItem.Text = "Convert"
        '
        'ToGrayscaleToolStripMenuItem
        '
        Me.ToGrayscaleToolStripMenuItem.Name = "ToGrayscaleToolStripMenuItem"
        Me.ToGrayscaleToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.ToGrayscaleToolStripMenuItem.Text = "To Grayscale"
        '
        'ToBinaryToolStripMenuItem
        '
        Me.ToBinaryToolStripMenuItem.Name = "ToBinaryToolStripMenuItem"
        Me.ToBinaryToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.ToBinaryToolStripMenuItem.Text = "To Binary"
        '
        'StepBackToolStripMenuItem
        '
        Me.StepBackToolStripMenuItem.Name = "StepBackToolStripMenuItem"
        Me.StepBackToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.StepBackToolStripMenuItem.Text = "Step Back"
        '
        'PointOpsToolStripMenuItem
        '
        Me.PointOpsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InvertImgToolStripMenuItem, Me.ChangeBrightToolStripMenuItem, Me.AutoContrastToolStripMenuItem, Me.HistoEqualToolStripMenuItem, Me.GammaCorrToolStripMenuItem, Me.QuantizationToolStripMenuItem, Me.DesaturationToolStripMenuItem})
        Me.PointOpsToolStripMenuItem.Name = "PointOpsToolStripMenuItem"
        Me.PointOpsToolStripMenuItem.Size = New System.Drawing.Size(99, 20)
        Me.PointOpsToolStripMenuItem.Text = "Point Operations"
        '
        'InvertImgToolStripMenuItem
        '
        Me.InvertImgToolStripMenuItem.Name = "InvertImgToolStripMenuItem"
        Me.InvertImgToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.InvertImgToolStripMenuItem.Text = "Invert Image"
        '
        'ChangeBrightToolStripMenuItem
        '
        Me.ChangeBrightToolStripMenuItem.Name = "ChangeBrightToolStripMenuItem"
        Me.ChangeBrightToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ChangeBrightToolStripMenuItem.Text = "Change Brightness"
        '
        'AutoContrastToolStripMenuItem
        '
        Me.AutoContrastToolStripMenuItem.Name = "AutoContrastToolStripMenuItem"
        Me.AutoContrastToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.AutoContrastToolStripMenuItem.Text = "Auto Contrast"
        '
        'HistoEqualToolStripMenuItem
        '
        Me.HistoEqualToolStripMenuItem.Name = "HistoEqualToolStripMenuItem"
        Me.HistoEqualToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.HistoEqualToolStripMenuItem.Text = "Histogram Equalization"
        '
        'GammaCorrToolStripMenuItem
        '
        Me.GammaCorrToolStripMenuItem.Name = "GammaCorrToolStripMenuItem"
        Me.GammaCorrToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.GammaCorrToolStripMenuItem.Text = "Gamma Correction"
        '
        'QuantizationToolStripMenuItem
        '
        Me.QuantizationToolStripMenuItem.Name = "QuantizationToolStripMenuItem"
        Me.QuantizationToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.QuantizationToolStripMenuItem.Text = "Quantization"
        '
        'DesaturationToolStripMenuItem
        '
        Me.DesaturationToolStripMenuItem.Name = "DesaturationToolStripMenuItem"
        Me.DesaturationToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.DesaturationToolStripMenuItem.Text = "Desaturation"
        '
        'FiltersToolStripMenuItem
        '
        Me.FiltersToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SmoothFilterToolStripMenuItem, Me.DifferFilterToolStripMenuItem, Me.NonLinearFilterToolStripMenuItem, Me.EdgeOperatorsToolStripMenuItem, Me.MorphFilterToolStripMenuItem})
        Me.FiltersToolStripMenuItem.Name = "FiltersToolStripMenuItem"
        Me.FiltersToolStripMenuItem.Size = New System.Drawing.Size(57, 20)
        Me.FiltersToolStripMenuItem.Text = "Filtering"
        '
        'SmoothFilterToolStripMenuItem
        '
        Me.SmoothFilterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BoxFilterToolStripMenuItem, Me.WeightedBoxToolStripMenuItem, Me.GaussFilterToolStripMenuItem})
        Me.SmoothFilterToolStripMenuItem.Name = "SmoothFilterToolStripMenuItem"
        Me.SmoothFilterToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.SmoothFilterToolStripMenuItem.Text = "Smoothing Filter"
        '
        'BoxFilterToolStripMenuItem
        '
        Me.BoxFilterToolStripMenuItem.Name = "BoxFilterToolStripMenuItem"
        Me.BoxFilterToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BoxFilterToolStripMenuItem.Text = "Box Filter"
        '
        'WeightedBoxToolStripMenuItem
        '
        Me.WeightedBoxToolStripMenuItem.Name = "WeightedBoxToolStripMenuItem"
        Me.WeightedBoxToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.WeightedBoxToolStripMenuItem.Text = "Weighted Box"
        '
        'GaussFilterToolStripMenuItem
        '
        Me.GaussFilterToolStripMenuItem.Name = "GaussFilterToolStripMenuItem"
        Me.GaussFilterToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.GaussFilterToolStripMenuItem.Text = "Gauss Filter"
        '
        'DifferFilterToolStripMenuItem
        '
        Me.DifferFilterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EdgeSharpToolStripMenuItem, Me.UnsharpMaskToolStripMenuItem})
        Me.DifferFilterToolStripMenuItem.Name = "DifferFilterToolStripMenuItem"
        Me.DifferFilterToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.DifferFilterToolStripMenuItem.Text = "Difference Filter"
        '
        'EdgeSharpToolStripMenuItem
        '
        Me.EdgeSharpToolStripMenuItem.Name = "EdgeSharpToolStripMenuItem"
        Me.EdgeSharpToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.EdgeSharpToolStripMenuItem.Text = "Edge Sharpening"
        '
        'UnsharpMaskToolStripMenuItem
        '
        Me.UnsharpMaskToolStripMenuItem.Name = "UnsharpMaskToolStripMenuItem"
        Me.UnsharpMaskToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.UnsharpMaskToolStripMenuItem.Text = "Unsharp Masking"
        '
        'NonLinearFilterToolStripMenuItem
        '
        Me.NonLinearFilterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MinFilterToolStripMenuItem, Me.MaxFilterToolStripMenuItem, Me.MedFilterToolStripMenuItem})
        Me.NonLinearFilterToolStripMenuItem.Name = "NonLinearFilterToolStripMenuItem"
        Me.NonLinearFilterToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.NonLinearFilterToolStripMenuItem.Text = "Non Linear Filter"
        '
        'MinFilterToolStripMenuItem
        '
        Me.MinFilterToolStripMenuItem.Name = "MinFilterToolStripMenuItem"
        Me.MinFilterToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.MinFilterToolStripMenuItem.Text = "Minimum Filter"
        '
        'MaxFilterToolStripMenuItem
        '
        Me.MaxFilterToolStripMenuItem.Name = "MaxFilterToolStripMenuItem"
        Me.MaxFilterToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.MaxFilterToolStripMenuItem.Text = "Maximum Filter"
        '
        'MedFilterToolStripMenuItem
        '
        Me.MedFilterToolStripMenuItem.Name = "MedFilterToolStripMenuItem"
        Me.MedFilterToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.MedFilterToolStripMenuItem.Text = "Median Filter"
        '
        'EdgeOperatorsToolStripMenuItem
        '
        Me.EdgeOperatorsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LaplaceOperatorToolStripMenuItem, Me.SobelOperatorToolStripMenuItem, Me.PrewittOperatorToolStripMenuItem})
        Me.EdgeOperatorsToolStripMenuItem.Name = "EdgeOperatorsToolStripMenuItem"
        Me.EdgeOperatorsToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.EdgeOperatorsToolStripMenuItem.Text = "Edge Operators"
        '
        'LaplaceOperatorToolStripMenuItem
        '
        Me.LaplaceOperatorToolStripMenuItem.Name = "LaplaceOperatorToolStripMenuItem"
        Me.LaplaceOperatorToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.LaplaceOperatorToolStripMenuItem.Text = "Laplace Operator"
        '
        'SobelOperatorToolStripMenuItem
        '
        Me.SobelOperatorToolStripMenuItem.Name = "SobelOperatorToolStripMenuItem"
        Me.SobelOperatorToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.SobelOperatorToolStripMenuItem.Text = "Sobel Operator"
        '
        'PrewittOperatorToolStripMenuItem
        '
        Me.PrewittOperatorToolStripMenuItem.Name = "PrewittOperatorToolStripMenuItem"
        Me.PrewittOperatorToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.PrewittOperatorToolStripMenuItem.Text = "Prewitt Operator"
        '
        'MorphFilterToolStripMenuItem
        '
        Me.MorphFilterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ErosionToolStripMenuItem, Me.DilatationToolStripMenuItem, Me.OpeningToolStripMenuItem, Me.ClosingToolStripMenuItem})
        Me.MorphFilterToolStripMenuItem.Name = "MorphFilterToolStripMenuItem"
        Me.MorphFilterToolStripMenuItem.Size = New System.Drawing.Size(166, 22)
        Me.MorphFilterToolStripMenuItem.Text = "Morphological Filter"
        '
        'ErosionToolStripMenuItem
        '
        Me.ErosionToolStripMenuItem.Name = "ErosionToolStripMenuItem"
        Me.ErosionToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.ErosionToolStripMenuItem.Text = "Erosion"
        '
        'DilatationToolStripMenuItem
        '
        Me.DilatationToolStripMenuItem.Name = "DilatationToolStripMenuItem"
        Me.DilatationToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.DilatationToolStripMenuItem.Text = "Dilatation"
        '
        'OpeningToolStripMenuItem
        '
        Me.OpeningToolStripMenuItem.Name = "OpeningToolStripMenuItem"
        Me.OpeningToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.OpeningToolStripMenuItem.Text = "Opening"
        '
        'ClosingToolStripMenuItem
        '
        Me.ClosingToolStripMenuItem.Name = "ClosingToolStripMenuItem"
        Me.ClosingToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.ClosingToolStripMenuItem.Text = "Closing"
        '
        'GeoTrafoToolStripMenuItem
        '
        Me.GeoTrafoToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AffineMappingToolStripMenuItem, Me.ProjecMappingToolStripMenuItem, Me.NonLinearMappingToolStripMenuItem})
        Me.GeoTrafoToolStripMenuItem.Name = "GeoTrafoToolStripMenuItem"
        Me.GeoTrafoToolStripMenuItem.Size = New System.Drawing.Size(79, 20)
        Me.GeoTrafoToolStripMenuItem.Text = "Geom. Trafo"
        '
        'AffineMappingToolStripMenuItem
        '
        Me.AffineMappingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TranslationToolStripMenuItem, Me.ScalingToolStripMenuItem, Me.RotationToolStripMenuItem, Me.ShearToolStripMenuItem, Me.AffineAllToolStripMenuItem})
        Me.AffineMappingToolStripMenuItem.Name = "AffineMappingToolStripMenuItem"
        Me.AffineMappingToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.AffineMappingToolStripMenuItem.Text = "Affine Mapping"
        '
        'TranslationToolStripMenuItem
        '
        Me.TranslationToolStripMenuItem.Name = "TranslationToolStripMenuItem"
        Me.TranslationToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.TranslationToolStripMenuItem.Text = "Translation"
        '
        'ScalingToolStripMenuItem
        '
        Me.ScalingToolStripMenuItem.Name = "ScalingToolStripMenuItem"
        Me.ScalingToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ScalingToolStripMenuItem.Text = "Scaling"
        '
        'RotationToolStripMenuItem
        '
        Me.RotationToolStripMenuItem.Name = "RotationToolStripMenuItem"
        Me.RotationToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RotationToolStripMenuItem.Text = "Rotation"
        '
        'ShearToolStripMenuItem
        '
        Me.ShearToolStripMenuItem.Name = "ShearToolStripMenuItem"
        Me.ShearToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ShearToolStripMenuItem.Text = "Shear"
        '
        'AffineAllToolStripMenuItem
        '
        Me.AffineAllToolStripMenuItem.Name = "AffineAllToolStripMenuItem"
        Me.AffineAllToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AffineAllToolStripMenuItem.Text = "Affine All"
        '
        'ProjecMappingToolStripMenuItem
        '
        Me.ProjecMappingToolStripMenuItem.Name = "ProjecMappingToolStripMenuItem"
        Me.ProjecMappingToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.ProjecMappingToolStripMenuItem.Text = "Projective Mapping"
        '
        'NonLinearMappingToolStripMenuItem
        '
        Me.NonLinearMappingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BilinearMappingToolStripMenuItem, Me.TwirlMappingToolStripMenuItem, Me.RippleMappingToolStripMenuItem, Me.SphereMappingToolStripMenuItem})
        Me.NonLinearMappingToolStripMenuItem.Name = "NonLinearMappingToolStripMenuItem"
        Me.NonLinearMappingToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.NonLinearMappingToolStripMenuItem.Text = "Non Linear Mapping"
        '
        'BilinearMappingToolStripMenuItem
        '
        Me.BilinearMappingToolStripMenuItem.Name = "BilinearMappingToolStripMenuItem"
        Me.BilinearMappingToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BilinearMappingToolStripMenuItem.Text = "Bilinear Mapping"
        '
        'TwirlMappingToolStripMenuItem
        '
        Me.TwirlMappingToolStripMenuItem.Name = "TwirlMappingToolStripMenuItem"
        Me.TwirlMappingToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.TwirlMappingToolStripMenuItem.Text = "Twirl Mapping"
        '
        'RippleMappingToolStripMenuItem
        '
        Me.RippleMappingToolStripMenuItem.Name = "RippleMappingToolStripMenuItem"
        Me.RippleMappingToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RippleMappingToolStripMenuItem.Text = "Ripple Mapping"
        '
        'SphereMappingToolStripMenuItem
        '
        Me.SphereMappingToolStripMenuItem.Name = "SphereMappingToolStripMenuItem"
        Me.SphereMappingToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SphereMappingToolStripMenuItem.Text = "Sphere Mapping"
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Location = New System.Drawing.Point(26, 618)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(715, 17)
        Me.HScrollBar1.TabIndex = 2
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Location = New System.Drawing.Point(744, 43)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 570)
        Me.VScrollBar1.TabIndex = 3
        '
        'PictureBoxResult
        '
        Me.PictureBoxResult.BackColor = System.Drawing.Color.Silver
        Me.PictureBoxResult.Location = New System.Drawing.Point(781, 43)
        Me.PictureBoxResult.Name = "PictureBoxResult"
        Me.PictureBoxResult.Size = New System.Drawing.Size(260, 570)
        Me.PictureBoxResult.TabIndex = 4
        Me.PictureBoxResult.TabStop = False
        '
        'LabelState
        '
        Me.LabelState.AutoSize = True
        Me.LabelState.BackColor = System.Drawing.SystemColors.Info
        Me.LabelState.Location = New System.Drawing.Point(778, 622)
        Me.LabelState.Name = "LabelState"
        Me.LabelState.Size = New System.Drawing.Size(32, 13)
        Me.LabelState.TabIndex = 5
        Me.LabelState.Text = "State"
        '
        'ComboBoxColorSpace
        '
        Me.ComboBoxColorSpace.FormattingEnabled = True
        Me.ComboBoxColorSpace.Location = New System.Drawing.Point(985, 43)
        Me.ComboBoxColorSpace.Name = "ComboBoxColorSpace"
        Me.ComboBoxColorSpace.Size = New System.Drawing.Size(56, 21)
        Me.ComboBoxColorSpace.TabIndex = 6
        '
        'FormRasterPS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1067, 643)
        Me.Controls.Add(Me.ComboBoxColorSpace)
        Me.Controls.Add(Me.LabelState)
        Me.Controls.Add(Me.PictureBoxResult)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.PictureBoxImage)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "FormRasterPS"
        Me.Text = "Raster Processing System"
        CType(Me.PictureBoxImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.PictureBoxResult, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents PictureBoxImage As System.Windows.Forms.PictureBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents BasicsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HistogramToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBoxResult As System.Windows.Forms.PictureBox
    Friend WithEvents PointOpsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InvertImgToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChangeBrightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoContrastToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatisticsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StepBackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HistoEqualToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GammaCorrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuantizationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FiltersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SmoothFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DifferFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoxFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WeightedBoxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GaussFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EdgeSharpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnsharpMaskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NonLinearFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MinFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MaxFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MedFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelState As System.Windows.Forms.Label
    Friend WithEvents EdgeOperatorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LaplaceOperatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SobelOperatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrewittOperatorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MorphFilterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ErosionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DilatationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpeningToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClosingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConvertToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToGrayscaleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToBinaryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DesaturationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ComboBoxColorSpace As System.Windows.Forms.ComboBox
    Friend WithEvents GeoTrafoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AffineMappingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TranslationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScalingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShearToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AffineAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProjecMappingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NonLinearMappingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BilinearMappingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TwirlMappingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RippleMappingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SphereMappingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
