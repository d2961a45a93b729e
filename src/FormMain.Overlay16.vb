' Builds a 16-bit image with three values per pixel in im16Overlay from up to six source channels
' picked by the channel checkboxes. Channels are visited in fixed order 1 to 6. The first checked
' one is copied straight into the overlay, and each later checked one is blended onto the running
' result through MixRGB. Each channel supplies either its single-value plane im16ChannelN,
' repeated into all three slots, or its interleaved plane im16BGRN, depending on whether LUT(N) is
' "Gray". Every pass is a Parallel.ForEach over the same index ranges, and since each call returns
' only when its pass ends, each blend reads the finished output of the passes before it.
Imports System.Collections.Concurrent
Imports PolyImageProLib.ImageProConsts
Imports PolyImageProLib.imageLibPro

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Preconditions: im16Overlay and every im16BGRN used must hold at least 3 times as many
    ''' elements as im16Channel1, and every im16ChannelN used at least as many as im16Channel1. If
    ''' no box is checked, no pass runs and im16Overlay keeps whatever it held before.
    ''' </summary>
    Private Sub opOverlayColor16()
        ' Array position k maps to channel k+1, so aCheckbox(k) goes with LUT(k+1),
        ' im16Channel(k+1) and im16BGR(k+1).
        Dim aCheckbox = New CheckBox() {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}

        ' The pixel count comes from im16Channel1 alone and is reused by every pass. Each range is
        ' a (from inclusive, to exclusive) tuple, which is why the loops stop at Item2 - 1.
        Dim parts = Partitioner.Create(0, im16Channel1.Length)

        ' Stays True until some channel has been written, so the first checked channel initializes
        ' the overlay instead of blending onto stale data. For example, with only boxes 2 and 4
        ' checked, channel 2 is copied and channel 4 is mixed onto it.
        Dim bFirstChannel As Boolean = True
        If aCheckbox(0).Checked Then
            bFirstChannel = False
            ' Each index i writes only its own three slots 3i to 3i+2, so workers never write the
            ' same element and no locking is needed.
            Parallel.ForEach(parts,
            Sub(range, loopState)
                For i As Integer = range.Item1 To range.Item2 - 1
                    ' LUT(1) is tested for every pixel, but it does not change during the pass, so
                    ' a whole pass takes the same branch.
                    If LUT(1) = "Gray" Then
                        ' A single gray value is repeated into all three slots, which gives a
                        ' neutral gray pixel in the overlay.
                        im16Overlay(3 * i) = im16Channel1(i)
                        im16Overlay(3 * i + 1) = im16Channel1(i)
                        im16Overlay(3 * i + 2) = im16Channel1(i)
                    Else
                        ' The color plane is already interleaved like the overlay, so slot 3i+c
                        ' copies straight across.
                        im16Overlay(3 * i) = im16BGR1(3 * i)
                        im16Overlay(3 * i + 1) = im16BGR1(3 * i + 1)
                        im16Overlay(3 * i + 2) = im16BGR1(3 * i + 2)
                    End If
                Next i
            End Sub)
        End If

        If aCheckbox(1).Checked Then
            ' True here only when channel 1 was unchecked, so channel 2 becomes the base layer.
            If bFirstChannel Then
                bFirstChannel = False
                Parallel.ForEach(parts,
                Sub(range, loopState)
                    For i As Integer = range.Item1 To range.Item2 - 1
                        If LUT(2) = "Gray" Then
                            im16Overlay(3 * i) = im16Channel2(i)
                            im16Overlay(3 * i + 1) = im16Channel2(i)
                            im16Overlay(3 * i + 2) = im16Channel2(i)
                        Else
                            im16Overlay(3 * i) = im16BGR2(3 * i)
                            im16Overlay(3 * i + 1) = im16BGR2(3 * i + 1)
                            im16Overlay(3 * i + 2) = im16BGR2(3 * i + 2)
                        End If
                    Next i
                End Sub)
            Else
                ' Blends channel 2 onto the existing overlay in place. Each i reads and then
                ' writes only its own three slots, so this stays race-free.
                Parallel.ForEach(parts,
                    Sub(range, loopState)
                        ' Declared inside the lambda so each worker has its own outputs. If they
                        ' were shared across threads, pixels could take another thread's result.
                        Dim b As Integer
                        Dim g As Integer
                        Dim r As Integer

                        For i As Integer = range.Item1 To range.Item2 - 1
                            If LUT(2) = "Gray" Then
                                ' MixRGB receives its values in r, g, b order, which is slot 3i+2,
                                ' then 3i+1, then 3i: first the current overlay pixel, then the
                                ' incoming channel's pixel, then the three outputs and
                                ' UInt16.MaxValue.
                                MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16Channel2(i), im16Channel2(i), im16Channel2(i), r, g, b, UInt16.MaxValue)
                            Else
                                ' Same call as the gray branch, with the color plane's three
                                ' distinct components in place of the repeated gray value.
                                MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16BGR2(3 * i + 2), im16BGR2(3 * i + 1), im16BGR2(3 * i), r, g, b, UInt16.MaxValue)

                            End If
                            ' The outputs go back into the b, g, r slots in the same order they
                            ' were read. CUShort throws OverflowException if an output falls
                            ' outside 0 to 65535.
                            im16Overlay(3 * i) = CUShort(b)
                            im16Overlay(3 * i + 1) = CUShort(g)
                            im16Overlay(3 * i + 2) = CUShort(r)
                        Next i
                    End Sub)
            End If
        End If

        ' Channel 3 follows the same copy-or-blend rule and uses whatever channels 1 and 2 left in
        ' the overlay.
        If aCheckbox(2).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Parallel.ForEach(parts,
                Sub(range, loopState)
                    For i As Integer = range.Item1 To range.Item2 - 1
                        If LUT(3) = "Gray" Then
                            im16Overlay(3 * i) = im16Channel3(i)
                            im16Overlay(3 * i + 1) = im16Channel3(i)
                            im16Overlay(3 * i + 2) = im16Channel3(i)
                        Else
                            im16Overlay(3 * i) = im16BGR3(3 * i)
                            im16Overlay(3 * i + 1) = im16BGR3(3 * i + 1)
                            im16Overlay(3 * i + 2) = im16BGR3(3 * i + 2)
                        End If
                    Next i
                End Sub)
            Else


                ' Blend pass for channel 3. It runs only after the earlier Parallel.ForEach calls
                ' have returned, so it sees their complete result.
                Parallel.ForEach(parts,
            Sub(range, loopState)
                Dim b As Integer
                Dim g As Integer
                Dim r As Integer

                For i As Integer = range.Item1 To range.Item2 - 1
                    If LUT(3) = "Gray" Then
                        MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16Channel3(i), im16Channel3(i), im16Channel3(i), r, g, b, UInt16.MaxValue)
                    Else
                        MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16BGR3(3 * i + 2), im16BGR3(3 * i + 1), im16BGR3(3 * i), r, g, b, UInt16.MaxValue)

                    End If
                    im16Overlay(3 * i) = CUShort(b)
                    im16Overlay(3 * i + 1) = CUShort(g)
                    im16Overlay(3 * i + 2) = CUShort(r)
                Next i
            End Sub)
            End If
        End If

        ' Channel 4 follows the same copy-or-blend rule. It is the base layer only if channels 1
        ' to 3 were all unchecked.
        If aCheckbox(3).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Parallel.ForEach(parts,
                Sub(range, loopState)
                    For i As Integer = range.Item1 To range.Item2 - 1
                        If LUT(4) = "Gray" Then
                            im16Overlay(3 * i) = im16Channel4(i)
                            im16Overlay(3 * i + 1) = im16Channel4(i)
                            im16Overlay(3 * i + 2) = im16Channel4(i)
                        Else
                            im16Overlay(3 * i) = im16BGR4(3 * i)
                            im16Overlay(3 * i + 1) = im16BGR4(3 * i + 1)
                            im16Overlay(3 * i + 2) = im16BGR4(3 * i + 2)
                        End If
                    Next i
                End Sub)
            Else

                Parallel.ForEach(parts,
                          Sub(range, loopState)
                              Dim b As Integer
                              Dim g As Integer
                              Dim r As Integer

                              For i As Integer = range.Item1 To range.Item2 - 1
                                  If LUT(4) = "Gray" Then
                                      MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16Channel4(i), im16Channel4(i), im16Channel4(i), r, g, b, UInt16.MaxValue)
                                  Else
                                      MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16BGR4(3 * i + 2), im16BGR4(3 * i + 1), im16BGR4(3 * i), r, g, b, UInt16.MaxValue)

                                  End If
                                  im16Overlay(3 * i) = CUShort(b)
                                  im16Overlay(3 * i + 1) = CUShort(g)
                                  im16Overlay(3 * i + 2) = CUShort(r)
                              Next i
                          End Sub)
            End If
        End If


        ' Channel 5 follows the same rule. Because bFirstChannel only moves from True to False, at
        ' most one channel is ever copied and every other checked channel is blended.
        If aCheckbox(4).Checked Then
            If bFirstChannel Then
                bFirstChannel = False
                Parallel.ForEach(parts,
                Sub(range, loopState)
                    For i As Integer = range.Item1 To range.Item2 - 1
                        If LUT(5) = "Gray" Then
                            im16Overlay(3 * i) = im16Channel5(i)
                            im16Overlay(3 * i + 1) = im16Channel5(i)
                            im16Overlay(3 * i + 2) = im16Channel5(i)
                        Else
                            im16Overlay(3 * i) = im16BGR5(3 * i)
                            im16Overlay(3 * i + 1) = im16BGR5(3 * i + 1)
                            im16Overlay(3 * i + 2) = im16BGR5(3 * i + 2)
                        End If
                    Next i
                End Sub)
            Else

                Parallel.ForEach(parts,
                Sub(range, loopState)
                    Dim b As Integer
                    Dim g As Integer
                    Dim r As Integer

                    For i As Integer = range.Item1 To range.Item2 - 1
                        If LUT(5) = "Gray" Then
                            MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16Channel5(i), im16Channel5(i), im16Channel5(i), r, g, b, UInt16.MaxValue)
                        Else
                            MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16BGR5(3 * i + 2), im16BGR5(3 * i + 1), im16BGR5(3 * i), r, g, b, UInt16.MaxValue)

                        End If
                        im16Overlay(3 * i) = CUShort(b)
                        im16Overlay(3 * i + 1) = CUShort(g)
                        im16Overlay(3 * i + 2) = CUShort(r)
                    Next i
                End Sub)
            End If
        End If

        ' Channel 6 is the last channel visited, so when it is checked and not the base layer, its
        ' blend produces the final overlay.
        If aCheckbox(5).Checked Then
            If bFirstChannel Then
                bFirstChannel = False


                Parallel.ForEach(parts,
                Sub(range, loopState)
                    For i As Integer = range.Item1 To range.Item2 - 1
                        If LUT(6) = "Gray" Then
                            im16Overlay(3 * i) = im16Channel6(i)
                            im16Overlay(3 * i + 1) = im16Channel6(i)
                            im16Overlay(3 * i + 2) = im16Channel6(i)
                        Else
                            im16Overlay(3 * i) = im16BGR6(3 * i)
                            im16Overlay(3 * i + 1) = im16BGR6(3 * i + 1)
                            im16Overlay(3 * i + 2) = im16BGR6(3 * i + 2)
                        End If
                    Next i
                End Sub)
            Else

                ' Same blend as the earlier channels, with per-worker b, g and r for the same
                ' thread-isolation reason.
                Parallel.ForEach(parts,
                          Sub(range, loopState)
                              Dim b As Integer
                              Dim g As Integer
                              Dim r As Integer

                              For i As Integer = range.Item1 To range.Item2 - 1
                                  If LUT(6) = "Gray" Then
                                      MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16Channel6(i), im16Channel6(i), im16Channel6(i), r, g, b, UInt16.MaxValue)
                                  Else
                                      MixRGB(im16Overlay(3 * i + 2), im16Overlay(3 * i + 1), im16Overlay(3 * i), im16BGR6(3 * i + 2), im16BGR6(3 * i + 1), im16BGR6(3 * i), r, g, b, UInt16.MaxValue)

                                  End If
                                  ' After this write, im16Overlay holds the composite of every
                                  ' checked channel in order 1 to 6.
                                  im16Overlay(3 * i) = CUShort(b)
                                  im16Overlay(3 * i + 1) = CUShort(g)
                                  im16Overlay(3 * i + 2) = CUShort(r)
                              Next i
                          End Sub)
            End If
        End If

    End Sub


End Class
