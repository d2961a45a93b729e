''' <summary>
''' Lets the user edit the application settings directly in a property grid, then on OK pulls
''' invalid values back into range, saves them and closes the form.
''' </summary>
Public Class FormSettings
    Private Sub FormSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PropertyGrid1.SelectedObject = My.Settings
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        ' Transparency is clamped to 0–90, so 120 is saved as 90.
        If My.Settings.AreaBrushTransparency < 0 Then My.Settings.AreaBrushTransparency = 0
        If My.Settings.AreaBrushTransparency > 90 Then My.Settings.AreaBrushTransparency = 90
        ' Only an exactly zero interval becomes one hour, as in FormMain_Load.
        If My.Settings.LostTimeInterval.TotalSeconds = 0 Then My.Settings.LostTimeInterval = TimeSpan.FromSeconds(3600)
        If My.Settings.AreaBrushColor < 0 Then My.Settings.AreaBrushColor = 0
        ' Unlike transparency, an out-of-range colour resets to 0 rather than to the nearest
        ' limit, so 5 becomes 0.
        If My.Settings.AreaBrushColor > 2 Then My.Settings.AreaBrushColor = 0
        My.Settings.Save()
        Me.Close()
    End Sub
End Class
