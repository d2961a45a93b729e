' Drives the main form's playback, filter and display controls by changing shared state and asking
' for a redraw. Play, fast forward and fast backward set the per-tick step CurStep and start
' TimerPlay. Pause, stop, step back and the time track bar stop the timer and set or keep the
' position CurPos directly. Every noise, sharpen and blur combo box and every gamma track bar
' calls Redraw(True, False), position changes call Redraw with False first, and zoom calls
' RedrawImages instead. The folder button stops playback, saves display settings for a valid
' image, waits for BGWorker1 and then lets the user pick a new current folder.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ' Buttons
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click

        ' Stopped first so no timer tick moves the position or redraws while settings are saved
        ' and the folder changes.
        TimerPlay.Stop()

        ' Display settings are saved only when imInfo reports a valid image; with nothing valid
        ' loaded, this step is skipped.
        If imInfo.Valid Then
            SettingsDisplaySave()
        End If

        ' Busy-waits until BGWorker1 finishes, pumping messages with DoEvents so the form keeps
        ' painting; other handlers, including button clicks, can run while this loop waits.
        Do Until (BGWorker1.IsBusy = False)
            System.Windows.Forms.Application.DoEvents()
        Loop

        ' The dialog opens at the folder stored in My.Settings.CurrentExportFolder rather than at
        ' CurFolder.
        FolderBrowserDialog1.SelectedPath = My.Settings.CurrentExportFolder
        ' Only an OK result changes CurFolder and calls GetCurFolder; on Cancel the current folder
        ' stays as it was, though playback remains stopped.
        If FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            CurFolder = FolderBrowserDialog1.SelectedPath
            GetCurFolder()
        End If

    End Sub

    Private Sub ToolStripButtonFastBackwards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonFastBackwards.Click

        ' A step of -5 moves five positions at a time, passing over four between moves, which the
        ' status text calls Skip 4; CurPos is not reset, so the run starts from wherever the
        ' position already is.
        CurStep = -5
        ToolStripStatusLabelStatus.Text = "Fast Backwards (Skip 4)"
        TimerPlay.Start()

    End Sub

    Private Sub ToolStripButtonFastForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonFastForward.Click

        ' Same as fast backwards with the sign flipped: a step of 5 leaves four positions between
        ' moves.
        CurStep = 5
        ToolStripStatusLabelStatus.Text = "Fast Forward (Skip 4)"
        TimerPlay.Start()

    End Sub

    Private Sub ToolStripButtonPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonPause.Click

        ' Pause leaves CurPos and CurStep as they are, so playback can resume from the same
        ' position.
        ToolStripStatusLabelStatus.Text = "Pause"
        TimerPlay.Stop()

    End Sub

    Private Sub ToolStripButtonPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonPlay.Click

        ' A step of 1 visits every position; pressing Play after a fast mode returns to normal
        ' speed without touching CurPos.
        CurStep = 1
        ToolStripStatusLabelStatus.Text = "Play"
        TimerPlay.Start()

    End Sub

    Private Sub ToolStripButtonStepBackwards_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonStepBackwards.Click

        ' The timer is stopped so this single step is not followed by further automatic moves.
        TimerPlay.Stop()
        CurStep = -1
        ' Keeps CurPos at zero or above: CurPos 3 becomes 2, while CurPos 0 stays 0, and the
        ' redraw below runs in both cases.
        If CurPos > 0 Then CurPos -= 1
        ToolStripStatusLabelStatus.Text = "Step Backward"
        Redraw(False, True)

    End Sub

    Private Sub ToolStripButtonStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonStop.Click

        ' Stop rewinds to the first position and clears the step, unlike Pause, which keeps both.
        CurPos = 0
        CurStep = 0
        ToolStripStatusLabelStatus.Text = "Stop"
        TimerPlay.Stop()
        Redraw(False, True)

    End Sub

    ' Display Options
    Private Sub ToolStripComboBoxNoiseCh1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxNoiseCh1.SelectedIndexChanged
        ' Each noise, sharpen and blur combo box for channels 1 to 6 has its own handler, but all
        ' eighteen make this same Redraw(True, False) call, so changing how a filter change
        ' redraws means editing every one of them alike.
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxNoiseCh2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxNoiseCh2.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxNoiseCh3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxNoiseCh3.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxNoiseCh4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxNoiseCh4.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxNoiseCh5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxNoiseCh5.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxNoiseCh6_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxNoiseCh6.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxSharpCh1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxSharpCh1.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxSharpCh2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxSharpCh2.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxSharpCh3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxSharpCh3.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxSharpCh4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxSharpCh4.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxSharpCh5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxSharpCh5.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxSharpCh6_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxSharpCh6.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxBlurCh1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxBlurCh1.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxBlurCh2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxBlurCh2.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxBlurCh3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxBlurCh3.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxBlurCh4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxBlurCh4.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxBlurCh5_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxBlurCh5.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub ToolStripComboBoxBlurCh6_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripComboBoxBlurCh6.SelectedIndexChanged
        Redraw(True, False)
    End Sub

    Private Sub TrackBarTime_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarTime.Scroll

        ' Dragging the time bar takes over from playback: the step is cleared and the timer
        ' stopped so ticks do not pull the position away from the bar.
        CurStep = 0
        TimerPlay.Stop()
        ToolStripStatusLabelStatus.Text = "Tracking"
        ' The bar value becomes CurPos with no scaling, so Value 12 gives CurPos 12.
        CurPos = TrackBarTime.Value
        Redraw(False, False)

    End Sub

    ''' <summary>
    ''' Only a right click resets the bar; other buttons leave it to the track bar's own handling.
    ''' </summary>
    Private Sub TrackBarGammaCh1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBarGammaCh1.MouseClick

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' 100 is the reset value, which the scroll handler's division by 100 shows as gamma 1.
            TrackBarGammaCh1.Value = 100
            ' Setting Value raises no Scroll, so the scroll handler shows the reset.
            TrackBarGammaCh1_Scroll(sender, e)
        End If

    End Sub

    Private Sub TrackBarGammaCh1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarGammaCh1.Scroll

        ' The bar holds gamma times 100 as an integer; VB's / operator gives a Double, so Value 75
        ' shows 0.75 and 150 shows 1.5 rather than an integer-divided result.
        ToolStripStatusLabelStatus.Text = "Gamma Channel1 value set to: " & TrackBarGammaCh1.Value / 100
        Redraw(True, False)

    End Sub

    ''' <summary>
    ''' Same right-click reset as channel 1, applied to channel 2's bar; channels 3 to 6 repeat it.
    ''' </summary>
    Private Sub TrackBarGammaCh2_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBarGammaCh2.MouseClick

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            TrackBarGammaCh2.Value = 100
            TrackBarGammaCh2_Scroll(sender, e)
        End If

    End Sub

    Private Sub TrackBarGammaCh2_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarGammaCh2.Scroll

        ToolStripStatusLabelStatus.Text = "Gamma Channel2 value set to: " & TrackBarGammaCh2.Value / 100
        Redraw(True, False)

    End Sub

    Private Sub TrackBarGammaCh3_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBarGammaCh3.MouseClick

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            TrackBarGammaCh3.Value = 100
            TrackBarGammaCh3_Scroll(sender, e)
        End If

    End Sub

    Private Sub TrackBarGammaCh3_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarGammaCh3.Scroll

        ToolStripStatusLabelStatus.Text = "Gamma Channel3 value set to: " & TrackBarGammaCh3.Value / 100
        Redraw(True, False)

    End Sub

    Private Sub TrackBarGammaCh4_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBarGammaCh4.MouseClick

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            TrackBarGammaCh4.Value = 100
            TrackBarGammaCh4_Scroll(sender, e)
        End If

    End Sub

    Private Sub TrackBarGammaCh4_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarGammaCh4.Scroll

        ToolStripStatusLabelStatus.Text = "Gamma Channel4 value set to: " & TrackBarGammaCh4.Value / 100
        Redraw(True, False)

    End Sub

    Private Sub TrackBarGammaCh5_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBarGammaCh5.MouseClick

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            TrackBarGammaCh5.Value = 100
            TrackBarGammaCh5_Scroll(sender, e)
        End If

    End Sub

    Private Sub TrackBarGammaCh5_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarGammaCh5.Scroll

        ToolStripStatusLabelStatus.Text = "Gamma Channel5 value set to: " & TrackBarGammaCh5.Value / 100
        Redraw(True, False)

    End Sub

    Private Sub TrackBarGammaCh6_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBarGammaCh6.MouseClick

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            TrackBarGammaCh6.Value = 100
            TrackBarGammaCh6_Scroll(sender, e)
        End If

    End Sub

    Private Sub TrackBarGammaCh6_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarGammaCh6.Scroll

        ToolStripStatusLabelStatus.Text = "Gamma Channel6 value set to: " & TrackBarGammaCh6.Value / 100
        Redraw(True, False)

    End Sub

    ''' <summary>
    ''' Zoom reacts on MouseDown, whereas the gamma bars use MouseClick, so the reset happens when
    ''' the right button is pressed rather than when it is released.
    ''' </summary>
    Private Sub TrackBarZoom_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBarZoom.MouseDown

        ' A right click sets zoom back to 100 and shows it, as a scroll does.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            TrackBarZoom.Value = 100
            TrackBarZoom_Scroll(sender, e)
        End If

    End Sub

    Private Sub TrackBarZoom_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBarZoom.Scroll

        ' Zoom does not go through Redraw; it only calls RedrawImages, and this handler does not
        ' read the bar's value itself.
        RedrawImages()

    End Sub

End Class
