' Sets up the main window when it loads and wires user actions on the image viewer to shared
' handlers. The load handler fills defaults, clamps stored settings and hides pages that are
' filled in later. Plugin description files are listed in a combo box, and choosing one rebuilds
' rows of labels, text boxes and drop-down lists on TabPage4 from that file's input section. The
' six channel image boxes pass their mouse and double-click events to common routines, and
' double-clicking switches crop selection on or off in all seven boxes. Context menu items set a
' colour lookup per channel, and the properties item shows image dimensions in a grid and, for
' some file types, their raw metadata.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Sub FormMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The measurement list starts empty each time the form loads, so nothing from an earlier
        ' session is kept in it.
        MeasureList = New List(Of MeasureType)

        ToolStripM.Renderer = New TSCustomRenderer

        ' Only imX gets autoscaling here. The channel boxes imCh1 to imCh6 keep whatever their
        ' designer settings give them.
        imX.AutoscaleImage = True

        ' Adding ToolTips
        Dim mToolTip1 As New System.Windows.Forms.ToolTip()
        ' Each control gets its own ToolTip component. The copy and grid buttons share texts in
        ' pairs, and all six range buttons share one text.
        mToolTip1.SetToolTip(Me.ButtonCopyCounts, "Copy Results to Clipboard")

        Dim mToolTip2 As New System.Windows.Forms.ToolTip()
        mToolTip2.SetToolTip(Me.ButtonCopyArea, "Copy Results to Clipboard")

        Dim mToolTip3 As New System.Windows.Forms.ToolTip()
        mToolTip3.SetToolTip(Me.ButtonGridCount, "Show Results in Separate Window")

        Dim mToolTip4 As New System.Windows.Forms.ToolTip()
        mToolTip4.SetToolTip(Me.ButtonGridArea, "Show Results in Separate Window")

        Dim mToolTip5 As New System.Windows.Forms.ToolTip()
        mToolTip5.SetToolTip(Me.ButtonRange1, "Toggle Scale between Range or Image Min & Max")

        Dim mToolTip6 As New System.Windows.Forms.ToolTip()
        mToolTip6.SetToolTip(Me.ButtonRange2, "Toggle Scale between Range or Image Min & Max")

        Dim mToolTip7 As New System.Windows.Forms.ToolTip()
        mToolTip7.SetToolTip(Me.ButtonRange3, "Toggle Scale between Range or Image Min & Max")

        Dim mToolTip8 As New System.Windows.Forms.ToolTip()
        mToolTip8.SetToolTip(Me.ButtonRange4, "Toggle Scale between Range or Image Min & Max")

        Dim mToolTip9 As New System.Windows.Forms.ToolTip()
        mToolTip9.SetToolTip(Me.ButtonRange5, "Toggle Scale between Range or Image Min & Max")

        Dim mToolTip10 As New System.Windows.Forms.ToolTip()
        mToolTip10.SetToolTip(Me.ButtonRange6, "Toggle Scale between Range or Image Min & Max")

        Dim mToolTip20 As New System.Windows.Forms.ToolTip()
        mToolTip20.SetToolTip(Me.CheckBoxZoom, "Zoom on/off")

        Dim mToolTip21 As New System.Windows.Forms.ToolTip()
        mToolTip21.SetToolTip(Me.CheckBoxZoomInterpolation, "Zoom Interpolation on/off")

        Dim mToolTip22 As New System.Windows.Forms.ToolTip()
        mToolTip22.SetToolTip(Me.TrackBarZoom, "Zoom Level")

        Dim mToolTip19 As New System.Windows.Forms.ToolTip()
        mToolTip19.SetToolTip(Me.CheckBoxProjectionZ, "Toggle Between Slice and Projection view")

        Dim mToolTip15 As New System.Windows.Forms.ToolTip()
        mToolTip15.SetToolTip(Me.RadioButtonProjMax, "Show Maximum Intensity Projection")

        Dim mToolTip16 As New System.Windows.Forms.ToolTip()
        mToolTip16.SetToolTip(Me.RadioButtonProjVar, "Show Maximum Variance Projection")


        Dim mToolTip18 As New System.Windows.Forms.ToolTip()
        mToolTip18.SetToolTip(Me.Button3D, "3D viewer")

        ' Disable the Measure and 3D Viewer tabs
        TabControl1.TabPages.Item(1).Enabled = False
        ' Tab pages stay in the collection but cannot be used until code elsewhere enables them
        ' again. Indexes 1 and 2 are positions in TabControl1, so reordering its pages changes
        ' which tabs are disabled.
        TabControl1.TabPages.Item(2).Enabled = False

        ' Create instance of Data Grid Form
        FormDataGridView.Show()
        ' The show and hide pair makes the grid window exist without leaving it on screen. The
        ' properties handler below later calls Hide and Show on the same window before filling it.
        FormDataGridView.Hide()

        ' Load Area brush transparency from settings
        If My.Settings.AreaBrushTransparency < 0 Then My.Settings.AreaBrushTransparency = 0
        ' Transparency is kept within 0 to 90, so a stored value of 120 becomes 90 and -5 becomes
        ' 0.
        If My.Settings.AreaBrushTransparency > 90 Then My.Settings.AreaBrushTransparency = 90

        ' A zero interval counts as unset and becomes 3600 seconds. Any non-zero stored value,
        ' negative ones included, is left as it is.
        If My.Settings.LostTimeInterval.TotalSeconds = 0 Then My.Settings.LostTimeInterval = New System.TimeSpan(0, 0, 3600) ' Set to 1 hour

        ' Load Area brush color from settings
        If My.Settings.AreaBrushColor < 0 Then My.Settings.AreaBrushColor = 0
        ' Any colour index outside 0 to 2 falls back to 0, so 3 becomes 0 and not 2. This keeps
        ' the next line from choosing an index the combo box may not have.
        If My.Settings.AreaBrushColor > 2 Then My.Settings.AreaBrushColor = 0
        ComboBoxAColor.SelectedIndex = My.Settings.AreaBrushColor

        ' For Video Codec
        cmbProfile.Items.Add("baseline")
        cmbProfile.Items.Add("main")
        cmbProfile.Items.Add("high")
        ' Index 2 selects "high", the last of the three profiles just added.
        cmbProfile.SelectedIndex = 2

        cmbPreset.Items.Add("ultrafast")
        cmbPreset.Items.Add("superfast")
        cmbPreset.Items.Add("veryfast")
        cmbPreset.Items.Add("faster")
        cmbPreset.Items.Add("fast")
        cmbPreset.Items.Add("medium")
        cmbPreset.Items.Add("slow")
        cmbPreset.Items.Add("slower")
        ' Index 6 counts from "ultrafast" at 0, so the default preset is "slow".
        cmbPreset.SelectedIndex = 6

        cmbTune.Items.Add("film")
        cmbTune.Items.Add("animation")
        cmbTune.Items.Add("grain")
        cmbTune.Items.Add("stillimage")
        cmbTune.Items.Add("psnr")
        cmbTune.Items.Add("ssim")
        cmbTune.Items.Add("fastdecode")
        cmbTune.Items.Add("zerolatency")
        ' Index 3 selects "stillimage".
        cmbTune.SelectedIndex = 3

        cmbMovieSize.Items.Add("Orginal")
        cmbMovieSize.Items.Add("64")
        cmbMovieSize.Items.Add("256")
        cmbMovieSize.Items.Add("512")
        cmbMovieSize.Items.Add("800")
        cmbMovieSize.Items.Add("1024")
        cmbMovieSize.Items.Add("1280")
        cmbMovieSize.Items.Add("1600")
        cmbMovieSize.Items.Add("1920")
        cmbMovieSize.Items.Add("2048")
        ' Index 0 is the first entry, which stands for keeping the original size. The other
        ' entries are numbers kept as strings.
        cmbMovieSize.SelectedIndex = 0

        ' The items of these two combo boxes are not added here, so the indexes depend on the
        ' lists set up elsewhere.
        ComboBoxMLineWidth.SelectedIndex = 0
        ComboBoxMTextSize.SelectedIndex = 2

        ' Set display type
        imX.DisplayModeEx = PolyImageProLib.ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE
        imCh1.DisplayModeEx = PolyImageProLib.ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE
        imCh2.DisplayModeEx = PolyImageProLib.ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE
        imCh3.DisplayModeEx = PolyImageProLib.ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE
        imCh4.DisplayModeEx = PolyImageProLib.ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE
        imCh5.DisplayModeEx = PolyImageProLib.ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE
        ' All seven image boxes use the same resampling mode, so a channel and the combined image
        ' look the same when scaled.
        imCh6.DisplayModeEx = PolyImageProLib.ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE

        ' Remove
        TabControl1.TabPages.Remove(TabPage4)
        ' Removing a page only takes it out of the tab strip. The TabPage4 object still exists,
        ' and the plugin handler below keeps adding controls to it.
        TabControl2.TabPages.Remove(TabPageMeasure)
    End Sub

    Private Sub FormMain_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' The channel layout is worked out again before any redraw, so the images are drawn at the
        ' new size.
        ShowImChannels()

        ' Images are redrawn only when an image is loaded and CurStep is 0. Because And does not
        ' short-circuit, CurStep is read even when no image is valid.
        If imInfo.Valid And CurStep = 0 Then RedrawImages()
    End Sub

    ''' <summary>
    ''' Each file with the .sybedexplugin extension in the plugins folder under the startup path is
    ''' read as an INI file. Its [info] title becomes the text shown, and its full path becomes the
    ''' value.
    ''' </summary>
    Private Sub GetPlugins()
        Dim aList As New Dictionary(Of String, String)

        Dim files() As String
        ' GetFiles throws if the plugins folder does not exist, so the folder is a precondition of
        ' this method.
        files = IO.Directory.GetFiles(System.Windows.Forms.Application.StartupPath + "\plugins", "*.sybedexplugin")

        If files.Length > 0 Then
            Dim p As IniFile
            For i = 0 To files.Length - 1
                p = New IniFile(files(i))
                ' Titles are dictionary keys. Two plugin files with the same title make Add throw,
                ' and a file with no title is added under an empty key.
                aList.Add(p.GetString("info", "title", ""), files(i))
            Next

            ' The entries are sorted by file path, last path first, not by title.
            Dim e = From entry In aList
                Order By entry.Value Descending
                Select entry

            ' Setting the data source can already select entry 0, so the members are set first and
            ' SelectedValue is the file path from the first selection on. The query is handed over
            ' as a list, which Mono's BindingSource can read again.
            ComboBoxPlugins.DisplayMember = "Key" ' String
            ComboBoxPlugins.ValueMember = "Value" ' Object
            ComboBoxPlugins.DataSource = New BindingSource(e.ToList(), Nothing)
            ComboBoxPlugins.SelectedIndex = -1
            ' Moving to -1 and then 0 makes SelectedIndexChanged fire for entry 0 even if binding
            ' has already selected it, so the input fields of the first plugin are always built.
            ComboBoxPlugins.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Clears the controls made for the previous plugin, then builds one row for each numbered
    ''' entry in the [input] section of the selected file. Each row has a label, and a text box or
    ''' drop-down list whose Tag holds the variable name from varnameN.
    ''' </summary>
    Private Sub ComboBoxPlugins_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBoxPlugins.SelectedIndexChanged
        ' SelectedIndex is -1 during the reset in GetPlugins, and in that case nothing is rebuilt.
        If ComboBoxPlugins.SelectedIndex <> -1 Then
            Dim p As New IniFile(ComboBoxPlugins.SelectedValue)
            LabelPluginTitle.Text = p.GetString("info", "title", "")

            ' Remove controls
            For i = 0 To m_Labels.Length - 1
                If TabPage4.Controls.Contains(m_Labels(i)) Then
                    TabPage4.Controls.Remove(m_Labels(i))
                    ' Controls are disposed after they are removed from the page, so their handles
                    ' are freed and not just hidden.
                    m_Labels(i).Dispose()
                End If
            Next

            ' ReDim to 0 leaves a one-slot array with Nothing at index 0. New controls therefore
            ' start at index 1, and any loop over these arrays has to skip slot 0 as
            ' LabelPluginTitle_Click does.
            ReDim m_Labels(0)

            For i = 0 To m_TextBoxes.Length - 1
                If TabPage4.Controls.Contains(m_TextBoxes(i)) Then
                    TabPage4.Controls.Remove(m_TextBoxes(i))
                    m_TextBoxes(i).Dispose()
                End If
            Next

            ReDim m_TextBoxes(0)

            For i = 0 To m_ComboBoxes.Length - 1
                If TabPage4.Controls.Contains(m_ComboBoxes(i)) Then
                    TabPage4.Controls.Remove(m_ComboBoxes(i))
                    m_ComboBoxes(i).Dispose()
                End If
            Next

            ReDim m_ComboBoxes(0)

            ' id picks the key suffix (title1, type1, value1 and so on) and iEntry picks the
            ' screen row. Every branch below adds 1 to both, so they stay equal.
            Dim id As Integer = 1, iEntry As Integer = 1

            ' Entries are read in order until the first titleN that is missing or empty. A gap,
            ' such as title3 with no title2, ends the list at 1.
            Do While "" <> p.GetString("input", "title" & id, "")

                ' After the reset, Length is 1, so the first label goes into index 1 and the array
                ' grows by one slot each time.
                Dim index As Integer = m_Labels.Length
                ReDim Preserve m_Labels(index)

                m_Labels(index) = New System.Windows.Forms.Label

                With m_Labels(index)
                    .Name = "m_Label" & index
                    .AutoSize = False
                    .Text = p.GetString("input", "title" & id, "") & ":"
                    ' Rows are 26 pixels apart from the top of the title label. With Top = 10, row
                    ' 1 puts the label at y 66 and row 2 puts it at y 92.
                    .SetBounds(4, LabelPluginTitle.Top + 30 + 26 * iEntry, 80, 20)
                    TabPage4.Controls.Add(m_Labels(index))
                End With

                ' Only the types "text" and "list" make an input control, and the match is case
                ' sensitive, so "Text" falls to Case Else.
                Select Case p.GetString("input", "type" & id, "")

                    Case "text"
                        Dim tBoxIndex As Integer = m_TextBoxes.Length
                        ReDim Preserve m_TextBoxes(tBoxIndex)

                        m_TextBoxes(tBoxIndex) = New System.Windows.Forms.TextBox

                        With m_TextBoxes(tBoxIndex)
                            .Name = "m_TextBox" & tBoxIndex
                            .Text = p.GetString("input", "value" & id, "")
                            ' The input sits 4 pixels above its label (26 against 30 past Top).
                            ' With Top = 10, row 1 has the label at 66 and the box at 62.
                            .SetBounds(90, LabelPluginTitle.Top + 26 + 26 * iEntry, 100, 20)
                            ' The variable name is kept in Tag so that the entered value can later
                            ' be matched to its plugin variable.
                            .Tag = p.GetString("input", "varname" & id, "")
                            TabPage4.Controls.Add(m_TextBoxes(tBoxIndex))
                        End With
                        iEntry += 1

                    Case "list"
                        ' Drop-down lists have their own array and their own index, so text boxes
                        ' and lists are numbered separately.
                        Dim tBoxIndex As Integer = m_ComboBoxes.Length
                        ReDim Preserve m_ComboBoxes(tBoxIndex)

                        m_ComboBoxes(tBoxIndex) = New System.Windows.Forms.ComboBox

                        With m_ComboBoxes(tBoxIndex)
                            .Name = "m_ComboBox" & tBoxIndex
                            .DropDownStyle = ComboBoxStyle.DropDownList
                            ' Range entries are split on commas and trimmed, as the value below
                            ' is. With DropDownList, a value not in the list leaves nothing
                            ' selected.
                            .Items.AddRange(Split(p.GetString("input", "range" & id, ""), ",").Select(Function(r) Trim(r)).ToArray())
                            .Text = Trim(p.GetString("input", "value" & id, ""))
                            .SetBounds(90, LabelPluginTitle.Top + 26 + 26 * iEntry, 100, 20)
                            .Tag = p.GetString("input", "varname" & id, "")
                            TabPage4.Controls.Add(m_ComboBoxes(tBoxIndex))
                        End With
                        iEntry += 1

                    Case Else

                        ' An unknown or empty type still gets a label but no input. Its row is
                        ' kept, so the next field goes on the row below.
                        iEntry += 1
                End Select

                ' The title for the next id is read again in the loop condition, so the INI file
                ' is read twice for each title.
                id += 1

            Loop

        End If
    End Sub

    Private Sub LabelPluginTitle_Click(sender As Object, e As EventArgs) Handles LabelPluginTitle.Click
        For i = 1 To m_TextBoxes.Length - 1
        Next
        For i = 1 To m_ComboBoxes.Length - 1
        Next
    End Sub

