' Builds the count and area charts and their grid tables, paints area masks, spot markers and
' freehand shapes onto the image controls, handles two lookup-table menu choices, and tidies up
' when the form closes. Most drawing methods follow one pattern: take a device context from an
' image control, wrap it in a Graphics, draw, dispose the Graphics and release the context.
' CheckBoxOverlay decides whether they draw on the overlay image imX or on each checked channel
' image. The area mask lives in imXS at a fixed 512 by 512 size. DrawBrushArea paints on that
' mask, and DrawArea counts, saves and overlays it, recounting only while AreaOK is False.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports ColorPickerLib
Imports PolyImageProLib
Imports AxPolyImageProLib

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the chart that matches CurTool, but only when its live-graph box is ticked or
    ''' bClipboard asks for a copy; otherwise that chart is hidden. Each chart stays hidden while
    ''' its points are rebuilt and is shown again at the end. Both paths send a DataTable to
    ''' UpdateGridView and, with bClipboard, put tab-separated text on the clipboard.
    ''' </summary>
    Private Sub CreateChart(Optional bClipboard As Boolean = False)
        If CurTool = "count" And (CheckBoxCLiveGraph.Checked Or bClipboard) Then
            ChartCount.Visible = False
            Dim dt = New DataTable("Count")
            dt.Reset()
            dt.Columns.Add("Img", Type.GetType("System.Int32"))
            dt.Columns.Add("Time (Hr)", Type.GetType("System.Decimal"))
            dt.Columns.Add("C1", Type.GetType("System.Int32"))
            dt.Columns.Add("C2", Type.GetType("System.Int32"))
            dt.Columns.Add("C3", Type.GetType("System.Int32"))
            dt.Columns.Add("C4", Type.GetType("System.Int32"))
            dt.Columns.Add("C1a", Type.GetType("System.Int32"))
            dt.Columns.Add("C2a", Type.GetType("System.Int32"))
            dt.Columns.Add("C3a", Type.GetType("System.Int32"))
            dt.Columns.Add("C4a", Type.GetType("System.Int32"))
            Dim timeHR As Double = 0
            Dim tot As Integer = 0
            ' The first index is the class (1 to 4 are read) and the second is the image (0 to
            ' CurMax are read). The arrays declared here are replaced by whatever CountSpotsArray
            ' and CountSpotsArrayAcc return.
            Dim acc(5, CurMax + 2) As Integer
            Dim count(5, CurMax + 2) As Integer
            count = CountSpotsArray(5, CurMax + 2)
            acc = CountSpotsArrayAcc(5, CurMax + 2)
            ' The clipboard text gets one row per image that has raw spots, giving the four counts
            ' and then the four accumulated counts, with no time column.
            Dim text As String = "Img" & vbTab & "Class1" & vbTab & "Class2" _
                & vbTab & "Class3" & vbTab & "Class4" & vbTab & "Class1 (Acc)" _
                & vbTab & "Class2 (Acc)" & vbTab & "Class3 (Acc)" _
                & vbTab & "Class4 (Acc)" & vbNewLine

            ' Each tag records the zero-based class index, so series n-1 holds class n.
            ChartCount.Series(0).Points.Clear()
            ChartCount.Series(0).Tag = "0"
            ChartCount.Series(1).Points.Clear()
            ChartCount.Series(1).Tag = "1"
            ChartCount.Series(2).Points.Clear()
            ChartCount.Series(2).Tag = "2"
            ChartCount.Series(3).Points.Clear()
            ChartCount.Series(3).Tag = "3"
            ' Points are plotted at image index plus one, so starting the axis at -1 leaves space
            ' before the first point.
            ChartCount.ChartAreas(0).AxisX.Minimum = -1
            For i As Integer = 0 To CurMax
                tot = 0
                ' With a single image there is no time series to read, so time is 0. Otherwise
                ' hours are rounded to three decimals, e.g. 1.23456 becomes 1.235.
                If CurMax = 0 Then
                    timeHR = 0
                Else
                    timeHR = Math.Round(imInfo.RelativeTimeStampHours(i), 3)
                End If
                ' tot sums the raw counts whichever display mode is chosen, so an image reaches
                ' the table and clipboard only when it has raw spots. The chart plots accumulated
                ' or raw values as CheckBoxCAccumulated says and skips zeros. Example: raw counts
                ' 0, 2, 0, 1 give tot 3 and points only in series 1 and 3.
                For s As Integer = 1 To 4
                    tot = tot + count(s, i)
                    If CheckBoxCAccumulated.Checked Then
                        If acc(s, i) > 0 Then
                            ChartCount.Series(s - 1).Points.AddXY(i + 1, acc(s, i))
                        End If
                    Else
                        If count(s, i) > 0 Then
                            ChartCount.Series(s - 1).Points.AddXY(i + 1, count(s, i))
                        End If
                    End If
                Next
                If tot > 0 Then
                    text = text & CStr(i) & vbTab & count(1, i) & vbTab & count(2, i) & vbTab & count(3, i) & vbTab & count(4, i) _
                        & vbTab & acc(1, i) & vbTab & acc(2, i) & vbTab & acc(3, i) & vbTab & acc(4, i) & vbNewLine


                    dt.Rows.Add(New Object() {i, timeHR, count(1, i), count(2, i), count(3, i), count(4, i),
                                                      acc(1, i), acc(2, i), acc(3, i), acc(4, i)})
                End If
            Next

            UpdateGridView(dt, imInfo.Name & " (Counts)")
            If bClipboard Then
                Clipboard.SetText(text)
            End If
            ChartCount.Visible = True
        Else
            ChartCount.Visible = False
        End If

        If CurTool = "area" And (CheckBoxALiveGraph.Checked Or bClipboard) Then
            ChartArea.Visible = False
            Dim dt = New DataTable("Area")
            dt.Reset()
            dt.Columns.Add("Img", Type.GetType("System.Int32"))
            dt.Columns.Add("Time (Hr)", Type.GetType("System.Decimal"))
            dt.Columns.Add("Perc", Type.GetType("System.Decimal"))
            dt.Columns.Add("Pixels", Type.GetType("System.Int32"))
            ' The area column is named after the first dimension's unit plus ^2, and the clipboard
            ' header uses the same name.
            dt.Columns.Add(imInfo.Dimension(1).Unit & "^2", Type.GetType("System.Decimal"))
            Dim area As Integer
            Dim areaXUM As Double = 0
            Dim timeHR As Double = 0
            ' GetAreaArray's result replaces this array. Column 0 is read as a pixel count and
            ' column 1 as a percentage, and only images with a positive percentage are listed.
            Dim data(CurMax + 2, 2) As Integer
            data = GetAreaArray(CurMax + 2)

            Dim text As String = "Img" & vbTab & "Time (Hr)" & vbTab & "Perc" _
                & vbTab & "Pixels" & vbTab & imInfo.Dimension(1).Unit & "^2" & vbNewLine

            ChartArea.Series(0).Points.Clear()
            For i As Integer = 0 To CurMax
                If data(i, 1) > 0 Then
                    If CurMax = 0 Then
                        timeHR = 0
                    Else
                        timeHR = Math.Round(imInfo.RelativeTimeStampHours(i), 3)
                    End If
                    ' The pixel count is turned into physical area by the pixel size on each axis,
                    ' Length divided by NumberOfElements. Example: 1000 pixels, with 100 units
                    ' over 200 elements on both axes, gives 1000 × 0.5 × 0.5 = 250.
                    areaXUM = data(i, 0) * (imInfo.Dimension(1).Length / imInfo.Dimension(1).NumberOfElements) * (imInfo.Dimension(2).Length / imInfo.Dimension(2).NumberOfElements)
                    ' AddXY returns the new point's index, which is then used to colour the
                    ' current image's point green and to attach its tooltip.
                    area = ChartArea.Series(0).Points.AddXY(i + 1, data(i, 1))
                    If CurPos = i Then ChartArea.Series(0).Points(area).Color = Color.Green
                    ' The tooltip uses invariant culture and scientific notation, so 250 shows as
                    ' 2.5E+2.
                    ChartArea.Series(0).Points(area).ToolTip = "Nr: " & i & " (" & data(i, 1) & "%, " & areaXUM.ToString("0.###E+0", System.Globalization.CultureInfo.InvariantCulture) & " " & imInfo.Dimension(1).Unit & ")"
                    dt.Rows.Add(New Object() {i, timeHR, data(i, 1), data(i, 0), areaXUM})
                    If bClipboard Then
                        text = text & CStr(i) & vbTab & timeHR & vbTab & data(i, 1) & vbTab & data(i, 0) & vbTab & areaXUM & vbNewLine
                    End If
                End If
            Next

            UpdateGridView(dt, imInfo.Name & " (Area)")
            If bClipboard Then
                Clipboard.SetText(text)
            End If
            ChartArea.Visible = True
        Else
            ChartArea.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The channel number is the last character of the name of the control that opened the context
    ''' menu, so a control whose name ends in 3 sets LUT(3). Channels are then rebuilt and the view
    ''' redrawn.
    ''' </summary>
    Private Sub CyanToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CyanToolStripMenuItem.Click
        Dim i = CType(Microsoft.VisualBasic.Right(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl.Name, 1), Integer)
        LUT(i) = "Cyan"
        ShowChannels()
        Redraw(True, False)
    End Sub

    ''' <summary>
    ''' Acts only when the area tool is active or the area view is ticked. While AreaOK is False it
    ''' reloads or saves the current image's mask, counts mask pixels brighter than 128, scales that
    ''' count to image pixels and stores it through UpdateArea. It then crops the mask to CurCrop
    ''' when cropping is enabled, resizes it to the control's size and blends it into im.
    ''' </summary>
    Private Sub DrawArea(ByVal im As AxPolyImageProLib.AxImageBox2)

        If CurTool = "area" Or CheckBoxViewArea.Checked Then
            Dim sx As Integer = im.ImageWidth
            Dim sy As Integer = im.ImageHeight
            ' sm and sn start as the full mask size and are narrowed to the crop size when
            ' cropping is on.
            Dim sm As Integer = 512
            Dim sn As Integer = 512
            Dim dx As Integer = sm
            Dim dy As Integer = sn
            ' zx and zy map image pixels to mask pixels; an image 1024 pixels wide gives zx 0.5.
            Dim zx As Double = 512 / imInfo.Dimension(1).NumberOfElements
            Dim zy As Double = 512 / imInfo.Dimension(2).NumberOfElements
            If AreaOK = False Then
                ' Moving to another image unloads the mask, so the validity test below loads that
                ' image's file instead of saving the old mask under the new position.
                If CurPos <> oldCurPos Then
                    imXS.Unload()
                End If
                Dim areaPath As String = DataStoragePath & "Area_" & imInfo.ParentName & "_" & imInfo.Name
                ' The position is padded to four digits, so position 7 gives area_0007_C1.tif.
                Dim areaFile As String = areaPath & "\area_" & Format(CurPos, "0000") & "_C1.tif"
                ' An invalid mask is loaded from its TIFF, or started blank if no file exists. A
                ' mask that is still valid holds edits for the current image and is written back,
                ' creating the folder first.
                If imXS.ImageIsValid = False Then
                    If File.Exists(areaFile) Then
                        imXS.Load(areaFile, 0)
                    Else
                        imXS.NewImage(512, 512, 0, 0, 0)
                    End If
                Else
                    Directory.CreateDirectory(areaPath)
                    imXS.Save(areaFile, FormatType.Tiff, False)
                End If
                imXS.OpIncreaseBitsPerPixel(24)
                imXS.OpGrayScale()
                imAreaMask = imXS.GetImage16
                Dim count As Integer = 0
                For i As Integer = 0 To imAreaMask.Length - 1
                    If imAreaMask(i) > 128 Then
                        count += 1
                    End If
                Next
                ' Mask pixels are turned back into image pixels by dividing by both scale factors.
                ' Example: a 1024 by 1024 image gives zx and zy of 0.5, so 1000 mask pixels count
                ' as 4000.
                count = CInt(count / zx / zy)
                UpdateArea(CurPos, count)
                AreaOK = True
            Else
                ' Once the mask is counted, later calls only re-read it for display.
                imAreaMask = imXS.GetImage16
            End If
            If CurCrop.Enabled Then
                ' After cropping, the buffer is trimmed to the crop size in mask pixels; a 100 by
                ' 50 crop with both factors at 2 keeps 200 × 100 values.
                opCropArea(imAreaMask, CurCrop, zx, zy, dx, dy)
                sm = CInt(CurCrop.Size.Width * zx)
                sn = CInt(CurCrop.Size.Height * zy)
                ReDim Preserve imAreaMask(sm * sn - 1)
            End If
            imXTemp.LoadImage16(imAreaMask, sm, sn, True)
            ' Nearest-neighbour resampling stretches the mask to the control's pixel size without
            ' mixing neighbouring values.
            imXTemp.OpResizeEx(CShort(sx), CShort(sy), ResampleType.PG_RESAMPLE_NEAREST, False)
            imAreaMask = imXTemp.GetImage16
            ' 24-bit images take the byte overlay path and others the 16-bit path; each result is
            ' loaded back into im at its own size.
            If im.ImageBitsPerPixel = 24 Then
                imAreaOrg = CType(im.GetImage16, Byte())
                opOverlayArea8()
                im.LoadImage16(imAreaOverlay, sx, sy, False)
            Else
                imAreaOrg16 = CType(im.GetImage16, UShort())
                opOverlayArea16()
                im.LoadImage16(imAreaOverlay16, sx, sy, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' sColor is a Win32 colour value, so the default &amp;HFFFFFF is white. The outline goes onto
    ''' the overlay image, or else onto each checked channel image.
    ''' </summary>
    Private Sub DrawEllipse(x As Integer, y As Integer, w As Integer, h As Integer, Optional sColor As Integer = &HFFFFFF, Optional sLineWidth As Integer = 1)
        Dim pn = New Pen(ColorTranslator.FromWin32(sColor), sLineWidth)
        Dim rect As Rectangle = New Rectangle(x, y, w, h)
        If CheckBoxOverlay.Checked Then
            Dim mDC As Long = imX.GetImageDC
            Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
            g.DrawEllipse(pn, rect)
            ' Each device context is released right after drawing on it, and its Graphics
            ' disposed first.
            g.Dispose()
            imX.ReleaseImageDC(CType(mDC, Integer))
        Else
            Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
            Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}
            ' Only the first imInfo.Channels entries are visited, and only the checked ones are
            ' drawn on.
            For i As Long = 0 To imInfo.Channels - 1
                If cb(i).Checked Then
                    Dim mDC = im(i).GetImageDC
                    Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
                    g.DrawEllipse(pn, rect)
                    g.Dispose()
                    im(i).ReleaseImageDC(CType(mDC, Integer))
                End If
            Next
        End If
        pn.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same target choice and device-context handling as DrawEllipse, but draws a
    ''' rectangle outline.
    ''' </summary>
    Private Sub DrawRectangle(x As Integer, y As Integer, w As Integer, h As Integer, Optional sColor As Integer = &HFFFFFF, Optional sLineWidth As Integer = 1)
        Dim pn = New Pen(ColorTranslator.FromWin32(sColor), sLineWidth)
        Dim rect As Rectangle = New Rectangle(x, y, w, h)
        If CheckBoxOverlay.Checked Then
            Dim mDC As Long = imX.GetImageDC
            Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
            g.DrawRectangle(pn, rect)
            g.Dispose()
            imX.ReleaseImageDC(CType(mDC, Integer))
        Else
            Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
            Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}
            For i As Long = 0 To imInfo.Channels - 1
                If cb(i).Checked Then
                    Dim mDC = im(i).GetImageDC
                    Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
                    g.DrawRectangle(pn, rect)
                    g.Dispose()
                    im(i).ReleaseImageDC(CType(mDC, Integer))
                End If
            Next
        End If
        pn.Dispose()
    End Sub

    ''' <summary>
    ''' Uses the same target choice as DrawEllipse, drawing a straight line between the two points.
    ''' </summary>
    Private Sub DrawLine(x1 As Integer, y1 As Integer, x2 As Integer, y2 As Integer, Optional sColor As Integer = &HFFFFFF, Optional sLineWidth As Integer = 1)
        Dim pn = New Pen(ColorTranslator.FromWin32(sColor), sLineWidth)
        Dim p1 As System.Drawing.Point = New System.Drawing.Point(x1, y1)
        Dim p2 As System.Drawing.Point = New System.Drawing.Point(x2, y2)

        If CheckBoxOverlay.Checked Then
            Dim mDC As Long = imX.GetImageDC
            Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
            g.DrawLine(pn, p1, p2)
            g.Dispose()
            imX.ReleaseImageDC(CType(mDC, Integer))
        Else
            Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
            Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}
            For i As Long = 0 To imInfo.Channels - 1
                If cb(i).Checked Then
                    Dim mDC = im(i).GetImageDC
                    Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
                    g.DrawLine(pn, p1, p2)
                    g.Dispose()
                    im(i).ReleaseImageDC(CType(mDC, Integer))
                End If
            Next
        End If
        pn.Dispose()
    End Sub

    ''' <summary>
    ''' Fills a disc whose diameter is NumericUpDownBrushSize, centred on x, y. AreaBrushColor 1
    ''' picks green, 2 picks blue and any other value red; Remove paints black instead.
    ''' </summary>
    Private Sub DrawBrush(x As Integer, y As Integer, Optional Remove As Boolean = False)

        Dim brush As New SolidBrush(Color.Red)
        Select Case My.Settings.AreaBrushColor
            Case 1
                brush.Color = Color.Green
            Case 2
                brush.Color = Color.Blue
            Case Else
                brush.Color = Color.Red
        End Select
        If Remove Then
            brush.Color = Color.Black
        End If
        ' The radius uses integer division, so an odd size sits slightly off centre: size 7 gives
        ' r 3 and a box from x-3 that is 7 pixels wide.
        Dim r As Long = CLng(NumericUpDownBrushSize.Value) \ 2
        Dim s As Decimal = NumericUpDownBrushSize.Value
        Dim rect As Rectangle = New Rectangle(CInt(x - r), CInt(y - r), CInt(s), CInt(s))
        If CheckBoxOverlay.Checked Then
            Dim mDC As Long = imX.GetImageDC
            Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
            g.FillEllipse(brush, rect)
            g.Dispose()
            imX.ReleaseImageDC(CType(mDC, Integer))
        Else
            Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
            Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}
            For i As Long = 0 To imInfo.Channels - 1
                If cb(i).Checked Then
                    Dim mDC = im(i).GetImageDC
                    Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
                    g.FillEllipse(brush, rect)
                    g.Dispose()
                    im(i).ReleaseImageDC(CType(mDC, Integer))
                End If
            Next
        End If
        brush.Dispose()

    End Sub
    ''' <summary>
    ''' Paints on the area mask imXS instead of the display: white adds area and black removes it,
    ''' which lines up with the above-128 test DrawArea uses when counting. xx and yy are scaled
    ''' from image pixels into the 512-pixel mask. The brush size is divided by CurZoom and then
    ''' scaled on each axis; for example size 20, zoom 2 and zx 0.5 give a disc 5 mask pixels wide.
    ''' </summary>
    Private Sub DrawBrushArea(xx As Integer, yy As Integer, Optional Remove As Boolean = False)
        Dim zx As Double = 512 / imInfo.Dimension(1).NumberOfElements
        Dim zy As Double = 512 / imInfo.Dimension(2).NumberOfElements
        Dim x As Double = xx * zx
        Dim y As Double = yy * zy

        Dim brush As New SolidBrush(Color.White)
        If Remove Then
            brush.Color = Color.Black
        End If
        Dim r As Double = CType(NumericUpDownBrushSize.Value, Double) / CurZoom / 2 * zx
        Dim s As Double = CType(NumericUpDownBrushSize.Value, Double) / CurZoom * zx
        Dim rt As Double = CType(NumericUpDownBrushSize.Value, Double) / CurZoom / 2 * zy
        Dim st As Double = CType(NumericUpDownBrushSize.Value, Double) / CurZoom * zy
        Dim rect As Rectangle = New Rectangle(CType(x - r, Integer), CType(y - rt, Integer), CType(s, Integer), CType(st, Integer))
        Dim mDC As Long = imXS.GetImageDC
        Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
        g.FillEllipse(brush, rect)
        g.Dispose()
        imXS.ReleaseImageDC(CType(mDC, Integer))
        brush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws one count marker, a circle of CountCircleRadius around x, y, with the pen for
    ''' CurClass. Classes 1 to 4 map to pens 0 to 3, as in DrawSpots. The Using blocks dispose each
    ''' Graphics before its context is released.
    ''' </summary>
    Private Sub DrawSpot(x As Object, y As Object)

        If CheckBoxOverlay.Checked Then
            Dim mDC As Long = imX.GetImageDC
            Using g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
                g.DrawEllipse(cPens(CurClass - 1), New Rectangle(CInt(x - My.Settings.CountCircleRadius), CInt(y - My.Settings.CountCircleRadius), 2 * My.Settings.CountCircleRadius, 2 * My.Settings.CountCircleRadius))
            End Using
            imX.ReleaseImageDC(CType(mDC, Integer))
        Else
            Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
            Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}
            For i As Long = 0 To imInfo.Channels - 1
                If cb(i).Checked Then
                    Dim mDC = im(i).GetImageDC
                    Using g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
                        g.DrawEllipse(cPens(CurClass - 1), New Rectangle(CInt(x - My.Settings.CountCircleRadius), CInt(y - My.Settings.CountCircleRadius), 2 * My.Settings.CountCircleRadius, 2 * My.Settings.CountCircleRadius))
                    End Using
                    im(i).ReleaseImageDC(CType(mDC, Integer))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resets the four class labels, then draws a circle at every spot of the current image for
    ''' each class. Stored coordinates are multiplied by CurZoom and shifted by the crop origin; a
    ''' spot at 100, 40 with zoom 2 and crop origin 30, 10 lands at 140, 60. In accumulated view the
    ''' labels are overwritten with accumulated counts, and those spots are added as filled dots.
    ''' </summary>
    Private Sub DrawSpots(ByVal im As AxPolyImageProLib.AxImageBox2)

        If CurTool = "count" Or CheckBoxViewCounts.Checked Then
            Dim label() As Label = {LabelC1, LabelC2, LabelC3, LabelC4}
            Dim pt() As System.Drawing.Point = Nothing
            Dim cnt As Integer

            Dim mDC As Long = im.GetImageDC
            Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
            Dim x As Integer
            Dim y As Integer
            label(0).Text = "0"
            label(1).Text = "0"
            label(2).Text = "0"
            label(3).Text = "0"

            For n As Integer = 1 To 4
                ' GetSpotsXY returns the count and fills pt by reference; pt is read only up to
                ' that count.
                cnt = GetSpotsXY(CurPos, n, pt)
                label(n - 1).Text = CStr(cnt)
                If cnt > 0 Then
                    For i = 0 To cnt - 1
                        x = CInt(pt(i).X * CurZoom)
                        y = CInt(pt(i).Y * CurZoom)
                        If CurCrop.Enabled Then
                            x = CInt(x - (CurCrop.Size.X * CurZoom))
                            y = CInt(y - (CurCrop.Size.Y * CurZoom))
                        End If
                        g.DrawEllipse(cPens(n - 1), New Rectangle(CInt(x - My.Settings.CountCircleRadius), CInt(y - My.Settings.CountCircleRadius), 2 * My.Settings.CountCircleRadius, 2 * My.Settings.CountCircleRadius))
                    Next
                End If
            Next

            If CheckBoxCAccumulated.Checked Then
                Dim cntAcc As Integer
                For n As Integer = 1 To 4
                    cntAcc = GetAccSpotsXY(CurPos, n, pt)
                    label(n - 1).Text = CStr(cntAcc)
                    If cntAcc > 0 Then
                        For i = 0 To cntAcc - 1
                            x = CInt(pt(i).X * CurZoom)
                            y = CInt(pt(i).Y * CurZoom)
                            If CurCrop.Enabled Then
                                x = CInt(x - (CurCrop.Size.X * CurZoom))
                                y = CInt(y - (CurCrop.Size.Y * CurZoom))
                            End If
                            g.FillEllipse(cBrush(n - 1), New Rectangle(CInt(x - My.Settings.CountAccDotRadius), CInt(y - My.Settings.CountAccDotRadius), 2 * My.Settings.CountAccDotRadius, 2 * My.Settings.CountAccDotRadius))
                        Next
                    End If
                Next
            End If

            g.Dispose()
            im.ReleaseImageDC(CType(mDC, Integer))
        End If
    End Sub

    ''' <summary>
    ''' Works like the cyan handler but assigns the Fire table to the channel named by the source
    ''' control's last character.
    ''' </summary>
    Private Sub FireToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FireToolStripMenuItem.Click
        Dim i = CType(Microsoft.VisualBasic.Right(CType(CType(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl.Name, 1), Integer)
        LUT(i) = "Fire"
        ShowChannels()
        Redraw(True, False)
    End Sub

    ''' <summary>
    ''' Stops playback and saves display settings only when an image is loaded. It then keeps
    ''' processing messages with DoEvents until BGWorker1 is no longer busy, and only after that
    ''' closes the external processes.
    ''' </summary>
    Private Sub FormMain_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        TimerPlay.Stop()

        If imInfo.Valid Then
            SettingsDisplaySave()
        End If

        While (BGWorker1.IsBusy)
            Application.DoEvents()
        End While

        CloseMatlab()
        CloseProcesses("3DViewer")
    End Sub

End Class
