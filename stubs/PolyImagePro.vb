' Stand-in for PolyImagePro's PolyImageProLib (the off-screen image object ImageBox2 /
' ImageBox2Class, Utilities2Class and the enums the program uses). That ActiveX library can't be
' had here. Pixels are kept in plain arrays (8 or 16 bits a sample, grey or blue-green-red);
' TIFF goes through BitMiracle.LibTiff.NET and JPEG through System.Drawing.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading.Tasks
Imports BitMiracle.LibTiff.Classic

Namespace PolyImageProLib

    Public Enum MouseFunctionType
        IPC_SET_IMAGE_SELECT_RECT = 1
        IPC_SET_IMAGE_TRANSLATION = 2
    End Enum

    ' Nearest neighbour for PG_RESAMPLE_NEAREST and prLowQuality_Fast, cubic interpolation for the others.
    Public Enum ResampleType
        PG_RESAMPLE_NEAREST = 0
        prLowQuality_Fast = 1
        PG_RESAMPLE_BICUBIC = 2
        prHighQuality_Fast = 3
        IPP_SMOOTH_EDGE_INTERPOLATE = 4
    End Enum

    Public Enum FormatType
        TIFF = 1
        ftTIFF = 1
    End Enum

    Public Enum ObjectModeType
        SelectionMode = 0
        TextMode = 1
        ArrowMode = 2
        LineMode = 3
        RectangleMode = 4
        EllipseMode = 5
        FreeShapeMode = 6
    End Enum

    ''' <summary>
    ''' One image: Width x Height pixels of one (grey) or three (blue, green, red) samples, 8 or 16
    ''' bits a sample.
    ''' </summary>
    Public Class ImageBox2
        Private mW As Integer
        Private mH As Integer
        Private mSpp As Integer
        Private mData8 As Byte()
        Private mData16 As UShort()

        Private mDCBitmap As Bitmap
        Private mDCGraphics As Graphics
        Private mDCHdc As IntPtr
        Private mDCBefore As Byte()

        ''' <summary>Keep 16-bit samples when loading; False reduces them to 8 bits.</summary>
        Public Property Load16BitPrecision As Boolean

        Public ReadOnly Property ImageWidth As Integer
            Get
                Return mW
            End Get
        End Property

        Public ReadOnly Property ImageHeight As Integer
            Get
                Return mH
            End Get
        End Property

        Public ReadOnly Property ImageIsValid As Boolean
            Get
                Return mW > 0 AndAlso mH > 0
            End Get
        End Property

        ''' <summary>8 or 16 for grey, 24 or 48 for colour, 0 with no image.</summary>
        Public ReadOnly Property ImageBitsPerPixel As Integer
            Get
                If Not ImageIsValid Then Return 0
                Return mSpp * If(mData16 IsNot Nothing, 16, 8)
            End Get
        End Property

        Public Sub Unload()
            If mDCGraphics IsNot Nothing Then ReleaseImageDC(0)
            mW = 0
            mH = 0
            mSpp = 0
            mData8 = Nothing
            mData16 = Nothing
        End Sub

        Private Sub SetImage(w As Integer, h As Integer, spp As Integer, data8 As Byte(), data16 As UShort())
            mW = w
            mH = h
            mSpp = spp
            mData8 = data8
            mData16 = data16
        End Sub

        ''' <summary>
        ''' Loads page Page (zero based) of a TIFF, or a JPEG (or any other picture System.Drawing
        ''' reads). Returns False, leaving no image, when the file or page can't be read.
        ''' </summary>
        Public Function Load(FileName As String, Page As Integer) As Boolean
            Unload()
            Try
                If IsTiffFile(FileName) Then
                    Return LoadTiff(FileName, Page)
                End If
                If Page <> 0 Then Return False
                Return LoadPicture(FileName)
            Catch ex As Exception
                Unload()
                Return False
            End Try
        End Function

        Friend Shared Function IsTiffFile(FileName As String) As Boolean
            Dim b(3) As Byte
            Using fs As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                If fs.Read(b, 0, 4) < 4 Then Return False
            End Using
            Return (b(0) = &H49 AndAlso b(1) = &H49 AndAlso b(2) = 42) OrElse (b(0) = &H4D AndAlso b(1) = &H4D AndAlso b(3) = 42)
        End Function

        Private Function LoadTiff(FileName As String, Page As Integer) As Boolean
            QuietTiff.Install()
            Using tif As Tiff = Tiff.Open(FileName, "r")
                If tif Is Nothing Then Return False
                If Page < 0 OrElse Page >= tif.NumberOfDirectories() Then Return False
                If Not tif.SetDirectory(CShort(Page)) Then Return False
                Dim w, h, bps, spp As Integer, photo As Photometric
                Dim plain As Boolean = ReadLayout(tif, w, h, bps, spp, photo)
                Dim planar As PlanarConfig = CType(tif.GetFieldDefaulted(TiffTag.PLANARCONFIG)(0).ToInt(), PlanarConfig)

                If Not plain Then
                    ' Tiles, palettes, other depths: decoded to 8-bit colour by the library.
                    Dim raster(w * h - 1) As Integer
                    If Not tif.ReadRGBAImageOriented(w, h, raster, Orientation.TOPLEFT) Then Return False
                    Dim d(w * h * 3 - 1) As Byte
                    For i As Integer = 0 To w * h - 1
                        d(3 * i) = CByte(Tiff.GetB(raster(i)))
                        d(3 * i + 1) = CByte(Tiff.GetG(raster(i)))
                        d(3 * i + 2) = CByte(Tiff.GetR(raster(i)))
                    Next
                    SetImage(w, h, 3, d, Nothing)
                    Return True
                End If

                Dim outSpp As Integer = If(spp = 1, 1, 3)
                Dim n As Integer = w * h * outSpp
                Dim v(n - 1) As UShort
                Dim buf(tif.ScanlineSize() - 1) As Byte
                Dim row16(w * spp - 1) As UShort
                If planar = PlanarConfig.SEPARATE AndAlso spp > 1 Then
                    For s As Integer = 0 To 2
                        For y As Integer = 0 To h - 1
                            tif.ReadScanline(buf, y, CShort(s))
                            ReadSamples(buf, bps, w, row16)
                            For x As Integer = 0 To w - 1
                                v((y * w + x) * 3 + (2 - s)) = row16(x)
                            Next
                        Next
                    Next
                Else
                    For y As Integer = 0 To h - 1
                        tif.ReadScanline(buf, y)
                        ReadSamples(buf, bps, w * spp, row16)
                        If spp = 1 Then
                            Array.Copy(row16, 0, v, y * w, w)
                        Else
                            For x As Integer = 0 To w - 1
                                v((y * w + x) * 3) = row16(x * spp + 2)
                                v((y * w + x) * 3 + 1) = row16(x * spp + 1)
                                v((y * w + x) * 3 + 2) = row16(x * spp)
                            Next
                        End If
                    Next
                End If
                Dim maxV As Integer = If(bps = 16, 65535, 255)
                If photo = Photometric.MINISWHITE Then
                    For i As Integer = 0 To n - 1
                        v(i) = CUShort(maxV - v(i))
                    Next
                End If

                If bps = 16 AndAlso Load16BitPrecision Then
                    SetImage(w, h, outSpp, Nothing, v)
                Else
                    Dim d(n - 1) As Byte
                    Dim sh As Integer = If(bps = 16, 8, 0)
                    For i As Integer = 0 To n - 1
                        d(i) = CByte(v(i) >> sh)
                    Next
                    SetImage(w, h, outSpp, d, Nothing)
                End If
                Return True
            End Using
        End Function

        ' The current page's size and layout. True when it is grey or RGB at 8 or 16 bits a sample
        ' in strips, which Load reads sample by sample; anything else the library decodes.
        Friend Shared Function ReadLayout(tif As Tiff, ByRef w As Integer, ByRef h As Integer, ByRef bps As Integer, ByRef spp As Integer, ByRef photo As Photometric) As Boolean
            w = tif.GetField(TiffTag.IMAGEWIDTH)(0).ToInt()
            h = tif.GetField(TiffTag.IMAGELENGTH)(0).ToInt()
            bps = tif.GetFieldDefaulted(TiffTag.BITSPERSAMPLE)(0).ToInt()
            spp = tif.GetFieldDefaulted(TiffTag.SAMPLESPERPIXEL)(0).ToInt()
            photo = CType(tif.GetFieldDefaulted(TiffTag.PHOTOMETRIC)(0).ToInt(), Photometric)
            Return Not tif.IsTiled() AndAlso (bps = 8 OrElse bps = 16) AndAlso
                ((spp = 1 AndAlso (photo = Photometric.MINISBLACK OrElse photo = Photometric.MINISWHITE)) OrElse
                 (spp >= 3 AndAlso photo = Photometric.RGB))
        End Function

        Private Shared Sub ReadSamples(buf As Byte(), bps As Integer, count As Integer, dest As UShort())
            If bps = 16 Then
                Buffer.BlockCopy(buf, 0, dest, 0, count * 2)
            Else
                For i As Integer = 0 To count - 1
                    dest(i) = buf(i)
                Next
            End If
        End Sub

        Private Function LoadPicture(FileName As String) As Boolean
            Using bmp As Bitmap = OpenPicture(FileName)
                Dim w As Integer = bmp.Width, h As Integer = bmp.Height
                If IsGreyPicture(bmp) Then
                    Dim pal As Color() = bmp.Palette.Entries
                    Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format8bppIndexed)
                    Dim raw(bd.Stride * h - 1) As Byte
                    Marshal.Copy(bd.Scan0, raw, 0, raw.Length)
                    bmp.UnlockBits(bd)
                    Dim d(w * h - 1) As Byte
                    For y As Integer = 0 To h - 1
                        For x As Integer = 0 To w - 1
                            Dim k As Integer = raw(y * bd.Stride + x)
                            d(y * w + x) = If(k < pal.Length, pal(k).R, CByte(k))
                        Next
                    Next
                    SetImage(w, h, 1, d, Nothing)
                Else
                    Using b32 As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                        Using g As Graphics = Graphics.FromImage(b32)
                            g.Clear(Color.Black)
                            g.DrawImage(bmp, New Rectangle(0, 0, w, h))
                        End Using
                        SetImage(w, h, 3, ReadBitmapBGR(b32), Nothing)
                    End Using
                End If
            End Using
            Return True
        End Function

        ' Grey JPEGs come as 8-bit indexed with a grey palette.
        Friend Shared Function IsGreyPicture(bmp As Bitmap) As Boolean
            Return bmp.PixelFormat = PixelFormat.Format8bppIndexed AndAlso
                bmp.Palette.Entries.All(Function(c) c.R = c.G AndAlso c.G = c.B)
        End Function

        ' Read through File, which MONO_IOMAP maps (backslashes), unlike System.Drawing's own open.
        Friend Shared Function OpenPicture(FileName As String) As Bitmap
            Return New Bitmap(New MemoryStream(File.ReadAllBytes(FileName)))
        End Function

        ''' <summary>The pixels as one array in the held layout: Byte() or UShort(), grey or BGR.</summary>
        Public Function GetImage16() As Object
            If mData16 IsNot Nothing Then Return mData16.Clone()
            If mData8 IsNot Nothing Then Return mData8.Clone()
            Return Nothing
        End Function

        ''' <summary>
        ''' Splits the image into red (Channel1), green (Channel2) and blue (Channel3) planes of
        ''' Width * Height samples each (a grey image gives its grey plane three times).
        ''' </summary>
        Public Sub GetImageChannels(ByRef Channel1 As Object, ByRef Channel2 As Object, ByRef Channel3 As Object, ByRef Channel4 As Object)
            If Not ImageIsValid Then Exit Sub
            Dim n As Integer = mW * mH
            For c As Integer = 0 To 2
                ' Red is stored last, blue first.
                Dim offset As Integer = If(mSpp = 1, 0, 2 - c)
                Dim plane As Object
                If mData16 IsNot Nothing Then
                    Dim p(n - 1) As UShort
                    For i As Integer = 0 To n - 1
                        p(i) = mData16(i * mSpp + offset)
                    Next
                    plane = p
                Else
                    Dim p(n - 1) As Byte
                    For i As Integer = 0 To n - 1
                        p(i) = mData8(i * mSpp + offset)
                    Next
                    plane = p
                End If
                Select Case c
                    Case 0
                        Channel1 = plane
                    Case 1
                        Channel2 = plane
                    Case 2
                        Channel3 = plane
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Takes Width * Height pixels from Data (Byte() or UShort()): three values a pixel in blue,
        ''' green, red order, or one when Gray is True.
        ''' </summary>
        Public Sub LoadImage16(Data As Object, Width As Integer, Height As Integer, Optional Gray As Boolean = False)
            If mDCGraphics IsNot Nothing Then ReleaseImageDC(0)
            Dim spp As Integer = If(Gray, 1, 3)
            Dim n As Integer = Width * Height * spp
            If TypeOf Data Is UShort() Then
                Dim d(n - 1) As UShort
                Array.Copy(CType(Data, UShort()), d, n)
                SetImage(Width, Height, spp, Nothing, d)
            Else
                Dim d(n - 1) As Byte
                Array.Copy(CType(Data, Byte()), d, n)
                SetImage(Width, Height, spp, d, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' A new 8-bit image of Width x Height filled with FillColor (a Win32 colour, 0 black): grey
        ''' when BitsPerPixel is 8, colour otherwise.
        ''' </summary>
        Public Sub NewImage(Width As Integer, Height As Integer, BitsPerPixel As Integer, FillColor As Integer, Optional Flags As Integer = 0)
            Unload()
            Dim spp As Integer = If(BitsPerPixel = 8, 1, 3)
            Dim c As Color = ColorTranslator.FromWin32(FillColor)
            Dim px As Byte() = If(spp = 1, New Byte() {c.R}, New Byte() {c.B, c.G, c.R})
            Dim d(Width * Height * spp - 1) As Byte
            For i As Integer = 0 To d.Length - 1
                d(i) = px(i Mod spp)
            Next
            SetImage(Width, Height, spp, d, Nothing)
        End Sub

        ''' <summary>To 8-bit colour (BitsPerPixel 24); an image with as many bits or more is kept.</summary>
        Public Sub OpIncreaseBitsPerPixel(BitsPerPixel As Integer)
            If Not ImageIsValid OrElse BitsPerPixel <= ImageBitsPerPixel Then Exit Sub
            Dim n As Integer = mW * mH
            Dim sh As Integer = If(mData16 IsNot Nothing, 8, 0)
            Dim v As UShort() = Samples16()
            Dim d8(n * 3 - 1) As Byte
            For i As Integer = 0 To n - 1
                For c As Integer = 0 To 2
                    d8(i * 3 + c) = CByte(v(i * mSpp + If(mSpp = 1, 0, c)) >> sh)
                Next
            Next
            SetImage(mW, mH, 3, d8, Nothing)
        End Sub

        ''' <summary>Colour to grey levels (0.299 R + 0.587 G + 0.114 B), keeping the sample depth.</summary>
        Public Sub OpGrayScale()
            If Not ImageIsValid OrElse mSpp = 1 Then Exit Sub
            Dim n As Integer = mW * mH
            Dim v As UShort() = Samples16()
            If mData16 IsNot Nothing Then
                Dim d(n - 1) As UShort
                For i As Integer = 0 To n - 1
                    d(i) = CUShort(Math.Min(65535.0, Math.Round(0.114 * v(3 * i) + 0.587 * v(3 * i + 1) + 0.299 * v(3 * i + 2))))
                Next
                SetImage(mW, mH, 1, Nothing, d)
            Else
                Dim d(n - 1) As Byte
                For i As Integer = 0 To n - 1
                    d(i) = CByte(Math.Min(255.0, Math.Round(0.114 * v(3 * i) + 0.587 * v(3 * i + 1) + 0.299 * v(3 * i + 2))))
                Next
                SetImage(mW, mH, 1, d, Nothing)
            End If
        End Sub

        Private Function Samples16() As UShort()
            If mData16 IsNot Nothing Then Return mData16
            Dim v(mData8.Length - 1) As UShort
            For i As Integer = 0 To v.Length - 1
                v(i) = mData8(i)
            Next
            Return v
        End Function

        ''' <summary>
        ''' Resamples the image to Width x Height: nearest neighbour for PG_RESAMPLE_NEAREST and
        ''' prLowQuality_Fast, cubic interpolation (averaging over the source when shrinking) else.
        ''' </summary>
        Public Sub OpResizeEx(Width As Integer, Height As Integer, Resample As ResampleType, Flags As Boolean)
            If Not ImageIsValid OrElse Width <= 0 OrElse Height <= 0 Then Exit Sub
            If Width = mW AndAlso Height = mH Then Exit Sub
            If mDCGraphics IsNot Nothing Then ReleaseImageDC(0)
            If Resample = ResampleType.PG_RESAMPLE_NEAREST OrElse Resample = ResampleType.prLowQuality_Fast Then
                If mData16 IsNot Nothing Then
                    SetImage(Width, Height, mSpp, Nothing, ResizeNearest(mData16, mW, mH, mSpp, Width, Height))
                Else
                    SetImage(Width, Height, mSpp, ResizeNearest(mData8, mW, mH, mSpp, Width, Height), Nothing)
                End If
                Exit Sub
            End If
            Dim src As UShort() = Samples16()
            Dim spp As Integer = mSpp
            Dim sw As Integer = mW, sh As Integer = mH
            ' Horizontal pass, then vertical.
            Dim hi As Integer()() = Nothing, hw As Single()() = Nothing
            CubicWeights(sw, Width, hi, hw)
            Dim tmp(Width * sh * spp - 1) As Single
            Parallel.For(0, sh, Sub(y As Integer)
                                    For x As Integer = 0 To Width - 1
                                        For c As Integer = 0 To spp - 1
                                            Dim s As Single = 0
                                            For k As Integer = 0 To hi(x).Length - 1
                                                s += src((y * sw + hi(x)(k)) * spp + c) * hw(x)(k)
                                            Next
                                            tmp((y * Width + x) * spp + c) = s
                                        Next
                                    Next
                                End Sub)
            Dim vi As Integer()() = Nothing, vw As Single()() = Nothing
            CubicWeights(sh, Height, vi, vw)
            Dim maxV As Single = If(mData16 IsNot Nothing, 65535.0F, 255.0F)
            Dim outV(Width * Height * spp - 1) As Single
            Parallel.For(0, Height, Sub(y As Integer)
                                        For x As Integer = 0 To Width - 1
                                            For c As Integer = 0 To spp - 1
                                                Dim s As Single = 0
                                                For k As Integer = 0 To vi(y).Length - 1
                                                    s += tmp((vi(y)(k) * Width + x) * spp + c) * vw(y)(k)
                                                Next
                                                outV((y * Width + x) * spp + c) = Math.Max(0.0F, Math.Min(maxV, s))
                                            Next
                                        Next
                                    End Sub)
            If mData16 IsNot Nothing Then
                Dim d(outV.Length - 1) As UShort
                For i As Integer = 0 To d.Length - 1
                    d(i) = CUShort(Math.Round(outV(i)))
                Next
                SetImage(Width, Height, spp, Nothing, d)
            Else
                Dim d(outV.Length - 1) As Byte
                For i As Integer = 0 To d.Length - 1
                    d(i) = CByte(Math.Round(outV(i)))
                Next
                SetImage(Width, Height, spp, d, Nothing)
            End If
        End Sub

        Private Shared Function ResizeNearest(Of T)(src As T(), sw As Integer, sh As Integer, spp As Integer, dw As Integer, dh As Integer) As T()
            Dim d(dw * dh * spp - 1) As T
            Dim xs(dw - 1) As Integer
            For x As Integer = 0 To dw - 1
                xs(x) = Math.Min(sw - 1, CInt(Math.Floor((x + 0.5) * sw / dw)))
            Next
            For y As Integer = 0 To dh - 1
                Dim sy As Integer = Math.Min(sh - 1, CInt(Math.Floor((y + 0.5) * sh / dh)))
                For x As Integer = 0 To dw - 1
                    For c As Integer = 0 To spp - 1
                        d((y * dw + x) * spp + c) = src((sy * sw + xs(x)) * spp + c)
                    Next
                Next
            Next
            Return d
        End Function

        ' Catmull-Rom weights; the kernel is widened by the shrink factor so shrinking averages.
        Private Shared Sub CubicWeights(srcN As Integer, dstN As Integer, ByRef idx As Integer()(), ByRef wt As Single()())
            Dim scale As Double = srcN / dstN
            Dim fs As Double = Math.Max(1.0, scale)
            Dim support As Double = 2.0 * fs
            ReDim idx(dstN - 1)
            ReDim wt(dstN - 1)
            For i As Integer = 0 To dstN - 1
                Dim center As Double = (i + 0.5) * scale - 0.5
                Dim first As Integer = CInt(Math.Ceiling(center - support))
                Dim last As Integer = CInt(Math.Floor(center + support))
                Dim ix(last - first) As Integer
                Dim w(last - first) As Single
                Dim sum As Double = 0
                For j As Integer = first To last
                    Dim t As Double = Math.Abs((j - center) / fs)
                    Dim k As Double
                    If t < 1 Then
                        k = 1.5 * t * t * t - 2.5 * t * t + 1
                    ElseIf t < 2 Then
                        k = -0.5 * t * t * t + 2.5 * t * t - 4 * t + 2
                    Else
                        k = 0
                    End If
                    ix(j - first) = Math.Max(0, Math.Min(srcN - 1, j))
                    w(j - first) = CSng(k)
                    sum += k
                Next
                If sum <> 0 Then
                    For j As Integer = 0 To w.Length - 1
                        w(j) = CSng(w(j) / sum)
                    Next
                End If
                idx(i) = ix
                wt(i) = w
            Next
        End Sub

        ''' <summary>
        ''' Writes the image as a TIFF (grey or RGB, 8 or 16 bits a sample); Append adds it as a
        ''' further page of an existing file. True when written.
        ''' </summary>
        Public Function Save(FileName As String, Optional Format As FormatType = FormatType.TIFF, Optional Append As Boolean = False) As Boolean
            If Not ImageIsValid Then Return False
            Try
                QuietTiff.Install()
                Dim mode As String = If(Append AndAlso File.Exists(FileName), "a", "w")
                Using tif As Tiff = Tiff.Open(FileName, mode)
                    If tif Is Nothing Then Return False
                    Dim bps As Integer = If(mData16 IsNot Nothing, 16, 8)
                    tif.SetField(TiffTag.IMAGEWIDTH, mW)
                    tif.SetField(TiffTag.IMAGELENGTH, mH)
                    tif.SetField(TiffTag.BITSPERSAMPLE, bps)
                    tif.SetField(TiffTag.SAMPLESPERPIXEL, mSpp)
                    tif.SetField(TiffTag.PHOTOMETRIC, If(mSpp = 1, Photometric.MINISBLACK, Photometric.RGB))
                    tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
                    tif.SetField(TiffTag.COMPRESSION, Compression.NONE)
                    tif.SetField(TiffTag.ROWSPERSTRIP, mH)
                    If mode = "a" Then tif.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
                    Dim rowN As Integer = mW * mSpp
                    Dim buf(rowN * bps \ 8 - 1) As Byte
                    Dim row16(rowN - 1) As UShort
                    For y As Integer = 0 To mH - 1
                        For i As Integer = 0 To rowN - 1
                            ' Stored blue first; TIFF wants red first.
                            Dim s As Integer = If(mSpp = 1, i, (i \ 3) * 3 + 2 - i Mod 3)
                            If bps = 16 Then
                                row16(i) = mData16(y * rowN + s)
                            Else
                                buf(i) = mData8(y * rowN + s)
                            End If
                        Next
                        If bps = 16 Then Buffer.BlockCopy(row16, 0, buf, 0, buf.Length)
                        If Not tif.WriteScanline(buf, y) Then Return False
                    Next
                    Return tif.WriteDirectory()
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>The image at 8 bits, three bytes a pixel in blue, green, red order.</summary>
        Friend Function ToBGR8() As Byte()
            Dim n As Integer = mW * mH
            Dim d(n * 3 - 1) As Byte
            For i As Integer = 0 To n - 1
                For c As Integer = 0 To 2
                    Dim k As Integer = i * mSpp + If(mSpp = 1, 0, c)
                    d(i * 3 + c) = If(mData16 IsNot Nothing, CByte(mData16(k) >> 8), mData8(k))
                Next
            Next
            Return d
        End Function

        Friend Function ToBitmap() As Bitmap
            Return MakeBitmap(ToBGR8(), mW, mH)
        End Function

        Friend Shared Function MakeBitmap(bgr As Byte(), w As Integer, h As Integer) As Bitmap
            Dim bmp As New Bitmap(w, h, PixelFormat.Format32bppArgb)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            Dim raw(bd.Stride * h - 1) As Byte
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim p As Integer = y * bd.Stride + x * 4
                    Dim q As Integer = (y * w + x) * 3
                    raw(p) = bgr(q)
                    raw(p + 1) = bgr(q + 1)
                    raw(p + 2) = bgr(q + 2)
                    raw(p + 3) = 255
                Next
            Next
            Marshal.Copy(raw, 0, bd.Scan0, raw.Length)
            bmp.UnlockBits(bd)
            Return bmp
        End Function

        Friend Shared Function ReadBitmapBGR(bmp As Bitmap) As Byte()
            Dim w As Integer = bmp.Width, h As Integer = bmp.Height
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Dim raw(bd.Stride * h - 1) As Byte
            Marshal.Copy(bd.Scan0, raw, 0, raw.Length)
            bmp.UnlockBits(bd)
            Dim d(w * h * 3 - 1) As Byte
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim p As Integer = y * bd.Stride + x * 4
                    Dim q As Integer = (y * w + x) * 3
                    d(q) = raw(p)
                    d(q + 1) = raw(p + 1)
                    d(q + 2) = raw(p + 2)
                Next
            Next
            Return d
        End Function

        ''' <summary>
        ''' A device context drawing into a picture of the image; ReleaseImageDC puts what was drawn
        ''' into the image's pixels. The value is the hdc as a 64-bit number.
        ''' </summary>
        Public Function GetImageDC() As Long
            If mDCGraphics IsNot Nothing Then ReleaseImageDC(0)
            If Not ImageIsValid Then Return 0
            mDCBefore = ToBGR8()
            mDCBitmap = MakeBitmap(mDCBefore, mW, mH)
            mDCGraphics = Graphics.FromImage(mDCBitmap)
            mDCHdc = mDCGraphics.GetHdc()
            Return mDCHdc.ToInt64()
        End Function

        ''' <summary>
        ''' Releases the device context GetImageDC handed out (callers pass it back cut to 32 bits)
        ''' and copies the pixels drawn on into the image: 16-bit samples get the drawn 8-bit value
        ''' times 257, grey images its grey level.
        ''' </summary>
        Public Sub ReleaseImageDC(hDC As Integer)
            If mDCGraphics Is Nothing Then Exit Sub
            mDCGraphics.ReleaseHdc(mDCHdc)
            mDCGraphics.Dispose()
            mDCGraphics = Nothing
            Dim after As Byte() = ReadBitmapBGR(mDCBitmap)
            mDCBitmap.Dispose()
            mDCBitmap = Nothing
            Dim before As Byte() = mDCBefore
            mDCBefore = Nothing
            If after.Length <> mW * mH * 3 Then Exit Sub
            For i As Integer = 0 To mW * mH - 1
                Dim q As Integer = i * 3
                If after(q) = before(q) AndAlso after(q + 1) = before(q + 1) AndAlso after(q + 2) = before(q + 2) Then Continue For
                If mSpp = 1 Then
                    Dim g As Integer = CInt(Math.Round(0.114 * after(q) + 0.587 * after(q + 1) + 0.299 * after(q + 2)))
                    If mData16 IsNot Nothing Then mData16(i) = CUShort(g * 257) Else mData8(i) = CByte(g)
                Else
                    For c As Integer = 0 To 2
                        If mData16 IsNot Nothing Then mData16(q + c) = CUShort(after(q + c) * 257) Else mData8(q + c) = after(q + c)
                    Next
                End If
            Next
        End Sub
    End Class

    Public Class ImageBox2Class
        Inherits ImageBox2
    End Class

    ' Keeps LibTiff.NET's warnings about unknown tags off the console.
    Friend Class QuietTiff
        Inherits TiffErrorHandler
        Private Shared mInstalled As Boolean

        Public Shared Sub Install()
            If mInstalled Then Exit Sub
            mInstalled = True
            Tiff.SetErrorHandler(New QuietTiff())
        End Sub

        Public Overrides Sub WarningHandler(tif As Tiff, method As String, format As String, ParamArray args As Object())
        End Sub

        Public Overrides Sub WarningHandlerExt(tif As Tiff, clientData As Object, method As String, format As String, ParamArray args As Object())
        End Sub
    End Class

    Public Class Utilities2Class
        ''' <summary>
        ''' Reads a TIFF's (first page) or picture's size, bits per pixel (8 or 16 grey, 24 or 48
        ''' colour), page count and description text; Format is TIFF for a TIFF. XMag, ZInterval and
        ''' TInterval are left as passed, for these files carry none. On failure the sizes are 0 and
        ''' ErrorString says why.
        ''' </summary>
        Public Sub GetImageInfo(FileName As String, Flags As Boolean, ByRef Format As FormatType, ByRef Width As Integer, ByRef Height As Integer,
                                ByRef BitsPerPixel As Integer, ByRef Pages As Integer, ByRef Xml As String, ByRef XMag As String,
                                ByRef ZInterval As String, ByRef TInterval As String, ByRef ErrorString As Object, ByRef pErrorString As Object)
            Width = 0
            Height = 0
            BitsPerPixel = 0
            Pages = 0
            Try
                If ImageBox2.IsTiffFile(FileName) Then
                    QuietTiff.Install()
                    Using tif As Tiff = Tiff.Open(FileName, "r")
                        If tif Is Nothing Then Throw New IOException("Not a readable TIFF: " & FileName)
                        Format = FormatType.TIFF
                        Dim bps, spp As Integer, photo As Photometric
                        Dim plain As Boolean = ImageBox2.ReadLayout(tif, Width, Height, bps, spp, photo)
                        ' What Load gives: grey or colour at 8 or 16 bits; anything else 8-bit colour.
                        BitsPerPixel = If(plain, If(spp = 1, bps, bps * 3), 24)
                        Pages = tif.NumberOfDirectories()
                        Dim desc As FieldValue() = tif.GetField(TiffTag.IMAGEDESCRIPTION)
                        Xml = If(desc Is Nothing, "", desc(0).ToString())
                    End Using
                Else
                    Using bmp As Bitmap = ImageBox2.OpenPicture(FileName)
                        Width = bmp.Width
                        Height = bmp.Height
                        BitsPerPixel = If(ImageBox2.IsGreyPicture(bmp), 8, 24)
                        Pages = 1
                        Xml = ""
                        If bmp.PropertyIdList.Contains(&H10E) Then
                            Xml = Text.Encoding.ASCII.GetString(bmp.GetPropertyItem(&H10E).Value).TrimEnd(Chr(0))
                        End If
                    End Using
                End If
            Catch ex As Exception
                Width = 0
                Height = 0
                BitsPerPixel = 0
                Pages = 0
                ErrorString = ex.Message
                pErrorString = ex.Message
            End Try
        End Sub
    End Class

End Namespace
