' Stand-in for 3dviewer.exe, the 3D renderer the program starts beside itself on a Z stack. It
' takes the same argument, "file;mode;z-ratio" (the multi-page TIFF, the render mode, and the Z
' step over the X step times 100), and shows the stack in a window titled 3DViewer: the slice the
' track bar picks, and below it the X-Z section through the row clicked on the slice, its Z
' stretched by the ratio. The render mode has no meaning here.

Imports System.Drawing.Imaging
Imports System.IO
Imports BitMiracle.LibTiff.Classic

Namespace Viewer3D

    Public Class Program

        <STAThread>
        Public Shared Sub Main(args As String())
            Dim parts As String() = String.Join(" ", args).Split(";"c)
            Dim ratio As Double = 1
            If parts.Length > 2 AndAlso Val(parts(2)) > 0 Then ratio = Val(parts(2)) / 100
            Application.EnableVisualStyles()
            Application.Run(New ViewerForm(parts(0), ratio))
        End Sub

    End Class

    Public Class ViewerForm
        Inherits Form

        Private ReadOnly slices As New List(Of Bitmap)
        Private ReadOnly ratio As Double
        Private ReadOnly sliceView As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Black}
        Private ReadOnly sectionView As New PictureBox With {.Dock = DockStyle.Bottom, .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = Color.Black, .Height = 160}
        Private ReadOnly trackSlice As New TrackBar With {.Dock = DockStyle.Bottom, .Minimum = 0, .TickStyle = TickStyle.BottomRight}
        Private ReadOnly fileName As String
        Private sectionRow As Integer

        Public Sub New(file As String, ratio As Double)
            Me.ratio = ratio
            fileName = Path.GetFileName(file)
            Text = "3DViewer - " & fileName
            ClientSize = New Size(600, 700)
            LoadStack(file)
            Controls.Add(sliceView)
            Controls.Add(sectionView)
            Controls.Add(trackSlice)
            If slices.Count = 0 Then
                Text = "3DViewer - " & fileName & " (no images)"
                Return
            End If
            trackSlice.Maximum = slices.Count - 1
            sectionRow = slices(0).Height \ 2
            AddHandler trackSlice.ValueChanged, AddressOf ShowSlice
            AddHandler sliceView.MouseDown, AddressOf PickRow
            ShowSlice(Nothing, EventArgs.Empty)
            ShowSection()
        End Sub

        ' Every page of the TIFF becomes one slice, whatever its bit depth, as 8-bit colour.
        Private Sub LoadStack(file As String)
            Using tif As Tiff = Tiff.Open(file, "r")
                If tif Is Nothing Then Return
                Do
                    Dim w As Integer = tif.GetField(TiffTag.IMAGEWIDTH)(0).ToInt()
                    Dim h As Integer = tif.GetField(TiffTag.IMAGELENGTH)(0).ToInt()
                    Dim raster(w * h - 1) As Integer
                    If Not tif.ReadRGBAImageOriented(w, h, raster, Orientation.TOPLEFT) Then Exit Do
                    ' LibTiff packs A, B, G, R from the high byte down; the bitmap wants A, R, G, B.
                    For i As Integer = 0 To raster.Length - 1
                        Dim p As Integer = raster(i)
                        raster(i) = (p And &HFF00FF00) Or ((p And &HFF) << 16) Or ((p >> 16) And &HFF)
                    Next
                    Dim bmp As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                    Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                    For y As Integer = 0 To h - 1
                        Runtime.InteropServices.Marshal.Copy(raster, y * w, data.Scan0 + y * data.Stride, w)
                    Next
                    bmp.UnlockBits(data)
                    slices.Add(bmp)
                Loop While tif.ReadDirectory()
            End Using
        End Sub

        Private Sub ShowSlice(sender As Object, e As EventArgs)
            sliceView.Image = slices(trackSlice.Value)
            Text = "3DViewer - " & fileName & " - slice " & (trackSlice.Value + 1) & " of " & slices.Count
        End Sub

        ' The row under the mouse, taken from where the zoomed slice sits in the view.
        Private Sub PickRow(sender As Object, e As MouseEventArgs)
            Dim img As Bitmap = slices(trackSlice.Value)
            Dim scale As Double = Math.Min(sliceView.Width / img.Width, sliceView.Height / img.Height)
            Dim top As Double = (sliceView.Height - img.Height * scale) / 2
            Dim row As Integer = CInt(Math.Floor((e.Y - top) / scale))
            If row < 0 OrElse row >= img.Height Then Return
            sectionRow = row
            ShowSection()
        End Sub

        ' The X-Z section through sectionRow: one line per slice, repeated by the Z ratio.
        Private Sub ShowSection()
            Dim w As Integer = slices(0).Width
            Dim h As Integer = Math.Max(1, CInt(slices.Count * ratio))
            Dim section As New Bitmap(w, h)
            For y As Integer = 0 To h - 1
                Dim slice As Bitmap = slices(Math.Min(slices.Count - 1, CInt(Math.Floor(y / ratio))))
                If sectionRow >= slice.Height Then Continue For
                For x As Integer = 0 To Math.Min(w, slice.Width) - 1
                    section.SetPixel(x, y, slice.GetPixel(x, sectionRow))
                Next
            Next
            Dim old As Image = sectionView.Image
            sectionView.Image = section
            If old IsNot Nothing Then old.Dispose()
        End Sub

    End Class

End Namespace
