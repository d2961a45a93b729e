' Implements movie export and MATLAB plugin runs for the main form, along with some small viewer
' handlers for channels, Z-projection, ROI size and logs. For a movie, ButtonMovieExport_Click
' locks the UI and calls FFMPEGCreate. That routine steps CurPos through the frames, saves each
' rendered frame as a numbered TIFF in the temp folder, and then hands the sequence to
' MovieCreate, which runs FFMPEG.exe and reads its progress. Cancelling works through the shared
' CancelExportMovie flag: the cancel button sets it while the frame loop's DoEvents calls let
' clicks through. For plugins, ButtonPluginRun_Click reads scripts from an INI file, starts MATLAB
' through OpenMatlab, and pushes variables and commands through ML, which echoes MATLAB's replies
' into the plugin log.
Imports System.IO
Imports System.Math
Imports PolyImageProLib.FormatType
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Windows.Forms.DataVisualization

Partial Public Class FormMain
   Inherits Form

   ''' <summary>
   ''' Setting SuppressKeyPress also marks the key handled, so Space, PageUp, PageDown, Home and the
   ''' arrow keys never reach the tree view's own navigation; every other key is passed through.
   ''' </summary>
   Private Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown
      Select Case e.KeyCode
         Case Keys.Space, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.Left, Keys.Up, Keys.Right, Keys.Down
            e.SuppressKeyPress = True
         Case Else
            e.SuppressKeyPress = False
      End Select
   End Sub


   ''' <summary>
   ''' Proceeds only when the area tool is active and its live graph box is checked. The point whose
   ''' X equals CurPos + 1 is turned green (CurPos 4 marks X = 5), and any other green point goes
   ''' back to orange (255,128,0).
   ''' </summary>
   Private Sub UpdateChart()
      If CurTool = "count" And CheckBoxCLiveGraph.Checked = True Then
         Return
      End If
      If CurTool <> "area" Then
         Return
      End If
      If CheckBoxALiveGraph.Checked = False Then
         Return
      End If
      ' Any exception, such as the chart having no series 0, is swallowed and the chart is left as
      ' it was.
      Try
         For Each pnt As DataPoint In ChartArea.Series(0).Points
            If pnt.XValue = (CurPos + 1) Then
               pnt.Color = Color.Green
            Else
               If pnt.Color = Color.Green Then
                  pnt.Color = Color.FromArgb(255, 255, 128, 0)
               End If
            End If
         Next
      Catch
      End Try
   End Sub

   Private Sub YellowToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YellowToolStripMenuItem.Click
      ' The channel number is the last character of the name of the control that opened the
      ' context menu, converted to Integer; a source control whose name ends in 3 sets LUT(3).
      Dim chNr As Integer = Microsoft.VisualBasic.Right(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl.Name, 1)
      LUT(chNr) = "Yellow"
      ShowChannels()
      Redraw(True, False)
   End Sub

   Private Sub NumericUpDownATransparency_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownATransparency.ValueChanged
      My.Settings.AreaBrushTransparency = NumericUpDownATransparency.Value
      Redraw(True, False)
   End Sub

   Private Sub ComboBoxAColor_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxAColor.SelectedIndexChanged
      ' The selected index is stored as a Byte in the settings; then the brush preview and the
      ' image are both redrawn so they match.
      My.Settings.AreaBrushColor = CType(ComboBoxAColor.SelectedIndex, Byte)
      DrawPreviewBrush()
      Redraw(True, False)
   End Sub

   Sub AddToMovieLogMethod(sText As String)
      ' Holds the log at 1000 entries by dropping the oldest before each add, then scrolls so the
      ' newest line is visible.
      If ListBoxLog.Items.Count >= 1000 Then
         ListBoxLog.Items.RemoveAt(0)
      End If
      ListBoxLog.Items.Add(sText)
      ListBoxLog.TopIndex = ListBoxLog.Items.Count - 1
   End Sub

   Sub AddToPluginLogMethod(sT As String, Optional addNewline As Boolean = True)
      Dim end1 As String
      end1 = ""
      On Error GoTo L0
      If addNewline Then
         end1 = vbCrLf
      End If
      ' Text above 50,000 characters is cut to its last 40,000, so the box grows and shrinks in
      ' steps instead of trimming on every call.
      If Len(TextBoxPluginLog.Text) > 50000 Then
         TextBoxPluginLog.Text = Microsoft.VisualBasic.Right(TextBoxPluginLog.Text, 40000)
      End If
      ' A TextBox clamps SelectionStart to the text length, so 65535 puts the caret at the end of
      ' any text this method keeps, and assigning SelectedText then appends. On any error control
      ' jumps to L0 and the text is dropped without a message.
      TextBoxPluginLog.SelectionStart = 65535
      TextBoxPluginLog.SelectionLength = 0
      TextBoxPluginLog.SelectedText = sT & end1
L0:
   End Sub


   Sub FFMPEGCreate()
      Dim i As Integer
      Dim sTempname As String
      Dim sf As New SaveFileDialog
      sf.AddExtension = True
      sf.DefaultExt = ".mp4"
      sf.Filter = "MP4 Files (*.mp4)|*.mp4|All files (*.*)|*.*"
      sf.FilterIndex = 1
      Dim sVideoFile As String
      If sf.ShowDialog() = DialogResult.OK Then
         sVideoFile = sf.FileName
         AddToMovieLog("Pass1")
         AddToMovieLog(sf.FileName)
         ' An existing output file is deleted first, so the encoder writes to a fresh path.
         If File.Exists(sVideoFile) = True Then
            Kill(sVideoFile)
         End If
         ' The current image is saved once as a write test of the temp folder. The overlay imX is
         ' used for multichannel images and imCh1 otherwise; the same choice is made for every
         ' frame below.
         sTempname = Path.GetTempPath() & "ffmpegTemp.tif"
         If imInfo.Channels > 1 Then
            imX.Visible = False
            If imX.Save(sTempname, ftTIFF, False) = False Then
               MsgBox("Could write to Temp Folder!", vbOKOnly + vbExclamation)
               Exit Sub
            End If
         Else
            imCh1.Visible = False
            If imCh1.Save(sTempname, ftTIFF, False) = False Then
               MsgBox("Could write to Temp Folder!", vbOKOnly + vbExclamation)
               Exit Sub
            End If
         End If
         ' The wildcard delete removes the test file and any numbered frames left by earlier
         ' exports, so the sequence the encoder reads holds only this run's frames.
         Kill(Path.GetTempPath & "ffmpegTemp*.tif")
         Dim nFirstFrame As Integer
         Dim nLastFrame As Integer
         ' Both ends are inclusive. Full mode covers time index 0 through NumberOfElements - 1,
         ' and range mode takes the two numeric boxes as they stand.
         If RadioButtonMovieFull.Checked Then
            nFirstFrame = 0
            nLastFrame = imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
         Else
            nFirstFrame = NumericUpDownExportMovie1.Value
            nLastFrame = NumericUpDownExportMovie2.Value
         End If
         For i = nFirstFrame To nLastFrame
            AddToMovieLog("Writing Frame: " & i)
            ' DoEvents lets the cancel click be processed between frames; the image is reloaded
            ' and shown before saving, so the file holds what is rendered at that time position.
            Application.DoEvents()
            CurPos = i
            LoadImages(False)
            ShowImages()
            Application.DoEvents()
            ' The "0000" format (frame 7 becomes ffmpegTemp0007.tif) matches the %04d mask passed
            ' to MovieCreate.
            sTempname = Path.GetTempPath() & "ffmpegTemp" & Strings.Format(i, "0000") & ".tif"
            If imInfo.Channels > 1 Then
               imX.Save(sTempname, ftTIFF, False)
            Else
               imCh1.Save(sTempname, ftTIFF, False)
            End If
            If CancelExportMovie Then
               Exit For
            End If
         Next
         ' Position and image visibility are restored whether the loop finished or was cancelled.
         CurPos = 0
         imX.Visible = True
         imCh1.Visible = True
         AddToMovieLog("-----")
         AddToMovieLog("Pass2")
         AddToMovieLog("Creating MP4 Movie")
         ' nFirstFrame is passed as the start number, so a range of 10 to 20 makes the encoder
         ' begin at ffmpegTemp0010.tif. On cancel no movie is built and the frames stay in the
         ' temp folder.
         If CancelExportMovie = False Then
            MovieCreate(sVideoFile, Me.cmbProfile.Text, Me.cmbPreset.Text, Me.cmbTune.Text, Path.GetTempPath() & "ffmpegTemp%04d.tif", NumericUpDownMovieFPS.Value, nFirstFrame)
         End If
         AddToMovieLog("-----")
      End If
   End Sub


   Private Sub MovieCreate(sVideoFileOut As String, profile As String, preset As String, tune As String, Optional SeqMask As String = "", Optional SeqRate As Long = 25, Optional StartNumber As Long = 1)
      Dim proc As New Process
      Dim startInfo As New ProcessStartInfo
      ' Placeholders are filled by plain text replacement; the sequence ones stay as literal text
      ' when SeqMask is empty.
      Dim strArguments As String = "-loglevel verbose -hide_banner -f image2 -start_number %sn -r %sr -i ""%sm"" -c:v libx264 -profile:v %pr -preset %p -tune %t -pix_fmt yuv420p ""%out"""
      Dim errLine As String
      Dim i2 As Integer
      strArguments = Replace(strArguments, "%out", sVideoFileOut)
      ' %pr must be replaced before %p, because %p is a prefix of %pr; the other order would turn
      ' %pr into the preset followed by "r".
      strArguments = Replace(strArguments, "%pr", profile)
      strArguments = Replace(strArguments, "%p", preset)
      strArguments = Replace(strArguments, "%t", tune)
      If SeqMask <> "" Then
         strArguments = Replace(strArguments, "%sm", SeqMask)
         strArguments = Replace(strArguments, "%sn", StartNumber)
         strArguments = Replace(strArguments, "%sr", SeqRate)
      End If
      ' The encoder is taken from the application folder and runs hidden, with both output streams
      ' redirected so progress can be read here.
      startInfo.FileName = Application.StartupPath & "\FFMPEG.exe"
      startInfo.Arguments = strArguments
      startInfo.UseShellExecute = False
      startInfo.WindowStyle = ProcessWindowStyle.Hidden

      startInfo.RedirectStandardError = True
      startInfo.RedirectStandardOutput = True
      startInfo.CreateNoWindow = True
      proc.StartInfo = startInfo
      proc.Start()
      ' ffmpeg writes its log and progress to standard error, so only that stream is read, line by
      ' line.
      Dim errout As System.IO.StreamReader = proc.StandardError
      Do
         errLine = errout.ReadLine()
         If IsNothing(errLine) = False Then
            If errLine.Contains("frame=") = True Then
               ' Characters 7 to 12 follow "frame=", which is a padded count; "frame=   42
               ' fps=..." gives "   42 ", so i2 = 42 and the log reads 41. The status label keeps
               ' the last parsed count.
               i2 = CInt(Mid(errLine, 7, 6))
               AddToMovieLog("Processing frame: " & i2 - 1)
            End If
         End If
         ToolStripStatusLabelStatus.Text = "Current Encoded Frame: " & i2
      ' ReadLine gives Nothing only once the encoder has closed its error stream; an empty line is
      ' read on.
      Loop Until errLine Is Nothing
      ' Waiting after the stream has ended makes sure the process has exited before "Ready" is
      ' logged.
      proc.WaitForExit()
      proc.Close()
      AddToMovieLog("Ready")
      ToolStripStatusLabelStatus.Text = "The Movie Export Process has Completed"
   End Sub


   Private Sub ButtonMovieExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMovieExport.Click
      ' Multichannel images can only be exported through the overlay view, which FFMPEGCreate
      ' saves from imX.
      If imInfo.Channels > 1 And CheckBoxOverlay.Checked = False Then
         MsgBox("Only the overlay image can be exported to a Movie for multichannel images.")
         Exit Sub
      End If
      CurExport = "movie"
      ' A numeric size sets a square export, so 512 gives 512 by 512; any other text sets both to
      ' -1.
      If IsNumeric(cmbMovieSize.Text) Then
         eW = CInt(cmbMovieSize.Text)
         eH = CInt(cmbMovieSize.Text)
      Else
         eW = -1
         eH = -1
      End If

      Dim oControl As Control
      Dim oCC As Control
      Dim oCCC As Control

      ' Disables each child of the SplitterPanels inside top-level SplitContainers. For
      ' TabControls the tab pages are disabled one by one, not the control, so a single page can
      ' be enabled again afterwards.
      For Each oControl In Me.Controls
         If TypeOf oControl Is SplitContainer Then
            For Each oCC In oControl.Controls
               If TypeOf oCC Is SplitterPanel Then
                  For Each oCCC In oCC.Controls
                     If TypeOf oCCC Is TabControl Then
                        For Each oCCCC As Control In oCCC.Controls
                           oCCCC.Enabled = False
                        Next
                     Else
                        oCCC.Enabled = False
                     End If
                  Next
               End If
            Next
         End If
      Next
      TabPage3.Enabled = True

      ' Every export input is locked, but the cancel button stays enabled so a click handled
      ' during the frame loop can set CancelExportMovie.
      cmbMovieSize.Enabled = False
      cmbPreset.Enabled = False
      cmbProfile.Enabled = False
      cmbTune.Enabled = False
      ButtonMovieExport.Enabled = False
      ButtonMovieCancel.Enabled = True
      NumericUpDownExportMovie1.Enabled = False
      NumericUpDownExportMovie2.Enabled = False
      NumericUpDownMovieFPS.Enabled = False
      CancelExportMovie = False
      ' FFMPEGCreate runs synchronously on the UI thread; this handler resumes only once encoding
      ' has ended or been skipped.
      FFMPEGCreate()
      CurExport = "none"
      ' Mirrors the disabling loop but sets every visited control to enabled, whatever state it
      ' had before the export.
      For Each oControl In Me.Controls
         If TypeOf oControl Is SplitContainer Then
            For Each oCC In oControl.Controls
               If TypeOf oCC Is SplitterPanel Then
                  For Each oCCC In oCC.Controls
                     If TypeOf oCCC Is TabControl Then
                        For Each oCCCC As Control In oCCC.Controls
                           oCCCC.Enabled = True
                        Next
                     Else
                        oCCC.Enabled = True
                     End If
                  Next
               End If
            Next
         End If
      Next

      ButtonMovieCancel.Enabled = False
      cmbMovieSize.Enabled = True
      cmbPreset.Enabled = True
      cmbProfile.Enabled = True
      cmbTune.Enabled = True
      ButtonMovieExport.Enabled = True
      ButtonMovieCancel.Enabled = False
      NumericUpDownExportMovie1.Enabled = True
      NumericUpDownExportMovie2.Enabled = True
      NumericUpDownMovieFPS.Enabled = True
      ShowImChannels()
      Redraw(False, False)
   End Sub

   Private Sub ButtonMovieCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonMovieCancel.Click
      CancelExportMovie = True
   End Sub

   Private Sub NumericUpDownExportMovie1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownExportMovie1.ValueChanged
      ' Keeps the range at least two frames wide: a start of 5 raises the end's minimum to 7.
      ' NumericUpDown raises its value to a new minimum, which fires the other handler, and that
      ' stops once its limits are already met.
      RadioButtonMovieRange.Checked = True
      NumericUpDownExportMovie2.Minimum = NumericUpDownExportMovie1.Value + 2
   End Sub

   Private Sub NumericUpDownExportMovie2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownExportMovie2.ValueChanged
      RadioButtonMovieRange.Checked = True
      ' Likewise, an end of 20 lowers the start's maximum to 18; editing either box also switches
      ' to range mode.
      NumericUpDownExportMovie1.Maximum = NumericUpDownExportMovie2.Value - 2
   End Sub


   Private Sub TrackBarZ_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarZ.Scroll
      ' Moving the Z slider stops playback and resets the step counter before showing the chosen
      ' plane.
      CurStep = 0
      TimerPlay.Stop()
      CurZ = TrackBarZ.Value
      ToolStripStatusLabelStatus.Text = "Z-pos: " & CurZ
      Redraw(False, True)
   End Sub

   Private Sub CheckBoxProjectionZ_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBoxProjectionZ.CheckedChanged
      ' Swaps between image indexes 9 and 8 for the checked and unchecked states. Projection mode
      ' hides the Z slider and 3D button and shows the max/variance choice, so only one set of Z
      ' controls is visible.
      If CheckBoxProjectionZ.Checked Then
         CheckBoxProjectionZ.ImageIndex = 9
         ToolStripStatusLabelStatus.Text = "Z-projection"
      Else
         CheckBoxProjectionZ.ImageIndex = 8
         ToolStripStatusLabelStatus.Text = "Z-pos: " & CurZ
      End If
      Button3D.Visible = Not (CheckBoxProjectionZ.Checked)
      TrackBarZ.Visible = Not (CheckBoxProjectionZ.Checked)
      RadioButtonProjMax.Visible = CheckBoxProjectionZ.Checked
      RadioButtonProjVar.Visible = CheckBoxProjectionZ.Checked
      Redraw(False, True)
   End Sub

   Private Sub RadioButtonProjMax_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonProjMax.CheckedChanged
      Redraw(False, True)
   End Sub

   Private Sub RadioButtonProjVar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonProjVar.CheckedChanged
      Redraw(False, True)
   End Sub

   Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
      DialogHelp.Show()
   End Sub

   Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
      Dim b As AboutBox = New AboutBox()

      b.ShowDialog(Me)
      ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
      b.Dispose()
   End Sub
   '*******************************************************************************
   ' Run a plugin script
   '*******************************************************************************
   Private Sub ButtonPluginRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPluginRun.Click
      ' The INI path comes from the combo box's SelectedValue. GetSource fills the script and type
      ' arrays from index 1 up to ScriptCount, and type names are compared case-insensitively;
      ' unrecognised types are skipped.
      Dim PluginIni As New IniFile(ComboBoxPlugins.SelectedValue)
      Dim Scripts(100) As String
      Dim ScriptTypes(100) As String
      Dim ScriptCount As Integer
      Dim ChW As Long
      Dim ChH As Long
      ChW = imInfo.Dimension(1).NumberOfElements
      ChH = imInfo.Dimension(2).NumberOfElements
      PluginIni.GetSource(Scripts, ScriptTypes, ScriptCount)
      For i = 1 To ScriptCount
         Select Case LCase(ScriptTypes(i))
            Case "matlabstart"
               ' OpenMatlab only creates the session while Matlab is Nothing, so the desktop-mode
               ' setting takes effect only on the first run.
               OpenMatlab(CBool(My.Settings.MatLabInDesktopMode))
               AddToPluginLog("Run: " & ScriptTypes(i) & " script", True)
               ML("clear all;")
               ' Single quotes are doubled because that is how MATLAB escapes them inside a quoted
               ' string.
               ML("dbpath = '" & Replace(DataStoragePath, "'", "''") & "';")
               ML("temppath = '" & Replace(Path.GetTempPath, "'", "''") & "';")
               ML("resolution = " & imInfo.Channel(1).Resolution & ";")
               ' Length is divided by 1,000,000, e.g. 500000 becomes 0.5. sizet is passed
               ' unscaled.
               ' Str writes a point as the decimal separator whatever the locale, as MATLAB reads it.
               ML("sizex = " & Str(imInfo.Dimension(1).Length / 1000 / 1000) & ";")
               ML("sizey = " & Str(imInfo.Dimension(2).Length / 1000 / 1000) & ";")
               ML("sizez = " & Str(imInfo.Dimension(imInfo.DimensionZ).Length / 1000 / 1000) & ";")
               ML("sizet = " & Str(imInfo.Dimension(imInfo.DimensionTime).Length) & ";")
               'Add used scalars
               Dim ctr As Integer
               ' Index 0 is skipped. Each control's Tag names the MATLAB variable: Tag thr with
               ' text 12 sends "thr = 12", and text a'b sends "thr = 'a''b'".
               For ctr = 1 To m_TextBoxes.Length - 1
                  If IsNumeric(m_TextBoxes(ctr).Text) Then
                     ML(m_TextBoxes(ctr).Tag & " = " & m_TextBoxes(ctr).Text)
                  Else
                     ML(m_TextBoxes(ctr).Tag & " = '" & Replace(m_TextBoxes(ctr).Text, "'", "''") & "'")
                  End If
               Next
               For ctr = 1 To m_ComboBoxes.Length - 1
                  If IsNumeric(m_ComboBoxes(ctr).Text) Then
                     ML(m_ComboBoxes(ctr).Tag & " = " & m_ComboBoxes(ctr).Text)
                  Else
                     ML(m_ComboBoxes(ctr).Tag & " = '" & Replace(m_ComboBoxes(ctr).Text, "'", "''") & "'")
                  End If
               Next
               ' SavePluginImages writes the channel files that the fread commands below read, so
               ' it must run first.
               SavePluginImages(CheckBoxScriptsUseT.Checked)
               Dim wCh As Long
               Dim wTempFile As String
               Dim wBitDepth As Long
               For wCh = 1 To imInfo.Channels
                  wTempFile = Path.GetTempPath & "sybedexchanneltemp" & wCh & ".bin"
                  wBitDepth = imInfo.Channel(wCh).Resolution
                  ' With several Z planes the data is read as one vector of ChW*ChH*numZ values
                  ' and reshaped; a 512x512 image with numZ 3 reads 786432 values. At resolution
                  ' 16 the type text becomes 'uint16=>uint16'.
                  If numZ > 1 Then
                     ML("fid=fopen('" & Replace(wTempFile, "'", "''") & "');" & vbCrLf & "tempread = fread(fid, " & ChW * ChH * numZ & ", 'uint" & wBitDepth & "=>uint" & wBitDepth & "');" & vbCrLf & "fclose(fid);" & vbCrLf & "imch" & wCh & " = reshape(tempread, [" & ChW & ", " & ChH & ", " & numZ & "]);" & vbCrLf & "clear tempread;")
                  Else
                     ML("fid=fopen('" & Replace(wTempFile, "'", "''") & "');" & vbCrLf & "imch" & wCh & " = fread(fid, [" & ChW & ", " & ChH & "], 'uint" & wBitDepth & "=>uint" & wBitDepth & "');" & vbCrLf & "fclose(fid);")
                  End If
               Next
               ' The plugin's own script runs last, after all the variables above are defined in
               ' the workspace.
               ML(Scripts(i))
            Case "matlab"
               ' Plain "matlab" scripts always use a visible session, when one is created here,
               ' and get no prepared variables.
               OpenMatlab(True)
               ML(Scripts(i))
         End Select
      Next
      Redraw(False, False)
   End Sub

   Private Sub ML(sCommand As String)
      Dim sReply As String
      ' Any reply text is logged, with literal \n sequences turned into line breaks.
      sReply = Matlab.Execute(sCommand)
      If Len(sReply) > 0 Then
         AddToPluginLog(Replace(sReply, "\n", vbCrLf), True)
      End If
   End Sub


   Private Sub OpenMatlab(Optional bShowWindow As Boolean = False)
      ' The COM session is created once and reused. The form is disabled with a wait cursor while
      ' it starts, then brought back to the front.
      If Matlab Is Nothing Then
         PictureBoxProgress.Visible = True
         Me.UseWaitCursor = True
         Me.Enabled = False
         If bShowWindow = True Then
            Matlab = CreateObject("Matlab.Desktop.Application")
         Else
            Matlab = CreateObject("Matlab.Application.Single")
         End If
         Matlab.Visible = bShowWindow
         Me.Enabled = True
         Me.UseWaitCursor = False
         Me.BringToFront()
         Me.Focus()
         PictureBoxProgress.Visible = False
      End If
   End Sub

   Private Sub CloseMatlab()
      ' Only the reference is cleared; the COM object is released by the runtime.
      If Not Matlab Is Nothing Then
         Matlab = Nothing
      End If
   End Sub

   Private Sub ToolStripMenuItemSetROI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemSetROI.Click
      SetROI()
   End Sub

   Private Sub SetROI()
      Dim ChX As Integer
      Dim ChY As Integer
      Dim ChX2 As Integer
      Dim ChY2 As Integer
      Dim Ch As Long
      Dim nW As Long
      Dim nH As Long
      ' Sizes are typed in image pixels and scaled by CurZoom: width 100 at zoom 2 gives 200, so a
      ' selection starting at (30, 40) becomes (30, 40) to (230, 240) for height 100 too.
      nW = Int(ToolStripComboBoxROIWidth.Text) * CurZoom
      nH = Int(ToolStripComboBoxRoiHeight.Text) * CurZoom
      If nW <= 0 Or nH <= 0 Then
         Return
      End If
      ' Channels above 6 match no case and are left as they are; a channel without a selection is
      ' skipped, so no new selection is created.
      For Ch = 1 To imInfo.Channels
         Select Case Ch
            Case 1
               If imCh1.ImageHasSelection = False Then
                  Continue For
               End If
               imCh1.GetOpRectangle(ChX, ChY, ChX2, ChY2, 0)
               imCh1.SetOpRectangle(ChX, ChY, ChX + nW, ChY + nH, 0)
            Case 2
               If imCh2.ImageHasSelection = False Then
                  Continue For
               End If
               imCh2.GetOpRectangle(ChX, ChY, ChX2, ChY2, 0)
               imCh2.SetOpRectangle(ChX, ChY, ChX + nW, ChY + nH, 0)
            Case 3
               If imCh3.ImageHasSelection = False Then
                  Continue For
               End If
               imCh3.GetOpRectangle(ChX, ChY, ChX2, ChY2, 0)
               imCh3.SetOpRectangle(ChX, ChY, ChX + nW, ChY + nH, 0)
            Case 4
               If imCh4.ImageHasSelection = False Then
                  Continue For
               End If
               imCh4.GetOpRectangle(ChX, ChY, ChX2, ChY2, 0)
               imCh4.SetOpRectangle(ChX, ChY, ChX + nW, ChY + nH, 0)
            Case 5
               If imCh5.ImageHasSelection = False Then
                  Continue For
               End If
               imCh5.GetOpRectangle(ChX, ChY, ChX2, ChY2, 0)
               imCh5.SetOpRectangle(ChX, ChY, ChX + nW, ChY + nH, 0)
            Case 6
               If imCh6.ImageHasSelection = False Then
                  Continue For
               End If
               imCh6.GetOpRectangle(ChX, ChY, ChX2, ChY2, 0)
               imCh6.SetOpRectangle(ChX, ChY, ChX + nW, ChY + nH, 0)
         End Select
      Next
      ' The overlay view gets the same size, if it has a selection.
      If imX.ImageHasSelection = False Then
         Exit Sub
      End If
      imX.GetOpRectangle(ChX, ChY, ChX2, ChY2, 0)
      imX.SetOpRectangle(ChX, ChY, ChX + nW, ChY + nH, 0)
   End Sub

   Private Sub ToolStripComboBoxROIWidth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxROIWidth.TextChanged
      ' Non-numeric text is replaced by 100, which raises TextChanged again and applies that width
      ' through SetROI.
      If IsNumeric(ToolStripComboBoxROIWidth.Text) Then
         SetROI()
      Else
         ToolStripComboBoxROIWidth.Text = 100
      End If
   End Sub
End Class
