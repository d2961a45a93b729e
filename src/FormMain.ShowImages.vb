' Renders the current frame into up to six per-channel image controls and one combined overlay
' control, then refreshes the chart and the status-bar time readouts. Each ticked channel's pixel
' array can be cropped first. It then goes through levels, gamma, median, blur and sharpen in that
' fixed order, and is converted with its LUT entry into a buffer holding three values per pixel.
' Each buffer is loaded into its control and sized in one of three ways: by the zoom trackbar, by
' a fit-to-control rule, or to the eW/eH box when CurExport asks for it. DrawArea, DrawSpots and
' DrawM then run on the result. The overlay is built by opOverlayColor8 or opOverlayColor16 only
' after all six channel passes have run. CurZoom ends up holding the scale ratio of the last
' control drawn.
Imports PolyImageProLib

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does nothing unless imInfo.Valid is true. Otherwise it reads many controls and writes the
    ''' fields AreaOK, CurZoom and oldCurPos, the channel and overlay arrays, and TrackBarZoom.Value
    ''' when a zoom has to be clamped.
    ''' </summary>
    Private Sub ShowImages()
        ' Index n-1 of Enabled and Range belongs to channel n. The gamma, noise, blur and sharpen
        ' controls are not gathered here and are named per channel directly.
        Dim Enabled As CheckBox() = New CheckBox() _
            {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3,
            CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        ' RangeMinimum and RangeMaximum of each bar are the two bounds handed to that channel's
        ' levels step.
        Dim Range As Zzzz.ZzzzRangeBar() = New Zzzz.ZzzzRangeBar() _
            {RangeBar1, RangeBar2, RangeBar3,
            RangeBar4, RangeBar5, RangeBar6}
        ' determin zoomfactor for interpolated display
        Dim resample As ResampleType
        ' Bicubic or nearest applies to the manual zoom and to export sizing; the automatic fit
        ' further down passes PG_RESAMPLE_NEAREST rather than this value.
        If CheckBoxZoomInterpolation.Checked Then
            ' The same resample choice is reused by every channel and by the overlay, so this
            ' checkbox affects all of them on the next call.
            resample = ResampleType.PG_RESAMPLE_BICUBIC
        Else
            resample = ResampleType.PG_RESAMPLE_NEAREST
        End If

        ' w and h keep the full uncropped frame size for the whole call. Every crop call receives
        ' these, even after an earlier channel has switched cwse and chse to the crop size.
        Dim w, h As Long
        ' Let's check if the current image before
        ' doing anything clever
        If imInfo.Valid Then
            ' determin crop width+height
            w = imInfo.Dimension(1).NumberOfElements
            ' Dimension(1) supplies the width and Dimension(2) the height. The crop calls and the
            ' w-by-h array layout they get rely on this width-then-height order.
            h = imInfo.Dimension(2).NumberOfElements
            ' cw and ch are scratch sizes for the fit and export resizes. cwse and chse are the
            ' array width and height given to the filters and to LoadImage16, and they equal the
            ' crop size whenever a crop is active.
            Dim cw, cwse, ch, chse As Long
            cw = w ' width of displayed image
            ch = h ' hight of displayed image
            cwse = w
            chse = h

            ' AreaOK is cleared before any DrawArea call in this pass, so each call to ShowImages
            ' starts from False.
            AreaOK = False
            ' Show channel 1
            If Enabled(0).Checked Then
                ' Redraw is switched off here and set back to EnableRedraw only after resizing and
                ' drawing. In the unload branch below it stays False for this control.
                imCh1.RedrawEnabled = False
                ' Resolution 8 selects the 8-bit arrays imChannel1 and imBGR1. Any other value
                ' takes the 16-bit im16 arrays, yet both paths end in LoadImage16.
                If imInfo.Channel(1).Resolution = 8 Then
                    If CurCrop.Enabled Then
                        ' opCrop8 gets the full frame size w by h together with CurCrop, and the
                        ' array is then cut to exactly the crop's pixel count.
                        opCrop8(imChannel1, CurCrop, w, h)
                        ' ReDim Preserve keeps the leading elements. For example, a 200 by 100
                        ' crop keeps 20000 values. The BGR buffer on the next line becomes 60000
                        ' long because it holds three values per pixel.
                        ReDim Preserve imChannel1(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ' Plain ReDim discards the old BGR contents. The buffer is only sized
                        ' here, before opBGRChannel8 receives it.
                        ReDim imBGR1(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        ' From here on, the filters and LoadImage16 use the crop size instead of w
                        ' and h.
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    ' The order is fixed: levels, then gamma, then the optional median, blur and
                    ' sharpen, then BGR conversion, each given the same imChannel1 array in turn.
                    opLevels8(imChannel1, Range(0).RangeMinimum, Range(0).RangeMaximum)
                    ' The gamma trackbar is in hundredths, so a value of 150 passes 1.5 and 100
                    ' passes 1.0.
                    opGamma8(imChannel1, TrackBarGammaCh1.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh1.SelectedIndex > 0 Then
                        ' Index 0 of each noise, blur and sharpen combo skips the step. Any other
                        ' entry's text is parsed with CInt as the strength, so a non-numeric entry
                        ' raises an exception that nothing in this method catches.
                        opMedian8(imChannel1, cwse, chse, CInt(ToolStripComboBoxNoiseCh1.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh1.SelectedIndex > 0 Then
                        ' Blur runs after the median, so with both selected the median result is
                        ' what blur is given.
                        opBlur8(imChannel1, cwse, chse, CInt(ToolStripComboBoxBlurCh1.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh1.SelectedIndex > 0 Then
                        ' Sharpen is the last filter, applied after any median and blur on the
                        ' same cwse by chse array.
                        opSharpen8(imChannel1, cwse, chse, CInt(ToolStripComboBoxSharpCh1.Text))
                    End If
                    ' LUT(1) goes with channel 1. LUT and imInfo.Channel use indices 1 to 6, while
                    ' Enabled and Range use 0 to 5.
                    opBGRChannel8(imChannel1, imBGR1, LUT(1))
                Else
                    If CurCrop.Enabled Then
                        ' The 16-bit crop keeps the same sizing rule: one value per pixel in
                        ' im16Channel1 and three per pixel in im16BGR1.
                        opCrop16(im16Channel1, CurCrop, w, h)
                        ReDim Preserve im16Channel1(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim im16BGR1(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    ' The 16-bit branch uses the same Range(0) bounds as the 8-bit branch; only
                    ' the called routine differs by bit depth.
                    opLevels16(im16Channel1, Range(0).RangeMinimum, Range(0).RangeMaximum)
                    opGamma16(im16Channel1, TrackBarGammaCh1.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh1.SelectedIndex > 0 Then
                        opMedian16(im16Channel1, cwse, chse, CInt(ToolStripComboBoxNoiseCh1.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh1.SelectedIndex > 0 Then
                        opBlur16(im16Channel1, cwse, chse, CInt(ToolStripComboBoxBlurCh1.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh1.SelectedIndex > 0 Then
                        opSharpen16(im16Channel1, cwse, chse, CInt(ToolStripComboBoxSharpCh1.Text))
                    End If
                    ' opBGRChannel16 fills the 16-bit buffer, and that buffer goes to the same
                    ' LoadImage16 call as the 8-bit one.
                    opBGRChannel16(im16Channel1, im16BGR1, LUT(1))
                End If

                ' With the overlay ticked, the channel is still cropped and processed above, but
                ' its own control is unloaded instead of shown.
                If Not CheckBoxOverlay.Checked Then ' image or overlay ?
                    If imInfo.Channel(1).Resolution = 8 Then
                        ' Both bit depths go through LoadImage16 with cwse and chse, so a cropped
                        ' channel shows only the crop region at its own size.
                        imCh1.LoadImage16(imBGR1, CInt(cwse), CInt(chse))
                    Else
                        imCh1.LoadImage16(im16BGR1, CInt(cwse), CInt(chse))
                    End If
                    ' CurZoom briefly holds the loaded, unscaled width. After any resize it
                    ' becomes the new width divided by this value: for example, 1600 shrunk to 800
                    ' gives 0.5.
                    CurZoom = imCh1.ImageWidth
                    ' DrawArea runs on the image at its loaded size, before any resize below.
                    DrawArea(imCh1)
                    ' When CurExport is "TIFF", no resize happens at all, the image keeps its
                    ' loaded size and CurZoom ends at 1.
                    If CurExport <> "TIFF" Then
                        ' Interactive sizing applies when CurExport is "none" or eW is -1. Any
                        ' other combination resizes to the eW/eH box in the Else branch.
                        If CurExport = "none" Or eW = -1 Then
                            ' The zoom trackbar is used only when CheckBoxZoom is ticked and the
                            ' value is not 100. Otherwise an image larger than its control is
                            ' shrunk to fit, and a smaller one stays at native size.
                            If (TrackBarZoom.Value <> 100) And CheckBoxZoom.Checked Then
                                ' If the zoomed width would reach the control width, the trackbar
                                ' itself is pulled back to the fitting percentage. For example, a
                                ' 400 px wide image at 150 in a 500 px control gives 600 >= 500,
                                ' so the value becomes 125.
                                If imCh1.ImageWidth * (TrackBarZoom.Value / 100.0) >= imCh1.Width Then
                                    ' TrackBarZoom is shared, so a value clamped here carries over
                                    ' to the later channels and the overlay in the same call.
                                    TrackBarZoom.Value = 100.0 * (imCh1.Width / imCh1.ImageWidth)
                                End If
                                ' The height check sees the value possibly already lowered by the
                                ' width check. Continuing the example, 300 px high at 125 gives
                                ' 375, which fits a 400 px control and leaves 125 unchanged.
                                If imCh1.ImageHeight * (TrackBarZoom.Value / 100.0) >= imCh1.Height Then
                                    TrackBarZoom.Value = 100.0 * (imCh1.Height / imCh1.ImageHeight)
                                End If
                                ' Each target size is made even by integer-halving and doubling.
                                ' At 1.25, 400 becomes 500 and stays 500, while 300 becomes 375
                                ' and ends as 374. CShort caps a size at 32767 and throws for
                                ' anything larger.
                                imCh1.OpResizeEx(CShort(2 * (imCh1.ImageWidth * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         CShort(2 * (imCh1.ImageHeight * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         resample, False)
                            ElseIf imCh1.ImageWidth > imCh1.Width _
                                                Or imCh1.ImageHeight > imCh1.Height Then
                                ' To fit the control, the width is first set to the even control
                                ' width and the height follows the image aspect. For example, a
                                ' 1600 by 1200 image in an 800 by 500 control gives cw 800 and ch
                                ' 600.
                                cw = 2 * (imCh1.Width \ 2)
                                ch = 2 * (imCh1.Width * imCh1.ImageHeight / imCh1.ImageWidth \ 2)
                                ' In that example 600 exceeds 500, so the fit switches to height:
                                ' ch becomes 500, and cw is 500 times 1600/1200, 666.67, evened to
                                ' 666.
                                If ch > imCh1.Height Then
                                    ch = 2 * (imCh1.Height \ 2)
                                    cw = 2 * (imCh1.Height * imCh1.ImageWidth / imCh1.ImageHeight \ 2)
                                End If
                                ' The automatic fit always passes nearest-neighbour, whatever
                                ' CheckBoxZoomInterpolation says.
                                imCh1.OpResizeEx(CShort(cw), CShort(ch), ResampleType.PG_RESAMPLE_NEAREST, False)
                            End If
                        Else
                            ' Export sizing starts from the full eW width and derives an even
                            ' height from the aspect ratio. For example, eW 1000 with a 1600 by
                            ' 1200 image gives ch 750.
                            cw = eW
                            ch = 2 * (eW * imCh1.ImageHeight / imCh1.ImageWidth \ 2)
                            ' If the derived height exceeds eH, say 500, ch becomes eH as given
                            ' and cw becomes 666 from 666.67. Only the derived side is forced
                            ' even.
                            If ch > eH Then
                                ch = eH
                                cw = 2 * (eH * imCh1.ImageWidth / imCh1.ImageHeight \ 2)
                            End If
                            ' Export sizing uses the interpolation chosen by
                            ' CheckBoxZoomInterpolation, unlike the automatic fit.
                            imCh1.OpResizeEx(CShort(cw), CShort(ch), resample, False)
                        End If
                    End If
                    ' This is the ratio of final to loaded width, later shown in
                    ' CheckBoxZoom.Text. Each channel and the overlay overwrite it, so the last
                    ' one drawn decides the shown percentage.
                    CurZoom = imCh1.ImageWidth / CurZoom
                    ' DrawSpots and DrawM run after the resize, on the displayed size, whereas
                    ' DrawArea ran before it.
                    DrawSpots(imCh1)
                    DrawM(imCh1)
                    imCh1.RedrawEnabled = EnableRedraw
                Else
                    ' Unload is reached only when the overlay is ticked, after this channel's
                    ' arrays have already been processed.
                    imCh1.Unload()
                End If
            End If
            ' Show channel 2
            If Enabled(1).Checked Then
                ' Sizes are reset to the full frame for each channel, because the previous channel
                ' may have left cwse and chse at the crop size and cw and ch at a fit or export
                ' size.
                cw = w ' width of displayed image
                ch = h ' hight of displayed image
                cwse = w
                chse = h
                imCh2.RedrawEnabled = False
                ' Channel 2 checks its own Resolution, so channels of different bit depths can be
                ' mixed within one frame.
                If imInfo.Channel(2).Resolution = 8 Then
                    If CurCrop.Enabled Then
                        opCrop8(imChannel2, CurCrop, w, h)
                        ReDim Preserve imChannel2(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim imBGR2(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    ' Range(1), the second bar, supplies the levels bounds for channel 2.
                    opLevels8(imChannel2, Range(1).RangeMinimum, Range(1).RangeMaximum)
                    opGamma8(imChannel2, TrackBarGammaCh2.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh2.SelectedIndex > 0 Then
                        opMedian8(imChannel2, cwse, chse, CInt(ToolStripComboBoxNoiseCh2.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh2.SelectedIndex > 0 Then
                        opBlur8(imChannel2, cwse, chse, CInt(ToolStripComboBoxBlurCh2.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh2.SelectedIndex > 0 Then
                        opSharpen8(imChannel2, cwse, chse, CInt(ToolStripComboBoxSharpCh2.Text))
                    End If
                    ' LUT(2) is paired with channel 2, keeping the 1-based index that
                    ' imInfo.Channel uses.
                    opBGRChannel8(imChannel2, imBGR2, LUT(2))
                Else
                    If CurCrop.Enabled Then
                        opCrop16(im16Channel2, CurCrop, w, h)
                        ReDim Preserve im16Channel2(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim im16BGR2(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels16(im16Channel2, Range(1).RangeMinimum, Range(1).RangeMaximum)
                    opGamma16(im16Channel2, TrackBarGammaCh2.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh2.SelectedIndex > 0 Then
                        opMedian16(im16Channel2, cwse, chse, CInt(ToolStripComboBoxNoiseCh2.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh2.SelectedIndex > 0 Then
                        opBlur16(im16Channel2, cwse, chse, CInt(ToolStripComboBoxBlurCh2.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh2.SelectedIndex > 0 Then
                        opSharpen16(im16Channel2, cwse, chse, CInt(ToolStripComboBoxSharpCh2.Text))
                    End If
                    opBGRChannel16(im16Channel2, im16BGR2, LUT(2))
                End If
                If Not CheckBoxOverlay.Checked Then ' image or overlay ?
                    If imInfo.Channel(2).Resolution = 8 Then
                        ' Channel 2 is loaded at its own cwse by chse, which is the crop size only
                        ' if CurCrop was enabled in this pass.
                        imCh2.LoadImage16(imBGR2, CInt(cwse), CInt(chse))
                    Else
                        imCh2.LoadImage16(im16BGR2, CInt(cwse), CInt(chse))
                    End If
                    CurZoom = imCh2.ImageWidth
                    DrawArea(imCh2)
                    If CurExport <> "TIFF" Then
                        If CurExport = "none" Or eW = -1 Then
                            ' TrackBarZoom here may already hold a value clamped while channel 1
                            ' was sized.
                            If (TrackBarZoom.Value <> 100) And CheckBoxZoom.Checked Then
                                If imCh2.ImageWidth * (TrackBarZoom.Value / 100.0) >= imCh2.Width Then
                                    TrackBarZoom.Value = 100.0 * (imCh2.Width / imCh2.ImageWidth)
                                End If
                                If imCh2.ImageHeight * (TrackBarZoom.Value / 100.0) >= imCh2.Height Then
                                    TrackBarZoom.Value = 100.0 * (imCh2.Height / imCh2.ImageHeight)
                                End If
                                imCh2.OpResizeEx(CShort(2 * (imCh2.ImageWidth * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         CShort(2 * (imCh2.ImageHeight * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         resample, False)
                            ElseIf imCh2.ImageWidth > imCh2.Width _
                                                Or imCh2.ImageHeight > imCh2.Height Then
                                cw = 2 * (imCh2.Width \ 2)
                                ch = 2 * (imCh2.Width * imCh2.ImageHeight / imCh2.ImageWidth \ 2)
                                If ch > imCh2.Height Then
                                    ch = 2 * (imCh2.Height \ 2)
                                    cw = 2 * (imCh2.Height * imCh2.ImageWidth / imCh2.ImageHeight \ 2)
                                End If
                                ' The fit rule depends on each control's own Width and Height, so
                                ' controls of different sizes can end at different displayed
                                ' sizes.
                                imCh2.OpResizeEx(CShort(cw), CShort(ch), ResampleType.PG_RESAMPLE_NEAREST, False)
                            End If
                        Else
                            cw = eW
                            ch = 2 * (eW * imCh2.ImageHeight / imCh2.ImageWidth \ 2)
                            If ch > eH Then
                                ch = eH
                                cw = 2 * (eH * imCh2.ImageWidth / imCh2.ImageHeight \ 2)
                            End If
                            imCh2.OpResizeEx(CShort(cw), CShort(ch), resample, False)
                        End If
                    End If
                    ' If channel 2 is the last visible image, its ratio is the one reported in
                    ' CheckBoxZoom.Text.
                    CurZoom = imCh2.ImageWidth / CurZoom
                    DrawSpots(imCh2)
                    DrawM(imCh2)
                    imCh2.RedrawEnabled = EnableRedraw
                Else
                    imCh2.Unload()
                End If
            End If
            ' Show channel 3
            If Enabled(2).Checked Then
                ' Reset to the full frame again, so channel 3 does not inherit channel 2's crop or
                ' fit sizes.
                cw = w ' width of displayed image
                ch = h ' hight of displayed image
                cwse = w
                chse = h
                imCh3.RedrawEnabled = False
                If imInfo.Channel(3).Resolution = 8 Then
                    If CurCrop.Enabled Then
                        ' Every channel crops its own array with the same CurCrop, so all enabled
                        ' channels end at the same cwse by chse dimensions.
                        opCrop8(imChannel3, CurCrop, w, h)
                        ReDim Preserve imChannel3(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim imBGR3(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels8(imChannel3, Range(2).RangeMinimum, Range(2).RangeMaximum)
                    opGamma8(imChannel3, TrackBarGammaCh3.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh3.SelectedIndex > 0 Then
                        ' A median entry such as "3" reaches opMedian8 as 3. Each channel has its
                        ' own combos, so channel 3 can filter while the others do not.
                        opMedian8(imChannel3, cwse, chse, CInt(ToolStripComboBoxNoiseCh3.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh3.SelectedIndex > 0 Then
                        opBlur8(imChannel3, cwse, chse, CInt(ToolStripComboBoxBlurCh3.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh3.SelectedIndex > 0 Then
                        opSharpen8(imChannel3, cwse, chse, CInt(ToolStripComboBoxSharpCh3.Text))
                    End If
                    ' LUT(3) converts channel 3 into imBGR3, the buffer sized three values per
                    ' pixel by the crop step or elsewhere.
                    opBGRChannel8(imChannel3, imBGR3, LUT(3))
                Else
                    If CurCrop.Enabled Then
                        opCrop16(im16Channel3, CurCrop, w, h)
                        ReDim Preserve im16Channel3(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim im16BGR3(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels16(im16Channel3, Range(2).RangeMinimum, Range(2).RangeMaximum)
                    opGamma16(im16Channel3, TrackBarGammaCh3.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh3.SelectedIndex > 0 Then
                        opMedian16(im16Channel3, cwse, chse, CInt(ToolStripComboBoxNoiseCh3.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh3.SelectedIndex > 0 Then
                        opBlur16(im16Channel3, cwse, chse, CInt(ToolStripComboBoxBlurCh3.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh3.SelectedIndex > 0 Then
                        opSharpen16(im16Channel3, cwse, chse, CInt(ToolStripComboBoxSharpCh3.Text))
                    End If
                    opBGRChannel16(im16Channel3, im16BGR3, LUT(3))
                End If
                ' Like the other channels, channel 3 is processed even when the overlay is ticked,
                ' and only its display is skipped.
                If Not CheckBoxOverlay.Checked Then ' image or overlay ?
                    If imInfo.Channel(3).Resolution = 8 Then
                        imCh3.LoadImage16(imBGR3, CInt(cwse), CInt(chse))
                    Else
                        imCh3.LoadImage16(im16BGR3, CInt(cwse), CInt(chse))
                    End If
                    CurZoom = imCh3.ImageWidth
                    DrawArea(imCh3)
                    If CurExport <> "TIFF" Then
                        If CurExport = "none" Or eW = -1 Then
                            If (TrackBarZoom.Value <> 100) And CheckBoxZoom.Checked Then
                                If imCh3.ImageWidth * (TrackBarZoom.Value / 100.0) >= imCh3.Width Then
                                    TrackBarZoom.Value = 100.0 * (imCh3.Width / imCh3.ImageWidth)
                                End If
                                If imCh3.ImageHeight * (TrackBarZoom.Value / 100.0) >= imCh3.Height Then
                                    TrackBarZoom.Value = 100.0 * (imCh3.Height / imCh3.ImageHeight)
                                End If
                                imCh3.OpResizeEx(CShort(2 * (imCh3.ImageWidth * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         CShort(2 * (imCh3.ImageHeight * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         resample, False)
                            ElseIf imCh3.ImageWidth > imCh3.Width _
                                                Or imCh3.ImageHeight > imCh3.Height Then
                                cw = 2 * (imCh3.Width \ 2)
                                ch = 2 * (imCh3.Width * imCh3.ImageHeight / imCh3.ImageWidth \ 2)
                                If ch > imCh3.Height Then
                                    ch = 2 * (imCh3.Height \ 2)
                                    cw = 2 * (imCh3.Height * imCh3.ImageWidth / imCh3.ImageHeight \ 2)
                                End If
                                ' Nearest-neighbour is used for the automatic fit regardless of
                                ' the interpolation checkbox.
                                imCh3.OpResizeEx(CShort(cw), CShort(ch), ResampleType.PG_RESAMPLE_NEAREST, False)
                            End If
                        Else
                            cw = eW
                            ch = 2 * (eW * imCh3.ImageHeight / imCh3.ImageWidth \ 2)
                            If ch > eH Then
                                ch = eH
                                cw = 2 * (eH * imCh3.ImageWidth / imCh3.ImageHeight \ 2)
                            End If
                            imCh3.OpResizeEx(CShort(cw), CShort(ch), resample, False)
                        End If
                    End If
                    CurZoom = imCh3.ImageWidth / CurZoom
                    DrawSpots(imCh3)
                    DrawM(imCh3)
                    imCh3.RedrawEnabled = EnableRedraw
                Else
                    imCh3.Unload()
                End If
            End If
            ' Show channel 4
            If Enabled(3).Checked Then
                ' Per-channel reset to the full frame before channel 4 is processed.
                cw = w ' width of displayed image
                ch = h ' hight of displayed image
                cwse = w
                chse = h
                imCh4.RedrawEnabled = False
                ' Channel 4's Resolution alone picks between imChannel4 and im16Channel4.
                If imInfo.Channel(4).Resolution = 8 Then
                    If CurCrop.Enabled Then
                        opCrop8(imChannel4, CurCrop, w, h)
                        ReDim Preserve imChannel4(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim imBGR4(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels8(imChannel4, Range(3).RangeMinimum, Range(3).RangeMaximum)
                    opGamma8(imChannel4, TrackBarGammaCh4.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh4.SelectedIndex > 0 Then
                        opMedian8(imChannel4, cwse, chse, CInt(ToolStripComboBoxNoiseCh4.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh4.SelectedIndex > 0 Then
                        opBlur8(imChannel4, cwse, chse, CInt(ToolStripComboBoxBlurCh4.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh4.SelectedIndex > 0 Then
                        opSharpen8(imChannel4, cwse, chse, CInt(ToolStripComboBoxSharpCh4.Text))
                    End If
                    ' LUT(4) is used for channel 4 in both bit-depth branches.
                    opBGRChannel8(imChannel4, imBGR4, LUT(4))
                Else
                    If CurCrop.Enabled Then
                        opCrop16(im16Channel4, CurCrop, w, h)
                        ReDim Preserve im16Channel4(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim im16BGR4(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels16(im16Channel4, Range(3).RangeMinimum, Range(3).RangeMaximum)
                    opGamma16(im16Channel4, TrackBarGammaCh4.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh4.SelectedIndex > 0 Then
                        opMedian16(im16Channel4, cwse, chse, CInt(ToolStripComboBoxNoiseCh4.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh4.SelectedIndex > 0 Then
                        opBlur16(im16Channel4, cwse, chse, CInt(ToolStripComboBoxBlurCh4.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh4.SelectedIndex > 0 Then
                        opSharpen16(im16Channel4, cwse, chse, CInt(ToolStripComboBoxSharpCh4.Text))
                    End If
                    opBGRChannel16(im16Channel4, im16BGR4, LUT(4))
                End If
                If Not CheckBoxOverlay.Checked Then ' image or overlay ?
                    If imInfo.Channel(4).Resolution = 8 Then
                        imCh4.LoadImage16(imBGR4, CInt(cwse), CInt(chse))
                    Else
                        imCh4.LoadImage16(im16BGR4, CInt(cwse), CInt(chse))
                    End If
                    CurZoom = imCh4.ImageWidth
                    DrawArea(imCh4)
                    If CurExport <> "TIFF" Then
                        If CurExport = "none" Or eW = -1 Then
                            If (TrackBarZoom.Value <> 100) And CheckBoxZoom.Checked Then
                                If imCh4.ImageWidth * (TrackBarZoom.Value / 100.0) >= imCh4.Width Then
                                    TrackBarZoom.Value = 100.0 * (imCh4.Width / imCh4.ImageWidth)
                                End If
                                If imCh4.ImageHeight * (TrackBarZoom.Value / 100.0) >= imCh4.Height Then
                                    TrackBarZoom.Value = 100.0 * (imCh4.Height / imCh4.ImageHeight)
                                End If
                                ' Both target sizes are evened and converted with CShort, which
                                ' throws if a zoomed size passes 32767.
                                imCh4.OpResizeEx(CShort(2 * (imCh4.ImageWidth * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         CShort(2 * (imCh4.ImageHeight * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         resample, False)
                            ElseIf imCh4.ImageWidth > imCh4.Width _
                                                Or imCh4.ImageHeight > imCh4.Height Then
                                cw = 2 * (imCh4.Width \ 2)
                                ch = 2 * (imCh4.Width * imCh4.ImageHeight / imCh4.ImageWidth \ 2)
                                If ch > imCh4.Height Then
                                    ch = 2 * (imCh4.Height \ 2)
                                    cw = 2 * (imCh4.Height * imCh4.ImageWidth / imCh4.ImageHeight \ 2)
                                End If
                                imCh4.OpResizeEx(CShort(cw), CShort(ch), ResampleType.PG_RESAMPLE_NEAREST, False)
                            End If
                        Else
                            cw = eW
                            ch = 2 * (eW * imCh4.ImageHeight / imCh4.ImageWidth \ 2)
                            If ch > eH Then
                                ch = eH
                                cw = 2 * (eH * imCh4.ImageWidth / imCh4.ImageHeight \ 2)
                            End If
                            imCh4.OpResizeEx(CShort(cw), CShort(ch), resample, False)
                        End If
                    End If
                    CurZoom = imCh4.ImageWidth / CurZoom
                    DrawSpots(imCh4)
                    DrawM(imCh4)
                    imCh4.RedrawEnabled = EnableRedraw
                Else
                    imCh4.Unload()
                End If
            End If
            ' Show channel 5
            If Enabled(4).Checked Then
                ' Per-channel reset to the full frame before channel 5 is processed.
                cw = w ' width of displayed image
                ch = h ' hight of displayed image
                cwse = w
                chse = h
                imCh5.RedrawEnabled = False
                If imInfo.Channel(5).Resolution = 8 Then
                    If CurCrop.Enabled Then
                        opCrop8(imChannel5, CurCrop, w, h)
                        ReDim Preserve imChannel5(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim imBGR5(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels8(imChannel5, Range(4).RangeMinimum, Range(4).RangeMaximum)
                    opGamma8(imChannel5, TrackBarGammaCh5.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh5.SelectedIndex > 0 Then
                        opMedian8(imChannel5, cwse, chse, CInt(ToolStripComboBoxNoiseCh5.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh5.SelectedIndex > 0 Then
                        opBlur8(imChannel5, cwse, chse, CInt(ToolStripComboBoxBlurCh5.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh5.SelectedIndex > 0 Then
                        opSharpen8(imChannel5, cwse, chse, CInt(ToolStripComboBoxSharpCh5.Text))
                    End If
                    ' LUT(5) converts channel 5, the same step as the 16-bit branch below.
                    opBGRChannel8(imChannel5, imBGR5, LUT(5))

                Else
                    If CurCrop.Enabled Then
                        opCrop16(im16Channel5, CurCrop, w, h)
                        ReDim Preserve im16Channel5(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim im16BGR5(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels16(im16Channel5, Range(4).RangeMinimum, Range(4).RangeMaximum)
                    opGamma16(im16Channel5, TrackBarGammaCh5.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh5.SelectedIndex > 0 Then
                        opMedian16(im16Channel5, cwse, chse, CInt(ToolStripComboBoxNoiseCh5.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh5.SelectedIndex > 0 Then
                        opBlur16(im16Channel5, cwse, chse, CInt(ToolStripComboBoxBlurCh5.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh5.SelectedIndex > 0 Then
                        opSharpen16(im16Channel5, cwse, chse, CInt(ToolStripComboBoxSharpCh5.Text))
                    End If
                    ' opBGRChannel16 fills im16BGR5, which is sized for the crop when one is
                    ' active.
                    opBGRChannel16(im16Channel5, im16BGR5, LUT(5))
                End If
                If Not CheckBoxOverlay.Checked Then ' image or overlay ?
                    If imInfo.Channel(5).Resolution = 8 Then
                        imCh5.LoadImage16(imBGR5, CInt(cwse), CInt(chse))
                    Else
                        imCh5.LoadImage16(im16BGR5, CInt(cwse), CInt(chse))
                    End If
                    CurZoom = imCh5.ImageWidth
                    DrawArea(imCh5)
                    If CurExport <> "TIFF" Then
                        If CurExport = "none" Or eW = -1 Then
                            If (TrackBarZoom.Value <> 100) And CheckBoxZoom.Checked Then
                                If imCh5.ImageWidth * (TrackBarZoom.Value / 100.0) >= imCh5.Width Then
                                    TrackBarZoom.Value = 100.0 * (imCh5.Width / imCh5.ImageWidth)
                                End If
                                If imCh5.ImageHeight * (TrackBarZoom.Value / 100.0) >= imCh5.Height Then
                                    TrackBarZoom.Value = 100.0 * (imCh5.Height / imCh5.ImageHeight)
                                End If
                                imCh5.OpResizeEx(CShort(2 * (imCh5.ImageWidth * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         CShort(2 * (imCh5.ImageHeight * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         resample, False)
                            ElseIf imCh5.ImageWidth > imCh5.Width _
                                                Or imCh5.ImageHeight > imCh5.Height Then
                                cw = 2 * (imCh5.Width \ 2)
                                ch = 2 * (imCh5.Width * imCh5.ImageHeight / imCh5.ImageWidth \ 2)
                                If ch > imCh5.Height Then
                                    ch = 2 * (imCh5.Height \ 2)
                                    cw = 2 * (imCh5.Height * imCh5.ImageWidth / imCh5.ImageHeight \ 2)
                                End If
                                imCh5.OpResizeEx(CShort(cw), CShort(ch), ResampleType.PG_RESAMPLE_NEAREST, False)
                            End If
                        Else
                            cw = eW
                            ch = 2 * (eW * imCh5.ImageHeight / imCh5.ImageWidth \ 2)
                            If ch > eH Then
                                ch = eH
                                cw = 2 * (eH * imCh5.ImageWidth / imCh5.ImageHeight \ 2)
                            End If
                            ' The export resize for channel 5 uses the interpolation chosen by
                            ' CheckBoxZoomInterpolation.
                            imCh5.OpResizeEx(CShort(cw), CShort(ch), resample, False)
                        End If
                    End If
                    CurZoom = imCh5.ImageWidth / CurZoom
                    DrawSpots(imCh5)
                    DrawM(imCh5)
                    imCh5.RedrawEnabled = EnableRedraw
                Else
                    imCh5.Unload()
                End If
            End If
            ' Show channel 6
            If Enabled(5).Checked Then
                ' Per-channel reset to the full frame before channel 6 is processed.
                cw = w ' width of displayed image
                ch = h ' hight of displayed image
                cwse = w
                chse = h
                imCh6.RedrawEnabled = False
                If imInfo.Channel(6).Resolution = 8 Then
                    If CurCrop.Enabled Then
                        opCrop8(imChannel6, CurCrop, w, h)
                        ReDim Preserve imChannel6(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim imBGR6(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels8(imChannel6, Range(5).RangeMinimum, Range(5).RangeMaximum)
                    opGamma8(imChannel6, TrackBarGammaCh6.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh6.SelectedIndex > 0 Then
                        opMedian8(imChannel6, cwse, chse, CInt(ToolStripComboBoxNoiseCh6.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh6.SelectedIndex > 0 Then
                        opBlur8(imChannel6, cwse, chse, CInt(ToolStripComboBoxBlurCh6.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh6.SelectedIndex > 0 Then
                        opSharpen8(imChannel6, cwse, chse, CInt(ToolStripComboBoxSharpCh6.Text))
                    End If
                    ' LUT(6) is the last entry used, matching the sixth checkbox and Range(5).
                    opBGRChannel8(imChannel6, imBGR6, LUT(6))
                Else
                    If CurCrop.Enabled Then
                        opCrop16(im16Channel6, CurCrop, w, h)
                        ReDim Preserve im16Channel6(CurCrop.Size.Width * CurCrop.Size.Height - 1)
                        ReDim im16BGR6(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    opLevels16(im16Channel6, Range(5).RangeMinimum, Range(5).RangeMaximum)
                    opGamma16(im16Channel6, TrackBarGammaCh6.Value / 100.0)
                    ' median filter
                    If ToolStripComboBoxNoiseCh6.SelectedIndex > 0 Then
                        opMedian16(im16Channel6, cwse, chse, CInt(ToolStripComboBoxNoiseCh6.Text))
                    End If
                    ' blur
                    If ToolStripComboBoxBlurCh6.SelectedIndex > 0 Then
                        opBlur16(im16Channel6, cwse, chse, CInt(ToolStripComboBoxBlurCh6.Text))
                    End If

                    ' sharpen
                    If ToolStripComboBoxSharpCh6.SelectedIndex > 0 Then
                        opSharpen16(im16Channel6, cwse, chse, CInt(ToolStripComboBoxSharpCh6.Text))
                    End If
                    opBGRChannel16(im16Channel6, im16BGR6, LUT(6))
                End If
                If Not CheckBoxOverlay.Checked Then ' image or overlay ?
                    If imInfo.Channel(6).Resolution = 8 Then
                        imCh6.LoadImage16(imBGR6, CInt(cwse), CInt(chse))
                    Else
                        imCh6.LoadImage16(im16BGR6, CInt(cwse), CInt(chse))
                    End If
                    CurZoom = imCh6.ImageWidth
                    DrawArea(imCh6)
                    If CurExport <> "TIFF" Then
                        If CurExport = "none" Or eW = -1 Then
                            If (TrackBarZoom.Value <> 100) And CheckBoxZoom.Checked Then
                                If imCh6.ImageWidth * (TrackBarZoom.Value / 100.0) >= imCh6.Width Then
                                    TrackBarZoom.Value = 100.0 * (imCh6.Width / imCh6.ImageWidth)
                                End If
                                If imCh6.ImageHeight * (TrackBarZoom.Value / 100.0) >= imCh6.Height Then
                                    TrackBarZoom.Value = 100.0 * (imCh6.Height / imCh6.ImageHeight)
                                End If
                                imCh6.OpResizeEx(CShort(2 * (imCh6.ImageWidth * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         CShort(2 * (imCh6.ImageHeight * (TrackBarZoom.Value / 100.0) \ 2)),
                                                         resample, False)
                            ElseIf imCh6.ImageWidth > imCh6.Width _
                                                Or imCh6.ImageHeight > imCh6.Height Then
                                cw = 2 * (imCh6.Width \ 2)
                                ch = 2 * (imCh6.Width * imCh6.ImageHeight / imCh6.ImageWidth \ 2)
                                If ch > imCh6.Height Then
                                    ch = 2 * (imCh6.Height \ 2)
                                    cw = 2 * (imCh6.Height * imCh6.ImageWidth / imCh6.ImageHeight \ 2)
                                End If
                                imCh6.OpResizeEx(CShort(cw), CShort(ch), ResampleType.PG_RESAMPLE_NEAREST, False)
                            End If
                        Else
                            cw = eW
                            ch = 2 * (eW * imCh6.ImageHeight / imCh6.ImageWidth \ 2)
                            If ch > eH Then
                                ch = eH
                                cw = 2 * (eH * imCh6.ImageWidth / imCh6.ImageHeight \ 2)
                            End If
                            imCh6.OpResizeEx(CShort(cw), CShort(ch), resample, False)
                        End If
                    End If
                    ' After the sixth channel, CurZoom holds its ratio unless the overlay below
                    ' replaces it.
                    CurZoom = imCh6.ImageWidth / CurZoom
                    DrawSpots(imCh6)
                    DrawM(imCh6)
                    imCh6.RedrawEnabled = EnableRedraw
                Else
                    ' With the overlay ticked, all six channel controls end up unloaded and only
                    ' imX shows an image.
                    imCh6.Unload()
                End If
            End If
            ' show Overlay
            If CheckBoxOverlay.Checked Then
                cw = w ' width of displayed image
                ch = h ' hight of displayed image
                cwse = w
                chse = h
                ' Sizes are reset to the full frame, as for each channel.
                imX.RedrawEnabled = False
                If imInfo.Channel(1).Resolution = 8 Then
                    ' resize to original/crop width and height
                    If CurCrop.Enabled Then
                        ' Only the overlay buffer is resized for a crop, at three values per
                        ' pixel. No crop routine runs here, and without a crop the buffer keeps
                        ' whatever size it already had.
                        ReDim imOverlay(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    ' make overlay
                    opOverlayColor8()
                    ' opOverlayColor8 takes no arguments. The resulting buffer is loaded at cwse
                    ' by chse, which is the crop size when a crop is active.
                    imX.LoadImage16(imOverlay, CInt(cwse), CInt(chse))
                Else
                    ' resize to original/crop width and height
                    If CurCrop.Enabled Then
                        ReDim im16Overlay(CurCrop.Size.Width * CurCrop.Size.Height * 3 - 1)
                        cwse = CurCrop.Size.Width
                        chse = CurCrop.Size.Height
                    End If
                    ' make overlay
                    opOverlayColor16()
                    ' The 16-bit overlay goes through the same LoadImage16 call as the 8-bit one.
                    imX.LoadImage16(im16Overlay, CInt(cwse), CInt(chse))
                End If
                CurZoom = imX.ImageWidth
                DrawArea(imX)
                ' imX follows the same TIFF, export and zoom rules as the channel controls,
                ' including the shared trackbar clamp.
                If CurExport <> "TIFF" Then
                    If CurExport = "none" Or eW = -1 Then
                        If (TrackBarZoom.Value <> 100) And CheckBoxZoom.Checked Then
                            If imX.ImageWidth * (TrackBarZoom.Value / 100.0) >= imX.Width Then
                                TrackBarZoom.Value = 100.0 * (imX.Width / imX.ImageWidth)
                            End If
                            If imX.ImageHeight * (TrackBarZoom.Value / 100.0) >= imX.Height Then
                                TrackBarZoom.Value = 100.0 * (imX.Height / imX.ImageHeight)
                            End If
                            imX.OpResizeEx(CShort(2 * (imX.ImageWidth * (TrackBarZoom.Value / 100.0) \ 2)),
                                                     CShort(2 * (imX.ImageHeight * (TrackBarZoom.Value / 100.0) \ 2)),
                                                     resample, False)
                        ElseIf imX.ImageWidth > imX.Width _
                                            Or imX.ImageHeight > imX.Height Then
                            cw = 2 * (imX.Width \ 2)
                            ch = 2 * (imX.Width * imX.ImageHeight / imX.ImageWidth \ 2)
                            If ch > imX.Height Then
                                ch = 2 * (imX.Height \ 2)
                                cw = 2 * (imX.Height * imX.ImageWidth / imX.ImageHeight \ 2)
                            End If
                            ' The overlay fit is nearest-neighbour too, with even sizes derived
                            ' from imX's own Width and Height.
                            imX.OpResizeEx(CShort(cw), CShort(ch), ResampleType.PG_RESAMPLE_NEAREST, False)
                        End If
                    Else
                        cw = eW
                        ch = 2 * (eW * imX.ImageHeight / imX.ImageWidth \ 2)
                        If ch > eH Then
                            ch = eH
                            cw = 2 * (eH * imX.ImageWidth / imX.ImageHeight \ 2)
                        End If
                        imX.OpResizeEx(CShort(cw), CShort(ch), resample, False)
                    End If
                End If
                ' When the overlay is shown, this is the only ratio written in this call, so it is
                ' the one reported.
                CurZoom = imX.ImageWidth / CurZoom
                DrawSpots(imX)
                DrawM(imX)
                imX.RedrawEnabled = EnableRedraw
            Else
                ' With the overlay unticked, imX is emptied while the channel controls show their
                ' images.
                imX.Unload()

            End If
            ' Inform to redraw chart
            If doRedrawChart Then
                ' doRedrawChart selects CreateChart(False); otherwise UpdateChart is called on the
                ' existing chart.
                CreateChart(False)
            Else
                UpdateChart() ' need to update
            End If
            ' oldCurPos is set only after all drawing and chart work has finished. An exception
            ' above, such as a failed CInt, leaves it at its earlier value.
            oldCurPos = CurPos
            ' Int truncates, so a ratio of 0.4166 shows as "41%". With nothing resized, the ratio
            ' is 1 and the text is "100%".
            CheckBoxZoom.Text = CStr(Int(CurZoom * 100)) & "%"
            ' Any exception in the status updates is caught and discarded. Labels set before it
            ' keep their new text, and later ones keep their old text.
            Try
                ToolStripStatusLabelImage.Text = imInfo.Name
                ' When CurMax is above 0, the time readouts are filled for frame CurPos. Otherwise
                ' they are cleared, while LabelInfo and TrackBarTime are left as they were.
                If CurMax > 0 Then
                    ' Format pads with zeros: 12.5 seconds shows as "000012.500", and 1.25 minutes
                    ' as "0001.25".
                    ToolStripStatusLabelRelativeTimeSeconds.Text = "Secs: " & Format(imInfo.RelativeTimeStampSeconds(CurPos), "000000.000")
                    ToolStripStatusLabelRelativeTimeMinutes.Text = "Mins: " & Format(imInfo.RelativeTimeStampMinutes(CurPos), "0000.00")
                    ToolStripStatusLabelRelativeTimeHours.Text = "Hours: " & Format(imInfo.RelativeTimeStampHours(CurPos), "000.00")
                    LabelInfo.Text = "Hours: " & Format(imInfo.RelativeTimeStampHours(CurPos), "000.00")
                    ' The Tag keeps the hours without leading zeros, so 2.5 gives "2.50" where the
                    ' Text shows "002.50".
                    LabelInfo.Tag = Format(imInfo.RelativeTimeStampHours(CurPos), "##0.00")
                    If My.Settings.LivePositionOnClipboard Then
                        ' The unpadded Tag text is copied only when the LivePositionOnClipboard
                        ' setting is on, and it replaces the clipboard text on every call.
                        My.Computer.Clipboard.SetText(LabelInfo.Tag)
                    End If
                    ToolStripStatusLabelTime.Text = "Time: " & imInfo.TimeStamp(CurPos)
                    ' The frame number is padded to at least three digits: 7 shows as "007" and
                    ' 1234 as "1234".
                    ToolStripStatusLabelNumber.Text = "Nr: " & Format(CurPos, "000")

                    ' Setting TrackBarTime.Value outside its Minimum to Maximum range raises
                    ' ArgumentOutOfRangeException, which the empty Catch discards.
                    TrackBarTime.Value = CurPos
                Else
                    ' Only the status-bar labels are cleared here; the clipboard and LabelInfo
                    ' keep their previous values.
                    ToolStripStatusLabelRelativeTimeSeconds.Text = ""
                    ToolStripStatusLabelRelativeTimeMinutes.Text = ""
                    ToolStripStatusLabelRelativeTimeHours.Text = ""
                    ToolStripStatusLabelTime.Text = ""
                    ToolStripStatusLabelNumber.Text = ""
                End If
            Catch
            End Try


        End If


    End Sub
End Class
