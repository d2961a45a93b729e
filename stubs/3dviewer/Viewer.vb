' Stand-in for 3dviewer.exe, the 3D renderer the program starts beside itself on a Z stack. It
' takes the same argument, "file;mode;z-ratio" (the multi-page TIFF, the render mode, and the Z
' step over the X step times 100), and shows the stack's slices in a window titled 3DViewer, the
' slice the track bar picks. It renders nothing in 3D, so the mode and the ratio have no meaning here.

Imports System.Drawing.Imaging
Imports System.IO

Namespace Viewer3D

    Public Class Program

        <STAThread>
        Public Shared Sub Main(args As String())
            Dim parts As String() = String.Join(" ", args).Split(";"c)
            Application.EnableVisualStyles()
            Application.Run(New ViewerForm(parts(0)))
        End Sub

    End Class

    Public Class ViewerForm
        Inherits Form

        Private ReadOnly slices As New List(Of Bitmap)
        Private ReadOnly sliceView As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Black}
        Private ReadOnly trackSlice As New TrackBar With {.Dock = DockStyle.Bottom, .Minimum = 0, .TickStyle = TickStyle.BottomRight}
        Private ReadOnly fileName As String

        Public Sub New(file As String)
            fileName = Path.GetFileName(file)
            Text = "3DViewer - " & fileName
            ClientSize = New Size(600, 600)
            LoadStack(file)
            Controls.Add(sliceView)
            Controls.Add(trackSlice)
            If slices.Count = 0 Then
                Text = "3DViewer - " & fileName & " (no images)"
                Return
            End If
            trackSlice.Maximum = slices.Count - 1
            AddHandler trackSlice.ValueChanged, AddressOf ShowSlice
            ShowSlice(Nothing, EventArgs.Empty)
        End Sub

        ' Every page of the TIFF becomes one slice. System.Drawing reads it, so the program needs
        ' no library beside it: it is started as "<folder>\3dviewer.exe", and under Mono that
        ' backslash hides its folder from the assembly search.
        Private Sub LoadStack(file As String)
            If Not IO.File.Exists(file) Then Return
            Using img As Image = Image.FromFile(file)
                For i As Integer = 0 To img.GetFrameCount(FrameDimension.Page) - 1
                    img.SelectActiveFrame(FrameDimension.Page, i)
                    slices.Add(New Bitmap(img))
                Next
            End Using
        End Sub

        Private Sub ShowSlice(sender As Object, e As EventArgs)
            sliceView.Image = slices(trackSlice.Value)
            Text = "3DViewer - " & fileName & " - slice " & (trackSlice.Value + 1) & " of " & slices.Count
        End Sub

    End Class

End Namespace