#Region "ChannelStyleMenuItem"

    ''' <summary>
    ''' The menu finds its channel through the control that opened it. The last character of that
    ''' control's name is read as the channel number, so imCh3 gives 3 and sets LUT(3).
    ''' </summary>
    Private Sub GreenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GreenToolStripMenuItem.Click
        Dim i As Integer
        Dim t As ToolStripMenuItem
        Dim c As ContextMenuStrip

        t = CType(sender, ToolStripMenuItem)

        c = CType(t.Owner, ContextMenuStrip)

        ' CInt throws if the name does not end in a digit, and only one character is read. The
        ' menu has to be opened from controls whose names end in a single digit.
        i = CInt(Microsoft.VisualBasic.Strings.Right(c.SourceControl.Name, 1))
        ' LUT holds colour names as strings. These names must match what ShowChannels and Redraw
        ' look for, so "Gray" here must not be changed to the spelling in the menu item's name.
        LUT(i) = "Green"

        ' ShowChannels runs before Redraw, so the new lookup is in place when the images are
        ' drawn.
        ShowChannels()
        Redraw(True, False)

    End Sub

    Private Sub GreyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GreyToolStripMenuItem.Click
        Dim i As Integer
        Dim t As ToolStripMenuItem
        Dim c As ContextMenuStrip

        t = CType(sender, ToolStripMenuItem)

        c = CType(t.Owner, ContextMenuStrip)

        i = CInt(Microsoft.VisualBasic.Strings.Right(c.SourceControl.Name, 1))
        ' The stored name is "Gray", although the handler and menu item are named Grey.
        LUT(i) = "Gray"

        ShowChannels()
        Redraw(True, False)

    End Sub

    Private Sub IceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IceToolStripMenuItem.Click
        Dim i As Integer
        Dim t As ToolStripMenuItem
        Dim c As ContextMenuStrip

        t = CType(sender, ToolStripMenuItem)

        c = CType(t.Owner, ContextMenuStrip)

        i = CInt(Microsoft.VisualBasic.Strings.Right(c.SourceControl.Name, 1))
        ' Same path as the Green and Grey handlers, with only the stored name changed.
        LUT(i) = "Ice"

        ShowChannels()

        Redraw(True, False)

    End Sub

