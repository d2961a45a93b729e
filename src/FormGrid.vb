Public Class FormGrid
    ''' <summary>
    ''' Called through UpdateGridView (ModuleMain): shows the table (counts, areas or image
    ''' properties) in the grid and its title in the caption.
    ''' </summary>
    Public Sub UpdateGridViewMethod(ByVal dtView As DataTable, ByVal sTitle As String)
        DataGridView1.DataSource = dtView
        Me.Text = sTitle
    End Sub

    Private Sub FormGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' FormMain keeps this one instance and shows it again, so closing by the user only hides it.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
