''' <summary>Rules of the image filters, ranges, crop, ICS header and LIF tree.</summary>
Public Class RuleTests

    ' The median of the window at (x, y) given by offsets, worked out plainly.
    Private Shared Function PlainMedian(im() As Byte, w As Integer, x As Integer, y As Integer, offsets As Point()) As Byte
        ' Each offset is added to (x, y) and the pixel is taken from the row-major array at x +
        ' y*w. The window's values are then sorted.
        Dim v = offsets.Select(Function(o) im(x + o.X + (y + o.Y) * w)).OrderBy(Function(b) b).ToArray()
        ' Every window used has an odd count (5, 9 or 21), so the middle index gives the exact
        ' median. For 5 values that is index 2.
        Return v(v.Length \ 2)
    End Function

    <Fact>
    Public Sub MedianFilterGivesTheMedianOfEachWindow()
        ' The fixed seed 7 gives the same random 9 x 8 image on every run.
        Dim w = 9, h = 8, rnd As New Random(7)
        Dim src(w * h - 1) As Byte
        rnd.NextBytes(src)
        Dim cross = {New Point(0, -1), New Point(-1, 0), New Point(0, 0), New Point(1, 0), New Point(0, 1)}
        ' The square window is the full 3 x 3 block of 9 offsets.
        Dim square = (From dy In {-1, 0, 1} From dx In {-1, 0, 1} Select New Point(dx, dy)).ToArray()
        ' A 5 x 5 block without its 4 corners leaves 25 - 4 = 21 offsets.
        Dim round = (From dy In {-2, -1, 0, 1, 2} From dx In {-2, -1, 0, 1, 2}
                     Where Not (Math.Abs(dx) = 2 And Math.Abs(dy) = 2) Select New Point(dx, dy)).ToArray()
        Assert.Equal(21, round.Length)
        ' Each tuple holds the size passed to the filters, the window that size stands for, and
        ' the border width the window does not fit: 1 for the cross and square, 2 for the round
        ' window.
        For Each c In {(1, cross, 1), (2, square, 1), (3, round, 2)}
            Dim im = CType(src.Clone(), Byte())
            ' Scaling by 100 keeps the order of the values, so the 16-bit median is the 8-bit
            ' median times 100. The largest value, 255 * 100 = 25500, fits in a UShort.
            Dim im16 = src.Select(Function(b) CUShort(b) * 100US).ToArray()
            opMedian8(im, w, h, c.Item1)
            opMedian16(im16, w, h, c.Item1)
            For y = 0 To h - 1
                For x = 0 To w - 1
                    ' The border the window does not fit keeps its input.
                    Dim inside = x >= c.Item3 And x <= w - 1 - c.Item3 And y >= c.Item3 And y <= h - 1 - c.Item3
                    ' On the border the expected value is the unfiltered pixel. Inside, it is the
                    ' plainly worked-out median of the untouched source.
                    Dim m = If(inside, PlainMedian(src, w, x, y, c.Item2), src(x + y * w))
                    Assert.Equal(m, im(x + y * w))
                    Assert.Equal(m * 100, CInt(im16(x + y * w)))
                Next
            Next
        Next
    End Sub

    <Fact>
    Public Sub BlurKeepsAFlatImage()
        ' Blurring a flat image averages equal values, so every pixel must stay at its value. In
        ' 16 bits that value is 60000, near the top of the range.
        Dim im = Enumerable.Repeat(CByte(240), 36).ToArray()
        Dim im16 = Enumerable.Repeat(CUShort(60000), 36).ToArray()
        opBlur8(im, 6, 6, 2)
        opBlur16(im16, 6, 6, 2)
        Assert.All(im, Sub(v) Assert.Equal(240, CInt(v)))
        Assert.All(im16, Sub(v) Assert.Equal(60000, CInt(v)))
    End Sub

    <Fact>
    Public Sub MinMaxFindsTheLowestAndHighestValues()
        Dim cmin, cmax As UShort
        ' CalcMinMax is given the module-level channel arrays, which are set here by the test.
        imSChannel1 = {50, 90, 70, 60}
        CalcMinMax(imSChannel1, cmin, cmax)
        Assert.Equal({50, 90}, {CInt(cmin), CInt(cmax)})
        imS16Channel1 = {500, 900, 700, 600}
        CalcMinMax(imS16Channel1, cmin, cmax)
        Assert.Equal({500, 900}, {CInt(cmin), CInt(cmax)})
    End Sub

    <Fact>
    Public Sub CropToTheLastRowPacksOnlyTheCropRows()
        Dim crop As CropStructure
        ' The crop starts at x 1, y 2 and is 2 wide and 2 high, on a 4 x 4 image whose values
        ' equal their indices. Its pixels are 2*4+1 = 9, 10, 13 and 14.
        crop.Size = New Rectangle(1, 2, 2, 2)
        Dim im = Enumerable.Range(0, 16).Select(Function(i) CByte(i)).ToArray()
        Dim im16 = Enumerable.Range(0, 16).Select(Function(i) CUShort(i)).ToArray()
        opCrop8(im, crop, 4, 4)
        opCrop16(im16, crop, 4, 4)
        ' Only the first 4 elements are compared; the packed crop has to sit at the start of the
        ' array.
        Assert.Equal(New Byte() {9, 10, 13, 14}, im.Take(4).ToArray())
        Assert.Equal(New UShort() {9, 10, 13, 14}, im16.Take(4).ToArray())
    End Sub

    <Fact>
    Public Sub IcsHeaderKeepsStoredAndSignificantBitsApart()
        Dim f = Path.Combine(Ui.NewFolder(), "a.ics")
        ' The header begins with the two separator characters, a tab and a line feed, followed by
        ' one tab-separated key line per row. The sizes line puts 16 under bits and 4 and 3 under
        ' x and y, while significant_bits is a line of its own.
        File.WriteAllText(f, vbTab & vbLf & "ics_version" & vbTab & "1.0" & vbLf &
                          "layout" & vbTab & "order" & vbTab & "bits" & vbTab & "x" & vbTab & "y" & vbLf &
                          "layout" & vbTab & "sizes" & vbTab & "16" & vbTab & "4" & vbTab & "3" & vbLf &
                          "layout" & vbTab & "significant_bits" & vbTab & "12" & vbLf)
        Dim info As New ModuleICS.ICSInfoType
        ReadICS(info, f)
        ' Bits comes from the sizes line and SignificantBits from its own line, so 16 and 12 stay
        ' apart.
        Assert.Equal(16L, info.Bits)
        Assert.Equal(12L, info.SignificantBits)
        Assert.Equal(4L, info.Xs)
    End Sub

    ' A LIF file (version 2) holding the given XML tree and one empty memory block for the
    ' header and for every folder and image under it, as TreeAddLIF reads it.
    Private Shared Sub WriteLif(file As String, xml As String, blocks As Integer)
        Using bw As New BinaryWriter(IO.File.Create(file))
            ' The XML is written as UTF-16, so its byte length is twice its character count.
            Dim xmlBytes = Text.Encoding.Unicode.GetBytes(xml)
            ' The length field counts what follows it: the 1-byte marker, the 4-byte character
            ' count and the XML bytes, that is xmlBytes.Length + 5.
            bw.Write(112) : bw.Write(xmlBytes.Length + 5) : bw.Write(CByte(42))
            ' The XML length is written in characters, not bytes.
            bw.Write(xml.Length) : bw.Write(xmlBytes)
            For b = 1 To blocks
                Dim id = Text.Encoding.Unicode.GetBytes("MemBlock_" & b)
                ' Every block header holds a zero Integer and a zero Long with marker bytes around
                ' them. This gives each block zero bytes of data.
                bw.Write(112) : bw.Write(0) : bw.Write(CByte(42)) : bw.Write(0L) : bw.Write(CByte(42))
                ' The block id length is written in characters, as half its UTF-16 byte count. The
                ' blocks are named MemBlock_1 to MemBlock_n.
                bw.Write(id.Length \ 2) : bw.Write(id)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub LifCollectionsKeepTheirOwnChildren()
        Dim el = Function(name As String, inner As String) "<Element Name=""" & name & """><Children>" & inner & "</Children></Element>"
        ' The configuration and graph entries are left out at every level.
        Dim xml = "<LMSDataContainerHeader Version=""2"">" & el("root", el("Coll",
                  el("SubA", el("X", el("X1", "")) & el("Y", el("Y1", ""))) & el("IOManagerConfiguation", "") &
                  el("SubB", el("EnvironmentalGraph-1", "") & el("B1", "")))) & "</LMSDataContainerHeader>"
        Dim f = Path.Combine(Ui.NewFolder(), "nested.lif")
        ' The 9 blocks match the 9 elements that are kept: root, Coll, SubA, X, X1, Y, Y1, SubB
        ' and B1. The configuration and graph entries are not counted.
        WriteLif(f, xml, 9)
        Ui.Run(Sub()
                   Dim form = Ui.OpenMain()
                   Dim node As New TreeNode("nested")
                   Ui.CallMember(form, "TreeAddLIF", f, node)
                   ' The first node under the file node is Coll; root gets no node of its own.
                   Dim coll = node.Nodes(0)
                   ' IOManagerConfiguation sits between SubA and SubB, and it does not appear.
                   Assert.Equal({"SubA", "SubB"}, coll.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
                   Assert.Equal({"X", "Y"}, coll.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
                   Assert.Equal("Y1", coll.Nodes(0).Nodes(1).Nodes(0).Text)
                   ' EnvironmentalGraph-1 is left out, so B1 is SubB's only child.
                   Assert.Equal({"B1"}, coll.Nodes(1).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
                   ' The node's Name joins a number and the LIF file path with "|", and for B1 the
                   ' number is 2.
                   Assert.Equal("2|" & f, coll.Nodes(1).Nodes(0).Name)
                   form.Close()
               End Sub)
    End Sub

    <Fact>
    Public Sub EachGammaButtonResetsItsOwnChannel()
        Ui.Run(Sub()
                   Dim form = Ui.OpenMain()
                   Dim bars = {form.TrackBarGammaCh4, form.TrackBarGammaCh5, form.TrackBarGammaCh6}
                   ' All three bars are moved off 100 first, so a reset of the wrong bar would
                   ' show.
                   For Each b In bars : b.Value = 150 : Next
                   form.ButtonGamma5.PerformClick()
                   ' Only channel 5's bar returns to 100, while channels 4 and 6 stay at 150.
                   Assert.Equal({150, 100, 150}, bars.Select(Function(b) b.Value).ToArray())
                   form.ButtonGamma6.PerformClick()
                   form.ButtonGamma4.PerformClick()
                   Assert.Equal({100, 100, 100}, bars.Select(Function(b) b.Value).ToArray())
                   form.Close()
               End Sub)
    End Sub

    ' A folder holding one ICS header and its data (channels after each other, slices within a
    ' channel), opened as the folder button opens it.
    Private Shared Function OpenIcs(bits As Integer, w As Integer, h As Integer, z As Integer, channels As Integer, data As Byte()) As FormMain
        Dim d = Ui.NewFolder()
        ' The header starts with a tab and a line feed. The layout gives bits, x, y, z and t, with
        ' t fixed at 1, and the channel count goes in the sensor parameters.
        File.WriteAllText(d & "/s.ics", vbTab & vbLf & String.Join(vbLf, {
            String.Join(vbTab, {"layout", "order", "bits", "x", "y", "z", "t"}),
            String.Join(vbTab, {"layout", "sizes", bits, w, h, z, 1}),
            String.Join(vbTab, {"sensor", "s_params", "Channels", channels})}) & vbLf)
        ' The raw data sits next to the header in s.ids.
        File.WriteAllBytes(d & "/s.ids", data)
        Return Ui.OpenFolder(d)
    End Function

    <Fact>
    Public Sub FiveChannelImageShowsChannelFiveInItsOwnPane()
        Ui.Run(Sub()
                   ' The data holds 5 channels of 2 x 2 8-bit pixels, each one filled with 10
                   ' times its number. Channel 4 is all 40 and channel 5 is all 50.
                   Dim data = Enumerable.Range(1, 5).SelectMany(Function(c) Enumerable.Repeat(CByte(10 * c), 4)).ToArray()
                   Dim f = OpenIcs(8, 2, 2, 1, 5, data)
                   Assert.Equal(5L, imInfo.Channels)
                   Assert.Equal({40, 40, 40, 40}, imSChannel4.Select(Function(b) CInt(b)).ToArray())
                   Assert.Equal({50, 50, 50, 50}, imSChannel5.Select(Function(b) CInt(b)).ToArray())
                   Assert.True(f.imCh5.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub IcsMaxProjectionOfFloatDataTakesEverySlice()
        Ui.Run(Sub()
                   Dim slices = {New Single() {900, 10}, New Single() {100, 20}, New Single() {50, 700}}
                   ' Three 32-bit float slices of a 2 x 1 image are written, each value as 4 bytes
                   ' from BitConverter.
                   Dim f = OpenIcs(32, 2, 1, 3, 1, slices.SelectMany(Function(s) s.SelectMany(Function(v) BitConverter.GetBytes(v))).ToArray())
                   f.RadioButtonProjMax.Checked = True
                   Ui.Wait(f)
                   f.CheckBoxProjectionZ.Checked = True
                   Ui.Wait(f)
                   Dim factor = My.Settings.FloatPixelValueFactor
                   ' The per-pixel maximum is 900 (out of 900, 100 and 50) and 700 (out of 10, 20
                   ' and 700). It is scaled by FloatPixelValueFactor and truncated to an integer.
                   Assert.Equal({CInt(900 * factor), CInt(700 * factor)}, imS16Channel1.Select(Function(v) CInt(v)).ToArray())
               End Sub)
    End Sub

    <Fact>
    Public Sub VarianceProjectionPicksTheSliceWithTheWidestNeighbourhood()
        ' Slice 0 is flat but for the upper-right neighbour of pixel (1, 1); slices 1 and 2 only
        ' lift that pixel a little. The widest spread is slice 0's, so (1, 1) shows its 100.
        Dim d = Ui.NewFolder()
        ' Each page is 5 x 3 = 15 bytes. Pixel (1, 1) is index 1 + 1*5 = 6, and index 2 is (2, 0),
        ' its upper-right neighbour.
        Dim s0 = Enumerable.Repeat(CByte(100), 15).ToArray(), s1 = CType(s0.Clone(), Byte()), s2 = CType(s0.Clone(), Byte())
        s0(2) = 200
        s1(6) = 105
        s2(6) = 110
        DisplayTests.WriteTiff(d & "/stack.tif", 5, 3, 8, 1, s0, s1, s2)
        ' In colour, red has those pages; green is flat 50 but for (1, 1), 60 on page 1 and 90 on
        ' page 2, so its widest spread is page 2's; blue is flat.
        Dim rgb = Function(r As Byte(), g As Byte()) Enumerable.Range(0, 15).SelectMany(Function(i) {r(i), g(i), CByte(7)}).ToArray()
        ' The green pages are set up the same way as the red ones, but with 60 and 90 at (1, 1) on
        ' pages 1 and 2.
        Dim g0 = Enumerable.Repeat(CByte(50), 15).ToArray(), g1 = CType(g0.Clone(), Byte()), g2 = CType(g0.Clone(), Byte())
        g1(6) = 60
        g2(6) = 90
        Dim c = Ui.NewFolder()
        ' Each pixel has three interleaved samples: red, green and blue, with blue fixed at 7.
        DisplayTests.WriteTiff(c & "/colour.tif", 5, 3, 8, 3, rgb(s0, g0), rgb(s1, g1), rgb(s2, g2))
        Ui.Run(Sub()
                   For Each folder In {d, c}
                       Dim f = Ui.OpenFolder(folder)
                       f.RadioButtonProjVar.Checked = True
                       Ui.Wait(f)
                       f.CheckBoxProjectionZ.Checked = True
                       Ui.Wait(f)
                       ' In both folders, channel 1 at (1, 1) must show page 0's 100.
                       Assert.Equal(100, CInt(imSChannel1(6)))
                   Next
                   ' These checks run after the colour folder, the last one opened. Green shows
                   ' page 2's 90 and blue keeps 7.
                   Assert.Equal({90, 7}, {CInt(imSChannel2(6)), CInt(imSChannel3(6))})
                   ' The same stack as an ICS file.
                   Dim ics = OpenIcs(8, 5, 3, 3, 1, s0.Concat(s1).Concat(s2).ToArray())
                   ics.RadioButtonProjVar.Checked = True
                   Ui.Wait(ics)
                   ics.CheckBoxProjectionZ.Checked = True
                   Ui.Wait(ics)
                   Assert.Equal(100, CInt(imSChannel1(6)))
               End Sub)
    End Sub

    <Fact>
    Public Sub AccumulatedSpotsAreTheRunningTotal()
        ' CreateAccessDatabase returns True when the new database file was made.
        Assert.True(CreateAccessDatabase(Ui.NewFolder() & "\acc.mdb"))
        For nr = 0 To 2
            ' Three spots go in, numbered 0 to 2, with X values of 0, 10 and 20.
            InsertSpot(nr, 1, 10 * nr, 5)
        Next
        Dim xy() As Point = Nothing
        ' The call returns a count of 2, meaning two of the three spots, those with X 0 and 10.
        ' Sorting before the compare means their order is not checked.
        Assert.Equal(2, GetAccSpotsXY(1, 1, xy))
        Assert.Equal({0, 10}, xy.Select(Function(p) p.X).OrderBy(Function(x) x).ToArray())
        CloseAccessDatabase()
    End Sub

    <Fact>
    Public Sub SettingsOkTurnsAZeroLostTimeIntervalIntoAnHour()
        Ui.Run(Sub()
                   Dim settings As New FormSettings
                   settings.Show()
                   ' The setting is put to zero after the window is shown, so OK sees zero.
                   My.Settings.LostTimeInterval = TimeSpan.Zero
                   settings.ButtonOK.PerformClick()
                   ' Zero becomes 3600 seconds, which is one hour.
                   Assert.Equal(3600.0, My.Settings.LostTimeInterval.TotalSeconds)
               End Sub)
    End Sub
End Class
