''' <summary>
''' Shows the keys of the main window's playback handler as text built when the dialog loads, with
''' the Shift and Ctrl step sizes taken from the settings, and closes when OK is pressed.
''' </summary>
Public Class DialogHelp
    ''' <summary>
    ''' The text is built once in Load, so it shows the step sizes held in the settings at that
    ''' moment; a later change to the settings is not reflected while this instance stays open.
    ''' </summary>
    Private Sub DialogHelp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The keys that FormMain.ProcessCmdKey handles while an image series is loaded and no text
        ' or combo box has the focus; the larger steps come from the settings.
        LabelKeys.Text = "Keys in the main window (image series loaded):" & vbNewLine & vbNewLine _
            & "Space          Play forward / pause" & vbNewLine _
            & "B              Play backward / pause" & vbNewLine _
            & "Home           Stop and go to the first image" & vbNewLine _
            & "Right          One image forward" & vbNewLine _
            & "Left           One image backward" & vbNewLine _
            & "Shift+Right    " & My.Settings.ShiftArrowStepSize & " images forward" & vbNewLine _
            & "Shift+Left     " & My.Settings.ShiftArrowStepSize & " images backward" & vbNewLine _
            & "Ctrl+Right     " & My.Settings.CtrlArrowStepSize & " images forward" & vbNewLine _
            & "Ctrl+Left      " & My.Settings.CtrlArrowStepSize & " images backward" & vbNewLine _
            & "PageUp         Fast forward (every 5th image)" & vbNewLine _
            & "PageDown       Fast backward (every 5th image)" & vbNewLine & vbNewLine _
            & "The Shift and Ctrl step sizes are set in Settings" & vbNewLine _
            & "(ShiftArrowStepSize, CtrlArrowStepSize)."
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub
End Class
