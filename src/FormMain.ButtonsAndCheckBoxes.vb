' Routes keyboard, mouse, menu, button and check-box input on the main form into frame navigation,
' playback control, deletion of spot and area data, and display refreshes. Frame navigation shares
' CurPos (zero-based current frame), CurMax and CurStep: handlers change them, start or stop
' TimerPlay, and then call Redraw. Loading runs on BGWorker1: DoWork calls LoadImages, and
' RunWorkerCompleted then resets ranges for some channels, calls ShowImages and hides the progress
' picture. Most handlers first check imInfo.Valid and do nothing, or fall back to default key
' handling, when no image is loaded. The Blend routines compute one pixel's mixed colour and
' return it through ByRef arguments.
Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting
Imports PolyImageProLib
Imports PolyImageProLib.MouseFunctionType

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private AreaOK As Boolean = False
    ''' <summary>
    ''' The brush and pen arrays each hold four entries in the same colour order, so one index
    ''' selects a matching fill and outline.
    ''' </summary>
    Private cBrush() As SolidBrush = {Brushes.Orange, Brushes.Fuchsia, Brushes.Aqua, Brushes.Yellow}
    Private cPens() As Pen = {Pens.Orange, Pens.Fuchsia, Pens.Aqua, Pens.Yellow}
    Private CurClass As Integer = 1 'current class
    ''' <summary>
    ''' With the initial -1, the plain Right arrow test CurPos &lt; CurMax fails at CurPos 0, so
    ''' stepping forward does nothing until a frame count is set.
    ''' </summary>
    Private CurMax As Integer = -1 'current number of frames
    Private CurPos As Integer = 0 'current frame
    ''' <summary>
    ''' Values set in this file are 0 (paused), 1 and -1 (play or step forward and back), and 5 and
    ''' -5 (fast forward and back).
    ''' </summary>
    Private CurStep As Integer = 0 'stepping or playing
    Private CurTool As String = "none" 'selected graphic tool
    Private CurTab As String = "none"
    Private CurExport As String = "none"
    Private CancelExportMovie As Boolean = False
    Private eW As Integer = 1024 'export width
    Private eH As Integer = 1024 'export height
    Private doRedrawChart As Boolean = True
    ''' <summary>
    ''' Both grid buttons show this single instance, which is created together with the form.
    ''' </summary>
    Private FormDataGridView As New FormGrid
    Private FormImageProperties As New DialogProperties

    Private mDown As Boolean = False
    Private oldCurPos As Integer = 0

    Private EnableRedraw As Boolean = True
    Private mSelected As Integer = -1
    ''' <summary>
    ''' These start as empty arrays (upper bound -1 gives length 0). ProcessCmdKey scans them from
    ''' index 1 to check which control has focus.
    ''' </summary>
    Private m_TextBoxes(-1) As TextBox
    Private m_ComboBoxes(-1) As ComboBox
    Private m_Labels(-1) As Label

    ''' <summary>
    ''' imXS is unloaded in CheckTool and before area files are deleted. imXTemp is only created
    ''' here.
    ''' </summary>
    Private imXTemp As ImageBox2 = New ImageBox2Class
    Private imXS As ImageBox2 = New ImageBox2Class
    'for Treeview
    Private tvNodes As Integer = 0
    Private LIFilesCount As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Overriding ProcessCmdKey lets the form see keys before the focused control does. Returning
    ''' True consumes the key, and every other path hands it to the base handler.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Without a valid image no shortcut applies, so all keys keep their default behaviour.
        If Not imInfo.Valid Then Return MyBase.ProcessCmdKey(msg, keyData)

        ' While one of the generated text or combo boxes has focus, keys pass through, so Space
        ' and the arrow keys edit the box instead of moving frames.
        For i = 1 To m_TextBoxes.Length - 1
            If m_TextBoxes(i).Focused Then Return MyBase.ProcessCmdKey(msg, keyData)
        Next
        For i = 1 To m_ComboBoxes.Length - 1
            If m_ComboBoxes(i).Focused Then Return MyBase.ProcessCmdKey(msg, keyData)
        Next

        Select Case keyData
            Case Keys.Space
                ' Space and B are toggles. From a pause (CurStep 0) they start the timer in the
                ' chosen direction. From any nonzero CurStep, including fast play, they pause.
                If CurStep = 0 Then
                    CurStep = 1
                    ToolStripStatusLabelStatus.Text = "Play"
                    TimerPlay.Start()
                Else
                    CurStep = 0
                    ToolStripStatusLabelStatus.Text = "Pause"
                    TimerPlay.Stop()
                End If
                Return True
            Case Keys.B
                If CurStep = 0 Then
                    CurStep = -1
                    ToolStripStatusLabelStatus.Text = "Play Back"
                    TimerPlay.Start()
                Else
                    CurStep = 0
                    ToolStripStatusLabelStatus.Text = "Pause"
                    TimerPlay.Stop()
                End If
                Return True
            Case Keys.Home
                ' Home returns to the first frame and stops the timer, whatever direction was
                ' playing.
                CurPos = 0
                CurStep = 0
                ToolStripStatusLabelStatus.Text = "Stop"
                TimerPlay.Stop()
                Redraw(False, True)
                Return True
            ' keyData must match a combination exactly, so Ctrl-Shift-Right falls through to the
            ' base handler.
            Case Keys.Right, Keys.Right Or Keys.Shift, Keys.Right Or Keys.Control
                ' An arrow key records the direction in CurStep but stops the timer, so each press
                ' moves a fixed number of frames once.
                CurStep = 1
                If keyData = (Keys.Right Or Keys.Control) Then
                    ' A jump that would pass the last frame is skipped, not clamped. With CurMax
                    ' 99, CurPos 95 and a step of 10, 105 > 99, so CurPos stays 95 while the
                    ' status text still reports the step.
                    If CurPos + My.Settings.CtrlArrowStepSize <= CurMax Then CurPos += My.Settings.CtrlArrowStepSize
                    ToolStripStatusLabelStatus.Text = "(Ctrl-Right) " & My.Settings.CtrlArrowStepSize & " Steps Foward"
                ElseIf keyData = (Keys.Right Or Keys.Shift) Then
                    If CurPos + My.Settings.ShiftArrowStepSize <= CurMax Then CurPos += My.Settings.ShiftArrowStepSize
                    ToolStripStatusLabelStatus.Text = "(Shift-Right) " & My.Settings.ShiftArrowStepSize & " Steps Foward"
                Else
                    ' The plain arrow stops at the ends: at CurPos = CurMax it leaves the position
                    ' unchanged.
                    If CurPos < CurMax Then CurPos += 1
                    ToolStripStatusLabelStatus.Text = "Step Foward"
                End If
                TimerPlay.Stop()
                Redraw(False, True)
                Return True
            Case Keys.Left, Keys.Left Or Keys.Shift, Keys.Left Or Keys.Control
                CurStep = -1
                If keyData = (Keys.Left Or Keys.Control) Then
                    ' Backward jumps follow the same rule. With CurPos 3 and a step of 10, 3 - 10
                    ' < 0, so the position stays 3 instead of going to 0.
                    If CurPos - My.Settings.CtrlArrowStepSize >= 0 Then CurPos -= My.Settings.CtrlArrowStepSize
                    ToolStripStatusLabelStatus.Text = "(Ctrl-Left) " & My.Settings.CtrlArrowStepSize & " Steps Backward"
                ElseIf keyData = (Keys.Left Or Keys.Shift) Then
                    If CurPos - My.Settings.ShiftArrowStepSize >= 0 Then CurPos -= My.Settings.ShiftArrowStepSize
                    ToolStripStatusLabelStatus.Text = "(Shift-Left) " & My.Settings.ShiftArrowStepSize & " Steps Backward"
                Else
                    If CurPos > 0 Then CurPos -= 1
                    ToolStripStatusLabelStatus.Text = "Step Backward"
                End If
                TimerPlay.Stop()
                Redraw(False, True)
                Return True
            Case Keys.PageDown
                ' PageDown and PageUp start the timer with a step of 5, which passes over the 4
                ' frames in between, as the status text says. They do not toggle, so a second
                ' press keeps playing.
                CurStep = -5
                ToolStripStatusLabelStatus.Text = "Fast Backwards (Skip 4)"
                TimerPlay.Start()
                Return True
            Case Keys.PageUp
                CurStep = 5
                ToolStripStatusLabelStatus.Text = "Fast Forward (Skip 4)"
                TimerPlay.Start()
                Return True
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

    'Event that happens when the doWork part of background worker is called.
    'Do NOT MODIFY FormMain object inside this method
    Private Sub BGWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BGWorker1.DoWork
        ' This runs on the worker thread. The form's state is read here but is changed only in
        ' RunWorkerCompleted.
        If Not imInfo.Valid Then Return

        ' e.Argument is an Object and is used directly as the condition, so it is converted to
        ' Boolean. Its truth value is passed on to LoadImages.
        If e.Argument Then '<-E.Argument is the value passed in RunWorkerAsync().
            LoadImages(True)
        Else
            LoadImages(False)
        End If
    End Sub

    ''' <summary>
    ''' BackgroundWorker raises this event on the thread that started the worker, so the form's
    ''' controls can be updated here.
    ''' </summary>
    Private Sub BGWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BGWorker1.RunWorkerCompleted
        ' Position i - 1 in each array belongs to channel i. Both arrays hold six entries, so the
        ' loop below needs MaxChannels to be at most 6.
        Dim cCheckChannel() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        Dim cButtonRange() As Button = {ButtonRange1, ButtonRange2, ButtonRange3, ButtonRange4, ButtonRange5, ButtonRange6}

        If Not imInfo.Valid Then Return

        For i As Integer = 1 To MaxChannels
            ' A range is reset only for a channel that is both checked and has image 3 showing on
            ' its range button. Other channels keep their current range.
            If cCheckChannel(i - 1).Checked And cButtonRange(i - 1).ImageIndex = 3 Then
                ResetRange(i)
            End If
        Next

        ShowImages()
        PictureBoxProgress.Visible = False
    End Sub

    Private Sub BlendARed(ByVal red1 As Integer, ByVal green1 As Integer, ByVal blue1 As Integer, ByVal red2 As Integer, ByVal blendRed As Double, ByRef red3 As Integer, ByRef green3 As Integer, ByRef blue3 As Integer, ByVal maxScale As Integer)
        ' The blend colour's own channel gets red2*blendRed*maxScale/256 added, and all three base
        ' channels are scaled by (255 - red2*blendRed)/255. Example: red1=green1=100, red2=200,
        ' blendRed=0.5, maxScale=256 gives red3 = 100*155/255 + 100 = 160.78, stored as 161, and
        ' green3 = 60.78, stored as 61. Assigning the Double to Integer rounds rather than
        ' truncates. Inputs in 0..255 with blendRed in 0..1 and maxScale up to 256 keep results
        ' within 0..255, and 16-bit base values with maxScale 65536 within 0..65535. The Green and
        ' Blue variants follow the same rule.
        red3 = red1 * (255 - red2 * blendRed) / 255 + (red2 * blendRed * maxScale / 256)
        green3 = green1 * (255 - red2 * blendRed) / 255
        blue3 = blue1 * (255 - red2 * blendRed) / 255
    End Sub
    Private Sub BlendAGreen(ByVal red1 As Integer, ByVal green1 As Integer, ByVal blue1 As Integer, ByVal green2 As Integer, ByVal blendGreen As Double, ByRef red3 As Integer, ByRef green3 As Integer, ByRef blue3 As Integer, ByVal maxScale As Integer)
        red3 = red1 * (255 - green2 * blendGreen) / 255
        green3 = green1 * (255 - green2 * blendGreen) / 255 + (green2 * blendGreen * maxScale / 256)
        blue3 = blue1 * (255 - green2 * blendGreen) / 255
    End Sub
    Private Sub BlendABlue(ByVal red1 As Integer, ByVal green1 As Integer, ByVal blue1 As Integer, ByVal Blue2 As Integer, ByVal blendBlue As Double, ByRef red3 As Integer, ByRef green3 As Integer, ByRef blue3 As Integer, ByVal maxScale As Integer)
        red3 = red1 * (255 - Blue2 * blendBlue) / 255
        green3 = green1 * (255 - Blue2 * blendBlue) / 255
        blue3 = blue1 * (255 - Blue2 * blendBlue) / 255 + (Blue2 * blendBlue * maxScale / 256)
    End Sub
    Private Sub BlueToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BlueToolStripMenuItem.Click
        ' The channel number is the last character of the name of the control that opened the
        ' context menu. A name ending in "3" sets LUT(3). Only one digit is read, and the string
        ' is converted to Integer on assignment.
        Dim index As Integer = Microsoft.VisualBasic.Right(DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl.Name, 1)
        ' The LUT entry is stored as a colour name string. ShowChannels runs before the redraw.
        LUT(index) = "Blue"
        ShowChannels()
        Redraw(True)
    End Sub

    Private Sub ButtonC1_Click(sender As Object, e As EventArgs) Handles ButtonC1.Click
        ' OrElse skips the confirmation box when no image is loaded. Answering No leaves the spots
        ' untouched.
        If Not imInfo.Valid OrElse MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Counts") = vbNo Then Return

        ' Buttons C1 to C4 differ only in the class number, 1 to 4, passed with the current frame.
        Database.RemoveSpotsFrameClass(CurPos, 1)
        Redraw(True, True)
    End Sub
    Private Sub ButtonC2_Click(sender As Object, e As EventArgs) Handles ButtonC2.Click
        If Not imInfo.Valid OrElse MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Counts") = vbNo Then Return

        Database.RemoveSpotsFrameClass(CurPos, 2)
        Redraw(True, True)
    End Sub
    Private Sub ButtonC3_Click(sender As Object, e As EventArgs) Handles ButtonC3.Click
        If Not imInfo.Valid OrElse MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Counts") = vbNo Then Return

        Database.RemoveSpotsFrameClass(CurPos, 3)
        Redraw(True, True)
    End Sub
    Private Sub ButtonC4_Click(sender As Object, e As EventArgs) Handles ButtonC4.Click
        If Not imInfo.Valid OrElse MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Counts") = vbNo Then Return

        Database.RemoveSpotsFrameClass(CurPos, 4)
        Redraw(True, True)
    End Sub
    Private Sub ButtonCopyArea_Click(sender As Object, e As EventArgs) Handles ButtonCopyArea.Click
        ' Copy Area and Copy Counts make the same call, CreateChart(True).
        CreateChart(True)

    End Sub
    Private Sub ButtonCopyCounts_Click(sender As Object, e As EventArgs) Handles ButtonCopyCounts.Click
        CreateChart(True)

    End Sub
    Private Sub ButtonGamma1_Click(sender As Object, e As EventArgs) Handles ButtonGamma1.Click
        ' The status text reports gamma 1 for trackbar value 100, so each gamma trackbar holds the
        ' gamma times 100. Each of the six gamma buttons resets one channel.
        TrackBarGammaCh1.Value = 100
        ToolStripStatusLabelStatus.Text = "Gamma Channel1 value set to: 1"
        Redraw(True)
    End Sub
    Private Sub ButtonGamma2_Click(sender As Object, e As EventArgs) Handles ButtonGamma2.Click
        TrackBarGammaCh2.Value = 100
        ToolStripStatusLabelStatus.Text = "Gamma Channel2 value set to: 1"
        Redraw(True)
    End Sub
    Private Sub ButtonGamma3_Click(sender As Object, e As EventArgs) Handles ButtonGamma3.Click
        TrackBarGammaCh3.Value = 100
        ToolStripStatusLabelStatus.Text = "Gamma Channel3 value set to: 1"
        Redraw(True)
    End Sub
    Private Sub ButtonGamma4_Click(sender As Object, e As EventArgs) Handles ButtonGamma4.Click
        TrackBarGammaCh4.Value = 100
        ToolStripStatusLabelStatus.Text = "Gamma Channel4 value set to: 1"
        Redraw(True)
    End Sub
    Private Sub ButtonGamma5_Click(sender As Object, e As EventArgs) Handles ButtonGamma5.Click
        TrackBarGammaCh5.Value = 100
        ToolStripStatusLabelStatus.Text = "Gamma Channel5 value set to: 1"
        Redraw(True)
    End Sub
    Private Sub ButtonGamma6_Click(sender As Object, e As EventArgs) Handles ButtonGamma6.Click
        TrackBarGammaCh6.Value = 100
        ToolStripStatusLabelStatus.Text = "Gamma Channel6 value set to: 1"
        Redraw(True)
    End Sub
    Private Sub ButtonGridArea_Click(sender As Object, e As EventArgs) Handles ButtonGridArea.Click
        ' Hiding first means Show is always called on a hidden form, including when the grid
        ' window is already open.
        FormDataGridView.Hide()
        FormDataGridView.Show()
    End Sub
    Private Sub ButtonGridCount_Click(sender As Object, e As EventArgs) Handles ButtonGridCount.Click
        FormDataGridView.Hide()
        FormDataGridView.Show()
    End Sub
    Private Sub ButtonRange1_Click(sender As Object, e As EventArgs) Handles ButtonRange1.Click
        ' The range buttons pass their 1-based channel number to RangeBarMouseDoubleClick.
        RangeBarMouseDoubleClick(1)
    End Sub
    Private Sub ButtonRange2_Click(sender As Object, e As EventArgs) Handles ButtonRange2.Click
        RangeBarMouseDoubleClick(2)
    End Sub
    Private Sub ButtonRange3_Click(sender As Object, e As EventArgs) Handles ButtonRange3.Click
        RangeBarMouseDoubleClick(3)
    End Sub
    Private Sub ButtonRange4_Click(sender As Object, e As EventArgs) Handles ButtonRange4.Click
        RangeBarMouseDoubleClick(4)
    End Sub
    Private Sub ButtonRange5_Click(sender As Object, e As EventArgs) Handles ButtonRange5.Click
        RangeBarMouseDoubleClick(5)
    End Sub
    Private Sub ButtonRange6_Click(sender As Object, e As EventArgs) Handles ButtonRange6.Click
        RangeBarMouseDoubleClick(6)
    End Sub
    Private Sub ButtonRemoveAreaAll_Click(sender As Object, e As EventArgs) Handles ButtonRemoveAreaAll.Click
        ' This pattern matches every .tif file in the folder named from the parent and image names
        ' under DataStoragePath.
        Dim ch1Str As String = DataStoragePath & "Area_" & imInfo.ParentName & "_" & imInfo.Name & "\" & "*.tif"
        If MsgBox("Do you want to remove the area measurement from all frames?", MsgBoxStyle.YesNo) = vbYes Then
            imXS.Unload()
            ' Every .tif in this image's area folder is deleted before the database rows are
            ' removed. Kill raises an error when the pattern matches no file, so it runs only when
            ' Dir finds one, as the per-frame removal checks File.Exists first.
            If Dir(ch1Str) <> "" Then Kill(ch1Str)
            Database.RemoveAreaAll()
            Redraw(True, True)
        End If
    End Sub

    Private Sub ButtonRemoveAreaFrame_Click(sender As Object, e As EventArgs) Handles ButtonRemoveAreaFrame.Click
        ' The frame number is zero-padded to four digits. At CurPos 7 the file is
        ' "area_0007_C1.tif" in the same area folder that the remove-all handler clears.
        Dim ch1Str As String = DataStoragePath & "Area_" & imInfo.ParentName & "_" & imInfo.Name & "\" & "area_" &
                Strings.Format(CurPos, "0000") & "_C1.tif"
        If MsgBox("Do you want to remove the area measurement from this frame?", MsgBoxStyle.YesNo) = vbYes Then
            imXS.Unload()
            ' Kill raises an error on a missing file, so the existence check lets a frame with no
            ' area file still have its database rows removed.
            If File.Exists(ch1Str) Then Kill(ch1Str)
            Database.RemoveAreaFrame(CurPos)
            Redraw(True, True)
        End If
    End Sub
    Private Sub ButtonRemoveSpotsAll_Click(sender As Object, e As EventArgs) Handles ButtonRemoveSpotsAll.Click
        If Not imInfo.Valid OrElse MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Counts") = vbNo Then Return

        Database.RemoveSpotsAll()
        Redraw(True, True)
    End Sub
    Private Sub ButtonRemoveSpotsFrame_Click(sender As Object, e As EventArgs) Handles ButtonRemoveSpotsFrame.Click
        If Not imInfo.Valid OrElse MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Counts") = vbNo Then Return

        Database.RemoveSpotsFrame(CurPos)
        Redraw(True, True)
    End Sub
    Private Sub ChartArea_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartArea.MouseDown
        ' Only a click on a data point changes the frame. Clicks on axes, labels or empty plot
        ' space are ignored.
        Dim result As HitTestResult = ChartArea.HitTest(e.X, e.Y)
        If result.ChartElementType = ChartElementType.DataPoint Then
            ChartArea.Series(0).Points(result.PointIndex).Color = Color.Red
            ' The X value of a point is a 1-based frame number and CurPos is 0-based. Clicking the
            ' point at X 12 selects CurPos 11.
            Dim position As Integer = CInt(ChartArea.Series(0).Points(result.PointIndex).XValue)
            CurStep = 0
            CurPos = position - 1
            Redraw(False, True)

        End If
    End Sub
    Private Sub ChartCount_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ChartCount.MouseDown
        Dim result As HitTestResult = ChartCount.HitTest(e.X, e.Y)
        If result.ChartElementType = ChartElementType.DataPoint Then
            ' Unlike the area chart, which always reads Series(0), this handler uses the series
            ' that was hit, so any count series can select a frame.
            Dim position As Integer = CInt(result.Series.Points(result.PointIndex).XValue)
            result.Series.Points(result.PointIndex).Color = Color.Red
            CurStep = 0
            CurPos = position - 1
            Redraw(False, True)
        End If
    End Sub
    Private Sub CheckBoxALiveGraph_Click(sender As Object, e As EventArgs) Handles CheckBoxALiveGraph.Click
        CreateChart()
    End Sub
    Private Sub CheckBoxCAccumulated_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCAccumulated.CheckedChanged
        ' A mouse click on this box raises CheckedChanged before Click, so Redraw runs first and
        ' CreateChart second. A change made in code raises only CheckedChanged.
        Redraw(True, True)
    End Sub
    Private Sub CheckBoxCAccumulated_Click(sender As Object, e As EventArgs) Handles CheckBoxCAccumulated.Click
        CreateChart()
    End Sub
    Private Sub CheckBoxChannel1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxChannel1.CheckedChanged
        If CheckBoxChannel1.Checked Then
            ' Setting the text colour to the back colour hides the label while the channel is off.
            ' The other five channel boxes repeat this pattern.
            CheckBoxChannel1.ForeColor = Color.White
        Else
            CheckBoxChannel1.ForeColor = CheckBoxChannel1.BackColor
        End If
        ShowImChannels()
        ' CurStep is nonzero during timer playback and also after an arrow-key step, which leaves
        ' it at 1 or -1. In those cases only ShowImChannels runs here.
        If (imInfo.Valid = True) And (CurStep = 0) Then
            Redraw(True)
        End If
    End Sub
    Private Sub CheckBoxChannel2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxChannel2.CheckedChanged
        If CheckBoxChannel2.Checked Then
            CheckBoxChannel2.ForeColor = Color.White
        Else
            CheckBoxChannel2.ForeColor = CheckBoxChannel2.BackColor
        End If
        ShowImChannels()
        If (imInfo.Valid = True) And (CurStep = 0) Then
            Redraw(True)
        End If
    End Sub
    Private Sub CheckBoxChannel3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxChannel3.CheckedChanged
        If CheckBoxChannel3.Checked Then
            CheckBoxChannel3.ForeColor = Color.White
        Else
            CheckBoxChannel3.ForeColor = CheckBoxChannel3.BackColor
        End If
        ShowImChannels()
        If (imInfo.Valid = True) And (CurStep = 0) Then
            Redraw(True)
        End If
    End Sub
    Private Sub CheckBoxChannel4_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxChannel4.CheckedChanged
        If CheckBoxChannel4.Checked Then
            CheckBoxChannel4.ForeColor = Color.White
        Else
            CheckBoxChannel4.ForeColor = CheckBoxChannel4.BackColor
        End If
        ShowImChannels()
        If (imInfo.Valid = True) And (CurStep = 0) Then
            Redraw(True)
        End If
    End Sub
    Private Sub CheckBoxChannel5_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxChannel5.CheckedChanged
        If CheckBoxChannel5.Checked Then
            CheckBoxChannel5.ForeColor = Color.White
        Else
            CheckBoxChannel5.ForeColor = CheckBoxChannel5.BackColor
        End If
        ShowImChannels()
        If (imInfo.Valid = True) And (CurStep = 0) Then
            Redraw(True)
        End If
    End Sub
    Private Sub CheckBoxChannel6_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxChannel6.CheckedChanged
        If CheckBoxChannel6.Checked Then
            CheckBoxChannel6.ForeColor = Color.White
        Else
            CheckBoxChannel6.ForeColor = CheckBoxChannel6.BackColor
        End If
        ShowImChannels()
        If (imInfo.Valid = True) And (CurStep = 0) Then
            Redraw(True)
        End If
    End Sub
    Private Sub CheckBoxCLiveGraph_Click(sender As Object, e As EventArgs) Handles CheckBoxCLiveGraph.Click
        CreateChart()
    End Sub
    Private Sub CheckBoxCrop_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCrop.CheckedChanged
        ' When no crop rectangle is set, or no image is loaded, the box still toggles but its icon
        ' and CurCrop.Enabled stay as they were.
        If Not imInfo.Valid OrElse Not CurCrop.isSet Then Return

        ' Both branches assign the same MouseFunction. CheckTool, called next, replaces it using
        ' the CurCrop.Enabled value set here, so the branches differ only in icon and enabled
        ' state.
        If CheckBoxCrop.Checked Then
            CheckBoxCrop.ImageIndex = 6
            CurCrop.Enabled = True
            imCh1.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh2.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh3.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh4.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh5.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh6.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imX.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
        Else
            CheckBoxCrop.ImageIndex = 7
            CurCrop.Enabled = False
            imCh1.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh2.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh3.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh4.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh5.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh6.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imX.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
        End If
        CheckTool()
        ShowImChannels()
        Redraw(True, True)
    End Sub
    Private Sub CheckBoxOverlay_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxOverlay.CheckedChanged
        If Not imInfo.Valid Then Return

        If CheckBoxOverlay.Checked Then
            CheckBoxOverlay.ImageIndex = 1 'YES
        Else
            CheckBoxOverlay.ImageIndex = 0 'NO
        End If
        ShowImChannels()
        Redraw(True)
    End Sub
    Private Sub CheckBoxZoom_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxZoom.CheckedChanged
        ' Zoom and interpolation changes only need a redraw. They do not check imInfo.Valid.
        Redraw(True)
    End Sub
    Private Sub CheckBoxZoomInterpolation_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxZoomInterpolation.CheckedChanged
        Redraw(True)
    End Sub
    ''' <summary>
    ''' MouseFunction is IPC_SET_IMAGE_SELECT_RECT only when no tool is selected and crop is off;
    ''' otherwise it is 0. imXS is unloaded and a full redraw made on every call.
    ''' </summary>
    Private Sub CheckTool()
        imXS.Unload()
        If (CurTool = "none") And (Not CurCrop.Enabled) Then
            imCh1.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh2.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh3.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh4.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh5.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imCh6.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
            imX.MouseFunction = IPC_SET_IMAGE_SELECT_RECT
        Else
            imCh1.MouseFunction = 0
            imCh2.MouseFunction = 0
            imCh3.MouseFunction = 0
            imCh4.MouseFunction = 0
            imCh5.MouseFunction = 0
            imCh6.MouseFunction = 0
            imX.MouseFunction = 0
        End If
        Redraw(True, True)
    End Sub
End Class
