Imports ColorPickerLib
Imports System.Windows.Forms
Imports AxPolyImageProLib
Imports ZzzzRangeBar

Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents ImageList3 As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripButtonMText As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonMLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonMRectangle As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonMEllipse As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents ComboBoxMColor As ColorPickerLib.gColorComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxMLineWidth As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxMTextSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonRemoveMeasurement As Button
    Friend WithEvents mnuExportAllImagesToTiff As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents FolderBrowserDialogExportAll As FolderBrowserDialog
    Friend WithEvents SaveFileDialog2 As SaveFileDialog
    Friend WithEvents mnuExportImageToLIF As ToolStripMenuItem
End Class
