Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports PolyImageProLib
Imports AxPolyImageProLib

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the current frame as the window shows it into the chosen TIFF file: the overlay box
    ''' in overlay mode, otherwise every checked channel box, the first as the file's first page and
    ''' each further one as a page added to it. Like SaveFileDialog2_FileOk it runs inside FileOk,
    ''' so the dialog closes once the file is written.
    ''' </summary>
    Private Sub SaveFileDialog1_FileOk(sender As Object, e As CancelEventArgs) Handles SaveFileDialog1.FileOk
        Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}
        ' Becomes True once a page is in the file, so later channels are appended to it.
        Dim bWritten As Boolean = False

        If CheckBoxOverlay.Checked Then
            imX.Save(SaveFileDialog1.FileName, FormatType.TIFF, False)
        Else
            For i As Integer = 0 To imInfo.Channels - 1
                If cb(i).Checked Then
                    If im(i).Save(SaveFileDialog1.FileName, FormatType.TIFF, bWritten) Then bWritten = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes every frame of the current image into sFolder, one TIFF per checked channel named
    ''' image_tNNNN_chC.tif, each as ShowImages draws that channel (levels, gamma, filters, colour
    ''' table, crop). The caller sets CurExport to "TIFF", so the pictures keep the data size. With
    ''' saveOverlays the frame's overlay of the checked channels is written as well, converted to
    ''' grey values, as image_tNNNN_overlay.tif. Afterwards the frame shown before is shown again.
    ''' </summary>
    Private Sub ExportToTIFF(ByVal sFolder As String, ByVal saveOverlays As Boolean)
        Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        Dim im() As AxImageBox2 = {imCh1, imCh2, imCh3, imCh4, imCh5, imCh6}
        ' Pictures that are in no box (the channels in overlay mode, the overlay otherwise) are
        ' written through this image.
        Dim imE As ImageBox2 = New ImageBox2Class
        Dim oldPos As Integer = CurPos
        Dim cw, ch As Integer
        Dim sBase As String

        For t As Integer = 0 To CurMax
            CurPos = t
            LoadImages(False)
            ShowImages()
            Application.DoEvents()

            ' The size ShowImages processed the buffers at: the crop, else the full frame.
            If CurCrop.Enabled Then
                cw = CurCrop.Size.Width
                ch = CurCrop.Size.Height
            Else
                cw = imInfo.Dimension(1).NumberOfElements
                ch = imInfo.Dimension(2).NumberOfElements
            End If
            ' Taken after ShowImages, which may have replaced the buffers with cropped ones.
            Dim bgr() As Object = {imBGR1, imBGR2, imBGR3, imBGR4, imBGR5, imBGR6}
            If imInfo.Channel(1).Resolution <> 8 Then bgr = {im16BGR1, im16BGR2, im16BGR3, im16BGR4, im16BGR5, im16BGR6}

            sBase = sFolder & "\" & imInfo.Name & "_t" & Format(t, "0000")
            For c As Integer = 1 To imInfo.Channels
                If cb(c - 1).Checked Then
                    If CheckBoxOverlay.Checked Then
                        ' In overlay mode the channel boxes are emptied, but the colour picture of
                        ' each channel is still in its buffer.
                        imE.LoadImage16(bgr(c - 1), cw, ch)
                        imE.Save(sBase & "_ch" & c & ".tif", FormatType.TIFF, False)
                    Else
                        im(c - 1).Save(sBase & "_ch" & c & ".tif", FormatType.TIFF, False)
                    End If
                End If
            Next

            If saveOverlays Then
                If CheckBoxOverlay.Checked Then
                    imE.LoadImage16(imX.GetImage16, imX.ImageWidth, imX.ImageHeight)
                ElseIf imInfo.Channel(1).Resolution = 8 Then
                    ' Made from the channel buffers as ShowImages makes it in overlay mode.
                    ReDim imOverlay(cw * ch * 3 - 1)
                    opOverlayColor8()
                    imE.LoadImage16(imOverlay, cw, ch)
                Else
                    ReDim im16Overlay(cw * ch * 3 - 1)
                    opOverlayColor16()
                    imE.LoadImage16(im16Overlay, cw, ch)
                End If
                imE.OpGrayScale()
                imE.Save(sBase & "_overlay.tif", FormatType.TIFF, False)
            End If
        Next
        imE.Unload()

        CurPos = oldPos
        Redraw(False, True)
    End Sub

    ''' <summary>
    ''' Writes the current image into a LIF file that TreeAddLIF and TreeView1_AfterSelect read
    ''' again: a header block with the XML description (a root Element for the file whose one child
    ''' Element is the image, with its ImageDescription, TimeStampList and Memory), then one memory
    ''' block per Element, the root's empty and the image's with the pixel data. The data are the
    ''' checked channels' values as loaded (before levels, gamma and filters), 8 or 16 bits a sample
    ''' as channel 1, laid out plane by plane: channel within slice within frame. allFrames writes
    ''' every frame, else only the current one; allSlices writes every slice of a Z stack, else the
    ''' plane that is shown (slice CurZ, or the projection when that is on).
    ''' </summary>
    Private Sub ExportToLIF(ByVal sFile As String, ByVal allFrames As Boolean, ByVal allSlices As Boolean)
        Dim cb() As CheckBox = {CheckBoxChannel1, CheckBoxChannel2, CheckBoxChannel3, CheckBoxChannel4, CheckBoxChannel5, CheckBoxChannel6}
        Dim w As Long = imInfo.Dimension(1).NumberOfElements
        Dim h As Long = imInfo.Dimension(2).NumberOfElements
        Dim bps As Long = If(imInfo.Channel(1).Resolution = 8, 1, 2)
        Dim oldPos As Integer = CurPos, oldZ As Integer = CurZ
        Dim t0 As Integer = CurPos, nT As Integer = 1, nZ As Integer = 1, nF As Integer
        Dim chList As New List(Of Integer)

        If allFrames Then
            t0 = 0
            nT = CurMax + 1
        End If
        If allSlices And bStack And Not CheckBoxProjectionZ.Checked Then nZ = numZ
        For c As Integer = 1 To imInfo.Channels
            If cb(c - 1).Checked Then chList.Add(c)
        Next
        ' TreeView1_AfterSelect takes one frame off a LIF time dimension, so a time dimension is
        ' written with one frame more: the last frame once again.
        nF = If(nT > 1, nT + 1, 1)
        Dim planeBytes As Long = w * h * bps
        Dim sliceBytes As Long = planeBytes * chList.Count
        Dim memSize As Long = sliceBytes * nZ * nF

        Dim xDoc As New XmlDocument
        Dim xRoot As XmlElement = xDoc.AppendChild(xDoc.CreateElement("LMSDataContainerHeader"))
        xRoot.SetAttribute("Version", "2")
        Dim xFile As XmlElement = AddXml(xRoot, "Element", "Name", Path.GetFileName(sFile))
        xFile.AppendChild(xDoc.CreateElement("Data"))
        AddXml(xFile, "Memory", "Size", "0", "MemoryBlockID", "MemBlock_0")
        Dim xIm As XmlElement = AddXml(AddXml(xFile, "Children"), "Element", "Name", imInfo.Name)
        Dim xImage As XmlElement = AddXml(AddXml(xIm, "Data"), "Image")
        Dim xDesc As XmlElement = AddXml(xImage, "ImageDescription")
        Dim xChannels As XmlElement = AddXml(xDesc, "Channels")
        For k As Integer = 0 To chList.Count - 1
            Dim c As Integer = chList(k)
            ' 32-bit (float) data are loaded as 16-bit samples.
            AddXml(xChannels, "ChannelDescription", "DataType", "0", "ChannelTag", "0",
                   "Resolution", CStr(Math.Min(imInfo.Channel(c).Resolution, 16)),
                   "Min", CStr(imInfo.Channel(c).Min), "Max", CStr(imInfo.Channel(c).Max),
                   "LUTName", LUT(c), "BytesInc", CStr(k * planeBytes))
        Next
        Dim xDims As XmlElement = AddXml(xDesc, "Dimensions")
        AddXml(xDims, "DimensionDescription", "DimID", "1", "NumberOfElements", CStr(w),
               "Length", XmlConvert.ToString(imInfo.Dimension(1).Length), "Unit", imInfo.Dimension(1).Unit, "BytesInc", CStr(bps))
        AddXml(xDims, "DimensionDescription", "DimID", "2", "NumberOfElements", CStr(h),
               "Length", XmlConvert.ToString(imInfo.Dimension(2).Length), "Unit", imInfo.Dimension(2).Unit, "BytesInc", CStr(w * bps))
        If nZ > 1 Then
            AddXml(xDims, "DimensionDescription", "DimID", "3", "NumberOfElements", CStr(nZ),
                   "Length", XmlConvert.ToString(imInfo.Dimension(imInfo.DimensionZ).Length), "Unit", imInfo.Dimension(imInfo.DimensionZ).Unit,
                   "BytesInc", CStr(sliceBytes))
        End If
        If nF > 1 Then
            AddXml(xDims, "DimensionDescription", "DimID", "4", "NumberOfElements", CStr(nF),
                   "Length", XmlConvert.ToString(imInfo.Dimension(imInfo.DimensionTime).Length), "Unit", imInfo.Dimension(imInfo.DimensionTime).Unit,
                   "BytesInc", CStr(sliceBytes * nZ))
            ' Times are kept relative to the first frame, from its time stamp where the image has
            ' one.
            Dim ft0 As Long = Now.ToFileTime
            If imInfo.TimeStamp(0).Year > 1601 Then ft0 = imInfo.TimeStamp(0).ToFileTime
            Dim xStamps As XmlElement = AddXml(xImage, "TimeStampList", "NumberOfTimeStamps", CStr(nF))
            For f As Integer = 0 To nF - 1
                Dim ft As Long = ft0 + CLng(imInfo.RelativeTimeStampSeconds(Math.Min(f, nT - 1)) * 10000000.0)
                AddXml(xStamps, "TimeStamp", "HighInteger", CStr(ft >> 32), "LowInteger", CStr(ft And &HFFFFFFFFL))
            Next
        End If
        AddXml(xIm, "Memory", "Size", CStr(memSize), "MemoryBlockID", "MemBlock_1")
        AddXml(xIm, "Children")
        Dim sXML As String = xDoc.OuterXml

        TimerPlay.Stop()
        While BGWorker1.IsBusy
            Application.DoEvents()
        End While

        ' Every block starts with the Int32 112, the size of what follows up to the data, and the
        ' byte 42; strings are a character count and UTF-16 characters.
        Using bw As New BinaryWriter(File.Open(sFile, FileMode.Create), System.Text.Encoding.Unicode)
            bw.Write(112)
            bw.Write(1 + 4 + 2 * sXML.Length)
            bw.Write(CByte(42))
            bw.Write(sXML.Length)
            bw.Write(sXML.ToCharArray())

            ' Version 2 gives each block's data length in 64 bits.
            Dim blockID() As String = {"MemBlock_0", "MemBlock_1"}
            Dim blockSize() As Long = {0, memSize}
            For b As Integer = 0 To 1
                bw.Write(112)
                bw.Write(1 + 8 + 1 + 4 + 2 * blockID(b).Length)
                bw.Write(CByte(42))
                bw.Write(blockSize(b))
                bw.Write(CByte(42))
                bw.Write(blockID(b).Length)
                bw.Write(blockID(b).ToCharArray())
            Next

            ' The image's data follow its block header, which is the last one.
            Dim buf(CInt(planeBytes) - 1) As Byte
            For f As Integer = 0 To nF - 1
                CurPos = t0 + Math.Min(f, nT - 1)
                For z As Integer = 0 To nZ - 1
                    If nZ > 1 Then CurZ = z
                    LoadImages(False)
                    Application.DoEvents()
                    Dim s() As Object = {imSChannel1, imSChannel2, imSChannel3, imSChannel4, imSChannel5, imSChannel6}
                    If bps = 2 Then s = {imS16Channel1, imS16Channel2, imS16Channel3, imS16Channel4, imS16Channel5, imS16Channel6}
                    For Each c As Integer In chList
                        Buffer.BlockCopy(s(c - 1), 0, buf, 0, buf.Length)
                        bw.Write(buf)
                    Next
                Next
            Next
        End Using

        CurPos = oldPos
        CurZ = oldZ
        Redraw(False, True)
    End Sub

    ''' <summary>
    ''' Adds a child element named sName to xParent with the given attribute name and value pairs
    ''' and returns it.
    ''' </summary>
    Private Function AddXml(ByVal xParent As XmlElement, ByVal sName As String, ByVal ParamArray nameValues() As String) As XmlElement
        Dim x As XmlElement = xParent.OwnerDocument.CreateElement(sName)
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            x.SetAttribute(nameValues(i), nameValues(i + 1))
        Next
        xParent.AppendChild(x)
        Return x
    End Function

End Class
