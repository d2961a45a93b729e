' Applies point operations and neighbourhood filters to flat, row-major grayscale image buffers,
' mostly in a Byte (8-bit) and a UInt16 (16-bit) form. Sample x + y * w is column x of row y, and
' results land in the caller's array rather than a returned one. Point operations split the index
' range with Partitioner.Create and process each chunk in Parallel.ForEach. Neighbourhood filters
' run Parallel.For over columns, read the original samples and write a separate buffer that is
' copied back afterwards, so no pixel sees a neighbour already changed in the same pass. The
' methods share no state with each other except the module-level imLUT table, which the fire, ice
' and redhot names load for the color conversion's table path.
Option Strict Off
Option Explicit On
Imports System.Collections.Concurrent

Module ModuleImageProcessing
    ' ***************************************************************************************************
    ' IMAGE PROCESSING using System Parallel Threads for Speed
    ' ***************************************************************************************************

    Public Sub opBGRChannel16(ByVal imOp() As UInt16, ByVal imOut() As UInt16, ByVal sLUT As String)
        ' convert gray to color RBG or clear color
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))
        ' lut holds three on/off flags matching the samples of each output triple: index 0 fills
        ' 3*i, 1 fills 3*i+1 and 2 fills 3*i+2. ColorMode picks the flag-copy path; otherwise the
        ' imLUT table path runs.
        Dim lut As Long(), ColorMode As Boolean
        Dim imTemp() As UInt16

        ColorMode = False
        lut = New Long(3) {}

        ' Matching ignores case through LCase. A name not listed leaves ColorMode False and imLUT
        ' untouched, so the table path runs with whatever imLUT already holds.
        Select Case LCase(sLUT)
            Case "gray"
                ColorMode = True
                lut(0) = 1
                lut(1) = 1
                lut(2) = 1
            Case "blue"
                ColorMode = True
                lut(0) = 1
                lut(1) = 0
                lut(2) = 0
            Case "green"
                ColorMode = True
                lut(0) = 0
                lut(1) = 1
                lut(2) = 0
            Case "red"
                ColorMode = True
                lut(0) = 0
                lut(1) = 0
                lut(2) = 1
            Case "cyan"
                ColorMode = True
                lut(0) = 1
                lut(1) = 1
                lut(2) = 0
            Case "magenta"
                ColorMode = True
                lut(0) = 1
                lut(1) = 0
                lut(2) = 1
            Case "yellow"
                ColorMode = True
                lut(0) = 0
                lut(1) = 1
                lut(2) = 1
            Case "fire"
                ' Loads 768 bytes of the named resource into imLUT, which the table path reads as
                ' imLUT(channel, level) with channel 0 to 2 and an 8-bit level.
                System.Buffer.BlockCopy(My.Resources.fire1, 0, imLUT, 0, 768)
            Case "ice"
                System.Buffer.BlockCopy(My.Resources.ice1, 0, imLUT, 0, 768)
            Case "redhot"
                System.Buffer.BlockCopy(My.Resources.redhot1, 0, imLUT, 0, 768)
        End Select

        ' ReDim gives a fresh zeroed buffer sized like imOut, so in the flag path any channel
        ' whose flag is 0 stays 0; e.g. "red" writes only 3*i+2 and the other two samples stay
        ' black. imOut must hold at least 3 * imOp.Length elements.
        ReDim imTemp(UBound(imOut))
        ' Partitioner.Create(0, n) yields half-open ranges [Item1, Item2), hence the loops stop at
        ' Item2 - 1; every pixel falls in exactly one range, so chunks never write the same
        ' samples.
        ipPart = Partitioner.Create(0, imOp.Length)

        If ColorMode Then
            'color conversion
            Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                For i As Integer = range.Item1 To range.Item2 - 1
                    If lut(0) = 1 Then
                        imTemp(3 * i) = imOp(i)
                    End If
                    If lut(1) = 1 Then
                        imTemp(3 * i + 1) = imOp(i)
                    End If
                    If lut(2) = 1 Then
                        imTemp(3 * i + 2) = imOp(i)
                    End If
                Next i
            End Sub)
        Else
            ' LUT change
            Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                For i As Integer = range.Item1 To range.Item2 - 1
                    ' The 16-bit sample becomes a table index by integer division by 256, and the
                    ' table entry is scaled back up by 256; e.g. 40000 \ 256 = 156, and an entry
                    ' of 200 gives 51200. Table channel 2 feeds the first sample of the triple and
                    ' channel 0 the third.
                    imTemp(3 * i) = 256 * imLUT(2, imOp(i) \ 256)
                    imTemp(3 * i + 1) = 256 * imLUT(1, imOp(i) \ 256)
                    imTemp(3 * i + 2) = 256 * imLUT(0, imOp(i) \ 256)
                Next i
            End Sub)
        End If

        ' Only the array reference was passed ByVal, so this copy fills the caller's imOut;
        ' building in imTemp first leaves imOut unchanged until every chunk has finished.
        System.Array.Copy(imTemp, 0, imOut, 0, imTemp.Count())
    End Sub

    ''' <summary>
    ''' Same flag and table logic as the 16-bit version, but samples are Bytes, so imOp(i) indexes
    ''' imLUT directly with no division or scaling.
    ''' </summary>
    Public Sub opBGRChannel8(ByVal imOp() As Byte, ByVal imOut() As Byte, ByVal sLUT As String)
        ' convert gray to color RBG or clear color
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))
        Dim lut As Long(), ColorMode As Boolean
        Dim imTemp() As Byte

        ColorMode = False
        lut = New Long(3) {}

        Select Case LCase(sLUT)
            Case "gray"
                ColorMode = True
                lut(0) = 1
                lut(1) = 1
                lut(2) = 1
            Case "blue"
                ColorMode = True
                lut(0) = 1
                lut(1) = 0
                lut(2) = 0
            Case "green"
                ColorMode = True
                lut(0) = 0
                lut(1) = 1
                lut(2) = 0
            Case "red"
                ColorMode = True
                lut(0) = 0
                lut(1) = 0
                lut(2) = 1
            Case "cyan"
                ColorMode = True
                lut(0) = 1
                lut(1) = 1
                lut(2) = 0
            Case "magenta"
                ColorMode = True
                lut(0) = 1
                lut(1) = 0
                lut(2) = 1
            Case "yellow"
                ColorMode = True
                lut(0) = 0
                lut(1) = 1
                lut(2) = 1
            Case "fire"
                System.Buffer.BlockCopy(My.Resources.fire1, 0, imLUT, 0, 768)
            Case "ice"
                System.Buffer.BlockCopy(My.Resources.ice1, 0, imLUT, 0, 768)
            Case "redhot"
                System.Buffer.BlockCopy(My.Resources.redhot1, 0, imLUT, 0, 768)
        End Select

        ReDim imTemp(UBound(imOut))

        ipPart = Partitioner.Create(0, imOp.Length)
        If ColorMode Then
            ' color conversion
            Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                For i As Integer = range.Item1 To range.Item2 - 1
                    If lut(0) = 1 Then
                        imTemp(3 * i) = imOp(i)
                    End If
                    If lut(1) = 1 Then
                        imTemp(3 * i + 1) = imOp(i)
                    End If
                    If lut(2) = 1 Then
                        imTemp(3 * i + 2) = imOp(i)
                    End If
                Next i
            End Sub)
        Else
            ' LUT change
            Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                For i As Integer = range.Item1 To range.Item2 - 1
                    ' A pixel of 100 takes its three outputs from level 100 of table channels 2, 1
                    ' and 0, in that order.
                    imTemp(3 * i) = imLUT(2, imOp(i))
                    imTemp(3 * i + 1) = imLUT(1, imOp(i))
                    imTemp(3 * i + 2) = imLUT(0, imOp(i))
                Next i
            End Sub)
        End If

        System.Array.Copy(imTemp, 0, imOut, 0, imTemp.Count())
    End Sub

    ''' <summary>
    ''' Maps the window imLevelMin..imLevelMax linearly onto 0..65535 in place; samples below the
    ''' window become 0 and samples above it 65535.
    ''' </summary>
    Public Sub opLevels16(ByVal imOp() As UInt16, ByVal imLevelMin As Integer, ByVal imLevelMax As Integer)
        ' changes Level from min to Max to new brightness after correction
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))

        ' Each chunk writes back only into its own slice of imOp, so the in-place update needs no
        ' locking.
        ipPart = Partitioner.Create(0, imOp.Length)
        Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                Dim d As Double
                For i As Integer = range.Item1 To range.Item2 - 1
                    ' Under Option Strict Off the / operator yields a Double, so the fraction is
                    ' kept; e.g. min 1000, max 5000 and a sample of 3000 give d = 0.5 and a result
                    ' of Int(32767.5) = 32767.
                    d = (imOp(i) - imLevelMin) / (imLevelMax - imLevelMin)

                    ' limit to 16-Bit
                    If d > 1 Then
                        imOp(i) = 65535
                    ElseIf d < 0 Then
                        imOp(i) = 0
                    Else
                        imOp(i) = Int(d * 65535)
                    End If
                Next i
            End Sub)
    End Sub

    Public Sub opLevels8(ByVal imOp() As Byte, ByVal imLevelMin As Integer, ByVal imLevelMax As Integer)
        ' changes Level from min to Max to new brightness after correction
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))

        ipPart = Partitioner.Create(0, imOp.Length)
        Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                Dim d As Double
                For i As Integer = range.Item1 To range.Item2 - 1

                    ' Same mapping onto 0..255; e.g. min 50, max 150 and a sample of 75 give d =
                    ' 0.25 and Int(63.75) = 63.
                    d = (imOp(i) - imLevelMin) / (imLevelMax - imLevelMin)

                    ' limit to 8-Bit
                    If d > 1 Then
                        imOp(i) = 255
                    ElseIf d < 0 Then
                        imOp(i) = 0
                    Else
                        imOp(i) = Int(d * 255)
                    End If
                Next i
            End Sub)
    End Sub

    Public Sub opGamma8(ByVal imOp() As Byte, ByVal imGamma As Double)
        ' apply 8-bit gamma correction
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))

        ' A gamma of exactly 1 is the identity curve, so the pass is skipped and imOp keeps its
        ' values.
        If imGamma = 1 Then Exit Sub

        ipPart = Partitioner.Create(0, imOp.Length)
        Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                Dim d As Double
                For i As Integer = range.Item1 To range.Item2 - 1
                    ' Normalizes to 0..1, raises to imGamma and rescales; e.g. 64 with gamma 0.5
                    ' gives 255 * 0.251^0.5, about 127.7, stored as 127 because Int truncates. For
                    ' any positive gamma, 0 and 255 map to themselves; gamma below 1 brightens mid
                    ' tones and above 1 darkens them.
                    d = 255 * ((imOp(i) / 255) ^ imGamma)

                    ' limit to 8-Bit
                    If d > 255 Then
                        imOp(i) = 255
                    ElseIf d < 0 Then
                        imOp(i) = 0
                    Else
                        imOp(i) = Int(d)
                    End If
                Next i
            End Sub)
    End Sub

    ''' <summary>
    ''' Same early exit, curve and clamping as the 8-bit gamma at 16-bit scale.
    ''' </summary>
    Public Sub opGamma16(ByVal imOp() As UInt16, ByVal imGamma As Double)
        ' apply 16-bit gamma correction
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))

        If imGamma = 1 Then Exit Sub

        ipPart = Partitioner.Create(0, imOp.Length)
        Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                Dim d As Double
                For i As Integer = range.Item1 To range.Item2 - 1
                    ' E.g. 16384 with gamma 2 gives 65535 * (16384 / 65535)^2, about 4096.06,
                    ' stored as 4096.
                    d = 65535 * ((imOp(i) / 65535) ^ imGamma)

                    ' limit to 16-Bit
                    If d > 65535 Then
                        imOp(i) = 65535
                    ElseIf d < 0 Then
                        imOp(i) = 0
                    Else
                        imOp(i) = Int(d)
                    End If
                Next i
            End Sub)
    End Sub

    ''' <summary>
    ''' Moves the crop rectangle, given in pixel coordinates of a w-wide image, to the start of imOp
    ''' as a contiguous block of width samples per row.
    ''' </summary>
    Public Sub opCrop8(ByVal imOp() As Byte, ByVal crop As CropStructure, ByVal w As Integer, ByVal h As Integer)
        ' crop image
        Dim left As Long, ww As Long, j As Long, width As Long, top As Long, bottom As Long

        ww = 0
        ' Bottom is treated as exclusive, so Bottom - Top rows are copied.
        left = crop.Size.X
        top = crop.Size.Top
        bottom = crop.Size.Bottom
        width = crop.Size.Width

        For j = top To bottom - 1
            ' Rows from top up to bottom (exclusive) are packed in place toward the start of imOp
            ' with a stride of width. Array.Copy handles overlap within one array, and while width
            ' <= w each destination offset stays at or before its source. For example, left 10,
            ' width 100, top 5 and w 640 copy offset 3210 to 0. Elements past the packed rows keep
            ' their old values.
            System.Array.Copy(imOp, w * j + left, imOp, ww, width)
            ww += width
        Next j
    End Sub

    Public Sub opCrop16(ByVal imOp() As UInt16, ByVal crop As CropStructure, ByVal w As Integer, ByVal h As Integer)
        ' crop image
        Dim left As Long, ww As Long, j As Long, width As Long, top As Long, bottom As Long

        ww = 0
        left = crop.Size.X
        top = crop.Size.Top
        bottom = crop.Size.Bottom
        width = crop.Size.Width

        ' As in the 8-bit crop, the packed block fills the first width * (bottom - top) elements,
        ' e.g. 5000 for a 100 by 50 crop.
        For j = top To bottom - 1
            System.Array.Copy(imOp, w * j + left, imOp, ww, width)
            ww += width
        Next j
    End Sub

    Public Sub opCropArea(ByVal imOp() As Byte, ByVal crop As CropStructure, ByVal xScale As Double, ByVal yScale As Double, ByVal w As Integer, ByVal h As Integer)
        ' crop image
        Dim j As Long, ww As Long

        ww = 0
        ' The crop rectangle is scaled into this image's coordinates by xScale and yScale, and the
        ' Double bounds become whole Long rows. To includes the scaled Bottom row here, so Top 10,
        ' Bottom 20 and yScale 0.5 copy rows 5 to 10, six rows.
        For j = crop.Size.Top * yScale To crop.Size.Bottom * yScale
            System.Array.Copy(imOp, CLng(w * j + crop.Size.X * xScale), imOp, ww, CLng(crop.Size.Width * xScale))
            ' ww is a Long, so each scaled width is rounded as it is added, matching the CLng copy
            ' length; e.g. width 101 at xScale 0.5 gives 50.5, which both round to 50 under
            ' banker's rounding.
            ww += crop.Size.Width * xScale
        Next j
    End Sub

    ''' <summary>
    ''' Replaces each interior pixel by the median of a neighbourhood chosen by fLevel: 1 takes a
    ''' five-pixel cross, 2 the full 3x3 block and 3 a 21-pixel 5x5 block without its four corners.
    ''' </summary>
    Public Sub opMedian8(ByVal imOp() As Byte, ByVal w As Integer, ByVal h As Integer, ByVal fLevel As Integer)
        ' 3x3 or 5x5 median filter
        Dim imIn(), imOut() As Byte
        Dim delta As Integer

        'input array
        imIn = imOp

        ' delta is the border the chosen neighbourhood needs, since fLevel 3 reaches two pixels
        ' out. An fLevel outside 1 to 3 matches no Case below, so every pixel keeps its input
        ' value.
        If fLevel < 3 Then
            delta = 1
        Else
            delta = 2
        End If

        'output array, seeded with the input
        imOut = CType(imIn.Clone(), Byte())

        ' The upper bound is exclusive, so columns delta to w-1-delta are filtered. Pixels outside
        ' that band keep their input values.
        Parallel.For(delta, w - delta,
        Sub(ByVal www As Integer)
            Dim wwh As Integer
            For y As Integer = delta To h - 1 - delta
                wwh = www + y * w

                Select Case fLevel
                    Case 1
                        ' Five sorted samples put the median at index 2; e.g. a lone 200 among
                        ' four 10s becomes 10.
                        Dim pixels As Byte() = {imIn(wwh - w), imIn(wwh - 1), imIn(wwh), imIn(wwh + 1), imIn(wwh + w)}
                        System.Array.Sort(pixels)
                        imOut(www + y * w) = pixels(2)

                    Case 2
                        ' Nine samples put the median at index 4, so the output is bright only if
                        ' at least five of the nine samples are.
                        Dim pixels As Byte() = {imIn(wwh - w - 1), imIn(wwh - w), imIn(wwh - w + 1),
                                                imIn(wwh - 1), imIn(wwh), imIn(wwh + 1),
                                                imIn(wwh + w - 1), imIn(wwh + w), imIn(wwh + w + 1)}
                        System.Array.Sort(pixels)
                        imOut(www + y * w) = pixels(4)

                    Case 3
                        ' Rows y-2 and y+2 give three samples each and the three middle rows five
                        ' each, 21 in all, so index 10 is the 11th smallest, the median.
                        Dim pixels As Byte() = {imIn(wwh - 2 * w - 1), imIn(wwh - 2 * w), imIn(wwh - 2 * w + 1),
                                                imIn(wwh - w - 2), imIn(wwh - w - 1), imIn(wwh - w), imIn(wwh - w + 1), imIn(wwh - w + 2),
                                                imIn(wwh - 2), imIn(wwh - 1), imIn(wwh), imIn(wwh + 1), imIn(wwh + 2),
                                                imIn(wwh + w - 2), imIn(wwh + w - 1), imIn(wwh + w), imIn(wwh + w + 1), imIn(wwh + w + 2),
                                                imIn(wwh + 2 * w - 1), imIn(wwh + 2 * w), imIn(wwh + 2 * w + 1)}
                        System.Array.Sort(pixels)
                        imOut(www + y * w) = pixels(10)
                End Select
            Next
        End Sub)

        ' imIn is the same array as imOp, not a copy; the filter still reads only unchanged
        ' samples because every write goes to imOut, and this copy is what updates the caller's
        ' image.
        System.Array.Copy(imOut, 0, imOp, 0, imOut.Count())
    End Sub

    ''' <summary>
    ''' Same median selection as the 8-bit filter, applied to UInt16 samples.
    ''' </summary>
    Public Sub opMedian16(ByVal imOp() As UInt16, ByVal w As Integer, ByVal h As Integer, ByVal fLevel As Integer)
        ' 3x3 or 5x5 median filter
        Dim imIn(), imOut() As UInt16
        Dim delta As Integer

        'input array
        imIn = imOp

        If fLevel < 3 Then
            delta = 1
        Else
            delta = 2
        End If

        'output array, seeded with the input
        imOut = CType(imIn.Clone(), UInt16())

        ' Each column index www belongs to one iteration that walks its rows, so iterations write
        ' disjoint pixels of imOut while sharing the read-only imIn.
        Parallel.For(delta, w - delta,
        Sub(ByVal www As Integer)
            Dim wwh As Integer
            For y As Integer = delta To h - 1 - delta
                wwh = www + y * w

                Select Case fLevel
                    Case 1
                        Dim pixels As UInt16() = {imIn(wwh - w), imIn(wwh - 1), imIn(wwh), imIn(wwh + 1), imIn(wwh + w)}
                        System.Array.Sort(pixels)
                        imOut(www + y * w) = pixels(2)

                    Case 2
                        Dim pixels As UInt16() = {imIn(wwh - w - 1), imIn(wwh - w), imIn(wwh - w + 1),
                                         imIn(wwh - 1), imIn(wwh), imIn(wwh + 1),
                                         imIn(wwh + w - 1), imIn(wwh + w), imIn(wwh + w + 1)}
                        System.Array.Sort(pixels)
                        imOut(www + y * w) = pixels(4)

                    Case 3
                        Dim pixels As UInt16() = {imIn(wwh - 2 * w - 1), imIn(wwh - 2 * w), imIn(wwh - 2 * w + 1),
                                                imIn(wwh - w - 2), imIn(wwh - w - 1), imIn(wwh - w), imIn(wwh - w + 1), imIn(wwh - w + 2),
                                                imIn(wwh - 2), imIn(wwh - 1), imIn(wwh), imIn(wwh + 1), imIn(wwh + 2),
                                                imIn(wwh + w - 2), imIn(wwh + w - 1), imIn(wwh + w), imIn(wwh + w + 1), imIn(wwh + w + 2),
                                                imIn(wwh + 2 * w - 1), imIn(wwh + 2 * w), imIn(wwh + 2 * w + 1)}
                        System.Array.Sort(pixels)
                        imOut(www + y * w) = pixels(10)
                End Select
            Next
        End Sub)

        System.Array.Copy(imOut, 0, imOp, 0, imOut.Count())
    End Sub

    ''' <summary>
    ''' Smooths interior pixels with a 3x3 binomial kernel, repeated Amount times; the outermost
    ''' rows and columns are never written and keep their input values.
    ''' </summary>
    Public Sub opBlur8(ByVal imOp() As Byte, ByVal w As Integer, ByVal h As Integer, ByVal Amount As Integer)
        ' 3x3 blur filter
        Dim imIn(), imOut() As Byte
        Dim dLevel(,) As Integer

        'input array
        imIn = imOp

        'output array
        ReDim imOut(w * h - 1)

        'set up filter
        dLevel = {{1, 2, 1}, {2, 4, 2}, {1, 2, 1}}

        ' Seeding imOut with the input is what preserves the border, since the parallel pass
        ' writes only interior pixels.
        Array.Copy(imIn, 0, imOut, 0, imOut.Count)
        ' An Amount of 0 or less runs no pass and leaves imOp unchanged. Each pass reads imIn and
        ' writes imOut, and the copy at the end of the pass feeds the next one.
        For k As Integer = 1 To Amount

            ' Parallel.For excludes its upper bound, so columns 1 to w-2 and rows 1 to h-2 are
            ' filtered. Each column writes only its own output pixels.
            Parallel.For(1, w - 1,
            Sub(ByVal www As Integer)
                For y As Integer = 1 To h - 2
                    Dim d As Double
                    d = dLevel(0, 0) * imIn(www - 1 + (y - 1) * w) +
                    dLevel(0, 1) * imIn(www + (y - 1) * w) +
                    dLevel(0, 2) * imIn(www + 1 + (y - 1) * w)

                    d = d +
                    dLevel(1, 0) * imIn(www - 1 + y * w) +
                    dLevel(1, 2) * imIn(www + 1 + y * w)

                    d = d +
                    imIn(www + y * w) * dLevel(1, 1)

                    d = d +
                    dLevel(2, 0) * imIn(www - 1 + (y + 1) * w) +
                    dLevel(2, 1) * imIn(www + (y + 1) * w) +
                    dLevel(2, 2) * imIn(www + 1 + (y + 1) * w)

                    ' The weights 1-2-1, 2-4-2, 1-2-1 sum to 16, so this division keeps flat areas
                    ' unchanged; e.g. a 200 centre among eight 100s gives (12 * 100 + 4 * 200) /
                    ' 16 = 125.
                    d = d / 16

                    'limit to 8-Bit
                    If d > 255 Then
                        imOut(www + y * w) = 255
                    ElseIf d < 0 Then
                        imOut(www + y * w) = 0
                    Else
                        ' CByte rounds to the nearest integer, with halves going to the even
                        ' value, rather than truncating.
                        imOut(www + y * w) = CByte(d)
                    End If
                Next y
            End Sub)

            ' imIn is the caller's array itself, so this copy both prepares the next pass and
            ' leaves the result in imOp.
            System.Array.Copy(imOut, 0, imIn, 0, imOut.Count)
        Next
    End Sub

    ''' <summary>
    ''' 16-bit counterpart of the binomial blur, with the same border handling and per-pass copy
    ''' back into imOp.
    ''' </summary>
    Public Sub opBlur16(ByVal imOp() As UInt16, ByVal w As Integer, ByVal h As Integer, ByVal Amount As Integer)
        ' 3x3 blur filter
        Dim imIn(), imOut() As UInt16, dLevel(,) As Integer

        'input array
        imIn = imOp

        'output array
        ReDim imOut(w * h - 1)

        'set up filter
        dLevel = {{1, 2, 1}, {2, 4, 2}, {1, 2, 1}}

        Array.Copy(imIn, 0, imOut, 0, imOut.Count)

        For k As Integer = 1 To Amount

            Parallel.For(1, w - 1,
            Sub(ByVal www As Integer)
                For y As Integer = 1 To h - 2
                    Dim d As Double
                    d = dLevel(0, 0) * imIn(www - 1 + (y - 1) * w) +
                    dLevel(0, 1) * imIn(www + (y - 1) * w) +
                    dLevel(0, 2) * imIn(www + 1 + (y - 1) * w)

                    d = d +
                    dLevel(1, 0) * imIn(www - 1 + y * w) +
                    dLevel(1, 2) * imIn(www + 1 + y * w)

                    d = d +
                    imIn(www + y * w) * dLevel(1, 1)

                    d = d +
                    dLevel(2, 0) * imIn(www - 1 + (y + 1) * w) +
                    dLevel(2, 1) * imIn(www + (y + 1) * w) +
                    dLevel(2, 2) * imIn(www + 1 + (y + 1) * w)

                    d = d / 16

                    'limit to 16-Bit
                    If d > 65535 Then
                        imOut(www + y * w) = 65535
                    ElseIf d < 0 Then
                        imOut(www + y * w) = 0
                    Else
                        imOut(www + y * w) = CUShort(d)
                    End If
                Next y
            End Sub)

            System.Array.Copy(imOut, 0, imIn, 0, imOut.Count)
        Next
    End Sub

    ''' <summary>
    ''' Sharpens interior pixels with a 3x3 kernel whose centre weight follows Level. The kernel is
    ''' shifted to sum to zero, and 1 is added to the centre as it is applied, so flat regions pass
    ''' through unchanged.
    ''' </summary>
    Public Sub opSharpen8(ByVal imOp() As Byte, ByVal w As Integer, ByVal h As Integer, ByVal Level As Double)
        ' 3x3 sharpening filter
        Dim imIn(), imOut() As Byte, dLevel(,), dSum As Double
        Dim i, j As Integer

        'input array
        imIn = imOp

        'set up filter
        dLevel = {{-1, -2, -1}, {-2, 12, -2}, {-1, -2, -1}}
        ' This replaces the 12 in the literal. dLevel is Double, so fractional centres are kept;
        ' Level 10 gives 3, Level 15 gives 4 and Level 0 gives 1.
        dLevel(1, 1) = 3 + (Level - 10) / 5

        'get sum
        For i = 0 To 2
            For j = 0 To 2
                dSum = dSum + dLevel(i, j)
            Next
        Next
        'normalize filter
        For i = 0 To 2
            For j = 0 To 2
                ' Subtracting the mean makes the weights sum to zero. At Level 10 the sum is -12 +
                ' 3 = -9, so 1 is added to every weight: corners become 0, edges -1 and the centre
                ' 4, which the +1 below turns into a 5 with a -1 cross. A higher Level raises the
                ' centre and makes the edge weights more negative, strengthening the effect.
                dLevel(i, j) = dLevel(i, j) - (dSum / 9)
            Next
        Next

        'copy to output array
        ReDim imOut(w * h - 1)
        System.Array.Copy(imIn, 0, imOut, 0, imOut.Count)

        'run through imOp - border pixels should not be considered
        Parallel.For(1, w - 1,
        Sub(ByVal www As Integer)
            Dim d As Double
            For y As Integer = 1 To h - 2
                d = dLevel(0, 0) * imIn(www - 1 + (y - 1) * w) +
                dLevel(0, 1) * imIn(www + (y - 1) * w) +
                dLevel(0, 2) * imIn(www + 1 + (y - 1) * w)
                ' The centre uses its normalized weight plus 1, restoring a total gain of 1; e.g.
                ' at Level 10 a flat area of 100 gives 5 * 100 - 4 * 100 = 100.
                d = d +
                dLevel(1, 0) * imIn(www - 1 + y * w) +
                imIn(www + y * w) * (dLevel(1, 1) + 1) +
                dLevel(1, 2) * imIn(www + 1 + y * w)
                d = d +
                dLevel(2, 0) * imIn(www - 1 + (y + 1) * w) +
                dLevel(2, 1) * imIn(www + (y + 1) * w) +
                dLevel(2, 2) * imIn(www + 1 + (y + 1) * w)

                'limit to 8-Bit
                If d > 255 Then
                    imOut(www + y * w) = 255
                ElseIf d < 0 Then
                    imOut(www + y * w) = 0
                Else
                    ' Overshoot at edges is clamped above; in-range values are rounded by CByte.
                    imOut(www + y * w) = CByte(d)
                End If
            Next y
        End Sub)

        ' Every neighbour was read from the unchanged imIn; this copy updates the caller's array,
        ' with border pixels carried over from the seeded imOut.
        System.Array.Copy(imOut, 0, imOp, 0, imOut.Count)
    End Sub

    ''' <summary>
    ''' 16-bit counterpart of the sharpen filter: the kernel is built and normalized the same way,
    ''' and only the clamp limit differs.
    ''' </summary>
    Public Sub opSharpen16(ByVal imOp() As UInt16, ByVal w As Integer, ByVal h As Integer, ByVal Level As Double)
        ' 3x3 sharpening filter
        Dim imIn(), imOut() As UInt16, dLevel(,), dSum As Double
        Dim i, j As Integer

        'input array
        imIn = imOp

        'set up filter
        dLevel = {{-1, -2, -1}, {-2, 12, -2}, {-1, -2, -1}}
        dLevel(1, 1) = 3 + (Level - 10) / 5

        'get sum
        For i = 0 To 2
            For j = 0 To 2
                dSum = dSum + dLevel(i, j)
            Next
        Next
        'normalize filter
        For i = 0 To 2
            For j = 0 To 2
                dLevel(i, j) = dLevel(i, j) - (dSum / 9)
            Next
        Next

        'copy to output array
        ReDim imOut(w * h - 1)
        System.Array.Copy(imIn, 0, imOut, 0, imOut.Count)

        'run through imOp - border pixels should not be considered
        Parallel.For(1, w - 1,
        Sub(ByVal www As Integer)
            Dim d As Double
            For y As Integer = 1 To h - 2
                d = dLevel(0, 0) * imIn(www - 1 + (y - 1) * w) +
                dLevel(0, 1) * imIn(www + (y - 1) * w) +
                dLevel(0, 2) * imIn(www + 1 + (y - 1) * w)
                d = d +
                dLevel(1, 0) * imIn(www - 1 + y * w) +
                dLevel(1, 2) * imIn(www + 1 + y * w)
                ' The same +1 on the normalized centre gives a total gain of 1, so a flat area of
                ' 30000 stays 30000.
                d = d +
                imIn(www + y * w) * (dLevel(1, 1) + 1)
                d = d +
                dLevel(2, 0) * imIn(www - 1 + (y + 1) * w) +
                dLevel(2, 1) * imIn(www + (y + 1) * w) +
                dLevel(2, 2) * imIn(www + 1 + (y + 1) * w)

                'limit to 16-Bit
                If d > 65535 Then
                    imOut(www + y * w) = 65535
                ElseIf d < 0 Then
                    imOut(www + y * w) = 0
                Else
                    imOut(www + y * w) = CUShort(d)
                End If
            Next y
        End Sub)

        System.Array.Copy(imOut, 0, imOp, 0, imOut.Count)
    End Sub

    ''' <summary>
    ''' Reports the smallest and largest sample of a 16-bit image through cmin and cmax, scanning
    ''' chunks in parallel.
    ''' </summary>
    Public Sub CalcMinMax(ByVal imOp() As UInt16, ByRef cmin As UInt16, ByRef cmax As UInt16)
        ' get max and min of the 16-bit image array
        Dim maxx, minx As Integer
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))

        ipPart = Partitioner.Create(0, imS16Channel1.Length)
        ' imOp must hold at least one element, since imOp(0) seeds both results.
        minx = imOp(0)
        maxx = imOp(0)

        ' Each partition finds its own extremes; they are merged under a lock, so no update of
        ' maxx or minx is lost.
        Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                ' Each chunk starts from its own first element, which is a real sample, so no
                ' sentinel value is needed. ElseIf is enough because a value above pmax cannot
                ' also be below the pmin that started at or under it.
                Dim pmax As Integer = imOp(range.Item1), pmin As Integer = imOp(range.Item1)
                For i As Integer = range.Item1 To range.Item2 - 1
                    If imOp(i) > pmax Then
                        pmax = imOp(i)
                    ElseIf imOp(i) < pmin Then
                        pmin = imOp(i)
                    End If
                Next i
                SyncLock ipPart
                    If pmax > maxx Then maxx = pmax
                    If pmin < minx Then minx = pmin
                End SyncLock
            End Sub)
        ' An all-zero image therefore returns cmin 0 and cmax 1, never a maximum of 0.
        If maxx = 0 Then maxx = 1
        cmin = minx
        cmax = maxx
    End Sub

    ''' <summary>
    ''' Byte overload with the same per-chunk scan and locked merge; the Integer results are widened
    ''' into the UInt16 outputs.
    ''' </summary>
    Public Sub CalcMinMax(ByVal imOp() As Byte, ByRef cmin As UInt16, ByRef cmax As UInt16)
        ' get max and min of the 8-bit image array
        Dim maxx, minx As Integer
        Dim ipPart As OrderablePartitioner(Of Tuple(Of Integer, Integer))

        ipPart = Partitioner.Create(0, imSChannel1.Length)
        minx = imOp(0)
        maxx = imOp(0)

        ' Each partition finds its own extremes; they are merged under a lock, so no update of
        ' maxx or minx is lost.
        Parallel.ForEach(ipPart, _
            Sub(range, loopState)
                Dim pmax As Integer = imOp(range.Item1), pmin As Integer = imOp(range.Item1)
                For i As Integer = range.Item1 To range.Item2 - 1
                    If imOp(i) > pmax Then
                        pmax = imOp(i)
                    ElseIf imOp(i) < pmin Then
                        pmin = imOp(i)
                    End If
                Next i
                SyncLock ipPart
                    If pmax > maxx Then maxx = pmax
                    If pmin < minx Then minx = pmin
                End SyncLock
            End Sub)

        ' Only a zero maximum is raised, so cmin can still equal cmax; e.g. a uniform image of 50
        ' returns 50 and 50.
        If maxx = 0 Then maxx = 1
        cmin = minx
        cmax = maxx
    End Sub

    ''' <summary>
    ''' Fills every pixel that is 8-connected to (x, y) and below value \ 2, setting it to value,
    ''' using an explicit stack instead of recursion.
    ''' </summary>
    Public Sub FloodFill(imOp() As Byte, w As Int64, h As Int64, x As Integer, y As Integer, value As Byte)
        'flood fill the background outside the layers at (x,y) 
        Dim stk As Stack
        Dim pt As Drawing.Point
        ' imB is a working copy of w * h samples; imOp must hold at least that many, and the
        ' threshold tests see fill marks as soon as they are written.
        Dim imB(w * h - 1) As Byte

        System.Array.Copy(imOp, 0, imB, 0, imB.Count)
        stk = New Stack(w * h)
        stk.Push(New Point(x, y))
        ' The seed is set without a threshold test. Each pixel is set to value before it is
        ' pushed, and value is never below value \ 2, so no pixel passes the test twice and the
        ' stack holds at most w * h entries.
        imB(x + y * w) = value
        While (stk.Count > 0)
            pt = stk.Pop()
            ' With value 255 the threshold is 127, so pixels 0 to 126 are filled and 127 and above
            ' act as walls. The X bounds tests keep the index from wrapping into the neighbouring
            ' row.
            If (pt.X > 0) AndAlso (imB(pt.X - 1 + pt.Y * w) < value \ 2) Then
                imB(pt.X - 1 + pt.Y * w) = value
                stk.Push(New Point(pt.X - 1, pt.Y))
            End If

            If (pt.Y > 0) AndAlso (imB(pt.X + (pt.Y - 1) * w) < value \ 2) Then
                imB(pt.X + (pt.Y - 1) * w) = value
                stk.Push(New Point(pt.X, pt.Y - 1))
            End If

            If (pt.X < w - 1) AndAlso (imB(pt.X + 1 + pt.Y * w) < value \ 2) Then
                imB(pt.X + 1 + pt.Y * w) = value
                stk.Push(New Point(pt.X + 1, pt.Y))
            End If

            If (pt.Y < h - 1) AndAlso (imB(pt.X + (pt.Y + 1) * w) < value \ 2) Then
                imB(pt.X + (pt.Y + 1) * w) = value
                stk.Push(New Point(pt.X, pt.Y + 1))
            End If

            ' Diagonal steps let the fill slip between two walls that touch only at a corner. And
            ' evaluates both bounds tests, then AndAlso skips the array read when either fails.
            If (pt.X > 0) And (pt.Y > 0) AndAlso (imB(pt.X - 1 + (pt.Y - 1) * w) < value \ 2) Then
                imB(pt.X - 1 + (pt.Y - 1) * w) = value
                stk.Push(New Point(pt.X - 1, pt.Y - 1))
            End If

            If (pt.Y > 0) And (pt.X < w - 1) AndAlso (imB(pt.X + 1 + (pt.Y - 1) * w) < value \ 2) Then
                imB(pt.X + 1 + (pt.Y - 1) * w) = value
                stk.Push(New Point(pt.X + 1, pt.Y - 1))
            End If

            If (pt.X < w - 1) And (pt.Y < h - 1) _
                AndAlso (imB(pt.X + 1 + (pt.Y + 1) * w) < value \ 2) Then
                imB(pt.X + 1 + (pt.Y + 1) * w) = value
                stk.Push(New Point(pt.X + 1, pt.Y + 1))
            End If

            If (pt.Y < h - 1) And (pt.X > 0) _
                AndAlso (imB(pt.X - 1 + (pt.Y + 1) * w) < value \ 2) Then
                imB(pt.X - 1 + (pt.Y + 1) * w) = value
                stk.Push(New Point(pt.X - 1, pt.Y + 1))
            End If
        End While
        ' This copy is the only write to imOp, so the caller's image changes only once the fill is
        ' complete.
        System.Array.Copy(imB, 0, imOp, 0, imB.Count)
    End Sub

End Module
