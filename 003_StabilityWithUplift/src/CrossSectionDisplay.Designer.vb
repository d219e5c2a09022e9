<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CrossSectionDisplay
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim ChartArea3 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea
        Dim Legend3 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CrossSectionDisplay))
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CIDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IBBISSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LMN830ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RunFS004InParallelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OffsetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.SaveOutputFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveInputFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintSetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MicrostationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RangeScanToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.MississippiRiverRevetmentsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.MississippiRiverLeveesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.AtchafalyaRiverRevetmentsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.AtchafalyaBasinToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.OtherToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.AddBermToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToUPLToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToSPMToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.AddCutToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToUPLToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToSPMToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.UPLFilesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.SPMFilesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ScanCurrentToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.TestToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.RangeScanPlotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WindowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ResetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UserGuideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutSELLANOStabilityWithUpliftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenInputFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveOutputFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tsbResetGraphics = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbSpecifyPassiveWedge = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.tsbWindowZoomIn = New System.Windows.Forms.ToolStripButton
        Me.tsbWindowReset = New System.Windows.Forms.ToolStripButton
        Me.tsbWindowBack = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.tsbReloadInputFile = New System.Windows.Forms.ToolStripButton
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabelX = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabelY = New System.Windows.Forms.ToolStripStatusLabel
        Me.SaveInputFileDialog = New System.Windows.Forms.SaveFileDialog
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Chart1
        '
        ChartArea3.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea3)
        Me.Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Legend3.Enabled = False
        Legend3.Name = "Legend1"
        Me.Chart1.Legends.Add(Legend3)
        Me.Chart1.Location = New System.Drawing.Point(0, 0)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.Bright
        Me.Chart1.Size = New System.Drawing.Size(1064, 257)
        Me.Chart1.TabIndex = 0
        Me.Chart1.Text = "Chart1"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.RangeScanToolStripMenuItem1, Me.WindowToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1064, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.NewToolStripMenuItem, Me.RunFS004InParallelToolStripMenuItem, Me.OffsetToolStripMenuItem, Me.ToolStripSeparator1, Me.SaveOutputFileToolStripMenuItem, Me.SaveInputFileToolStripMenuItem, Me.ToolStripSeparator2, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.PrintSetupToolStripMenuItem, Me.ToolStripSeparator4, Me.ExportToolStripMenuItem, Me.ToolStripSeparator3, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CIDatabaseToolStripMenuItem, Me.IBBISSToolStripMenuItem, Me.LMN830ToolStripMenuItem})
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.NewToolStripMenuItem.Text = "New"
        '
        'CIDatabaseToolStripMenuItem
        '
        Me.CIDatabaseToolStripMenuItem.Name = "CIDatabaseToolStripMenuItem"
        Me.CIDatabaseToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.CIDatabaseToolStripMenuItem.Text = "CI Database"
        '
        'IBBISSToolStripMenuItem
        '
        Me.IBBISSToolStripMenuItem.Name = "IBBISSToolStripMenuItem"
        Me.IBBISSToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.IBBISSToolStripMenuItem.Text = "IBBISS"
        '
        'LMN830ToolStripMenuItem
        '
        Me.LMN830ToolStripMenuItem.Name = "LMN830ToolStripMenuItem"
        Me.LMN830ToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.LMN830ToolStripMenuItem.Text = "LMN830"
        '
        'RunFS004InParallelToolStripMenuItem
        '
        Me.RunFS004InParallelToolStripMenuItem.Name = "RunFS004InParallelToolStripMenuItem"
        Me.RunFS004InParallelToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.RunFS004InParallelToolStripMenuItem.Text = "Run FS004 in Parallel"
        '
        'OffsetToolStripMenuItem
        '
        Me.OffsetToolStripMenuItem.Name = "OffsetToolStripMenuItem"
        Me.OffsetToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.OffsetToolStripMenuItem.Text = "Offset"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(179, 6)
        '
        'SaveOutputFileToolStripMenuItem
        '
        Me.SaveOutputFileToolStripMenuItem.Name = "SaveOutputFileToolStripMenuItem"
        Me.SaveOutputFileToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.SaveOutputFileToolStripMenuItem.Text = "Save Analysis Report"
        '
        'SaveInputFileToolStripMenuItem
        '
        Me.SaveInputFileToolStripMenuItem.Name = "SaveInputFileToolStripMenuItem"
        Me.SaveInputFileToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.SaveInputFileToolStripMenuItem.Text = "Save Input File"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(179, 6)
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.PrintToolStripMenuItem.Text = "Print"
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Preview"
        '
        'PrintSetupToolStripMenuItem
        '
        Me.PrintSetupToolStripMenuItem.Name = "PrintSetupToolStripMenuItem"
        Me.PrintSetupToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.PrintSetupToolStripMenuItem.Text = "Print Setup"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(179, 6)
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MicrostationToolStripMenuItem})
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ExportToolStripMenuItem.Text = "Export"
        '
        'MicrostationToolStripMenuItem
        '
        Me.MicrostationToolStripMenuItem.Name = "MicrostationToolStripMenuItem"
        Me.MicrostationToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.MicrostationToolStripMenuItem.Text = "Microstation"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(179, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'RangeScanToolStripMenuItem1
        '
        Me.RangeScanToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MississippiRiverRevetmentsToolStripMenuItem1, Me.MississippiRiverLeveesToolStripMenuItem1, Me.AtchafalyaRiverRevetmentsToolStripMenuItem1, Me.AtchafalyaBasinToolStripMenuItem1, Me.OtherToolStripMenuItem1, Me.ToolStripSeparator12, Me.AddBermToolStripMenuItem1, Me.AddCutToolStripMenuItem1, Me.ToolStripSeparator10, Me.UPLFilesToolStripMenuItem1, Me.SPMFilesToolStripMenuItem1, Me.ScanCurrentToolStripMenuItem1, Me.TestToolStripMenuItem3, Me.ToolStripSeparator11, Me.RangeScanPlotToolStripMenuItem})
        Me.RangeScanToolStripMenuItem1.Name = "RangeScanToolStripMenuItem1"
        Me.RangeScanToolStripMenuItem1.Size = New System.Drawing.Size(80, 20)
        Me.RangeScanToolStripMenuItem1.Text = "Range Scan"
        '
        'MississippiRiverRevetmentsToolStripMenuItem1
        '
        Me.MississippiRiverRevetmentsToolStripMenuItem1.Name = "MississippiRiverRevetmentsToolStripMenuItem1"
        Me.MississippiRiverRevetmentsToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.MississippiRiverRevetmentsToolStripMenuItem1.Text = "Mississippi River Revetments"
        '
        'MississippiRiverLeveesToolStripMenuItem1
        '
        Me.MississippiRiverLeveesToolStripMenuItem1.Name = "MississippiRiverLeveesToolStripMenuItem1"
        Me.MississippiRiverLeveesToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.MississippiRiverLeveesToolStripMenuItem1.Text = "Mississippi River Levees"
        '
        'AtchafalyaRiverRevetmentsToolStripMenuItem1
        '
        Me.AtchafalyaRiverRevetmentsToolStripMenuItem1.Name = "AtchafalyaRiverRevetmentsToolStripMenuItem1"
        Me.AtchafalyaRiverRevetmentsToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.AtchafalyaRiverRevetmentsToolStripMenuItem1.Text = "Atchafalya River Revetments"
        '
        'AtchafalyaBasinToolStripMenuItem1
        '
        Me.AtchafalyaBasinToolStripMenuItem1.Name = "AtchafalyaBasinToolStripMenuItem1"
        Me.AtchafalyaBasinToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.AtchafalyaBasinToolStripMenuItem1.Text = "Atchafalya Basin"
        '
        'OtherToolStripMenuItem1
        '
        Me.OtherToolStripMenuItem1.Name = "OtherToolStripMenuItem1"
        Me.OtherToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.OtherToolStripMenuItem1.Text = "Other"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(222, 6)
        '
        'AddBermToolStripMenuItem1
        '
        Me.AddBermToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToUPLToolStripMenuItem2, Me.ToSPMToolStripMenuItem2})
        Me.AddBermToolStripMenuItem1.Name = "AddBermToolStripMenuItem1"
        Me.AddBermToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.AddBermToolStripMenuItem1.Text = "Add Berm"
        '
        'ToUPLToolStripMenuItem2
        '
        Me.ToUPLToolStripMenuItem2.Name = "ToUPLToolStripMenuItem2"
        Me.ToUPLToolStripMenuItem2.Size = New System.Drawing.Size(115, 22)
        Me.ToUPLToolStripMenuItem2.Text = "To UPL"
        '
        'ToSPMToolStripMenuItem2
        '
        Me.ToSPMToolStripMenuItem2.Name = "ToSPMToolStripMenuItem2"
        Me.ToSPMToolStripMenuItem2.Size = New System.Drawing.Size(115, 22)
        Me.ToSPMToolStripMenuItem2.Text = "To SPM"
        '
        'AddCutToolStripMenuItem1
        '
        Me.AddCutToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToUPLToolStripMenuItem3, Me.ToSPMToolStripMenuItem3})
        Me.AddCutToolStripMenuItem1.Name = "AddCutToolStripMenuItem1"
        Me.AddCutToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.AddCutToolStripMenuItem1.Text = "Add Cut"
        '
        'ToUPLToolStripMenuItem3
        '
        Me.ToUPLToolStripMenuItem3.Name = "ToUPLToolStripMenuItem3"
        Me.ToUPLToolStripMenuItem3.Size = New System.Drawing.Size(115, 22)
        Me.ToUPLToolStripMenuItem3.Text = "To UPL"
        '
        'ToSPMToolStripMenuItem3
        '
        Me.ToSPMToolStripMenuItem3.Name = "ToSPMToolStripMenuItem3"
        Me.ToSPMToolStripMenuItem3.Size = New System.Drawing.Size(115, 22)
        Me.ToSPMToolStripMenuItem3.Text = "To SPM"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(222, 6)
        '
        'UPLFilesToolStripMenuItem1
        '
        Me.UPLFilesToolStripMenuItem1.Name = "UPLFilesToolStripMenuItem1"
        Me.UPLFilesToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.UPLFilesToolStripMenuItem1.Text = "UPL Files"
        '
        'SPMFilesToolStripMenuItem1
        '
        Me.SPMFilesToolStripMenuItem1.Name = "SPMFilesToolStripMenuItem1"
        Me.SPMFilesToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.SPMFilesToolStripMenuItem1.Text = "SPM Files"
        '
        'ScanCurrentToolStripMenuItem1
        '
        Me.ScanCurrentToolStripMenuItem1.Name = "ScanCurrentToolStripMenuItem1"
        Me.ScanCurrentToolStripMenuItem1.Size = New System.Drawing.Size(225, 22)
        Me.ScanCurrentToolStripMenuItem1.Text = "Scan Current"
        '
        'TestToolStripMenuItem3
        '
        Me.TestToolStripMenuItem3.Name = "TestToolStripMenuItem3"
        Me.TestToolStripMenuItem3.Size = New System.Drawing.Size(225, 22)
        Me.TestToolStripMenuItem3.Text = "Test"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(222, 6)
        '
        'RangeScanPlotToolStripMenuItem
        '
        Me.RangeScanPlotToolStripMenuItem.Name = "RangeScanPlotToolStripMenuItem"
        Me.RangeScanPlotToolStripMenuItem.Size = New System.Drawing.Size(225, 22)
        Me.RangeScanPlotToolStripMenuItem.Text = "Range Scan Plot"
        '
        'WindowToolStripMenuItem
        '
        Me.WindowToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ResetToolStripMenuItem})
        Me.WindowToolStripMenuItem.Name = "WindowToolStripMenuItem"
        Me.WindowToolStripMenuItem.Size = New System.Drawing.Size(63, 20)
        Me.WindowToolStripMenuItem.Text = "Window"
        '
        'ResetToolStripMenuItem
        '
        Me.ResetToolStripMenuItem.Name = "ResetToolStripMenuItem"
        Me.ResetToolStripMenuItem.Size = New System.Drawing.Size(257, 22)
        Me.ResetToolStripMenuItem.Text = "Display Full Extent of Cross Section"
        Me.ResetToolStripMenuItem.ToolTipText = "Display full extent of Cross Section"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UserGuideToolStripMenuItem, Me.ToolStripSeparator9, Me.AboutSELLANOStabilityWithUpliftToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'UserGuideToolStripMenuItem
        '
        Me.UserGuideToolStripMenuItem.Name = "UserGuideToolStripMenuItem"
        Me.UserGuideToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.UserGuideToolStripMenuItem.Text = "User Guide"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(248, 6)
        '
        'AboutSELLANOStabilityWithUpliftToolStripMenuItem
        '
        Me.AboutSELLANOStabilityWithUpliftToolStripMenuItem.Name = "AboutSELLANOStabilityWithUpliftToolStripMenuItem"
        Me.AboutSELLANOStabilityWithUpliftToolStripMenuItem.Size = New System.Drawing.Size(251, 22)
        Me.AboutSELLANOStabilityWithUpliftToolStripMenuItem.Text = "About SELLANO Stability With Uplift"
        '
        'OpenInputFileDialog
        '
        Me.OpenInputFileDialog.FileName = "OpenInputFileDialog"
        '
        'SaveOutputFileDialog
        '
        Me.SaveOutputFileDialog.Title = "Save Analysis Report"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RichTextBox1.Location = New System.Drawing.Point(0, 0)
        Me.RichTextBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(1064, 120)
        Me.RichTextBox1.TabIndex = 3
        Me.RichTextBox1.Text = ""
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbResetGraphics, Me.ToolStripSeparator7, Me.tsbSpecifyPassiveWedge, Me.ToolStripSeparator5, Me.tsbWindowZoomIn, Me.tsbWindowReset, Me.tsbWindowBack, Me.ToolStripSeparator6, Me.ToolStripLabel1, Me.tsbReloadInputFile})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1064, 25)
        Me.ToolStrip1.TabIndex = 4
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbResetGraphics
        '
        Me.tsbResetGraphics.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbResetGraphics.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbResetGraphics.Name = "tsbResetGraphics"
        Me.tsbResetGraphics.Size = New System.Drawing.Size(80, 22)
        Me.tsbResetGraphics.Text = "Reset Display"
        Me.tsbResetGraphics.ToolTipText = "Remove manually created failure surfaces"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'tsbSpecifyPassiveWedge
        '
        Me.tsbSpecifyPassiveWedge.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbSpecifyPassiveWedge.Image = CType(resources.GetObject("tsbSpecifyPassiveWedge.Image"), System.Drawing.Image)
        Me.tsbSpecifyPassiveWedge.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbSpecifyPassiveWedge.Name = "tsbSpecifyPassiveWedge"
        Me.tsbSpecifyPassiveWedge.Size = New System.Drawing.Size(23, 22)
        Me.tsbSpecifyPassiveWedge.Text = "ToolStripButton1"
        Me.tsbSpecifyPassiveWedge.ToolTipText = "Specify Passive Wedge Location"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'tsbWindowZoomIn
        '
        Me.tsbWindowZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWindowZoomIn.Image = CType(resources.GetObject("tsbWindowZoomIn.Image"), System.Drawing.Image)
        Me.tsbWindowZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWindowZoomIn.Name = "tsbWindowZoomIn"
        Me.tsbWindowZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.tsbWindowZoomIn.Text = "ToolStripButton1"
        Me.tsbWindowZoomIn.ToolTipText = "Window Zoom In"
        '
        'tsbWindowReset
        '
        Me.tsbWindowReset.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWindowReset.Image = CType(resources.GetObject("tsbWindowReset.Image"), System.Drawing.Image)
        Me.tsbWindowReset.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWindowReset.Name = "tsbWindowReset"
        Me.tsbWindowReset.Size = New System.Drawing.Size(23, 22)
        Me.tsbWindowReset.Text = "ToolStripButton1"
        Me.tsbWindowReset.ToolTipText = "Window To Full Extent"
        '
        'tsbWindowBack
        '
        Me.tsbWindowBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbWindowBack.Image = CType(resources.GetObject("tsbWindowBack.Image"), System.Drawing.Image)
        Me.tsbWindowBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbWindowBack.Name = "tsbWindowBack"
        Me.tsbWindowBack.Size = New System.Drawing.Size(23, 22)
        Me.tsbWindowBack.Text = "ToolStripButton1"
        Me.tsbWindowBack.ToolTipText = "Window Previous"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(0, 22)
        '
        'tsbReloadInputFile
        '
        Me.tsbReloadInputFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbReloadInputFile.Enabled = False
        Me.tsbReloadInputFile.Image = CType(resources.GetObject("tsbReloadInputFile.Image"), System.Drawing.Image)
        Me.tsbReloadInputFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbReloadInputFile.Name = "tsbReloadInputFile"
        Me.tsbReloadInputFile.Size = New System.Drawing.Size(23, 22)
        Me.tsbReloadInputFile.Text = "ToolStripButton1"
        Me.tsbReloadInputFile.ToolTipText = "Reload same input file."
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 49)
        Me.SplitContainer1.Margin = New System.Windows.Forms.Padding(2)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Chart1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.StatusStrip1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.RichTextBox1)
        Me.SplitContainer1.Size = New System.Drawing.Size(1064, 402)
        Me.SplitContainer1.SplitterDistance = 279
        Me.SplitContainer1.SplitterWidth = 3
        Me.SplitContainer1.TabIndex = 5
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabelX, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabelY})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 257)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1064, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(17, 17)
        Me.ToolStripStatusLabel1.Text = "X:"
        '
        'ToolStripStatusLabelX
        '
        Me.ToolStripStatusLabelX.Name = "ToolStripStatusLabelX"
        Me.ToolStripStatusLabelX.Size = New System.Drawing.Size(40, 17)
        Me.ToolStripStatusLabelX.Text = "           "
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(17, 17)
        Me.ToolStripStatusLabel2.Text = "Y:"
        '
        'ToolStripStatusLabelY
        '
        Me.ToolStripStatusLabelY.Name = "ToolStripStatusLabelY"
        Me.ToolStripStatusLabelY.Size = New System.Drawing.Size(28, 17)
        Me.ToolStripStatusLabelY.Text = "       "
        '
        'SaveInputFileDialog
        '
        Me.SaveInputFileDialog.Title = "Save Input File"
        '
        'CrossSectionDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1064, 451)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "CrossSectionDisplay"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenInputFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveOutputFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveOutputFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents WindowToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintSetupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MicrostationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbWindowZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbWindowReset As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbWindowBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbSpecifyPassiveWedge As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tsbResetGraphics As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveInputFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents RunFS004InParallelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UserGuideToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CIDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IBBISSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LMN830ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveInputFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutSELLANOStabilityWithUpliftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelX As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelY As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsbReloadInputFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents OffsetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RangeScanToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MississippiRiverRevetmentsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MississippiRiverLeveesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AtchafalyaRiverRevetmentsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AtchafalyaBasinToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScanCurrentToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UPLFilesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SPMFilesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TestToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddBermToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToUPLToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToSPMToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddCutToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToUPLToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToSPMToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RangeScanPlotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OtherToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem

End Class
