''' <summary>The plug-in file reader and the plug-in input images.</summary>
Public Class PluginTests

    Private Shared Function WritePlugin(ParamArray lines As String()) As String
        Dim file = Ui.NewFolder() & "/test.sybedexplugin"
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    <Fact>
    Public Sub GetStringReadsTheKeysOfItsSectionOnly()
        Dim p As New IniFile(WritePlugin("[info]", "title = Spot finder", "info=Finds spots", "",
                                         "[input]", "title1=Threshold", "type1=text", "value1= 120 ", "Title2=Size",
                                         "[matlab]", "title=x;"))
        Assert.Equal("Spot finder", p.GetString("info", "title", ""))
        Assert.Equal("120", p.GetString("input", "value1", ""))
        ' Section and key names match without regard to case, as in other INI files.
        Assert.Equal("Size", p.GetString("INPUT", "title2", ""))
        ' A key of another section, or no key at all, gives the default; GetPlugins' loop stops on it.
        Assert.Equal("", p.GetString("input", "title", ""))
        Assert.Equal("none", p.GetString("input", "title3", "none"))
    End Sub

    <Fact>
    Public Sub GetSourceGivesTheScriptBlocksInOrder()
        Dim p As New IniFile(WritePlugin("[info]", "title=Spots",
                                         "[matlabstart]", "bw = imch1 > thr;", "[r, c] = find(bw);", "",
                                         "[input]", "title1=Threshold",
                                         "[matlab]", "disp(numel(r))", "", ""))
        Dim scripts(100) As String, types(100) As String, count As Integer
        p.GetSource(scripts, types, count)
        Assert.Equal(2, count)
        Assert.Equal({"matlabstart", "matlab"}, {types(1), types(2)})
        ' Script lines that start with a bracket stay in the script.
        Assert.Equal("bw = imch1 > thr;" & vbCrLf & "[r, c] = find(bw);", scripts(1))
        Assert.Equal("disp(numel(r))", scripts(2))
    End Sub

    <Fact>
    Public Sub GetPluginsBuildsTheInputsOfThePlugIn()
        ' GetPlugins reads the plugins folder beside the program, here the test runner.
        Dim folder = Application.StartupPath & "/plugins"
        Directory.CreateDirectory(folder)
        IO.File.WriteAllLines(folder & "/spots.sybedexplugin", {"[info]", "title=Spots", "[input]", "title1=Threshold", "type1=text", "value1=120", "varname1=thr"})
        Try
            Ui.Run(Sub()
                       Dim f = Ui.OpenMain()
                       Ui.CallMember(f, "GetPlugins")
                       Dim boxes = CType(Ui.GetField(f, "m_TextBoxes"), TextBox())
                       Assert.Equal({"120", "thr"}, {boxes(1).Text, CStr(boxes(1).Tag)})
                   End Sub)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ' A channel file's 16-bit values.
    Private Shared Function ReadValues(ch As Integer) As Integer()
        Dim b = IO.File.ReadAllBytes(Path.GetTempPath & "sybedexchanneltemp" & ch & ".bin")
        Return Enumerable.Range(0, b.Length \ 2).Select(Function(i) CInt(BitConverter.ToUInt16(b, 2 * i))).ToArray()
    End Function

    ' The values of a channel's Z slices for the given time points, in file order.
    Private Shared Function Expected(ch As Integer, ParamArray times As Integer()) As Integer()
        Return (From ti In times From zi In Enumerable.Range(0, XlefStack.Z) From i In Enumerable.Range(0, XlefStack.W * XlefStack.H)
                Select CInt(XlefStack.Value(ch, zi, ti, i))).ToArray()
    End Function

    <Fact>
    Public Sub SavePluginImagesWritesEveryChannelsSlices()
        Ui.Run(Sub()
                   Dim f = XlefStack.Open()
                   f.StepForward.PerformClick()
                   Ui.Wait(f)
                   Assert.Equal(1, CInt(Ui.GetField(f, "CurPos")))
                   ' A channel that is not shown is written too.
                   f.CheckBoxChannel2.Checked = False
                   Ui.Wait(f)

                   Ui.CallMember(f, "SavePluginImages", False)
                   Assert.Equal(Expected(1, 1), ReadValues(1))
                   Assert.Equal(Expected(2, 1), ReadValues(2))

                   ' With all time points the file starts over and holds them one after another.
                   Ui.CallMember(f, "SavePluginImages", True)
                   Assert.Equal(Expected(2, 0, 1), ReadValues(2))
                   ' A plug-in's output in that layout is read back a frame at a time: frame 3 is
                   ' time point 1's second slice.
                   DoLoadPluginOutputImage(Path.GetTempPath & "sybedexchanneltemp2.bin", 2, 16, 3)
                   Assert.Equal(Expected(2, 1).Skip(XlefStack.W * XlefStack.H), imS16Channel2.Select(Function(v) CInt(v)))
                   Assert.Equal(1, CInt(Ui.GetField(f, "CurPos")))
               End Sub)
    End Sub
End Class
