Imports System.Drawing.Drawing2D
Imports PolyImageProLib

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "imageEvents"
    ''' <summary>
    ''' The overlay box passes itself to the same shared handlers as the channel boxes, so the tools
    ''' and the crop work in overlay mode too.
    ''' </summary>
    Private Sub imX_DblClick(ByVal sender As Object, ByVal e As AxPolyImageProLib._IImageBox2Events_DblClickEvent) Handles imX.DblClick
        imDblClick(imX)
    End Sub

    Private Sub imX_MouseDownEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent) Handles imX.MouseDownEvent
        ImMouseDown(imX, e)
    End Sub

    Private Sub imX_MouseMoveEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent) Handles imX.MouseMoveEvent
        ImMouseMove(imX, e)
    End Sub

    Private Sub imX_MouseUpEvent(sender As Object, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent) Handles imX.MouseUpEvent
        ImMouseUp(imX, e)
    End Sub

    ''' <summary>
    ''' A left press with the area tool starts a brush stroke. The dab goes onto the shown image
    ''' (DrawBrush, screen pixels) and into the area mask imXS (DrawBrushArea, image pixels of the
    ''' full frame). TimerMouseUp then watches the button and ends the stroke with a redraw, in which
    ''' DrawArea saves and counts the mask. With no tool the box's own selection does the work.
    ''' </summary>
    Private Sub ImMouseDown(imBox As AxPolyImageProLib.AxImageBox2, e As AxPolyImageProLib._IImageBox2Events_MouseDownEvent)
        If imBox.ImageIsValid Then
            If CurTool = "area" And e.button = PolyImageProMouseButton.LeftMouseButton Then
                mDown = True
                Dim p As Point = ImagePixel(e.x, e.y)
                DrawBrush(e.x, e.y, RadioButtonARemove.Checked)
                DrawBrushArea(p.X, p.Y, RadioButtonARemove.Checked)
                TimerMouseUp.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' While the stroke lasts (mDown, cleared by TimerMouseUp_Tick), every move paints or erases
    ''' one more dab of the brush.
    ''' </summary>
    Private Sub ImMouseMove(imBox As AxPolyImageProLib.AxImageBox2, e As AxPolyImageProLib._IImageBox2Events_MouseMoveEvent)
        If imBox.ImageIsValid Then
            If CurTool = "area" And mDown Then
                Dim p As Point = ImagePixel(e.x, e.y)
                DrawBrush(e.x, e.y, RadioButtonARemove.Checked)
                DrawBrushArea(p.X, p.Y, RadioButtonARemove.Checked)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left click with the count tool adds a spot of class CurClass at the image pixel under the
    ''' mouse, or with Remove checked removes the spot of that class found there. The redraw then
    ''' brings the circles, the labels and the graph up to date.
    ''' </summary>
    Private Sub ImMouseUp(imBox As AxPolyImageProLib.AxImageBox2, e As AxPolyImageProLib._IImageBox2Events_MouseUpEvent)
        If imBox.ImageIsValid Then
            If CurTool = "count" And e.button = PolyImageProMouseButton.LeftMouseButton Then
                ' Spots are stored in image pixels of the full frame, as DrawSpots reads them.
                Dim p As Point = ImagePixel(e.x, e.y)
                If RadioButtonCRemove.Checked Then
                    ' FindSpotXY gives -1 when no spot of the class lies within the circle radius.
                    Dim id As Integer = FindSpotXY(CurPos, CurClass, p.X, p.Y)
                    If id <> -1 Then RemoveSpot(id)
                Else
                    InsertSpot(CurPos, CurClass, p.X, p.Y)
                    ' The circle shows at once; the redraw below draws it again with the others.
                    DrawSpot(e.x, e.y)
                End If
                Redraw(True, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The image pixel of the full frame under a shown position: divided by CurZoom, and while
    ''' cropping shifted by the crop's offset, because spots and the area mask cover the whole frame.
    ''' </summary>
    Private Function ImagePixel(x As Integer, y As Integer) As Point
        Dim p As New Point(Int(x / CurZoom), Int(y / CurZoom))
        If CurCrop.Enabled Then p.Offset(CurCrop.Size.X, CurCrop.Size.Y)
        Return p
    End Function
#End Region

    ''' <summary>
    ''' Draws the measurements stored for the current frame on the box, while the measure tool or
    ''' CheckBoxViewMeasurements is on. Like spots, they are stored in image pixels and are scaled
    ''' by CurZoom and shifted by the crop. sType holds the ObjectModeType number of the tool that
    ''' made the measurement, and sValue its text or value ("N/A" when it has none).
    ''' </summary>
    Private Sub DrawM(ByVal im As AxPolyImageProLib.AxImageBox2)
        If CurTool = "measure" Or CheckBoxViewMeasurements.Checked Then
            GetMList(CurPos)

            Dim mDC As Long = im.GetImageDC
            Dim g As Graphics = Graphics.FromHdc(CType(mDC, IntPtr))
            For Each m As MeasureType In MeasureList
                Dim x1 As Integer = CInt(m.X1 * CurZoom)
                Dim y1 As Integer = CInt(m.Y1 * CurZoom)
                Dim x2 As Integer = CInt(m.X2 * CurZoom)
                Dim y2 As Integer = CInt(m.Y2 * CurZoom)
                If CurCrop.Enabled Then
                    x1 = CInt(x1 - (CurCrop.Size.X * CurZoom))
                    y1 = CInt(y1 - (CurCrop.Size.Y * CurZoom))
                    x2 = CInt(x2 - (CurCrop.Size.X * CurZoom))
                    y2 = CInt(y2 - (CurCrop.Size.Y * CurZoom))
                End If
                ' sColor is a Win32 colour value, as in DrawEllipse.
                Dim pn As New Pen(ColorTranslator.FromWin32(CInt(m.sColor)), m.sLineWidth)
                ' Rectangles and ellipses are drawn from their top-left corner, whichever way the
                ' corners were stored.
                Dim rect As New Rectangle(Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
                Dim tx As Integer = x2
                Dim ty As Integer = y2
                Select Case CInt(Val(m.sType))
                    Case ObjectModeType.LineMode
                        g.DrawLine(pn, x1, y1, x2, y2)
                    Case ObjectModeType.ArrowMode
                        pn.CustomEndCap = New AdjustableArrowCap(4, 4)
                        g.DrawLine(pn, x1, y1, x2, y2)
                    Case ObjectModeType.RectangleMode
                        g.DrawRectangle(pn, rect)
                    Case ObjectModeType.EllipseMode
                        g.DrawEllipse(pn, rect)
                    Case ObjectModeType.TextMode
                        tx = x1
                        ty = y1
                End Select
                ' The text or value is written at the end point, or where a text was placed.
                If m.sValue <> "N/A" Then
                    Dim fnt As New Font(FontFamily.GenericSansSerif, m.sTextSize)
                    Dim br As New SolidBrush(pn.Color)
                    g.DrawString(m.sValue, fnt, br, tx, ty)
                    br.Dispose()
                    fnt.Dispose()
                End If
                pn.Dispose()
            Next
            g.Dispose()
            im.ReleaseImageDC(CType(mDC, Integer))
        End If
    End Sub
End Class
