Imports AxPolyImageProLib

''' <summary>
''' The count and area tools and the crop, used with the mouse on a two-frame time series through
''' FormMain's own handlers. The box's mouse events carry pixels of the shown image.
''' </summary>
Public Class ToolTests

    ''' <summary>
    ''' Writes an exported series of two 64x48 8-bit frames a minute apart (the reader keeps one time
    ''' point less than the metadata lists) and opens its folder as the folder button does once the
    ''' dialog returns it.
    ''' </summary>
    Private Shared Function OpenSeries() As FormMain
        Dim d = Ui.NewFolder()
        Directory.CreateDirectory(d & "/MetaData")
        IO.File.WriteAllText(d & "/MetaData/LeicaLogo.jpg", "")
        Directory.CreateDirectory(d & "/Pos1/metadata")
        Dim stamps = String.Join(" ", {0, 1, 2}.Select(Function(m) Hex(132223104000000000L + m * 600000000L)))
        IO.File.WriteAllText(d & "/Pos1/metadata/Pos1.xml", "<Data><Image><ImageDescription><Channels>" &
            "<ChannelDescription Min=""0"" LUTName=""Gray"" BytesInc=""0""/></Channels><Dimensions>" &
            "<DimensionDescription DimID=""1"" NumberOfElements=""64"" Length=""64e-6"" Unit=""m"" BytesInc=""1""/>" &
            "<DimensionDescription DimID=""2"" NumberOfElements=""48"" Length=""48e-6"" Unit=""m"" BytesInc=""64""/>" &
            "<DimensionDescription DimID=""4"" NumberOfElements=""3"" Length=""120"" Unit=""s"" BytesInc=""3072""/>" &
            "</Dimensions></ImageDescription><TimeStampList>" & stamps & "</TimeStampList></Image></Data>")
        Dim frame As New PolyImageProLib.ImageBox2Class
        frame.NewImage(64, 48, 8, &H666666)
        frame.Save(d & "/Pos1/Pos1_t0_z00_ch00.tif")
        frame.Save(d & "/Pos1/Pos1_t1_z00_ch00.tif")
        Dim f = Ui.OpenFolder(d)
        Assert.Equal(1, f.TrackBarTime.Maximum)
        Return f
    End Function

    ' Picks a tool as a user does: its tab on TabControl2, then a click on the Tools tab.
    Private Shared Sub UseTool(f As FormMain, tool As String)
        f.TabControl2.SelectedTab = f.TabControl2.TabPages.Cast(Of TabPage)().First(Function(p) p.Text.ToLower = tool)
        f.TabControl1.SelectedTab = f.TabControl1.TabPages.Cast(Of TabPage)().First(Function(p) p.Text = "Tools")
        Ui.CallMember(f, "TabControl1_MouseClick", f.TabControl1, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Wait(f)
    End Sub

    ' A left click on the box: its MouseDownEvent and MouseUpEvent as FormMain handles them.
    Private Shared Sub Click(f As FormMain, box As AxImageBox2, x As Integer, y As Integer)
        Ui.CallMember(f, box.Name & "_MouseDownEvent", box, New _IImageBox2Events_MouseDownEvent(1, 0, x, y))
        Ui.CallMember(f, box.Name & "_MouseUpEvent", box, New _IImageBox2Events_MouseUpEvent(1, 0, x, y))
        Wait(f)
    End Sub

    <Fact>
    Public Sub CountTwoClassesOnTwoFramesAndRemoveOne()
        Ui.Run(Sub()
                   Dim f = OpenSeries()
                   UseTool(f, "count")
                   Click(f, f.imCh1, 10, 10)
                   Click(f, f.imCh1, 40, 30)
                   f.RadioButtonC2.Checked = True
                   Click(f, f.imCh1, 20, 35)
                   Assert.Equal({"2", "1"}, {f.LabelC1.Text, f.LabelC2.Text})
                   Assert.Equal(1, CountSpots(0, 2))

                   f.StepForward.PerformClick()
                   Wait(f)
                   Click(f, f.imCh1, 30, 20)
                   Assert.Equal({"0", "1"}, {f.LabelC1.Text, f.LabelC2.Text})
                   ' The graph has a point per frame for class 2.
                   f.CheckBoxCLiveGraph.Checked = True
                   Ui.CallMember(f, "CheckBoxCLiveGraph_Click", f.CheckBoxCLiveGraph, EventArgs.Empty)
                   Assert.Equal(2, f.ChartCount.Series(1).Points.Count)

                   ' Remove takes the spot of the chosen class near the click, and only that one.
                   f.RadioButtonCRemove.Checked = True
                   Click(f, f.imCh1, 31, 21)
                   Assert.Equal("0", f.LabelC2.Text)
                   Assert.Equal(0, CountSpots(1, 2))
                   Assert.Equal(2, CountSpots(0, 1))
               End Sub)
    End Sub

    <Fact>
    Public Sub AreaPaintedInOverlayIsSavedAndErasingLowersIt()
        Ui.Run(Sub()
                   Dim f = OpenSeries()
                   f.CheckBoxOverlay.Checked = True
                   Wait(f)
                   Dim before = CType(f.imX.GetImage16, Byte())
                   My.Settings.AreaBrushColor = 0
                   My.Settings.AreaBrushTransparency = 50
                   UseTool(f, "area")
                   ' Removing the area of all frames before any is painted finds no file to delete.
                   Dim answer = ExportTests.AnswerDialogs(f)
                   f.ButtonRemoveAreaAll.PerformClick()
                   answer.Stop()
                   Wait(f)
                   f.CheckBoxALiveGraph.Checked = True
                   f.NumericUpDownBrushSize.Value = 10
                   ' A stroke: press, two moves; TimerMouseUp ends it once the button is up.
                   Ui.CallMember(f, "imX_MouseDownEvent", f.imX, New _IImageBox2Events_MouseDownEvent(1, 0, 10, 10))
                   Ui.CallMember(f, "imX_MouseMoveEvent", f.imX, New _IImageBox2Events_MouseMoveEvent(1, 0, 20, 10))
                   Ui.CallMember(f, "imX_MouseMoveEvent", f.imX, New _IImageBox2Events_MouseMoveEvent(1, 0, 30, 10))
                   Ui.Pump(200)
                   Wait(f)
                   Assert.False(CBool(Ui.GetField(f, "mDown")))
                   Dim file = DataStoragePath & "Area_" & imInfo.ParentName & "_" & imInfo.Name & "/area_0000_C1.tif"
                   Assert.True(IO.File.Exists(file))
                   Dim painted = GetAreaArray(3)(0, 0)
                   ' About 10 by 30 pixels of the 64x48 image.
                   Assert.InRange(painted, 200, 400)
                   Assert.Equal(100.0, f.ChartArea.Series(0).Points(0).YValues(0))
                   ' Outside the stroke the picture stays; inside, red is mixed into the grey 102 at
                   ' half transparency (blue, green, red).
                   Dim w = f.imX.ImageWidth
                   Dim shown = CType(f.imX.GetImage16, Byte())
                   Assert.Equal(before.Skip(3 * (40 * w + 50)).Take(3), shown.Skip(3 * (40 * w + 50)).Take(3))
                   Assert.Equal(New Byte() {51, 51, 178}, shown.Skip(3 * (10 * w + 20)).Take(3))
                   ' More of the picture shows at a higher transparency; green mixes in green (128).
                   My.Settings.AreaBrushTransparency = 80
                   My.Settings.AreaBrushColor = 1
                   Ui.CallMember(f, "Redraw", True, False)
                   Wait(f)
                   Assert.Equal(New Byte() {92, 117, 92}, CType(f.imX.GetImage16, Byte()).Skip(3 * (10 * w + 20)).Take(3))

                   f.RadioButtonARemove.Checked = True
                   Click(f, f.imX, 20, 10)
                   Ui.Pump(200)
                   Wait(f)
                   Assert.InRange(GetAreaArray(3)(0, 0), 1, painted - 50)
               End Sub)
    End Sub

    <Fact>
    Public Sub AreaOnA16BitChannelMixesBlueIntoThePicture()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   Dim grey(64 * 48 * 2 - 1) As Byte
                   Buffer.BlockCopy(Enumerable.Repeat(40000US, 64 * 48).ToArray(), 0, grey, 0, grey.Length)
                   DisplayTests.WriteTiff(d & "/grey16.tif", 64, 48, 16, 1, grey)
                   Dim f = Ui.OpenFolder(d)
                   Dim before = CType(f.imCh1.GetImage16, UShort())
                   My.Settings.AreaBrushColor = 2
                   My.Settings.AreaBrushTransparency = 50
                   UseTool(f, "area")
                   Ui.CallMember(f, "imCh1_MouseDownEvent", f.imCh1, New _IImageBox2Events_MouseDownEvent(1, 0, 10, 10))
                   Ui.CallMember(f, "imCh1_MouseMoveEvent", f.imCh1, New _IImageBox2Events_MouseMoveEvent(1, 0, 30, 10))
                   Ui.Pump(200)
                   Wait(f)
                   ' Blue (255) at half transparency: 40000 / 2 + 255 * 128 in blue, 20000 in green and red.
                   Dim shown = CType(f.imCh1.GetImage16, UShort())
                   Assert.Equal(before.Skip(3 * (40 * 64 + 50)).Take(3), shown.Skip(3 * (40 * 64 + 50)).Take(3))
                   Assert.Equal(New UShort() {52640, 20000, 20000}, shown.Skip(3 * (10 * 64 + 20)).Take(3))
               End Sub)
    End Sub

    <Fact>
    Public Sub SpotsInACropAreStoredInFullFramePixels()
        Ui.Run(Sub()
                   Dim f = OpenSeries()
                   ' A dragged selection and a double-click crop the view to it.
                   f.imCh1.SetOpRectangle(16, 8, 48, 40)
                   Ui.CallMember(f, "imCh1_DblClick", f.imCh1, New _IImageBox2Events_DblClickEvent(1, 0, 20, 20))
                   Wait(f)
                   Assert.True(CurCrop.Enabled)
                   Assert.Equal(32, f.imCh1.ImageWidth)
                   UseTool(f, "count")
                   Click(f, f.imCh1, 4, 2)
                   Dim pt() As Point = Nothing
                   Assert.Equal(1, GetSpotsXY(0, 1, pt))
                   Assert.Equal(New Point(20, 10), pt(0))
                   ' With no tool a second double-click undoes the crop.
                   f.TabControl1.SelectedIndex = 0
                   Ui.CallMember(f, "TabControl1_MouseClick", f.TabControl1, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                   Wait(f)
                   Ui.CallMember(f, "imCh1_DblClick", f.imCh1, New _IImageBox2Events_DblClickEvent(1, 0, 20, 20))
                   Wait(f)
                   Assert.False(CurCrop.Enabled)
                   Assert.Equal(64, f.imCh1.ImageWidth)
               End Sub)
    End Sub

    <Fact>
    Public Sub StoredMeasurementsAreDrawnWhenShown()
        Ui.Run(Sub()
                   Dim f = OpenSeries()
                   ' A red line (Win32 colour &HFF) across frame 0, as the measure tool stores it.
                   InsertM(0, CStr(CInt(PolyImageProLib.ObjectModeType.LineMode)), 5, 20, 60, 20, &HFF)
                   f.CheckBoxViewMeasurements.Checked = True
                   Ui.CallMember(f, "Redraw", True, True)
                   Wait(f)
                   Dim shown = CType(f.imCh1.GetImage16(), Byte())
                   Dim i = (20 * 64 + 30) * 3
                   Assert.Equal({0, 0, 255}, {CInt(shown(i)), CInt(shown(i + 1)), CInt(shown(i + 2))})
                   Assert.Equal(102, CInt(shown(i + 64 * 3 * 2)))
               End Sub)
    End Sub

End Class