#End Region

#Region "ImageProperties"
    ''' <summary>
    ''' Builds a three-column table of size and physical extent from imInfo, shows it in the shared
    ''' grid window, then opens the format-specific metadata view.
    ''' </summary>
    Private Sub ImagePropertiesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImagePropertiesToolStripMenuItem.Click
        ' Get properties
        Dim Prop As New DataTable("P")

        Prop.Reset()

        ' Define the columns
        Prop.Columns.Add("Name", Type.GetType("System.String"))
        ' Value is a Decimal column, so each number added below is converted to Decimal when the
        ' row is stored.
        Prop.Columns.Add("Value", Type.GetType("System.Decimal"))
        Prop.Columns.Add("Unit", Type.GetType("System.String"))

        ' Add Rows
        Prop.Rows.Add("Bit-Depth", imInfo.Channel(1).Resolution, "bits")
        ' Dimension is indexed from 1 here: 1 is width and 2 is height. Depth and time use the
        ' indexes kept in DimensionZ and DimensionTime.
        Prop.Rows.Add("Width", imInfo.Dimension(1).NumberOfElements, "pixels")
        Prop.Rows.Add("Height", imInfo.Dimension(2).NumberOfElements, "pixels")
        ' Depth rows appear only for stacks with more than one slice. Time rows appear only when
        ' DimensionTime is above 0, which is how a missing time axis shows up here.
        If numZ > 1 Then Prop.Rows.Add("Depth", imInfo.Dimension(imInfo.DimensionZ).NumberOfElements, "slices")
        If imInfo.DimensionTime > 0 Then Prop.Rows.Add("Time Sequence", imInfo.Dimension(imInfo.DimensionTime).NumberOfElements, "time points")

        ' The unit column takes each dimension's own unit, so width and time may show different
        ' units in the same table.
        Prop.Rows.Add("Width (physical)", imInfo.Dimension(1).Length, imInfo.Dimension(1).Unit)
        Prop.Rows.Add("Height (physical)", imInfo.Dimension(2).Length, imInfo.Dimension(2).Unit)

        If numZ > 1 Then Prop.Rows.Add("Depth (physical)", imInfo.Dimension(imInfo.DimensionZ).Length, imInfo.Dimension(imInfo.DimensionZ).Unit)
        If imInfo.DimensionTime > 0 Then Prop.Rows.Add("Time Interval", imInfo.Dimension(imInfo.DimensionTime).Length, imInfo.Dimension(imInfo.DimensionTime).Unit)

        FormDataGridView.Hide()
        ' The window is hidden and shown again before the table is filled, so it is visible even
        ' if it was closed or never shown.
        FormDataGridView.Show()
        UpdateGridView(Prop, imInfo.Name & " (Properties)")

        ImagePropertiesEx()

    End Sub


    ''' <summary>
    ''' Shows the raw metadata for some formats and does nothing when no valid image is loaded.
    ''' </summary>
    Private Sub ImagePropertiesEx()
        If imInfo.Valid Then
            Select Case CurType
                ' LAS_X_Export has a case but no action, so it opens no properties window, the
                ' same as types not listed.
                Case CurTypeTag.LAS_X_Export

                Case CurTypeTag.XLEF
                    FormImageProperties.Show()
                    UpdateProperties(imInfo.XMLText)

                Case CurTypeTag.CI
                    FormImageProperties.Show()
                    ' CI metadata is plain text, so line breaks become <br> tags inside an html
                    ' wrapper before it is shown.
                    UpdateProperties("<html>" + Replace(imInfo.XMLText.ToString, vbCrLf, "<br>") + "</html>")

                Case CurTypeTag.LIF
                    FormImageProperties.Show()
                    ' LIF metadata gets an XML declaration in front, so it reaches
                    ' UpdateProperties as a complete UTF-8 XML document.
                    UpdateProperties("<?xml version=""1.0"" encoding=""utf-8""?>" + imInfo.XMLText)
            End Select
        End If

    End Sub
#End Region

#Region "imageEvents"
    ''' <summary>
    ''' Each channel box passes itself to the shared handlers, so all six channels behave the same
    ''' and the handlers know which box was used.
    ''' </summary>
    Private Sub imCh1_DblClick(ByVal sender As Object, ByVal e As AxPolyImageProLib._IImageBox2Events_DblClickEvent) Handles imCh1.DblClick
        imDblClick(imCh1)
    End Sub

    Private Sub imCh1_MouseDownEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent) Handles imCh1.MouseDownEvent
        ImMouseDown(imCh1, e)
    End Sub

    Private Sub imCh1_MouseMoveEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent) Handles imCh1.MouseMoveEvent
        ImMouseMove(imCh1, e)
    End Sub

    Private Sub imCh1_MouseUpEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent) Handles imCh1.MouseUpEvent
        ImMouseUp(imCh1, e)
    End Sub

    Private Sub imCh2_DblClick(ByVal sender As Object, ByVal e As AxPolyImageProLib._IImageBox2Events_DblClickEvent) Handles imCh2.DblClick
        imDblClick(imCh2)
    End Sub

    Private Sub imCh2_MouseDownEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent) Handles imCh2.MouseDownEvent
        ImMouseDown(imCh2, e)
    End Sub

    Private Sub imCh2_MouseMoveEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent) Handles imCh2.MouseMoveEvent
        ImMouseMove(imCh2, e)
    End Sub

    Private Sub imCh2_MouseUpEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent) Handles imCh2.MouseUpEvent
        ImMouseUp(imCh2, e)
    End Sub

    Private Sub imCh3_DblClick(ByVal sender As Object, ByVal e As AxPolyImageProLib._IImageBox2Events_DblClickEvent) Handles imCh3.DblClick
        imDblClick(imCh3)
    End Sub

    Private Sub imCh3_MouseDownEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent) Handles imCh3.MouseDownEvent
        ImMouseDown(imCh3, e)
    End Sub

    Private Sub imCh3_MouseMoveEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent) Handles imCh3.MouseMoveEvent
        ImMouseMove(imCh3, e)
    End Sub

    Private Sub imCh3_MouseUpEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent) Handles imCh3.MouseUpEvent
        ImMouseUp(imCh3, e)
    End Sub

    Private Sub imCh4_DblClick(ByVal sender As Object, ByVal e As AxPolyImageProLib._IImageBox2Events_DblClickEvent) Handles imCh4.DblClick
        imDblClick(imCh4)
    End Sub

    Private Sub imCh4_MouseDownEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent) Handles imCh4.MouseDownEvent
        ImMouseDown(imCh4, e)
    End Sub

    Private Sub imCh4_MouseMoveEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent) Handles imCh4.MouseMoveEvent
        ImMouseMove(imCh4, e)
    End Sub

    Private Sub imCh4_MouseUpEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent) Handles imCh4.MouseUpEvent
        ImMouseUp(imCh4, e)
    End Sub

    Private Sub imCh5_DblClick(ByVal sender As Object, ByVal e As AxPolyImageProLib._IImageBox2Events_DblClickEvent) Handles imCh5.DblClick
        imDblClick(imCh5)
    End Sub

    Private Sub imCh5_MouseDownEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent) Handles imCh5.MouseDownEvent
        ImMouseDown(imCh5, e)
    End Sub

    Private Sub imCh5_MouseMoveEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent) Handles imCh5.MouseMoveEvent
        ImMouseMove(imCh5, e)
    End Sub

    Private Sub imCh5_MouseUpEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent) Handles imCh5.MouseUpEvent
        ImMouseUp(imCh5, e)
    End Sub

    Private Sub imCh6_DblClick(ByVal sender As Object, ByVal e As AxPolyImageProLib._IImageBox2Events_DblClickEvent) Handles imCh6.DblClick
        imDblClick(imCh6)
    End Sub

    Private Sub imCh6_MouseDownEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent) Handles imCh6.MouseDownEvent
        ImMouseDown(imCh6, e)
    End Sub

    Private Sub imCh6_MouseMoveEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent) Handles imCh6.MouseMoveEvent
        ImMouseMove(imCh6, e)
    End Sub

    Private Sub imCh6_MouseUpEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent) Handles imCh6.MouseUpEvent
        ImMouseUp(imCh6, e)
    End Sub

    ''' <summary>
    ''' A double-click works as a crop switch, but only on a valid image with no tool active. It
    ''' turns an active crop off, or turns the current selection into a crop.
    ''' </summary>
    Private Sub imDblClick(imBox As AxPolyImageProLib.AxImageBox2)
        If imBox.ImageIsValid Then
            If CurTool = "none" Then
                ' Turning crop off puts all seven image boxes back to image translation, so
                ' dragging moves the image again, and the crop check box is hidden.
                If CurCrop.Enabled Then
                    CurCrop.Enabled = False
                    CheckBoxCrop.Checked = False
                    CheckBoxCrop.Visible = False
                    imCh1.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_TRANSLATION
                    imCh2.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_TRANSLATION
                    imCh3.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_TRANSLATION
                    imCh4.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_TRANSLATION
                    imCh5.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_TRANSLATION
                    imCh6.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_TRANSLATION
                    imX.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_TRANSLATION
                    Redraw(True, False)
                Else
                    ' With no selection, the double-click does nothing and crop stays off.
                    Dim TLx As Long, TLy As Long, BRx As Long, BRy As Long
                    If imBox.ImageHasSelection Then
                        ' The selection corners are in zoomed display coordinates, so dividing by
                        ' CurZoom gives image pixels. With CurZoom = 2, TL (100, 40) and BR (300,
                        ' 240) give X 50, Y 20, Width 100 and Height 100.
                        imBox.GetOpRectangle(TLx, TLy, BRx, BRy, 0)
                        CurCrop.Size.X = TLx / CurZoom
                        CurCrop.Size.Y = TLy / CurZoom
                        ' Width and height are the far corner minus the origin, both scaled, so
                        ' the origin has to be stored first, as the two lines above do.
                        CurCrop.Size.Width = BRx / CurZoom - CurCrop.Size.X
                        CurCrop.Size.Height = BRy / CurZoom - CurCrop.Size.Y
                        CurCrop.isSet = True
                        CurCrop.Enabled = True
                        CheckBoxCrop.Checked = True
                        CheckBoxCrop.Visible = True
                        ' All seven boxes move to rectangle selection together, so every channel
                        ' and the combined view handle the mouse the same way while crop is on.
                        imCh1.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT
                        imCh2.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT
                        imCh3.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT
                        imCh4.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT
                        imCh5.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT
                        imCh6.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT
                        imX.MouseFunction = PolyImageProLib.MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT
                        Redraw(True, False)
                    End If
                End If
            End If
        End If
    End Sub


#End Region

End Class
