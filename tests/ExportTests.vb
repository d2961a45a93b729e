Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports PolyImageProLib

''' <summary>
''' The three exports of the image context menu: what each writes opens again in the
''' program with the same size, channels, frames and values.
''' </summary>
Public Class ExportTests

    ' A TIFF of one page through the image library: Byte() or UShort(), grey or blue-green-red.
    Private Shared Sub WriteTiff(file As String, data As Object, w As Integer, h As Integer, gray As Boolean)
        ' The save result is asserted, so a failed write stops the test here rather than later,
        ' when the folder is opened without the file.
        Dim im As ImageBox2 = New ImageBox2Class
        im.LoadImage16(data, w, h, gray)
        Assert.True(im.Save(file, FormatType.TIFF, False))
    End Sub

    ' What the folder button does once the dialog returns the folder, in a new main window or
    ' in f.
    Private Shared Function OpenFolder(folder As String, Optional f As FormMain = Nothing) As FormMain
        ' With no window given, a new main window is opened on the folder. Otherwise the shared
        ' CurFolder is set first and the form's own GetCurFolder is then invoked by name, followed
        ' by a wait for the form to settle.
        If f Is Nothing Then Return Ui.OpenFolder(folder)
        CurFolder = folder
        Ui.CallMember(f, "GetCurFolder")
        Wait(f)
        Return f
    End Function

    ' Loads frame t, slice z of the selected image into imSChannel / imS16Channel.
    Private Shared Sub LoadPlane(f As FormMain, t As Integer, z As Integer)
        ' CurPos and CurZ are private instance fields reached by reflection; if either is renamed,
        ' GetField returns Nothing and SetValue throws. Both must be set before LoadImages runs,
        ' since that call is what reads the plane into the shared channel arrays.
        f.GetType().GetField("CurPos", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, t)
        f.GetType().GetField("CurZ", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, z)
        Ui.CallMember(f, "LoadImages", False)
    End Sub

    <Fact>
    Public Sub ExportImageToTiffWritesEachShownChannelAsAPage()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder(), o = Ui.NewFolder()
                   ' 6 x 4 pixels of three bytes each, 72 bytes of (i * 37) Mod 256; for example,
                   ' i = 7 gives 259 Mod 256 = 3.
                   Dim rgb = Enumerable.Range(0, 6 * 4 * 3).Select(Function(i) CByte((i * 37) Mod 256)).ToArray()
                   WriteTiff(d & "/colour.tif", rgb, 6, 4, False)
                   Dim f = OpenFolder(d)
                   Assert.Equal(3L, imInfo.Channels)
                   Assert.False(f.CheckBoxOverlay.Checked)
                   ' The channel boxes are captured before export, as Byte arrays of three
                   ' interleaved bytes per pixel, as the indexing below reads them.
                   Dim shown = {f.imCh1, f.imCh2, f.imCh3}.Select(Function(b) CType(b.GetImage16, Byte())).ToArray()

                   f.SaveFileDialog1.FileName = o & "/shown.tif"
                   ' The FileOk handler is called directly with a fresh CancelEventArgs, so no
                   ' dialog is shown; the file name set just above is what it reads.
                   Ui.CallMember(f, "SaveFileDialog1_FileOk", f.SaveFileDialog1, New CancelEventArgs())

                   ' The red, green and blue channel boxes are the file's three pages, each an
                   ' RGB picture of the box's size.
                   OpenFolder(o, f)
                   Assert.Equal(3L, imInfo.Channels)
                   ' The three pages come back as three z slices of one image.
                   Assert.Equal(3, numZ)
                   Assert.Equal(6L, imInfo.Dimension(1).NumberOfElements)
                   Assert.Equal(4L, imInfo.Dimension(2).NumberOfElements)
                   For z As Integer = 0 To 2
                       LoadPlane(f, 0, z)
                       For i As Integer = 0 To 23
                           ' Each box is read as blue, green, red per pixel, so channel 1 takes
                           ' byte 3 * i + 2; for the last pixel, i = 23, that is byte 71 of 72.
                           Assert.Equal(shown(z)(3 * i + 2), imSChannel1(i))
                           Assert.Equal(shown(z)(3 * i + 1), imSChannel2(i))
                           Assert.Equal(shown(z)(3 * i), imSChannel3(i))
                       Next
                   Next
               End Sub)
    End Sub

    ' Presses the OK or Yes button of every dialog that opens over the main window.
    Friend Shared Function AnswerDialogs(main As FormMain) As Timer
        ' The timer polls every 100 ms and keeps clicking until the caller stops it, so it is
        ' returned for that purpose.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The open forms are copied with ToArray before any click, so a
                               ' form closed by a click does not change the collection being
                               ' walked. The main window is skipped so its own buttons are never
                               ' pressed.
                               For Each frm In Application.OpenForms.Cast(Of Form)().Where(Function(x) x IsNot main).ToArray()
                                   ' The "&" mnemonic marker is stripped so that "&OK" and "&Yes"
                                   ' match too. Only the first matching button of each form is
                                   ' clicked, and forms with neither button are left open.
                                   Dim b = Buttons(frm).FirstOrDefault(Function(x) {"OK", "Yes"}.Contains(x.Text.Replace("&", "")))
                                   If b IsNot Nothing Then b.PerformClick()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Private Shared Function Buttons(c As Control) As IEnumerable(Of Button)
        ' Yields the direct Button children, then recurses into every child control, so nested
        ' buttons are found without duplicates. The sequence is lazy, so FirstOrDefault stops the
        ' walk at the first match.
        Return c.Controls.OfType(Of Button)().Concat(c.Controls.Cast(Of Control)().SelectMany(Function(x) Buttons(x)))
    End Function

    <Fact>
    Public Sub ExportAllImagesWritesEveryImageAtItsDataSize()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder(), o = Ui.NewFolder()
                   ' Wider than any channel box, so the window shows it fitted.
                   WriteTiff(d & "/a.tif", Enumerable.Range(0, 1200 * 40).Select(Function(i) CByte(i Mod 200)).ToArray(), 1200, 40, True)
                   ' 4 x 3 UShort values of i * 5000; the largest, at i = 11, is 55000, which
                   ' still fits in 16 bits.
                   WriteTiff(d & "/b.tif", Enumerable.Range(0, 12).Select(Function(i) CUShort(i * 5000)).ToArray(), 4, 3, True)
                   Dim f = OpenFolder(d)
                   Assert.True(f.imCh1.ImageWidth < 1200)

                   f.FolderBrowserDialogExportAll.SelectedPath = o
                   ' The answering timer runs from before the click until just after it, covering
                   ' any dialog the export opens while the click is in progress.
                   Dim answer = AnswerDialogs(f)
                   f.mnuExportAllImagesToTiff.PerformClick()
                   answer.Stop()
                   Wait(f)
                   ' Once the export is done the last image, 4 pixels wide, is shown at its own
                   ' size again, not at an export size.
                   Ui.CallMember(f, "Redraw", False, True)
                   Wait(f)
                   Assert.Equal(4, f.imCh1.ImageWidth)

                   ' Each image gives one ch1 file and one overlay file; the expected names are
                   ' listed already sorted.
                   Assert.Equal({"a_t0000_ch1.tif", "a_t0000_overlay.tif", "b_t0000_ch1.tif", "b_t0000_overlay.tif"},
                                Directory.GetFiles(o).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x).ToArray())
                   OpenFolder(o, f)
                   Assert.Equal(4, f.TreeView1.Nodes(0).Nodes.Count)
                   SelectImage(f, "a_t0000_ch1")
                   ' The grey source comes back as a three-channel picture at its full 1200-pixel
                   ' data width, not the fitted width shown in the box.
                   Assert.Equal(3L, imInfo.Channels)
                   Assert.Equal(1200L, imInfo.Dimension(1).NumberOfElements)
                   ' A copy is kept, so the comparison does not depend on whether the next
                   ' selection reuses the shared array.
                   Dim grey = CType(imSChannel1.Clone(), Byte())
                   ' The overlay of the one grey channel, as grey values, is that channel's picture.
                   SelectImage(f, "a_t0000_overlay")
                   Assert.Equal(1L, imInfo.Channels)
                   Assert.Equal(grey, imSChannel1)
                   SelectImage(f, "b_t0000_overlay")
                   ' The 16-bit source keeps 16-bit resolution in its overlay file.
                   Assert.Equal(16L, imInfo.Channel(1).Resolution)
                   Assert.Equal(4L, imInfo.Dimension(1).NumberOfElements)
               End Sub)
    End Sub

    <Fact>
    Public Sub ExportToTiffInOverlayModeWritesEachChannelAsItsBoxWouldShowIt()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder(), o = Ui.NewFolder()
                   ' 5 x 3 pixels, 45 bytes of (i * 53) Mod 256.
                   Dim rgb = Enumerable.Range(0, 5 * 3 * 3).Select(Function(i) CByte((i * 53) Mod 256)).ToArray()
                   WriteTiff(d & "/colour.tif", rgb, 5, 3, False)
                   Dim f = OpenFolder(d)
                   ' The boxes are captured before overlay mode is switched on, since they are
                   ' empty afterwards.
                   Dim boxes = {f.imCh1, f.imCh2, f.imCh3}.Select(Function(b) CType(b.GetImage16, Byte())).ToArray()
                   ' In overlay mode the channel boxes are empty.
                   f.CheckBoxOverlay.Checked = True
                   Wait(f)
                   Assert.False(f.imCh1.ImageIsValid)

                   ' The private CurExport field is set to "TIFF" and ExportToTIFF is called
                   ' directly, bypassing the menu and its dialog.
                   f.GetType().GetField("CurExport", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(f, "TIFF")
                   Ui.CallMember(f, "ExportToTIFF", o, False)
                   ' Unlike the export of all images, this export writes one file per channel and
                   ' no overlay file.
                   Assert.Equal({"colour_t0000_ch1.tif", "colour_t0000_ch2.tif", "colour_t0000_ch3.tif"},
                                Directory.GetFiles(o).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x).ToArray())
                   OpenFolder(o, f)
                   For c As Integer = 0 To 2
                       SelectImage(f, "colour_t0000_ch" & (c + 1))
                       ' File c holds box c as an RGB picture; channel 1 takes each pixel's third
                       ' byte, so for i = 14 that is byte 44.
                       Assert.Equal(Enumerable.Range(0, 15).Select(Function(i) boxes(c)(3 * i + 2)).ToArray(), imSChannel1)
                       Assert.Equal(Enumerable.Range(0, 15).Select(Function(i) boxes(c)(3 * i + 1)).ToArray(), imSChannel2)
                       Assert.Equal(Enumerable.Range(0, 15).Select(Function(i) boxes(c)(3 * i)).ToArray(), imSChannel3)
                   Next
               End Sub)
    End Sub

    ' Channel value at frame t, channel c (0 based), pixel i.
    Private Shared Function LifValue(t As Integer, c As Integer, i As Integer) As UShort
        ' The value is distinct for every frame, channel and pixel used here; the largest, at t =
        ' 3, c = 1, i = 5, is 1000 + 20000 + 9000 + 35 = 30035.
        Return CUShort(1000 + 20000 * c + 3000 * t + 7 * i)
    End Function

    <Fact>
    Public Sub ExportImageToLifOpensAgainWithTheSameFrames()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   ' Two 16-bit channels of 3x2 pixels; the file lists four time points, of which
                   ' the program shows three, half an hour apart.
                   Dim stamps = String.Join(" ", {0, 0, 1, 1, 2, 2, 3, 3}.Select(Function(k) Hex(132223104000000000L + k * 18000000000L)))
                   ' Per the BytesInc values, a pixel is 2 bytes, a row 6, channel 2 starts at 12
                   ' and a frame is 24, so four frames fill the 96 bytes given as the memory size.
                   Dim xml = "<LMSDataContainerHeader Version=""2""><Element Name=""exp""><Data/><Memory Size=""0"" MemoryBlockID=""MemBlock_0""/>" &
                       "<Children><Element Name=""Series1""><Data><Image><ImageDescription><Channels>" &
                       "<ChannelDescription Resolution=""16"" Min=""0"" Max=""65535"" LUTName=""Green"" ChannelTag=""0"" BytesInc=""0""/>" &
                       "<ChannelDescription Resolution=""16"" Min=""0"" Max=""65535"" LUTName=""Magenta"" ChannelTag=""0"" BytesInc=""12""/>" &
                       "</Channels><Dimensions>" &
                       "<DimensionDescription DimID=""1"" NumberOfElements=""3"" Length=""3e-6"" Unit=""m"" BytesInc=""2""/>" &
                       "<DimensionDescription DimID=""2"" NumberOfElements=""2"" Length=""2e-6"" Unit=""m"" BytesInc=""6""/>" &
                       "<DimensionDescription DimID=""4"" NumberOfElements=""4"" Length=""5400"" Unit=""s"" BytesInc=""24""/>" &
                       "</Dimensions></ImageDescription><TimeStampList>" & stamps & "</TimeStampList></Image></Data>" &
                       "<Memory Size=""96"" MemoryBlockID=""MemBlock_1""/><Children/></Element></Children></Element></LMSDataContainerHeader>"
                   ' The order is t outer, then c, then i, matching that layout: element t * 12 +
                   ' c * 6 + i. For example, t = 1, c = 1, i = 0 is element 18, byte 36.
                   Dim data = (From t In {0, 1, 2, 3} From c In {0, 1} From i In Enumerable.Range(0, 6) Select LifValue(t, c, i)).ToArray()
                   ' Two bytes per UShort: 48 values make 96 bytes.
                   Dim raw(data.Length * 2 - 1) As Byte
                   Buffer.BlockCopy(data, 0, raw, 0, raw.Length)
                   Using bw As New BinaryWriter(File.Create(d & "/exp.lif"))
                       ' An Integer literal writes four bytes and CByte writes one. The length
                       ' written is the character count, while the text follows as UTF-16, two
                       ' bytes per character.
                       bw.Write(112) : bw.Write(0) : bw.Write(CByte(42)) : bw.Write(xml.Length) : bw.Write(Encoding.Unicode.GetBytes(xml))
                       For Each b In {Tuple.Create("MemBlock_0", New Byte() {}), Tuple.Create("MemBlock_1", raw)}
                           ' Each memory block carries its data length as an 8-byte Long and its
                           ' name in UTF-16 before the data. MemBlock_0 is empty, matching the
                           ' outer element's Memory Size of 0.
                           bw.Write(112) : bw.Write(0) : bw.Write(CByte(42)) : bw.Write(CLng(b.Item2.Length)) : bw.Write(CByte(42))
                           bw.Write(b.Item1.Length) : bw.Write(Encoding.Unicode.GetBytes(b.Item1)) : bw.Write(b.Item2)
                       Next
                   End Using

                   Dim f = Ui.OpenMain()
                   f.OpenFileDialog1.FileName = d & "/exp.lif"
                   Ui.CallMember(f, "OpenFileDialog1_FileOk", f.OpenFileDialog1, New CancelEventArgs())
                   Wait(f)
                   ' A maximum of 2 means three frames are shown out of the four listed.
                   Assert.Equal(2, f.TrackBarTime.Maximum)
                   f.SaveFileDialog2.FileName = d & "/copy.lif"
                   ' The FileOk handler writes the LIF copy directly, with no dialog shown.
                   Ui.CallMember(f, "SaveFileDialog2_FileOk", f.SaveFileDialog2, New CancelEventArgs())

                   f.OpenFileDialog1.FileName = d & "/copy.lif"
                   Ui.CallMember(f, "OpenFileDialog1_FileOk", f.OpenFileDialog1, New CancelEventArgs())
                   Wait(f)
                   Assert.True(imInfo.Valid)
                   Assert.Equal("Series1", imInfo.Name)
                   Assert.Equal(2L, imInfo.Channels)
                   Assert.Equal({"Green", "Magenta"}, {LUT(1), LUT(2)})
                   Assert.Equal({3L, 2L}, {imInfo.Dimension(1).NumberOfElements, imInfo.Dimension(2).NumberOfElements})
                   Assert.Equal(2, f.TrackBarTime.Maximum)
                   ' One hour is checked to six decimal places.
                   Assert.Equal(1.0, imInfo.RelativeTimeStampHours(2), 6)
                   For t As Integer = 0 To 2
                       ' Frames 0 to 2 of the copy must hold exactly the first three frames
                       ' written, pixel by pixel.
                       LoadPlane(f, t, 0)
                       For i As Integer = 0 To 5
                           Assert.Equal(LifValue(t, 0, i), imS16Channel1(i))
                           Assert.Equal(LifValue(t, 1, i), imS16Channel2(i))
                       Next
                   Next
               End Sub)
    End Sub
End Class
