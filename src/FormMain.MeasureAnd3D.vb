' Drives the measurement toolbar, the 3D viewer launch and the image exports of the main form. The
' 3D button loads every Z plane in turn and writes each to one temp TIFF, then starts an external
' viewer with that file and a Z-to-XY spacing ratio. The all-images export walks the tree nodes
' the same way. Both wait on BGWorker1 before working and change shared state (CurZ, EnableRedraw,
' CurExport) that they put back at the end.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Sub ToolStripComboBoxRoiHeight_TextChanged(sender As Object, e As EventArgs) _
        Handles ToolStripComboBoxRoiHeight.TextChanged
        If (IsNumeric(ToolStripComboBoxRoiHeight.Text)) Then
            SetROI()
        Else
            ' Non-numeric text is replaced by 100. Setting Text fires this handler again, so
            ' SetROI then runs with the numeric value.
            ToolStripComboBoxRoiHeight.Text = 100
        End If
    End Sub

    Private Sub Button3D_Click(sender As Object, e As EventArgs) Handles Button3D.Click
        Dim OldZ As Integer
        ' The user's plane is kept so it can be restored once the loop has stepped CurZ through
        ' every plane.
        OldZ = CurZ

        CloseProcesses("3DViewer")
        CurStep = 0
        TimerPlay.Stop()
        CheckBoxProjectionZ.Checked = False
        CheckBoxOverlay.Checked = True

        ' DoEvents keeps the UI responsive while waiting, so the background worker finishes before
        ' the planes are loaded below.
        While (BGWorker1.IsBusy)
            Application.DoEvents()
        End While
        UseWaitCursor = True

        SplitContainer1.Panel1.Enabled = False
        ' Only controls that are enabled now get disabled and tagged "Q". The restore loop
        ' re-enables just those, so controls that were already disabled stay disabled.
        For Each ctrl As Control In SplitContainer1.Panel2.Controls
            If (ctrl.Enabled = True) Then
                ctrl.Enabled = False
                ctrl.Tag = "Q"
            End If
        Next

        EnableRedraw = False
        PictureBoxProgress.Enabled = True
        PictureBoxProgress.Visible = True

        For z As Integer = 0 To numZ - 1
            CurZ = z

            LoadImages(False)
            ShowImages()
            Application.DoEvents()

            ' The last argument is False only for z = 0 and True for every later plane. This
            ' separates the first write of the temp file from the writes that follow it.
            imX.Save(Path.GetTempPath() & "sybedex3dviewer.tif", PolyImageProLib.FormatType.TIFF, z > 0)
        Next

        EnableRedraw = True
        ' CurZ is restored while EnableRedraw is on again, so the final Redraw shows the user's
        ' original plane.
        CurZ = OldZ
        Redraw(False, False)

        Dim p As New ProcessStartInfo
        p.FileName = Application.StartupPath & "\" & "3dviewer.exe"
        Dim ztodx As Double
        ' This is the Z step divided by the step of dimension 1. For example, Z length 10 over 20
        ' planes gives 0.5, and dimension-1 length 100 over 1000 elements gives 0.1, so the ratio
        ' is 5.
        ztodx = imInfo.Dimension(imInfo.DimensionZ).Length / imInfo.Dimension(imInfo.DimensionZ).NumberOfElements _
             / (imInfo.Dimension(1).Length / imInfo.Dimension(1).NumberOfElements)
        ' The arguments are separated by semicolons: the temp file path, 3, and the ratio times
        ' 100, truncated by Int (500 in the example above).
        p.Arguments = Path.GetTempPath() & "sybedex3dviewer.tif" & ";3" & ";" & Int(ztodx * 100)
        Process.Start(p)

        PictureBoxProgress.Visible = False

        SplitContainer1.Panel1.Enabled = True
        For Each ctrl As Control In SplitContainer1.Panel2.Controls
            If (ctrl.Tag = "Q") Then
                ctrl.Enabled = True
                ctrl.Tag = ""
            End If
        Next

        UseWaitCursor = False
    End Sub

    ''' <summary>
    ''' Each button's Checked state is set by comparing m with that button's mode. For one of the
    ''' five listed modes exactly one button is checked; ArrowMode and FreeShapeMode leave all five
    ''' unchecked.
    ''' </summary>
    Private Sub ToolStripButtonMHandler(m As Integer)
        ToolStripButtonMSelect.Checked = (m = PolyImageProLib.ObjectModeType.SelectionMode)
        ToolStripButtonMText.Checked = (m = PolyImageProLib.ObjectModeType.TextMode)
        ToolStripButtonMLine.Checked = (m = PolyImageProLib.ObjectModeType.LineMode)
        ToolStripButtonMRectangle.Checked = (m = PolyImageProLib.ObjectModeType.RectangleMode)
        ToolStripButtonMEllipse.Checked = (m = PolyImageProLib.ObjectModeType.EllipseMode)

        RedrawImages()
    End Sub

    Private Sub ToolStripButtonMSelect_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMSelect.Click
        ToolStripButtonMHandler(PolyImageProLib.ObjectModeType.SelectionMode)
    End Sub

    Private Sub ToolStripButtonMText_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMText.Click
        ToolStripButtonMHandler(PolyImageProLib.ObjectModeType.TextMode)
    End Sub

    Private Sub ToolStripButtonMArrow_Click(sender As Object, e As EventArgs)
        ToolStripButtonMHandler(PolyImageProLib.ObjectModeType.ArrowMode)
    End Sub

    Private Sub ToolStripButtonMLine_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMLine.Click
        ToolStripButtonMHandler(PolyImageProLib.ObjectModeType.LineMode)
    End Sub

    Private Sub ButtonRemoveMeasurementsFrame_Click(sender As Object, e As EventArgs) Handles _
        ButtonRemoveMeasurementsFrame.Click
        If (imInfo.Valid) Then
            If (MsgBox("Are you sure?", vbYesNo, "Measurements") = vbYes) Then
                ' Only the measurements of the current position are removed; the "all" button
                ' below clears every one.
                RemoveMFrame(CurPos)
                RedrawImages()
            End If
        End If
    End Sub

    Private Sub ButtonRemoveMeasurementsAll_Click(sender As Object, e As EventArgs) Handles _
        ButtonRemoveMeasurementsAll.Click
        If (imInfo.Valid) Then
            If (MsgBox("Are you sure?", vbYesNo, "Measurements") = vbYes) Then
                RemoveMAll()
                RedrawImages()
            End If
        End If
    End Sub

    Private Sub ToolStripButtonMRectangle_Click(sender As Object, e As EventArgs) Handles _
        ToolStripButtonMRectangle.Click
        ToolStripButtonMHandler(PolyImageProLib.ObjectModeType.RectangleMode)
    End Sub

    Private Sub ButtonRemoveMeasurement_Click(sender As Object, e As EventArgs) Handles ButtonRemoveMeasurement.Click
        ' Removes the measurement currently held in mSelected.
        RemoveM(mSelected)
        RedrawImages()
    End Sub

    Private Sub mnuExportImageToLIF_Click(sender As Object, e As EventArgs) Handles mnuExportImageToLIF.Click
        If (imInfo.Valid) Then
            SaveFileDialog2.FileName = ""
            SaveFileDialog2.ShowDialog()
        End If
    End Sub

    Private Sub ToolStripButtonMEllipse_Click(sender As Object, e As EventArgs) Handles ToolStripButtonMEllipse.Click
        ToolStripButtonMHandler(PolyImageProLib.ObjectModeType.EllipseMode)
    End Sub

    Private Sub ToolStripButtonMFreeShape_Click(sender As Object, e As EventArgs)
        ToolStripButtonMHandler(PolyImageProLib.ObjectModeType.FreeShapeMode)
    End Sub

    Private Sub mnuExportAllImagesToTiff_Click(sender As Object, e As EventArgs) Handles mnuExportAllImagesToTiff.Click
        Dim rs As DialogResult = FolderBrowserDialogExportAll.ShowDialog()
        If rs <> DialogResult.OK Then Return

        ' CurExport stays "TIFF" for the whole loop and is set back to "none" only after every
        ' node has been processed.
        CurExport = "TIFF"
        Redraw(False, True)

        ' The overlay choice is asked once and used for every exported node.
        Dim saveOverlays As MsgBoxResult = MsgBox("Save Overlays as GrayValue Images?", vbYesNo + vbDefaultButton2)
        Dim exportDir As String = FolderBrowserDialogExportAll.SelectedPath

        For i As Integer = 0 To TreeView1.Nodes.Item(0).Nodes.Count - 1
            Dim CurNode As TreeNode = TreeView1.Nodes.Item(0).Nodes(i)
            ' Each child of the first root node is selected in turn. Playback is stopped and the
            ' worker is awaited before imInfo is checked; nodes with invalid image info are
            ' skipped.
            TreeView1.SelectedNode = CurNode
            TimerPlay.Stop()
            While BGWorker1.IsBusy
                Application.DoEvents()
            End While

            If imInfo.Valid = False Then Continue For

            ExportToTIFF(exportDir, saveOverlays = MsgBoxResult.Yes)
        Next i

        CurExport = "none"
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
