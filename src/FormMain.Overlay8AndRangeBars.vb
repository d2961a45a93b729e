' Builds the composite BGR overlay image from up to six display channels, and handles the channel
' range bars, the colour lookup menu items, the brush-size preview and the class buttons.
' opOverlayColor8 reads the shared channel buffers (imChannelN for grey, imBGRN for coloured) and
' the per-channel LUT names, and writes the three-bytes-per-pixel buffer imOverlay. The range-bar,
' menu and double-click handlers change a channel's display limits or LUT and then call Redraw.
' Redraw hands the work to BGWorker1, passing bLoadfromMemory as the worker argument and storing
' bRedrawChart in the shared doRedrawChart flag. Most handlers redraw only when imInfo.Valid is
' set and CurStep is 0.
Imports System.ComponentModel
Imports Zzzz

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Channels are processed in order 1 to 6, and each channel's parallel pass finishes before the
    ''' next one starts. The first checked channel overwrites imOverlay. Each later checked channel
    ''' is blended into what is already there through MixRGB. If no box is checked, imOverlay is
    ''' left unchanged.
    ''' </summary>
    Private Sub opOverlayColor8()
        ' cb is zero-based, so cb(0) is channel 1, while LUT, imChannelN and imBGRN use the
        ' channel number 1 to 6 itself.
        Dim cb As CheckBox() = New CheckBox() {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}


        ' The pixel count comes from imChannel1, so every imChannelN must hold at least that many
        ' bytes, and imOverlay and every imBGRN at least three times as many. The same partitioner
        ' is reused for every channel pass below.
        Dim rangePartitioner As System.Collections.Concurrent.OrderablePartitioner(Of Tuple(Of Integer, Integer)) = System.Collections.Concurrent.Partitioner.Create(0, imChannel1.Length)

        ' Stays True until some checked channel has been written. It decides whether the next
        ' checked channel copies into imOverlay or blends with it.
        Dim bFirstChannel As Boolean
        bFirstChannel = True

        If cb(0).Checked Then
            bFirstChannel = False
            ' Each range writes only its own pixels, so the parallel bodies never touch the same
            ' bytes of imOverlay.
            Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                   ' Partitioner ranges exclude their upper end. A
                                                                   ' range (0, 5) covers pixels 0 to 4, which are bytes
                                                                   ' 0 to 14 of imOverlay.
                                                                   For idx = range.Item1 To range.Item2 - 1
                                                                       ' A channel whose LUT is "Gray" has one byte per
                                                                       ' pixel, repeated into B, G and R. Any other LUT
                                                                       ' name takes the pixel's three bytes from the
                                                                       ' channel's BGR buffer.
                                                                       If LUT(1) = "Gray" Then
                                                                           imOverlay(3 * idx) = imChannel1(idx)
                                                                           imOverlay(3 * idx + 1) = imChannel1(idx)
                                                                           imOverlay(3 * idx + 2) = imChannel1(idx)
                                                                       Else
                                                                           ' Here the bytes are copied in buffer order with no
                                                                           ' reordering. Pixel 2 copies imBGR1 bytes 6, 7 and 8
                                                                           ' into imOverlay bytes 6, 7 and 8.
                                                                           imOverlay(3 * idx) = imBGR1(3 * idx)
                                                                           imOverlay(3 * idx + 1) = imBGR1(3 * idx + 1)
                                                                           imOverlay(3 * idx + 2) = imBGR1(3 * idx + 2)
                                                                       End If
                                                                   Next idx
                                                               End Sub)
        End If

        ' Channel 2 is blended only when channel 1 has already been written. Otherwise it fills
        ' imOverlay the same way channel 1 would.
        If cb(1).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(2) = "Gray" Then
                                                                               imOverlay(3 * idx) = imChannel2(idx)
                                                                               imOverlay(3 * idx + 1) = imChannel2(idx)
                                                                               imOverlay(3 * idx + 2) = imChannel2(idx)
                                                                           Else
                                                                               imOverlay(3 * idx) = imBGR2(3 * idx)
                                                                               imOverlay(3 * idx + 1) = imBGR2(3 * idx + 1)
                                                                               imOverlay(3 * idx + 2) = imBGR2(3 * idx + 2)
                                                                           End If
                                                                       Next idx
                                                                   End Sub)
            Else
                ' Blend pass. Each pixel's current overlay colour is combined with this channel's
                ' colour, and the result is written back over the same three bytes.
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       ' R, G and B are declared inside the range body, so
                                                                       ' each parallel range gets its own outputs and no
                                                                       ' thread overwrites another's.
                                                                       Dim R As Integer, G As Integer, B As Integer
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(2) = "Gray" Then
                                                                               ' The overlay and channel are passed in R, G, B byte
                                                                               ' order (offsets +2, +1, 0), and so are the outputs.
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imChannel2(idx), imChannel2(idx), imChannel2(idx), R, G, B, 255)
                                                                           Else
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imBGR2(3 * idx + 2), imBGR2(3 * idx + 1), imBGR2(3 * idx), R, G, B, 255)
                                                                           End If
                                                                           ' The outputs go back in B, G, R byte order, undoing
                                                                           ' the R, G, B argument order. CByte raises
                                                                           ' OverflowException for any result outside 0 to 255.
                                                                           imOverlay(3 * idx) = CByte(B)
                                                                           imOverlay(3 * idx + 1) = CByte(G)
                                                                           imOverlay(3 * idx + 2) = CByte(R)
                                                                       Next idx
                                                                   End Sub)
            End If
        End If

        ' Channels 3 to 6 repeat the channel 2 pattern with their own LUT entry and buffers. The
        ' first checked one copies, and any later one blends.
        If cb(2).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(3) = "Gray" Then
                                                                               imOverlay(3 * idx) = imChannel3(idx)
                                                                               imOverlay(3 * idx + 1) = imChannel3(idx)
                                                                               imOverlay(3 * idx + 2) = imChannel3(idx)
                                                                           Else
                                                                               imOverlay(3 * idx) = imBGR3(3 * idx)
                                                                               imOverlay(3 * idx + 1) = imBGR3(3 * idx + 1)
                                                                               imOverlay(3 * idx + 2) = imBGR3(3 * idx + 2)
                                                                           End If
                                                                       Next idx
                                                                   End Sub)
            Else
                ' Blend pass for channel 3, identical in form to the channel 2 blend.
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       Dim R As Integer, G As Integer, B As Integer
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(3) = "Gray" Then
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imChannel3(idx), imChannel3(idx), imChannel3(idx), R, G, B, 255)
                                                                           Else
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imBGR3(3 * idx + 2), imBGR3(3 * idx + 1), imBGR3(3 * idx), R, G, B, 255)
                                                                           End If
                                                                           imOverlay(3 * idx) = CByte(B)
                                                                           imOverlay(3 * idx + 1) = CByte(G)
                                                                           imOverlay(3 * idx + 2) = CByte(R)
                                                                       Next idx
                                                                   End Sub)
            End If
        End If

        ' Channel 4 follows the same copy-or-blend choice, driven by the shared bFirstChannel
        ' flag.
        If cb(3).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(4) = "Gray" Then
                                                                               imOverlay(3 * idx) = imChannel4(idx)
                                                                               imOverlay(3 * idx + 1) = imChannel4(idx)
                                                                               imOverlay(3 * idx + 2) = imChannel4(idx)
                                                                           Else
                                                                               imOverlay(3 * idx) = imBGR4(3 * idx)
                                                                               imOverlay(3 * idx + 1) = imBGR4(3 * idx + 1)
                                                                               imOverlay(3 * idx + 2) = imBGR4(3 * idx + 2)
                                                                           End If
                                                                       Next idx
                                                                   End Sub)
            Else
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       Dim R As Integer, G As Integer, B As Integer
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(4) = "Gray" Then
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imChannel4(idx), imChannel4(idx), imChannel4(idx), R, G, B, 255)
                                                                           Else
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imBGR4(3 * idx + 2), imBGR4(3 * idx + 1), imBGR4(3 * idx), R, G, B, 255)
                                                                           End If
                                                                           imOverlay(3 * idx) = CByte(B)
                                                                           imOverlay(3 * idx + 1) = CByte(G)
                                                                           imOverlay(3 * idx + 2) = CByte(R)
                                                                       Next idx
                                                                   End Sub)
            End If
        End If

        ' Channel 5 follows the same copy-or-blend choice as channel 4.
        If cb(4).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(5) = "Gray" Then
                                                                               imOverlay(3 * idx) = imChannel5(idx)
                                                                               imOverlay(3 * idx + 1) = imChannel5(idx)
                                                                               imOverlay(3 * idx + 2) = imChannel5(idx)
                                                                           Else
                                                                               imOverlay(3 * idx) = imBGR5(3 * idx)
                                                                               imOverlay(3 * idx + 1) = imBGR5(3 * idx + 1)
                                                                               imOverlay(3 * idx + 2) = imBGR5(3 * idx + 2)
                                                                           End If
                                                                       Next idx
                                                                   End Sub)
            Else
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       Dim R As Integer, G As Integer, B As Integer
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(5) = "Gray" Then
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imChannel5(idx), imChannel5(idx), imChannel5(idx), R, G, B, 255)
                                                                           Else
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imBGR5(3 * idx + 2), imBGR5(3 * idx + 1), imBGR5(3 * idx), R, G, B, 255)
                                                                           End If
                                                                           imOverlay(3 * idx) = CByte(B)
                                                                           imOverlay(3 * idx + 1) = CByte(G)
                                                                           imOverlay(3 * idx + 2) = CByte(R)
                                                                       Next idx
                                                                   End Sub)
            End If
        End If

        ' Channel 6 is last, so when it is blended its colour is combined with the result of every
        ' earlier checked channel.
        If cb(5).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(6) = "Gray" Then
                                                                               imOverlay(3 * idx) = imChannel6(idx)
                                                                               imOverlay(3 * idx + 1) = imChannel6(idx)
                                                                               imOverlay(3 * idx + 2) = imChannel6(idx)
                                                                           Else
                                                                               imOverlay(3 * idx) = imBGR6(3 * idx)
                                                                               imOverlay(3 * idx + 1) = imBGR6(3 * idx + 1)
                                                                               imOverlay(3 * idx + 2) = imBGR6(3 * idx + 2)
                                                                           End If
                                                                       Next idx
                                                                   End Sub)
            Else
                Threading.Tasks.Parallel.ForEach(rangePartitioner, Sub(ByVal range As Tuple(Of Integer, Integer), ByVal LoopState As ParallelLoopState)
                                                                       Dim R As Integer, G As Integer, B As Integer
                                                                       For idx = range.Item1 To range.Item2 - 1
                                                                           If LUT(6) = "Gray" Then
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imChannel6(idx), imChannel6(idx), imChannel6(idx), R, G, B, 255)
                                                                           Else
                                                                               MixRGB(imOverlay(3 * idx + 2), imOverlay(3 * idx + 1), imOverlay(3 * idx), imBGR6(3 * idx + 2), imBGR6(3 * idx + 1), imBGR6(3 * idx), R, G, B, 255)
                                                                           End If
                                                                           imOverlay(3 * idx) = CByte(B)
                                                                           imOverlay(3 * idx + 1) = CByte(G)
                                                                           imOverlay(3 * idx + 2) = CByte(R)
                                                                       Next idx
                                                                   End Sub)
            End If
        End If
    End Sub


    ''' <summary>
    ''' The channel number is the last character of the name of the control the context menu was
    ''' opened on. A control whose name ends in "3" selects channel 3, so that name must end in a
    ''' single digit. This item restores the LUT recorded for the channel in imInfo.
    ''' </summary>
    Private Sub OriginalToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OriginalToolStripMenuItem.Click
        Dim nIndex As Integer
        nIndex = CType(Strings.Right(CType(CType(sender, ToolStripMenuItem).Owner, System.Windows.Forms.ContextMenuStrip).SourceControl.Name, 1), Integer)
        ' The channel's LUT is changed before ShowChannels and Redraw run, so both see the new
        ' value.
        LUT(nIndex) = imInfo.Channel(nIndex).LUTName

        ShowChannels()

        ' Redraws from memory and skips the chart, because only the colour mapping changed.
        Redraw(True, False)
    End Sub

    ''' <summary>
    ''' Paints a preview of the area brush, sized by NumericUpDownBrushSize and centred in a square
    ''' whose side is the control's Maximum.
    ''' </summary>
    Private Sub PictureBoxBrush_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxBrush.Paint
        Dim b As New SolidBrush(Color.Red)
        ' AreaBrushColor 1 gives green and 2 gives blue. Any other stored value, including 0,
        ' falls back to red.
        Select Case My.Settings.AreaBrushColor
            Case 1
                b.Color = Color.Green
            Case 2
                b.Color = Color.Blue
            Case Else
                b.Color = Color.Red
        End Select
        Dim brushEnd As Int64
        ' The circle is centred on Maximum\2 with a radius of Value\2. For example, Maximum 100
        ' and Value 30 give brushEnd 65 and brushStart 35, so the rectangle is (35, 35, 30, 30).
        ' An odd Value such as 31 also draws 30 across.
        brushEnd = Convert.ToInt64(NumericUpDownBrushSize.Maximum) \ 2 + Convert.ToInt64(NumericUpDownBrushSize.Value) \ 2
        Dim brushStart As Int64
        brushStart = Convert.ToInt64(NumericUpDownBrushSize.Maximum) \ 2 - Convert.ToInt64(NumericUpDownBrushSize.Value) \ 2
        ' The rectangle is a square, so FillEllipse draws a circle rather than an oval.
        Dim rect As New Rectangle(brushStart, brushStart, brushEnd - brushStart, brushEnd - brushStart)
        ' The whole box is cleared first, so shrinking the brush size leaves no trace of the
        ' larger circle.
        e.Graphics.Clear(SystemColors.AppWorkspace)
        e.Graphics.FillEllipse(b, rect)
        ' The brush is disposed here because it was created fresh for this single paint.
        b.Dispose()
    End Sub


    ''' <summary>
    ''' The four class buttons each set CurClass to their own number, 1 to 4. The assignment runs
    ''' whenever CheckedChanged is raised, with no test of the Checked value.
    ''' </summary>
    Private Sub RadioButtonC1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonC1.CheckedChanged
        CurClass = 1
    End Sub

    Private Sub RadioButtonC2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonC2.CheckedChanged
        CurClass = 2
    End Sub

    Private Sub RadioButtonC3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonC3.CheckedChanged
        CurClass = 3
    End Sub

    Private Sub RadioButtonC4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButtonC4.CheckedChanged
        CurClass = 4
    End Sub


    ''' <summary>
    ''' A double-click toggles the range bar between the full-scale view and the channel's data
    ''' range. The shared RangeBarMouseDoubleClick does the work.
    ''' </summary>
    Private Sub RangeBar1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles RangeBar1.MouseDoubleClick
        RangeBarMouseDoubleClick(1)
    End Sub

    ''' <summary>
    ''' Only the upper end of the range moves. Math.Sign makes each event move by the same step
    ''' however large Delta is. With TotalMaximum 4095 the step is 4095 \ 1000 + 1 = 5, and the + 1
    ''' keeps the step at least 1 when TotalMaximum is below 1000.
    ''' </summary>
    Private Sub RangeBar1_MouseWheel(sender As Object, e As MouseEventArgs) Handles RangeBar1.MouseWheel
        RangeBar1.RangeMaximum = RangeBar1.RangeMaximum + Math.Sign(e.Delta) * (RangeBar1.TotalMaximum \ 1000 + 1)
        ' Redraw is skipped while CurStep is non-zero or no valid image is loaded. The range
        ' change itself still stands.
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub
    ''' <summary>
    ''' Redraws while the range is being dragged. Redraw ignores any call made while BGWorker1 is
    ''' still busy, so some intermediate positions are never drawn.
    ''' </summary>
    Private Sub RangeBar1_RangeChanging(sender As Object, e As EventArgs) Handles RangeBar1.RangeChanging
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub


    ''' <summary>
    ''' Range bars 2 to 6 repeat the range bar 1 handlers, each passing or using its own channel
    ''' number.
    ''' </summary>
    Private Sub RangeBar2_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles RangeBar2.MouseDoubleClick
        RangeBarMouseDoubleClick(2)
    End Sub

    ''' <summary>
    ''' Same wheel step rule as range bar 1, here applied to the channel 2 range.
    ''' </summary>
    Private Sub RangeBar2_MouseWheel(sender As Object, e As MouseEventArgs) Handles RangeBar2.MouseWheel
        RangeBar2.RangeMaximum = RangeBar2.RangeMaximum + Math.Sign(e.Delta) * (RangeBar2.TotalMaximum \ 1000 + 1)
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)

    End Sub
    Private Sub RangeBar2_RangeChanging(sender As Object, e As EventArgs) Handles RangeBar2.RangeChanging
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub

    Private Sub RangeBar3_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles RangeBar3.MouseDoubleClick
        RangeBarMouseDoubleClick(3)
    End Sub

    Private Sub Rangebar3_MouseWheel(sender As Object, e As MouseEventArgs) Handles RangeBar3.MouseWheel
        RangeBar3.RangeMaximum = RangeBar3.RangeMaximum + Math.Sign(e.Delta) * (RangeBar3.TotalMaximum \ 1000 + 1)
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub
    Private Sub RangeBar3_RangeChanging(sender As Object, e As EventArgs) Handles RangeBar3.RangeChanging
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub

    Private Sub RangeBar4_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles RangeBar4.MouseDoubleClick
        RangeBarMouseDoubleClick(4)
    End Sub

    Private Sub Rangebar4_MouseWheel(sender As Object, e As MouseEventArgs) Handles RangeBar4.MouseWheel
        RangeBar4.RangeMaximum = RangeBar4.RangeMaximum + Math.Sign(e.Delta) * (RangeBar4.TotalMaximum \ 1000 + 1)
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub
    Private Sub RangeBar4_RangeChanging(sender As Object, e As EventArgs) Handles RangeBar4.RangeChanging
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub

    Private Sub RangeBar5_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles RangeBar5.MouseDoubleClick
        RangeBarMouseDoubleClick(5)
    End Sub

    Private Sub Rangebar5_MouseWheel(sender As Object, e As MouseEventArgs) Handles RangeBar5.MouseWheel
        RangeBar5.RangeMaximum = RangeBar5.RangeMaximum + Math.Sign(e.Delta) * (RangeBar5.TotalMaximum \ 1000 + 1)
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub
    Private Sub RangeBar5_RangeChanging(sender As Object, e As EventArgs) Handles RangeBar5.RangeChanging
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub

    Private Sub RangeBar6_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles RangeBar6.MouseDoubleClick
        RangeBarMouseDoubleClick(6)
    End Sub

    Private Sub Rangebar6_MouseWheel(sender As Object, e As MouseEventArgs) Handles RangeBar6.MouseWheel
        RangeBar6.RangeMaximum = RangeBar6.RangeMaximum + Math.Sign(e.Delta) * (RangeBar6.TotalMaximum \ 1000 + 1)
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub
    Private Sub RangeBar6_RangeChanging(sender As Object, e As EventArgs) Handles RangeBar6.RangeChanging
        If imInfo.Valid And CurStep = 0 Then Redraw(True, False)
    End Sub


    ''' <summary>
    ''' Widens the totals to 0 up to the channel's Max, clamps the current range into the channel's
    ''' global minimum and maximum, and only then narrows the totals to those same limits, so the
    ''' range already lies inside the new totals. With a global range of 100 to 900, Max 4095 and a
    ''' current range of 50 to 1000, the range becomes 100 to 900.
    ''' </summary>
    Private Sub ResetRange(nIndex As Integer)
        ' rb is zero-based, while nIndex is the channel number 1 to 6. That is why rb is read at
        ' nIndex - 1, and imInfo.Channel and the global arrays at nIndex.
        Dim rb As ZzzzRangeBar() = New ZzzzRangeBar() {RangeBar1, RangeBar2, RangeBar3, RangeBar4, RangeBar5, RangeBar6}

        rb(nIndex - 1).TotalMaximum = imInfo.Channel(nIndex).Max
        rb(nIndex - 1).TotalMinimum = 0
        If rb(nIndex - 1).RangeMaximum > imChanGlobalMax(nIndex) Then
            rb(nIndex - 1).RangeMaximum = imChanGlobalMax(nIndex)
        End If
        If rb(nIndex - 1).RangeMinimum < imChanGlobalMin(nIndex) Then
            rb(nIndex - 1).RangeMinimum = imChanGlobalMin(nIndex)
        End If
        rb(nIndex - 1).TotalMaximum = imChanGlobalMax(nIndex)
        rb(nIndex - 1).TotalMinimum = imChanGlobalMin(nIndex)
        ' 100 divisions is the same setting the double-click gives to the data-range view.
        rb(nIndex - 1).DivisionNum = 100
    End Sub

    ''' <summary>
    ''' Toggles one channel's range bar between the full scale and the channel's data range. The
    ''' button's ImageIndex records the current view: 2 means full scale and 3 means data range.
    ''' Nothing changes if the channel's box is unchecked.
    ''' </summary>
    Private Sub RangeBarMouseDoubleClick(nIndex As Integer)
        ' Playback is stopped and any running background job is waited out, so the range bar is
        ' not changed in the middle of a redraw.
        TimerPlay.Stop()
        ' DoEvents keeps the message loop running while waiting, which lets the worker's
        ' completion event run on this thread. Other queued UI events of the form can also run
        ' during this wait.
        While BGWorker1.IsBusy
            Application.DoEvents()
        End While

        Dim rb As ZzzzRangeBar() = New ZzzzRangeBar() {RangeBar1, RangeBar2, RangeBar3, RangeBar4, RangeBar5, RangeBar6}
        Dim bt As Button() = New Button() {ButtonRange1, ButtonRange2, ButtonRange3, ButtonRange4, ButtonRange5, ButtonRange6}
        Dim cb As CheckBox() = New CheckBox() {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}

        If cb(nIndex - 1).Checked Then
            ' Switching from full scale to the data range: the range is clamped first, then the
            ' totals are narrowed, matching ResetRange.
            If bt(nIndex - 1).ImageIndex = 2 Then
                If rb(nIndex - 1).RangeMaximum > imChanGlobalMax(nIndex) Then
                    rb(nIndex - 1).RangeMaximum = imChanGlobalMax(nIndex)
                End If
                If rb(nIndex - 1).RangeMinimum < imChanGlobalMin(nIndex) Then
                    rb(nIndex - 1).RangeMinimum = imChanGlobalMin(nIndex)
                End If
                rb(nIndex - 1).TotalMaximum = imChanGlobalMax(nIndex)
                rb(nIndex - 1).TotalMinimum = imChanGlobalMin(nIndex)
                rb(nIndex - 1).DivisionNum = 100
                bt(nIndex - 1).ImageIndex = 3
            Else
                ' Switching back to full scale: the totals return to 0 up to the channel's Max
                ' with 10 divisions. The current range is kept as it is.
                rb(nIndex - 1).TotalMaximum = imInfo.Channel(nIndex).Max
                rb(nIndex - 1).TotalMinimum = 0
                rb(nIndex - 1).DivisionNum = 10
                bt(nIndex - 1).ImageIndex = 2
            End If
            ' This redraw is inside the Checked test, so an unchecked channel triggers no redraw
            ' at all.
            Redraw(True, False)
        End If

    End Sub


    ''' <summary>
    ''' The channel is found the same way as for the Original item. This item then sets the
    ''' channel's LUT name to "RedHot".
    ''' </summary>
    Private Sub RedHotToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RedHotToolStripMenuItem.Click
        Dim nIndex As Integer
        nIndex = CType(Strings.Right(CType(CType(sender, ToolStripMenuItem).Owner, System.Windows.Forms.ContextMenuStrip).SourceControl.Name, 1), Integer)
        LUT(nIndex) = "RedHot"

        ShowChannels()

        Redraw(True, False)
    End Sub

    ''' <summary>
    ''' A request made while BGWorker1 is busy is dropped, not queued. doRedrawChart is assigned
    ''' before that test, so even a dropped call changes the flag.
    ''' </summary>
    Private Sub Redraw(Optional bLoadfromMemory As Boolean = False, Optional bRedrawChart As Boolean = True)
        ' Without a valid image, nothing is changed and no work starts.
        If Not imInfo.Valid Then Exit Sub

        doRedrawChart = bRedrawChart

        ' The progress box is shown only for a Z projection over a stack with more than one Z
        ' slice.
        PictureBoxProgress.Visible = CheckBoxProjectionZ.Checked And bStack And numZ > 1

        ' bLoadfromMemory reaches the worker as its DoWork argument.
        If Not BGWorker1.IsBusy Then BGWorker1.RunWorkerAsync(bLoadfromMemory)
    End Sub

    ''' <summary>
    ''' Same channel lookup as the other LUT menu items. This item sets the channel's LUT name to
    ''' "Red".
    ''' </summary>
    Private Sub RedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RedToolStripMenuItem.Click
        Dim nIndex As Integer
        nIndex = CType(Strings.Right(CType(CType(sender, ToolStripMenuItem).Owner, System.Windows.Forms.ContextMenuStrip).SourceControl.Name, 1), Integer)
        LUT(nIndex) = "Red"

        ShowChannels()

        Redraw(True, False)
    End Sub

    ''' <summary>
    ''' FileOk fires once the user confirms a file name, before the dialog closes. The export runs
    ''' here with the chosen path, and e.Cancel is left unset so the dialog closes afterwards.
    ''' </summary>
    Private Sub SaveFileDialog2_FileOk(sender As Object, e As CancelEventArgs) Handles SaveFileDialog2.FileOk
        ExportToLIF(SaveFileDialog2.FileName, True, False)
    End Sub


End Class
