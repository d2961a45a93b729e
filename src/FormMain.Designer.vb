Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents BGWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents TimerPlay As System.Windows.Forms.Timer
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents imX As AxPolyImageProLib.AxImageBox2
    Friend WithEvents TrackBarTime As System.Windows.Forms.TrackBar
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButtonStepBackwards As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonFastBackwards As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonPlay As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonFastForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents StepForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents imCh4 As AxPolyImageProLib.AxImageBox2
    Friend WithEvents imCh3 As AxPolyImageProLib.AxImageBox2
    Friend WithEvents imCh2 As AxPolyImageProLib.AxImageBox2
    Friend WithEvents imCh1 As AxPolyImageProLib.AxImageBox2
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripStatusLabelStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelImage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelRelativeTimeMinutes As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelNumber As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelRelativeTimeHours As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabelRelativeTimeSeconds As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents TrackBarZoom As System.Windows.Forms.TrackBar
    Friend WithEvents TrackBarGammaCh1 As System.Windows.Forms.TrackBar
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents CheckBoxChannel4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxChannel3 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxChannel2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxChannel1 As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim ChartArea2 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Series5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.CheckBoxZoomInterpolation = New System.Windows.Forms.CheckBox()
        Me.CheckBoxZoom = New System.Windows.Forms.CheckBox()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuExportImageToTiff = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripComboBoxSharpCh1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxSharpCh2 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxSharpCh3 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxSharpCh4 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripComboBoxNoiseCh1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxNoiseCh2 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxNoiseCh3 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxNoiseCh4 = New System.Windows.Forms.ToolStripComboBox()
        Me.RangeBar4 = New Zzzz.ZzzzRangeBar()
        Me.RangeBar3 = New Zzzz.ZzzzRangeBar()
        Me.RangeBar2 = New Zzzz.ZzzzRangeBar()
        Me.RangeBar1 = New Zzzz.ZzzzRangeBar()
        Me.TrackBarGammaCh4 = New System.Windows.Forms.TrackBar()
        Me.TrackBarGammaCh3 = New System.Windows.Forms.TrackBar()
        Me.TrackBarGammaCh2 = New System.Windows.Forms.TrackBar()
        Me.CheckBoxOverlay = New System.Windows.Forms.CheckBox()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.ButtonGamma4 = New System.Windows.Forms.Button()
        Me.ButtonGamma3 = New System.Windows.Forms.Button()
        Me.ButtonGamma2 = New System.Windows.Forms.Button()
        Me.ButtonGamma1 = New System.Windows.Forms.Button()
        Me.ButtonRange4 = New System.Windows.Forms.Button()
        Me.ButtonRange3 = New System.Windows.Forms.Button()
        Me.ButtonRange2 = New System.Windows.Forms.Button()
        Me.ButtonRange1 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabToolCount = New System.Windows.Forms.TabPage()
        Me.TabToolArea = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.RadioButtonC4 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonC3 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonC2 = New System.Windows.Forms.RadioButton()
        Me.RadioButtonC1 = New System.Windows.Forms.RadioButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.RadioButtonCRemove = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCAdd = New System.Windows.Forms.RadioButton()
        Me.LabelC1 = New System.Windows.Forms.Label()
        Me.ButtonC1 = New System.Windows.Forms.Button()
        Me.ButtonRemoveSpotsAll = New System.Windows.Forms.Button()
        Me.ButtonRemoveSpotsFrame = New System.Windows.Forms.Button()
        Me.ButtonC4 = New System.Windows.Forms.Button()
        Me.ButtonC3 = New System.Windows.Forms.Button()
        Me.ButtonC2 = New System.Windows.Forms.Button()
        Me.LabelC4 = New System.Windows.Forms.Label()
        Me.LabelC3 = New System.Windows.Forms.Label()
        Me.LabelC2 = New System.Windows.Forms.Label()
        Me.ChartCount = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.CheckBoxCAccumulated = New System.Windows.Forms.CheckBox()
        Me.CheckBoxViewCounts = New System.Windows.Forms.CheckBox()
        Me.CheckBoxCrop = New System.Windows.Forms.CheckBox()
        Me.ButtonCopyCounts = New System.Windows.Forms.Button()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OriginalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GreyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PictureBoxLUT1 = New System.Windows.Forms.PictureBox()
        Me.PictureBoxLUT4 = New System.Windows.Forms.PictureBox()
        Me.PictureBoxLUT3 = New System.Windows.Forms.PictureBox()
        Me.PictureBoxLUT2 = New System.Windows.Forms.PictureBox()
        Me.RedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BlueToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GreenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CyanToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MagentaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.YellowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FireToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedHotToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PictureBoxBrush = New System.Windows.Forms.PictureBox()
        Me.NumericUpDownBrushSize = New System.Windows.Forms.NumericUpDown()
        Me.ButtonRemoveAreaAll = New System.Windows.Forms.Button()
        Me.ButtonRemoveAreaFrame = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.RadioButtonARemove = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAAdd = New System.Windows.Forms.RadioButton()
        Me.ChartArea = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CheckBoxCLiveGraph = New System.Windows.Forms.CheckBox()
        Me.CheckBoxALiveGraph = New System.Windows.Forms.CheckBox()
        Me.TimerMouseUp = New System.Windows.Forms.Timer(Me.components)
        Me.ButtonCopyArea = New System.Windows.Forms.Button()
        Me.ButtonGridArea = New System.Windows.Forms.Button()
        Me.ButtonGridCount = New System.Windows.Forms.Button()
        Me.PictureBoxLUT6 = New System.Windows.Forms.PictureBox()
        Me.PictureBoxLUT5 = New System.Windows.Forms.PictureBox()
        Me.ButtonRange6 = New System.Windows.Forms.Button()
        Me.ButtonRange5 = New System.Windows.Forms.Button()
        Me.RangeBar5 = New Zzzz.ZzzzRangeBar()
        Me.RangeBar6 = New Zzzz.ZzzzRangeBar()
        Me.CheckBoxChannel6 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxChannel5 = New System.Windows.Forms.CheckBox()
        Me.imCh6 = New AxPolyImageProLib.AxImageBox2()
        Me.imCh5 = New AxPolyImageProLib.AxImageBox2()
        Me.ButtonGamma6 = New System.Windows.Forms.Button()
        Me.TrackBarGammaCh6 = New System.Windows.Forms.TrackBar()
        Me.ButtonGamma5 = New System.Windows.Forms.Button()
        Me.TrackBarGammaCh5 = New System.Windows.Forms.TrackBar()
        Me.ToolStripComboBoxSharpCh5 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxSharpCh6 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxNoiseCh5 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxNoiseCh6 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImagePropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.NumericUpDownATransparency = New System.Windows.Forms.NumericUpDown()
        Me.ComboBoxAColor = New System.Windows.Forms.ComboBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.ButtonMovieCancel = New System.Windows.Forms.Button()
        Me.ButtonMovieExport = New System.Windows.Forms.Button()
        Me.ListBoxLog = New System.Windows.Forms.ListBox()
        Me.cmbTune = New System.Windows.Forms.ComboBox()
        Me.cmbPreset = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbProfile = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.cmbMovieSize = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NumericUpDownExportMovie2 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDownExportMovie1 = New System.Windows.Forms.NumericUpDown()
        Me.RadioButtonMovieRange = New System.Windows.Forms.RadioButton()
        Me.RadioButtonMovieFull = New System.Windows.Forms.RadioButton()
        Me.NumericUpDownMovieFPS = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CheckBoxViewArea = New System.Windows.Forms.CheckBox()
        Me.TrackBarZ = New System.Windows.Forms.TrackBar()
        Me.CheckBoxProjectionZ = New System.Windows.Forms.CheckBox()
        Me.RadioButtonProjMax = New System.Windows.Forms.RadioButton()
        Me.RadioButtonProjVar = New System.Windows.Forms.RadioButton()
        Me.ToolStripDropDownButton3 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.ComboBoxPlugins = New System.Windows.Forms.ComboBox()
        Me.LabelPluginTitle = New System.Windows.Forms.Label()
        Me.ButtonPluginRun = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBoxPluginLog = New System.Windows.Forms.TextBox()
        Me.PictureBoxProgress = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        'The ROI sizes get their text before the handlers are wired: each handler reads the other box.
        Me.ToolStripComboBoxROIWidth = New System.Windows.Forms.ToolStripComboBox() With {.Text = "100"}
        Me.ToolStripMenuItemSetROI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripComboBoxRoiHeight = New System.Windows.Forms.ToolStripComboBox() With {.Text = "100"}
        Me.ToolStripDropDownButton4 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripComboBoxBlurCh1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxBlurCh2 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxBlurCh3 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxBlurCh4 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxBlurCh5 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripComboBoxBlurCh6 = New System.Windows.Forms.ToolStripComboBox()
        Me.CheckBoxScriptsUseT = New System.Windows.Forms.CheckBox()
        Me.Button3D = New System.Windows.Forms.Button()
        Me.BGWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.TabPageMeasure = New System.Windows.Forms.TabPage()
        Me.CheckBoxViewMeasurements = New System.Windows.Forms.CheckBox()
        Me.ButtonRemoveMeasurementsAll = New System.Windows.Forms.Button()
        Me.ButtonRemoveMeasurementsFrame = New System.Windows.Forms.Button()
        Me.ButtonGridMeasure = New System.Windows.Forms.Button()
        Me.ButtonCopyMeasurements = New System.Windows.Forms.Button()
        Me.ToolStripM = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonMSelect = New System.Windows.Forms.ToolStripButton()
        Me.ImageList3 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolStripButtonMText = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonMLine = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonMRectangle = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonMEllipse = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.ComboBoxMColor = New ColorPickerLib.gColorComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ComboBoxMLineWidth = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ComboBoxMTextSize = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ButtonRemoveMeasurement = New System.Windows.Forms.Button()
        Me.mnuExportAllImagesToTiff = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.FolderBrowserDialogExportAll = New System.Windows.Forms.FolderBrowserDialog()
        Me.SaveFileDialog2 = New System.Windows.Forms.SaveFileDialog()
        Me.mnuExportImageToLIF = New System.Windows.Forms.ToolStripMenuItem()
        Me.BGWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.TimerPlay = New System.Windows.Forms.Timer(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.imX = New AxPolyImageProLib.AxImageBox2()
        Me.TrackBarTime = New System.Windows.Forms.TrackBar()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.LabelInfo = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButtonStepBackwards = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonFastBackwards = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonPlay = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonStop = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonFastForward = New System.Windows.Forms.ToolStripButton()
        Me.StepForward = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButtonPause = New System.Windows.Forms.ToolStripButton()
        Me.imCh4 = New AxPolyImageProLib.AxImageBox2()
        Me.imCh3 = New AxPolyImageProLib.AxImageBox2()
        Me.imCh2 = New AxPolyImageProLib.AxImageBox2()
        Me.imCh1 = New AxPolyImageProLib.AxImageBox2()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripStatusLabelStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelImage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelRelativeTimeMinutes = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelNumber = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelRelativeTimeHours = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabelRelativeTimeSeconds = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TrackBarZoom = New System.Windows.Forms.TrackBar()
        Me.TrackBarGammaCh1 = New System.Windows.Forms.TrackBar()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.CheckBoxChannel4 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxChannel3 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxChannel2 = New System.Windows.Forms.CheckBox()
        Me.CheckBoxChannel1 = New System.Windows.Forms.CheckBox()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabToolCount.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabToolArea.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.TabPageMeasure.SuspendLayout()
        Me.ToolStripM.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.Images.Add("folder", New System.Drawing.Bitmap(16, 16))
        Me.ImageList1.Images.Add("image", New System.Drawing.Bitmap(16, 16))
        Me.ImageList1.Images.Add("images", New System.Drawing.Bitmap(16, 16))
        Me.ImageList1.Images.Add("film", New System.Drawing.Bitmap(16, 16))
        '
        'ImageList2
        '
        Me.ImageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList2.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList2.Images.Add("OverlayNo", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("OverlayYes", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("RangeFull", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("RangeImage", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("Spare4", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("Spare5", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("CropOn", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("CropOff", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("ProjectionOff", New System.Drawing.Bitmap(16, 16))
        Me.ImageList2.Images.Add("ProjectionOn", New System.Drawing.Bitmap(16, 16))
        '
        'ImageList3
        '
        Me.ImageList3.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList3.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList3.Images.Add("Select", New System.Drawing.Bitmap(16, 16))
        Me.ImageList3.Images.Add("Text", New System.Drawing.Bitmap(16, 16))
        Me.ImageList3.Images.Add("Line", New System.Drawing.Bitmap(16, 16))
        Me.ImageList3.Images.Add("Rectangle", New System.Drawing.Bitmap(16, 16))
        Me.ImageList3.Images.Add("Ellipse", New System.Drawing.Bitmap(16, 16))
        '
        'TimerPlay
        '
        Me.TimerPlay.Interval = 100
        '
        'TimerMouseUp
        '
        Me.TimerMouseUp.Interval = 50
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Leica files (*.lif;*.xlef)|*.lif;*.xlef|LIF files (*.lif)|*.lif|XLEF files (*.xlef)|*.xlef"
        Me.OpenFileDialog1.Title = "Open File"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "tif"
        Me.SaveFileDialog1.Filter = "TIFF files (*.tif)|*.tif"
        Me.SaveFileDialog1.Title = "Export Image to TIFF"
        '
        'SaveFileDialog2
        '
        Me.SaveFileDialog2.DefaultExt = "lif"
        Me.SaveFileDialog2.Filter = "LIF files (*.lif)|*.lif"
        Me.SaveFileDialog2.Title = "Export Image to LIF"
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.Description = "Open Folder"
        '
        'FolderBrowserDialogExportAll
        '
        Me.FolderBrowserDialogExportAll.Description = "Export all images to TIFF"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripButton5, Me.ToolStripSeparator1, Me.ToolStripButton2, Me.ToolStripSeparator2, Me.ToolStripDropDownButton1, Me.ToolStripDropDownButton2, Me.ToolStripDropDownButton4, Me.ToolStripSeparator3, Me.ToolStripDropDownButton3})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1264, 25)
        Me.ToolStrip1.Text = "ToolStrip1"
        Me.ToolStrip1.TabIndex = 0
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Text = "Open File"
        Me.ToolStripButton1.ToolTipText = "Open a LIF or XLEF file"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Text = "Open Folder"
        Me.ToolStripButton5.ToolTipText = "Open a folder of images"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Text = "Settings"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripComboBoxSharpCh1, Me.ToolStripComboBoxSharpCh2, Me.ToolStripComboBoxSharpCh3, Me.ToolStripComboBoxSharpCh4, Me.ToolStripComboBoxSharpCh5, Me.ToolStripComboBoxSharpCh6})
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Text = "Sharpen"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Enabled = False
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "Sharpen, Channel 1 to 6"
        '
        'ToolStripComboBoxSharpCh1
        '
        Me.ToolStripComboBoxSharpCh1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxSharpCh1.Items.AddRange(New Object() {"Off", "10", "15", "20", "25", "30", "35"})
        Me.ToolStripComboBoxSharpCh1.Name = "ToolStripComboBoxSharpCh1"
        Me.ToolStripComboBoxSharpCh1.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxSharpCh1.ToolTipText = "Channel 1"
        Me.ToolStripComboBoxSharpCh1.SelectedIndex = 0
        '
        'ToolStripComboBoxSharpCh2
        '
        Me.ToolStripComboBoxSharpCh2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxSharpCh2.Items.AddRange(New Object() {"Off", "10", "15", "20", "25", "30", "35"})
        Me.ToolStripComboBoxSharpCh2.Name = "ToolStripComboBoxSharpCh2"
        Me.ToolStripComboBoxSharpCh2.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxSharpCh2.ToolTipText = "Channel 2"
        Me.ToolStripComboBoxSharpCh2.SelectedIndex = 0
        '
        'ToolStripComboBoxSharpCh3
        '
        Me.ToolStripComboBoxSharpCh3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxSharpCh3.Items.AddRange(New Object() {"Off", "10", "15", "20", "25", "30", "35"})
        Me.ToolStripComboBoxSharpCh3.Name = "ToolStripComboBoxSharpCh3"
        Me.ToolStripComboBoxSharpCh3.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxSharpCh3.ToolTipText = "Channel 3"
        Me.ToolStripComboBoxSharpCh3.SelectedIndex = 0
        '
        'ToolStripComboBoxSharpCh4
        '
        Me.ToolStripComboBoxSharpCh4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxSharpCh4.Items.AddRange(New Object() {"Off", "10", "15", "20", "25", "30", "35"})
        Me.ToolStripComboBoxSharpCh4.Name = "ToolStripComboBoxSharpCh4"
        Me.ToolStripComboBoxSharpCh4.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxSharpCh4.ToolTipText = "Channel 4"
        Me.ToolStripComboBoxSharpCh4.SelectedIndex = 0
        '
        'ToolStripComboBoxSharpCh5
        '
        Me.ToolStripComboBoxSharpCh5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxSharpCh5.Items.AddRange(New Object() {"Off", "10", "15", "20", "25", "30", "35"})
        Me.ToolStripComboBoxSharpCh5.Name = "ToolStripComboBoxSharpCh5"
        Me.ToolStripComboBoxSharpCh5.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxSharpCh5.ToolTipText = "Channel 5"
        Me.ToolStripComboBoxSharpCh5.SelectedIndex = 0
        '
        'ToolStripComboBoxSharpCh6
        '
        Me.ToolStripComboBoxSharpCh6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxSharpCh6.Items.AddRange(New Object() {"Off", "10", "15", "20", "25", "30", "35"})
        Me.ToolStripComboBoxSharpCh6.Name = "ToolStripComboBoxSharpCh6"
        Me.ToolStripComboBoxSharpCh6.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxSharpCh6.ToolTipText = "Channel 6"
        Me.ToolStripComboBoxSharpCh6.SelectedIndex = 0
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripComboBoxNoiseCh1, Me.ToolStripComboBoxNoiseCh2, Me.ToolStripComboBoxNoiseCh3, Me.ToolStripComboBoxNoiseCh4, Me.ToolStripComboBoxNoiseCh5, Me.ToolStripComboBoxNoiseCh6})
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        Me.ToolStripDropDownButton2.Text = "Noise"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Enabled = False
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Text = "Median Filter, Channel 1 to 6"
        '
        'ToolStripComboBoxNoiseCh1
        '
        Me.ToolStripComboBoxNoiseCh1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxNoiseCh1.Items.AddRange(New Object() {"Off", "1", "2", "3"})
        Me.ToolStripComboBoxNoiseCh1.Name = "ToolStripComboBoxNoiseCh1"
        Me.ToolStripComboBoxNoiseCh1.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxNoiseCh1.ToolTipText = "Channel 1"
        Me.ToolStripComboBoxNoiseCh1.SelectedIndex = 0
        '
        'ToolStripComboBoxNoiseCh2
        '
        Me.ToolStripComboBoxNoiseCh2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxNoiseCh2.Items.AddRange(New Object() {"Off", "1", "2", "3"})
        Me.ToolStripComboBoxNoiseCh2.Name = "ToolStripComboBoxNoiseCh2"
        Me.ToolStripComboBoxNoiseCh2.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxNoiseCh2.ToolTipText = "Channel 2"
        Me.ToolStripComboBoxNoiseCh2.SelectedIndex = 0
        '
        'ToolStripComboBoxNoiseCh3
        '
        Me.ToolStripComboBoxNoiseCh3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxNoiseCh3.Items.AddRange(New Object() {"Off", "1", "2", "3"})
        Me.ToolStripComboBoxNoiseCh3.Name = "ToolStripComboBoxNoiseCh3"
        Me.ToolStripComboBoxNoiseCh3.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxNoiseCh3.ToolTipText = "Channel 3"
        Me.ToolStripComboBoxNoiseCh3.SelectedIndex = 0
        '
        'ToolStripComboBoxNoiseCh4
        '
        Me.ToolStripComboBoxNoiseCh4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxNoiseCh4.Items.AddRange(New Object() {"Off", "1", "2", "3"})
        Me.ToolStripComboBoxNoiseCh4.Name = "ToolStripComboBoxNoiseCh4"
        Me.ToolStripComboBoxNoiseCh4.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxNoiseCh4.ToolTipText = "Channel 4"
        Me.ToolStripComboBoxNoiseCh4.SelectedIndex = 0
        '
        'ToolStripComboBoxNoiseCh5
        '
        Me.ToolStripComboBoxNoiseCh5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxNoiseCh5.Items.AddRange(New Object() {"Off", "1", "2", "3"})
        Me.ToolStripComboBoxNoiseCh5.Name = "ToolStripComboBoxNoiseCh5"
        Me.ToolStripComboBoxNoiseCh5.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxNoiseCh5.ToolTipText = "Channel 5"
        Me.ToolStripComboBoxNoiseCh5.SelectedIndex = 0
        '
        'ToolStripComboBoxNoiseCh6
        '
        Me.ToolStripComboBoxNoiseCh6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxNoiseCh6.Items.AddRange(New Object() {"Off", "1", "2", "3"})
        Me.ToolStripComboBoxNoiseCh6.Name = "ToolStripComboBoxNoiseCh6"
        Me.ToolStripComboBoxNoiseCh6.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxNoiseCh6.ToolTipText = "Channel 6"
        Me.ToolStripComboBoxNoiseCh6.SelectedIndex = 0
        '
        'ToolStripDropDownButton4
        '
        Me.ToolStripDropDownButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton4.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripComboBoxBlurCh1, Me.ToolStripComboBoxBlurCh2, Me.ToolStripComboBoxBlurCh3, Me.ToolStripComboBoxBlurCh4, Me.ToolStripComboBoxBlurCh5, Me.ToolStripComboBoxBlurCh6})
        Me.ToolStripDropDownButton4.Name = "ToolStripDropDownButton4"
        Me.ToolStripDropDownButton4.Text = "Blur"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Enabled = False
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Text = "Blur, Channel 1 to 6"
        '
        'ToolStripComboBoxBlurCh1
        '
        Me.ToolStripComboBoxBlurCh1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxBlurCh1.Items.AddRange(New Object() {"Off", "1", "2", "3", "4", "5"})
        Me.ToolStripComboBoxBlurCh1.Name = "ToolStripComboBoxBlurCh1"
        Me.ToolStripComboBoxBlurCh1.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxBlurCh1.ToolTipText = "Channel 1"
        Me.ToolStripComboBoxBlurCh1.SelectedIndex = 0
        '
        'ToolStripComboBoxBlurCh2
        '
        Me.ToolStripComboBoxBlurCh2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxBlurCh2.Items.AddRange(New Object() {"Off", "1", "2", "3", "4", "5"})
        Me.ToolStripComboBoxBlurCh2.Name = "ToolStripComboBoxBlurCh2"
        Me.ToolStripComboBoxBlurCh2.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxBlurCh2.ToolTipText = "Channel 2"
        Me.ToolStripComboBoxBlurCh2.SelectedIndex = 0
        '
        'ToolStripComboBoxBlurCh3
        '
        Me.ToolStripComboBoxBlurCh3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxBlurCh3.Items.AddRange(New Object() {"Off", "1", "2", "3", "4", "5"})
        Me.ToolStripComboBoxBlurCh3.Name = "ToolStripComboBoxBlurCh3"
        Me.ToolStripComboBoxBlurCh3.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxBlurCh3.ToolTipText = "Channel 3"
        Me.ToolStripComboBoxBlurCh3.SelectedIndex = 0
        '
        'ToolStripComboBoxBlurCh4
        '
        Me.ToolStripComboBoxBlurCh4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxBlurCh4.Items.AddRange(New Object() {"Off", "1", "2", "3", "4", "5"})
        Me.ToolStripComboBoxBlurCh4.Name = "ToolStripComboBoxBlurCh4"
        Me.ToolStripComboBoxBlurCh4.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxBlurCh4.ToolTipText = "Channel 4"
        Me.ToolStripComboBoxBlurCh4.SelectedIndex = 0
        '
        'ToolStripComboBoxBlurCh5
        '
        Me.ToolStripComboBoxBlurCh5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxBlurCh5.Items.AddRange(New Object() {"Off", "1", "2", "3", "4", "5"})
        Me.ToolStripComboBoxBlurCh5.Name = "ToolStripComboBoxBlurCh5"
        Me.ToolStripComboBoxBlurCh5.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxBlurCh5.ToolTipText = "Channel 5"
        Me.ToolStripComboBoxBlurCh5.SelectedIndex = 0
        '
        'ToolStripComboBoxBlurCh6
        '
        Me.ToolStripComboBoxBlurCh6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxBlurCh6.Items.AddRange(New Object() {"Off", "1", "2", "3", "4", "5"})
        Me.ToolStripComboBoxBlurCh6.Name = "ToolStripComboBoxBlurCh6"
        Me.ToolStripComboBoxBlurCh6.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxBlurCh6.ToolTipText = "Channel 6"
        Me.ToolStripComboBoxBlurCh6.SelectedIndex = 0
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'ToolStripDropDownButton3
        '
        Me.ToolStripDropDownButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem, Me.ToolStripSeparator5, Me.AboutToolStripMenuItem})
        Me.ToolStripDropDownButton3.Name = "ToolStripDropDownButton3"
        Me.ToolStripDropDownButton3.Text = "Help"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 858)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1264, 22)
        Me.StatusStrip1.Text = "StatusStrip1"
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelStatus, Me.ToolStripStatusLabelImage, Me.ToolStripStatusLabelNumber, Me.ToolStripStatusLabelTime, Me.ToolStripStatusLabelRelativeTimeHours, Me.ToolStripStatusLabelRelativeTimeMinutes, Me.ToolStripStatusLabelRelativeTimeSeconds})
        '
        'ToolStripStatusLabelStatus
        '
        Me.ToolStripStatusLabelStatus.Name = "ToolStripStatusLabelStatus"
        Me.ToolStripStatusLabelStatus.Text = "Ready"
        '
        'ToolStripStatusLabelImage
        '
        Me.ToolStripStatusLabelImage.Spring = True
        Me.ToolStripStatusLabelImage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabelImage.Name = "ToolStripStatusLabelImage"
        Me.ToolStripStatusLabelImage.Text = ""
        '
        'ToolStripStatusLabelNumber
        '
        Me.ToolStripStatusLabelNumber.Name = "ToolStripStatusLabelNumber"
        Me.ToolStripStatusLabelNumber.Text = ""
        '
        'ToolStripStatusLabelTime
        '
        Me.ToolStripStatusLabelTime.Name = "ToolStripStatusLabelTime"
        Me.ToolStripStatusLabelTime.Text = ""
        '
        'ToolStripStatusLabelRelativeTimeHours
        '
        Me.ToolStripStatusLabelRelativeTimeHours.Name = "ToolStripStatusLabelRelativeTimeHours"
        Me.ToolStripStatusLabelRelativeTimeHours.Text = ""
        '
        'ToolStripStatusLabelRelativeTimeMinutes
        '
        Me.ToolStripStatusLabelRelativeTimeMinutes.Name = "ToolStripStatusLabelRelativeTimeMinutes"
        Me.ToolStripStatusLabelRelativeTimeMinutes.Text = ""
        '
        'ToolStripStatusLabelRelativeTimeSeconds
        '
        Me.ToolStripStatusLabelRelativeTimeSeconds.Name = "ToolStripStatusLabelRelativeTimeSeconds"
        Me.ToolStripStatusLabelRelativeTimeSeconds.Text = ""
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImagePropertiesToolStripMenuItem, Me.ToolStripSeparator4, Me.mnuExportImageToTiff, Me.mnuExportAllImagesToTiff, Me.ToolStripSeparator6, Me.mnuExportImageToLIF})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'ImagePropertiesToolStripMenuItem
        '
        Me.ImagePropertiesToolStripMenuItem.Name = "ImagePropertiesToolStripMenuItem"
        Me.ImagePropertiesToolStripMenuItem.Text = "Image Properties"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'mnuExportImageToTiff
        '
        Me.mnuExportImageToTiff.Name = "mnuExportImageToTiff"
        Me.mnuExportImageToTiff.Text = "Export Image to TIFF"
        '
        'mnuExportAllImagesToTiff
        '
        Me.mnuExportAllImagesToTiff.Name = "mnuExportAllImagesToTiff"
        Me.mnuExportAllImagesToTiff.Text = "Export All Images to TIFF"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        '
        'mnuExportImageToLIF
        '
        Me.mnuExportImageToLIF.Name = "mnuExportImageToLIF"
        Me.mnuExportImageToLIF.Text = "Export Image to LIF"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OriginalToolStripMenuItem, Me.GreyToolStripMenuItem, Me.RedToolStripMenuItem, Me.GreenToolStripMenuItem, Me.BlueToolStripMenuItem, Me.CyanToolStripMenuItem, Me.MagentaToolStripMenuItem, Me.YellowToolStripMenuItem, Me.FireToolStripMenuItem, Me.IceToolStripMenuItem, Me.RedHotToolStripMenuItem})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        '
        'OriginalToolStripMenuItem
        '
        Me.OriginalToolStripMenuItem.Name = "OriginalToolStripMenuItem"
        Me.OriginalToolStripMenuItem.Text = "Original"
        '
        'GreyToolStripMenuItem
        '
        Me.GreyToolStripMenuItem.Name = "GreyToolStripMenuItem"
        Me.GreyToolStripMenuItem.Text = "Grey"
        '
        'RedToolStripMenuItem
        '
        Me.RedToolStripMenuItem.Name = "RedToolStripMenuItem"
        Me.RedToolStripMenuItem.Text = "Red"
        '
        'GreenToolStripMenuItem
        '
        Me.GreenToolStripMenuItem.Name = "GreenToolStripMenuItem"
        Me.GreenToolStripMenuItem.Text = "Green"
        '
        'BlueToolStripMenuItem
        '
        Me.BlueToolStripMenuItem.Name = "BlueToolStripMenuItem"
        Me.BlueToolStripMenuItem.Text = "Blue"
        '
        'CyanToolStripMenuItem
        '
        Me.CyanToolStripMenuItem.Name = "CyanToolStripMenuItem"
        Me.CyanToolStripMenuItem.Text = "Cyan"
        '
        'MagentaToolStripMenuItem
        '
        Me.MagentaToolStripMenuItem.Name = "MagentaToolStripMenuItem"
        Me.MagentaToolStripMenuItem.Text = "Magenta"
        '
        'YellowToolStripMenuItem
        '
        Me.YellowToolStripMenuItem.Name = "YellowToolStripMenuItem"
        Me.YellowToolStripMenuItem.Text = "Yellow"
        '
        'FireToolStripMenuItem
        '
        Me.FireToolStripMenuItem.Name = "FireToolStripMenuItem"
        Me.FireToolStripMenuItem.Text = "Fire"
        '
        'IceToolStripMenuItem
        '
        Me.IceToolStripMenuItem.Name = "IceToolStripMenuItem"
        Me.IceToolStripMenuItem.Text = "Ice"
        '
        'RedHotToolStripMenuItem
        '
        Me.RedHotToolStripMenuItem.Name = "RedHotToolStripMenuItem"
        Me.RedHotToolStripMenuItem.Text = "Red Hot"
        '
        'ContextMenuStrip3
        '
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripComboBoxROIWidth, Me.ToolStripComboBoxRoiHeight, Me.ToolStripMenuItemSetROI})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip3"
        '
        'ToolStripComboBoxROIWidth
        '
        Me.ToolStripComboBoxROIWidth.Items.AddRange(New Object() {"32", "64", "100", "128", "256", "512"})
        Me.ToolStripComboBoxROIWidth.Name = "ToolStripComboBoxROIWidth"
        Me.ToolStripComboBoxROIWidth.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxROIWidth.ToolTipText = "ROI Width"
        '
        'ToolStripComboBoxRoiHeight
        '
        Me.ToolStripComboBoxRoiHeight.Items.AddRange(New Object() {"32", "64", "100", "128", "256", "512"})
        Me.ToolStripComboBoxRoiHeight.Name = "ToolStripComboBoxRoiHeight"
        Me.ToolStripComboBoxRoiHeight.Size = New System.Drawing.Size(121, 23)
        Me.ToolStripComboBoxRoiHeight.ToolTipText = "ROI Height"
        '
        'ToolStripMenuItemSetROI
        '
        Me.ToolStripMenuItemSetROI.Name = "ToolStripMenuItemSetROI"
        Me.ToolStripMenuItemSetROI.Text = "Set ROI"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 25)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.imCh1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.imCh2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.imCh3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.imCh4)
        Me.SplitContainer1.Panel1.Controls.Add(Me.imCh5)
        Me.SplitContainer1.Panel1.Controls.Add(Me.imCh6)
        Me.SplitContainer1.Panel1.Controls.Add(Me.imX)
        Me.SplitContainer1.Panel1.Controls.Add(Me.TrackBarTime)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ToolStrip2)
        Me.SplitContainer1.Panel1.Controls.Add(Me.LabelInfo)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TreeView1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxChannel1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBoxLUT1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RangeBar1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonRange1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarGammaCh1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonGamma1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxChannel2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBoxLUT2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RangeBar2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonRange2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarGammaCh2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonGamma2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxChannel3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBoxLUT3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RangeBar3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonRange3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarGammaCh3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonGamma3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxChannel4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBoxLUT4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RangeBar4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonRange4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarGammaCh4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonGamma4)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxChannel5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBoxLUT5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RangeBar5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonRange5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarGammaCh5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonGamma5)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxChannel6)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBoxLUT6)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RangeBar6)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonRange6)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarGammaCh6)
        Me.SplitContainer1.Panel2.Controls.Add(Me.ButtonGamma6)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxOverlay)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxCrop)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxZoom)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarZoom)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxZoomInterpolation)
        Me.SplitContainer1.Panel2.Controls.Add(Me.CheckBoxProjectionZ)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TrackBarZ)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RadioButtonProjMax)
        Me.SplitContainer1.Panel2.Controls.Add(Me.RadioButtonProjVar)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button3D)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBoxProgress)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TabControl1)
        Me.SplitContainer1.Size = New System.Drawing.Size(1264, 833)
        Me.SplitContainer1.SplitterDistance = 860
        Me.SplitContainer1.TabIndex = 1
        '
        'imCh1
        '
        Me.imCh1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.imCh1.BackColor = System.Drawing.Color.Black
        Me.imCh1.Location = New System.Drawing.Point(3, 3)
        Me.imCh1.Name = "imCh1"
        Me.imCh1.Size = New System.Drawing.Size(854, 740)
        Me.imCh1.TabIndex = 0
        '
        'imCh2
        '
        Me.imCh2.ContextMenuStrip = Me.ContextMenuStrip1
        Me.imCh2.BackColor = System.Drawing.Color.Black
        Me.imCh2.Location = New System.Drawing.Point(3, 3)
        Me.imCh2.Name = "imCh2"
        Me.imCh2.Size = New System.Drawing.Size(854, 740)
        Me.imCh2.TabIndex = 1
        '
        'imCh3
        '
        Me.imCh3.ContextMenuStrip = Me.ContextMenuStrip1
        Me.imCh3.BackColor = System.Drawing.Color.Black
        Me.imCh3.Location = New System.Drawing.Point(3, 3)
        Me.imCh3.Name = "imCh3"
        Me.imCh3.Size = New System.Drawing.Size(854, 740)
        Me.imCh3.TabIndex = 2
        '
        'imCh4
        '
        Me.imCh4.ContextMenuStrip = Me.ContextMenuStrip1
        Me.imCh4.BackColor = System.Drawing.Color.Black
        Me.imCh4.Location = New System.Drawing.Point(3, 3)
        Me.imCh4.Name = "imCh4"
        Me.imCh4.Size = New System.Drawing.Size(854, 740)
        Me.imCh4.TabIndex = 3
        '
        'imCh5
        '
        Me.imCh5.ContextMenuStrip = Me.ContextMenuStrip1
        Me.imCh5.BackColor = System.Drawing.Color.Black
        Me.imCh5.Location = New System.Drawing.Point(3, 3)
        Me.imCh5.Name = "imCh5"
        Me.imCh5.Size = New System.Drawing.Size(854, 740)
        Me.imCh5.TabIndex = 4
        '
        'imCh6
        '
        Me.imCh6.ContextMenuStrip = Me.ContextMenuStrip1
        Me.imCh6.BackColor = System.Drawing.Color.Black
        Me.imCh6.Location = New System.Drawing.Point(3, 3)
        Me.imCh6.Name = "imCh6"
        Me.imCh6.Size = New System.Drawing.Size(854, 740)
        Me.imCh6.TabIndex = 5
        '
        'imX
        '
        Me.imX.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imX.ContextMenuStrip = Me.ContextMenuStrip1
        Me.imX.BackColor = System.Drawing.Color.Black
        Me.imX.Location = New System.Drawing.Point(3, 3)
        Me.imX.Name = "imX"
        Me.imX.Size = New System.Drawing.Size(854, 740)
        Me.imX.TabIndex = 6
        '
        'TrackBarTime
        '
        Me.TrackBarTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBarTime.Maximum = 0
        Me.TrackBarTime.Location = New System.Drawing.Point(3, 746)
        Me.TrackBarTime.Name = "TrackBarTime"
        Me.TrackBarTime.Size = New System.Drawing.Size(854, 45)
        Me.TrackBarTime.TabIndex = 7
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Location = New System.Drawing.Point(3, 795)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(300, 25)
        Me.ToolStrip2.Text = "ToolStrip2"
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButtonStop, Me.ToolStripButtonFastBackwards, Me.ToolStripButtonStepBackwards, Me.ToolStripButtonPause, Me.ToolStripButtonPlay, Me.StepForward, Me.ToolStripButtonFastForward})
        Me.ToolStrip2.TabIndex = 8
        '
        'ToolStripButtonStop
        '
        Me.ToolStripButtonStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonStop.Name = "ToolStripButtonStop"
        Me.ToolStripButtonStop.Text = "Stop"
        Me.ToolStripButtonStop.ToolTipText = "Stop (Home)"
        '
        'ToolStripButtonFastBackwards
        '
        Me.ToolStripButtonFastBackwards.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonFastBackwards.Name = "ToolStripButtonFastBackwards"
        Me.ToolStripButtonFastBackwards.Text = "<<"
        Me.ToolStripButtonFastBackwards.ToolTipText = "Play Back (B)"
        '
        'ToolStripButtonStepBackwards
        '
        Me.ToolStripButtonStepBackwards.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonStepBackwards.Name = "ToolStripButtonStepBackwards"
        Me.ToolStripButtonStepBackwards.Text = "<"
        Me.ToolStripButtonStepBackwards.ToolTipText = "Step Back (Left)"
        '
        'ToolStripButtonPause
        '
        Me.ToolStripButtonPause.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonPause.Name = "ToolStripButtonPause"
        Me.ToolStripButtonPause.Text = "Pause"
        Me.ToolStripButtonPause.ToolTipText = "Pause (Space)"
        '
        'ToolStripButtonPlay
        '
        Me.ToolStripButtonPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonPlay.Name = "ToolStripButtonPlay"
        Me.ToolStripButtonPlay.Text = "Play"
        Me.ToolStripButtonPlay.ToolTipText = "Play (Space)"
        '
        'StepForward
        '
        Me.StepForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.StepForward.Name = "StepForward"
        Me.StepForward.Text = ">"
        Me.StepForward.ToolTipText = "Step Forward (Right)"
        '
        'ToolStripButtonFastForward
        '
        Me.ToolStripButtonFastForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonFastForward.Name = "ToolStripButtonFastForward"
        Me.ToolStripButtonFastForward.Text = ">>"
        Me.ToolStripButtonFastForward.ToolTipText = "Fast Forward"
        '
        'LabelInfo
        '
        Me.LabelInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelInfo.AutoSize = False
        Me.LabelInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LabelInfo.Location = New System.Drawing.Point(310, 800)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Size = New System.Drawing.Size(120, 16)
        Me.LabelInfo.Text = "Hours: 000.00"
        Me.LabelInfo.TabIndex = 9
        '
        'TreeView1
        '
        Me.TreeView1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.HideSelection = False
        Me.TreeView1.Location = New System.Drawing.Point(3, 3)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(394, 210)
        Me.TreeView1.TabIndex = 0
        '
        'CheckBoxChannel1
        '
        Me.CheckBoxChannel1.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxChannel1.BackColor = System.Drawing.Color.Black
        Me.CheckBoxChannel1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxChannel1.ForeColor = System.Drawing.Color.White
        Me.CheckBoxChannel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxChannel1.Checked = True
        Me.CheckBoxChannel1.Location = New System.Drawing.Point(3, 218)
        Me.CheckBoxChannel1.Name = "CheckBoxChannel1"
        Me.CheckBoxChannel1.Size = New System.Drawing.Size(52, 24)
        Me.CheckBoxChannel1.Text = "Ch 1"
        Me.CheckBoxChannel1.TabIndex = 1
        '
        'PictureBoxLUT1
        '
        Me.PictureBoxLUT1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLUT1.ContextMenuStrip = Me.ContextMenuStrip2
        Me.PictureBoxLUT1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxLUT1.TabStop = False
        Me.PictureBoxLUT1.Location = New System.Drawing.Point(58, 218)
        Me.PictureBoxLUT1.Name = "PictureBoxLUT1"
        Me.PictureBoxLUT1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBoxLUT1.TabIndex = 2
        '
        'RangeBar1
        '
        Me.RangeBar1.TotalMinimum = 0
        Me.RangeBar1.TotalMaximum = 255
        Me.RangeBar1.RangeMinimum = 0
        Me.RangeBar1.RangeMaximum = 255
        Me.RangeBar1.DivisionNum = 10
        Me.RangeBar1.Location = New System.Drawing.Point(85, 218)
        Me.RangeBar1.Name = "RangeBar1"
        Me.RangeBar1.Size = New System.Drawing.Size(170, 24)
        Me.RangeBar1.TabIndex = 3
        '
        'ButtonRange1
        '
        Me.ButtonRange1.ImageList = Me.ImageList2
        Me.ButtonRange1.ImageIndex = 2
        Me.ButtonRange1.UseVisualStyleBackColor = True
        Me.ButtonRange1.Location = New System.Drawing.Point(258, 218)
        Me.ButtonRange1.Name = "ButtonRange1"
        Me.ButtonRange1.Size = New System.Drawing.Size(24, 24)
        Me.ButtonRange1.TabIndex = 4
        '
        'TrackBarGammaCh1
        '
        Me.TrackBarGammaCh1.AutoSize = False
        Me.TrackBarGammaCh1.LargeChange = 10
        Me.TrackBarGammaCh1.Minimum = 10
        Me.TrackBarGammaCh1.Maximum = 300
        Me.TrackBarGammaCh1.Value = 100
        Me.TrackBarGammaCh1.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarGammaCh1.Location = New System.Drawing.Point(285, 218)
        Me.TrackBarGammaCh1.Name = "TrackBarGammaCh1"
        Me.TrackBarGammaCh1.Size = New System.Drawing.Size(85, 24)
        Me.TrackBarGammaCh1.TabIndex = 5
        '
        'ButtonGamma1
        '
        Me.ButtonGamma1.UseVisualStyleBackColor = True
        Me.ButtonGamma1.Location = New System.Drawing.Point(372, 218)
        Me.ButtonGamma1.Name = "ButtonGamma1"
        Me.ButtonGamma1.Size = New System.Drawing.Size(24, 24)
        Me.ButtonGamma1.Text = "1"
        Me.ButtonGamma1.TabIndex = 6
        '
        'CheckBoxChannel2
        '
        Me.CheckBoxChannel2.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxChannel2.BackColor = System.Drawing.Color.Black
        Me.CheckBoxChannel2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxChannel2.ForeColor = System.Drawing.Color.White
        Me.CheckBoxChannel2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxChannel2.Checked = True
        Me.CheckBoxChannel2.Location = New System.Drawing.Point(3, 246)
        Me.CheckBoxChannel2.Name = "CheckBoxChannel2"
        Me.CheckBoxChannel2.Size = New System.Drawing.Size(52, 24)
        Me.CheckBoxChannel2.Text = "Ch 2"
        Me.CheckBoxChannel2.TabIndex = 7
        '
        'PictureBoxLUT2
        '
        Me.PictureBoxLUT2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLUT2.ContextMenuStrip = Me.ContextMenuStrip2
        Me.PictureBoxLUT2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxLUT2.TabStop = False
        Me.PictureBoxLUT2.Location = New System.Drawing.Point(58, 246)
        Me.PictureBoxLUT2.Name = "PictureBoxLUT2"
        Me.PictureBoxLUT2.Size = New System.Drawing.Size(24, 24)
        Me.PictureBoxLUT2.TabIndex = 8
        '
        'RangeBar2
        '
        Me.RangeBar2.TotalMinimum = 0
        Me.RangeBar2.TotalMaximum = 255
        Me.RangeBar2.RangeMinimum = 0
        Me.RangeBar2.RangeMaximum = 255
        Me.RangeBar2.DivisionNum = 10
        Me.RangeBar2.Location = New System.Drawing.Point(85, 246)
        Me.RangeBar2.Name = "RangeBar2"
        Me.RangeBar2.Size = New System.Drawing.Size(170, 24)
        Me.RangeBar2.TabIndex = 9
        '
        'ButtonRange2
        '
        Me.ButtonRange2.ImageList = Me.ImageList2
        Me.ButtonRange2.ImageIndex = 2
        Me.ButtonRange2.UseVisualStyleBackColor = True
        Me.ButtonRange2.Location = New System.Drawing.Point(258, 246)
        Me.ButtonRange2.Name = "ButtonRange2"
        Me.ButtonRange2.Size = New System.Drawing.Size(24, 24)
        Me.ButtonRange2.TabIndex = 10
        '
        'TrackBarGammaCh2
        '
        Me.TrackBarGammaCh2.AutoSize = False
        Me.TrackBarGammaCh2.LargeChange = 10
        Me.TrackBarGammaCh2.Minimum = 10
        Me.TrackBarGammaCh2.Maximum = 300
        Me.TrackBarGammaCh2.Value = 100
        Me.TrackBarGammaCh2.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarGammaCh2.Location = New System.Drawing.Point(285, 246)
        Me.TrackBarGammaCh2.Name = "TrackBarGammaCh2"
        Me.TrackBarGammaCh2.Size = New System.Drawing.Size(85, 24)
        Me.TrackBarGammaCh2.TabIndex = 11
        '
        'ButtonGamma2
        '
        Me.ButtonGamma2.UseVisualStyleBackColor = True
        Me.ButtonGamma2.Location = New System.Drawing.Point(372, 246)
        Me.ButtonGamma2.Name = "ButtonGamma2"
        Me.ButtonGamma2.Size = New System.Drawing.Size(24, 24)
        Me.ButtonGamma2.Text = "1"
        Me.ButtonGamma2.TabIndex = 12
        '
        'CheckBoxChannel3
        '
        Me.CheckBoxChannel3.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxChannel3.BackColor = System.Drawing.Color.Black
        Me.CheckBoxChannel3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxChannel3.ForeColor = System.Drawing.Color.White
        Me.CheckBoxChannel3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxChannel3.Checked = True
        Me.CheckBoxChannel3.Location = New System.Drawing.Point(3, 274)
        Me.CheckBoxChannel3.Name = "CheckBoxChannel3"
        Me.CheckBoxChannel3.Size = New System.Drawing.Size(52, 24)
        Me.CheckBoxChannel3.Text = "Ch 3"
        Me.CheckBoxChannel3.TabIndex = 13
        '
        'PictureBoxLUT3
        '
        Me.PictureBoxLUT3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLUT3.ContextMenuStrip = Me.ContextMenuStrip2
        Me.PictureBoxLUT3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxLUT3.TabStop = False
        Me.PictureBoxLUT3.Location = New System.Drawing.Point(58, 274)
        Me.PictureBoxLUT3.Name = "PictureBoxLUT3"
        Me.PictureBoxLUT3.Size = New System.Drawing.Size(24, 24)
        Me.PictureBoxLUT3.TabIndex = 14
        '
        'RangeBar3
        '
        Me.RangeBar3.TotalMinimum = 0
        Me.RangeBar3.TotalMaximum = 255
        Me.RangeBar3.RangeMinimum = 0
        Me.RangeBar3.RangeMaximum = 255
        Me.RangeBar3.DivisionNum = 10
        Me.RangeBar3.Location = New System.Drawing.Point(85, 274)
        Me.RangeBar3.Name = "RangeBar3"
        Me.RangeBar3.Size = New System.Drawing.Size(170, 24)
        Me.RangeBar3.TabIndex = 15
        '
        'ButtonRange3
        '
        Me.ButtonRange3.ImageList = Me.ImageList2
        Me.ButtonRange3.ImageIndex = 2
        Me.ButtonRange3.UseVisualStyleBackColor = True
        Me.ButtonRange3.Location = New System.Drawing.Point(258, 274)
        Me.ButtonRange3.Name = "ButtonRange3"
        Me.ButtonRange3.Size = New System.Drawing.Size(24, 24)
        Me.ButtonRange3.TabIndex = 16
        '
        'TrackBarGammaCh3
        '
        Me.TrackBarGammaCh3.AutoSize = False
        Me.TrackBarGammaCh3.LargeChange = 10
        Me.TrackBarGammaCh3.Minimum = 10
        Me.TrackBarGammaCh3.Maximum = 300
        Me.TrackBarGammaCh3.Value = 100
        Me.TrackBarGammaCh3.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarGammaCh3.Location = New System.Drawing.Point(285, 274)
        Me.TrackBarGammaCh3.Name = "TrackBarGammaCh3"
        Me.TrackBarGammaCh3.Size = New System.Drawing.Size(85, 24)
        Me.TrackBarGammaCh3.TabIndex = 17
        '
        'ButtonGamma3
        '
        Me.ButtonGamma3.UseVisualStyleBackColor = True
        Me.ButtonGamma3.Location = New System.Drawing.Point(372, 274)
        Me.ButtonGamma3.Name = "ButtonGamma3"
        Me.ButtonGamma3.Size = New System.Drawing.Size(24, 24)
        Me.ButtonGamma3.Text = "1"
        Me.ButtonGamma3.TabIndex = 18
        '
        'CheckBoxChannel4
        '
        Me.CheckBoxChannel4.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxChannel4.BackColor = System.Drawing.Color.Black
        Me.CheckBoxChannel4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxChannel4.ForeColor = System.Drawing.Color.White
        Me.CheckBoxChannel4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxChannel4.Checked = True
        Me.CheckBoxChannel4.Location = New System.Drawing.Point(3, 302)
        Me.CheckBoxChannel4.Name = "CheckBoxChannel4"
        Me.CheckBoxChannel4.Size = New System.Drawing.Size(52, 24)
        Me.CheckBoxChannel4.Text = "Ch 4"
        Me.CheckBoxChannel4.TabIndex = 19
        '
        'PictureBoxLUT4
        '
        Me.PictureBoxLUT4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLUT4.ContextMenuStrip = Me.ContextMenuStrip2
        Me.PictureBoxLUT4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxLUT4.TabStop = False
        Me.PictureBoxLUT4.Location = New System.Drawing.Point(58, 302)
        Me.PictureBoxLUT4.Name = "PictureBoxLUT4"
        Me.PictureBoxLUT4.Size = New System.Drawing.Size(24, 24)
        Me.PictureBoxLUT4.TabIndex = 20
        '
        'RangeBar4
        '
        Me.RangeBar4.TotalMinimum = 0
        Me.RangeBar4.TotalMaximum = 255
        Me.RangeBar4.RangeMinimum = 0
        Me.RangeBar4.RangeMaximum = 255
        Me.RangeBar4.DivisionNum = 10
        Me.RangeBar4.Location = New System.Drawing.Point(85, 302)
        Me.RangeBar4.Name = "RangeBar4"
        Me.RangeBar4.Size = New System.Drawing.Size(170, 24)
        Me.RangeBar4.TabIndex = 21
        '
        'ButtonRange4
        '
        Me.ButtonRange4.ImageList = Me.ImageList2
        Me.ButtonRange4.ImageIndex = 2
        Me.ButtonRange4.UseVisualStyleBackColor = True
        Me.ButtonRange4.Location = New System.Drawing.Point(258, 302)
        Me.ButtonRange4.Name = "ButtonRange4"
        Me.ButtonRange4.Size = New System.Drawing.Size(24, 24)
        Me.ButtonRange4.TabIndex = 22
        '
        'TrackBarGammaCh4
        '
        Me.TrackBarGammaCh4.AutoSize = False
        Me.TrackBarGammaCh4.LargeChange = 10
        Me.TrackBarGammaCh4.Minimum = 10
        Me.TrackBarGammaCh4.Maximum = 300
        Me.TrackBarGammaCh4.Value = 100
        Me.TrackBarGammaCh4.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarGammaCh4.Location = New System.Drawing.Point(285, 302)
        Me.TrackBarGammaCh4.Name = "TrackBarGammaCh4"
        Me.TrackBarGammaCh4.Size = New System.Drawing.Size(85, 24)
        Me.TrackBarGammaCh4.TabIndex = 23
        '
        'ButtonGamma4
        '
        Me.ButtonGamma4.UseVisualStyleBackColor = True
        Me.ButtonGamma4.Location = New System.Drawing.Point(372, 302)
        Me.ButtonGamma4.Name = "ButtonGamma4"
        Me.ButtonGamma4.Size = New System.Drawing.Size(24, 24)
        Me.ButtonGamma4.Text = "1"
        Me.ButtonGamma4.TabIndex = 24
        '
        'CheckBoxChannel5
        '
        Me.CheckBoxChannel5.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxChannel5.BackColor = System.Drawing.Color.Black
        Me.CheckBoxChannel5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxChannel5.ForeColor = System.Drawing.Color.White
        Me.CheckBoxChannel5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxChannel5.Checked = True
        Me.CheckBoxChannel5.Location = New System.Drawing.Point(3, 330)
        Me.CheckBoxChannel5.Name = "CheckBoxChannel5"
        Me.CheckBoxChannel5.Size = New System.Drawing.Size(52, 24)
        Me.CheckBoxChannel5.Text = "Ch 5"
        Me.CheckBoxChannel5.TabIndex = 25
        '
        'PictureBoxLUT5
        '
        Me.PictureBoxLUT5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLUT5.ContextMenuStrip = Me.ContextMenuStrip2
        Me.PictureBoxLUT5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxLUT5.TabStop = False
        Me.PictureBoxLUT5.Location = New System.Drawing.Point(58, 330)
        Me.PictureBoxLUT5.Name = "PictureBoxLUT5"
        Me.PictureBoxLUT5.Size = New System.Drawing.Size(24, 24)
        Me.PictureBoxLUT5.TabIndex = 26
        '
        'RangeBar5
        '
        Me.RangeBar5.TotalMinimum = 0
        Me.RangeBar5.TotalMaximum = 255
        Me.RangeBar5.RangeMinimum = 0
        Me.RangeBar5.RangeMaximum = 255
        Me.RangeBar5.DivisionNum = 10
        Me.RangeBar5.Location = New System.Drawing.Point(85, 330)
        Me.RangeBar5.Name = "RangeBar5"
        Me.RangeBar5.Size = New System.Drawing.Size(170, 24)
        Me.RangeBar5.TabIndex = 27
        '
        'ButtonRange5
        '
        Me.ButtonRange5.ImageList = Me.ImageList2
        Me.ButtonRange5.ImageIndex = 2
        Me.ButtonRange5.UseVisualStyleBackColor = True
        Me.ButtonRange5.Location = New System.Drawing.Point(258, 330)
        Me.ButtonRange5.Name = "ButtonRange5"
        Me.ButtonRange5.Size = New System.Drawing.Size(24, 24)
        Me.ButtonRange5.TabIndex = 28
        '
        'TrackBarGammaCh5
        '
        Me.TrackBarGammaCh5.AutoSize = False
        Me.TrackBarGammaCh5.LargeChange = 10
        Me.TrackBarGammaCh5.Minimum = 10
        Me.TrackBarGammaCh5.Maximum = 300
        Me.TrackBarGammaCh5.Value = 100
        Me.TrackBarGammaCh5.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarGammaCh5.Location = New System.Drawing.Point(285, 330)
        Me.TrackBarGammaCh5.Name = "TrackBarGammaCh5"
        Me.TrackBarGammaCh5.Size = New System.Drawing.Size(85, 24)
        Me.TrackBarGammaCh5.TabIndex = 29
        '
        'ButtonGamma5
        '
        Me.ButtonGamma5.UseVisualStyleBackColor = True
        Me.ButtonGamma5.Location = New System.Drawing.Point(372, 330)
        Me.ButtonGamma5.Name = "ButtonGamma5"
        Me.ButtonGamma5.Size = New System.Drawing.Size(24, 24)
        Me.ButtonGamma5.Text = "1"
        Me.ButtonGamma5.TabIndex = 30
        '
        'CheckBoxChannel6
        '
        Me.CheckBoxChannel6.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxChannel6.BackColor = System.Drawing.Color.Black
        Me.CheckBoxChannel6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBoxChannel6.ForeColor = System.Drawing.Color.White
        Me.CheckBoxChannel6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxChannel6.Checked = True
        Me.CheckBoxChannel6.Location = New System.Drawing.Point(3, 358)
        Me.CheckBoxChannel6.Name = "CheckBoxChannel6"
        Me.CheckBoxChannel6.Size = New System.Drawing.Size(52, 24)
        Me.CheckBoxChannel6.Text = "Ch 6"
        Me.CheckBoxChannel6.TabIndex = 31
        '
        'PictureBoxLUT6
        '
        Me.PictureBoxLUT6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLUT6.ContextMenuStrip = Me.ContextMenuStrip2
        Me.PictureBoxLUT6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxLUT6.TabStop = False
        Me.PictureBoxLUT6.Location = New System.Drawing.Point(58, 358)
        Me.PictureBoxLUT6.Name = "PictureBoxLUT6"
        Me.PictureBoxLUT6.Size = New System.Drawing.Size(24, 24)
        Me.PictureBoxLUT6.TabIndex = 32
        '
        'RangeBar6
        '
        Me.RangeBar6.TotalMinimum = 0
        Me.RangeBar6.TotalMaximum = 255
        Me.RangeBar6.RangeMinimum = 0
        Me.RangeBar6.RangeMaximum = 255
        Me.RangeBar6.DivisionNum = 10
        Me.RangeBar6.Location = New System.Drawing.Point(85, 358)
        Me.RangeBar6.Name = "RangeBar6"
        Me.RangeBar6.Size = New System.Drawing.Size(170, 24)
        Me.RangeBar6.TabIndex = 33
        '
        'ButtonRange6
        '
        Me.ButtonRange6.ImageList = Me.ImageList2
        Me.ButtonRange6.ImageIndex = 2
        Me.ButtonRange6.UseVisualStyleBackColor = True
        Me.ButtonRange6.Location = New System.Drawing.Point(258, 358)
        Me.ButtonRange6.Name = "ButtonRange6"
        Me.ButtonRange6.Size = New System.Drawing.Size(24, 24)
        Me.ButtonRange6.TabIndex = 34
        '
        'TrackBarGammaCh6
        '
        Me.TrackBarGammaCh6.AutoSize = False
        Me.TrackBarGammaCh6.LargeChange = 10
        Me.TrackBarGammaCh6.Minimum = 10
        Me.TrackBarGammaCh6.Maximum = 300
        Me.TrackBarGammaCh6.Value = 100
        Me.TrackBarGammaCh6.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarGammaCh6.Location = New System.Drawing.Point(285, 358)
        Me.TrackBarGammaCh6.Name = "TrackBarGammaCh6"
        Me.TrackBarGammaCh6.Size = New System.Drawing.Size(85, 24)
        Me.TrackBarGammaCh6.TabIndex = 35
        '
        'ButtonGamma6
        '
        Me.ButtonGamma6.UseVisualStyleBackColor = True
        Me.ButtonGamma6.Location = New System.Drawing.Point(372, 358)
        Me.ButtonGamma6.Name = "ButtonGamma6"
        Me.ButtonGamma6.Size = New System.Drawing.Size(24, 24)
        Me.ButtonGamma6.Text = "1"
        Me.ButtonGamma6.TabIndex = 36
        '
        'CheckBoxOverlay
        '
        Me.CheckBoxOverlay.ImageIndex = 0
        Me.CheckBoxOverlay.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxOverlay.ImageList = Me.ImageList2
        Me.CheckBoxOverlay.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CheckBoxOverlay.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBoxOverlay.UseVisualStyleBackColor = True
        Me.CheckBoxOverlay.Location = New System.Drawing.Point(3, 388)
        Me.CheckBoxOverlay.Name = "CheckBoxOverlay"
        Me.CheckBoxOverlay.Size = New System.Drawing.Size(80, 26)
        Me.CheckBoxOverlay.Text = "Overlay"
        Me.CheckBoxOverlay.TabIndex = 37
        '
        'CheckBoxCrop
        '
        Me.CheckBoxCrop.ImageIndex = 7
        Me.CheckBoxCrop.ContextMenuStrip = Me.ContextMenuStrip3
        Me.CheckBoxCrop.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxCrop.ImageList = Me.ImageList2
        Me.CheckBoxCrop.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CheckBoxCrop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBoxCrop.UseVisualStyleBackColor = True
        Me.CheckBoxCrop.Location = New System.Drawing.Point(86, 388)
        Me.CheckBoxCrop.Name = "CheckBoxCrop"
        Me.CheckBoxCrop.Size = New System.Drawing.Size(70, 26)
        Me.CheckBoxCrop.Text = "Crop"
        Me.CheckBoxCrop.TabIndex = 38
        '
        'CheckBoxZoom
        '
        Me.CheckBoxZoom.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxZoom.ContextMenuStrip = Me.ContextMenuStrip3
        Me.CheckBoxZoom.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxZoom.UseVisualStyleBackColor = True
        Me.CheckBoxZoom.Location = New System.Drawing.Point(159, 388)
        Me.CheckBoxZoom.Name = "CheckBoxZoom"
        Me.CheckBoxZoom.Size = New System.Drawing.Size(60, 26)
        Me.CheckBoxZoom.Text = "100%"
        Me.CheckBoxZoom.TabIndex = 39
        '
        'TrackBarZoom
        '
        Me.TrackBarZoom.AutoSize = False
        Me.TrackBarZoom.LargeChange = 10
        Me.TrackBarZoom.Minimum = 10
        Me.TrackBarZoom.Maximum = 400
        Me.TrackBarZoom.Value = 100
        Me.TrackBarZoom.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarZoom.Location = New System.Drawing.Point(222, 388)
        Me.TrackBarZoom.Name = "TrackBarZoom"
        Me.TrackBarZoom.Size = New System.Drawing.Size(120, 26)
        Me.TrackBarZoom.TabIndex = 40
        '
        'CheckBoxZoomInterpolation
        '
        Me.CheckBoxZoomInterpolation.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxZoomInterpolation.Checked = True
        Me.CheckBoxZoomInterpolation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxZoomInterpolation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxZoomInterpolation.UseVisualStyleBackColor = True
        Me.CheckBoxZoomInterpolation.Location = New System.Drawing.Point(345, 388)
        Me.CheckBoxZoomInterpolation.Name = "CheckBoxZoomInterpolation"
        Me.CheckBoxZoomInterpolation.Size = New System.Drawing.Size(52, 26)
        Me.CheckBoxZoomInterpolation.Text = "Interp"
        Me.CheckBoxZoomInterpolation.TabIndex = 41
        '
        'CheckBoxProjectionZ
        '
        Me.CheckBoxProjectionZ.ImageIndex = 8
        Me.CheckBoxProjectionZ.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBoxProjectionZ.ImageList = Me.ImageList2
        Me.CheckBoxProjectionZ.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CheckBoxProjectionZ.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBoxProjectionZ.UseVisualStyleBackColor = True
        Me.CheckBoxProjectionZ.Location = New System.Drawing.Point(3, 418)
        Me.CheckBoxProjectionZ.Name = "CheckBoxProjectionZ"
        Me.CheckBoxProjectionZ.Size = New System.Drawing.Size(80, 26)
        Me.CheckBoxProjectionZ.Text = "Z-Proj"
        Me.CheckBoxProjectionZ.TabIndex = 42
        '
        'TrackBarZ
        '
        Me.TrackBarZ.AutoSize = False
        Me.TrackBarZ.Maximum = 0
        Me.TrackBarZ.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBarZ.Location = New System.Drawing.Point(86, 418)
        Me.TrackBarZ.Name = "TrackBarZ"
        Me.TrackBarZ.Size = New System.Drawing.Size(200, 26)
        Me.TrackBarZ.TabIndex = 43
        '
        'RadioButtonProjMax
        '
        Me.RadioButtonProjMax.Checked = True
        Me.RadioButtonProjMax.Visible = False
        Me.RadioButtonProjMax.UseVisualStyleBackColor = True
        Me.RadioButtonProjMax.Location = New System.Drawing.Point(90, 421)
        Me.RadioButtonProjMax.Name = "RadioButtonProjMax"
        Me.RadioButtonProjMax.Size = New System.Drawing.Size(90, 20)
        Me.RadioButtonProjMax.Text = "Maximum"
        Me.RadioButtonProjMax.TabIndex = 44
        '
        'RadioButtonProjVar
        '
        Me.RadioButtonProjVar.Visible = False
        Me.RadioButtonProjVar.UseVisualStyleBackColor = True
        Me.RadioButtonProjVar.Location = New System.Drawing.Point(185, 421)
        Me.RadioButtonProjVar.Name = "RadioButtonProjVar"
        Me.RadioButtonProjVar.Size = New System.Drawing.Size(90, 20)
        Me.RadioButtonProjVar.Text = "Variance"
        Me.RadioButtonProjVar.TabIndex = 45
        '
        'Button3D
        '
        Me.Button3D.UseVisualStyleBackColor = True
        Me.Button3D.Location = New System.Drawing.Point(290, 418)
        Me.Button3D.Name = "Button3D"
        Me.Button3D.Size = New System.Drawing.Size(50, 26)
        Me.Button3D.Text = "3D"
        Me.Button3D.TabIndex = 46
        '
        'PictureBoxProgress
        '
        Me.PictureBoxProgress.BackColor = System.Drawing.SystemColors.Highlight
        Me.PictureBoxProgress.Visible = False
        Me.PictureBoxProgress.TabStop = False
        Me.PictureBoxProgress.Location = New System.Drawing.Point(345, 418)
        Me.PictureBoxProgress.Name = "PictureBoxProgress"
        Me.PictureBoxProgress.Size = New System.Drawing.Size(26, 26)
        Me.PictureBoxProgress.TabIndex = 47
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Location = New System.Drawing.Point(3, 450)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Size = New System.Drawing.Size(394, 380)
        Me.TabControl1.TabIndex = 48
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        '
        'TabPage1
        '
        Me.TabPage1.UseVisualStyleBackColor = True
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(386, 354)
        Me.TabPage1.Text = "View"
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Controls.Add(Me.Label3)
        '
        'Label3
        '
        Me.Label3.AutoSize = False
        Me.Label3.Location = New System.Drawing.Point(6, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(370, 40)
        Me.Label3.Text = "Select an image in the tree. Right-click a colour box for its colour table."
        Me.Label3.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.UseVisualStyleBackColor = True
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(386, 354)
        Me.TabPage2.Text = "Tools"
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Controls.Add(Me.TabControl2)
        '
        'TabControl2
        '
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Location = New System.Drawing.Point(3, 3)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.Size = New System.Drawing.Size(380, 348)
        Me.TabControl2.TabIndex = 0
        Me.TabControl2.Controls.Add(Me.TabToolCount)
        Me.TabControl2.Controls.Add(Me.TabToolArea)
        Me.TabControl2.Controls.Add(Me.TabPageMeasure)
        '
        'TabToolCount
        '
        Me.TabToolCount.UseVisualStyleBackColor = True
        Me.TabToolCount.Padding = New System.Windows.Forms.Padding(3)
        Me.TabToolCount.Location = New System.Drawing.Point(4, 22)
        Me.TabToolCount.Name = "TabToolCount"
        Me.TabToolCount.Size = New System.Drawing.Size(372, 322)
        Me.TabToolCount.Text = "Count"
        Me.TabToolCount.TabIndex = 0
        Me.TabToolCount.Controls.Add(Me.Panel1)
        Me.TabToolCount.Controls.Add(Me.Panel2)
        Me.TabToolCount.Controls.Add(Me.CheckBoxViewCounts)
        Me.TabToolCount.Controls.Add(Me.CheckBoxCAccumulated)
        Me.TabToolCount.Controls.Add(Me.CheckBoxCLiveGraph)
        Me.TabToolCount.Controls.Add(Me.ButtonRemoveSpotsFrame)
        Me.TabToolCount.Controls.Add(Me.ButtonRemoveSpotsAll)
        Me.TabToolCount.Controls.Add(Me.ButtonCopyCounts)
        Me.TabToolCount.Controls.Add(Me.ButtonGridCount)
        Me.TabToolCount.Controls.Add(Me.ChartCount)
        '
        'TabToolArea
        '
        Me.TabToolArea.UseVisualStyleBackColor = True
        Me.TabToolArea.Padding = New System.Windows.Forms.Padding(3)
        Me.TabToolArea.Location = New System.Drawing.Point(4, 22)
        Me.TabToolArea.Name = "TabToolArea"
        Me.TabToolArea.Size = New System.Drawing.Size(372, 322)
        Me.TabToolArea.Text = "Area"
        Me.TabToolArea.TabIndex = 1
        Me.TabToolArea.Controls.Add(Me.Panel3)
        Me.TabToolArea.Controls.Add(Me.Label1)
        Me.TabToolArea.Controls.Add(Me.NumericUpDownBrushSize)
        Me.TabToolArea.Controls.Add(Me.PictureBoxBrush)
        Me.TabToolArea.Controls.Add(Me.Label2)
        Me.TabToolArea.Controls.Add(Me.NumericUpDownATransparency)
        Me.TabToolArea.Controls.Add(Me.ComboBoxAColor)
        Me.TabToolArea.Controls.Add(Me.CheckBoxViewArea)
        Me.TabToolArea.Controls.Add(Me.CheckBoxALiveGraph)
        Me.TabToolArea.Controls.Add(Me.ButtonRemoveAreaFrame)
        Me.TabToolArea.Controls.Add(Me.ButtonRemoveAreaAll)
        Me.TabToolArea.Controls.Add(Me.ButtonCopyArea)
        Me.TabToolArea.Controls.Add(Me.ButtonGridArea)
        Me.TabToolArea.Controls.Add(Me.ChartArea)
        '
        'TabPageMeasure
        '
        Me.TabPageMeasure.UseVisualStyleBackColor = True
        Me.TabPageMeasure.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageMeasure.Location = New System.Drawing.Point(4, 22)
        Me.TabPageMeasure.Name = "TabPageMeasure"
        Me.TabPageMeasure.Size = New System.Drawing.Size(372, 322)
        Me.TabPageMeasure.Text = "Measure"
        Me.TabPageMeasure.TabIndex = 2
        Me.TabPageMeasure.Controls.Add(Me.ToolStripM)
        Me.TabPageMeasure.Controls.Add(Me.GroupBox1)
        Me.TabPageMeasure.Controls.Add(Me.CheckBoxViewMeasurements)
        Me.TabPageMeasure.Controls.Add(Me.ButtonRemoveMeasurement)
        Me.TabPageMeasure.Controls.Add(Me.ButtonRemoveMeasurementsFrame)
        Me.TabPageMeasure.Controls.Add(Me.ButtonRemoveMeasurementsAll)
        Me.TabPageMeasure.Controls.Add(Me.ButtonCopyMeasurements)
        Me.TabPageMeasure.Controls.Add(Me.ButtonGridMeasure)
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(182, 110)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Controls.Add(Me.RadioButtonC1)
        Me.Panel1.Controls.Add(Me.LabelC1)
        Me.Panel1.Controls.Add(Me.ButtonC1)
        Me.Panel1.Controls.Add(Me.RadioButtonC2)
        Me.Panel1.Controls.Add(Me.LabelC2)
        Me.Panel1.Controls.Add(Me.ButtonC2)
        Me.Panel1.Controls.Add(Me.RadioButtonC3)
        Me.Panel1.Controls.Add(Me.LabelC3)
        Me.Panel1.Controls.Add(Me.ButtonC3)
        Me.Panel1.Controls.Add(Me.RadioButtonC4)
        Me.Panel1.Controls.Add(Me.LabelC4)
        Me.Panel1.Controls.Add(Me.ButtonC4)
        '
        'RadioButtonC1
        '
        Me.RadioButtonC1.BackColor = System.Drawing.Color.Orange
        Me.RadioButtonC1.UseVisualStyleBackColor = False
        Me.RadioButtonC1.Checked = True
        Me.RadioButtonC1.TabStop = True
        Me.RadioButtonC1.Location = New System.Drawing.Point(3, 3)
        Me.RadioButtonC1.Name = "RadioButtonC1"
        Me.RadioButtonC1.Size = New System.Drawing.Size(72, 22)
        Me.RadioButtonC1.Text = "Class 1"
        Me.RadioButtonC1.TabIndex = 0
        '
        'LabelC1
        '
        Me.LabelC1.AutoSize = False
        Me.LabelC1.Location = New System.Drawing.Point(80, 7)
        Me.LabelC1.Name = "LabelC1"
        Me.LabelC1.Size = New System.Drawing.Size(48, 16)
        Me.LabelC1.Text = "0"
        Me.LabelC1.TabIndex = 1
        '
        'ButtonC1
        '
        Me.ButtonC1.UseVisualStyleBackColor = True
        Me.ButtonC1.Location = New System.Drawing.Point(130, 3)
        Me.ButtonC1.Name = "ButtonC1"
        Me.ButtonC1.Size = New System.Drawing.Size(46, 23)
        Me.ButtonC1.Text = "Clear"
        Me.ButtonC1.TabIndex = 2
        '
        'RadioButtonC2
        '
        Me.RadioButtonC2.BackColor = System.Drawing.Color.Fuchsia
        Me.RadioButtonC2.UseVisualStyleBackColor = False
        Me.RadioButtonC2.Location = New System.Drawing.Point(3, 29)
        Me.RadioButtonC2.Name = "RadioButtonC2"
        Me.RadioButtonC2.Size = New System.Drawing.Size(72, 22)
        Me.RadioButtonC2.Text = "Class 2"
        Me.RadioButtonC2.TabIndex = 3
        '
        'LabelC2
        '
        Me.LabelC2.AutoSize = False
        Me.LabelC2.Location = New System.Drawing.Point(80, 33)
        Me.LabelC2.Name = "LabelC2"
        Me.LabelC2.Size = New System.Drawing.Size(48, 16)
        Me.LabelC2.Text = "0"
        Me.LabelC2.TabIndex = 4
        '
        'ButtonC2
        '
        Me.ButtonC2.UseVisualStyleBackColor = True
        Me.ButtonC2.Location = New System.Drawing.Point(130, 29)
        Me.ButtonC2.Name = "ButtonC2"
        Me.ButtonC2.Size = New System.Drawing.Size(46, 23)
        Me.ButtonC2.Text = "Clear"
        Me.ButtonC2.TabIndex = 5
        '
        'RadioButtonC3
        '
        Me.RadioButtonC3.BackColor = System.Drawing.Color.Aqua
        Me.RadioButtonC3.UseVisualStyleBackColor = False
        Me.RadioButtonC3.Location = New System.Drawing.Point(3, 55)
        Me.RadioButtonC3.Name = "RadioButtonC3"
        Me.RadioButtonC3.Size = New System.Drawing.Size(72, 22)
        Me.RadioButtonC3.Text = "Class 3"
        Me.RadioButtonC3.TabIndex = 6
        '
        'LabelC3
        '
        Me.LabelC3.AutoSize = False
        Me.LabelC3.Location = New System.Drawing.Point(80, 59)
        Me.LabelC3.Name = "LabelC3"
        Me.LabelC3.Size = New System.Drawing.Size(48, 16)
        Me.LabelC3.Text = "0"
        Me.LabelC3.TabIndex = 7
        '
        'ButtonC3
        '
        Me.ButtonC3.UseVisualStyleBackColor = True
        Me.ButtonC3.Location = New System.Drawing.Point(130, 55)
        Me.ButtonC3.Name = "ButtonC3"
        Me.ButtonC3.Size = New System.Drawing.Size(46, 23)
        Me.ButtonC3.Text = "Clear"
        Me.ButtonC3.TabIndex = 8
        '
        'RadioButtonC4
        '
        Me.RadioButtonC4.BackColor = System.Drawing.Color.Yellow
        Me.RadioButtonC4.UseVisualStyleBackColor = False
        Me.RadioButtonC4.Location = New System.Drawing.Point(3, 81)
        Me.RadioButtonC4.Name = "RadioButtonC4"
        Me.RadioButtonC4.Size = New System.Drawing.Size(72, 22)
        Me.RadioButtonC4.Text = "Class 4"
        Me.RadioButtonC4.TabIndex = 9
        '
        'LabelC4
        '
        Me.LabelC4.AutoSize = False
        Me.LabelC4.Location = New System.Drawing.Point(80, 85)
        Me.LabelC4.Name = "LabelC4"
        Me.LabelC4.Size = New System.Drawing.Size(48, 16)
        Me.LabelC4.Text = "0"
        Me.LabelC4.TabIndex = 10
        '
        'ButtonC4
        '
        Me.ButtonC4.UseVisualStyleBackColor = True
        Me.ButtonC4.Location = New System.Drawing.Point(130, 81)
        Me.ButtonC4.Name = "ButtonC4"
        Me.ButtonC4.Size = New System.Drawing.Size(46, 23)
        Me.ButtonC4.Text = "Clear"
        Me.ButtonC4.TabIndex = 11
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Location = New System.Drawing.Point(190, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(92, 56)
        Me.Panel2.TabIndex = 1
        Me.Panel2.Controls.Add(Me.RadioButtonCAdd)
        Me.Panel2.Controls.Add(Me.RadioButtonCRemove)
        '
        'RadioButtonCAdd
        '
        Me.RadioButtonCAdd.Checked = True
        Me.RadioButtonCAdd.TabStop = True
        Me.RadioButtonCAdd.UseVisualStyleBackColor = True
        Me.RadioButtonCAdd.Location = New System.Drawing.Point(3, 3)
        Me.RadioButtonCAdd.Name = "RadioButtonCAdd"
        Me.RadioButtonCAdd.Size = New System.Drawing.Size(84, 22)
        Me.RadioButtonCAdd.Text = "Add"
        Me.RadioButtonCAdd.TabIndex = 0
        '
        'RadioButtonCRemove
        '
        Me.RadioButtonCRemove.UseVisualStyleBackColor = True
        Me.RadioButtonCRemove.Location = New System.Drawing.Point(3, 28)
        Me.RadioButtonCRemove.Name = "RadioButtonCRemove"
        Me.RadioButtonCRemove.Size = New System.Drawing.Size(84, 22)
        Me.RadioButtonCRemove.Text = "Remove"
        Me.RadioButtonCRemove.TabIndex = 1
        '
        'CheckBoxViewCounts
        '
        Me.CheckBoxViewCounts.UseVisualStyleBackColor = True
        Me.CheckBoxViewCounts.Location = New System.Drawing.Point(190, 64)
        Me.CheckBoxViewCounts.Name = "CheckBoxViewCounts"
        Me.CheckBoxViewCounts.Size = New System.Drawing.Size(100, 20)
        Me.CheckBoxViewCounts.Text = "Always show"
        Me.CheckBoxViewCounts.TabIndex = 2
        '
        'CheckBoxCAccumulated
        '
        Me.CheckBoxCAccumulated.UseVisualStyleBackColor = True
        Me.CheckBoxCAccumulated.Location = New System.Drawing.Point(190, 88)
        Me.CheckBoxCAccumulated.Name = "CheckBoxCAccumulated"
        Me.CheckBoxCAccumulated.Size = New System.Drawing.Size(100, 20)
        Me.CheckBoxCAccumulated.Text = "Accumulated"
        Me.CheckBoxCAccumulated.TabIndex = 3
        '
        'CheckBoxCLiveGraph
        '
        Me.CheckBoxCLiveGraph.UseVisualStyleBackColor = True
        Me.CheckBoxCLiveGraph.Location = New System.Drawing.Point(190, 118)
        Me.CheckBoxCLiveGraph.Name = "CheckBoxCLiveGraph"
        Me.CheckBoxCLiveGraph.Size = New System.Drawing.Size(100, 20)
        Me.CheckBoxCLiveGraph.Text = "Live graph"
        Me.CheckBoxCLiveGraph.TabIndex = 4
        '
        'ButtonRemoveSpotsFrame
        '
        Me.ButtonRemoveSpotsFrame.UseVisualStyleBackColor = True
        Me.ButtonRemoveSpotsFrame.Location = New System.Drawing.Point(3, 117)
        Me.ButtonRemoveSpotsFrame.Name = "ButtonRemoveSpotsFrame"
        Me.ButtonRemoveSpotsFrame.Size = New System.Drawing.Size(88, 23)
        Me.ButtonRemoveSpotsFrame.Text = "Clear frame"
        Me.ButtonRemoveSpotsFrame.TabIndex = 5
        '
        'ButtonRemoveSpotsAll
        '
        Me.ButtonRemoveSpotsAll.UseVisualStyleBackColor = True
        Me.ButtonRemoveSpotsAll.Location = New System.Drawing.Point(96, 117)
        Me.ButtonRemoveSpotsAll.Name = "ButtonRemoveSpotsAll"
        Me.ButtonRemoveSpotsAll.Size = New System.Drawing.Size(88, 23)
        Me.ButtonRemoveSpotsAll.Text = "Clear all"
        Me.ButtonRemoveSpotsAll.TabIndex = 6
        '
        'ButtonCopyCounts
        '
        Me.ButtonCopyCounts.UseVisualStyleBackColor = True
        Me.ButtonCopyCounts.Location = New System.Drawing.Point(292, 3)
        Me.ButtonCopyCounts.Name = "ButtonCopyCounts"
        Me.ButtonCopyCounts.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCopyCounts.Text = "Copy"
        Me.ButtonCopyCounts.TabIndex = 7
        '
        'ButtonGridCount
        '
        Me.ButtonGridCount.UseVisualStyleBackColor = True
        Me.ButtonGridCount.Location = New System.Drawing.Point(292, 30)
        Me.ButtonGridCount.Name = "ButtonGridCount"
        Me.ButtonGridCount.Size = New System.Drawing.Size(75, 23)
        Me.ButtonGridCount.Text = "Grid"
        Me.ButtonGridCount.TabIndex = 8
        '
        'ChartCount
        '
        Me.ChartCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChartCount.Visible = False
        Me.ChartCount.Location = New System.Drawing.Point(3, 146)
        Me.ChartCount.Name = "ChartCount"
        Me.ChartCount.Size = New System.Drawing.Size(366, 172)
        Me.ChartCount.TabIndex = 9
        ChartArea1.Name = "ChartArea1"
        Me.ChartCount.ChartAreas.Add(ChartArea1)
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series1.Color = System.Drawing.Color.Orange
        Series1.MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle
        Series1.Name = "Class1"
        Me.ChartCount.Series.Add(Series1)
        Series2.ChartArea = "ChartArea1"
        Series2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series2.Color = System.Drawing.Color.Fuchsia
        Series2.MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle
        Series2.Name = "Class2"
        Me.ChartCount.Series.Add(Series2)
        Series3.ChartArea = "ChartArea1"
        Series3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series3.Color = System.Drawing.Color.Aqua
        Series3.MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle
        Series3.Name = "Class3"
        Me.ChartCount.Series.Add(Series3)
        Series4.ChartArea = "ChartArea1"
        Series4.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series4.Color = System.Drawing.Color.Yellow
        Series4.MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle
        Series4.Name = "Class4"
        Me.ChartCount.Series.Add(Series4)
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Location = New System.Drawing.Point(3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(92, 56)
        Me.Panel3.TabIndex = 0
        Me.Panel3.Controls.Add(Me.RadioButtonAAdd)
        Me.Panel3.Controls.Add(Me.RadioButtonARemove)
        '
        'RadioButtonAAdd
        '
        Me.RadioButtonAAdd.Checked = True
        Me.RadioButtonAAdd.TabStop = True
        Me.RadioButtonAAdd.UseVisualStyleBackColor = True
        Me.RadioButtonAAdd.Location = New System.Drawing.Point(3, 3)
        Me.RadioButtonAAdd.Name = "RadioButtonAAdd"
        Me.RadioButtonAAdd.Size = New System.Drawing.Size(84, 22)
        Me.RadioButtonAAdd.Text = "Paint"
        Me.RadioButtonAAdd.TabIndex = 0
        '
        'RadioButtonARemove
        '
        Me.RadioButtonARemove.UseVisualStyleBackColor = True
        Me.RadioButtonARemove.Location = New System.Drawing.Point(3, 28)
        Me.RadioButtonARemove.Name = "RadioButtonARemove"
        Me.RadioButtonARemove.Size = New System.Drawing.Size(84, 22)
        Me.RadioButtonARemove.Text = "Erase"
        Me.RadioButtonARemove.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(100, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 13)
        Me.Label1.Text = "Brush size"
        Me.Label1.TabIndex = 1
        '
        'NumericUpDownBrushSize
        '
        Me.NumericUpDownBrushSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownBrushSize.Value = New Decimal(New Integer() {20, 0, 0, 0})
        Me.NumericUpDownBrushSize.Location = New System.Drawing.Point(100, 24)
        Me.NumericUpDownBrushSize.Name = "NumericUpDownBrushSize"
        Me.NumericUpDownBrushSize.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownBrushSize.TabIndex = 2
        '
        'PictureBoxBrush
        '
        Me.PictureBoxBrush.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.PictureBoxBrush.TabStop = False
        Me.PictureBoxBrush.Location = New System.Drawing.Point(166, 3)
        Me.PictureBoxBrush.Name = "PictureBoxBrush"
        Me.PictureBoxBrush.Size = New System.Drawing.Size(100, 100)
        Me.PictureBoxBrush.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(272, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.Text = "Transparency"
        Me.Label2.TabIndex = 4
        '
        'NumericUpDownATransparency
        '
        Me.NumericUpDownATransparency.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.NumericUpDownATransparency.Location = New System.Drawing.Point(272, 24)
        Me.NumericUpDownATransparency.Name = "NumericUpDownATransparency"
        Me.NumericUpDownATransparency.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownATransparency.TabIndex = 5
        Me.NumericUpDownATransparency.DataBindings.Add(New System.Windows.Forms.Binding("Value", My.Settings, "AreaBrushTransparency", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        '
        'ComboBoxAColor
        '
        Me.ComboBoxAColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxAColor.FormattingEnabled = True
        Me.ComboBoxAColor.Location = New System.Drawing.Point(272, 50)
        Me.ComboBoxAColor.Name = "ComboBoxAColor"
        Me.ComboBoxAColor.Size = New System.Drawing.Size(90, 21)
        Me.ComboBoxAColor.Items.AddRange(New Object() {"Red", "Green", "Blue"})
        Me.ComboBoxAColor.TabIndex = 6
        '
        'CheckBoxViewArea
        '
        Me.CheckBoxViewArea.UseVisualStyleBackColor = True
        Me.CheckBoxViewArea.Location = New System.Drawing.Point(3, 64)
        Me.CheckBoxViewArea.Name = "CheckBoxViewArea"
        Me.CheckBoxViewArea.Size = New System.Drawing.Size(100, 20)
        Me.CheckBoxViewArea.Text = "Always show"
        Me.CheckBoxViewArea.TabIndex = 7
        '
        'CheckBoxALiveGraph
        '
        Me.CheckBoxALiveGraph.UseVisualStyleBackColor = True
        Me.CheckBoxALiveGraph.Location = New System.Drawing.Point(3, 86)
        Me.CheckBoxALiveGraph.Name = "CheckBoxALiveGraph"
        Me.CheckBoxALiveGraph.Size = New System.Drawing.Size(100, 20)
        Me.CheckBoxALiveGraph.Text = "Live graph"
        Me.CheckBoxALiveGraph.TabIndex = 8
        '
        'ButtonRemoveAreaFrame
        '
        Me.ButtonRemoveAreaFrame.UseVisualStyleBackColor = True
        Me.ButtonRemoveAreaFrame.Location = New System.Drawing.Point(3, 110)
        Me.ButtonRemoveAreaFrame.Name = "ButtonRemoveAreaFrame"
        Me.ButtonRemoveAreaFrame.Size = New System.Drawing.Size(78, 23)
        Me.ButtonRemoveAreaFrame.Text = "Clear frame"
        Me.ButtonRemoveAreaFrame.TabIndex = 9
        '
        'ButtonRemoveAreaAll
        '
        Me.ButtonRemoveAreaAll.UseVisualStyleBackColor = True
        Me.ButtonRemoveAreaAll.Location = New System.Drawing.Point(84, 110)
        Me.ButtonRemoveAreaAll.Name = "ButtonRemoveAreaAll"
        Me.ButtonRemoveAreaAll.Size = New System.Drawing.Size(78, 23)
        Me.ButtonRemoveAreaAll.Text = "Clear all"
        Me.ButtonRemoveAreaAll.TabIndex = 10
        '
        'ButtonCopyArea
        '
        Me.ButtonCopyArea.UseVisualStyleBackColor = True
        Me.ButtonCopyArea.Location = New System.Drawing.Point(272, 80)
        Me.ButtonCopyArea.Name = "ButtonCopyArea"
        Me.ButtonCopyArea.Size = New System.Drawing.Size(90, 23)
        Me.ButtonCopyArea.Text = "Copy"
        Me.ButtonCopyArea.TabIndex = 11
        '
        'ButtonGridArea
        '
        Me.ButtonGridArea.UseVisualStyleBackColor = True
        Me.ButtonGridArea.Location = New System.Drawing.Point(272, 108)
        Me.ButtonGridArea.Name = "ButtonGridArea"
        Me.ButtonGridArea.Size = New System.Drawing.Size(90, 23)
        Me.ButtonGridArea.Text = "Grid"
        Me.ButtonGridArea.TabIndex = 12
        '
        'ChartArea
        '
        Me.ChartArea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChartArea.Visible = False
        Me.ChartArea.Location = New System.Drawing.Point(3, 140)
        Me.ChartArea.Name = "ChartArea"
        Me.ChartArea.Size = New System.Drawing.Size(366, 178)
        Me.ChartArea.TabIndex = 13
        ChartArea2.Name = "ChartArea1"
        Me.ChartArea.ChartAreas.Add(ChartArea2)
        Series5.ChartArea = "ChartArea1"
        Series5.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Point
        Series5.Color = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Series5.MarkerStyle = System.Windows.Forms.DataVisualization.Charting.MarkerStyle.Circle
        Series5.Name = "Area"
        Me.ChartArea.Series.Add(Series5)
        '
        'ToolStripM
        '
        Me.ToolStripM.ImageList = Me.ImageList3
        Me.ToolStripM.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripM.Location = New System.Drawing.Point(3, 3)
        Me.ToolStripM.Name = "ToolStripM"
        Me.ToolStripM.Size = New System.Drawing.Size(366, 25)
        Me.ToolStripM.Text = "ToolStripM"
        Me.ToolStripM.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.ToolStripButtonMSelect, Me.ToolStripButtonMText, Me.ToolStripButtonMLine, Me.ToolStripLabel2, Me.ToolStripButtonMRectangle, Me.ToolStripButtonMEllipse})
        Me.ToolStripM.TabIndex = 0
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Text = "Tool:"
        '
        'ToolStripButtonMSelect
        '
        Me.ToolStripButtonMSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonMSelect.Name = "ToolStripButtonMSelect"
        Me.ToolStripButtonMSelect.Text = "Select"
        '
        'ToolStripButtonMText
        '
        Me.ToolStripButtonMText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonMText.Name = "ToolStripButtonMText"
        Me.ToolStripButtonMText.Text = "Text"
        '
        'ToolStripButtonMLine
        '
        Me.ToolStripButtonMLine.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonMLine.Name = "ToolStripButtonMLine"
        Me.ToolStripButtonMLine.Text = "Line"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Text = "Shape:"
        '
        'ToolStripButtonMRectangle
        '
        Me.ToolStripButtonMRectangle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonMRectangle.Name = "ToolStripButtonMRectangle"
        Me.ToolStripButtonMRectangle.Text = "Rectangle"
        '
        'ToolStripButtonMEllipse
        '
        Me.ToolStripButtonMEllipse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButtonMEllipse.Name = "ToolStripButtonMEllipse"
        Me.ToolStripButtonMEllipse.Text = "Ellipse"
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(3, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(366, 80)
        Me.GroupBox1.Text = "Style"
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.ComboBoxMColor)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.ComboBoxMTextSize)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.ComboBoxMLineWidth)
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(40, 13)
        Me.Label10.Text = "Colour"
        Me.Label10.TabIndex = 0
        '
        'ComboBoxMColor
        '
        Me.ComboBoxMColor.FormattingEnabled = True
        Me.ComboBoxMColor.Location = New System.Drawing.Point(80, 19)
        Me.ComboBoxMColor.Name = "ComboBoxMColor"
        Me.ComboBoxMColor.Size = New System.Drawing.Size(160, 21)
        Me.ComboBoxMColor.TabIndex = 1
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 50)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(50, 13)
        Me.Label11.Text = "Text size"
        Me.Label11.TabIndex = 2
        '
        'ComboBoxMTextSize
        '
        Me.ComboBoxMTextSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMTextSize.FormattingEnabled = True
        Me.ComboBoxMTextSize.Location = New System.Drawing.Point(80, 47)
        Me.ComboBoxMTextSize.Name = "ComboBoxMTextSize"
        Me.ComboBoxMTextSize.Size = New System.Drawing.Size(60, 21)
        Me.ComboBoxMTextSize.Items.AddRange(New Object() {"8", "10", "12", "14", "16", "20", "24"})
        Me.ComboBoxMTextSize.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(160, 50)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(56, 13)
        Me.Label12.Text = "Line width"
        Me.Label12.TabIndex = 4
        '
        'ComboBoxMLineWidth
        '
        Me.ComboBoxMLineWidth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMLineWidth.FormattingEnabled = True
        Me.ComboBoxMLineWidth.Location = New System.Drawing.Point(230, 47)
        Me.ComboBoxMLineWidth.Name = "ComboBoxMLineWidth"
        Me.ComboBoxMLineWidth.Size = New System.Drawing.Size(60, 21)
        Me.ComboBoxMLineWidth.Items.AddRange(New Object() {"1", "2", "3", "4", "5"})
        Me.ComboBoxMLineWidth.TabIndex = 5
        '
        'CheckBoxViewMeasurements
        '
        Me.CheckBoxViewMeasurements.UseVisualStyleBackColor = True
        Me.CheckBoxViewMeasurements.Location = New System.Drawing.Point(3, 118)
        Me.CheckBoxViewMeasurements.Name = "CheckBoxViewMeasurements"
        Me.CheckBoxViewMeasurements.Size = New System.Drawing.Size(100, 20)
        Me.CheckBoxViewMeasurements.Text = "Always show"
        Me.CheckBoxViewMeasurements.TabIndex = 2
        '
        'ButtonRemoveMeasurement
        '
        Me.ButtonRemoveMeasurement.UseVisualStyleBackColor = True
        Me.ButtonRemoveMeasurement.Location = New System.Drawing.Point(3, 142)
        Me.ButtonRemoveMeasurement.Name = "ButtonRemoveMeasurement"
        Me.ButtonRemoveMeasurement.Size = New System.Drawing.Size(110, 23)
        Me.ButtonRemoveMeasurement.Text = "Remove selected"
        Me.ButtonRemoveMeasurement.TabIndex = 3
        '
        'ButtonRemoveMeasurementsFrame
        '
        Me.ButtonRemoveMeasurementsFrame.UseVisualStyleBackColor = True
        Me.ButtonRemoveMeasurementsFrame.Location = New System.Drawing.Point(116, 142)
        Me.ButtonRemoveMeasurementsFrame.Name = "ButtonRemoveMeasurementsFrame"
        Me.ButtonRemoveMeasurementsFrame.Size = New System.Drawing.Size(80, 23)
        Me.ButtonRemoveMeasurementsFrame.Text = "Clear frame"
        Me.ButtonRemoveMeasurementsFrame.TabIndex = 4
        '
        'ButtonRemoveMeasurementsAll
        '
        Me.ButtonRemoveMeasurementsAll.UseVisualStyleBackColor = True
        Me.ButtonRemoveMeasurementsAll.Location = New System.Drawing.Point(199, 142)
        Me.ButtonRemoveMeasurementsAll.Name = "ButtonRemoveMeasurementsAll"
        Me.ButtonRemoveMeasurementsAll.Size = New System.Drawing.Size(80, 23)
        Me.ButtonRemoveMeasurementsAll.Text = "Clear all"
        Me.ButtonRemoveMeasurementsAll.TabIndex = 5
        '
        'ButtonCopyMeasurements
        '
        Me.ButtonCopyMeasurements.UseVisualStyleBackColor = True
        Me.ButtonCopyMeasurements.Location = New System.Drawing.Point(292, 118)
        Me.ButtonCopyMeasurements.Name = "ButtonCopyMeasurements"
        Me.ButtonCopyMeasurements.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCopyMeasurements.Text = "Copy"
        Me.ButtonCopyMeasurements.TabIndex = 6
        '
        'ButtonGridMeasure
        '
        Me.ButtonGridMeasure.UseVisualStyleBackColor = True
        Me.ButtonGridMeasure.Location = New System.Drawing.Point(292, 142)
        Me.ButtonGridMeasure.Name = "ButtonGridMeasure"
        Me.ButtonGridMeasure.Size = New System.Drawing.Size(75, 23)
        Me.ButtonGridMeasure.Text = "Grid"
        Me.ButtonGridMeasure.TabIndex = 7
        '
        'TabPage3
        '
        Me.TabPage3.UseVisualStyleBackColor = True
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(386, 354)
        Me.TabPage3.Text = "Movie"
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Controls.Add(Me.Label4)
        Me.TabPage3.Controls.Add(Me.cmbProfile)
        Me.TabPage3.Controls.Add(Me.Label5)
        Me.TabPage3.Controls.Add(Me.cmbPreset)
        Me.TabPage3.Controls.Add(Me.Label6)
        Me.TabPage3.Controls.Add(Me.cmbTune)
        Me.TabPage3.Controls.Add(Me.Label7)
        Me.TabPage3.Controls.Add(Me.cmbMovieSize)
        Me.TabPage3.Controls.Add(Me.Label8)
        Me.TabPage3.Controls.Add(Me.NumericUpDownMovieFPS)
        Me.TabPage3.Controls.Add(Me.RadioButtonMovieFull)
        Me.TabPage3.Controls.Add(Me.RadioButtonMovieRange)
        Me.TabPage3.Controls.Add(Me.NumericUpDownExportMovie1)
        Me.TabPage3.Controls.Add(Me.NumericUpDownExportMovie2)
        Me.TabPage3.Controls.Add(Me.ButtonMovieExport)
        Me.TabPage3.Controls.Add(Me.ButtonMovieCancel)
        Me.TabPage3.Controls.Add(Me.ListBoxLog)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 13)
        Me.Label4.Text = "Profile"
        Me.Label4.TabIndex = 0
        '
        'cmbProfile
        '
        Me.cmbProfile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProfile.FormattingEnabled = True
        Me.cmbProfile.Location = New System.Drawing.Point(70, 6)
        Me.cmbProfile.Name = "cmbProfile"
        Me.cmbProfile.Size = New System.Drawing.Size(110, 21)
        Me.cmbProfile.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 36)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.Text = "Preset"
        Me.Label5.TabIndex = 2
        '
        'cmbPreset
        '
        Me.cmbPreset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPreset.FormattingEnabled = True
        Me.cmbPreset.Location = New System.Drawing.Point(70, 33)
        Me.cmbPreset.Name = "cmbPreset"
        Me.cmbPreset.Size = New System.Drawing.Size(110, 21)
        Me.cmbPreset.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 63)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 13)
        Me.Label6.Text = "Tune"
        Me.Label6.TabIndex = 4
        '
        'cmbTune
        '
        Me.cmbTune.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTune.FormattingEnabled = True
        Me.cmbTune.Location = New System.Drawing.Point(70, 60)
        Me.cmbTune.Name = "cmbTune"
        Me.cmbTune.Size = New System.Drawing.Size(110, 21)
        Me.cmbTune.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 90)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 13)
        Me.Label7.Text = "Size"
        Me.Label7.TabIndex = 6
        '
        'cmbMovieSize
        '
        Me.cmbMovieSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMovieSize.FormattingEnabled = True
        Me.cmbMovieSize.Location = New System.Drawing.Point(70, 87)
        Me.cmbMovieSize.Name = "cmbMovieSize"
        Me.cmbMovieSize.Size = New System.Drawing.Size(110, 21)
        Me.cmbMovieSize.TabIndex = 7
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 117)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 13)
        Me.Label8.Text = "FPS"
        Me.Label8.TabIndex = 8
        '
        'NumericUpDownMovieFPS
        '
        Me.NumericUpDownMovieFPS.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDownMovieFPS.Value = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDownMovieFPS.Location = New System.Drawing.Point(70, 114)
        Me.NumericUpDownMovieFPS.Name = "NumericUpDownMovieFPS"
        Me.NumericUpDownMovieFPS.Size = New System.Drawing.Size(60, 20)
        Me.NumericUpDownMovieFPS.TabIndex = 9
        '
        'RadioButtonMovieFull
        '
        Me.RadioButtonMovieFull.Checked = True
        Me.RadioButtonMovieFull.TabStop = True
        Me.RadioButtonMovieFull.UseVisualStyleBackColor = True
        Me.RadioButtonMovieFull.Location = New System.Drawing.Point(200, 6)
        Me.RadioButtonMovieFull.Name = "RadioButtonMovieFull"
        Me.RadioButtonMovieFull.Size = New System.Drawing.Size(110, 20)
        Me.RadioButtonMovieFull.Text = "All frames"
        Me.RadioButtonMovieFull.TabIndex = 10
        '
        'RadioButtonMovieRange
        '
        Me.RadioButtonMovieRange.UseVisualStyleBackColor = True
        Me.RadioButtonMovieRange.Location = New System.Drawing.Point(200, 30)
        Me.RadioButtonMovieRange.Name = "RadioButtonMovieRange"
        Me.RadioButtonMovieRange.Size = New System.Drawing.Size(110, 20)
        Me.RadioButtonMovieRange.Text = "Frames from - to"
        Me.RadioButtonMovieRange.TabIndex = 11
        '
        'NumericUpDownExportMovie1
        '
        Me.NumericUpDownExportMovie1.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumericUpDownExportMovie1.Location = New System.Drawing.Point(200, 56)
        Me.NumericUpDownExportMovie1.Name = "NumericUpDownExportMovie1"
        Me.NumericUpDownExportMovie1.Size = New System.Drawing.Size(70, 20)
        Me.NumericUpDownExportMovie1.TabIndex = 12
        '
        'NumericUpDownExportMovie2
        '
        Me.NumericUpDownExportMovie2.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumericUpDownExportMovie2.Location = New System.Drawing.Point(280, 56)
        Me.NumericUpDownExportMovie2.Name = "NumericUpDownExportMovie2"
        Me.NumericUpDownExportMovie2.Size = New System.Drawing.Size(70, 20)
        Me.NumericUpDownExportMovie2.TabIndex = 13
        '
        'ButtonMovieExport
        '
        Me.ButtonMovieExport.UseVisualStyleBackColor = True
        Me.ButtonMovieExport.Location = New System.Drawing.Point(200, 111)
        Me.ButtonMovieExport.Name = "ButtonMovieExport"
        Me.ButtonMovieExport.Size = New System.Drawing.Size(75, 23)
        Me.ButtonMovieExport.Text = "Export"
        Me.ButtonMovieExport.TabIndex = 14
        '
        'ButtonMovieCancel
        '
        Me.ButtonMovieCancel.Enabled = False
        Me.ButtonMovieCancel.UseVisualStyleBackColor = True
        Me.ButtonMovieCancel.Location = New System.Drawing.Point(280, 111)
        Me.ButtonMovieCancel.Name = "ButtonMovieCancel"
        Me.ButtonMovieCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonMovieCancel.Text = "Cancel"
        Me.ButtonMovieCancel.TabIndex = 15
        '
        'ListBoxLog
        '
        Me.ListBoxLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListBoxLog.FormattingEnabled = True
        Me.ListBoxLog.HorizontalScrollbar = True
        Me.ListBoxLog.Location = New System.Drawing.Point(6, 142)
        Me.ListBoxLog.Name = "ListBoxLog"
        Me.ListBoxLog.Size = New System.Drawing.Size(372, 204)
        Me.ListBoxLog.TabIndex = 16
        '
        'TabPage4
        '
        Me.TabPage4.UseVisualStyleBackColor = True
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(386, 354)
        Me.TabPage4.Text = "Plug-ins"
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Controls.Add(Me.ComboBoxPlugins)
        Me.TabPage4.Controls.Add(Me.ButtonPluginRun)
        Me.TabPage4.Controls.Add(Me.LabelPluginTitle)
        Me.TabPage4.Controls.Add(Me.CheckBoxScriptsUseT)
        Me.TabPage4.Controls.Add(Me.Label9)
        Me.TabPage4.Controls.Add(Me.TextBoxPluginLog)
        '
        'ComboBoxPlugins
        '
        Me.ComboBoxPlugins.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxPlugins.FormattingEnabled = True
        Me.ComboBoxPlugins.Location = New System.Drawing.Point(6, 6)
        Me.ComboBoxPlugins.Name = "ComboBoxPlugins"
        Me.ComboBoxPlugins.Size = New System.Drawing.Size(250, 21)
        Me.ComboBoxPlugins.TabIndex = 0
        '
        'ButtonPluginRun
        '
        Me.ButtonPluginRun.UseVisualStyleBackColor = True
        Me.ButtonPluginRun.Location = New System.Drawing.Point(262, 5)
        Me.ButtonPluginRun.Name = "ButtonPluginRun"
        Me.ButtonPluginRun.Size = New System.Drawing.Size(75, 23)
        Me.ButtonPluginRun.Text = "Run"
        Me.ButtonPluginRun.TabIndex = 1
        '
        'LabelPluginTitle
        '
        Me.LabelPluginTitle.AutoSize = False
        Me.LabelPluginTitle.Location = New System.Drawing.Point(6, 33)
        Me.LabelPluginTitle.Name = "LabelPluginTitle"
        Me.LabelPluginTitle.Size = New System.Drawing.Size(250, 20)
        Me.LabelPluginTitle.Text = ""
        Me.LabelPluginTitle.TabIndex = 2
        '
        'CheckBoxScriptsUseT
        '
        Me.CheckBoxScriptsUseT.UseVisualStyleBackColor = True
        Me.CheckBoxScriptsUseT.Location = New System.Drawing.Point(262, 33)
        Me.CheckBoxScriptsUseT.Name = "CheckBoxScriptsUseT"
        Me.CheckBoxScriptsUseT.Size = New System.Drawing.Size(118, 20)
        Me.CheckBoxScriptsUseT.Text = "All time points"
        Me.CheckBoxScriptsUseT.TabIndex = 3
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 222)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(25, 13)
        Me.Label9.Text = "Log"
        Me.Label9.TabIndex = 4
        '
        'TextBoxPluginLog
        '
        Me.TextBoxPluginLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPluginLog.Multiline = True
        Me.TextBoxPluginLog.ReadOnly = True
        Me.TextBoxPluginLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxPluginLog.Location = New System.Drawing.Point(6, 240)
        Me.TextBoxPluginLog.Name = "TextBoxPluginLog"
        Me.TextBoxPluginLog.Size = New System.Drawing.Size(372, 106)
        Me.TextBoxPluginLog.TabIndex = 5
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Visible = False
        Me.ToolStrip3.Location = New System.Drawing.Point(0, 25)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(1264, 25)
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1264, 880)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.ToolStrip3)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        'The name is lower case: ModuleMain finds the form through OpenForms("formmain"),
        'which Mono matches case-sensitively.
        Me.Name = "formmain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SybeDex"
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStripM.ResumeLayout(False)
        Me.ToolStripM.PerformLayout()
        Me.TabPageMeasure.ResumeLayout(False)
        Me.TabPageMeasure.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.TabToolArea.ResumeLayout(False)
        Me.TabToolArea.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabToolCount.ResumeLayout(False)
        Me.TabToolCount.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
