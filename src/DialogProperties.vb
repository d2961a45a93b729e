Public Class DialogProperties
    ''' <summary>
    ''' Called through UpdateProperties (ModuleMain) with the image's metadata as ImagePropertiesEx
    ''' passes it (the XML of LIF and XLEF images, the CI log wrapped in html), shown as text.
    ''' </summary>
    Public Sub UpdatePropertiesMethod(ByVal sText As String)
        TextBoxProperties.Text = sText
        TextBoxProperties.Select(0, 0)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Hide()
    End Sub

    Private Sub DialogProperties_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' FormMain keeps this one instance and shows it again, so closing by the user only hides it.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
