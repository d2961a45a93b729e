' Stand-in for the colour picker combo box of ColorPickerLib (ColorPickerLib.gColorComboBox),
' which can't be had here. A drop-down list of the named colours, each drawn with its swatch.

Namespace ColorPickerLib

    Public Class gColorComboBox
        Inherits ComboBox

        Public Sub New()
            DrawMode = DrawMode.OwnerDrawFixed
            DropDownStyle = ComboBoxStyle.DropDownList
            For Each c As KnownColor In [Enum].GetValues(GetType(KnownColor))
                If Not Color.FromKnownColor(c).IsSystemColor Then Items.Add(Color.FromKnownColor(c))
            Next
        End Sub

        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 Then
                Dim c As Color = CType(Items(e.Index), Color)
                Dim swatch As New Rectangle(e.Bounds.X + 2, e.Bounds.Y + 2, 20, e.Bounds.Height - 4)
                Using b As New SolidBrush(c)
                    e.Graphics.FillRectangle(b, swatch)
                End Using
                e.Graphics.DrawRectangle(Pens.Black, swatch)
                Using b As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(c.Name, e.Font, b, e.Bounds.X + 26, e.Bounds.Y)
                End Using
            End If
            e.DrawFocusRectangle()
        End Sub

    End Class

End Namespace
