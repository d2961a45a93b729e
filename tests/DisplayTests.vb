Imports System.ComponentModel
Imports System.Text

''' <summary>
''' Each kind of image opened through FormMain's open-file and open-folder paths shows its pixels,
''' and a changed range is kept per image. The tests write their own small files.
''' </summary>
Public Class DisplayTests

    ' An 8x8 greyscale JPEG, every pixel 100 (System.Drawing writes colour JPEGs only).
    Private Const Grey100Jpeg As String = "/9j/4AAQSkZJRgABAQAAAQABAAD/2wBDAAEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQEBAQH/wAALCAAIAAgBAREA/8QAFAABAAAAAAAAAAAAAAAAAAAACP/EABQQAQAAAAAAAAAAAAAAAAAAAAD/2gAIAQEAAD8AD7//2Q=="

    ''' <summary>
    ''' Writes an uncompressed little-endian TIFF, one page per array of raw samples: spp 1 is
    ''' grey, 3 is RGB (chunky), bits 8 or 16.
    ''' </summary>
    Friend Shared Sub WriteTiff(file As String, w As Integer, h As Integer, bits As Integer, spp As Integer, ParamArray pages As Byte()())
        ' The layout is an 8-byte header, then for each page its raw samples, its bits-per-sample
        ' values and then its IFD. All offsets are file positions taken while writing.
        Using bw As New BinaryWriter(IO.File.Create(file))
            ' "II" marks little-endian byte order and 42 is the TIFF magic number, as the TIFF
            ' standard requires.
            bw.Write(New Byte() {&H49, &H49, 42, 0})
            ' nextAt is where the offset of the next IFD must go. This zero is a placeholder that
            ' is patched once the page's IFD position is known.
            Dim nextAt = bw.BaseStream.Position
            bw.Write(0UI)
            For Each page In pages
                Dim dataAt = CUInt(bw.BaseStream.Position)
                bw.Write(page)
                ' For RGB, the three BitsPerSample shorts do not fit the 4-byte value field, so
                ' they are written here and the tag points to bitsAt. For grey, the value sits
                ' inline in the tag.
                Dim bitsAt = CUInt(bw.BaseStream.Position)
                For s = 1 To spp
                    bw.Write(CUShort(bits))
                Next
                Dim ifdAt = CUInt(bw.BaseStream.Position)
                ' The writer jumps back to patch the previous link (the header's, or the last
                ' IFD's), then returns to write the IFD.
                bw.BaseStream.Position = nextAt
                bw.Write(ifdAt)
                bw.BaseStream.Position = ifdAt
                ' Tag, type (3 short, 4 long), count, value or offset.
                Dim entries = {{256UI, 4UI, 1UI, CUInt(w)}, {257UI, 4UI, 1UI, CUInt(h)},
                               {258UI, 3UI, CUInt(spp), If(spp = 1, CUInt(bits), bitsAt)}, {259UI, 3UI, 1UI, 1UI},
                               {262UI, 3UI, 1UI, If(spp = 1, 1UI, 2UI)}, {273UI, 4UI, 1UI, dataAt},
                               {277UI, 3UI, 1UI, CUInt(spp)}, {278UI, 4UI, 1UI, CUInt(h)},
                               {279UI, 4UI, 1UI, CUInt(page.Length)}, {284UI, 3UI, 1UI, 1UI}}
                bw.Write(CUShort(entries.GetLength(0)))
                For i = 0 To entries.GetLength(0) - 1
                    bw.Write(CUShort(entries(i, 0)))
                    bw.Write(CUShort(entries(i, 1)))
                    bw.Write(entries(i, 2))
                    ' A single short goes in the first two bytes of the 4-byte field, padded with
                    ' zero. Longs, and the three-short BitsPerSample entry with its offset, take
                    ' all four bytes.
                    If entries(i, 1) = 3 And entries(i, 2) = 1 Then
                        bw.Write(CUShort(entries(i, 3)))
                        bw.Write(0US)
                    Else
                        bw.Write(entries(i, 3))
                    End If
                Next
                ' The trailing next-IFD offset stays zero unless another page follows and patches
                ' it, which ends the chain after the last page.
                nextAt = bw.BaseStream.Position
                bw.Write(0UI)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' BlockCopy copies the machine's byte order, which matches the little-endian header on
    ''' little-endian machines.
    ''' </summary>
    Private Shared Function Bytes16(v As UShort()) As Byte()
        Dim b(v.Length * 2 - 1) As Byte
        Buffer.BlockCopy(v, 0, b, 0, b.Length)
        Return b
    End Function

    ''' <summary>
    ''' Each value is first + i * stepSize, and CByte throws outside 0 to 255. For example, Ramp(8,
    ''' 3, 30) gives 3, 33, ..., 213, and Ramp(8, 100, -10) gives 100 down to 30.
    ''' </summary>
    Private Shared Function Ramp(n As Integer, first As Integer, stepSize As Integer) As Byte()
        Return Enumerable.Range(0, n).Select(Function(i) CByte(first + i * stepSize)).ToArray()
    End Function

    ' What the open button does once the dialog returns the file.
    Private Shared Function OpenFile(file As String) As FormMain
        Dim f = Ui.OpenMain()
        ' FileName is set and the FileOk handler is called by name, standing in for the dialog's
        ' return.
        f.OpenFileDialog1.FileName = file
        Ui.CallMember(f, "OpenFileDialog1_FileOk", f.OpenFileDialog1, New CancelEventArgs())
        Wait(f)
        Return f
    End Function

    ' The loaded plane holds the file's values and the shown plane (after levels over the full
    ' range) the same within rounding; channel 1's viewer shows an image.
    Private Shared Sub AssertShown(f As FormMain, expected As Integer(), loaded As Array, shown As Array, Optional scale As Double = 1, Optional tolerance As Integer = 0)
        Assert.True(imInfo.Valid)
        Assert.Equal(expected.Length, loaded.Length)
        For i = 0 To expected.Length - 1
            Assert.InRange(CInt(loaded(i)), expected(i) - tolerance, expected(i) + tolerance)
            ' The shown value may differ from expected * scale by the tolerance plus 2 to allow
            ' for rounding in the levels mapping.
            Assert.InRange(CInt(shown(i)), CInt(expected(i) * scale) - tolerance - 2, CInt(expected(i) * scale) + tolerance + 2)
        Next
        Assert.True(f.imCh1.ImageIsValid)
        Assert.True(f.imCh1.Visible)
    End Sub

    <Fact>
    Public Sub GreyTiff8Shows()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   WriteTiff(d & "/grey8.tif", 4, 2, 8, 1, Ramp(8, 3, 30))
                   Dim f = OpenFolder(d)
                   Assert.Equal(1L, imInfo.Channels)
                   ' imSChannel1 holds the values as loaded; imChannel1 holds them after levels.
                   AssertShown(f, Ramp(8, 3, 30).Select(Function(b) CInt(b)).ToArray(), imSChannel1, imChannel1)
                   Assert.False(f.CheckBoxChannel2.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub GreyTiff16Shows()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   ' The values are 1000, 8000, ..., 50000, all within UShort.
                   Dim v = Enumerable.Range(0, 8).Select(Function(i) CUShort(1000 + i * 7000)).ToArray()
                   WriteTiff(d & "/grey16.tif", 4, 2, 16, 1, Bytes16(v))
                   Dim f = OpenFolder(d)
                   Assert.Equal(16L, imInfo.Channel(1).Resolution)
                   ' A 16-bit image sets the bar's scale to 0 to 65535.
                   Assert.Equal(65535, f.RangeBar1.TotalMaximum)
                   AssertShown(f, v.Select(Function(x) CInt(x)).ToArray(), imS16Channel1, im16Channel1)
               End Sub)
    End Sub

    <Fact>
    Public Sub RgbTiffShowsThreeChannels()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   ' The pixels are chunky, three bytes each in R, G, B order. Red falls from 200
                   ' to 193 and blue rises from 10 to 17.
                   Dim rgb(4 * 2 * 3 - 1) As Byte
                   For i = 0 To 7
                       rgb(3 * i) = CByte(200 - i)
                       rgb(3 * i + 1) = CByte(100 + i)
                       rgb(3 * i + 2) = CByte(10 + i)
                   Next
                   WriteTiff(d & "/rgb.tif", 4, 2, 8, 3, rgb)
                   Dim f = OpenFolder(d)
                   Assert.Equal(3L, imInfo.Channels)
                   Assert.Equal({"Red", "Green", "Blue"}, {LUT(1), LUT(2), LUT(3)})
                   Assert.True(f.CheckBoxChannel3.Visible And f.CheckBoxChannel3.Checked)
                   AssertShown(f, Enumerable.Range(0, 8).Select(Function(i) 200 - i).ToArray(), imSChannel1, imChannel1)
                   AssertShown(f, Enumerable.Range(0, 8).Select(Function(i) 10 + i).ToArray(), imSChannel3, imChannel3)
                   Assert.True(f.imCh3.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub ChannelRowsFollowTheSelectedImage()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   WriteTiff(d & "/a.tif", 4, 2, 8, 1, Ramp(8, 3, 30))
                   ' b.tif holds 0, 10, ..., 230 as chunky RGB, so its channel 3 is bytes 2, 5, 8,
                   ' ..., that is 20, 50, ..., 230, as checked below.
                   WriteTiff(d & "/b.tif", 4, 2, 8, 3, Ramp(24, 0, 10))
                   Dim f = OpenFolder(d)
                   ' A row that is hidden is unchecked, so no load works on a missing channel.
                   Assert.False(f.CheckBoxChannel2.Visible Or f.CheckBoxChannel2.Checked)
                   SelectImage(f, "b")
                   ' Rows that come into view come checked and show their channel.
                   Assert.True(f.CheckBoxChannel3.Visible And f.CheckBoxChannel3.Checked)
                   AssertShown(f, {20, 50, 80, 110, 140, 170, 200, 230}, imSChannel3, imChannel3)
                   Assert.True(f.imCh3.Visible)
                   SelectImage(f, "a")
                   AssertShown(f, Ramp(8, 3, 30).Select(Function(b) CInt(b)).ToArray(), imSChannel1, imChannel1)
                   Assert.False(f.imCh2.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub ZStackShowsSlicesAndProjections()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   ' The three pages hold 10 to 17, 100 down to 30, and 50 to 85.
                   WriteTiff(d & "/stack.tif", 4, 2, 8, 1, Ramp(8, 10, 1), Ramp(8, 100, -10), Ramp(8, 50, 5))
                   Dim f = OpenFolder(d)
                   ' The middle slice shows first.
                   Assert.Equal(2, f.TrackBarZ.Maximum)
                   Assert.Equal(Ramp(8, 100, -10), imSChannel1)
                   f.TrackBarZ.Value = 2
                   Ui.CallMember(f, "TrackBarZ_Scroll", f.TrackBarZ, EventArgs.Empty)
                   Wait(f)
                   Assert.Equal(Ramp(8, 50, 5), imSChannel1)
                   f.RadioButtonProjMax.Checked = True
                   Wait(f)
                   f.CheckBoxProjectionZ.Checked = True
                   Wait(f)
                   ' Each pixel keeps its largest value over the slices. For example, pixel 0 is
                   ' max(10, 100, 50) = 100 and pixel 7 is max(17, 30, 85) = 85.
                   Dim expected = Enumerable.Range(0, 8).Select(Function(i) Math.Max(Math.Max(10 + i, 100 - 10 * i), 50 + 5 * i)).ToArray()
                   AssertShown(f, expected, imSChannel1, imChannel1)

                   ' A 16-bit LIF stack of 4x3 pixels, three slices, projected as after a fresh start.
                   Dim slices = {Enumerable.Repeat(1000US, 12).ToArray(), Enumerable.Repeat(1000US, 12).ToArray(), Enumerable.Repeat(1100US, 12).ToArray()}
                   ' All pixels are 1000 in slices 0 and 1 and 1100 in slice 2, except pixels 0
                   ' and 5 of slice 1 and pixel 3 of slice 2.
                   slices(1)(0) = 1060
                   slices(1)(5) = 1010
                   slices(2)(3) = 900
                   ' DimIDs 1, 2 and 3 give 4 pixels 2 bytes apart, 3 rows 8 bytes apart and 3
                   ' slices 24 bytes apart, so Memory Size 72 is 3 x 24.
                   Dim xml = "<LMSDataContainerHeader Version=""2""><Element Name=""stack""><Data/><Memory Size=""0"" MemoryBlockID=""MemBlock_0""/>" &
                       "<Children><Element Name=""Series1""><Data><Image><ImageDescription><Channels>" &
                       "<ChannelDescription Resolution=""16"" Min=""0"" Max=""65535"" LUTName=""Gray"" ChannelTag=""0"" BytesInc=""0""/></Channels><Dimensions>" &
                       "<DimensionDescription DimID=""1"" NumberOfElements=""4"" Length=""4e-6"" Unit=""m"" BytesInc=""2""/>" &
                       "<DimensionDescription DimID=""2"" NumberOfElements=""3"" Length=""3e-6"" Unit=""m"" BytesInc=""8""/>" &
                       "<DimensionDescription DimID=""3"" NumberOfElements=""3"" Length=""3e-6"" Unit=""m"" BytesInc=""24""/>" &
                       "</Dimensions></ImageDescription><TimeStampList/></Image></Data><Memory Size=""72"" MemoryBlockID=""MemBlock_1""/><Children/></Element></Children></Element></LMSDataContainerHeader>"
                   WriteLif(d & "/stack.lif", xml, Tuple.Create("MemBlock_0", New Byte() {}), Tuple.Create("MemBlock_1", slices.SelectMany(AddressOf Bytes16).ToArray()))
                   imTemp16 = Nothing
                   f = OpenFile(d & "/stack.lif")
                   f.RadioButtonProjMax.Checked = True
                   Wait(f)
                   f.CheckBoxProjectionZ.Checked = True
                   Wait(f)
                   ' For example, pixel 0 takes slice 2's 1100, and pixel 3 takes 1000 because 900
                   ' is below the other slices.
                   AssertShown(f, Enumerable.Range(0, 12).Select(Function(i) CInt(slices.Max(Function(s) s(i)))).ToArray(), imS16Channel1, im16Channel1)
                   ' Variance keeps, per inner pixel, the slice whose neighbourhood spreads most.
                   f.RadioButtonProjVar.Checked = True
                   Wait(f)
                   ' Pixels 5 and 6 are the inner pixels of the 4x3 plane. Around pixel 5, only
                   ' slice 1 varies (1060 and 1010). The 900 at pixel 3 touches pixel 6 but not
                   ' pixel 5, so slice 2 wins for pixel 6.
                   Assert.Equal({1010, 1100}, {CInt(imS16Channel1(5)), CInt(imS16Channel1(6))})
               End Sub)
    End Sub

    <Fact>
    Public Sub JpegShowsItsColours()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   Using bmp As New Bitmap(8, 8)
                       Using g = Graphics.FromImage(bmp)
                           ' The whole image is one colour, and JPEG compression may shift it,
                           ' hence the tolerance of 4.
                           g.Clear(Color.FromArgb(200, 100, 50))
                       End Using
                       bmp.Save(d & "/colour.jpg", Imaging.ImageFormat.Jpeg)
                   End Using
                   Dim f = OpenFolder(d)
                   Assert.Equal(CurTypeTag.JPEG, CurType)
                   Assert.Equal(3L, imInfo.Channels)
                   AssertShown(f, Enumerable.Repeat(200, 64).ToArray(), imSChannel1, imChannel1, tolerance:=4)
                   AssertShown(f, Enumerable.Repeat(50, 64).ToArray(), imSChannel3, imChannel3, tolerance:=4)
               End Sub)
    End Sub

    <Fact>
    Public Sub IcsShowsItsDataAndStepsInTime()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   ' Four time points half an hour apart.
                   Dim header = {"layout" & vbTab & "order" & vbTab & "bits" & vbTab & "x" & vbTab & "y" & vbTab & "z" & vbTab & "t",
                                 "layout" & vbTab & "sizes" & vbTab & "16" & vbTab & "4" & vbTab & "2" & vbTab & "1" & vbTab & "4",
                                 "parameter" & vbTab & "scale" & vbTab & "1" & vbTab & "1" & vbTab & "1" & vbTab & "1" & vbTab & "1800",
                                 "sensor" & vbTab & "s_params" & vbTab & "Channels" & vbTab & "1",
                                 "sensor" & vbTab & "s_params" & vbTab & "LambdaEm" & vbTab & "520" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "0"}
                   ' The first line holds a tab and a line feed, the field and line separators
                   ' that the ICS header format declares before its records.
                   IO.File.WriteAllText(d & "/cells.ics", vbTab & vbLf & String.Join(vbLf, header) & vbLf)
                   ' The values are 100 + 3000 i + 500 t. The largest, t = 3 and i = 7, is 22600,
                   ' within the 0 to 32767 range.
                   Dim v = Function(t As Integer) Enumerable.Range(0, 8).Select(Function(i) CUShort(100 + i * 3000 + t * 500)).ToArray()
                   ' The IDS file holds the four frames back to back as 16-bit samples.
                   IO.File.WriteAllBytes(d & "/cells.ids", Enumerable.Range(0, 4).SelectMany(Function(t) Bytes16(v(t))).ToArray())
                   WriteTiff(d & "/still.tif", 4, 2, 8, 1, Ramp(8, 3, 30))
                   Dim f = OpenFolder(d)
                   Assert.Equal(CurTypeTag.ICS, CurType)
                   Assert.Equal("Green", LUT(1))
                   ' 16-bit ICS data spans 0 to 32767, so the shown values are doubled.
                   AssertShown(f, v(0).Select(Function(x) CInt(x)).ToArray(), imS16Channel1, im16Channel1, 65535 / 32767)
                   Assert.True(f.TrackBarTime.Visible)
                   Assert.Equal(3, f.TrackBarTime.Maximum)
                   ' ProcessCmdKey is called with Keys.Right as a key press would call it.
                   Ui.CallMember(f, "ProcessCmdKey", New Message(), Keys.Right)
                   Wait(f)
                   AssertShown(f, v(1).Select(Function(x) CInt(x)).ToArray(), imS16Channel1, im16Channel1, 65535 / 32767)
                   ' A time scale of 1800 seconds puts frame 1 at 0.50 hours.
                   Assert.Equal({"Nr: 001", "0.50"}, {f.ToolStripStatusLabelNumber.Text, CStr(f.LabelInfo.Tag)})
                   ' A single image selected after the series has no time bar.
                   SelectImage(f, "still")
                   Assert.False(f.TrackBarTime.Visible)
               End Sub)
    End Sub

    ' A LIF file: UTF-16 XML header, then one memory block a folder or image.
    Private Shared Sub WriteLif(file As String, xml As String, ParamArray blocks As Tuple(Of String, Byte())())
        Using bw As New BinaryWriter(IO.File.Create(file))
            bw.Write(112)
            bw.Write(0)
            bw.Write(CByte(42))
            ' The length written is the XML's character count; the UTF-16 bytes that follow are
            ' twice as many.
            bw.Write(xml.Length)
            bw.Write(Encoding.Unicode.GetBytes(xml))
            For Each b In blocks
                bw.Write(112)
                bw.Write(0)
                bw.Write(CByte(42))
                ' Each block writes its data length as an 8-byte Long, then its ID's length in
                ' characters and the ID as UTF-16, then the data.
                bw.Write(CLng(b.Item2.Length))
                bw.Write(CByte(42))
                bw.Write(b.Item1.Length)
                bw.Write(Encoding.Unicode.GetBytes(b.Item1))
                bw.Write(b.Item2)
            Next
        End Using
    End Sub

    ' Channel value at time t, channel c (0 based), pixel i.
    Private Shared Function LifValue(t As Integer, c As Integer, i As Integer) As Integer
        ' For example, t = 1, c = 0, i = 3 gives 143. The largest, t = 2, c = 1, i = 7, gives 177,
        ' so every value fits a byte.
        Return 10 + 100 * c + 30 * t + i
    End Function

    <Fact>
    Public Sub LifShowsChannelsAndMovesInTime()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   ' Two 8-bit channels of 4x2 pixels, three time stamps an hour apart; the reader
                   ' keeps one time point less than the file lists.
                   Dim stamps = String.Join(" ", {0, 0, 1, 1, 2, 2}.Select(Function(h) Hex(132223104000000000L + h * 36000000000L)))
                   Dim image = "<Data><Image><ImageDescription><Channels>" &
                       "<ChannelDescription Resolution=""8"" Min=""0"" Max=""255"" LUTName=""Red"" ChannelTag=""0"" BytesInc=""0""/>" &
                       "<ChannelDescription Resolution=""8"" Min=""0"" Max=""255"" LUTName=""Green"" ChannelTag=""0"" BytesInc=""8""/>" &
                       "</Channels><Dimensions>" &
                       "<DimensionDescription DimID=""1"" NumberOfElements=""4"" Length=""4e-6"" Unit=""m"" BytesInc=""1""/>" &
                       "<DimensionDescription DimID=""2"" NumberOfElements=""2"" Length=""2e-6"" Unit=""m"" BytesInc=""4""/>" &
                       "<DimensionDescription DimID=""4"" NumberOfElements=""3"" Length=""7200"" Unit=""s"" BytesInc=""16""/>" &
                       "</Dimensions></ImageDescription><TimeStampList>" & stamps & "</TimeStampList></Image></Data>" &
                       "<Memory Size=""48"" MemoryBlockID=""MemBlock_1""/>"
                   Dim xml = "<LMSDataContainerHeader Version=""2""><Element Name=""exp""><Data/><Memory Size=""0"" MemoryBlockID=""MemBlock_0""/>" &
                       "<Children><Element Name=""Series1"">" & image & "<Children/></Element></Children></Element></LMSDataContainerHeader>"
                   ' Time is the outer loop, then channel, then pixel, which matches BytesInc 16
                   ' per time point and 8 per channel. Three time points make the 48 bytes of
                   ' Memory Size.
                   Dim data = (From t In {0, 1, 2} From c In {0, 1} From i In Enumerable.Range(0, 8) Select CByte(LifValue(t, c, i))).ToArray()
                   WriteLif(d & "/exp.lif", xml, Tuple.Create("MemBlock_0", New Byte() {}), Tuple.Create("MemBlock_1", data))

                   Dim f = OpenFile(d & "/exp.lif")
                   Assert.Equal(CurTypeTag.LIF, CurType)
                   Assert.Equal(1, f.TrackBarTime.Maximum)
                   ' At t = 0, channel 2 reads 110 to 117.
                   AssertShown(f, Enumerable.Range(0, 8).Select(Function(i) LifValue(0, 1, i)).ToArray(), imSChannel2, imChannel2)

                   ' The Right key steps a frame; the status bar and LabelInfo follow, and a click
                   ' on LabelInfo puts its hours on the clipboard.
                   Ui.CallMember(f, "ProcessCmdKey", New Message(), Keys.Right)
                   Wait(f)
                   ' At t = 1, channel 1 reads 40 to 47.
                   AssertShown(f, Enumerable.Range(0, 8).Select(Function(i) LifValue(1, 0, i)).ToArray(), imSChannel1, imChannel1)
                   Assert.Equal("Nr: 001", f.ToolStripStatusLabelNumber.Text)
                   Assert.Equal(1, f.TrackBarTime.Value)
                   Assert.Equal("1.00", CStr(f.LabelInfo.Tag))
                   Clipboard.Clear()
                   Ui.CallMember(f, "LabelInfo_Click", f.LabelInfo, EventArgs.Empty)
                   Assert.Equal("1.00", Clipboard.GetText())

                   ' The same file with its extension in upper case opens too (a refusal's message
                   ' box is answered).
                   IO.File.Copy(d & "/exp.lif", d & "/EXP2.LIF")
                   Dim g = Ui.OpenMain()
                   ' AnswerDialogs runs until Stop, so a message box raised inside the handler
                   ' cannot block the test.
                   Dim answer = ExportTests.AnswerDialogs(g)
                   g.OpenFileDialog1.FileName = d & "/EXP2.LIF"
                   Ui.CallMember(g, "OpenFileDialog1_FileOk", g.OpenFileDialog1, New CancelEventArgs())
                   answer.Stop()
                   Wait(g)
                   Assert.Equal(CurTypeTag.LIF, CurType)
                   AssertShown(g, Enumerable.Range(0, 8).Select(Function(i) LifValue(0, 1, i)).ToArray(), imSChannel2, imChannel2)
               End Sub)
    End Sub

    <Fact>
    Public Sub XlefShowsItsLofData()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   Directory.CreateDirectory(d & "/metadata")
                   ' %2F is a URL-encoded slash, so the reference is metadata/Series1.xlif.
                   IO.File.WriteAllText(d & "/project.xlef", "<LMSDataContainerHeader><Element Name=""project""><Children>" &
                       "<Reference File=""metadata%2FSeries1.xlif""/></Children></Element></LMSDataContainerHeader>")
                   IO.File.WriteAllText(d & "/metadata/Series1.xlif", "<LMSDataContainerHeader><Element Name=""Series1""><Data><Image><ImageDescription><Channels>" &
                       "<ChannelDescription Resolution=""16"" Min=""0"" Max=""65535"" LUTName=""Gray"" BytesInc=""0""/></Channels><Dimensions>" &
                       "<DimensionDescription DimID=""1"" NumberOfElements=""4"" Length=""4e-6"" Unit=""m"" BytesInc=""2""/>" &
                       "<DimensionDescription DimID=""2"" NumberOfElements=""2"" Length=""2e-6"" Unit=""m"" BytesInc=""8""/>" &
                       "</Dimensions></ImageDescription></Image></Data><Memory Size=""16""/></Element></LMSDataContainerHeader>")
                   ' The values are 500, 8500, ..., 56500.
                   Dim v = Enumerable.Range(0, 8).Select(Function(i) CUShort(500 + i * 8000)).ToArray()
                   ' The LOF data starts after a 62-byte header.
                   IO.File.WriteAllBytes(d & "/Series1.lof", New Byte(61) {}.Concat(Bytes16(v)).ToArray())

                   Dim f = OpenFile(d & "/project.xlef")
                   Assert.Equal(CurTypeTag.XLEF, CurType)
                   AssertShown(f, v.Select(Function(x) CInt(x)).ToArray(), imS16Channel1, im16Channel1)
               End Sub)
    End Sub

    ' A CI experiment folder (log, images, reduced) holding frames of the grey JPEG, half an hour apart.
    Friend Shared Function WriteCiFolder(frames As Integer) As String
        Dim d = Ui.NewFolder()
        Directory.CreateDirectory(d & "/log")
        Directory.CreateDirectory(d & "/images")
        Directory.CreateDirectory(d & "/reduced/ImageA")
        Dim log = Enumerable.Repeat("", 13).ToArray()
        log(5) = "Time interval: 30 min 0 sec"
        log(10) = "Objective:"
        log(12) = "10x"
        IO.File.WriteAllLines(d & "/log/ImageA_P.log", log)
        For n = 1 To frames
            ' The frames are named ImageA_P_0001.jpg upward and hold the same JPEG each time.
            IO.File.WriteAllBytes(d & "/reduced/ImageA/ImageA_P_" & Format(n, "0000") & ".jpg", Convert.FromBase64String(Grey100Jpeg))
        Next
        Return d
    End Function

    <Fact>
    Public Sub CiExperimentFolderShows()
        Ui.Run(Sub()
                   Dim d = WriteCiFolder(2)

                   Dim f = OpenFolder(d)
                   Assert.Equal(CurTypeTag.CI, CurType)
                   Assert.Equal(1, f.TrackBarTime.Maximum)
                   AssertShown(f, Enumerable.Repeat(100, 64).ToArray(), imSChannel1, imChannel1)
                   ' An interval of 30 min 0 sec puts frame 1 at 0.5 hours, compared to six
                   ' decimals.
                   Assert.Equal(0.5, imInfo.RelativeTimeStampHours(1), 6)
               End Sub)
    End Sub

    <Fact>
    Public Sub LasXExportFolderShows()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   Directory.CreateDirectory(d & "/MetaData")
                   IO.File.WriteAllBytes(d & "/MetaData/LeicaLogo.jpg", Convert.FromBase64String(Grey100Jpeg))
                   Directory.CreateDirectory(d & "/Pos1/metadata")
                   IO.File.WriteAllText(d & "/Pos1/metadata/Pos1.xml", "<Data><Image><ImageDescription><Channels>" &
                       "<ChannelDescription Min=""0"" LUTName=""Green"" BytesInc=""0""/>" &
                       "<ChannelDescription Min=""0"" LUTName=""Red"" BytesInc=""8""/></Channels><Dimensions>" &
                       "<DimensionDescription DimID=""1"" NumberOfElements=""4"" Length=""4e-6"" Unit=""m"" BytesInc=""1""/>" &
                       "<DimensionDescription DimID=""2"" NumberOfElements=""2"" Length=""2e-6"" Unit=""m"" BytesInc=""4""/>" &
                       "</Dimensions></ImageDescription></Image></Data>")
                   WriteTiff(d & "/Pos1/Pos1_t00_ch00.tif", 4, 2, 8, 1, Ramp(8, 1, 1))
                   ' The file names _ch00 and _ch01 give channels 1 and 2. Channel 2 holds 50, 70,
                   ' ..., 190.
                   WriteTiff(d & "/Pos1/Pos1_t00_ch01.tif", 4, 2, 8, 1, Ramp(8, 50, 20))

                   Dim f = OpenFolder(d)
                   Assert.Equal(CurTypeTag.LAS_X_Export, CurType)
                   Assert.Equal(2L, imInfo.Channels)
                   AssertShown(f, Ramp(8, 50, 20).Select(Function(b) CInt(b)).ToArray(), imSChannel2, imChannel2)
                   Assert.True(f.imCh2.Visible)
               End Sub)
    End Sub

    <Fact>
    Public Sub ChangedRangeIsBackWhenTheImageIsSelectedAgain()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   WriteTiff(d & "/a.tif", 4, 2, 8, 1, Ramp(8, 20, 30))
                   WriteTiff(d & "/b.tif", 4, 2, 8, 1, Ramp(8, 5, 1))
                   Dim f = OpenFolder(d)
                   ' Setting RangeMaximum in code raises no RangeChanging, because only a handle
                   ' drag raises that event.
                   f.RangeBar1.RangeMaximum = 110
                   SelectImage(f, "b")
                   ' b shows with its own full range, not a's 110.
                   Assert.Equal(255, f.RangeBar1.RangeMaximum)
                   SelectImage(f, "a")
                   Assert.Equal(110, f.RangeBar1.RangeMaximum)
                   ' The kept range is what the image is shown with: 110 and above is white.
                   Assert.Equal(255, CInt(imChannel1(4)))
                   ' Pixel 1 is 50, and Int(50 / 110 * 255) = Int(115.9) = 115.
                   Assert.Equal(CInt(Int(50 / 110 * 255)), CInt(imChannel1(1)))
                   ' The range button narrows the bar to the values seen and back, as a double click does.
                   f.ButtonRange1.PerformClick()
                   ' a's largest value is 20 + 7 * 30 = 230, so the scale narrows to 0 to 230 and
                   ' the button's image changes from 2 to 3.
                   Assert.Equal({0, 230, 3}, {f.RangeBar1.TotalMinimum, f.RangeBar1.TotalMaximum, f.ButtonRange1.ImageIndex})
                   f.ButtonRange1.PerformClick()
                   Assert.Equal({0, 255, 2}, {f.RangeBar1.TotalMinimum, f.RangeBar1.TotalMaximum, f.ButtonRange1.ImageIndex})
               End Sub)
    End Sub

End Class
