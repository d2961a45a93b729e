Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents RadioButtonARemove As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonAAdd As System.Windows.Forms.RadioButton
    Friend WithEvents ChartArea As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxCLiveGraph As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxALiveGraph As System.Windows.Forms.CheckBox
    Friend WithEvents TimerMouseUp As System.Windows.Forms.Timer
    Friend WithEvents ButtonCopyArea As System.Windows.Forms.Button
    Friend WithEvents ButtonGridArea As System.Windows.Forms.Button
    Friend WithEvents ButtonGridCount As System.Windows.Forms.Button
    Friend WithEvents PictureBoxLUT6 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxLUT5 As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonRange6 As System.Windows.Forms.Button
    Friend WithEvents ButtonRange5 As System.Windows.Forms.Button
    Friend WithEvents RangeBar5 As Zzzz.ZzzzRangeBar
    Friend WithEvents RangeBar6 As Zzzz.ZzzzRangeBar
    Friend WithEvents CheckBoxChannel6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxChannel5 As System.Windows.Forms.CheckBox
    Friend WithEvents imCh6 As AxPolyImageProLib.AxImageBox2
    Friend WithEvents imCh5 As AxPolyImageProLib.AxImageBox2
    Friend WithEvents ButtonGamma6 As System.Windows.Forms.Button
    Friend WithEvents TrackBarGammaCh6 As System.Windows.Forms.TrackBar
    Friend WithEvents ButtonGamma5 As System.Windows.Forms.Button
    Friend WithEvents TrackBarGammaCh5 As System.Windows.Forms.TrackBar
    Friend WithEvents ToolStripComboBoxSharpCh5 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripComboBoxSharpCh6 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripComboBoxNoiseCh5 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripComboBoxNoiseCh6 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImagePropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownATransparency As System.Windows.Forms.NumericUpDown
    Friend WithEvents ComboBoxAColor As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents ButtonMovieCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonMovieExport As System.Windows.Forms.Button
    Friend WithEvents ListBoxLog As System.Windows.Forms.ListBox
    Friend WithEvents cmbTune As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPreset As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbProfile As System.Windows.Forms.ComboBox
End Class
