' Loads one image plane at a time into the shared per-channel arrays. The sources are raw planar
' or interleaved files located through imInfo, ICS data files with 8-, 16- or 32-bit samples,
' numbered JPEG frames, multi-page files read with ImageBox2, and exported per-slice JPEG or TIFF
' files. Each reader first stages the plane, usually in the shared imReadInBytes or imTemp16.
' Buffer.BlockCopy then moves it into imSChannelN for 8-bit data or imS16ChannelN for wider data,
' chosen by Channel 1 to 6. ProjectionMax variants keep each pixel's maximum over slices 0 to
' numZ-1. ProjectionVar variants keep the value from the slice with the largest 3x3 spread.
Imports System.Collections.Concurrent
Imports PolyImageProLib

Module ModuleStore

    ''' <summary>
    ''' Six 8-bit plane buffers, one for each channel number 1 to 6. Every loader copies into them
    ''' in place with Buffer.BlockCopy and never assigns a new array to them. So they must already
    ''' hold at least one plane's bytes before a load. A reference taken to one of them, as
    ''' DoLoadImageICSProjectionVar takes, keeps seeing every later load.
    ''' </summary>
    Public imSChannel1() As Byte
    Public imSChannel2() As Byte
    Public imSChannel3() As Byte
    Public imSChannel4() As Byte
    Public imSChannel5() As Byte
    Public imSChannel6() As Byte
    ''' <summary>
    ''' The 16-bit counterparts, filled whenever Resolution is not 8. ICS 32-bit float samples also
    ''' land here after scaling. BlockCopy counts for these arrays are in bytes, so a plane of w*h
    ''' samples needs w*h*2.
    ''' </summary>
    Public imS16Channel1() As UInt16
    Public imS16Channel2() As UInt16
    Public imS16Channel3() As UInt16
    Public imS16Channel4() As UInt16
    Public imS16Channel5() As UInt16
    Public imS16Channel6() As UInt16

    ''' <summary>
    ''' Reads one plane into the channel's array: slice CurZ of channel Channel at time point
    ''' CurPos, from the ICS data file imInfo.FileNameIDS. The file is taken as a run of time
    ''' blocks. Each time block holds one block per channel, each channel block holds
    ''' Dimension(3).NumberOfElements slices, and each slice holds w*h samples of Resolution\8
    ''' bytes. 8- and 16-bit samples are copied raw. 32-bit samples are read as Single, scaled and
    ''' stored as 16-bit. A Channel outside 1 to 6 matches no case, so nothing is stored.
    ''' </summary>
    Public Sub DoLoadImageICS(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional CurZ As Long = 0)
        Dim fnIDS As String, planePixels As Long, y As Long, v As Single, vFactor As Single
        Dim timeBlockBytes As Integer, channelBlockBytes As Integer
        Dim imTemp16() As UInt16

        fnIDS = imInfo.FileNameIDS
        ' Byte size of one whole time point, with every channel's full z stack in it. The product
        ' is a Long, and CInt raises an OverflowException if it exceeds the Integer range.
        timeBlockBytes = CInt(w * h * imInfo.Channels * (Resolution \ 8) * imInfo.Dimension(3).NumberOfElements)
        ' Byte size of one channel's z stack at one time point. Channel N starts (N - 1) times
        ' this far into its time block.
        channelBlockBytes = CInt(w * h * (Resolution \ 8) * imInfo.Dimension(3).NumberOfElements)

        planePixels = w * h
        ReDim imTemp16(CInt(planePixels - 1))

        ' Every 32-bit float sample is multiplied by this user setting before it is clamped into
        ' the UInt16 range. It has no effect on 8- and 16-bit reads.
        vFactor = My.Settings.FloatPixelValueFactor

        If Resolution = 32 Then

            Using fs As New System.IO.FileStream(fnIDS, IO.FileMode.Open, IO.FileAccess.Read)

                With New System.IO.BinaryReader(fs)
                    ' The start offset adds the slice, channel and time offsets. Take a 512x512
                    ' 16-bit file with 2 channels and 10 slices: channelBlockBytes is 5,242,880
                    ' and timeBlockBytes is 10,485,760. CurZ 3, Channel 2 and CurPos 1 then give
                    ' 1,572,864 + 5,242,880 + 10,485,760 = 17,301,504. For 32-bit data
                    ' Resolution\8 is 4, so the same formula gives float offsets.
                    .BaseStream.Position = (CurZ * planePixels * (Resolution \ 8)) + ((Channel - 1) * channelBlockBytes) + (CurPos * timeBlockBytes)

                    For y = 0 To planePixels - 1

                        ' Each float is scaled, clamped to 0..65535 and converted with CUShort,
                        ' which rounds to the nearest integer with ties going to even. With a
                        ' factor of 100, a sample of 1.234 becomes 123. A sample of 700 gives
                        ' 70000, which is stored as 65535. Any negative sample is stored as 0.
                        v = .ReadSingle * vFactor
                        If v < 0 Then v = 0
                        If v > 65535 Then v = 65535
                        imTemp16(CInt(y)) = CUShort(v)

                    Next

                End With
            End Using

            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel6, 0, imReadInBytes.Count)

            End Select

            ' Leaves here so the raw byte read below only ever serves 8- and 16-bit data. The file
            ' was opened and closed inside the Using block, so nothing stays open.
            Exit Sub
        End If

        Using fs As New System.IO.FileStream(fnIDS, IO.FileMode.Open, IO.FileAccess.Read)

            With New System.IO.BinaryReader(fs)
                .BaseStream.Position = (CurZ * planePixels * (Resolution \ 8)) + ((Channel - 1) * channelBlockBytes) + (CurPos * timeBlockBytes)
                ' ReadBytes returns a new array of the requested length, or a shorter one if the
                ' file ends first. That array replaces the shared imReadInBytes. Its length then
                ' sets every later read and copy that uses imReadInBytes.Count, here and in the
                ' other loaders.
                imReadInBytes = .ReadBytes(imReadInBytes.Count)
            End With
        End Using

        ' Only a Resolution of exactly 8 goes to the byte arrays. Any other value reaching this
        ' point is treated as 16-bit.
        If Resolution = 8 Then
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel6, 0, imReadInBytes.Count)

            End Select
        Else
            ' The bytes are copied unchanged into the UInt16 array. So each sample's two bytes are
            ' paired in machine byte order, low byte first on little-endian hardware.
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel6, 0, imReadInBytes.Count)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds a maximum-intensity projection of one channel at time point CurPos, over slices 0 to
    ''' numZ-1 of the ICS data file. The seek formula is the one DoLoadImageICS uses, with zSlice in
    ''' place of CurZ. Slice 0 seeds the running maximum, and each later slice raises any pixel
    ''' where it is brighter. With the default numZ of 0 the loop never runs. The channel then
    ''' receives the projection buffer exactly as it was allocated.
    ''' </summary>
    Public Sub DoLoadImageICSProjectionMax(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional numZ As Long = 0)
        Dim fnIDS As String, zSlice As Long, planePixels As Long, y As Long, v As Single, vFactor As Single
        Dim timeBlockBytes As Integer, channelBlockBytes As Integer
        ' imTemp16 is declared locally here. The module's shared imTemp16, used by other loaders,
        ' is therefore left untouched by this method.
        Dim imTemp16() As UInt16, imProjTemp16() As UInt16, imProjTemp() As Byte

        fnIDS = imInfo.FileNameIDS
        timeBlockBytes = CInt(w * h * imInfo.Channels * (Resolution \ 8) * imInfo.Dimension(3).NumberOfElements)
        channelBlockBytes = CInt(w * h * (Resolution \ 8) * imInfo.Dimension(3).NumberOfElements)

        planePixels = w * h
        ReDim imTemp16(CInt(planePixels - 1))

        vFactor = My.Settings.FloatPixelValueFactor

        ' Only the projection buffer that matches channel 1's resolution gets a full plane; the
        ' buffer of the other sample width gets two elements.
        If imInfo.Channel(1).Resolution = 8 Then
            ReDim imProjTemp(CInt(planePixels - 1))
            ReDim imProjTemp16(1)
        Else
            ReDim imProjTemp(1)
            ReDim imProjTemp16(CInt(planePixels - 1))
        End If

        ' The file is reopened for every slice and the position is recomputed from scratch.
        ' Nothing from one slice's read carries over to the next except the staging buffers.
        For zSlice = 0 To numZ - 1

            If Resolution = 32 Then


                Using fs As New System.IO.FileStream(fnIDS, IO.FileMode.Open, IO.FileAccess.Read)

                    With New System.IO.BinaryReader(fs)
                        .BaseStream.Position = (zSlice * planePixels * (Resolution \ 8)) + ((Channel - 1) * channelBlockBytes) + (CurPos * timeBlockBytes)

                        For y = 0 To planePixels - 1

                            v = .ReadSingle * vFactor
                            If v < 0 Then v = 0
                            If v > 65535 Then v = 65535
                            imTemp16(CInt(y)) = CUShort(v)

                        Next

                    End With
                End Using

            Else

                Using fs As New System.IO.FileStream(fnIDS, IO.FileMode.Open, IO.FileAccess.Read)

                    With New System.IO.BinaryReader(fs)
                        .BaseStream.Position = (zSlice * planePixels * (Resolution \ 8)) + ((Channel - 1) * channelBlockBytes) + (CurPos * timeBlockBytes)
                        ' The slice lands in the shared imReadInBytes. This overwrites whatever
                        ' the previous slice or another loader left there.
                        imReadInBytes = .ReadBytes(imReadInBytes.Count)
                    End With
                End Using

            End If

            ' Slice 0 is copied straight in, so the maximum starts from real data rather than from
            ' zeros. 32-bit slices come from the local imTemp16, so their copy length is
            ' imTemp16.Count * 2 bytes.
            If zSlice = 0 Then
                If Resolution = 8 Then
                    Buffer.BlockCopy(imReadInBytes, 0, imProjTemp, 0, imReadInBytes.Count)
                ElseIf Resolution = 16 Then
                    Buffer.BlockCopy(imReadInBytes, 0, imProjTemp16, 0, imReadInBytes.Count)
                Else
                    Buffer.BlockCopy(imTemp16, 0, imProjTemp16, 0, imTemp16.Count * 2)
                End If
            Else
                If Resolution = 16 Then
                    ' A 16-bit slice is first copied into imTemp16 so the comparison works on
                    ' whole samples rather than bytes. A 32-bit slice was decoded into imTemp16
                    ' already.
                    Buffer.BlockCopy(imReadInBytes, 0, imTemp16, 0, imReadInBytes.Count)
                End If
                If Resolution <> 8 Then

                    ' Partitioner.Create(0, n) splits the index range into disjoint chunks, and
                    ' each chunk is handled by a single task. So no two tasks write the same
                    ' element of the projection. Parallel.ForEach returns only when every chunk is
                    ' done, so the next slice's read cannot overwrite the data while it is being
                    ' merged.
                    Dim rangePartitioner = Partitioner.[Create](0, imTemp16.Length)

                    Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                           ' Loop over each range element without a delegate invocation.
                                                           Dim i1 = range.Item1
                                                           Dim i2 = range.Item2 - 1
                                                           For i As Integer = i1 To i2
                                                               ' Element-wise maximum. A pixel holding 100 from
                                                               ' earlier slices becomes 130 if this slice has 130
                                                               ' there, and stays 100 if this slice has 90.
                                                               If imTemp16(i) > imProjTemp16(i) Then imProjTemp16(i) = imTemp16(i)
                                                           Next
                                                       End Sub)
                Else

                    ' The 8-bit merge reads the slice straight from imReadInBytes. The length of
                    ' that buffer decides how many pixels are compared.
                    Dim rangePartitioner = Partitioner.[Create](0, imReadInBytes.Length)

                    Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                           ' Loop over each range element without a delegate invocation.
                                                           Dim i1 = range.Item1
                                                           Dim i2 = range.Item2 - 1
                                                           For i As Integer = i1 To i2
                                                               If imReadInBytes(i) > imProjTemp(i) Then imProjTemp(i) = imReadInBytes(i)
                                                           Next
                                                       End Sub)
                End If
            End If

        Next

        ' Both 16- and 32-bit data end in the 16-bit arrays. The byte count is twice the element
        ' count of imProjTemp16.
        If Resolution <> 8 Then
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel1, 0, imProjTemp16.Count * 2)
                Case 2
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel2, 0, imProjTemp16.Count * 2)
                Case 3
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel3, 0, imProjTemp16.Count * 2)
                Case 4
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel4, 0, imProjTemp16.Count * 2)
                Case 5
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel5, 0, imProjTemp16.Count * 2)
                Case 6
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel6, 0, imProjTemp16.Count * 2)

            End Select
        Else
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel1, 0, imProjTemp.Count)
                Case 2
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel2, 0, imProjTemp.Count)
                Case 3
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel3, 0, imProjTemp.Count)
                Case 4
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel4, 0, imProjTemp.Count)
                Case 5
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel5, 0, imProjTemp.Count)
                Case 6
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel6, 0, imProjTemp.Count)

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Focus projection over slices 0 to numZ-1 for one channel and time point of an ICS file, by the
    ''' rule of DoLoadImageProjectionVar: each pixel keeps its value from the slice whose 3x3
    ''' neighbourhood has the largest spread. Each slice is read by DoLoadImageICS, so float samples
    ''' are scaled as there.
    ''' </summary>
    Public Sub DoLoadImageICSProjectionVar(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional numZ As Long = 0)
        Dim lw As Integer = CInt(w), lh As Integer = CInt(h), zSlice As Long
        ' Choose returns the array reference at position Channel, so Channel 3 yields imSChannel3.
        ' Choose returns Nothing for a Channel outside 1 to 6. The reference is taken before any
        ' slice is loaded. That works because DoLoadImageICS fills these arrays in place, so imCh
        ' and imCh16 see each new slice.
        Dim imCh() As Byte = Choose(Channel, imSChannel1, imSChannel2, imSChannel3, imSChannel4, imSChannel5, imSChannel6)
        Dim imCh16() As UInt16 = Choose(Channel, imS16Channel1, imS16Channel2, imS16Channel3, imS16Channel4, imS16Channel5, imS16Channel6)
        ' imSlice holds the current slice widened to 16 bits. imVarTemp16 holds the largest spread
        ' seen so far for each pixel, and imProjTemp16 the value picked for it. All three are
        ' plane-sized and start at zero.
        Dim imSlice(lw * lh - 1) As UInt16, imVarTemp16(lw * lh - 1) As UInt16, imProjTemp16(lw * lh - 1) As UInt16

        For zSlice = 0 To numZ - 1
            ' Each call overwrites the channel array with slice zSlice. After the loop the channel
            ' therefore holds the last slice until its interior is replaced below.
            DoLoadImageICS(Channel, Resolution, w, h, CurPos, zSlice)
            ' When copying from the byte array, Array.Copy widens each byte to a UInt16, so both
            ' paths then compute on the same element type. 32-bit data was stored in the 16-bit
            ' array by DoLoadImageICS and takes the second path.
            If Resolution = 8 Then Array.Copy(imCh, imSlice, imSlice.Length) Else Array.Copy(imCh16, imSlice, imSlice.Length)

            ' Parallel.For finishes before the next slice is read, so the lambda sees this slice's
            ' index. Slice 0 sets every visited pixel; later slices win with a larger spread only.
            Dim iZ As Integer = CInt(zSlice)
            ' There is one task per column ww, from 1 to lw-2, and each task writes only pixels in
            ' its own column, so the tasks never share an output element. Rows run from 1 to lh-2,
            ' which keeps every 3x3 neighbour index inside the plane.
            Parallel.For(1, lw - 1, Sub(ww As Integer)
                                        For c As Integer = 1 To lh - 2
                                            Dim p As Integer = ww + c * lw
                                            ' The neighbours are listed row by row. p-lw is the
                                            ' pixel above and p+lw the pixel below, so px(4) is
                                            ' the centre pixel p.
                                            Dim px As UShort() = {imSlice(p - lw - 1), imSlice(p - lw), imSlice(p - lw + 1), imSlice(p - 1), imSlice(p), imSlice(p + 1), imSlice(p + lw - 1), imSlice(p + lw), imSlice(p + lw + 1)}
                                            ' Integer division truncates the mean: nine values
                                            ' summing to 93 give 10.
                                            Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                            ' The spread is the sum of squared differences from
                                            ' that truncated mean, not divided by 9. Eight
                                            ' neighbours of 10 around a centre of 13 give a sum of
                                            ' 93, a mean of 10 and a spread of 9. A flat patch
                                            ' gives 0, so slices with more local contrast win.
                                            Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                            If iZ = 0 OrElse variance > imVarTemp16(p) Then
                                                imVarTemp16(p) = variance
                                                imProjTemp16(p) = px(4)
                                            End If
                                        Next
                                    End Sub)
        Next

        ' The border pixels keep the last slice read; the others get the value picked for them.
        For c As Integer = 1 To lh - 2
            For ww As Integer = 1 To lw - 2
                ' Only interior pixels are replaced, in the live channel array that the last
                ' DoLoadImageICS call filled. For 8-bit data CByte cannot overflow, because every
                ' picked value came from a byte.
                If Resolution = 8 Then imCh(ww + c * lw) = CByte(imProjTemp16(ww + c * lw)) Else imCh16(ww + c * lw) = imProjTemp16(ww + c * lw)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads one plane of Channel at time CurPos and slice CurZ from the raw file
    ''' imInfo.Memory.File. The start offset is Memory.Offset plus the channel's BytesInc plus the
    ''' time and z strides from imInfo. With ChannelTag 0 the plane is read in one contiguous piece.
    ''' Otherwise each pixel stores three samples side by side, and the ChannelTag-th of them is
    ''' picked. The pixel count comes from Dimension(1) and Dimension(2) of imInfo.
    ''' </summary>
    Public Sub DoLoadImage(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional CurZ As Long = 0)
        Dim fn As String, timeStrideBytes As Integer, zStrideBytes As Integer
        Dim channeloffset As Integer, channeltag As Integer
        Dim tempbuffer8() As Byte, tempbuffer12() As Byte

        fn = imInfo.Memory.File
        timeStrideBytes = imInfo.Dimension(imInfo.DimensionTime).BytesInc
        zStrideBytes = imInfo.Dimension(imInfo.DimensionZ).BytesInc
        channeloffset = imInfo.Channel(Channel).BytesInc
        channeltag = imInfo.Channel(Channel).ChannelTag

        ' These preallocations are replaced on the first ReadBytes in each pixel loop, since
        ' ReadBytes returns a new array every time.
        ReDim tempbuffer8(2)
        ReDim tempbuffer12(5)
        If channeltag = 0 Then
            Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                With New System.IO.BinaryReader(fs)
                    ' Take Memory.Offset 8, a channel BytesInc of 0, a time stride of 2,000,000
                    ' and a z stride of 100,000. CurPos 2 and CurZ 5 then start at 8 + 0 +
                    ' 4,000,000 + 500,000 = 4,500,008.
                    .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (CurZ * zStrideBytes)
                    imReadInBytes = .ReadBytes(imReadInBytes.Count)
                End With
            End Using

        Else
            If Resolution = 8 Then
                Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                    With New System.IO.BinaryReader(fs)
                        .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (CurZ * zStrideBytes)

                        ' Unlike the contiguous path, this loop writes into the existing
                        ' imReadInBytes element by element. The buffer must therefore already hold
                        ' one plane's worth of bytes.
                        For x = 0 To (imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements - 1)
                            ' Each pixel takes three bytes, and ChannelTag 1, 2 or 3 picks byte 0,
                            ' 1 or 2 of them. The file position advances three bytes per pixel, so
                            ' the whole interleaved plane is walked once.
                            tempbuffer8 = .ReadBytes(3)
                            imReadInBytes(CInt(x)) = tempbuffer8(channeltag - 1)
                        Next

                    End With
                End Using

            Else

                Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                    With New System.IO.BinaryReader(fs)
                        .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (CurZ * zStrideBytes)

                        For x = 0 To (imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements - 1)
                            ' Wider samples take two bytes each, six per pixel. ChannelTag 2, for
                            ' example, copies bytes 2 and 3 of the six into positions 2x and 2x+1,
                            ' keeping their file order.
                            tempbuffer12 = .ReadBytes(6)
                            imReadInBytes(CInt(2 * x)) = tempbuffer12(2 * (channeltag - 1))
                            imReadInBytes(CInt(2 * x + 1)) = tempbuffer12(2 * (channeltag - 1) + 1)

                        Next

                    End With
                End Using

            End If
        End If

        ' Every Resolution other than 8 goes to the 16-bit arrays. The copy length is
        ' imReadInBytes.Count in both branches.
        If Resolution = 8 Then
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel6, 0, imReadInBytes.Count)

            End Select
        Else
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel6, 0, imReadInBytes.Count)

            End Select
        End If
    End Sub


    ''' <summary>
    ''' Loads frame ZPos of a raw plugin result file into the channel array. The file is frames laid
    ''' end to end with no header. The frame size is taken from imInfo's first two dimensions and
    ''' Resolution.
    ''' </summary>
    Public Sub DoLoadPluginOutputImage(sFile As String, Channel As Long, Resolution As Integer, Optional ZPos As Integer = 0, Optional TPos As Integer = 0)
        Dim frameSize As Integer

        frameSize = imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements

        Using fs As New System.IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.Read)

            With New System.IO.BinaryReader(fs)
                ' The seek is ZPos times the frame's byte count, w*h times the bytes per sample. With
                ' 512x512 16-bit frames and ZPos 2, reading starts at byte 1048576. The read length
                ' is imReadInBytes.Count.
                .BaseStream.Position = ZPos * frameSize * (Resolution \ 8)
                imReadInBytes = .ReadBytes(imReadInBytes.Count)
            End With
        End Using

        ' The same channel dispatch as the other loaders: 8-bit data goes to imSChannelN,
        ' everything else to imS16ChannelN, and Channel values outside 1 to 6 store nothing.
        If Resolution = 8 Then
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel6, 0, imReadInBytes.Count)

            End Select
        Else
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imS16Channel6, 0, imReadInBytes.Count)

            End Select
        End If


    End Sub

    ''' <summary>
    ''' Writes the current plane of Channel to file f as raw bytes, the inverse of
    ''' DoLoadPluginOutputImage. The plane is first copied into imReadInBytes. The length of that
    ''' buffer decides how many bytes are taken from the channel and written out.
    ''' </summary>
    Public Sub DoSavePluginInputImage(f As String, Channel As Long, Resolution As Integer, Optional bAppend As Boolean = False)

        If Resolution = 8 Then
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imSChannel1, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imSChannel2, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imSChannel3, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imSChannel4, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imSChannel5, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imSChannel6, 0, imReadInBytes, 0, imReadInBytes.Count)

            End Select
        Else
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imS16Channel1, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imS16Channel2, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imS16Channel3, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imS16Channel4, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imS16Channel5, 0, imReadInBytes, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imS16Channel6, 0, imReadInBytes, 0, imReadInBytes.Count)

            End Select
        End If

        ' FileMode.Append opens f, or creates it when missing, and writes after its end, so
        ' repeated calls stack frames one after another. FileMode.Create empties an existing file
        ' first. When each write is exactly one frame, frame k of an appended sequence sits where
        ' DoLoadPluginOutputImage seeks for ZPos k.
        If bAppend Then

            Using streamwriter As New System.IO.BinaryWriter(System.IO.File.Open(f, IO.FileMode.Append))
                streamwriter.Write(imReadInBytes)
            End Using
        Else
            Using streamwriter As New System.IO.BinaryWriter(System.IO.File.Open(f, IO.FileMode.Create))
                streamwriter.Write(imReadInBytes)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Maximum projection over slices 0 to numZ-1 for the raw-file layout read by DoLoadImage, with
    ''' the same offset formula and the same planar and interleaved paths. Each slice is read into
    ''' imReadInBytes and merged into a local projection buffer. That buffer is copied to the
    ''' channel array once at the end, so the channel is not touched while slices are read.
    ''' </summary>
    Public Sub DoLoadImageProjectionMax(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional numZ As Long = 0)
        Dim fn As String, timeStrideBytes As Integer, zStrideBytes As Integer
        Dim channeloffset As Integer, channeltag As Integer, zSlice As Long
        Dim tempbuffer8() As Byte, tempbuffer12() As Byte, imProjTemp16() As UInt16, imProjTemp() As Byte

        fn = imInfo.Memory.File
        timeStrideBytes = imInfo.Dimension(imInfo.DimensionTime).BytesInc
        zStrideBytes = imInfo.Dimension(imInfo.DimensionZ).BytesInc
        channeloffset = imInfo.Channel(Channel).BytesInc
        channeltag = imInfo.Channel(Channel).ChannelTag

        ReDim tempbuffer8(2)
        ReDim tempbuffer12(5)

        ' The projection buffers are sized by channel 1's resolution, and the buffer of the other
        ' sample width gets two elements.
        If imInfo.Channel(1).Resolution = 8 Then
            ReDim imProjTemp(CInt(w * h - 1))
            ReDim imProjTemp16(1)
        Else
            ReDim imProjTemp(1)
            ReDim imProjTemp16(CInt(w * h - 1))
        End If

        For zSlice = 0 To numZ - 1

            ' The read is repeated for each slice, with zSlice in place of CurZ in the offset, and
            ' the file is reopened each time.
            If channeltag = 0 Then
                Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                    With New System.IO.BinaryReader(fs)
                        .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (zSlice * zStrideBytes)
                        imReadInBytes = .ReadBytes(imReadInBytes.Count)
                    End With
                End Using
            Else
                If Resolution = 8 Then
                    Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                        With New System.IO.BinaryReader(fs)
                            .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (zSlice * zStrideBytes)

                            For x = 0 To (imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements - 1)
                                tempbuffer8 = .ReadBytes(3)
                                imReadInBytes(CInt(x)) = tempbuffer8(channeltag - 1)
                            Next
                        End With
                    End Using
                Else
                    Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                        With New System.IO.BinaryReader(fs)
                            .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (zSlice * zStrideBytes)

                            For x = 0 To (imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements - 1)
                                tempbuffer12 = .ReadBytes(6)
                                imReadInBytes(CInt(2 * x)) = tempbuffer12(2 * (channeltag - 1))
                                imReadInBytes(CInt(2 * x + 1)) = tempbuffer12(2 * (channeltag - 1) + 1)

                            Next

                        End With
                    End Using
                End If
            End If

            ' Slice 0 seeds the projection. The 16-bit branch copies imReadInBytes.Count bytes,
            ' which fill imProjTemp16 when the read covered a whole plane.
            If zSlice = 0 Then
                If Resolution <> 8 Then
                    Buffer.BlockCopy(imReadInBytes, 0, imProjTemp16, 0, imReadInBytes.Count)
                Else
                    Buffer.BlockCopy(imReadInBytes, 0, imProjTemp, 0, imReadInBytes.Count)
                End If
            Else
                If Resolution <> 8 Then

                    ' The 16-bit path uses the module-level imTemp16, which SetMemory sizes to
                    ' w*h elements, as scratch. It is overwritten on every slice.
                    Buffer.BlockCopy(imReadInBytes, 0, imTemp16, 0, imReadInBytes.Count)
                    ' The index ranges are disjoint, so each element of imProjTemp16 is written by
                    ' one task at most. The call blocks until every range finishes, before the
                    ' next slice overwrites imTemp16.
                    Dim rangePartitioner = Partitioner.[Create](0, imTemp16.Length)

                    Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                           ' Loop over each range element without a delegate invocation.
                                                           Dim i1 = range.Item1
                                                           Dim i2 = range.Item2 - 1
                                                           For i As Integer = i1 To i2
                                                               If imTemp16(i) > imProjTemp16(i) Then imProjTemp16(i) = imTemp16(i)
                                                           Next
                                                       End Sub)
                Else

                    Dim rangePartitioner = Partitioner.[Create](0, imReadInBytes.Length)

                    Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                           ' Loop over each range element without a delegate invocation.
                                                           Dim i1 = range.Item1
                                                           Dim i2 = range.Item2 - 1
                                                           For i As Integer = i1 To i2
                                                               ' 8-bit values are compared directly from the read
                                                               ' buffer against imProjTemp, with no staging copy.
                                                               If imReadInBytes(i) > imProjTemp(i) Then imProjTemp(i) = imReadInBytes(i)
                                                           Next
                                                       End Sub)
                End If
            End If
        Next

        ' The finished projection is copied once into the channel's array. The channel is chosen
        ' as in DoLoadImage.
        If Resolution = 8 Then

            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel1, 0, imProjTemp.Count)
                Case 2
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel2, 0, imProjTemp.Count)
                Case 3
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel3, 0, imProjTemp.Count)
                Case 4
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel4, 0, imProjTemp.Count)
                Case 5
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel5, 0, imProjTemp.Count)
                Case 6
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel6, 0, imProjTemp.Count)

            End Select
        Else
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel1, 0, imProjTemp16.Count * 2)
                Case 2
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel2, 0, imProjTemp16.Count * 2)
                Case 3
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel3, 0, imProjTemp16.Count * 2)
                Case 4
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel4, 0, imProjTemp16.Count * 2)
                Case 5
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel5, 0, imProjTemp16.Count * 2)
                Case 6
                    Buffer.BlockCopy(imProjTemp16, 0, imS16Channel6, 0, imProjTemp16.Count * 2)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Focus projection for the raw-file layout. Each slice is read as in DoLoadImage, and each
    ''' interior pixel keeps its value from the slice whose 3x3 neighbourhood has the largest sum of
    ''' squared differences from the neighbourhood mean. imVarTemp16 keeps the best spread so far
    ''' for each pixel. 8-bit picks go to the local imProjTemp, and 16-bit picks go to the shared
    ''' imTemp16.
    ''' </summary>
    Public Sub DoLoadImageProjectionVar(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional numZ As Long = 0)
        Dim fn As String, timeStrideBytes As Integer, zStrideBytes As Integer
        Dim channeloffset As Integer, channeltag As Integer, zSlice As Long
        Dim tempbuffer8() As Byte, tempbuffer12() As Byte
        Dim imProjTemp16() As UInt16, imProjTemp() As Byte, imVarTemp16() As UInt16
        fn = imInfo.Memory.File
        timeStrideBytes = imInfo.Dimension(imInfo.DimensionTime).BytesInc
        zStrideBytes = imInfo.Dimension(imInfo.DimensionZ).BytesInc
        channeloffset = imInfo.Channel(Channel).BytesInc
        ' Best spread so far for each pixel. Slice 0 overwrites every interior entry, so the
        ' starting zeros only matter at the border.
        ReDim imVarTemp16(CInt(w * h - 1))
        channeltag = imInfo.Channel(Channel).ChannelTag

        ReDim tempbuffer8(2)
        ReDim tempbuffer12(5)

        If imInfo.Channel(1).Resolution = 8 Then
            ReDim imProjTemp(CInt(w * h - 1))
            ReDim imProjTemp16(1)
        Else
            ReDim imProjTemp(1)
            ReDim imProjTemp16(CInt(w * h - 1))
        End If

        For zSlice = 0 To numZ - 1

            If channeltag = 0 Then
                Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                    With New System.IO.BinaryReader(fs)
                        .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (zSlice * zStrideBytes)
                        imReadInBytes = .ReadBytes(imReadInBytes.Count)
                    End With
                End Using
            Else
                If Resolution = 8 Then
                    Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                        With New System.IO.BinaryReader(fs)
                            .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (zSlice * zStrideBytes)

                            For x = 0 To (imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements - 1)
                                tempbuffer8 = .ReadBytes(3)
                                imReadInBytes(CInt(x)) = tempbuffer8(channeltag - 1)
                            Next
                        End With
                    End Using
                Else
                    Using fs As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read)

                        With New System.IO.BinaryReader(fs)
                            .BaseStream.Position = imInfo.Memory.Offset + channeloffset + (CurPos * timeStrideBytes) + (zSlice * zStrideBytes)

                            For x = 0 To (imInfo.Dimension(1).NumberOfElements * imInfo.Dimension(2).NumberOfElements - 1)
                                tempbuffer12 = .ReadBytes(6)
                                imReadInBytes(CInt(2 * x)) = tempbuffer12(2 * (channeltag - 1))
                                imReadInBytes(CInt(2 * x + 1)) = tempbuffer12(2 * (channeltag - 1) + 1)

                            Next

                        End With
                    End Using
                End If
            End If

            ' zSlice is copied into an Integer that the lambdas capture. Each Parallel.For
            ' completes before the loop advances, so the lambdas always see this slice's index.
            Dim iZ As Integer = CInt(zSlice)
            If Resolution <> 8 Then
                ' The 16-bit slice is unpacked into imProjTemp16 and read from there, while the
                ' picks go to imTemp16. Source and result therefore never overlap, and no task
                ' reads a value another task has just written.
                Buffer.BlockCopy(imReadInBytes, 0, imProjTemp16, 0, imReadInBytes.Count)
                ' Parallel.For's upper bound is exclusive, so ww runs from 1 to w-2 and c from 1
                ' to h-2. Pixels outside that range are never written and keep what the output
                ' buffer held before.
                Parallel.For(1, CInt(w - 1), Sub(ww As Integer)
                                                  For c As Integer = 1 To CInt(h - 2)
                                                      ' p = ww + c*w is the row-major index. With w 512,
                                                      ' column 3 and row 2, p is 1027. Its neighbours are
                                                      ' 514 to 516, 1026 to 1028 and 1538 to 1540.
                                                      Dim p As Integer = CInt(ww + c * w)
                                                      Dim px As UShort() = {imProjTemp16(p - w - 1), imProjTemp16(p - w), imProjTemp16(p - w + 1), imProjTemp16(p - 1), imProjTemp16(p), imProjTemp16(p + 1), imProjTemp16(p + w - 1), imProjTemp16(p + w), imProjTemp16(p + w + 1)}
                                                      Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                      Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                      ' The test is strictly greater, so when two slices
                                                      ' have equal spread the earlier slice's value stays.
                                                      If iZ = 0 OrElse variance > imVarTemp16(p) Then
                                                          imVarTemp16(p) = variance
                                                          imTemp16(p) = px(4)
                                                      End If
                                                  Next
                                              End Sub)
            Else
                ' The 8-bit path scores the slice straight from imReadInBytes and writes picks
                ' into imProjTemp. The byte values are widened into the UShort neighbourhood
                ' array.
                Parallel.For(1, CInt(w - 1), Sub(ww As Integer)
                                                  For c As Integer = 1 To CInt(h - 2)
                                                      Dim p As Integer = CInt(ww + c * w)
                                                      Dim px As UShort() = {imReadInBytes(p - w - 1), imReadInBytes(p - w), imReadInBytes(p - w + 1), imReadInBytes(p - 1), imReadInBytes(p), imReadInBytes(p + 1), imReadInBytes(p + w - 1), imReadInBytes(p + w), imReadInBytes(p + w + 1)}
                                                      Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                      Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                      If iZ = 0 OrElse variance > imVarTemp16(p) Then
                                                          imVarTemp16(p) = variance
                                                          ' px(4) is at most 255 here, so it fits the byte
                                                          ' buffer.
                                                          imProjTemp(p) = px(4)
                                                      End If
                                                  Next
                                              End Sub)
            End If
        Next

        If Resolution = 8 Then

            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel1, 0, imProjTemp.Count)
                Case 2
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel2, 0, imProjTemp.Count)
                Case 3
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel3, 0, imProjTemp.Count)
                Case 4
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel4, 0, imProjTemp.Count)
                Case 5
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel5, 0, imProjTemp.Count)
                Case 6
                    Buffer.BlockCopy(imProjTemp, 0, imSChannel6, 0, imProjTemp.Count)

            End Select
        Else
            ' The 16-bit result comes from the module-level imTemp16, which SetMemory sizes to
            ' w*h elements.
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imTemp16.Count * 2)
                Case 2
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel2, 0, imTemp16.Count * 2)
                Case 3
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel3, 0, imTemp16.Count * 2)
                Case 4
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel4, 0, imTemp16.Count * 2)
                Case 5
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel5, 0, imTemp16.Count * 2)
                Case 6
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel6, 0, imTemp16.Count * 2)

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Loads frame CurPos of a numbered JPEG sequence. The file name is imInfo.Memory.File followed
    ''' by a four-character frame number and .jpg, with frames counted from 1. The image is read at
    ''' 8-bit precision and copied only into the 8-bit channel arrays.
    ''' </summary>
    Public Sub DoLoadImageCI(Channel As Long, CurPos As Long)
        Dim cif As PolyImageProLib.ImageBox2Class, sFile As String

        sFile = imInfo.Memory.File


        cif = New PolyImageProLib.ImageBox2Class
        cif.Load16BitPrecision = False
        ' In VB, + binds tighter than &, so CurPos + 1 is added before it is joined to the zero
        ' prefix. Right then keeps the last four characters.
        sFile = sFile & Right(Format("0000" & CurPos + 1, ""), 4) & ".jpg"
        cif.Load(sFile, 0)

        ' The returned array replaces imReadInBytes, so its length becomes the copy length here
        ' and in later loaders that use imReadInBytes.Count.
        imReadInBytes = cif.GetImage16

        Select Case Channel

            Case 1
                Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
            Case 2
                Buffer.BlockCopy(imReadInBytes, 0, imSChannel2, 0, imReadInBytes.Count)
            Case 3
                Buffer.BlockCopy(imReadInBytes, 0, imSChannel3, 0, imReadInBytes.Count)
            Case 4
                Buffer.BlockCopy(imReadInBytes, 0, imSChannel4, 0, imReadInBytes.Count)
            Case 5
                Buffer.BlockCopy(imReadInBytes, 0, imSChannel5, 0, imReadInBytes.Count)
            Case 6
                Buffer.BlockCopy(imReadInBytes, 0, imSChannel6, 0, imReadInBytes.Count)

        End Select
    End Sub

    ''' <summary>
    ''' Probes a JPEG sequence by loading its first frame, the base name plus the number 1 in four
    ''' characters. On success it reports that frame's width and height. It also counts the files in
    ''' the same folder whose names start with the base file name and end in .jpg. On failure w, h
    ''' and n keep whatever the caller passed in, and the result is what Load returned.
    ''' </summary>
    Public Function CheckImageCI(sFile As String, ByRef w As Integer, ByRef h As Integer, ByRef n As Integer) As Boolean
        Dim cif As ImageBox2, f As String

        cif = New ImageBox2Class
        cif.Load16BitPrecision = False
        f = sFile & Right(Format("0000" & 1, ""), 4) & ".jpg"

        Dim result As Boolean = cif.Load(f, 0)

        If result Then
            w = cif.ImageWidth
            h = cif.ImageHeight
            ' The count takes every file that matches the pattern, so any .jpg sharing the prefix
            ' counts as a frame.
            n = IO.Directory.GetFiles(IO.Path.GetDirectoryName(f), IO.Path.GetFileName(sFile) & "*.jpg").Count
        End If

        cif = Nothing

        Return result
    End Function

    ''' <summary>
    ''' Maximum projection over pages 0 to numZ-1 of the file imInfo.Memory.File, read page by page
    ''' with ImageBox2. One-channel files are merged for channel 1 only; other files merge the first
    ''' three channels separately. Each page is loaded into the live channel arrays, which hold the
    ''' last page until the projection is copied back at the end. numZ is not declared in this
    ''' method, so the page count comes from shared state.
    ''' </summary>
    Public Sub DoLoadImageFFProjectionMax()
        Dim imfs As PolyImageProLib.ImageBox2, w As Long, h As Long, z As Integer
        Dim f As String
        ' Projection buffers for up to three channels: the Sch arrays for 8-bit data and the Tch
        ' arrays for 16-bit data. Only the set matching channel 1's resolution gets full planes.
        Dim imPrjBWSch1() As Byte, imPrjBWTch1() As UShort, imPrjBWSch2() As Byte, imPrjBWTch2() As UShort, imPrjBWSch3() As Byte, imPrjBWTch3() As UShort

        w = imInfo.Dimension(1).NumberOfElements
        h = imInfo.Dimension(2).NumberOfElements
        f = imInfo.Memory.File
        imfs = New ImageBox2

        If imInfo.Channel(1).Resolution = 8 Then

            ReDim imPrjBWSch1(CInt(w * h - 1))
            ReDim imPrjBWTch1(1)

            ReDim imPrjBWSch2(CInt(w * h - 1))
            ReDim imPrjBWTch2(1)

            ReDim imPrjBWSch3(CInt(w * h - 1))
            ReDim imPrjBWTch3(1)

        Else

            ReDim imPrjBWSch1(1)
            ReDim imPrjBWTch1(CInt(w * h - 1))

            ReDim imPrjBWSch2(1)
            ReDim imPrjBWTch2(CInt(w * h - 1))

            ReDim imPrjBWSch3(1)
            ReDim imPrjBWTch3(CInt(w * h - 1))
        End If

        For z = 0 To numZ - 1

            ' If the file is missing, no page is loaded. The channel arrays keep their previous
            ' contents, and those are still merged below.
            If imInfo.Channel(1).Resolution = 8 Then
                imfs.Load16BitPrecision = False
                If IO.File.Exists(f) Then
                    imfs.Load(f, z)
                    If imInfo.Channels = 1 Then
                        ' One-channel files return the page as a single array. Other files have
                        ' GetImageChannels fill the first three channel arrays directly.
                        imReadInBytes = imfs.GetImage16
                        Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                    Else
                        imfs.GetImageChannels(imSChannel1, imSChannel2, imSChannel3, Nothing)
                    End If

                    imfs.Unload()
                End If
            Else
                imfs.Load16BitPrecision = True
                If IO.File.Exists(f) Then
                    imfs.Load(f, z)
                    If imInfo.Channels = 1 Then
                        ' The returned array replaces the shared imTemp16 before it is copied into
                        ' channel 1.
                        imTemp16 = imfs.GetImage16
                        Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imTemp16.Count * 2)
                    Else
                        imfs.GetImageChannels(imS16Channel1, imS16Channel2, imS16Channel3, Nothing)
                    End If

                    imfs.Unload()
                End If

            End If

            If imInfo.Channels = 1 Then

                ' Page 0 seeds the projection from the channel arrays that were just loaded.
                If z = 0 Then
                    If imInfo.Channel(1).Resolution = 8 Then
                        Buffer.BlockCopy(imSChannel1, 0, imPrjBWSch1, 0, imPrjBWSch1.Count)
                    Else
                        Buffer.BlockCopy(imS16Channel1, 0, imPrjBWTch1, 0, imPrjBWTch1.Count * 2)
                    End If
                Else
                    If imInfo.Channel(1).Resolution = 8 Then

                        ' The copy length is imReadInBytes.Count, so that many pixels of channel 1
                        ' are staged and compared.
                        Buffer.BlockCopy(imSChannel1, 0, imReadInBytes, 0, imReadInBytes.Count)

                        ' Each index range goes to a single task, so every element of the
                        ' projection has one writer. The call returns only after all ranges are
                        ' merged.
                        Dim rangePartitioner As OrderablePartitioner(Of Tuple(Of Integer, Integer)) = Partitioner.Create(0, imReadInBytes.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imReadInBytes(i) > imPrjBWSch1(i) Then imPrjBWSch1(i) = imReadInBytes(i)
                                                               Next
                                                           End Sub)

                    Else
                        ' The 16-bit merge goes through the module-level imTemp16, which SetMemory
                        ' sizes to w*h elements.
                        Buffer.BlockCopy(imS16Channel1, 0, imTemp16, 0, imTemp16.Count * 2)
                        Dim rangePartitioner As OrderablePartitioner(Of Tuple(Of Integer, Integer)) = Partitioner.Create(0, imTemp16.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imTemp16(i) > imPrjBWTch1(i) Then imPrjBWTch1(i) = imTemp16(i)
                                                               Next
                                                           End Sub)

                    End If
                End If

            Else

                If z = 0 Then
                    If imInfo.Channel(1).Resolution = 8 Then

                        Buffer.BlockCopy(imSChannel1, 0, imPrjBWSch1, 0, imPrjBWSch1.Count)
                        Buffer.BlockCopy(imSChannel2, 0, imPrjBWSch2, 0, imPrjBWSch2.Count)
                        Buffer.BlockCopy(imSChannel3, 0, imPrjBWSch3, 0, imPrjBWSch3.Count)
                    Else
                        Buffer.BlockCopy(imS16Channel1, 0, imPrjBWTch1, 0, imPrjBWTch1.Count * 2)
                        Buffer.BlockCopy(imS16Channel2, 0, imPrjBWTch2, 0, imPrjBWTch2.Count * 2)
                        Buffer.BlockCopy(imS16Channel3, 0, imPrjBWTch3, 0, imPrjBWTch3.Count * 2)

                    End If


                Else

                    If imInfo.Channel(1).Resolution = 8 Then

                        Buffer.BlockCopy(imSChannel1, 0, imReadInBytes, 0, imReadInBytes.Count)

                        Dim rangePartitioner As OrderablePartitioner(Of Tuple(Of Integer, Integer)) = Partitioner.Create(0, imReadInBytes.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imReadInBytes(i) > imPrjBWSch1(i) Then imPrjBWSch1(i) = imReadInBytes(i)
                                                               Next
                                                           End Sub)

                        ' The same staging buffer is reused for channels 2 and 3. Each merge
                        ' finishes before the next copy overwrites that buffer.
                        Buffer.BlockCopy(imSChannel2, 0, imReadInBytes, 0, imReadInBytes.Count)
                        rangePartitioner = Partitioner.Create(0, imReadInBytes.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imReadInBytes(i) > imPrjBWSch2(i) Then imPrjBWSch2(i) = imReadInBytes(i)
                                                               Next
                                                           End Sub)
                        Buffer.BlockCopy(imSChannel3, 0, imReadInBytes, 0, imReadInBytes.Count)
                        rangePartitioner = Partitioner.Create(0, imReadInBytes.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imReadInBytes(i) > imPrjBWSch3(i) Then imPrjBWSch3(i) = imReadInBytes(i)
                                                               Next
                                                           End Sub)

                    Else

                        Buffer.BlockCopy(imS16Channel1, 0, imTemp16, 0, imTemp16.Count * 2)
                        Dim rangePartitioner As OrderablePartitioner(Of Tuple(Of Integer, Integer)) = Partitioner.Create(0, imTemp16.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imTemp16(i) > imPrjBWTch1(i) Then imPrjBWTch1(i) = imTemp16(i)
                                                               Next
                                                           End Sub)

                        Buffer.BlockCopy(imS16Channel2, 0, imTemp16, 0, imTemp16.Count * 2)
                        rangePartitioner = Partitioner.Create(0, imTemp16.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imTemp16(i) > imPrjBWTch2(i) Then imPrjBWTch2(i) = imTemp16(i)
                                                               Next
                                                           End Sub)

                        Buffer.BlockCopy(imS16Channel3, 0, imTemp16, 0, imTemp16.Count * 2)
                        rangePartitioner = Partitioner.Create(0, imTemp16.Length)

                        Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                               ' Loop over each range element without a delegate invocation.
                                                               Dim i1 = range.Item1
                                                               Dim i2 = range.Item2 - 1
                                                               For i As Integer = i1 To i2
                                                                   If imTemp16(i) > imPrjBWTch3(i) Then imPrjBWTch3(i) = imTemp16(i)
                                                               Next
                                                           End Sub)

                    End If
                End If

            End If

        Next

        ' Channel 1's resolution decides the path for all channels. Channels 2 and 3 are written
        ' back only when Channels is exactly 3.
        If imInfo.Channel(1).Resolution = 8 Then

            Buffer.BlockCopy(imPrjBWSch1, 0, imSChannel1, 0, imPrjBWSch1.Count)
            If imInfo.Channels = 3 Then
                Buffer.BlockCopy(imPrjBWSch2, 0, imSChannel2, 0, imPrjBWSch2.Count)
                Buffer.BlockCopy(imPrjBWSch3, 0, imSChannel3, 0, imPrjBWSch3.Count)
            End If
        Else

            Buffer.BlockCopy(imPrjBWTch1, 0, imS16Channel1, 0, imPrjBWTch1.Count * 2)
            If imInfo.Channels = 3 Then
                Buffer.BlockCopy(imPrjBWTch2, 0, imS16Channel2, 0, imPrjBWTch2.Count * 2)
                Buffer.BlockCopy(imPrjBWTch3, 0, imS16Channel3, 0, imPrjBWTch3.Count * 2)
            End If

        End If
        ' Only the reference is dropped here; each loaded page was already unloaded right after it
        ' was read.
        imfs = Nothing


    End Sub

    ''' <summary>
    ''' Focus projection over pages 0 to numZ-1 of the multi-page file, loading each page into the
    ''' live channel arrays as DoLoadImageFF does. Channel 1 is always scored, and channels 2 and 3
    ''' only when Channels is 3. Every interior pixel takes its value from the page whose 3x3
    ''' neighbourhood has the largest sum of squared deviations from the mean. Results are kept in
    ''' local buffers and copied to the channel arrays after the last page.
    ''' </summary>
    Public Sub DoLoadImageFFProjectionVar()
        Dim imfs As PolyImageProLib.ImageBox2, z As Integer, w As Integer, h As Integer
        Dim f As String
        Dim bufferSch1() As Byte, bufferTch1() As UInt16, bufferSch2() As Byte, bufferTch2() As UInt16, bufferSch3() As Byte, bufferTch3() As UInt16, imVarTempCh1() As UInt16, imVarTempCh2() As UInt16, imVarTempCh3() As UInt16

        f = imInfo.Memory.File

        imfs = New ImageBox2

        w = CInt(imInfo.Dimension(1).NumberOfElements)
        h = CInt(imInfo.Dimension(2).NumberOfElements)
        ' imVarTempCh1 holds the best spread seen so far per pixel of channel 1; channels 2 and 3
        ' keep theirs in imVarTempCh2 and imVarTempCh3, so each channel picks its own pages.
        ReDim imVarTempCh1(w * h - 1)
        ReDim imVarTempCh2(w * h - 1)
        ReDim imVarTempCh3(w * h - 1)

        ' The buffers are sized by channel 1's resolution. The buffer of the other sample width
        ' gets two elements.
        If imInfo.Channel(1).Resolution = 8 Then
            ReDim bufferSch1(w * h - 1)
            ReDim bufferTch1(1)
            ReDim bufferSch2(w * h - 1)
            ReDim bufferTch2(1)
            ReDim bufferSch3(w * h - 1)
            ReDim bufferTch3(1)
        Else

            ReDim bufferSch1(1)
            ReDim bufferTch1(w * h - 1)
            ReDim bufferSch2(1)
            ReDim bufferTch2(w * h - 1)
            ReDim bufferSch3(1)
            ReDim bufferTch3(w * h - 1)
        End If

        For z = 0 To numZ - 1

            ' If the file is missing, the channel arrays keep their earlier contents and are
            ' scored again for this page.
            If imInfo.Channel(1).Resolution = 8 Then
                imfs.Load16BitPrecision = False
                If IO.File.Exists(f) Then
                    imfs.Load(f, z)
                    If imInfo.Channels = 1 Then
                        imReadInBytes = imfs.GetImage16
                        Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                    Else
                        imfs.GetImageChannels(imSChannel1, imSChannel2, imSChannel3, Nothing)
                    End If

                    imfs.Unload()
                End If
            Else
                imfs.Load16BitPrecision = True
                If IO.File.Exists(f) Then
                    imfs.Load(f, z)
                    If imInfo.Channels = 1 Then
                        imTemp16 = imfs.GetImage16
                        Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imTemp16.Count * 2)
                    Else
                        imfs.GetImageChannels(imS16Channel1, imS16Channel2, imS16Channel3, Nothing)
                    End If

                    imfs.Unload()
                End If

            End If

            ' The page index is captured for the lambdas. Each Parallel.For ends before the next
            ' page is loaded.
            Dim iZ As Integer = z
            If imInfo.Channel(1).Resolution = 8 Then

                ' Channel 1 is staged in imReadInBytes and scored from there. imReadInBytes.Count
                ' bytes are copied, so the buffer must hold one plane.
                Buffer.BlockCopy(imSChannel1, 0, imReadInBytes, 0, imReadInBytes.Count)
                ' The upper bound is exclusive: ww runs from 1 to w-2 and c from 1 to h-2. Pixels
                ' outside that range keep the zero they were allocated with.
                Parallel.For(1, w - 1, Sub(ww As Integer)
                                           For c As Integer = 1 To h - 2
                                               Dim p As Integer = ww + c * w
                                               ' The 3x3 window is read row by row: with w 100, p
                                               ' 205 reads pixels 104 to 106, 204 to 206 and 304 to
                                               ' 306.
                                               Dim px As UShort() = {imReadInBytes(p - w - 1), imReadInBytes(p - w), imReadInBytes(p - w + 1), imReadInBytes(p - 1), imReadInBytes(p), imReadInBytes(p + 1), imReadInBytes(p + w - 1), imReadInBytes(p + w), imReadInBytes(p + w + 1)}
                                               Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                               Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                               ' Page 0 writes every visited pixel, which
                                               ' initialises imVarTempCh1. Later pages win only with
                                               ' a strictly larger spread, so ties keep the earlier
                                               ' page.
                                               If iZ = 0 OrElse variance > imVarTempCh1(p) Then
                                                   imVarTempCh1(p) = variance
                                                   ' CByte is exact here because px(4) came from a
                                                   ' byte.
                                                   bufferSch1(p) = CByte(px(4))
                                               End If
                                           Next
                                       End Sub)
            Else
                ' 16-bit channel 1 is staged in the shared imTemp16, which must hold one plane.
                ' Each column task then writes only its own pixels of bufferTch1.
                Buffer.BlockCopy(imS16Channel1, 0, imTemp16, 0, imTemp16.Count * 2)

                Parallel.For(1, w - 1, Sub(ww As Integer)
                                           For c As Integer = 1 To h - 2
                                               Dim p As Integer = ww + c * w
                                               Dim px As UShort() = {imTemp16(p - w - 1), imTemp16(p - w), imTemp16(p - w + 1), imTemp16(p - 1), imTemp16(p), imTemp16(p + 1), imTemp16(p + w - 1), imTemp16(p + w), imTemp16(p + w + 1)}
                                               Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                               Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                               If iZ = 0 OrElse variance > imVarTempCh1(p) Then
                                                   imVarTempCh1(p) = variance
                                                   bufferTch1(p) = px(4)
                                               End If
                                           Next
                                       End Sub)
            End If
            ' Channels 2 and 3 are scored only for three-channel files, each against its own
            ' spread array. Files with two channels, or with more than three, get channel 1 only.
            If imInfo.Channels = 3 Then
                ' Each of channels 2 and 3 picks its 8- or 16-bit path by its own resolution,
                ' while the output buffers were sized by channel 1's.
                If imInfo.Channel(2).Resolution = 8 Then
                    Buffer.BlockCopy(imSChannel2, 0, imReadInBytes, 0, imReadInBytes.Count)
                    Parallel.For(1, w - 1, Sub(ww As Integer)
                                               For c As Integer = 1 To h - 2
                                                   Dim p As Integer = ww + c * w
                                                   Dim px As UShort() = {imReadInBytes(p - w - 1), imReadInBytes(p - w), imReadInBytes(p - w + 1), imReadInBytes(p - 1), imReadInBytes(p), imReadInBytes(p + 1), imReadInBytes(p + w - 1), imReadInBytes(p + w), imReadInBytes(p + w + 1)}
                                                   Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                   Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                   If iZ = 0 OrElse variance > imVarTempCh2(p) Then
                                                       imVarTempCh2(p) = variance
                                                       bufferSch2(p) = CByte(px(4))
                                                   End If
                                               Next
                                           End Sub)
                Else
                    Buffer.BlockCopy(imS16Channel2, 0, imTemp16, 0, imTemp16.Count * 2)
                    Parallel.For(1, w - 1, Sub(ww As Integer)
                                               For c As Integer = 1 To h - 2
                                                   Dim p As Integer = ww + c * w
                                                   Dim px As UShort() = {imTemp16(p - w - 1), imTemp16(p - w), imTemp16(p - w + 1), imTemp16(p - 1), imTemp16(p), imTemp16(p + 1), imTemp16(p + w - 1), imTemp16(p + w), imTemp16(p + w + 1)}
                                                   Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                   Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                   If iZ = 0 OrElse variance > imVarTempCh2(p) Then
                                                       imVarTempCh2(p) = variance
                                                       bufferTch2(p) = px(4)
                                                   End If
                                               Next
                                           End Sub)
                End If
                If imInfo.Channel(3).Resolution = 8 Then
                    Buffer.BlockCopy(imSChannel3, 0, imReadInBytes, 0, imReadInBytes.Count)
                    Parallel.For(1, w - 1, Sub(ww As Integer)
                                               For c As Integer = 1 To h - 2
                                                   Dim p As Integer = ww + c * w
                                                   Dim px As UShort() = {imReadInBytes(p - w - 1), imReadInBytes(p - w), imReadInBytes(p - w + 1), imReadInBytes(p - 1), imReadInBytes(p), imReadInBytes(p + 1), imReadInBytes(p + w - 1), imReadInBytes(p + w), imReadInBytes(p + w + 1)}
                                                   Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                   Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                   If iZ = 0 OrElse variance > imVarTempCh3(p) Then
                                                       imVarTempCh3(p) = variance
                                                       bufferSch3(p) = CByte(px(4))
                                                   End If
                                               Next
                                           End Sub)
                Else
                    Buffer.BlockCopy(imS16Channel3, 0, imTemp16, 0, imTemp16.Count * 2)
                    Parallel.For(1, w - 1, Sub(ww As Integer)
                                               For c As Integer = 1 To h - 2
                                                   Dim p As Integer = ww + c * w
                                                   Dim px As UShort() = {imTemp16(p - w - 1), imTemp16(p - w), imTemp16(p - w + 1), imTemp16(p - 1), imTemp16(p), imTemp16(p + 1), imTemp16(p + w - 1), imTemp16(p + w), imTemp16(p + w + 1)}
                                                   Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                   Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                   If iZ = 0 OrElse variance > imVarTempCh3(p) Then
                                                       imVarTempCh3(p) = variance
                                                       bufferTch3(p) = px(4)
                                                   End If
                                               Next
                                           End Sub)
                End If


            End If

        Next
        ' The copy-back replaces the last loaded page that is still in the channel arrays. For
        ' three-channel files, all three channels are replaced.
        If imInfo.Channel(1).Resolution = 8 Then
            Buffer.BlockCopy(bufferSch1, 0, imSChannel1, 0, bufferSch1.Count)
            If imInfo.Channels = 3 Then
                Buffer.BlockCopy(bufferSch2, 0, imSChannel2, 0, bufferSch2.Count)
                Buffer.BlockCopy(bufferSch3, 0, imSChannel3, 0, bufferSch3.Count)
            End If
        Else

            Buffer.BlockCopy(bufferTch1, 0, imS16Channel1, 0, bufferTch1.Count * 2)
            If imInfo.Channels = 3 Then
                Buffer.BlockCopy(bufferTch2, 0, imS16Channel2, 0, bufferTch2.Count * 2)
                Buffer.BlockCopy(bufferTch3, 0, imS16Channel3, 0, bufferTch3.Count * 2)
            End If
        End If
        imfs = Nothing

    End Sub

    ''' <summary>
    ''' Loads page CurZ of imInfo.Memory.File with ImageBox2 into the channel arrays, at 8- or
    ''' 16-bit precision as channel 1's resolution decides. One-channel files go to channel 1
    ''' through the shared imReadInBytes or imTemp16. Other files fill the first three channel
    ''' arrays directly. When the file does not exist nothing is loaded, and the arrays keep their
    ''' contents.
    ''' </summary>
    Public Sub DoLoadImageFF(Optional CurZ As Long = 0)
        Dim imfs As PolyImageProLib.ImageBox2, f As String

        f = imInfo.Memory.File

        imfs = New ImageBox2

        If imInfo.Channel(1).Resolution = 8 Then
            imfs.Load16BitPrecision = False
            If IO.File.Exists(f) Then
                imfs.Load(f, CurZ)
                If imInfo.Channels = 1 Then
                    imReadInBytes = imfs.GetImage16
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                Else
                    imfs.GetImageChannels(imSChannel1, imSChannel2, imSChannel3, Nothing)
                End If

                imfs.Unload()

            End If
        Else
            imfs.Load16BitPrecision = True
            If IO.File.Exists(f) Then
                imfs.Load(f, CurZ)
                If imInfo.Channels = 1 Then
                    imTemp16 = imfs.GetImage16
                    ' The copy length is imTemp16.Count * 2 bytes, so the whole returned 16-bit
                    ' array is copied.
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imTemp16.Count * 2)
                Else
                    imfs.GetImageChannels(imS16Channel1, imS16Channel2, imS16Channel3, Nothing)
                End If

                imfs.Unload()

            End If
        End If


        imfs = Nothing
    End Sub

    ''' <summary>
    ''' Loads one channel plane from per-image files written by an export, named from
    ''' imInfo.Memory.File plus a _t part, an optional _z part and a _ch part. If the exact file is
    ''' missing, it falls back to a name without the z part, then to one without the time part. When
    ''' no candidate exists, the staging buffer keeps its previous contents, and that is what is
    ''' copied into the channel.
    ''' </summary>
    Public Sub DoLoadImageExport(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional CurZ As Long = 0)
        Dim fn As String, fTemp As String, f As String
        Dim imfs As PolyImageProLib.ImageBox2

        fn = imInfo.Memory.File


        imfs = New ImageBox2

        If Resolution = 8 Then

            imfs.Load16BitPrecision = False
            ' The index is prefixed with zeros. Right then cuts it to as many characters as the
            ' formatted last time index has, so every name in a series has the same width.
            fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
            ' The z part is added only when the third dimension has elements. Its width comes from
            ' the z dimension's last index.
            If imInfo.Dimension(3).NumberOfElements > 0 Then fTemp = fTemp & "_z" & Right(Format("00000" & CurZ, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
            ' Channel numbers are zero-based in the name: Channel 1 gives _ch00 and Channel 3
            ' gives _ch02.
            fTemp = fTemp & "_ch0" & (Channel - 1)
            f = fTemp & ".jpg"
            If IO.File.Exists(f) Then
                imfs.Load(f, 0)
                ' For JPEG files the plane is taken from the second array slot of
                ' GetImageChannels. TIFF files are read with GetImage16, whose result replaces
                ' imReadInBytes.
                imfs.GetImageChannels(Nothing, imReadInBytes, Nothing, Nothing)
            Else
                f = fTemp & ".tif"
                If IO.File.Exists(f) Then
                    imfs.Load(f, 0)
                    imReadInBytes = imfs.GetImage16
                Else
                    'No Exported Z Projection. Here we use the first slice instead
                    fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                    fTemp = fTemp & "_ch0" & (Channel - 1)
                    f = fTemp & ".jpg"
                    If IO.File.Exists(f) Then
                        imfs.Load(f, 0)
                        imfs.GetImageChannels(Nothing, imReadInBytes, Nothing, Nothing)
                    Else
                        ' Next the time part is dropped instead, and the z-and-channel name is
                        ' tried as .jpg and then as .tif.
                        fTemp = fn & "_z" & Right(Format("00000" & CurZ, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                        fTemp = fTemp & "_ch0" & (Channel - 1)
                        f = fTemp & ".jpg"
                        If IO.File.Exists(f) Then
                            imfs.Load(f, 0)
                            imfs.GetImageChannels(Nothing, imReadInBytes, Nothing, Nothing)
                        Else
                            f = fTemp & ".tif"
                            If IO.File.Exists(f) Then
                                imfs.Load(f, 0)
                                imReadInBytes = imfs.GetImage16
                            End If
                        End If
                    End If

                End If

            End If

            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel6, 0, imReadInBytes.Count)

            End Select
        Else

            ' The 16-bit path tries only .tif names, in the same order, and stages the plane in
            ' the shared imTemp16.
            imfs.Load16BitPrecision = True
            fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
            If imInfo.Dimension(3).NumberOfElements > 0 Then fTemp = fTemp & "_z" & Right(Format("00000" & CurZ, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
            fTemp = fTemp & "_ch0" & (Channel - 1)
            f = fTemp & ".tif"
            If IO.File.Exists(f) Then
                imfs.Load(f, 0)
                imfs.GetImageChannels(Nothing, imTemp16, Nothing, Nothing)
            Else
                'No Exported Z Projection. Here we use the first slice instead
                fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                fTemp = fTemp & "_ch0" & (Channel - 1)
                f = fTemp & ".tif"
                If IO.File.Exists(f) Then
                    imfs.Load(f, 0)
                    imfs.GetImageChannels(Nothing, imTemp16, Nothing, Nothing)
                Else
                    fTemp = fn & "_z" & Right(Format("00000" & CurZ, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                    fTemp = fTemp & "_ch0" & (Channel - 1)
                    f = fTemp & ".tif"
                    If IO.File.Exists(f) Then
                        imfs.Load(f, 0)
                        imfs.GetImageChannels(Nothing, imTemp16, Nothing, Nothing)
                    Else
                        f = fTemp & ".tif"
                        If IO.File.Exists(f) Then
                            imfs.Load(f, 0)
                            imTemp16 = imfs.GetImage16

                        End If
                    End If
                End If

            End If
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imTemp16.Count * 2)
                Case 2
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel2, 0, imTemp16.Count * 2)
                Case 3
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel3, 0, imTemp16.Count * 2)
                Case 4
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel4, 0, imTemp16.Count * 2)
                Case 5
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel5, 0, imTemp16.Count * 2)
                Case 6
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel6, 0, imTemp16.Count * 2)

            End Select

        End If

        ' Unload is called even when no candidate file was found and nothing was loaded.
        imfs.Unload()
        imfs = Nothing
    End Sub

    ''' <summary>
    ''' Maximum projection over slices 0 to numZ-1 of exported per-slice files, using
    ''' DoLoadImageExport's naming and fallbacks with zSlice in the z part. Each slice lands in
    ''' imProjTemp or imProjTemp16. The running maximum is kept in the shared imReadInBytes for
    ''' 8-bit or imTemp16 for 16-bit, the reverse of the buffer roles in the other projection
    ''' methods. When a fallback name without z is used, every slice loads the same file, so the
    ''' result equals that image.
    ''' </summary>
    Public Sub DoLoadImageExportProjectionMax(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional numZ As Long = 0)
        Dim fn As String, zSlice As Long
        Dim imProjTemp16() As UInt16, imProjTemp() As Byte, fTemp As String
        Dim imfs As PolyImageProLib.ImageBox2, f As String

        fn = imInfo.Memory.File

        If imInfo.Channel(1).Resolution = 8 Then
            ReDim imProjTemp(CInt(w * h - 1))
            ReDim imProjTemp16(1)
        Else
            ReDim imProjTemp(1)
            ReDim imProjTemp16(CInt(w * h - 1))
        End If
        imfs = New ImageBox2

        ' One ImageBox2 instance is created before the loop and reused for each slice.
        For zSlice = 0 To numZ - 1
            If Resolution = 8 Then


                imfs.Load16BitPrecision = False
                fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                If imInfo.Dimension(3).NumberOfElements > 0 Then fTemp = fTemp & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                fTemp = fTemp & "_ch0" & (Channel - 1)
                f = fTemp & ".jpg"
                If IO.File.Exists(f) Then
                    imfs.Load(f, 0)
                    imfs.GetImageChannels(Nothing, imProjTemp, Nothing, Nothing)
                Else
                    fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                    fTemp = fTemp & "_ch0" & (Channel - 1)
                    f = fTemp & ".jpg"
                    If IO.File.Exists(f) Then
                        imfs.Load(f, 0)
                        imfs.GetImageChannels(Nothing, imProjTemp, Nothing, Nothing)
                    Else
                        '3D Stack has different naming convention "_z"
                        fTemp = fn & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                        fTemp = fTemp & "_ch0" & (Channel - 1)
                        f = fTemp & ".jpg"
                        If IO.File.Exists(f) Then
                            imfs.Load(f, 0)
                            imfs.GetImageChannels(Nothing, imProjTemp, Nothing, Nothing)
                        Else
                            f = fTemp & ".tif"
                            If IO.File.Exists(f) Then
                                imfs.Load(f, 0)
                                imProjTemp = imfs.GetImage16
                            End If
                        End If
                    End If
                End If
            Else

                imfs.Load16BitPrecision = True
                fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                If imInfo.Dimension(3).NumberOfElements > 0 Then fTemp = fTemp & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                fTemp = fTemp & "_ch0" & (Channel - 1)
                f = fTemp & ".tif"
                If IO.File.Exists(f) Then
                    imfs.Load(f, 0)
                    imfs.GetImageChannels(Nothing, imProjTemp16, Nothing, Nothing)
                Else
                    fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                    fTemp = fTemp & "_ch0" & (Channel - 1)
                    f = fTemp & ".tif"
                    If IO.File.Exists(f) Then
                        imfs.Load(f, 0)
                        imfs.GetImageChannels(Nothing, imProjTemp16, Nothing, Nothing)
                    Else
                        '3D Stack has different naming convention "_z"
                        fTemp = fn & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                        fTemp = fTemp & "_ch0" & (Channel - 1)
                        f = fTemp & ".tif"
                        If IO.File.Exists(f) Then
                            imfs.Load(f, 0)
                            imfs.GetImageChannels(Nothing, imProjTemp16, Nothing, Nothing)
                        Else
                            f = fTemp & ".tif"
                            If IO.File.Exists(f) Then
                                imfs.Load(f, 0)
                                imProjTemp16 = imfs.GetImage16
                            End If
                        End If
                    End If
                End If
            End If

            ' Slice 0 seeds the running maximum in the shared buffer, so later slices are compared
            ' against real data.
            If zSlice = 0 Then
                If Resolution <> 8 Then
                    Buffer.BlockCopy(imProjTemp16, 0, imTemp16, 0, imReadInBytes.Count)
                Else
                    ' The byte count is imReadInBytes.Count, so the seed covers as many pixels as
                    ' the shared buffer holds.
                    Buffer.BlockCopy(imProjTemp, 0, imReadInBytes, 0, imReadInBytes.Count)
                End If

            Else
                If Resolution <> 8 Then
                    Dim rangePartitioner = Partitioner.[Create](0, imTemp16.Length)

                    Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                           ' Loop over each range element without a delegate invocation.
                                                           Dim i1 = range.Item1
                                                           Dim i2 = range.Item2 - 1
                                                           For i As Integer = i1 To i2
                                                               ' Here imTemp16 is the accumulator and imProjTemp16
                                                               ' holds the new slice. Each range task writes only
                                                               ' its own indices.
                                                               If (imProjTemp16(i) > imTemp16(i)) Then imTemp16(i) = imProjTemp16(i)
                                                           Next
                                                       End Sub)
                Else

                    Dim rangePartitioner = Partitioner.[Create](0, imReadInBytes.Length)

                    Parallel.ForEach(rangePartitioner, Sub(range, loopState)
                                                           ' Loop over each range element without a delegate invocation.
                                                           Dim i1 = range.Item1
                                                           Dim i2 = range.Item2 - 1
                                                           For i As Integer = i1 To i2
                                                               ' The 8-bit accumulator is imReadInBytes, which is
                                                               ' raised wherever the new slice in imProjTemp is
                                                               ' brighter.
                                                               If (imProjTemp(i) > imReadInBytes(i)) Then imReadInBytes(i) = imProjTemp(i)
                                                           Next
                                                       End Sub)
                End If
            End If
        Next

        imfs = Nothing

        ' The result is copied from the shared accumulators into the channel array, with the same
        ' channel dispatch as the other loaders.
        If Resolution = 8 Then

            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel6, 0, imReadInBytes.Count)

            End Select
        Else
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imTemp16.Count * 2)
                Case 2
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel2, 0, imTemp16.Count * 2)
                Case 3
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel3, 0, imTemp16.Count * 2)
                Case 4
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel4, 0, imTemp16.Count * 2)
                Case 5
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel5, 0, imTemp16.Count * 2)
                Case 6
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel6, 0, imTemp16.Count * 2)

            End Select
        End If
    End Sub



    ''' <summary>
    ''' Focus projection over exported per-slice files. Each slice is loaded with the naming and
    ''' fallbacks of DoLoadImageExportProjectionMax. Each interior pixel takes the centre value of
    ''' the slice whose 3x3 neighbourhood has the largest sum of squared deviations from the mean,
    ''' and imVarTemp16 holds the best spread so far. Picks land in the shared imReadInBytes for
    ''' 8-bit or imTemp16 for 16-bit.
    ''' </summary>
    Public Sub DoLoadImageExportProjectionVar(Channel As Long, Resolution As Integer, w As Long, h As Long, CurPos As Long, Optional numZ As Long = 0)
        Dim fn As String, zSlice As Long
        Dim imProjTemp16() As UInt16, imProjTemp() As Byte, imVarTemp16() As UInt16, fTemp As String
        Dim imfs As PolyImageProLib.ImageBox2, f As String

        fn = imInfo.Memory.File
        imfs = New ImageBox2
        ' Local spread array, all zeros at the start. Slice 0 overwrites every interior entry,
        ' whatever it holds.
        ReDim imVarTemp16(CInt(w * h - 1))
        If imInfo.Channel(1).Resolution = 8 Then
            ReDim imProjTemp(CInt(w * h - 1))
            ReDim imProjTemp16(1)
        Else
            ReDim imProjTemp(1)
            ReDim imProjTemp16(CInt(w * h - 1))
        End If

        For zSlice = 0 To numZ - 1

            If Resolution = 8 Then


                imfs.Load16BitPrecision = False
                fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                If imInfo.Dimension(3).NumberOfElements > 0 Then fTemp = fTemp & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                fTemp = fTemp & "_ch0" & (Channel - 1)
                f = fTemp & ".jpg"
                If IO.File.Exists(f) Then
                    imfs.Load(f, 0)
                    imfs.GetImageChannels(Nothing, imProjTemp, Nothing, Nothing)
                Else
                    fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                    fTemp = fTemp & "_ch0" & (Channel - 1)
                    f = fTemp & ".jpg"
                    If IO.File.Exists(f) Then
                        imfs.Load(f, 0)
                        imfs.GetImageChannels(Nothing, imProjTemp, Nothing, Nothing)
                    Else
                        '3D Stack has different naming convention "_z"
                        fTemp = fn & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                        fTemp = fTemp & "_ch0" & (Channel - 1)
                        f = fTemp & ".jpg"
                        If IO.File.Exists(f) Then
                            imfs.Load(f, 0)
                            imfs.GetImageChannels(Nothing, imProjTemp, Nothing, Nothing)
                        Else
                            f = fTemp & ".tif"
                            If IO.File.Exists(f) Then
                                imfs.Load(f, 0)
                                imProjTemp = imfs.GetImage16
                            End If
                        End If
                    End If
                End If
            Else

                imfs.Load16BitPrecision = True
                fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                If imInfo.Dimension(3).NumberOfElements > 0 Then fTemp = fTemp & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                fTemp = fTemp & "_ch0" & (Channel - 1)
                f = fTemp & ".tif"
                If IO.File.Exists(f) Then
                    imfs.Load(f, 0)
                    imfs.GetImageChannels(Nothing, imProjTemp16, Nothing, Nothing)
                Else
                    fTemp = fn & "_t" & Right(Format("00000" & CurPos, ""), Len(Format(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1, "")))
                    fTemp = fTemp & "_ch0" & (Channel - 1)
                    f = fTemp & ".tif"
                    If IO.File.Exists(f) Then
                        imfs.Load(f, 0)
                        imfs.GetImageChannels(Nothing, imProjTemp16, Nothing, Nothing)
                    Else
                        '3D Stack has different naming convention "_z"
                        fTemp = fn & "_z" & Right(Format("00000" & zSlice, ""), Len(Format(imInfo.Dimension(imInfo.DimensionZ).NumberOfElements - 1, "")))
                        fTemp = fTemp & "_ch0" & (Channel - 1)
                        f = fTemp & ".tif"
                        If IO.File.Exists(f) Then
                            imfs.Load(f, 0)
                            imfs.GetImageChannels(Nothing, imProjTemp16, Nothing, Nothing)
                        Else
                            f = fTemp & ".tif"
                            If IO.File.Exists(f) Then
                                imfs.Load(f, 0)
                                imProjTemp16 = imfs.GetImage16
                            End If
                        End If
                    End If
                End If
            End If

            ' The slice index is captured for the lambdas. Each Parallel.For ends before the next
            ' slice is loaded.
            Dim iZ As Integer = CInt(zSlice)
            If Resolution <> 8 Then
                ' The upper bound is exclusive: ww runs from 1 to w-2 and c from 1 to h-2.
                ' Pixels outside that range keep the earlier contents of the output buffer.
                Parallel.For(1, CInt(w - 1), Sub(ww As Integer)
                                                  For c As Integer = 1 To CInt(h - 2)
                                                      Dim p As Integer = CInt(ww + c * w)
                                                      ' The window is read from the slice just loaded into
                                                      ' imProjTemp16, while picks are written to imTemp16.
                                                      ' So no task reads a value that another task has
                                                      ' written.
                                                      Dim px As UShort() = {imProjTemp16(p - w - 1), imProjTemp16(p - w), imProjTemp16(p - w + 1), imProjTemp16(p - 1), imProjTemp16(p), imProjTemp16(p + 1), imProjTemp16(p + w - 1), imProjTemp16(p + w), imProjTemp16(p + w + 1)}
                                                      Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                      Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                      If iZ = 0 OrElse variance > imVarTemp16(p) Then
                                                          imVarTemp16(p) = variance
                                                          imTemp16(p) = px(4)
                                                      End If
                                                  Next
                                              End Sub)
            Else
                Parallel.For(1, CInt(w - 1), Sub(ww As Integer)
                                                  For c As Integer = 1 To CInt(h - 2)
                                                      Dim p As Integer = CInt(ww + c * w)
                                                      ' The 8-bit slice in imProjTemp is scored, and the
                                                      ' picked centre value goes to imReadInBytes.
                                                      Dim px As UShort() = {imProjTemp(p - w - 1), imProjTemp(p - w), imProjTemp(p - w + 1), imProjTemp(p - 1), imProjTemp(p), imProjTemp(p + 1), imProjTemp(p + w - 1), imProjTemp(p + w), imProjTemp(p + w + 1)}
                                                      Dim avg As UShort = (px(0) + px(1) + px(2) + px(3) + px(4) + px(5) + px(6) + px(7) + px(8)) \ 9
                                                      Dim variance As UShort = (px(0) - avg) * (px(0) - avg) + (px(1) - avg) * (px(1) - avg) + (px(2) - avg) * (px(2) - avg) + (px(3) - avg) * (px(3) - avg) + (px(4) - avg) * (px(4) - avg) + (px(5) - avg) * (px(5) - avg) + (px(6) - avg) * (px(6) - avg) + (px(7) - avg) * (px(7) - avg) + (px(8) - avg) * (px(8) - avg)
                                                      If iZ = 0 OrElse variance > imVarTemp16(p) Then
                                                          imVarTemp16(p) = variance
                                                          ' px(4) came from a byte, so it fits imReadInBytes
                                                          ' without loss.
                                                          imReadInBytes(p) = px(4)
                                                      End If
                                                  Next
                                              End Sub)
            End If
        Next

        imfs = Nothing

        ' The picks are copied from the shared buffers into the channel array. The borders carry
        ' whatever those buffers held before the first slice.
        If Resolution = 8 Then

            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel1, 0, imReadInBytes.Count)
                Case 2
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel2, 0, imReadInBytes.Count)
                Case 3
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel3, 0, imReadInBytes.Count)
                Case 4
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel4, 0, imReadInBytes.Count)
                Case 5
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel5, 0, imReadInBytes.Count)
                Case 6
                    Buffer.BlockCopy(imReadInBytes, 0, imSChannel6, 0, imReadInBytes.Count)

            End Select
        Else
            Select Case Channel

                Case 1
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel1, 0, imTemp16.Count * 2)
                Case 2
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel2, 0, imTemp16.Count * 2)
                Case 3
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel3, 0, imTemp16.Count * 2)
                Case 4
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel4, 0, imTemp16.Count * 2)
                Case 5
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel5, 0, imTemp16.Count * 2)
                Case 6
                    Buffer.BlockCopy(imTemp16, 0, imS16Channel6, 0, imTemp16.Count * 2)

            End Select
        End If
    End Sub
End Module
