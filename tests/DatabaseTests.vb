''' <summary>The per-image database through Database.vb, as FormMain opens it.</summary>
Public Class DatabaseTests

    ' A new database beside the data in db\, opened as TreeView1_AfterSelect opens it.
    Private Shared Function OpenNew() As String
        ' Ui.NewFolder gives a fresh folder on each call, and the database goes in its db
        ' subfolder under the image's name, the same place the restart test later looks for
        ' cells.mdb.
        Dim folder = Ui.NewFolder() & "\db\"
        Directory.CreateDirectory(folder)
        Dim f = folder & "image 1.mdb"
        ' On success CreateAccessDatabase returns True and leaves ToolsDatabase set to the path.
        ' The module calls that follow run on that open database, so each test below opens one
        ' before it inserts or counts anything.
        Assert.True(CreateAccessDatabase(f))
        Assert.Equal(f, ToolsDatabase)
        Return f
    End Function

    ' The program started afresh (module state outlives a window: no image, no database open),
    ' the folder button's work once the dialog returns the folder, then a click on the image.
    Private Shared Function ShowImage(folder As String, name As String) As FormMain
        ' The database is closed first because module state outlives the previous window. Without
        ' this, the second ShowImage in the restart test could read the spots from a connection
        ' that was still open, not from the file.
        CloseAccessDatabase()
        Dim f = Ui.OpenFolder(folder)
        SelectImage(f, name)
        Return f
    End Function

    ' The Tools tab, then its Count tab, as the user clicks them.
    Private Shared Sub PickCountTool(f As FormMain)
        ' Setting SelectedTab does not raise MouseClick, so each tab's click handler is called by
        ' name with a left click at (5, 5) after its tab is selected.
        f.TabControl1.SelectedTab = f.TabControl1.TabPages.Cast(Of TabPage)().First(Function(t) t.Text = "Tools")
        Ui.CallMember(f, "TabControl1_MouseClick", f.TabControl1, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        ' The Count tab is matched after ToLower, so its caption may use any case.
        f.TabControl2.SelectedTab = f.TabControl2.TabPages.Cast(Of TabPage)().First(Function(t) t.Text.ToLower = "count")
        Ui.CallMember(f, "TabControl2_MouseClick", f.TabControl2, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Wait(f)
    End Sub

    <Fact>
    Public Sub CountedSpotsComeBackAfterARestart()
        Ui.Run(Sub()
                   Dim d = Ui.NewFolder()
                   ' The image is a blank 64x48 JPEG. Only its name matters here, because the
                   ' database file is named after it.
                   Using b As New Bitmap(64, 48)
                       b.Save(d & "/cells.jpg", Imaging.ImageFormat.Jpeg)
                   End Using
                   Dim f = ShowImage(d, "cells")
                   PickCountTool(f)
                   ' With RadioButtonC2 checked, the clicks are counted under LabelC2, so after
                   ' the reload LabelC1 reads 0 and LabelC2 reads 3.
                   f.RadioButtonC2.Checked = True
                   For Each p In {New Point(10, 10), New Point(30, 20), New Point(50, 40)}
                       ' The event args carry button 1, shift 0 and the click point, as the
                       ' viewer's own mouse-up would.
                       Ui.CallMember(f, "ImMouseUp", f.imCh1, New AxPolyImageProLib._IImageBox2Events_MouseUpEvent(1, 0, p.X, p.Y))
                       Wait(f)
                   Next
                   Assert.Equal("3", f.LabelC2.Text)
                   Assert.True(File.Exists(d & "/db/cells.mdb"))

                   ' The second ShowImage closes the database and builds a new window, so the
                   ' counts checked next can only come from cells.mdb.
                   f = ShowImage(d, "cells")
                   PickCountTool(f)
                   Assert.Equal({"0", "3"}, {f.LabelC1.Text, f.LabelC2.Text})
               End Sub)
    End Sub

    <Fact>
    Public Sub SpotsAreFoundRemovedAndCounted()
        Ui.Run(Sub()
                   OpenNew()
                   ' The arguments are frame, class, x, y. Frame 1 gets two class-2 spots and one
                   ' class-1 spot, frame 2 gets four class-2 spots along y = 10, and frame 3 gets
                   ' one class-1 spot.
                   InsertSpot(1, 2, 100, 100)
                   InsertSpot(1, 2, 50, 50)
                   InsertSpot(1, 1, 100, 100)
                   For i = 1 To 4
                       InsertSpot(2, 2, 10 * i, 10)
                   Next
                   InsertSpot(3, 1, 7, 7)

                   ' The hit square's half side is the circle radius over the zoom, strict at its edge.
                   CurZoom = 2
                   ' The radius over the zoom becomes an Integer half side. For example, a radius
                   ' of 10 at zoom 2 gives r = 5: (104, 96) is a hit on the spot at (100, 100),
                   ' while (105, 100), exactly r away, is not.
                   Dim r As Integer = My.Settings.CountCircleRadius / CurZoom
                   Dim id = FindSpotXY(1, 2, 100 + r - 1, 100 - r + 1)
                   Assert.True(id > 0)
                   Assert.Equal(-1, FindSpotXY(1, 2, 100 + r, 100))
                   ' -1 is the not-found result; frame 2 has spots, but none near (100, 100).
                   Assert.Equal(-1, FindSpotXY(2, 2, 100, 100))

                   Assert.Equal({2, 4, 0}, {CountSpots(1, 2), CountSpots(2, 2), CountSpots(3, 2)})
                   ' CountAccSpots(2, 2) adds class 2 over frames 1 and 2 (2 + 4 = 6).
                   ' CountAllSpots(1) counts both classes of frame 1 (2 + 1 = 3).
                   Assert.Equal({6, 3}, {CountAccSpots(2, 2), CountAllSpots(1)})
                   Dim pts() As Point = Nothing
                   ' GetSpotsXY fills pts through its ByRef argument and returns the count. pts(2)
                   ' is (30, 10), the third spot inserted on frame 2.
                   Assert.Equal(4, GetSpotsXY(2, 2, pts))
                   Assert.Equal(New Point(30, 10), pts(2))

                   ' The result is indexed (class, frame): a(2, 2) = 4 is frame 2's class-2 spots,
                   ' and a(1, 2) = 0 because frame 2 has no class-1 spot.
                   Dim a = CountSpotsArray(4, 3)
                   Assert.Equal({2, 4, 1, 1, 0}, {a(2, 1), a(2, 2), a(1, 1), a(1, 3), a(1, 2)})
                   ' Running totals per class over the frames that have spots of that class.
                   Dim acc = CountSpotsArrayAcc(4, 3)
                   ' For class 1 the total steps from 1 at frame 1 to 2 at frame 3. For class 2 it
                   ' goes 2 then 2 + 4 = 6.
                   Assert.Equal({2, 6, 1, 2}, {acc(2, 1), acc(2, 2), acc(1, 1), acc(1, 3)})

                   ' id is frame 1's class-2 spot at (100, 100), so that class falls from 2 to 1.
                   RemoveSpot(id)
                   Assert.Equal(1, CountSpots(1, 2))
                   ' Only frame 2's class-2 spots go; frame 3's class-1 spot stays, so frame 3
                   ' still counts 1.
                   RemoveSpotsFrameClass(2, 2)
                   Assert.Equal({0, 1}, {CountAllSpots(2), CountAllSpots(3)})
                   RemoveSpotsFrame(1)
                   Assert.Equal(0, CountAllSpots(1))
                   RemoveSpotsAll()
                   Assert.Equal(0, CountAllSpots(3))
               End Sub)
    End Sub

    <Fact>
    Public Sub AreaKeepsOneRowAFrameAndGivesPercentages()
        Ui.Run(Sub()
                   OpenNew()
                   ' The arguments are frame and area. A second call for frame 1 replaces its row
                   ' rather than adding one, so CountArea(1) stays 1.
                   UpdateArea(0, 120)
                   UpdateArea(1, 50)
                   UpdateArea(1, 37)
                   Assert.Equal(1, CountArea(1))
                   Dim a = GetAreaArray(2)
                   ' GetAreaArray(2) gives rows 0 to 2 of (area, percent of frame 0's area). For
                   ' example, 37 / 120 = 30.8 rounds to 31. Frame 2 has no row and reads 0.
                   Assert.Equal({120, 100, 37, 31, 0}, {a(0, 0), a(0, 1), a(1, 0), a(1, 1), a(2, 0)})
                   RemoveAreaFrame(1)
                   Assert.Equal(0, CountArea(1))
                   RemoveAreaAll()
                   Assert.Equal(0, CountArea(0))
               End Sub)
    End Sub

    <Fact>
    Public Sub MeasurementsAreStoredFoundAndRemoved()
        Ui.Run(Sub()
                   OpenNew()
                   ' MeasureList is reset because GetMList fills this module-level list.
                   MeasureList = New List(Of MeasureType)
                   ' InsertM takes frame, type and two corners and returns the new id. The value
                   ' text holds an apostrophe and a µ to show that both are stored unchanged.
                   Dim id1 = InsertM(4, "Line", 10, 20, 40, 60, sValue:="it's 3.5 µm")
                   Dim id2 = InsertM(4, "Rect", 100, 100, 120, 130, 255, 2, 9)
                   Assert.True(id1 > 0 AndAlso id2 > id1)
                   GetMList(4)
                   Assert.Equal(2, MeasureList.Count)
                   Dim m = MeasureList.First(Function(x) x.id = id1)
                   Assert.Equal({"Line", "it's 3.5 µm"}, {m.sType, m.sValue})
                   Assert.Equal({10, 20, 40, 60}, {m.X1, m.Y1, m.X2, m.Y2})
                   ' id1 was inserted without colour, line width or text size, so these are the
                   ' values it reads back with.
                   Assert.Equal({16777215L, 1L, 12L}, {m.sColor, m.sLineWidth, m.sTextSize})
                   ' (110, 110) lies inside id2's rectangle from (100, 100) to (120, 130).
                   Assert.Equal(id2, FindM(4, 110, 110))
                   ' A measure drawn from right to left and bottom to top is found inside too.
                   Dim id3 = InsertM(6, "Rect", 50, 80, 20, 30)
                   Assert.True(id3 > id2)
                   Assert.Equal(id3, FindM(6, 30, 50))
                   ' -1 means no measure is found. Frame 5 has no measures at all.
                   Assert.Equal(-1, FindM(4, 10, 30))
                   Assert.Equal(-1, FindM(5, 20, 30))
                   RemoveM(id1)
                   Assert.Equal(-1, FindM(4, 20, 30))
                   GetMList(4)
                   Assert.Equal(id2, MeasureList.Single().id)
               End Sub)
    End Sub

    <Fact>
    Public Sub SettingsStoreTheirDefaultThenTheirValue()
        Ui.Run(Sub()
                   OpenNew()
                   ' The first read stores its default in the database, so the next read returns
                   ' 12.5 and ignores its own default of 99.
                   Assert.Equal(12.5, GetSettingNumber("Ch1min", 12.5))
                   Assert.Equal(12.5, GetSettingNumber("Ch1min", 99))
                   SetSettingNumber("Ch1min", 4000)
                   SetSettingNumber("Ch2max", 0.25)
                   Assert.Equal({4000.0, 0.25}, {GetSettingNumber("Ch1min", 0), GetSettingNumber("Ch2max", 0)})
                   Assert.Equal("Fire", GetSettingText("Lut1", "Fire"))
                   ' Apostrophes, ampersands and double quotes all come back unchanged.
                   SetSettingText("Lut1", "O'Grey & ""Red""")
                   ' Nothing is stored as an empty text, so the read returns "" and not the
                   ' default "x".
                   SetSettingText("Lut2", Nothing)
                   Assert.Equal({"O'Grey & ""Red""", ""}, {GetSettingText("Lut1", "x"), GetSettingText("Lut2", "x")})
               End Sub)
    End Sub

    <Fact>
    Public Sub StoresInTheProgramFolderKeepSameNamedFilesOfOtherMonthsApart()
        ' Two LIF files of one name, written on the 5th of March and of July at 14:07:09.
        Dim files = {Ui.NewFolder() & "/cells.lif", Ui.NewFolder() & "/cells.lif"}
        For i = 0 To 1
            IO.File.WriteAllText(files(i), "")
            IO.File.SetLastWriteTime(files(i), New DateTime(2024, 3 + 4 * i, 5, 14, 7, 9))
        Next
        ' ForceUseAppPathForDataStorage and Storage_Data are shared state, so they are saved here
        ' and restored in Finally even if an assert fails.
        Dim keepForce = My.Settings.ForceUseAppPathForDataStorage, keepData = Storage_Data
        My.Settings.ForceUseAppPathForDataStorage = True
        Storage_Data = Ui.NewFolder() & "/"
        Try
            Dim stores = files.Select(Function(file)
                                          CurFile = file
                                          Return GetAndCreateStorageFolder(file, CurTypeTag.LIF)
                                      End Function).ToArray()
            ' Each folder name is "db_", the file name, then the write time as two-digit day,
            ' month and year, then hhmmss. The two folders differ only in the month digits, 03 and
            ' 07.
            Assert.Equal({Storage_Data & "db_cells_050324_140709\", Storage_Data & "db_cells_050724_140709\"}, stores)
        Finally
            My.Settings.ForceUseAppPathForDataStorage = keepForce
            Storage_Data = keepData
        End Try
    End Sub

    <Fact>
    Public Sub ReopeningAFileKeepsItsRows()
        Ui.Run(Sub()
                   Dim f = OpenNew()
                   InsertSpot(2, 3, 5, 5)
                   UpdateArea(2, 80)
                   SetSettingNumber("Ch1max", 200)
                   ' Opening a second database switches the connection, so frame 2 shows none of
                   ' the first file's spots.
                   Dim other = OpenNew()
                   Assert.Equal(0, CountAllSpots(2))
                   ' Reopening the first file brings back its spot, area row and setting.
                   Assert.True(CreateAccessDatabase(f))
                   Assert.Equal({1, 1}, {CountSpots(2, 3), CountArea(2)})
                   Assert.Equal(200.0, GetSettingNumber("Ch1max", 0))
                   ' A file that cannot be created leaves no path and a closed connection.
                   Assert.False(CreateAccessDatabase(Path.GetDirectoryName(other) & "\missing\x.mdb"))
                   Assert.Equal("", ToolsDatabase)
                   ' With no connection open, a count throws instead of returning 0.
                   Assert.ThrowsAny(Of Exception)(Sub() CountAllSpots(2))
               End Sub)
    End Sub
End Class
