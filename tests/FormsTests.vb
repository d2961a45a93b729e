Imports System.ComponentModel

''' <summary>
''' An XLEF project written for the tests: two 16-bit channels of 4 x 3 pixels, two Z slices and
''' two time points, every value different (Value gives it).
''' </summary>
Friend Module XlefStack
    ''' <summary>
    ''' The byte strides in the image description come from these sizes: a channel plane is W*H*2 =
    ''' 24 bytes, a Z step covers both channel planes at W*H*4 = 48 bytes, and a time step covers Z
    ''' of those at 96 bytes. The memory size is 96*T = 192 bytes.
    ''' </summary>
    Public Const W As Integer = 4, H As Integer = 3, Z As Integer = 2, T As Integer = 2

    Public Function Value(ch As Integer, zi As Integer, ti As Integer, i As Integer) As UShort
        ' The pixel index i stays below 12, and 20*ti adds at most 20, so i + 20*ti stays under
        ' 100. The Z slice adds 100, which keeps the total under 1000, so the channel's thousands
        ' never collide with the rest. For example, channel 2, slice 1, time 1, pixel 5 gives 2000
        ' + 100 + 20 + 5 = 2125.
        Return CUShort(1000 * ch + 100 * zi + 20 * ti + i)
    End Function

    ' Writes the project (the LOF file holds time points of Z slices of channel planes) and opens
    ' it as the open button does once the dialog returns the file.
    Public Function Open() As FormMain
        ' The project file, its metadata folder and the LOF data all go into one new folder,
        ' because the XLEF reference is resolved relative to the project.
        Dim d = Ui.NewFolder()
        Directory.CreateDirectory(d & "/metadata")
        ' The project's single child refers to metadata/Stack.xlif, with the slash written
        ' percent-encoded as %2F.
        IO.File.WriteAllText(d & "/project.xlef", "<LMSDataContainerHeader><Element Name=""project""><Children>" &
            "<Reference File=""metadata%2FStack.xlif""/></Children></Element></LMSDataContainerHeader>")
        ' The time dimension lists one element more than there are time points.
        IO.File.WriteAllText(d & "/metadata/Stack.xlif", "<LMSDataContainerHeader><Element Name=""Stack""><Data><Image><ImageDescription><Channels>" &
            "<ChannelDescription Resolution=""16"" Min=""0"" Max=""65535"" LUTName=""Green"" BytesInc=""0""/>" &
            "<ChannelDescription Resolution=""16"" Min=""0"" Max=""65535"" LUTName=""Red"" BytesInc=""" & W * H * 2 & """/></Channels><Dimensions>" &
            "<DimensionDescription DimID=""1"" NumberOfElements=""" & W & """ Length=""4e-6"" Unit=""m"" BytesInc=""2""/>" &
            "<DimensionDescription DimID=""2"" NumberOfElements=""" & H & """ Length=""3e-6"" Unit=""m"" BytesInc=""" & W * 2 & """/>" &
            "<DimensionDescription DimID=""3"" NumberOfElements=""" & Z & """ Length=""1e-6"" Unit=""m"" BytesInc=""" & W * H * 4 & """/>" &
            "<DimensionDescription DimID=""4"" NumberOfElements=""" & T + 1 & """ Length=""60"" Unit=""s"" BytesInc=""" & W * H * 4 * Z & """/>" &
            "</Dimensions></ImageDescription><TimeStampList/></Image></Data><Memory Size=""" & W * H * 4 * Z * T & """/></Element></LMSDataContainerHeader>")
        ' The list starts with 62 zero bytes, and the pixel values follow them.
        Dim data As New List(Of Byte)(New Byte(61) {})
        ' The loop nesting matches the strides declared above, with time outermost, then Z slice,
        ' then channel, then pixel. Each value is added as 2 bytes from BitConverter, in the
        ' machine's byte order.
        For ti = 0 To T - 1
            For zi = 0 To Z - 1
                For ch = 1 To 2
                    For i = 0 To W * H - 1
                        data.AddRange(BitConverter.GetBytes(Value(ch, zi, ti, i)))
                    Next
                Next
            Next
        Next
        IO.File.WriteAllBytes(d & "/Stack.lof", data.ToArray())

        ' The main form is opened first, and the file name is put straight into its dialog. No
        ' dialog is shown; the dialog's FileOk handler is then called directly.
        Dim f = Ui.OpenMain()
        f.OpenFileDialog1.FileName = d & "/project.xlef"
        Ui.CallMember(f, "OpenFileDialog1_FileOk", f.OpenFileDialog1, New CancelEventArgs())
        ' Loading has to finish before the open type is checked and before callers read the form's
        ' image state.
        Wait(f)
        ' A wrong type or a failed load stops the helper here, before a FormMain is handed back.
        Assert.Equal(CurTypeTag.XLEF, CurType)
        Return f
    End Function

    ' Runs step on every tick of a timer while a modal dialog runs, until step returns True; an
    ' exception ends the ticks too and is thrown here once the dialog is gone. A step that opens a
    ' dialog of its own gets the ticks that come while that dialog runs.
    Public Sub WhileModal(showModal As Action, stepTick As Func(Of Boolean))
        ' The tick handler records the exception here rather than throwing it. A throw inside the
        ' message loop of showModal would not reach the caller.
        Dim failure As Exception = Nothing
        ' This is a Windows Forms timer, so its ticks run on the UI thread, inside the modal
        ' dialog's own message loop, while showModal is blocked.
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     Try
                                         ' Returning False keeps the ticks coming every 100 ms,
                                         ' for example while the dialog is not open or not visible
                                         ' yet.
                                         If stepTick() Then tmr.Stop()
                                     Catch ex As Exception
                                         failure = ex
                                         tmr.Stop()
                                         ' ToList takes a snapshot of the modal forms first,
                                         ' because closing a form changes Application.OpenForms
                                         ' while it is being enumerated. Closing them lets
                                         ' showModal return, so a failing step does not leave the
                                         ' test hanging.
                                         For Each dlg In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                             dlg.Close()
                                         Next
                                     End Try
                                 End Sub
            ' The timer has to be started before showModal, because showModal does not return
            ' until its dialog closes.
            tmr.Start()
            showModal()
            ' Stopping here covers a dialog that closed without any step ever returning True.
            ' Using then disposes the timer.
            tmr.Stop()
        End Using
        ' The original exception's full text, including its stack trace, goes into the message of
        ' the new exception. The original is also kept as the inner exception.
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub
End Module

''' <summary>The settings, grid, properties, about and help windows as FormMain opens them.</summary>
Public Class FormsTests

    ''' <summary>
    ''' The settings button opens a modal dialog, so the grid is read and OK is clicked from a timer
    ''' step while the dialog runs.
    ''' </summary>
    <Fact>
    Public Sub SettingsButtonListsThirteenSettingsAndOkSavesThem()
        Ui.Run(Sub()
                   Dim f = Ui.OpenMain()
                   Dim shown As String() = Nothing
                   ' The value 7 is set before the dialog opens; OK has to save it for the Reload
                   ' check below to see it.
                   My.Settings.ShiftArrowStepSize = 7
                   XlefStack.WhileModal(Sub() f.ToolStripButton2.PerformClick(),
                                        Function()
                                            Dim dlg = Application.OpenForms.OfType(Of FormSettings)().FirstOrDefault()
                                            ' The step waits until the dialog is open and visible
                                            ' before touching its grid.
                                            If dlg Is Nothing OrElse Not dlg.Visible Then Return False
                                            ' What the grid lists: the browsable properties of its object.
                                            shown = TypeDescriptor.GetProperties(dlg.PropertyGrid1.SelectedObject, {BrowsableAttribute.Yes}).
                                                Cast(Of PropertyDescriptor)().Select(Function(p) p.Name).ToArray()
                                            ' OK is clicked only after the property names have
                                            ' been copied, since the dialog closes on OK.
                                            dlg.ButtonOK.PerformClick()
                                            Return True
                                        End Function)
                   ' This is 13 names, counting only the browsable properties of the object the
                   ' grid shows.
                   Assert.Equal(13, shown.Length)
                   Assert.Contains("LostTimeInterval", shown)
                   ' Reload reads back what was saved.
                   My.Settings.ShiftArrowStepSize = 3
                   ' Reload throws away the unsaved 3, so 7 can only come back if OK saved it.
                   My.Settings.Reload()
                   Assert.Equal(7, My.Settings.ShiftArrowStepSize)
                   ' This leaves 5 saved as the stored step size once the test ends.
                   My.Settings.ShiftArrowStepSize = 5
                   My.Settings.Save()
               End Sub)
    End Sub

    <Fact>
    Public Sub ImagePropertiesShowTheGridAndTheXml()
        Ui.Run(Sub()
                   Dim f = XlefStack.Open()
                   f.ImagePropertiesToolStripMenuItem.PerformClick()
                   Ui.Pump()
                   ' The grid window is read from a private field of the main form, so this test
                   ' depends on that field's name.
                   Dim grid As FormGrid = Ui.GetField(f, "FormDataGridView")
                   Assert.True(grid.Visible)
                   Assert.Equal("Stack (Properties)", grid.Text)
                   ' Each row maps its first cell to its second. Every value cell must convert to
                   ' Double, and a repeated name would make ToDictionary throw.
                   Dim rows = grid.DataGridView1.Rows.Cast(Of DataGridViewRow)().ToDictionary(Function(r) CStr(r.Cells(0).Value), Function(r) CDbl(r.Cells(1).Value))
                   Assert.Equal(16.0, rows("Bit-Depth"))
                   ' These are W, H and Z of the stack written by XlefStack.
                   Assert.Equal({4.0, 3.0, 2.0}, {rows("Width"), rows("Height"), rows("Depth")})
                   ' The width comes from Length 4e-6 in the XLIF and is compared to 9 decimal
                   ' places.
                   Assert.Equal(0.000004, rows("Width (physical)"), 9)
                   Dim props As DialogProperties = Ui.GetField(f, "FormImageProperties")
                   Assert.True(props.Visible)
                   ' The properties text shows the XLIF element's XML, starting at the header and
                   ' the element named Stack.
                   Assert.StartsWith("<LMSDataContainerHeader><Element Name=""Stack"">", props.TextBoxProperties.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub CountGridButtonShowsTheCountTable()
        Ui.Run(Sub()
                   Dim f = XlefStack.Open()
                   ' The count page is found by its text without regard to case. First throws if
                   ' no page matches.
                   f.TabControl2.SelectedTab = f.TabControl2.TabPages.Cast(Of TabPage)().First(Function(p) p.Text.ToLower = "count")
                   f.TabControl1.SelectedTab = f.TabControl1.TabPages.Cast(Of TabPage)().First(Function(p) p.Text = "Tools")
                   ' The tab control's click handler is called directly with a left click at (5,
                   ' 5), after the Tools tab has been selected.
                   Ui.CallMember(f, "TabControl1_MouseClick", f.TabControl1, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
                   Ui.Wait(f)
                   ' The live graph box is checked first and its click handler is then called,
                   ' because setting Checked does not raise Click.
                   f.CheckBoxCLiveGraph.Checked = True
                   Ui.CallMember(f, "CheckBoxCLiveGraph_Click", f.CheckBoxCLiveGraph, EventArgs.Empty)
                   ' Two separate clicks, at (1, 1) and (3, 2), are made on channel 1. Each one is
                   ' a down event followed by an up event, and the form is waited on after each
                   ' click.
                   For Each p In {New Point(1, 1), New Point(3, 2)}
                       Ui.CallMember(f, "imCh1_MouseDownEvent", f.imCh1, New AxPolyImageProLib._IImageBox2Events_MouseDownEvent(1, 0, p.X, p.Y))
                       Ui.CallMember(f, "imCh1_MouseUpEvent", f.imCh1, New AxPolyImageProLib._IImageBox2Events_MouseUpEvent(1, 0, p.X, p.Y))
                       Ui.Wait(f)
                   Next
                   ' The grid field is read once, before the button is first pressed; the later
                   ' checks expect the same window to come back.
                   Dim grid As FormGrid = Ui.GetField(f, "FormDataGridView")
                   f.ButtonGridCount.PerformClick()
                   Ui.Pump()
                   ' Closed by the user, the one grid window only hides and the button shows it again.
                   grid.Close()
                   Ui.Pump()
                   ' Pumping messages lets the close finish before visibility is read.
                   Assert.False(grid.Visible)
                   f.ButtonGridCount.PerformClick()
                   Ui.Pump()
                   Assert.True(grid.Visible)
                   Assert.Equal("Stack (Counts)", grid.Text)
                   Dim row = grid.DataGridView1.Rows(0)
                   ' Row 0 is for image 0 and holds 2 in column C1, one count for each of the two
                   ' clicks on channel 1.
                   Assert.Equal({0, 2}, {CInt(row.Cells("Img").Value), CInt(row.Cells("C1").Value)})
               End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndItsPictureStartsTheGame()
        Ui.Run(Sub()
                   Dim f = Ui.OpenMain()
                   Dim texts As String() = Nothing
                   ' The start values are -1, -1 and True, which none of the asserts accept. If a
                   ' step never ran, the test fails instead of passing on defaults.
                   Dim paddleX As Integer = -1, bricksLeft As Integer = -1, gameOpenAfterEsc As Boolean = True
                   XlefStack.WhileModal(Sub() f.AboutToolStripMenuItem.PerformClick(),
                       Function()
                           Dim about = Application.OpenForms.OfType(Of AboutBox)().FirstOrDefault()
                           If about Is Nothing OrElse Not about.Visible Then Return False
                           texts = {about.LabelProductName.Text, about.LabelVersion.Text}
                           ' A click on the picture runs the game as a dialog of its own.
                           XlefStack.WhileModal(Sub() Ui.CallMember(about, "LogoPictureBox_Click", about.LogoPictureBox, EventArgs.Empty),
                               Function()
                                   Dim game = Application.OpenForms.OfType(Of gameMain)().FirstOrDefault()
                                   If game Is Nothing OrElse Not game.Visible Then Return False
                                   ' The mouse moves to x = 200, and the paddle's X must follow it
                                   ' exactly.
                                   Ui.CallMember(game, "gameMain_MouseMove", game, New MouseEventArgs(MouseButtons.None, 0, 200, 300, 0))
                                   paddleX = CType(Ui.GetField(game, "gamePaddle"), Rectangle).X
                                   ' The click starts the game; the timer ticks are then driven by
                                   ' hand.
                                   Ui.CallMember(game, "gameMain_MouseClick", game, New MouseEventArgs(MouseButtons.Left, 1, 200, 300, 0))
                                   ' There are at most 200 ticks, and the loop stops early once
                                   ' fewer than 36 bricks are left. The check below accepts 0 to
                                   ' 35.
                                   For i = 1 To 200
                                       Ui.CallMember(game, "tmrGame_Tick", game, EventArgs.Empty)
                                       If game.getBrickCount() < 36 Then Exit For
                                   Next
                                   bricksLeft = game.getBrickCount()
                                   ' Escape has to close the game dialog, which lets the inner
                                   ' WhileModal return. The check right after confirms no game
                                   ' form is still open.
                                   Ui.CallMember(game, "gameMain_KeyDown", game, New KeyEventArgs(Keys.Escape))
                                   Return True
                               End Function)
                           gameOpenAfterEsc = Application.OpenForms.OfType(Of gameMain)().Any()
                           ' OK closes the about box, which ends the outer WhileModal.
                           about.OKButton.PerformClick()
                           Return True
                       End Function)
                   ' The version label must read "Version " followed by FormMain's assembly
                   ' version.
                   Assert.Equal({"SybeDex", "Version " & GetType(FormMain).Assembly.GetName().Version.ToString()}, texts)
                   Assert.Equal(200, paddleX)
                   Assert.InRange(bricksLeft, 0, 35)
                   Assert.False(gameOpenAfterEsc)
                   Assert.False(Application.OpenForms.OfType(Of AboutBox)().Any())
               End Sub)
    End Sub

    <Fact>
    Public Sub HelpShowsTheKeysWithTheStepSizes()
        Ui.Run(Sub()
                   Dim f = Ui.OpenMain()
                   ' The value 25 is set but not saved, so the help text must read the live
                   ' setting.
                   My.Settings.CtrlArrowStepSize = 25
                   f.HelpToolStripMenuItem.PerformClick()
                   Ui.Pump()
                   Dim help = Application.OpenForms.OfType(Of DialogHelp)().Single()
                   ' The step size of 25 appears inside the key list, with its spacing as shown.
                   Assert.Contains("Ctrl+Right     25 images forward", help.LabelKeys.Text)
                   Assert.Contains("PageUp", help.LabelKeys.Text)
                   help.Close()
                   ' Reload drops the unsaved 25, so the setting does not carry over past this
                   ' test.
                   My.Settings.Reload()
               End Sub)
    End Sub
End Class
