Imports AxPolyImageProLib

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Readies imInfo for a new image: every field is cleared, Channel holds the six channels
    ''' (index 1 to 6) and Dimension the indices 1 to 5 that TreeView1_AfterSelect fills. Index 0
    ''' of both stays empty, so DimensionTime and DimensionZ of 0 mean "none". What belongs to the
    ''' previous image (crop, frame position, shown images, status texts) is cleared as well.
    ''' </summary>
    Private Sub Init()
        imInfo = imInfoInit
        ReDim imInfo.Channel(MaxChannels)
        ReDim imInfo.Dimension(5)

        ' No crop is carried over to another image.
        CurCrop.Enabled = False
        CurCrop.isSet = False
        CurCrop.Size = Rectangle.Empty
        CheckBoxCrop.Checked = False
        CheckBoxCrop.Visible = False

        ' -1 means no frames are loaded.
        CurPos = 0
        CurStep = 0
        CurMax = -1

        imX.Unload()
        imCh1.Unload()
        imCh2.Unload()
        imCh3.Unload()
        imCh4.Unload()
        imCh5.Unload()
        imCh6.Unload()
        imXS.Unload()

        ToolStripStatusLabelImage.Text = ""
        ToolStripStatusLabelNumber.Text = ""
        ToolStripStatusLabelTime.Text = ""
        ToolStripStatusLabelRelativeTimeSeconds.Text = ""
        ToolStripStatusLabelRelativeTimeMinutes.Text = ""
        ToolStripStatusLabelRelativeTimeHours.Text = ""
        LabelInfo.Text = ""
        LabelInfo.Tag = Nothing
    End Sub

    ''' <summary>
    ''' Sizes the arrays that the loaders fill for the selected image's width and height. Channel
    ''' 1's resolution picks the set: 8-bit gives one byte per pixel in imSChannel1-6, anything
    ''' wider two bytes in imS16Channel1-6 (32-bit ICS data is converted to 16-bit on loading).
    ''' The loaders read imReadInBytes.Count bytes a plane, so it is sized to one plane too, and
    ''' for 16-bit data imTemp16, the Z projections' scratch plane.
    ''' </summary>
    Private Sub SetMemory()
        Dim w As Long = imInfo.Dimension(1).NumberOfElements
        Dim h As Long = imInfo.Dimension(2).NumberOfElements

        If imInfo.Channel(1).Resolution = 8 Then
            ReDim imReadInBytes(CInt(w * h - 1))
        Else
            ReDim imReadInBytes(CInt(w * h * 2 - 1))
            ReDim imTemp16(CInt(w * h - 1))
        End If

        For ch As Long = 1 To imInfo.Channels
            If imInfo.Channel(1).Resolution = 8 Then
                Select Case ch
                    Case 1
                        ReDim imSChannel1(CInt(w * h - 1))
                    Case 2
                        ReDim imSChannel2(CInt(w * h - 1))
                    Case 3
                        ReDim imSChannel3(CInt(w * h - 1))
                    Case 4
                        ReDim imSChannel4(CInt(w * h - 1))
                    Case 5
                        ReDim imSChannel5(CInt(w * h - 1))
                    Case 6
                        ReDim imSChannel6(CInt(w * h - 1))
                End Select
            Else
                Select Case ch
                    Case 1
                        ReDim imS16Channel1(CInt(w * h - 1))
                    Case 2
                        ReDim imS16Channel2(CInt(w * h - 1))
                    Case 3
                        ReDim imS16Channel3(CInt(w * h - 1))
                    Case 4
                        ReDim imS16Channel4(CInt(w * h - 1))
                    Case 5
                        ReDim imS16Channel5(CInt(w * h - 1))
                    Case 6
                        ReDim imS16Channel6(CInt(w * h - 1))
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sizes the display arrays to the full image again: one value per pixel for each channel,
    ''' three (blue, green, red) for each channel's colour image and for the overlay. Cropping in
    ''' ShowImages and RedrawImages shrinks them, so LoadImages calls this first. It runs on the
    ''' background worker, so it touches no control. Channel 1's resolution picks the 8 or 16-bit
    ''' set, as the copy in LoadImages does.
    ''' </summary>
    Private Sub ResetMemory()
        Dim n As Long = imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements

        If imInfo.Channel(1).Resolution = 8 Then
            ReDim imOverlay(CInt(n * 3 - 1))
        Else
            ReDim im16Overlay(CInt(n * 3 - 1))
        End If

        For ch As Long = 1 To imInfo.Channels
            If imInfo.Channel(1).Resolution = 8 Then
                Select Case ch
                    Case 1
                        ReDim imChannel1(CInt(n - 1))
                        ReDim imBGR1(CInt(n * 3 - 1))
                    Case 2
                        ReDim imChannel2(CInt(n - 1))
                        ReDim imBGR2(CInt(n * 3 - 1))
                    Case 3
                        ReDim imChannel3(CInt(n - 1))
                        ReDim imBGR3(CInt(n * 3 - 1))
                    Case 4
                        ReDim imChannel4(CInt(n - 1))
                        ReDim imBGR4(CInt(n * 3 - 1))
                    Case 5
                        ReDim imChannel5(CInt(n - 1))
                        ReDim imBGR5(CInt(n * 3 - 1))
                    Case 6
                        ReDim imChannel6(CInt(n - 1))
                        ReDim imBGR6(CInt(n * 3 - 1))
                End Select
            Else
                Select Case ch
                    Case 1
                        ReDim im16Channel1(CInt(n - 1))
                        ReDim im16BGR1(CInt(n * 3 - 1))
                    Case 2
                        ReDim im16Channel2(CInt(n - 1))
                        ReDim im16BGR2(CInt(n * 3 - 1))
                    Case 3
                        ReDim im16Channel3(CInt(n - 1))
                        ReDim im16BGR3(CInt(n * 3 - 1))
                    Case 4
                        ReDim im16Channel4(CInt(n - 1))
                        ReDim im16BGR4(CInt(n * 3 - 1))
                    Case 5
                        ReDim im16Channel5(CInt(n - 1))
                        ReDim im16BGR5(CInt(n * 3 - 1))
                    Case 6
                        ReDim im16Channel6(CInt(n - 1))
                        ReDim im16BGR6(CInt(n * 3 - 1))
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the control rows of channels 1 to imInfo.Channels and hides the others. A hidden row
    ''' is unchecked, because the loaders and ShowImages work on every checked channel, and its
    ''' viewer is hidden, since ShowImChannels lays out channels 1 to imInfo.Channels only; a row that
    ''' comes into view is checked, while a row already in view keeps its check. Each shown row's
    ''' colour strip in PictureBoxLUTn is drawn from LUT(n), through the same table that colours
    ''' the image (opBGRChannel8 on the levels 0 to 255).
    ''' </summary>
    Private Sub ShowChannels()
        Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        Dim pb() As PictureBox = {PictureBoxLUT1, PictureBoxLUT2, PictureBoxLUT3, PictureBoxLUT4, PictureBoxLUT5, PictureBoxLUT6}
        Dim rb() As Zzzz.ZzzzRangeBar = {RangeBar1, RangeBar2, RangeBar3, RangeBar4, RangeBar5, RangeBar6}
        Dim btRange() As Button = {ButtonRange1, ButtonRange2, ButtonRange3, ButtonRange4, ButtonRange5, ButtonRange6}
        Dim btGamma() As Button = {ButtonGamma1, ButtonGamma2, ButtonGamma3, ButtonGamma4, ButtonGamma5, ButtonGamma6}
        Dim tbGamma() As TrackBar = {TrackBarGammaCh1, TrackBarGammaCh2, TrackBarGammaCh3, TrackBarGammaCh4, TrackBarGammaCh5, TrackBarGammaCh6}
        Dim levels(255) As Byte

        For i As Integer = 0 To 255
            levels(i) = CByte(i)
        Next

        For ch As Integer = 1 To MaxChannels
            Dim bShow As Boolean = (ch <= imInfo.Channels)

            If bShow Then
                If Not cb(ch - 1).Visible Then cb(ch - 1).Checked = True

                ' imLUTtemp receives 256 blue, green, red triples; a strip pixel at x shows level
                ' x * 256 \ width, so the strip runs from level 0 on the left to 255 on the right.
                opBGRChannel8(levels, imLUTtemp, LUT(ch))
                Dim bmp As New Bitmap(pb(ch - 1).Width, pb(ch - 1).Height)
                Using g As Graphics = Graphics.FromImage(bmp)
                    For x As Integer = 0 To bmp.Width - 1
                        Dim level As Integer = x * 256 \ bmp.Width
                        Using pn As New Pen(Color.FromArgb(imLUTtemp(3 * level + 2), imLUTtemp(3 * level + 1), imLUTtemp(3 * level)))
                            g.DrawLine(pn, x, 0, x, bmp.Height)
                        End Using
                    Next
                End Using
                pb(ch - 1).Image = bmp
            Else
                ' Its viewer is put away as ShowImChannels puts away an unchecked channel's.
                cb(ch - 1).Checked = False
                SetImChLocation(ch, New Rectangle(imX.Location, imX.Size), False)
            End If

            cb(ch - 1).Visible = bShow
            pb(ch - 1).Visible = bShow
            rb(ch - 1).Visible = bShow
            btRange(ch - 1).Visible = bShow
            btGamma(ch - 1).Visible = bShow
            tbGamma(ch - 1).Visible = bShow
        Next
    End Sub

    ''' <summary>
    ''' Places the viewer of channel ch (1 to 6) on r and shows or hides it. ShowImChannels lays
    ''' the viewers out with it.
    ''' </summary>
    Private Sub SetImChLocation(ByVal ch As Long, ByVal r As Rectangle, ByVal bVisible As Boolean)
        Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}

        im(ch - 1).SetBounds(r.X, r.Y, r.Width, r.Height)
        im(ch - 1).Visible = bVisible
    End Sub

    ''' <summary>
    ''' Stores the current image's display settings in its database, under the names that
    ''' TreeView1_AfterSelect reads back: Ch1min, Ch1max to Ch6min, Ch6max, the ranges of the six
    ''' range bars. The callers run it while imInfo still describes that image and its database is
    ''' still the open one.
    ''' </summary>
    Private Sub SettingsDisplaySave()
        Dim rb() As Zzzz.ZzzzRangeBar = {RangeBar1, RangeBar2, RangeBar3, RangeBar4, RangeBar5, RangeBar6}

        For ch As Integer = 1 To MaxChannels
            SetSettingNumber("Ch" & ch & "min", rb(ch - 1).RangeMinimum)
            SetSettingNumber("Ch" & ch & "max", rb(ch - 1).RangeMaximum)
        Next
    End Sub

    ''' <summary>
    ''' The colour the area overlay is painted with. Setting 1 is green, 2 is blue and any other
    ''' value red, as DrawBrush paints the brush.
    ''' </summary>
    Private ReadOnly Property cBrushColor As Color
        Get
            Select Case My.Settings.AreaBrushColor
                Case 1
                    Return Color.Green
                Case 2
                    Return Color.Blue
                Case Else
                    Return Color.Red
            End Select
        End Get
    End Property

    ''' <summary>
    ''' LabelInfo shows the hours of the current frame and keeps the bare number in its Tag (set
    ''' by ShowImages). A click puts that number on the clipboard, as the setting
    ''' LivePositionOnClipboard does on every frame.
    ''' </summary>
    Private Sub LabelInfo_Click(sender As Object, e As EventArgs) Handles LabelInfo.Click
        ' The Tag is empty until a frame's hours are shown, and the clipboard takes no empty text.
        If LabelInfo.Tag IsNot Nothing Then My.Computer.Clipboard.SetText(LabelInfo.Tag)
    End Sub

End Class
