' Renders the loaded multi-channel image either into up to six per-channel panes (imCh1 to imCh6)
' or into one combined overlay pane (imX). Each pane is loaded at crop or full size, scaled by the
' zoom trackbar or shrunk to fit its pane, and then given its area, spot and M drawings before the
' chart is refreshed. ShowImChannels tiles the checked channel panes inside imX's rectangle. The
' event handlers change shared state such as CurPos, CurStep, CurTool and mDown, then call Redraw.
' Pane redraw is switched off while a pane is rebuilt and set back to EnableRedraw afterwards.
Imports System.Windows.Forms.DataVisualization.Charting
Imports PolyImageProLib

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing unless imInfo is valid. Each channel block loads its own buffer, records the
    ''' loaded width in CurZoom, resizes, then turns CurZoom into a displayed-to-loaded width ratio.
    ''' Because CurZoom is overwritten per pane, the zoom label reflects the last pane processed.
    ''' </summary>
    Private Sub RedrawImages()
        If imInfo.Valid = False Then
            Exit Sub
        End If

        ' cb is zero-based, so cb(0) controls channel 1 and imCh1.
        Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        Dim rstype As ResampleType

        ' The interpolation checkbox only affects the explicit zoom path; the shrink-to-fit path
        ' always uses prLowQuality_Fast.
        If CheckBoxZoomInterpolation.Checked Then
            rstype = ResampleType.prHighQuality_Fast
        Else
            rstype = ResampleType.prLowQuality_Fast
        End If

        ' Full image size, taken from dimensions 1 and 2. It is kept in FullSizeX/Y so each
        ' pane can start again from it.
        Dim CropX As Int64 = imInfo.Dimension(1).NumberOfElements
        Dim CropY As Int64 = imInfo.Dimension(2).NumberOfElements

        ' CropX/CropY are reused below as fit-to-pane target sizes, so these copies let every
        ' later pane reset to the real image size.
        Dim FullSizeX As Int64 = CropX
        Dim FullSizeY As Int64 = CropY

        ' With an active crop, the buffers are loaded at the crop's dimensions instead of the full
        ' image size.
        If CurCrop.Enabled = True Then
            CropX = CurCrop.Size.Width
            CropY = CurCrop.Size.Height
        End If

        If CheckBoxOverlay.Checked = False Then

            If cb(0).Checked = True Then
                ' Redraw is suspended while the pane is loaded, annotated and resized, and
                ' restored to EnableRedraw at the end of the block.
                imCh1.RedrawEnabled = False
                ' A channel Resolution of 8 selects the 8-bit buffer; any other value uses the
                ' 16-bit one. Both go through LoadImage16.
                If imInfo.Channel(1).Resolution = 8 Then
                    imCh1.LoadImage16(imBGR1, CropX, CropY, False)
                Else
                    imCh1.LoadImage16(im16BGR1, CropX, CropY, False)
                End If

                ' Holds the width at load size so the ratio after any resize can be taken.
                CurZoom = imCh1.ImageWidth

                ' DrawArea runs before any resize, while the pane still holds the image at its
                ' loaded size; DrawSpots and DrawM run after it.
                DrawArea(imCh1)

                ' Explicit zoom is used only when the zoom box is checked and the trackbar is off
                ' 100; otherwise the image is at most shrunk to fit.
                If TrackBarZoom.Value <> 100 And CheckBoxZoom.Checked = True Then

                    ' Clamps the zoom so the image does not reach the pane edge. Example: image
                    ' 800 wide, pane 600, trackbar 150 gives 1200 ≥ 600, so Value becomes
                    ' 100*600/800 = 75. The height check then uses the reduced value.
                    If imCh1.ImageWidth * (TrackBarZoom.Value / 100) >= imCh1.Width Then TrackBarZoom.Value = 100 * (imCh1.Width / imCh1.ImageWidth)
                    If imCh1.ImageHeight * (TrackBarZoom.Value / 100) >= imCh1.Height Then TrackBarZoom.Value = 100 * (imCh1.Height / imCh1.ImageHeight)

                    ' Target sizes are forced even. Example at 75% of 801: 600.75 is rounded to
                    ' 601 by the \ operator, 601 \ 2 = 300, doubled to 600.
                    imCh1.OpResizeEx(2 * (imCh1.ImageWidth * (TrackBarZoom.Value / 100) \ 2), 2 * (imCh1.ImageHeight * (TrackBarZoom.Value / 100) \ 2), rstype, False)

                Else

                    ' Only images larger than the pane in either direction are shrunk; smaller
                    ' ones stay at their loaded size, so this path never enlarges.
                    If imCh1.ImageWidth > imCh1.Width Or imCh1.ImageHeight > imCh1.Height Then
                        ' First fits the pane width and derives an even height from the aspect
                        ' ratio. Example: image 1000x800, pane 500x300 gives 500 by 400.
                        CropX = 2 * (imCh1.Width \ 2)
                        CropY = 2 * ((imCh1.Width * imCh1.ImageHeight / imCh1.ImageWidth) \ 2)

                        ' If the derived height overflows, fit the height instead. Continuing the
                        ' example: 300 high, and 300*1000/800 = 375 gives 2*(375\2) = 374, so
                        ' 374x300.
                        If CropY > imCh1.Height Then
                            CropY = 2 * (imCh1.Height \ 2)
                            CropX = 2 * ((imCh1.Height * imCh1.ImageWidth / imCh1.ImageHeight) \ 2)
                        End If

                        imCh1.OpResizeEx(CropX, CropY, ResampleType.prLowQuality_Fast, False)
                    End If

                End If

                ' Example: 374 shown over 1000 loaded gives 0.374, displayed as 37%.
                CurZoom = (imCh1.ImageWidth / CurZoom)

                DrawSpots(imCh1)
                DrawM(imCh1)

                ' Restored to EnableRedraw rather than True, so redraw stays off if EnableRedraw
                ' is False.
                imCh1.RedrawEnabled = EnableRedraw
            Else
                ' Unchecked channels have their pane emptied.
                imCh1.Unload()
            End If

            If cb(1).Checked = True Then
                ' Resets the size because the previous pane's fit step may have overwritten
                ' CropX/CropY; the rest of this block repeats the channel 1 sequence.
                CropX = FullSizeX
                CropY = FullSizeY
                If CurCrop.Enabled = True Then
                    CropX = CurCrop.Size.Width
                    CropY = CurCrop.Size.Height
                End If

                imCh2.RedrawEnabled = False
                If imInfo.Channel(2).Resolution = 8 Then
                    imCh2.LoadImage16(imBGR2, CropX, CropY, False)
                Else
                    imCh2.LoadImage16(im16BGR2, CropX, CropY, False)
                End If

                CurZoom = imCh2.ImageWidth

                DrawArea(imCh2)

                If TrackBarZoom.Value <> 100 And CheckBoxZoom.Checked = True Then

                    ' A trackbar value lowered by an earlier pane's clamp is where this pane
                    ' starts; earlier panes are not resized again in this call.
                    If imCh2.ImageWidth * (TrackBarZoom.Value / 100) >= imCh2.Width Then TrackBarZoom.Value = 100 * (imCh2.Width / imCh2.ImageWidth)
                    If imCh2.ImageHeight * (TrackBarZoom.Value / 100) >= imCh2.Height Then TrackBarZoom.Value = 100 * (imCh2.Height / imCh2.ImageHeight)

                    imCh2.OpResizeEx(2 * (imCh2.ImageWidth * (TrackBarZoom.Value / 100) \ 2), 2 * (imCh2.ImageHeight * (TrackBarZoom.Value / 100) \ 2), rstype, False)

                Else

                    If imCh2.ImageWidth > imCh2.Width Or imCh2.ImageHeight > imCh2.Height Then
                        CropX = 2 * (imCh2.Width \ 2)
                        CropY = 2 * ((imCh2.Width * imCh2.ImageHeight / imCh2.ImageWidth) \ 2)

                        If CropY > imCh2.Height Then
                            CropY = 2 * (imCh2.Height \ 2)
                            CropX = 2 * ((imCh2.Height * imCh2.ImageWidth / imCh2.ImageHeight) \ 2)
                        End If

                        imCh2.OpResizeEx(CropX, CropY, ResampleType.prLowQuality_Fast, False)
                    End If

                End If

                ' Overwrites the ratio left by channel 1; only the last checked pane's ratio
                ' reaches the label.
                CurZoom = (imCh2.ImageWidth / CurZoom)

                DrawSpots(imCh2)
                DrawM(imCh2)

                imCh2.RedrawEnabled = EnableRedraw
            Else
                imCh2.Unload()
            End If

            If cb(2).Checked = True Then
                CropX = FullSizeX
                CropY = FullSizeY
                If CurCrop.Enabled = True Then
                    CropX = CurCrop.Size.Width
                    CropY = CurCrop.Size.Height
                End If

                imCh3.RedrawEnabled = False
                ' imInfo.Channel is indexed from 1, matching the pane number.
                If imInfo.Channel(3).Resolution = 8 Then
                    imCh3.LoadImage16(imBGR3, CropX, CropY, False)
                Else
                    imCh3.LoadImage16(im16BGR3, CropX, CropY, False)
                End If

                CurZoom = imCh3.ImageWidth

                DrawArea(imCh3)

                If TrackBarZoom.Value <> 100 And CheckBoxZoom.Checked = True Then

                    If imCh3.ImageWidth * (TrackBarZoom.Value / 100) >= imCh3.Width Then TrackBarZoom.Value = 100 * (imCh3.Width / imCh3.ImageWidth)
                    If imCh3.ImageHeight * (TrackBarZoom.Value / 100) >= imCh3.Height Then TrackBarZoom.Value = 100 * (imCh3.Height / imCh3.ImageHeight)

                    imCh3.OpResizeEx(2 * (imCh3.ImageWidth * (TrackBarZoom.Value / 100) \ 2), 2 * (imCh3.ImageHeight * (TrackBarZoom.Value / 100) \ 2), rstype, False)

                Else

                    If imCh3.ImageWidth > imCh3.Width Or imCh3.ImageHeight > imCh3.Height Then
                        CropX = 2 * (imCh3.Width \ 2)
                        CropY = 2 * ((imCh3.Width * imCh3.ImageHeight / imCh3.ImageWidth) \ 2)

                        If CropY > imCh3.Height Then
                            CropY = 2 * (imCh3.Height \ 2)
                            CropX = 2 * ((imCh3.Height * imCh3.ImageWidth / imCh3.ImageHeight) \ 2)
                        End If

                        imCh3.OpResizeEx(CropX, CropY, ResampleType.prLowQuality_Fast, False)
                    End If

                End If

                CurZoom = (imCh3.ImageWidth / CurZoom)

                DrawSpots(imCh3)
                DrawM(imCh3)

                imCh3.RedrawEnabled = EnableRedraw
            Else
                imCh3.Unload()
            End If

            If cb(3).Checked = True Then
                ' Same reset as the other panes; without it this pane would inherit an earlier
                ' pane's fit size.
                CropX = FullSizeX
                CropY = FullSizeY
                If CurCrop.Enabled = True Then
                    CropX = CurCrop.Size.Width
                    CropY = CurCrop.Size.Height
                End If

                imCh4.RedrawEnabled = False
                If imInfo.Channel(4).Resolution = 8 Then
                    imCh4.LoadImage16(imBGR4, CropX, CropY, False)
                Else
                    imCh4.LoadImage16(im16BGR4, CropX, CropY, False)
                End If

                CurZoom = imCh4.ImageWidth

                DrawArea(imCh4)

                If TrackBarZoom.Value <> 100 And CheckBoxZoom.Checked = True Then

                    If imCh4.ImageWidth * (TrackBarZoom.Value / 100) >= imCh4.Width Then TrackBarZoom.Value = 100 * (imCh4.Width / imCh4.ImageWidth)
                    If imCh4.ImageHeight * (TrackBarZoom.Value / 100) >= imCh4.Height Then TrackBarZoom.Value = 100 * (imCh4.Height / imCh4.ImageHeight)

                    imCh4.OpResizeEx(2 * (imCh4.ImageWidth * (TrackBarZoom.Value / 100) \ 2), 2 * (imCh4.ImageHeight * (TrackBarZoom.Value / 100) \ 2), rstype, False)

                Else

                    If imCh4.ImageWidth > imCh4.Width Or imCh4.ImageHeight > imCh4.Height Then
                        CropX = 2 * (imCh4.Width \ 2)
                        CropY = 2 * ((imCh4.Width * imCh4.ImageHeight / imCh4.ImageWidth) \ 2)

                        If CropY > imCh4.Height Then
                            CropY = 2 * (imCh4.Height \ 2)
                            CropX = 2 * ((imCh4.Height * imCh4.ImageWidth / imCh4.ImageHeight) \ 2)
                        End If

                        imCh4.OpResizeEx(CropX, CropY, ResampleType.prLowQuality_Fast, False)

                    End If

                End If

                CurZoom = (imCh4.ImageWidth / CurZoom)

                DrawSpots(imCh4)
                DrawM(imCh4)

                imCh4.RedrawEnabled = EnableRedraw
            Else
                imCh4.Unload()
            End If

            If cb(4).Checked = True Then
                ' Channel 5 repeats the load, zoom or fit, and annotate sequence.
                CropX = FullSizeX
                CropY = FullSizeY
                If CurCrop.Enabled = True Then
                    CropX = CurCrop.Size.Width
                    CropY = CurCrop.Size.Height
                End If


                imCh5.RedrawEnabled = False
                If imInfo.Channel(5).Resolution = 8 Then
                    imCh5.LoadImage16(imBGR5, CropX, CropY, False)
                Else
                    imCh5.LoadImage16(im16BGR5, CropX, CropY, False)
                End If

                CurZoom = imCh5.ImageWidth

                DrawArea(imCh5)

                If TrackBarZoom.Value <> 100 And CheckBoxZoom.Checked = True Then

                    If imCh5.ImageWidth * (TrackBarZoom.Value / 100) >= imCh5.Width Then TrackBarZoom.Value = 100 * (imCh5.Width / imCh5.ImageWidth)
                    If imCh5.ImageHeight * (TrackBarZoom.Value / 100) >= imCh5.Height Then TrackBarZoom.Value = 100 * (imCh5.Height / imCh5.ImageHeight)

                    imCh5.OpResizeEx(2 * (imCh5.ImageWidth * (TrackBarZoom.Value / 100) \ 2), 2 * (imCh5.ImageHeight * (TrackBarZoom.Value / 100) \ 2), rstype, False)

                Else

                    If imCh5.ImageWidth > imCh5.Width Or imCh5.ImageHeight > imCh5.Height Then
                        CropX = 2 * (imCh5.Width \ 2)
                        CropY = 2 * ((imCh5.Width * imCh5.ImageHeight / imCh5.ImageWidth) \ 2)

                        If CropY > imCh5.Height Then
                            CropY = 2 * (imCh5.Height \ 2)
                            CropX = 2 * ((imCh5.Height * imCh5.ImageWidth / imCh5.ImageHeight) \ 2)
                        End If

                        imCh5.OpResizeEx(CropX, CropY, ResampleType.prLowQuality_Fast, False)

                    End If

                End If

                CurZoom = (imCh5.ImageWidth / CurZoom)

                DrawSpots(imCh5)
                DrawM(imCh5)

                imCh5.RedrawEnabled = EnableRedraw
            Else
                imCh5.Unload()
            End If

            If cb(5).Checked = True Then
                CropX = FullSizeX
                CropY = FullSizeY
                If CurCrop.Enabled = True Then
                    CropX = CurCrop.Size.Width
                    CropY = CurCrop.Size.Height
                End If

                imCh6.RedrawEnabled = False
                ' The last channel pane; if checked, its ratio is the one shown in the zoom label.
                If imInfo.Channel(6).Resolution = 8 Then
                    imCh6.LoadImage16(imBGR6, CropX, CropY, False)
                Else
                    imCh6.LoadImage16(im16BGR6, CropX, CropY, False)
                End If

                CurZoom = imCh6.ImageWidth

                DrawArea(imCh6)

                If TrackBarZoom.Value <> 100 And CheckBoxZoom.Checked = True Then

                    If imCh6.ImageWidth * (TrackBarZoom.Value / 100) >= imCh6.Width Then TrackBarZoom.Value = 100 * (imCh6.Width / imCh6.ImageWidth)
                    If imCh6.ImageHeight * (TrackBarZoom.Value / 100) >= imCh6.Height Then TrackBarZoom.Value = 100 * (imCh6.Height / imCh6.ImageHeight)

                    imCh6.OpResizeEx(2 * (imCh6.ImageWidth * (TrackBarZoom.Value / 100) \ 2), 2 * (imCh6.ImageHeight * (TrackBarZoom.Value / 100) \ 2), rstype, False)

                Else

                    If imCh6.ImageWidth > imCh6.Width Or imCh6.ImageHeight > imCh6.Height Then
                        CropX = 2 * (imCh6.Width \ 2)
                        CropY = 2 * ((imCh6.Width * imCh6.ImageHeight / imCh6.ImageWidth) \ 2)

                        If CropY > imCh6.Height Then
                            CropY = 2 * (imCh6.Height \ 2)
                            CropX = 2 * ((imCh6.Height * imCh6.ImageWidth / imCh6.ImageHeight) \ 2)
                        End If

                        imCh6.OpResizeEx(CropX, CropY, ResampleType.prLowQuality_Fast, False)

                    End If

                End If

                CurZoom = (imCh6.ImageWidth / CurZoom)

                DrawSpots(imCh6)
                DrawM(imCh6)

                imCh6.RedrawEnabled = EnableRedraw
            Else
                imCh6.Unload()
            End If

            ' In per-channel mode the combined pane is emptied.
            imX.Unload()
        Else 'Overlay
            ' The overlay starts at full image size. Bit depth is chosen from channel 1's
            ' Resolution alone.
            CropX = FullSizeX
            CropY = FullSizeY
            imX.RedrawEnabled = False
            If imInfo.Channel(1).Resolution = 8 Then
                If CurCrop.Enabled = True Then
                    ' With a crop, the buffer is reallocated to three elements per cropped pixel
                    ' before OpOverlayColor8 runs. Example: crop 200x100 gives 60000 elements,
                    ' indices 0 to 59999.
                    ReDim imOverlay(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                    CropX = CurCrop.Size.Width
                    CropY = CurCrop.Size.Height
                End If
                OpOverlayColor8()

                imX.LoadImage16(imOverlay, CropX, CropY, False)
            Else
                If CurCrop.Enabled = True Then
                    ' Same reallocation for the 16-bit overlay buffer, sized three elements per
                    ' cropped pixel.
                    ReDim im16Overlay(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                    CropX = CurCrop.Size.Width
                    CropY = CurCrop.Size.Height
                End If

                OpOverlayColor16()
                imX.LoadImage16(im16Overlay, CropX, CropY, False)
            End If

            ' From here the overlay pane follows the same zoom-or-fit and annotate sequence as
            ' each channel pane.
            CurZoom = imX.ImageWidth

            DrawArea(imX)

            If TrackBarZoom.Value <> 100 And CheckBoxZoom.Checked = True Then

                If imX.ImageWidth * (TrackBarZoom.Value / 100) >= imX.Width Then TrackBarZoom.Value = 100 * (imX.Width / imX.ImageWidth)
                If imX.ImageHeight * (TrackBarZoom.Value / 100) >= imX.Height Then TrackBarZoom.Value = 100 * (imX.Height / imX.ImageHeight)

                imX.OpResizeEx(2 * (imX.ImageWidth * (TrackBarZoom.Value / 100) \ 2), 2 * (imX.ImageHeight * (TrackBarZoom.Value / 100) \ 2), rstype, False)
            Else

                If imX.ImageWidth > imX.Width Or imX.ImageHeight > imX.Height Then
                    CropX = 2 * (imX.Width \ 2)
                    CropY = 2 * ((imX.Width * imX.ImageHeight / imX.ImageWidth) \ 2)

                    If CropY > imX.Height Then
                        CropY = 2 * (imX.Height \ 2)
                        CropX = 2 * ((imX.Height * imX.ImageWidth / imX.ImageHeight) \ 2)
                    End If

                    imX.OpResizeEx(CropX, CropY, ResampleType.prLowQuality_Fast, False)
                End If

            End If

            CurZoom = (imX.ImageWidth / CurZoom)

            DrawSpots(imX)
            DrawM(imX)
        End If

        ' Runs in both modes; in per-channel mode imX was already unloaded, so only its redraw
        ' flag changes.
        imX.RedrawEnabled = EnableRedraw


        ' doRedrawChart chooses a full chart rebuild through CreateChart(False); otherwise the
        ' existing chart is updated.
        If doRedrawChart Then
                CreateChart(False)
            Else
                UpdateChart()
            End If

            ' Records the position just drawn.
            oldCurPos = CurPos

        ' Int truncates: a CurZoom of 0.374 becomes "37%". If no channel is checked in per-channel
        ' mode, CurZoom keeps its value from before this call.
        CheckBoxZoom.Text = Int(CurZoom * 100) & "%"
    End Sub

    ''' <summary>
    ''' Splits imX's rectangle among the checked channels in channel order. One channel takes the
    ''' whole area, two take halves, three or four a 2x2 grid, and five or six a 3x2 grid. In
    ''' overlay mode, or without a valid image, all six panes are hidden instead.
    ''' </summary>
    Private Sub ShowImChannels()

        Dim NewChannels As Int64 = 0
        ' Slot 0 is unused; slots 1 to NewChannels hold checked channel numbers in ascending
        ' order.
        Dim NewChannels_Channel(MaxChannels) As Int64
        Dim r1, r2 As Rectangle
        Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}

        If CheckBoxOverlay.Checked = True Or imInfo.Valid = False Then
            imCh1.Visible = False
            imCh2.Visible = False
            imCh3.Visible = False
            imCh4.Visible = False
            imCh5.Visible = False
            imCh6.Visible = False
        Else
            imX.Unload()

            r1.X = imX.Location.X
            r1.Y = imX.Location.Y
            r1.Width = imX.Width
            r1.Height = imX.Height

            ' Only channels up to imInfo.Channels are visited, so panes above that count are
            ' neither placed nor passed False here.
            For ch As Int64 = 1 To imInfo.Channels
                If cb(ch - 1).Checked = True Then
                    NewChannels += 1
                    NewChannels_Channel(NewChannels) = ch
                Else
                    ' Unchecked channels are still passed the full rectangle, with False as the
                    ' last argument.
                    SetImChLocation(ch, r1, False)
                End If
            Next

            Select Case NewChannels
                ' With nothing checked, no pane is placed; every visited channel already went
                ' through the False call.
                Case 0
                Case 1
                    SetImChLocation(NewChannels_Channel(1), r1, True)
                Case 2
                    ' The setting stacks the two panes top and bottom; otherwise they sit side by
                    ' side.
                    If My.Settings.ChannelsVerticalOrientation = True Then
                        r2.X = r1.X
                        r2.Y = r1.Y
                        r2.Width = r1.Width
                        ' Integer halves leave an odd leftover pixel unused: height 601 gives two
                        ' 300-high panes, the second starting 300 below the top.
                        r2.Height = r1.Height \ 2
                        SetImChLocation(NewChannels_Channel(1), r2, True)
                        r2.X = r1.X
                        r2.Y = r1.Y + r1.Height \ 2
                        r2.Width = r1.Width
                        r2.Height = r1.Height \ 2
                        SetImChLocation(NewChannels_Channel(2), r2, True)
                    Else
                        r2.X = r1.X
                        r2.Y = r1.Y
                        r2.Width = r1.Width \ 2
                        r2.Height = r1.Height
                        SetImChLocation(NewChannels_Channel(1), r2, True)
                        r2.X = r1.X + r1.Width \ 2
                        r2.Y = r1.Y
                        r2.Width = r1.Width \ 2
                        r2.Height = r1.Height
                        SetImChLocation(NewChannels_Channel(2), r2, True)
                    End If
                ' Three panes use the 2x2 grid with the bottom-right cell left empty.
                Case 3
                    r2.X = r1.X
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 2
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(1), r2, True)
                    r2.X = r1.X + r1.Width \ 2
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 2
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(2), r2, True)
                    r2.X = r1.X
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 2
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(3), r2, True)
                Case 4
                    r2.X = r1.X
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 2
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(1), r2, True)
                    r2.X = r1.X + r1.Width \ 2
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 2
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(2), r2, True)
                    r2.X = r1.X
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 2
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(3), r2, True)
                    r2.X = r1.X + r1.Width \ 2
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 2
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(4), r2, True)
                ' Five panes use a 3x2 grid with the bottom-right cell empty.
                Case 5
                    r2.X = r1.X
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(1), r2, True)
                    r2.X = r1.X + r1.Width \ 3
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(2), r2, True)
                    ' * binds tighter than \, so this is (2*W)\3. For W = 1000 the third column
                    ' starts at 666 with width 333.
                    r2.X = r1.X + 2 * r1.Width \ 3
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(3), r2, True)
                    r2.X = r1.X
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(4), r2, True)
                    r2.X = r1.X + r1.Width \ 3
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(5), r2, True)
                Case 6
                    r2.X = r1.X
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(1), r2, True)
                    r2.X = r1.X + r1.Width \ 3
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(2), r2, True)
                    r2.X = r1.X + 2 * r1.Width \ 3
                    r2.Y = r1.Y
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(3), r2, True)
                    r2.X = r1.X
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(4), r2, True)
                    r2.X = r1.X + r1.Width \ 3
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(5), r2, True)
                    r2.X = r1.X + 2 * r1.Width \ 3
                    r2.Y = r1.Y + r1.Height \ 2
                    r2.Width = r1.Width \ 3
                    r2.Height = r1.Height \ 2
                    SetImChLocation(NewChannels_Channel(6), r2, True)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Moving the splitter resizes imX, so the panes are tiled again from its new rectangle.
    ''' </summary>
    Private Sub SplitContainer1_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        ShowImChannels()
    End Sub

    ''' <summary>
    ''' Stops playback and sets CurStep to 1. CurPos advances only while below CurMax, so stepping
    ''' at the end redraws the same frame.
    ''' </summary>
    Private Sub StepForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StepForward.Click
        TimerPlay.Stop()
        CurStep = 1
        If CurPos < CurMax Then
            CurPos += 1
        End If
        ToolStripStatusLabelStatus.Text = "Step Foward"
        Redraw(False, False)
    End Sub

    Private Sub TabControl1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TabControl1.MouseClick
        ' The match on "Tools" is case-sensitive against the tab text. On any other tab the tool
        ' becomes "none".
        If TabControl1.SelectedTab.Text = "Tools" Then
            CurTool = TabControl2.SelectedTab.Text.ToLower
        Else
            CurTool = "none"
        End If

        ' CurTab and CurTool are stored in lower case.
        CurTab = TabControl1.SelectedTab.Text.ToLower
        CheckTool()
    End Sub

    Private Sub TabControl2_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TabControl2.MouseClick
        CheckTool()
    End Sub

    ''' <summary>
    ''' Selecting a tool tab sets the tool directly from its lower-cased text, even if the Tools tab
    ''' logic in TabControl1 would set "none".
    ''' </summary>
    Private Sub TabControl2_Selected(sender As Object, e As System.Windows.Forms.TabControlEventArgs) Handles TabControl2.Selected
        CurTool = TabControl2.SelectedTab.Text.ToLower
        CheckTool()
    End Sub

    Private Sub mnuExportImageToTiff_Click(sender As System.Object, e As System.EventArgs) Handles mnuExportImageToTiff.Click
        ' The file name is cleared before each showing; ShowDialog's return value is not checked
        ' here.
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.ShowDialog()
    End Sub

    ''' <summary>
    ''' Polls the global button state. Any state other than the left button alone, including left
    ''' plus right, ends the drag: mDown is cleared, polling stops, and Redraw runs.
    ''' </summary>
    Private Sub TimerMouseUp_Tick(sender As System.Object, e As System.EventArgs) Handles TimerMouseUp.Tick
        If MouseButtons <> System.Windows.Forms.MouseButtons.Left Then
            mDown = False
            TimerMouseUp.Stop()
            Redraw(True, True)
        End If
    End Sub

    Private Sub TimerPlay_Tick(sender As System.Object, e As System.EventArgs) Handles TimerPlay.Tick

        ' Ticks are skipped while BGWorker1 is busy or no valid image is loaded; the timer keeps
        ' running.
        If BGWorker1.IsBusy = True Then Exit Sub
        If imInfo.Valid = False Then Exit Sub

        ' CurStep may be negative. Example: CurPos 98, step 5, CurMax 100 gives 103, which is
        ' clamped to 100, stops the timer and shows "End". A step of 0 only redraws.
        If CurStep <> 0 Then
            CurPos += CurStep

            If CurPos >= CurMax Then
                TimerPlay.Stop()
                CurPos = CurMax
                CurStep = 0
                ToolStripStatusLabelStatus.Text = "End"
            End If

            ' The lower bound is checked after the upper one, so stepping below zero clamps to 0,
            ' stops the timer and shows "Begin".
            If CurPos <= 0 Then
                TimerPlay.Stop()
                CurPos = 0
                CurStep = 0
                ToolStripStatusLabelStatus.Text = "Begin"
            End If

        End If

        Redraw(False, True)
    End Sub

    Private Sub ToolStripButton1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripButton1.Click
        ' Playback is stopped before the dialog opens, and browsing starts in CurFolder.
        TimerPlay.Stop()
        OpenFileDialog1.InitialDirectory = CurFolder
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As System.EventArgs) Handles ToolStripButton2.Click
        ' After the settings dialog closes, the brush preview is rebuilt before the full Redraw.
        FormSettings.ShowDialog()

        DrawPreviewBrush()

        Redraw(True, False)
    End Sub

End Class
