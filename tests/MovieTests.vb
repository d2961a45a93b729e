''' <summary>
''' The Movie tab's export through FormMain: the chosen frames go to TIFF and FFMPEG.exe (the
''' stand-in over Debian's ffmpeg) makes the MP4.
''' </summary>
Public Class MovieTests

    <Fact>
    Public Sub ExportWritesTheChosenFramesAsMp4()
        Ui.Run(Sub()
                   ' MovieCreate starts FFMPEG.exe from Application.StartupPath, which under the test
                   ' runner is the runner's folder, not the program's output folder.
                   IO.File.Copy(Path.Combine(Path.GetDirectoryName(GetType(FormMain).Assembly.Location), "FFMPEG.exe"), Path.Combine(Application.StartupPath, "FFMPEG.exe"), True)

                   Dim d = DisplayTests.WriteCiFolder(5)
                   Dim f = Ui.OpenFolder(d)

                   ' Frames 1 to 3 from the Movie tab; the save dialog gets the movie's name and Save.
                   f.TabControl1.SelectedTab = f.TabControl1.TabPages.Cast(Of TabPage)().First(Function(t) t.Text = "Movie")
                   f.RadioButtonMovieFull.Checked = False
                   f.NumericUpDownExportMovie1.Value = 1
                   f.NumericUpDownExportMovie2.Value = 3
                   Dim movie = d & "/movie.mp4"
                   Dim answer As New Timer With {.Interval = 200}
                   AddHandler answer.Tick, Sub()
                                               Dim dlg = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Text = "Save As")
                                               If dlg Is Nothing Then Return
                                               answer.Stop()
                                               dlg.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = movie
                                               dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save").PerformClick()
                                           End Sub
                   answer.Start()
                   f.ButtonMovieExport.PerformClick()

                   Dim logged = f.ListBoxLog.Items.Cast(Of String)().ToList()
                   Assert.Equal({"Writing Frame: 1", "Writing Frame: 2", "Writing Frame: 3"}, logged.Where(Function(s) s.StartsWith("Writing Frame")))
                   Assert.Contains("Ready", logged)
                   Dim probe = Process.Start(New ProcessStartInfo("ffprobe", "-v error -count_frames -select_streams v:0 -show_entries stream=nb_read_frames -of csv=p=0 """ & movie & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                   Dim frames = probe.StandardOutput.ReadToEnd().Trim()
                   probe.WaitForExit()
                   Assert.Equal("3", frames)
               End Sub)
    End Sub
End Class
