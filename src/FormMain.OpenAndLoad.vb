Imports System.IO
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox
Imports System.Threading
Imports System.Math

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Sub LoadImages(Optional ByVal bFromMemory As Boolean = False)
        ' Channel i maps to vbChecked(i - 1). The array has six entries, so any loop up to
        ' MaxChannels needs MaxChannels to be at most 6, or indexing fails.
        Dim vbChecked() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        Dim i As Integer
        ' Width and height come from the first and second entries of imInfo.Dimension. They are
        ' passed to the loaders for every type except CI and TIFF/JPEG.
        Dim xsize As Long, YSize As Long

        ResetMemory()
        If Not bFromMemory = True Then
            Select Case CurType
                Case CurTypeTag.CI
                    ' load the images
                    xsize = imInfo.Dimension(1).NumberOfElements
                    YSize = imInfo.Dimension(2).NumberOfElements

                    For i = 1 To MaxChannels
                        If vbChecked(i - 1).Checked Then
                            ' CI data is loaded per checked channel from CurPos only. No Z plane
                            ' or projection is passed on this path.
                            DoLoadImageCI(i, CurPos)
                        End If
                    Next

                Case CurTypeTag.TIFF, CurTypeTag.JPEG
                    xsize = imInfo.Dimension(1).NumberOfElements
                    YSize = imInfo.Dimension(2).NumberOfElements
                    ' A projection runs only when the checkbox is on, the data is a stack, and
                    ' there is more than one plane. A single-plane file always falls through to
                    ' DoLoadImageFF(CurZ). If neither projection radio button is checked, nothing
                    ' is loaded on the projection path.
                    If CheckBoxProjectionZ.Checked And bStack And numZ > 1 Then
                        If RadioButtonProjMax.Checked Then DoLoadImageFFProjectionMax()
                        If RadioButtonProjVar.Checked Then DoLoadImageFFProjectionVar()
                    Else
                        ' TIFF and JPEG are loaded once for the current plane rather than per
                        ' channel, so the channel checkboxes play no part here.
                        DoLoadImageFF(CurZ)
                    End If

                Case CurTypeTag.LAS_X_Export
                    ' load the images
                    xsize = imInfo.Dimension(1).NumberOfElements
                    YSize = imInfo.Dimension(2).NumberOfElements
                    If CheckBoxProjectionZ.Checked And bStack And numZ > 1 Then
                        For i = 1 To MaxChannels
                            If vbChecked(i - 1).Checked Then
                                ' Projections receive numZ as the plane count. The plain load
                                ' below receives only CurZ.
                                If RadioButtonProjMax.Checked Then DoLoadImageExportProjectionMax(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, numZ)
                                If RadioButtonProjVar.Checked Then DoLoadImageExportProjectionVar(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, numZ)
                            End If
                        Next
                    Else
                        For i = 1 To MaxChannels
                            If vbChecked(i - 1).Checked Then
                                DoLoadImageExport(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, CurZ)
                            End If
                        Next
                    End If

                ' ICS follows the same projection-or-single-plane pattern as the export case,
                ' using its own loaders.
                Case CurTypeTag.ICS
                    ' load the images
                    xsize = imInfo.Dimension(1).NumberOfElements
                    YSize = imInfo.Dimension(2).NumberOfElements
                    If CheckBoxProjectionZ.Checked And bStack And numZ > 1 Then
                        For i = 1 To MaxChannels
                            If vbChecked(i - 1).Checked Then
                                If RadioButtonProjMax.Checked Then DoLoadImageICSProjectionMax(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, numZ)
                                If RadioButtonProjVar.Checked Then DoLoadImageICSProjectionVar(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, numZ)
                            End If
                        Next
                    Else
                        For i = 1 To MaxChannels
                            If vbChecked(i - 1).Checked Then
                                DoLoadImageICS(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, CurZ)
                            End If
                        Next
                    End If

                ' XLEF and LIF share one set of loaders.
                Case CurTypeTag.XLEF, CurTypeTag.LIF
                    xsize = imInfo.Dimension(1).NumberOfElements
                    YSize = imInfo.Dimension(2).NumberOfElements
                    If CheckBoxProjectionZ.Checked And bStack And numZ > 1 Then
                        For i = 1 To MaxChannels
                            If vbChecked(i - 1).Checked Then
                                If RadioButtonProjMax.Checked Then DoLoadImageProjectionMax(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, numZ)
                                If RadioButtonProjVar.Checked Then DoLoadImageProjectionVar(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, numZ)
                            End If
                        Next
                    Else
                        For i = 1 To MaxChannels
                            If vbChecked(i - 1).Checked Then
                                DoLoadImage(i, imInfo.Channel(i).Resolution, xsize, YSize, CurPos, CurZ)
                            End If
                        Next
                    End If

            End Select

            ' Each checked channel picks its buffer by its own resolution. A value of 8 uses the
            ' 8-bit buffer, and any other value uses the 16-bit buffer. For example, a channel
            ' with Resolution 12 is measured in imS16Channel.
            If vbChecked(0).Checked Then
                If imInfo.Channel(1).Resolution = 8 Then
                    CalcMinMax(imSChannel1, imChanMin(1), imChanMax(1))
                Else
                    CalcMinMax(imS16Channel1, imChanMin(1), imChanMax(1))
                End If
            End If
            If vbChecked(1).Checked Then
                If imInfo.Channel(2).Resolution = 8 Then
                    CalcMinMax(imSChannel2, imChanMin(2), imChanMax(2))
                Else
                    CalcMinMax(imS16Channel2, imChanMin(2), imChanMax(2))
                End If
            End If
            If vbChecked(2).Checked Then
                If imInfo.Channel(3).Resolution = 8 Then
                    CalcMinMax(imSChannel3, imChanMin(3), imChanMax(3))
                Else
                    CalcMinMax(imS16Channel3, imChanMin(3), imChanMax(3))
                End If
            End If
            If vbChecked(3).Checked Then
                If imInfo.Channel(4).Resolution = 8 Then
                    CalcMinMax(imSChannel4, imChanMin(4), imChanMax(4))
                Else
                    CalcMinMax(imS16Channel4, imChanMin(4), imChanMax(4))
                End If
            End If
            If vbChecked(4).Checked Then
                If imInfo.Channel(5).Resolution = 8 Then
                    CalcMinMax(imSChannel5, imChanMin(5), imChanMax(5))
                Else
                    CalcMinMax(imS16Channel5, imChanMin(5), imChanMax(5))
                End If
            End If
            If vbChecked(5).Checked Then
                If imInfo.Channel(6).Resolution = 8 Then
                    CalcMinMax(imSChannel6, imChanMin(6), imChanMax(6))
                Else
                    CalcMinMax(imS16Channel6, imChanMin(6), imChanMax(6))
                End If
            End If

            ' The global range only ever widens. For example, a global 10..200 combined with a new
            ' 5..180 becomes 5..200. The loop runs over all channels, checked or not, using
            ' whatever imChanMin and imChanMax currently hold.
            For i = 1 To MaxChannels
                If imChanMin(i) <= imChanGlobalMin(i) Then imChanGlobalMin(i) = imChanMin(i)
                If imChanMax(i) >= imChanGlobalMax(i) Then imChanGlobalMax(i) = imChanMax(i)
            Next
        End If

        ' The 8-bit or 16-bit branch is chosen by channel 1's resolution for every channel. Any
        ' channel number above 6 matches no case and is not copied.
        For ch As Long = 1 To imInfo.Channels
            If imInfo.Channel(1).Resolution = 8 Then
                Select Case ch
                    Case 1
                        ' Buffer.BlockCopy counts bytes. The destination's Length sets how much is
                        ' copied, so each source must be at least as long as its destination.
                        Buffer.BlockCopy(imSChannel1, 0, imChannel1, 0, imChannel1.Length)
                    Case 2
                        Buffer.BlockCopy(imSChannel2, 0, imChannel2, 0, imChannel2.Length)
                    Case 3
                        Buffer.BlockCopy(imSChannel3, 0, imChannel3, 0, imChannel3.Length)
                    Case 4
                        Buffer.BlockCopy(imSChannel4, 0, imChannel4, 0, imChannel4.Length)
                    Case 5
                        Buffer.BlockCopy(imSChannel5, 0, imChannel5, 0, imChannel5.Length)
                    Case 6
                        Buffer.BlockCopy(imSChannel6, 0, imChannel6, 0, imChannel6.Length)
                End Select
            Else
                Select Case ch
                    Case 1
                        ' The byte count is Length * 2 because each element is 16 bits. For
                        ' example, a 512 x 512 channel has 262144 elements and copies 524288
                        ' bytes.
                        Buffer.BlockCopy(imS16Channel1, 0, im16Channel1, 0, im16Channel1.Length * 2)
                    Case 2
                        Buffer.BlockCopy(imS16Channel2, 0, im16Channel2, 0, im16Channel2.Length * 2)
                    Case 3
                        Buffer.BlockCopy(imS16Channel3, 0, im16Channel3, 0, im16Channel3.Length * 2)
                    Case 4
                        Buffer.BlockCopy(imS16Channel4, 0, im16Channel4, 0, im16Channel4.Length * 2)
                    Case 5
                        Buffer.BlockCopy(imS16Channel5, 0, im16Channel5, 0, im16Channel5.Length * 2)
                    Case 6
                        Buffer.BlockCopy(imS16Channel6, 0, im16Channel6, 0, im16Channel6.Length * 2)
                End Select
            End If
        Next

    End Sub

    Private Sub MagentaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MagentaToolStripMenuItem.Click
        ' The channel number is the last character of the name of the control that opened the
        ' context menu. A control ending in "3" sets LUT(3). Only a single digit is read, and CInt
        ' throws if that character is not a digit.
        Dim i = CInt(Strings.Right(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl.Name, 1))
        LUT(i) = "Magenta"
        ' The channel display is refreshed before redrawing so that the new LUT name takes effect.
        ShowChannels()
        Redraw(True, False)
    End Sub

    ''' <summary>
    ''' Each colour component is added and clamped only at the top. For example, red 200 plus red
    ''' 100 with maxRange 255 gives 255. Negative sums are not raised to zero.
    ''' </summary>
    Private Sub MixRGB(red1 As Integer, green1 As Integer, blue1 As Integer, red2 As Integer, green2 As Integer, blue2 As Integer,
                       ByRef red3 As Integer, ByRef green3 As Integer, ByRef blue3 As Integer, maxRange As Integer)
        red3 = red1 + red2
        green3 = green1 + green2
        blue3 = blue1 + blue2
        If red3 > maxRange Then red3 = maxRange
        If green3 > maxRange Then green3 = maxRange
        If blue3 > maxRange Then blue3 = maxRange
    End Sub

    ''' <summary>
    ''' The preview is redrawn on every value change so the circle always matches the current size.
    ''' </summary>
    Private Sub NumericUpDownBrushSize_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDownBrushSize.ValueChanged
        DrawPreviewBrush()
    End Sub

    ''' <summary>
    ''' Brush colour follows My.Settings.AreaBrushColor: 1 is green, 2 is blue, and any other value
    ''' is red.
    ''' </summary>
    Private Sub DrawPreviewBrush()
        Dim MyBrush As New SolidBrush(Color.Red)

        Select Case My.Settings.AreaBrushColor
            Case 1
                MyBrush.Color = Color.Green
            Case 2
                MyBrush.Color = Color.Blue
            Case Else
                MyBrush.Color = Color.Red
        End Select

        ' The circle is centred in a square as wide as the control's Maximum, using integer
        ' division. For example, Maximum 50 and Value 21 give start 25 - 10 = 15 and end 25 + 10 =
        ' 35, so the diameter is 20. Odd sizes therefore draw one pixel smaller.
        Dim brushEnd As Long = Convert.ToInt64(NumericUpDownBrushSize.Maximum) \ 2 + (Convert.ToInt64(NumericUpDownBrushSize.Value) \ 2)
        Dim brushStart As Long = Convert.ToInt64(NumericUpDownBrushSize.Maximum) \ 2 - (Convert.ToInt64(NumericUpDownBrushSize.Value) \ 2)
        Dim rct = New Rectangle(brushStart, brushStart, brushEnd - brushStart, brushEnd - brushStart)

        ' Drawing goes straight to the control through CreateGraphics. It is not kept by a Paint
        ' handler, so the next repaint of the PictureBox erases it.
        Using g As Graphics = PictureBoxBrush.CreateGraphics()
            g.Clear(SystemColors.AppWorkspace)
            g.FillEllipse(MyBrush, rct)
        End Using
        MyBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Before anything is reset, playback stops, the display settings of a valid image are saved,
    ''' and the loop waits for the background worker to finish.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim fileExt As String
        Dim node1 As TreeNode

        TimerPlay.Stop()
        If imInfo.Valid Then SettingsDisplaySave()
        ' Application.DoEvents keeps the UI responsive while waiting, which means other event
        ' handlers can run during this loop.
        Do While BGWorker1.IsBusy
            Application.DoEvents()
        Loop
        CurType = CurTypeTag.None
        imInfo.Valid = False
        Init()

        TreeView1.Nodes.Clear()

        tvNodes = 0
        LIFilesCount = 0

        Try

            ' The extension decides the parser. A name without an extension falls into the
            ' unsupported branch.
            fileExt = Path.GetExtension(OpenFileDialog1.FileName)

            ' The extension is compared in lower case, so ".LIF" is accepted as ".lif".
            Select Case LCase(fileExt)
                Case ".xlef"
                    Dim File As New TreeNode(Path.GetFileName(OpenFileDialog1.FileName))
                    TreeView1.Nodes.Add(File)
                    ' tvNodes was set to 0 and the tree was cleared just above, so Nodes(tvNodes)
                    ' is the file node added on the previous line.
                    TreeAddXLEF(OpenFileDialog1.FileName, TreeView1.Nodes(tvNodes))

                    CurType = CurTypeTag.XLEF

                    LIFilesCount += 1
                Case ".lif"
                    Dim File As New TreeNode(Path.GetFileName(OpenFileDialog1.FileName))
                    TreeView1.Nodes.Add(File)
                    TreeAddLIF(OpenFileDialog1.FileName, TreeView1.Nodes(tvNodes))

                    CurType = CurTypeTag.LIF

                    LIFilesCount += 1

                Case Else
                    ' An unsupported extension leaves CurType at None, which skips the automatic
                    ' node selection below.
                    MsgBox("File Format (" & Path.GetExtension(OpenFileDialog1.FileName) & ") not supported")
                    CurType = CurTypeTag.None

            End Select

            ' Children with an empty Name are skipped. Each other child is selected in turn, and
            ' the loop waits for the worker to finish and stops at the first one that leaves
            ' imInfo.Valid true. If none succeed, every named child is tried.
            If Not CurType = CurTypeTag.None Then
                For index = 0 To TreeView1.Nodes(0).Nodes.Count - 1
                    node1 = TreeView1.Nodes(0).Nodes(index)
                    If Not node1.Name = "" Then
                        TreeView1.SelectedNode = node1
                        TimerPlay.Stop()
                        Do While BGWorker1.IsBusy
                            Application.DoEvents()
                        Loop
                        If imInfo.Valid Then Exit For
                    End If
                Next
            End If

        Catch Ex As Exception
            ' On any exception, the partial tree is cleared and the type is reset, so no
            ' half-loaded file stays selected.
            TreeView1.Nodes.Clear()
            CurType = CurTypeTag.None
            MsgBox("Error opening " & OpenFileDialog1.FileName & ": " & Ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The folder in CurFolder is classified in order. It is a CI experiment if at least two of the
    ''' log, images and reduced subfolders exist. Otherwise it is an export folder if
    ''' MetaData\LeicaLogo.jpg exists. Otherwise it is a plain folder of image and LIF files.
    ''' </summary>
    Private Sub GetCurFolder()
        Dim bLogFound As Boolean = False
        Dim bReducedFound As Boolean = False
        Dim bMetaDataFound As Boolean = False
        Dim node1 As TreeNode
        Dim directories As String()
        Dim count As Integer
        Dim filefound As String

        CurType = CurTypeTag.None

        Try
            bMetaDataFound = IO.File.Exists(CurFolder & "\MetaData\LeicaLogo.jpg")

            directories = Directory.GetDirectories(CurFolder)
            Array.Sort(directories)

            count = 0
            For i As Integer = 0 To directories.Length - 1
                ' The subfolder name is what follows CurFolder plus one separator. For example,
                ' with "C:\Exp" (6 characters) and "C:\Exp\log" (10 characters), Right takes 10 -
                ' 1 - 6 = 3 characters, giving "log". This relies on CurFolder having no trailing
                ' backslash.
                Select Case LCase(Strings.Right(directories(i), (Len(directories(i))) - 1 - (Len(CurFolder))))
                    Case "log"
                        count += 1
                        bLogFound = IO.File.Exists(CurFolder & "\log\ImageA_P.log")
                    Case "images"
                        count += 1
                    Case "reduced"
                        bReducedFound = IO.File.Exists(CurFolder & "\reduced\ImageA\ImageA_P_0001.jpg")
                        count += 1
                End Select
            Next i

            ' Any two of the three names are enough to enter this branch. For example, log and
            ' images alone enter it, but then fail the probe-file check below.
            If count >= 2 Then ' found directories for CI Experiment (Reduced, Log, ImageA folders)

                ' Both probe files must exist: log\ImageA_P.log and
                ' reduced\ImageA\ImageA_P_0001.jpg.
                If Not (bLogFound And bReducedFound) Then
                    MsgBox("Only CI Experiments folders with only Reduced PH images are supported")
                    Exit Sub
                End If

                imInfo.Valid = False
                Init()

                TreeView1.Nodes.Clear()
                Dim index As Integer = 0

                Dim Folder As New TreeNode(Path.GetFileName(CurFolder))
                TreeView1.Nodes.Add(Folder)
                TreeView1.Nodes(0).ImageKey = "folder"
                TreeView1.Nodes(0).SelectedImageKey = "folder"

                directories = Directory.GetDirectories(CurFolder & "\reduced")
                Array.Sort(directories)

                For Each foundFile As String In directories
                    ' Each reduced subfolder maps to a log file of the same name with the suffix
                    ' _P.log. For example, reduced\ImageB maps to log\ImageB_P.log, and that path
                    ' is stored in Tag.
                    filefound = CurFolder & "\log\" & Path.GetFileNameWithoutExtension(foundFile) & "_P.log"
                    TreeView1.Nodes(0).Nodes.Add(New TreeNode(Path.GetFileNameWithoutExtension(foundFile)))
                    TreeView1.Nodes(0).Nodes(index).Tag = filefound
                    TreeView1.Nodes(0).Nodes(index).ImageKey = "image"
                    TreeView1.Nodes(0).Nodes(index).SelectedImageKey = "image"
                    ' Name holds the type code as text, which makes the auto-select loop below
                    ' consider the node.
                    TreeView1.Nodes(0).Nodes(index).Name = CStr(CurTypeTag.CI)
                    index += 1

                Next

                TreeView1.Nodes(0).Expand()
                ' Nodes(0).Nodes(0) must exist. If it does not, the exception is caught, and the
                ' folder is reported as unsupported.
                TreeView1.Nodes(0).Nodes(0).Expand()
                My.Settings.CurrentExportFolder = CurFolder
                My.Settings.Save()

                lMag = 0
                CurType = CurTypeTag.CI

            ElseIf bMetaDataFound Then ' a Leica Export Folder
                imInfo.Valid = False
                Init()

                TreeView1.Nodes.Clear()
                Dim index As Integer = 0

                Dim Folder As New TreeNode(Path.GetFileName(CurFolder))
                TreeView1.Nodes.Add(Folder)
                TreeView1.Nodes(0).ImageKey = "folder"
                TreeView1.Nodes(0).SelectedImageKey = "folder"

                ' This branch reuses the sorted top-level directories. A subfolder is listed only
                ' if it contains metadata\<same name>.xml and that path does not contain
                ' "environmentalgraph".
                For Each foundFile As String In directories
                    filefound = foundFile & "\metadata" & "\" & Path.GetFileNameWithoutExtension(foundFile) & ".xml"
                    If IO.File.Exists(filefound) And InStr(filefound, "environmentalgraph") = 0 Then
                        TreeView1.Nodes(0).Nodes.Add(New TreeNode(Path.GetFileNameWithoutExtension(foundFile)))
                        TreeView1.Nodes(0).Nodes(index).Tag = filefound
                        TreeView1.Nodes(0).Nodes(index).ImageKey = "image"
                        TreeView1.Nodes(0).Nodes(index).SelectedImageKey = "image"
                        TreeView1.Nodes(0).Nodes(index).Name = CStr(CurTypeTag.LAS_X_Export)
                        index += 1
                    End If
                Next

                TreeView1.Nodes(0).Expand()
                ' An export folder with no qualifying subfolder has no first child here. The
                ' resulting exception ends in the generic error message.
                TreeView1.Nodes(0).Nodes(0).Expand()
                My.Settings.CurrentExportFolder = CurFolder
                My.Settings.Save()

                CurType = CurTypeTag.LAS_X_Export

            Else ' search for other tif, jpg Files or .lif files
                imInfo.Valid = False
                Init()

                TreeView1.Nodes.Clear()

                Dim fileString() As String = {"*.tif", "*.jpg", "*.ics"}
                ' TIF, JPG and ICS files are combined and ordered by full path. If none are found,
                ' CurType stays None, nothing is added to the tree, and the LIF search below is
                ' not reached.
                Dim f = fileString.SelectMany(Function(f1) Directory.GetFiles(CurFolder, f1)).OrderBy(Function(f2) f2).ToArray()
                If f.Length > 0 Then CurType = CurTypeTag.ImageFiles

                If Not CurType = CurTypeTag.None Then

                    Dim index As Integer = 0

                    Dim Folder As New TreeNode(Path.GetFileName(CurFolder))
                    TreeView1.Nodes.Add(Folder)
                    TreeView1.Nodes(0).ImageKey = "folder"
                    TreeView1.Nodes(0).SelectedImageKey = "folder"
                    Array.Sort(f)
                    For Each foundFile As String In f
                        TreeView1.Nodes(0).Nodes.Add(New TreeNode(Path.GetFileNameWithoutExtension(foundFile)))
                        TreeView1.Nodes(0).Nodes(index).Tag = foundFile
                        TreeView1.Nodes(0).Nodes(index).ImageKey = "image"
                        TreeView1.Nodes(0).Nodes(index).SelectedImageKey = "image"
                        ' Every file on this path, including ICS files, is tagged with the
                        ' ImageFiles type code.
                        TreeView1.Nodes(0).Nodes(index).Name = CStr(CurTypeTag.ImageFiles)
                        index += 1
                    Next

                    ' search for LIF files

                    Dim fileStringLIF() As String = {"*.lif"}
                    f = fileStringLIF.SelectMany(Function(f1) Directory.GetFiles(CurFolder, f1)).OrderBy(Function(f2) f2).ToArray()

                    ' LIFilesCount counts only the LIF files in this folder, each added after the
                    ' image files.
                    LIFilesCount = 0
                    If f.Length > 0 Then
                        Array.Sort(f)
                        For Each foundFile As String In f
                            ' LIF nodes keep their extension and get their children from
                            ' TreeAddLIF. Their Name is not set in this method.
                            TreeView1.Nodes(0).Nodes.Add(New TreeNode(Path.GetFileName(foundFile)))

                            TreeAddLIF(foundFile, TreeView1.Nodes(0).Nodes(index))

                            LIFilesCount += 1
                            index += 1
                        Next
                    End If
                    TreeView1.Nodes(0).Expand()
                    TreeView1.Nodes(0).Nodes(0).Expand()
                    My.Settings.CurrentExportFolder = CurFolder
                    My.Settings.Save()

                    lMag = 0
                End If

            End If
            ' This selection loop is the same as in OpenFileDialog1_FileOk. It tries the named
            ' children in tree order until one leaves imInfo.Valid true.
            If Not CurType = CurTypeTag.None Then
                For index = 0 To TreeView1.Nodes(0).Nodes.Count - 1
                    node1 = TreeView1.Nodes(0).Nodes(index)
                    If Not node1.Name = "" Then
                        TreeView1.SelectedNode = node1
                        TimerPlay.Stop()
                        Do While BGWorker1.IsBusy
                            Application.DoEvents()
                        Loop
                        If imInfo.Valid Then Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any failure, whether I/O or tree indexing, resets the state and shows the same
            ' message.
            imInfo.Valid = False
            Init()
            TreeView1.Nodes.Clear()
            CurType = CurTypeTag.None
            MsgBox("Not a Leica Export Folder or Folder with Jpeg/Tiff files")
        End Try

    End Sub

End Class
