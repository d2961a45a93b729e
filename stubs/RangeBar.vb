' Stand-in for the Zzzz range bar control (Zzzz.ZzzzRangeBar), which can't be had here.
' A horizontal scale from TotalMinimum to TotalMaximum with DivisionNum ticks, the chosen
' range RangeMinimum to RangeMaximum drawn on it, and a handle at each end. Dragging a handle
' sets the new value and raises RangeChanging.

Namespace Zzzz

    Public Class ZzzzRangeBar
        Inherits Control

        Private Const HandleWidth As Integer = 8

        Private nTotalMinimum As Integer = 0
        Private nTotalMaximum As Integer = 100
        Private nRangeMinimum As Integer = 0
        Private nRangeMaximum As Integer = 100
        Private nDivisionNum As Integer = 10
        ' 0: no drag, 1: the lower handle, 2: the upper handle.
        Private nDrag As Integer = 0

        ''' <summary>Raised while a handle is dragged, after the new value is set.</summary>
        Public Event RangeChanging As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public Property TotalMinimum As Integer
            Get
                Return nTotalMinimum
            End Get
            Set(value As Integer)
                nTotalMinimum = value
                Invalidate()
            End Set
        End Property

        Public Property TotalMaximum As Integer
            Get
                Return nTotalMaximum
            End Get
            Set(value As Integer)
                nTotalMaximum = value
                Invalidate()
            End Set
        End Property

        ' The range is read back inside the scale. The value set is kept as given, because the
        ' program may set a range before the scale that holds it.
        Public Property RangeMinimum As Integer
            Get
                Return Math.Max(nTotalMinimum, Math.Min(nRangeMinimum, nTotalMaximum))
            End Get
            Set(value As Integer)
                nRangeMinimum = value
                Invalidate()
            End Set
        End Property

        Public Property RangeMaximum As Integer
            Get
                Return Math.Max(nTotalMinimum, Math.Min(nRangeMaximum, nTotalMaximum))
            End Get
            Set(value As Integer)
                nRangeMaximum = value
                Invalidate()
            End Set
        End Property

        Public Property DivisionNum As Integer
            Get
                Return nDivisionNum
            End Get
            Set(value As Integer)
                nDivisionNum = value
                Invalidate()
            End Set
        End Property

        ' Pixel position of a value on the scale, between the half handles at both ends.
        Private Function ValueToX(value As Integer) As Integer
            Dim span As Double = nTotalMaximum - nTotalMinimum
            If span <= 0 Then Return HandleWidth \ 2
            Return HandleWidth \ 2 + CInt((value - nTotalMinimum) / span * (Width - HandleWidth))
        End Function

        Private Function XToValue(x As Integer) As Integer
            If Width <= HandleWidth Then Return nTotalMinimum
            Dim v As Integer = nTotalMinimum + CInt((x - HandleWidth \ 2) / (Width - HandleWidth) * (nTotalMaximum - nTotalMinimum))
            Return Math.Max(nTotalMinimum, Math.Min(v, nTotalMaximum))
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            Dim barTop As Integer = 2
            Dim barHeight As Integer = Math.Max(4, Height \ 2 - 2)
            Dim x0 As Integer = ValueToX(nTotalMinimum)
            Dim x1 As Integer = ValueToX(nTotalMaximum)
            ' The scale, the chosen range on it and its ticks below.
            g.FillRectangle(Brushes.White, x0, barTop, x1 - x0, barHeight)
            Dim r0 As Integer = ValueToX(RangeMinimum)
            Dim r1 As Integer = ValueToX(RangeMaximum)
            g.FillRectangle(Brushes.SteelBlue, r0, barTop, r1 - r0, barHeight)
            g.DrawRectangle(Pens.Gray, x0, barTop, x1 - x0, barHeight)
            If nDivisionNum > 0 Then
                For i As Integer = 0 To nDivisionNum
                    Dim tx As Integer = x0 + CInt(i * (x1 - x0) / nDivisionNum)
                    Dim tickLength As Integer = If(i Mod 5 = 0, 4, 2)
                    g.DrawLine(Pens.Gray, tx, barTop + barHeight + 1, tx, barTop + barHeight + 1 + tickLength)
                Next
            End If
            ' The two handles.
            For Each hx As Integer In New Integer() {r0, r1}
                Dim rc As New Rectangle(hx - HandleWidth \ 2, 0, HandleWidth, barHeight + 4)
                g.FillRectangle(SystemBrushes.Control, rc)
                g.DrawRectangle(Pens.Black, rc)
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            ' Focus brings the mouse wheel here.
            Focus()
            If e.Button <> MouseButtons.Left Then Return
            ' The nearer handle is taken; when both sit on the same spot, the side clicked decides.
            Dim d0 As Integer = Math.Abs(e.X - ValueToX(RangeMinimum))
            Dim d1 As Integer = Math.Abs(e.X - ValueToX(RangeMaximum))
            If d0 < d1 OrElse (d0 = d1 AndAlso e.X < ValueToX(RangeMinimum)) Then
                nDrag = 1
            Else
                nDrag = 2
            End If
            MoveHandle(e.X)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If nDrag <> 0 Then MoveHandle(e.X)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            nDrag = 0
        End Sub

        ' Moves the dragged handle to x, keeping the lower end at or below the upper end.
        Private Sub MoveHandle(x As Integer)
            Dim v As Integer = XToValue(x)
            If nDrag = 1 Then
                v = Math.Min(v, RangeMaximum)
                If v = RangeMinimum Then Return
                nRangeMinimum = v
            Else
                v = Math.Max(v, RangeMinimum)
                If v = RangeMaximum Then Return
                nRangeMaximum = v
            End If
            Invalidate()
            RaiseEvent RangeChanging(Me, EventArgs.Empty)
        End Sub

    End Class

End Namespace
