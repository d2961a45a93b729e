' Stand-in for PolyImagePro's AxPolyImageProLib (the ImageBox2 ActiveX control as a Windows Forms
' control, and its mouse event arguments). The control holds one PolyImageProLib image (see
' PolyImagePro.vb) and paints it; MouseFunction 1 draws a selection rectangle, 2 drags the image.
Imports System.Drawing.Drawing2D
Imports PolyImageProLib

Namespace AxPolyImageProLib

    ''' <summary>Mouse event arguments: button 1 left, 2 right, 4 middle; shift 1 Shift, 2 Ctrl,
    ''' 4 Alt; x and y in pixels of the shown image.</summary>
    Public Class ImageBoxMouseEvent
        Public button As Short
        Public shift As Short
        Public x As Integer
        Public y As Integer

        Public Sub New(button As Short, shift As Short, x As Integer, y As Integer)
            Me.button = button
            Me.shift = shift
            Me.x = x
            Me.y = y
        End Sub
    End Class

    Public Class _IImageBox2Events_MouseDownEvent
        Inherits ImageBoxMouseEvent
        Public Sub New(button As Short, shift As Short, x As Integer, y As Integer)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _IImageBox2Events_MouseMoveEvent
        Inherits ImageBoxMouseEvent
        Public Sub New(button As Short, shift As Short, x As Integer, y As Integer)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _IImageBox2Events_MouseUpEvent
        Inherits ImageBoxMouseEvent
        Public Sub New(button As Short, shift As Short, x As Integer, y As Integer)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    Public Class _IImageBox2Events_DblClickEvent
        Inherits ImageBoxMouseEvent
        Public Sub New(button As Short, shift As Short, x As Integer, y As Integer)
            MyBase.New(button, shift, x, y)
        End Sub
    End Class

    ''' <summary>
    ''' Shows one image at its own size (centred when smaller than the control; shrunk to fit when
    ''' AutoscaleImage is on and it is larger), repainting only while RedrawEnabled is True.
    ''' </summary>
    Public Class AxImageBox2
        Inherits Control

        Private ReadOnly mImage As New ImageBox2Class
        Private mShown As Bitmap
        Private mDirty As Boolean
        Private mRedraw As Boolean = True
        Private mShownSize As Size
        Private mLastSize As Size
        Private mPan As Point
        Private mSel As Rectangle
        Private mDown As Boolean
        Private mDragging As Boolean
        Private mDownAt As Point
        Private mDownPan As Point

        Public Event DblClick(sender As Object, e As _IImageBox2Events_DblClickEvent)
        Public Event MouseDownEvent(sender As Object, e As _IImageBox2Events_MouseDownEvent)
        Public Event MouseMoveEvent(sender As Object, e As _IImageBox2Events_MouseMoveEvent)
        Public Event MouseUpEvent(sender As Object, e As _IImageBox2Events_MouseUpEvent)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.StandardDoubleClick, True)
        End Sub

        ''' <summary>What the left mouse button does: 1 selects a rectangle, 2 drags the image, 0
        ''' nothing. It starts at 1, what CheckTool sets while no tool is chosen.</summary>
        Public Property MouseFunction As MouseFunctionType = MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT

        ''' <summary>Shrink an image larger than the control to fit when painting.</summary>
        Public Property AutoscaleImage As Boolean

        ''' <summary>Interpolation for painting a shrunk image.</summary>
        Public Property DisplayModeEx As ResampleType = ResampleType.IPP_SMOOTH_EDGE_INTERPOLATE

        ''' <summary>While False the control keeps showing what it showed before.</summary>
        Public Property RedrawEnabled As Boolean
            Get
                Return mRedraw
            End Get
            Set(value As Boolean)
                mRedraw = value
                If value Then Changed()
            End Set
        End Property

        Public ReadOnly Property ImageWidth As Integer
            Get
                Return mImage.ImageWidth
            End Get
        End Property

        Public ReadOnly Property ImageHeight As Integer
            Get
                Return mImage.ImageHeight
            End Get
        End Property

        Public ReadOnly Property ImageBitsPerPixel As Integer
            Get
                Return mImage.ImageBitsPerPixel
            End Get
        End Property

        Public ReadOnly Property ImageIsValid As Boolean
            Get
                Return mImage.ImageIsValid
            End Get
        End Property

        Public ReadOnly Property ImageHasSelection As Boolean
            Get
                Return mImage.ImageIsValid AndAlso mSel.Width > 0 AndAlso mSel.Height > 0
            End Get
        End Property

        Public Sub LoadImage16(Data As Object, Width As Integer, Height As Integer, Optional Gray As Boolean = False)
            mImage.LoadImage16(Data, Width, Height, Gray)
            Changed()
        End Sub

        Public Function GetImage16() As Object
            Return mImage.GetImage16()
        End Function

        Public Sub Unload()
            mImage.Unload()
            mSel = Rectangle.Empty
            mPan = Point.Empty
            Changed()
        End Sub

        Public Sub OpResizeEx(Width As Integer, Height As Integer, Resample As ResampleType, Flags As Boolean)
            mImage.OpResizeEx(Width, Height, Resample, Flags)
            Changed()
        End Sub

        Public Function Save(FileName As String, Format As FormatType, Append As Boolean) As Boolean
            Return mImage.Save(FileName, Format, Append)
        End Function

        Public Function GetImageDC() As Long
            Return mImage.GetImageDC()
        End Function

        Public Sub ReleaseImageDC(hDC As Integer)
            mImage.ReleaseImageDC(hDC)
            Changed()
        End Sub

        ''' <summary>The selection's corners, in pixels of the shown image.</summary>
        Public Sub GetOpRectangle(ByRef Left As Integer, ByRef Top As Integer, ByRef Right As Integer, ByRef Bottom As Integer, Mode As Integer)
            Left = mSel.Left
            Top = mSel.Top
            Right = mSel.Right
            Bottom = mSel.Bottom
        End Sub

        Public Sub SetOpRectangle(Left As Integer, Top As Integer, Right As Integer, Bottom As Integer, Optional Mode As Integer = 0)
            mSel = ClipToImage(Rectangle.FromLTRB(Math.Min(Left, Right), Math.Min(Top, Bottom), Math.Max(Left, Right), Math.Max(Top, Bottom)))
            Invalidate()
        End Sub

        Private Function ClipToImage(r As Rectangle) As Rectangle
            Return Rectangle.Intersect(r, New Rectangle(0, 0, mImage.ImageWidth, mImage.ImageHeight))
        End Function

        Private Sub Changed()
            mDirty = True
            If mRedraw Then
                ' A new shown size (a crop, another image) drops the old selection.
                Dim s As New Size(mImage.ImageWidth, mImage.ImageHeight)
                If s <> mLastSize Then mSel = Rectangle.Empty
                mLastSize = s
                Invalidate()
            End If
        End Sub

        ' Where the shown image goes in the control, and its scale.
        Private Function ImageRect() As RectangleF
            Dim w As Double = mShownSize.Width, h As Double = mShownSize.Height
            Dim s As Double = 1
            If AutoscaleImage AndAlso w > 0 AndAlso h > 0 AndAlso (w > ClientSize.Width OrElse h > ClientSize.Height) Then
                s = Math.Min(ClientSize.Width / w, ClientSize.Height / h)
            End If
            Dim dw As Double = w * s, dh As Double = h * s
            Return New RectangleF(CSng((ClientSize.Width - dw) / 2 + mPan.X), CSng((ClientSize.Height - dh) / 2 + mPan.Y), CSng(dw), CSng(dh))
        End Function

        Private Function ToImage(p As Point) As Point
            Dim r As RectangleF = ImageRect()
            Dim s As Double = If(mShownSize.Width > 0, r.Width / mShownSize.Width, 1)
            If s <= 0 Then s = 1
            Return New Point(CInt(Math.Floor((p.X - r.X) / s)), CInt(Math.Floor((p.Y - r.Y) / s)))
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If mDirty AndAlso mRedraw Then
                If mShown IsNot Nothing Then mShown.Dispose()
                mShown = If(mImage.ImageIsValid, mImage.ToBitmap(), Nothing)
                mShownSize = If(mShown Is Nothing, Size.Empty, mShown.Size)
                mDirty = False
            End If
            If mShown Is Nothing Then Exit Sub
            Dim r As RectangleF = ImageRect()
            If r.Width = mShown.Width AndAlso r.Height = mShown.Height Then
                e.Graphics.DrawImageUnscaled(mShown, CInt(r.X), CInt(r.Y))
            Else
                e.Graphics.InterpolationMode = If(DisplayModeEx = ResampleType.PG_RESAMPLE_NEAREST OrElse DisplayModeEx = ResampleType.prLowQuality_Fast,
                    InterpolationMode.NearestNeighbor, InterpolationMode.HighQualityBicubic)
                e.Graphics.DrawImage(mShown, r)
            End If
            If ImageHasSelection Then
                Dim s As Single = r.Width / mShown.Width
                Using pn As New Pen(Color.White, 1)
                    pn.DashStyle = DashStyle.Dash
                    e.Graphics.DrawRectangle(Pens.Black, r.X + mSel.X * s, r.Y + mSel.Y * s, mSel.Width * s, mSel.Height * s)
                    e.Graphics.DrawRectangle(pn, r.X + mSel.X * s, r.Y + mSel.Y * s, mSel.Width * s, mSel.Height * s)
                End Using
            End If
        End Sub

        Private Shared Function ButtonCode(b As MouseButtons) As Short
            Dim n As Short = 0
            If (b And MouseButtons.Left) <> 0 Then n = n Or 1S
            If (b And MouseButtons.Right) <> 0 Then n = n Or 2S
            If (b And MouseButtons.Middle) <> 0 Then n = n Or 4S
            Return n
        End Function

        Private Shared Function ShiftCode() As Short
            Dim n As Short = 0
            If (Control.ModifierKeys And Keys.Shift) <> 0 Then n = n Or 1S
            If (Control.ModifierKeys And Keys.Control) <> 0 Then n = n Or 2S
            If (Control.ModifierKeys And Keys.Alt) <> 0 Then n = n Or 4S
            Return n
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim p As Point = ToImage(e.Location)
            If e.Button = MouseButtons.Left AndAlso mImage.ImageIsValid Then
                mDown = True
                mDragging = False
                mDownAt = e.Location
                mDownPan = mPan
            End If
            RaiseEvent MouseDownEvent(Me, New _IImageBox2Events_MouseDownEvent(ButtonCode(e.Button), ShiftCode(), p.X, p.Y))
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If mDown Then
                If Math.Abs(e.X - mDownAt.X) > 2 OrElse Math.Abs(e.Y - mDownAt.Y) > 2 Then mDragging = True
                If mDragging Then
                    If MouseFunction = MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT Then
                        Dim a As Point = ToImage(mDownAt), b As Point = ToImage(e.Location)
                        SetOpRectangle(a.X, a.Y, b.X, b.Y)
                    ElseIf MouseFunction = MouseFunctionType.IPC_SET_IMAGE_TRANSLATION Then
                        mPan = New Point(mDownPan.X + e.X - mDownAt.X, mDownPan.Y + e.Y - mDownAt.Y)
                        Invalidate()
                    End If
                End If
            End If
            Dim p As Point = ToImage(e.Location)
            RaiseEvent MouseMoveEvent(Me, New _IImageBox2Events_MouseMoveEvent(ButtonCode(e.Button), ShiftCode(), p.X, p.Y))
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim p As Point = ToImage(e.Location)
            If mDown AndAlso e.Button = MouseButtons.Left Then
                ' A click (no drag) outside the selection drops it; inside it keeps it, so a
                ' double click on the selection still finds it.
                If Not mDragging AndAlso MouseFunction = MouseFunctionType.IPC_SET_IMAGE_SELECT_RECT AndAlso Not mSel.Contains(p) Then
                    mSel = Rectangle.Empty
                    Invalidate()
                End If
                mDown = False
                mDragging = False
            End If
            RaiseEvent MouseUpEvent(Me, New _IImageBox2Events_MouseUpEvent(ButtonCode(e.Button), ShiftCode(), p.X, p.Y))
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            Dim p As Point = ToImage(PointToClient(Control.MousePosition))
            RaiseEvent DblClick(Me, New _IImageBox2Events_DblClickEvent(ButtonCode(Control.MouseButtons), ShiftCode(), p.X, p.Y))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso mShown IsNot Nothing Then
                mShown.Dispose()
                mShown = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
