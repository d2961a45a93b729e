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
End Class
