Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents CheckBoxZoomInterpolation As CheckBox
    Friend WithEvents CheckBoxZoom As CheckBox
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripButton5 As ToolStripButton
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents mnuExportImageToTiff As ToolStripMenuItem
    Friend WithEvents SaveFileDialog1 As SaveFileDialog
    Friend WithEvents ToolStrip3 As ToolStrip
    Friend WithEvents ToolStripDropDownButton1 As ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripComboBoxSharpCh1 As ToolStripComboBox
    Friend WithEvents ToolStripComboBoxSharpCh2 As ToolStripComboBox
    Friend WithEvents ToolStripComboBoxSharpCh3 As ToolStripComboBox
    Friend WithEvents ToolStripComboBoxSharpCh4 As ToolStripComboBox
    Friend WithEvents ToolStripDropDownButton2 As ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ToolStripComboBoxNoiseCh1 As ToolStripComboBox
    Friend WithEvents ToolStripComboBoxNoiseCh2 As ToolStripComboBox
    Friend WithEvents ToolStripComboBoxNoiseCh3 As ToolStripComboBox
    Friend WithEvents ToolStripComboBoxNoiseCh4 As ToolStripComboBox
    Friend WithEvents RangeBar4 As Zzzz.ZzzzRangeBar
    Friend WithEvents RangeBar3 As Zzzz.ZzzzRangeBar
    Friend WithEvents RangeBar2 As Zzzz.ZzzzRangeBar
    Friend WithEvents RangeBar1 As Zzzz.ZzzzRangeBar
    Friend WithEvents TrackBarGammaCh4 As TrackBar
    Friend WithEvents TrackBarGammaCh3 As TrackBar
    Friend WithEvents TrackBarGammaCh2 As TrackBar
    Friend WithEvents CheckBoxOverlay As CheckBox
    Friend WithEvents ImageList2 As ImageList
    Friend WithEvents ButtonGamma4 As Button
    Friend WithEvents ButtonGamma3 As Button
    Friend WithEvents ButtonGamma2 As Button
    Friend WithEvents ButtonGamma1 As Button
    Friend WithEvents ButtonRange4 As Button
    Friend WithEvents ButtonRange3 As Button
    Friend WithEvents ButtonRange2 As Button
    Friend WithEvents ButtonRange1 As Button
    Friend WithEvents TabControl1 As TabControl
End Class
