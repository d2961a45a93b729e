Imports PolyImageProLib
Imports System.Net
Imports System.IO
Imports System.Xml

Partial Public Class FormMain
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Runs each time a tree node is selected. It decodes the node into a source type and file, then
  ''' fills imInfo with that image's channels, dimensions, time stamps and raw-data location in one
  ''' of several format branches. Afterwards it resets the Z and time sliders, the contrast range
  ''' bars and the movie-export limits, and redraws. bValid starts False, and only a branch that
  ''' finished reading sets it True.
  ''' </summary>
  Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
    Dim iChan As Integer, bValid As Boolean
    Dim yBits As Integer, zStack As Integer, zPages As Integer, cPages As Integer, tPages As Integer

    bValid = False
    ' Stops playback and waits for any background job to finish, so nothing reads imInfo while it
    ' is being overwritten. DoEvents keeps the form responsive during the wait.
    TimerPlay.Stop()
    Do While BGWorker1.IsBusy
      Application.DoEvents()
    Loop
    ' Saves the display settings of the image being left. This has to run now, while imInfo still
    ' describes that image.
    If imInfo.Valid Then SettingsDisplaySave()

    ' A node name of the form "n|path" carries both the type and a file path. A name with no "|"
    ' is a bare number for a folder node. An empty name resets the viewer to show nothing. The
    ' length test skips names too short to hold both parts.
    If InStr(e.Node.Name, "|") <> 0 And Len(e.Node.Name) > 3 Then
      Dim s() As String = Split(e.Node.Name, "|")
      CurType = CInt(s(0))
      CurFile = s(1)
    ElseIf e.Node.Name <> "" Then 'Folder
      CurType = CInt(e.Node.Name)
    Else
      CurType = CurTypeTag.None
      Call Init()
      Call ShowImChannels()
    End If

    ' Defaults to a single plane. Only a branch that finds more than one Z element switches bStack
    ' on and raises numZ.
    bStack = False
    numZ = 1
    Select Case CurType
      Case CurTypeTag.TIFF, CurTypeTag.JPEG, CurTypeTag.ICS, CurTypeTag.ImageFiles
        ' For file-based types the node's Tag holds the full path, and the node's Text is used as
        ' the image name.
        Dim nodeFile As String = CStr(e.Node.Tag)
        If Len(nodeFile) > 0 Then
          If File.Exists(nodeFile) Then
            ' Refines the type from the extension. The match is case-sensitive and exact, so
            ' ".TIF" or ".tiff" leaves CurType as it came from the node name.
            Select Case Path.GetExtension(nodeFile)
              Case ".tif"
                CurType = CurTypeTag.TIFF
              Case ".jpg"
                CurType = CurTypeTag.JPEG
              Case ".ics"
                CurType = CurTypeTag.ICS
                ' The pixel data of an ICS image sits in a companion .ids file beside the header.
                ' Its size is read below to set Memory.Size.
                imInfo.FileNameIDS = Path.ChangeExtension(nodeFile, ".ids")
            End Select

            ' Each image gets its own storage folder and an Access database named after the node
            ' text. They are created before any image metadata is read.
            DataStoragePath = GetAndCreateStorageFolder(nodeFile, CurType)
            Call CreateAccessDatabase(DataStoragePath & e.Node.Text & ".mdb")
            ' Snapshots the previous image's time dimension, dimensions and channels into
            ' imInfoOld. Clone gives new arrays, so the writes below land in imInfo's arrays and
            ' not in the saved ones.
            imInfoOld.DimensionTime = imInfo.DimensionTime
            imInfoOld.Dimension = CType(imInfo.Dimension.Clone(), imDimensionStructure())
            imInfoOld.Channel = CType(imInfo.Channel.Clone(), imChannelStructure())

            imInfo.FileName = nodeFile
            imInfo.Name = e.Node.Text
            imInfo.ParentName = e.Node.Parent.Text
            imInfo.DimensionTime = 0
            If CurType = CurTypeTag.ICS Then
              ' The ICS branch only proceeds if ReadICS fills icsInfo. On failure bValid stays
              ' False.
              If ReadICS(icsInfo, nodeFile) Then
                With icsInfo
                  Dim theResolution As Long = .Bits
                  ' A 32-bit sample is treated as 16 bits for every byte-stride calculation below,
                  ' though Channel.Resolution still records .Bits.
                  If theResolution = 32 Then theResolution = 16
                  imInfo.Channels = .Channels

                  ' Counts 2 spatial dimensions, plus Z if there is more than one slice, plus T if
                  ' there is more than one frame. For example Zs=1 and Ts=5 gives 3. Slots 3 and 4
                  ' are still filled in either case.
                  imInfo.Dimensions = 2
                  If .Zs > 1 Then imInfo.Dimensions += 1
                  If .Ts > 1 Then imInfo.Dimensions += 1
                  imInfo.Dimension(1).DimID = 1
                  imInfo.Dimension(2).DimID = 2
                  imInfo.Dimension(3).DimID = 3
                  imInfo.Dimension(4).DimID = 4

                  imInfo.Dimension(1).NumberOfElements = .Xs
                  imInfo.Dimension(2).NumberOfElements = .Ys
                  imInfo.Dimension(3).NumberOfElements = .Zs
                  imInfo.Dimension(4).NumberOfElements = .Ts

                  ' Strides assume X fastest, then Y, Z and T. For Xs=Ys=512, Zs=10 and 16 bits
                  ' the values are 2, 1024, 524288 and 5242880 bytes.
                  imInfo.Dimension(1).BytesInc = CLng(theResolution / 8)
                  imInfo.Dimension(2).BytesInc = CLng(.Xs * theResolution / 8)
                  imInfo.Dimension(3).BytesInc = CLng(.Xs * .Ys * theResolution / 8)
                  imInfo.Dimension(4).BytesInc = CLng(.Xs * .Ys * .Zs * theResolution / 8)

                  ' The spatial scale is divided by 10^6 and labelled metres. For example 512
                  ' pixels at a scale of 0.2 gives 1.024e-4 m. The time length is not divided.
                  imInfo.Dimension(1).Length = .Xs * .pScale(3) / 1000 / 1000
                  imInfo.Dimension(2).Length = .Ys * .pScale(4) / 1000 / 1000
                  imInfo.Dimension(3).Length = .Zs * .pScale(5) / 1000 / 1000
                  imInfo.Dimension(4).Length = .Ts * .pScale(6)
                  ' With more than one frame, dimension 4 becomes the time axis. Each time-stamp
                  ' array gets Ts+1 slots. Relative times are evenly spaced: with a step of 2.5 s,
                  ' frame 4 is at 10 s.
                  If .Ts > 1 Then
                    imInfo.DimensionTime = 4
                    ReDim imInfo.TimeStamp(.Ts)
                    ReDim imInfo.RelativeTimeStampSeconds(.Ts)
                    ReDim imInfo.RelativeTimeStampMinutes(.Ts)
                    ReDim imInfo.RelativeTimeStampHours(.Ts)
                    For z = 0 To .Ts - 1
                      imInfo.RelativeTimeStampSeconds(z) = z * .pScale(6)
                      imInfo.RelativeTimeStampMinutes(z) = z * .pScale(6) / 60
                      imInfo.RelativeTimeStampHours(z) = z * .pScale(6) / 60 / 60
                    Next z
                  End If

                  imInfo.Dimension(1).Unit = "m"
                  imInfo.Dimension(2).Unit = "m"
                  imInfo.Dimension(3).Unit = "m"
                  imInfo.Dimension(4).Unit = "s"

                  ' Channels are stored one after another. Channel i starts (i-1) whole Z-stacks
                  ' into the data, so with the sizes above channel 2 starts at byte 5242880.
                  For i = 1 To .Channels
                    imInfo.Channel(i).ChannelTag = 0
                    imInfo.Channel(i).Resolution = .Bits
                    imInfo.Channel(i).Min = 0
                    imInfo.Channel(i).BytesInc = CLng(((i - 1) * .Xs * .Ys * .Zs * theResolution / 8))
                    ' The display maximum depends on depth. 16 bits gives 65536\2-1 = 32767, 32
                    ' bits is capped at 65535, and any other depth gives 2^bits-1, for example 255
                    ' for 8 bits.
                    If .Bits = 16 Then
                      imInfo.Channel(i).Max = CLng(2 ^ .Bits) \ 2 - 1
                    ElseIf .Bits = 32 Then
                      imInfo.Channel(i).Max = 65535
                    Else
                      imInfo.Channel(i).Max = CLng(2 ^ .Bits - 1)
                    End If

                    ' Picks a colour table from the channel's emission wavelength. For example 488
                    ' gives Green, exactly 425 gives Blue, and 649 or more gives Magenta.
                    If icsInfo.LambdaEm(i) < 425 Then
                      imInfo.Channel(i).LUTName = "Cyan"
                    ElseIf icsInfo.LambdaEm(i) <= 450 Then
                      imInfo.Channel(i).LUTName = "Blue"
                    ElseIf icsInfo.LambdaEm(i) < 550 Then
                      imInfo.Channel(i).LUTName = "Green"
                    ElseIf icsInfo.LambdaEm(i) < 649 Then
                      imInfo.Channel(i).LUTName = "Red"
                    Else
                      imInfo.Channel(i).LUTName = "Magenta"
                    End If
                    ' LUT keeps a per-channel copy of the colour-table name alongside imInfo.
                    LUT(i) = imInfo.Channel(i).LUTName
                    imInfo.Channel(i).Color = GetChannelColor(imInfo.Channel(i).LUTName)
                  Next i
                  ' Z is always dimension 3 for ICS. numZ takes Zs even when it is 1, but bStack
                  ' is only set for real stacks.
                  numZ = imInfo.Dimension(3).NumberOfElements
                  imInfo.DimensionZ = 3
                  If numZ > 1 Then bStack = True
                  imInfo.Memory.File = nodeFile
                  ' The size comes from the length of the .ids file, while Memory.File points at
                  ' the header file.
                  imInfo.Memory.Size = FileLen(imInfo.FileNameIDS)
                  bValid = True
                End With
              End If
            Else
              ' Every other file type goes through GetImageInfo. It fills the width, height, bit
              ' depth, slice count, XML text and a ";"-separated scale string through its
              ' reference parameters, and reports failure in ErrorString.
              Dim lpU2 As New Utilities2Class
              Dim imWidth As Integer, imHeight As Integer
              Dim xMag As String = ""
              Dim xml As String = ""
              Dim FileNameOpen As String = nodeFile, Flags As Boolean = False
              Dim oFileFormat As FormatType = CType(0, FormatType)
              Dim zInterval As String = Nothing     'Spatial interval in the Z dimension
              Dim tInterval As String = Nothing     'Interval in the T dimension
              Dim ErrorString As Object = Nothing, pErrorString As Object = Nothing

              lpU2.GetImageInfo(FileNameOpen, Flags, oFileFormat, imWidth, imHeight, yBits, zStack, xml, xMag, zInterval, tInterval, ErrorString, pErrorString)
              imInfo.XMLText = xml

              ' An 8- or 16-bit image is loaded as one grey channel starting at offset 0. Any
              ' other depth is split into three equal Red, Green and Blue channels.
              If yBits = 8 Or yBits = 16 Then
                imInfo.Channels = 1
                imInfo.Channel(1).Resolution = yBits
                imInfo.Channel(1).Min = 0
                imInfo.Channel(1).Max = CLng(2 ^ yBits - 1)
                imInfo.Channel(1).LUTName = "Gray"
                imInfo.Channel(1).BytesInc = 0
                LUT(1) = imInfo.Channel(1).LUTName
                imInfo.Channel(1).Color = GetChannelColor(imInfo.Channel(1).LUTName)
                imInfo.Channel(1).ChannelTag = 0
              Else
                imInfo.Channels = 3
                ' Each colour channel gets a third of the bit depth. For example 24 bits gives 8
                ' bits per channel and a maximum of 255.
                imInfo.Channel(1).Resolution = CLng(yBits / 3)
                imInfo.Channel(1).Min = 0
                imInfo.Channel(1).Max = CLng(2 ^ (yBits / 3) - 1)
                imInfo.Channel(1).LUTName = "Red"
                imInfo.Channel(1).BytesInc = 0
                LUT(1) = imInfo.Channel(1).LUTName
                imInfo.Channel(1).Color = GetChannelColor(imInfo.Channel(1).LUTName)

                imInfo.Channel(2).Resolution = CLng(yBits / 3)
                imInfo.Channel(2).Min = 0
                imInfo.Channel(2).Max = CLng(2 ^ (yBits / 3) - 1)
                imInfo.Channel(2).LUTName = "Green"
                ' Channels are laid out as whole planes. For a 640x480 8-bit image the green plane
                ' starts at 307200 bytes and the blue plane at 614400 bytes.
                imInfo.Channel(2).BytesInc = CLng(imWidth * imHeight * imInfo.Channel(1).Resolution / 8)
                LUT(2) = imInfo.Channel(2).LUTName
                imInfo.Channel(2).Color = GetChannelColor(imInfo.Channel(2).LUTName)

                imInfo.Channel(3).Resolution = CLng(yBits / 3)
                imInfo.Channel(3).Min = 0
                imInfo.Channel(3).Max = CLng(2 ^ (yBits / 3) - 1)
                imInfo.Channel(3).LUTName = "Blue"
                imInfo.Channel(3).BytesInc = CLng(2 * imWidth * imHeight * imInfo.Channel(1).Resolution / 8)
                LUT(3) = imInfo.Channel(3).LUTName
                imInfo.Channel(3).Color = GetChannelColor(imInfo.Channel(3).LUTName)
              End If

              ' iDim counts dimension slots from 1. The scale string is only used when it has more
              ' than two fields; then fields 9, 10 and 11 supply the X, Y and Z spacing.
              Dim s6() As String = Split(xMag, ";"), iDim As Integer

              iDim = 0
              iDim += 1
              imInfo.Dimension(iDim).DimID = 1
              imInfo.Dimension(iDim).BytesInc = CLng(imInfo.Channel(1).Resolution / 8)
              imInfo.Dimension(iDim).NumberOfElements = imWidth
              ' Length is pixels times spacing times 0.001. Without a usable scale string the
              ' spacing defaults to 1 for X and Y and 4 for Z.
              If s6.Length > 2 Then
                imInfo.Dimension(iDim).Length = CDbl(imWidth * s6(9) * 0.001)
              Else
                imInfo.Dimension(iDim).Length = imWidth * 1 * 0.001
              End If
              imInfo.Dimension(iDim).Unit = "m"

              iDim += 1
              imInfo.Dimension(iDim).DimID = 2
              imInfo.Dimension(iDim).BytesInc = CLng(imWidth * imInfo.Channel(1).Resolution / 8)
              imInfo.Dimension(iDim).NumberOfElements = imHeight
              If s6.Length > 2 Then
                imInfo.Dimension(iDim).Length = CDbl(imHeight * s6(10) * 0.001)
              Else
                imInfo.Dimension(iDim).Length = imHeight * 1 * 0.001
              End If
              imInfo.Dimension(iDim).Unit = "m"

              ' Slot 3 is always filled with the slice count. It is only counted in
              ' imInfo.Dimensions, and only marked as the Z axis, when there is more than one
              ' slice.
              iDim += 1
              imInfo.Dimension(iDim).DimID = 3
              imInfo.Dimension(iDim).BytesInc = CLng(imWidth * imHeight * imInfo.Channel(1).Resolution / 8)
              imInfo.Dimension(iDim).NumberOfElements = zStack
              If s6.Length > 2 Then
                imInfo.Dimension(iDim).Length = CDbl(zStack * s6(11) * 0.001)
              Else
                imInfo.Dimension(iDim).Length = zStack * 4 * 0.001
              End If
              imInfo.Dimension(iDim).Unit = "m"
              If zStack > 1 Then
                bStack = True
                numZ = imInfo.Dimension(iDim).NumberOfElements
                imInfo.DimensionZ = iDim
              End If

              If zStack > 1 Then
                imInfo.Dimensions = iDim
              Else
                imInfo.Dimensions = iDim - 1
              End If
              imInfo.Memory.File = nodeFile
              ' The expected data size is width × height × slices × bytes per sample × channels.
              ' For example a 512x512 single-slice 16-bit grey image gives 524288 bytes.
              imInfo.Memory.Size = CLng(imWidth * imHeight * zStack * imInfo.Channel(1).Resolution / 8 * imInfo.Channels)
              ' A file that GetImageInfo could not read is reported and not shown.
              bValid = IsNothing(ErrorString)
              ' MsgBox joins the error object into the message text.
              If Not bValid Then MsgBox("Error reading image: " & ErrorString)
            End If
          Else
            ' The Tag named a file that no longer exists on disk.
            MsgBox("Error reading image")
          End If
        End If
      ' A CI entry is a text description file. Its reduced page images live in
      ' "reduced\<name>\<name>_P_" under the folder two levels above that file. CheckImageCI fills
      ' the three page counts used below, and the branch proceeds only if it succeeds.
      Case CurTypeTag.CI
        Dim nodeFile As String = CStr(e.Node.Tag)
        If Len(nodeFile) > 0 Then
          If File.Exists(nodeFile) Then
            If CheckImageCI(Directory.GetParent(Directory.GetParent(nodeFile).ToString).ToString & "\reduced\" & Path.GetFileName(e.Node.Text) & "\" & Path.GetFileName(e.Node.Text) & "_P_", zPages, cPages, tPages) Then
              DataStoragePath = GetAndCreateStorageFolder(nodeFile, CurTypeTag.CI)
              Call CreateAccessDatabase(DataStoragePath & e.Node.Text & ".mdb")
              imInfoOld.DimensionTime = imInfo.DimensionTime
              imInfoOld.Dimension = CType(imInfo.Dimension.Clone(), imDimensionStructure())
              imInfoOld.Channel = CType(imInfo.Channel.Clone(), imChannelStructure())

              imInfo.FileName = nodeFile
              ' The whole description file is kept as the XML text. It is then read again as
              ' lines, and fixed line positions are used below.
              imInfo.XMLText = File.ReadAllText(nodeFile)
              imInfo.Name = e.Node.Text
              imInfo.ParentName = e.Node.Parent.Text

              Dim s() As String = File.ReadAllLines(nodeFile)
              Dim y As Integer = 1

              ' CI data is always treated as one 8-bit grey channel covering 0 to 255.
              imInfo.Channel(y).Resolution = 8
              imInfo.Channel(y).Min = 0
              imInfo.Channel(y).Max = 255
              imInfo.Channel(y).LUTName = "Gray"
              LUT(y) = imInfo.Channel(y).LUTName
              imInfo.Channel(y).Color = GetChannelColor(imInfo.Channel(y).LUTName)
              imInfo.Channels = y
              ' y is reset so that the dimension slots below start at 1.
              y = 0
              imInfo.DimensionTime = 0
              Dim s3() As String
              If LCase(s(10)) = "objective:" Then
                s3 = Split(s(12), "x")
                lMag = CInt(s3(0))
              ElseIf lMag = 0 Then
                lMag = Val(InputBox("What is the magnification of the objective used (10/20/40/63)?", "CI Experiment Folder", "10"))
                ' Any answer other than 10, 20, 25, 40 or 63 falls back to 10.
                If lMag <> 10 And lMag <> 20 And lMag <> 25 And lMag <> 40 And lMag <> 63 Then
                  MsgBox("Error in input, using the default 10x magnification")
                  lMag = 10
                End If
              End If

              y += 1
              imInfo.Dimension(y).DimID = 1 ' Columns
              imInfo.Dimension(y).NumberOfElements = zPages
              ' The pixel size is 7.4 µm divided by the magnification. For example 1392 columns at
              ' 10x gives 1392 × 0.74e-6 ≈ 1.03e-3 m. The column count comes from zPages.
              imInfo.Dimension(y).Length = zPages * 7.4 / lMag * 0.000001 'Size X of CCD camera = 7.4 microns
              imInfo.Dimension(y).Unit = "m"

              y += 1
              imInfo.Dimension(y).DimID = 2 ' Rows
              imInfo.Dimension(y).NumberOfElements = cPages
              imInfo.Dimension(y).Length = cPages * 7.4 / lMag * 0.000001 'Size Y of CCD camera = 7.4 microns
              imInfo.Dimension(y).Unit = "m"

              y += 1
              ' The third slot is time (DimID 4). Its length is a fixed value rather than one read
              ' from the file. CI images therefore have no Z axis, and bStack stays False.
              imInfo.Dimension(y).DimID = 4 ' Time
              imInfo.Dimension(y).NumberOfElements = tPages
              imInfo.Dimension(y).Length = 60 * 60 * 72
              imInfo.Dimension(y).Unit = "s"

              imInfo.DimensionTime = y
              imInfo.Dimensions = y
              ' This is always true here, because DimensionTime was just set to 3.
              If imInfo.DimensionTime > 0 Then
                ReDim imInfo.TimeStamp(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
                ReDim imInfo.RelativeTimeStampSeconds(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
                ReDim imInfo.RelativeTimeStampMinutes(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
                ReDim imInfo.RelativeTimeStampHours(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
                s3 = Split(s(5), " ")
                Dim tSpan As TimeSpan = TimeSpan.FromSeconds(CDbl(s3(2)) * 60 + CDbl(s3(4)))
                For z = 0 To imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
                  If z > 0 Then
                    imInfo.RelativeTimeStampSeconds(z) = z * tSpan.TotalSeconds
                    imInfo.RelativeTimeStampMinutes(z) = z * tSpan.TotalMinutes
                    imInfo.RelativeTimeStampHours(z) = z * tSpan.TotalHours
                  End If
                Next z
              End If

              ' Memory.File is a path prefix for the reduced page files rather than a single file.
              ' No Memory.Size is set in this branch.
              imInfo.Memory.File = Directory.GetParent(Directory.GetParent(nodeFile).ToString).ToString & "\reduced\" & Path.GetFileName(imInfo.Name) & "\" & Path.GetFileName(imInfo.Name) & "_P_"
              bValid = True
            Else
              MsgBox("Error reading CI reduced images")
            End If
          End If
        End If

      ' A LAS X export is an XML description, with the raw data named after the image in the
      ' folder two levels above the XML file.
      Case CurTypeTag.LAS_X_Export
        Dim nodeFile As String = CStr(e.Node.Tag)
        If Len(nodeFile) > 0 Then
          If File.Exists(nodeFile) Then
            DataStoragePath = GetAndCreateStorageFolder(nodeFile, CurTypeTag.LAS_X_Export)
            Call CreateAccessDatabase(DataStoragePath & e.Node.Text & ".mdb")
            imInfoOld.DimensionTime = imInfo.DimensionTime
            imInfoOld.Dimension = CType(imInfo.Dimension.Clone(), imDimensionStructure())
            imInfoOld.Channel = CType(imInfo.Channel.Clone(), imChannelStructure())

            imInfo.FileName = nodeFile
            imInfo.XMLText = File.ReadAllText(nodeFile)
            imInfo.Name = e.Node.Text
            imInfo.ParentName = e.Node.Parent.Text
            Dim xDoc As New Xml.XmlDocument
            Dim xNodes As XmlNodeList
            Dim xNode As XmlNode
            Dim i As Integer

            xDoc.Load(nodeFile)

            i = 0
            ' Channels are counted from the ChannelDescription elements. This branch always
            ' assumes 8-bit data with a maximum of 255 and takes only Min from the file. "Glow" is
            ' renamed to "RedHot" before the colour is looked up.
            xNodes = xDoc.SelectNodes("/Data/Image/ImageDescription/Channels/ChannelDescription")
            For Each xNode In xNodes
              i = i + 1
              imInfo.Channel(i).Resolution = 8
              imInfo.Channel(i).Min = CLng(xNode.Attributes.GetNamedItem("Min").Value)
              imInfo.Channel(i).Max = 255
              imInfo.Channel(i).LUTName = xNode.Attributes.GetNamedItem("LUTName").Value
              If imInfo.Channel(i).LUTName = "Glow" Then imInfo.Channel(i).LUTName = "RedHot"
              LUT(i) = imInfo.Channel(i).LUTName
              imInfo.Channel(i).Color = GetChannelColor(imInfo.Channel(i).LUTName)
              imInfo.Channel(i).BytesInc = CLng(xNode.Attributes.GetNamedItem("BytesInc").Value)
            Next
            imInfo.Channels = i

            i = 0
            imInfo.DimensionTime = 0
            ' Dimensions are copied in document order. A DimID of 3 with more than one element
            ' marks the Z stack. DimID 4 marks time, and its element count is reduced by one.
            xNodes = xDoc.SelectNodes("/Data/Image/ImageDescription/Dimensions/DimensionDescription")
            For Each xNode In xNodes
              i = i + 1
              imInfo.Dimension(i).DimID = CLng(xNode.Attributes.GetNamedItem("DimID").Value)
              imInfo.Dimension(i).NumberOfElements = CLng(xNode.Attributes.GetNamedItem("NumberOfElements").Value)
              imInfo.Dimension(i).Length = Val(xNode.Attributes.GetNamedItem("Length").Value)
              imInfo.Dimension(i).Unit = xNode.Attributes.GetNamedItem("Unit").Value
              If imInfo.Dimension(i).DimID = 3 And imInfo.Dimension(i).NumberOfElements > 1 Then
                bStack = True
                numZ = imInfo.Dimension(i).NumberOfElements
                imInfo.DimensionZ = i
              End If
              If imInfo.Dimension(i).DimID = 4 Then
                imInfo.Dimension(i).NumberOfElements -= 1
                imInfo.DimensionTime = i
              End If
              imInfo.Dimension(i).BytesInc = CLng(xNode.Attributes.GetNamedItem("BytesInc").Value)
            Next
            imInfo.Dimensions = i
            If imInfo.DimensionTime > 0 Then
              ReDim imInfo.TimeStamp(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              ReDim imInfo.RelativeTimeStampSeconds(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              ReDim imInfo.RelativeTimeStampMinutes(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              ReDim imInfo.RelativeTimeStampHours(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              xNode = xDoc.SelectSingleNode("/Data/Image/TimeStampList")
              ' The time-stamp list holds one hex FILETIME per channel per frame, so frame z reads
              ' entry z × Channels. With 2 channels that is entries 0, 2, 4 and so on. Relative
              ' times are measured from frame 0.
              Dim hexTimeStamps() As String = Split(xNode.InnerText, " ")
              For z = 0 To imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
                imInfo.TimeStamp(z) = DateTime.FromFileTime(Convert.ToInt64(hexTimeStamps(z * imInfo.Channels), 16))
                If z > 0 Then
                  imInfo.RelativeTimeStampSeconds(z) = imInfo.TimeStamp(z).Subtract(imInfo.TimeStamp(0)).TotalMilliseconds / 1000
                  imInfo.RelativeTimeStampMinutes(z) = imInfo.RelativeTimeStampSeconds(z) / 60
                  imInfo.RelativeTimeStampHours(z) = imInfo.RelativeTimeStampSeconds(z) / 60 / 60
                End If
              Next z
            End If

            ' The data file is the image name inside the folder two levels above the XML file. No
            ' size or offset is set here.
            imInfo.Memory.File = Directory.GetParent(Directory.GetParent(nodeFile).ToString).ToString & "\" & Path.GetFileName(imInfo.Name)
            bValid = True
          End If
        End If

      ' An XLEF entry is an XML container file. Unlike LAS X exports, it supplies each channel's
      ' resolution, minimum and maximum.
      Case CurTypeTag.XLEF
        Dim nodeFile As String = CStr(e.Node.Tag)
        CurFile = nodeFile
        If Len(nodeFile) > 0 Then
          If File.Exists(nodeFile) Then
            DataStoragePath = GetAndCreateStorageFolder(nodeFile, CurTypeTag.XLEF)
            Call CreateAccessDatabase(DataStoragePath & e.Node.Text & ".mdb")
            imInfoOld.DimensionTime = imInfo.DimensionTime
            imInfoOld.Dimension = CType(imInfo.Dimension.Clone(), imDimensionStructure())
            imInfoOld.Channel = CType(imInfo.Channel.Clone(), imChannelStructure())

            imInfo.Name = e.Node.Text
            imInfo.ParentName = e.Node.Parent.Text
            imInfo.FileName = nodeFile
            imInfo.XMLText = File.ReadAllText(nodeFile)
            Dim xDoc As New Xml.XmlDocument
            Dim xNodes As XmlNodeList
            Dim xNode As XmlNode
            Dim i As Integer

            ' Loads from the node's Tag, which is the same path as nodeFile.
            xDoc.Load(e.Node.Tag)

            i = 0
            xNodes = xDoc.SelectNodes("/LMSDataContainerHeader/Element/Data/Image/ImageDescription/Channels/ChannelDescription")
            For Each xNode In xNodes
              i = i + 1
              imInfo.Channel(i).Resolution = CLng(xNode.Attributes.GetNamedItem("Resolution").Value)
              imInfo.Channel(i).Min = Val(xNode.Attributes.GetNamedItem("Min").Value)
              imInfo.Channel(i).Max = Val(xNode.Attributes.GetNamedItem("Max").Value)
              imInfo.Channel(i).LUTName = xNode.Attributes.GetNamedItem("LUTName").Value
              If imInfo.Channel(i).LUTName = "Glow" Then imInfo.Channel(i).LUTName = "RedHot"
              LUT(i) = imInfo.Channel(i).LUTName
              imInfo.Channel(i).Color = GetChannelColor(imInfo.Channel(i).LUTName)
              imInfo.Channel(i).BytesInc = CLng(xNode.Attributes.GetNamedItem("BytesInc").Value)
            Next
            imInfo.Channels = i

            i = 0
            imInfo.DimensionTime = 0
            xNodes = xDoc.SelectNodes("/LMSDataContainerHeader/Element/Data/Image/ImageDescription/Dimensions/DimensionDescription")
            For Each xNode In xNodes
              i = i + 1
              imInfo.Dimension(i).DimID = CLng(xNode.Attributes.GetNamedItem("DimID").Value)
              imInfo.Dimension(i).NumberOfElements = CLng(xNode.Attributes.GetNamedItem("NumberOfElements").Value)
              imInfo.Dimension(i).Length = Val(xNode.Attributes.GetNamedItem("Length").Value)
              imInfo.Dimension(i).Unit = xNode.Attributes.GetNamedItem("Unit").Value
              If imInfo.Dimension(i).DimID = 3 And imInfo.Dimension(i).NumberOfElements > 1 Then
                bStack = True
                numZ = imInfo.Dimension(i).NumberOfElements
                imInfo.DimensionZ = i
              End If
              If imInfo.Dimension(i).DimID = 4 Then
                imInfo.Dimension(i).NumberOfElements -= 1
                imInfo.DimensionTime = i
              End If
              imInfo.Dimension(i).BytesInc = CLng(xNode.Attributes.GetNamedItem("BytesInc").Value)
            Next
            imInfo.Dimensions = i
            If imInfo.DimensionTime > 0 Then
              ReDim imInfo.TimeStamp(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              ReDim imInfo.RelativeTimeStampSeconds(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              ReDim imInfo.RelativeTimeStampMinutes(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              ReDim imInfo.RelativeTimeStampHours(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
              xNode = xDoc.SelectSingleNode("/LMSDataContainerHeader/Element/Data/Image/TimeStampList")
              Dim s5() As String = Split(xNode.InnerText, " ")
              ' Depending on the format, TimeStampList holds either many space-separated hex
              ' values or at most one field. With many values they are decoded like the LAS X
              ' list, one per channel per frame.
              If s5.Length > 1 Then 'Because settings are old
                For z = 0 To imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
                  imInfo.TimeStamp(z) = DateTime.FromFileTime(Convert.ToInt64(s5(z * imInfo.Channels), 16))
                  If z > 0 Then
                    imInfo.RelativeTimeStampSeconds(z) = imInfo.TimeStamp(z).Subtract(imInfo.TimeStamp(0)).TotalMilliseconds / 1000
                    imInfo.RelativeTimeStampMinutes(z) = imInfo.RelativeTimeStampSeconds(z) / 60
                    imInfo.RelativeTimeStampHours(z) = imInfo.RelativeTimeStampSeconds(z) / 60 / 60
                  End If
                Next z
              Else 'Newer settings but missing stuff from Leica
                ' Without per-frame stamps, frames are spaced evenly using the LostTimeInterval
                ' setting. For example with 30 s, frame 3 is at 90 s.
                For z = 0 To imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
                  imInfo.RelativeTimeStampSeconds(z) = z * My.Settings.LostTimeInterval.TotalSeconds
                  imInfo.RelativeTimeStampMinutes(z) = z * My.Settings.LostTimeInterval.TotalMinutes
                  imInfo.RelativeTimeStampHours(z) = z * My.Settings.LostTimeInterval.TotalHours
                Next z
              End If
            End If

            ' The data size comes from the Memory element. The data file name comes from the Block
            ' element's URL-encoded File attribute, falling back to "..\<name>.lof" when there is
            ' no Block.
            xNode = xDoc.SelectSingleNode("/LMSDataContainerHeader/Element/Memory")
            imInfo.Memory.Size = CLng(xNode.Attributes.GetNamedItem("Size").Value)
            xNode = xDoc.SelectSingleNode("/LMSDataContainerHeader/Element/Memory/Block")
            If IsNothing(xNode) Then
              imInfo.Memory.File = "..\" & imInfo.Name & ".lof"
            Else
              imInfo.Memory.File = WebUtility.UrlDecode(xNode.Attributes.GetNamedItem("File").Value)
            End If

            ' Only the file name is kept and then placed in the folder two levels above the XLEF.
            ' This also turns the "..\" fallback into a plain path. The offset is a fixed 62
            ' bytes.
            imInfo.Memory.File = Directory.GetParent(Directory.GetParent(nodeFile).ToString).ToString & "\" & Path.GetFileName(imInfo.Memory.File)
            imInfo.Memory.Offset = 62
            ' The image is valid only if that data file exists.
            bValid = File.Exists(imInfo.Memory.File)
          End If
        End If

      Case CurTypeTag.LIF
        'Note: tag = string section of xml defining the data, name = name of the LIF Image
        CurFolder = Directory.GetParent(CurFile).ToString
        If Len(CStr(e.Node.Tag)) > 0 Then
          DataStoragePath = GetAndCreateStorageFolder(CurFile, CurTypeTag.LIF)
          Call CreateAccessDatabase(DataStoragePath & e.Node.Text & ".mdb")
          imInfoOld.DimensionTime = imInfo.DimensionTime
          imInfoOld.Dimension = CType(imInfo.Dimension.Clone(), imDimensionStructure())
          imInfoOld.Channel = CType(imInfo.Channel.Clone(), imChannelStructure())

          imInfo.Name = e.Node.Text
          imInfo.ParentName = e.Node.Parent.Text
          imInfo.FileName = CurFile
          Dim xDoc As New Xml.XmlDocument
          Dim xNodes As XmlNodeList
          Dim xNode As XmlNode
          Dim i As Integer
          ' The Tag may hold several sibling elements, so it is wrapped in a single root before
          ' parsing. The same wrapped text is kept as XMLText, which is why the queries start with
          ' /container.
          xDoc.LoadXml("<container>" & e.Node.Tag & "</container>")
          imInfo.XMLText = "<container>" & e.Node.Tag & "</container>"

          i = 0
          xNodes = xDoc.SelectNodes("/container/Data/Image/ImageDescription/Channels/ChannelDescription")
          For Each xNode In xNodes
            i = i + 1
            imInfo.Channel(i).Resolution = CLng(xNode.Attributes.GetNamedItem("Resolution").Value)
            imInfo.Channel(i).Min = Val(xNode.Attributes.GetNamedItem("Min").Value)
            imInfo.Channel(i).Max = Val(xNode.Attributes.GetNamedItem("Max").Value)
            imInfo.Channel(i).LUTName = xNode.Attributes.GetNamedItem("LUTName").Value
            ' A ChannelTag of 1, 2 or 3 forces the Red, Green or Blue table over the file's
            ' LUTName. "Glow" is still mapped to "RedHot" afterwards.
            imInfo.Channel(i).ChannelTag = Val(xNode.Attributes.GetNamedItem("ChannelTag").Value)
            If imInfo.Channel(i).ChannelTag = 1 Then imInfo.Channel(i).LUTName = "Red"
            If imInfo.Channel(i).ChannelTag = 2 Then imInfo.Channel(i).LUTName = "Green"
            If imInfo.Channel(i).ChannelTag = 3 Then imInfo.Channel(i).LUTName = "Blue"
            If imInfo.Channel(i).LUTName = "Glow" Then imInfo.Channel(i).LUTName = "RedHot"
            LUT(i) = imInfo.Channel(i).LUTName
            imInfo.Channel(i).Color = GetChannelColor(imInfo.Channel(i).LUTName)
            imInfo.Channel(i).BytesInc = CLng(xNode.Attributes.GetNamedItem("BytesInc").Value)
          Next
          imInfo.Channels = i

          i = 0
          imInfo.DimensionTime = 0
          xNodes = xDoc.SelectNodes("/container/Data/Image/ImageDescription/Dimensions/DimensionDescription")
          For Each xNode In xNodes
            i = i + 1
            imInfo.Dimension(i).DimID = CLng(xNode.Attributes.GetNamedItem("DimID").Value)
            imInfo.Dimension(i).NumberOfElements = CLng(xNode.Attributes.GetNamedItem("NumberOfElements").Value)
            imInfo.Dimension(i).Length = Val(xNode.Attributes.GetNamedItem("Length").Value)
            imInfo.Dimension(i).Unit = xNode.Attributes.GetNamedItem("Unit").Value
            If imInfo.Dimension(i).DimID = 3 And imInfo.Dimension(i).NumberOfElements > 1 Then
              bStack = True
              numZ = imInfo.Dimension(i).NumberOfElements
              imInfo.DimensionZ = i
            End If
            If imInfo.Dimension(i).DimID = 4 Then
              imInfo.Dimension(i).NumberOfElements -= 1
              imInfo.DimensionTime = i
            End If
            imInfo.Dimension(i).BytesInc = CLng(xNode.Attributes.GetNamedItem("BytesInc").Value)
          Next
          imInfo.Dimensions = i
          If imInfo.DimensionTime > 0 Then
            ReDim imInfo.TimeStamp(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
            ReDim imInfo.RelativeTimeStampSeconds(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
            ReDim imInfo.RelativeTimeStampMinutes(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
            ReDim imInfo.RelativeTimeStampHours(imInfo.Dimension(imInfo.DimensionTime).NumberOfElements)
            xNode = xDoc.SelectSingleNode("/container/Data/Image/TimeStampList")
            ' Without a TimeStampList, the relative time arrays stay at their default of zero.
            If Not IsNothing(xNode) Then
              Dim hexTimeStamps() As String = Split(xNode.InnerText, " ")
              If hexTimeStamps.Length > 1 Then 'Because old LAS X Numbers
                For z = 0 To imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
                  imInfo.TimeStamp(z) = DateTime.FromFileTime(Convert.ToInt64(hexTimeStamps(z * imInfo.Channels), 16))
                  If z > 0 Then
                    imInfo.RelativeTimeStampSeconds(z) = imInfo.TimeStamp(z).Subtract(imInfo.TimeStamp(0)).TotalMilliseconds / 1000
                    imInfo.RelativeTimeStampMinutes(z) = imInfo.RelativeTimeStampSeconds(z) / 60
                    imInfo.RelativeTimeStampHours(z) = imInfo.RelativeTimeStampSeconds(z) / 60 / 60
                  End If
                Next z
              Else 'New
                ' The newer format has TimeStamp elements that split the file time into low and
                ' high integers. MakeLong builds the value passed to FromFileTime. Frames are
                ' numbered by element order.
                xNodes = xDoc.SelectNodes("/container/Data/Image/TimeStampList/TimeStamp")
                Dim iStamp As Integer = 0
                For Each xNode In xNodes
                  imInfo.TimeStamp(iStamp) = DateTime.FromFileTime(MakeLong(CLng(xNode.Attributes.GetNamedItem("LowInteger").Value), CLng(xNode.Attributes.GetNamedItem("HighInteger").Value)))
                  If iStamp > 0 Then
                    imInfo.RelativeTimeStampSeconds(iStamp) = imInfo.TimeStamp(iStamp).Subtract(imInfo.TimeStamp(0)).TotalMilliseconds / 1000
                    imInfo.RelativeTimeStampMinutes(iStamp) = imInfo.RelativeTimeStampSeconds(iStamp) / 60
                    imInfo.RelativeTimeStampHours(iStamp) = imInfo.RelativeTimeStampSeconds(iStamp) / 60 / 60
                  End If
                  iStamp += 1
                Next
              End If
            End If
          End If

          xNode = xDoc.SelectSingleNode("/container/Memory")
          imInfo.Memory.Size = CLng(xNode.Attributes.GetNamedItem("Size").Value)
          imInfo.Memory.File = CurFile
          ' The data sits inside the LIF file itself. GetLIFMemPos finds the byte offset of the
          ' block named by MemoryBlockID, and the image counts as valid only when that offset is
          ' positive.
          imInfo.Memory.Offset = GetLIFMemPos(CurFile, xNode.Attributes.GetNamedItem("MemoryBlockID").Value)
          bValid = (imInfo.Memory.Offset > 0)
        End If

    End Select 'CurType

    ' Folder nodes and failed reads that never set Memory.File leave the controls untouched.
    If CurType <> CurTypeTag.None Then
      If Len(imInfo.Memory.File) > 0 Then
        If bStack Then
          ' Value is set to 0 before Maximum changes, so it stays within the slider's range
          ' whatever the previous image's maximum was. The slider then starts at the middle slice:
          ' 21 slices gives Value 10, and 20 slices gives 9.
          TrackBarZ.Minimum = 0
          TrackBarZ.Value = 0
          TrackBarZ.Maximum = numZ - 1
          TrackBarZ.Value = (numZ - 1) \ 2
          CurZ = TrackBarZ.Value
        Else
          CurZ = 0
        End If

        ' The time slider runs from 0 to frames-1, and its toolbar and label are shown only when
        ' there is a time axis.
        If imInfo.DimensionTime > 0 Then
          CurPos = 0
          CurStep = 0
          TrackBarTime.Minimum = 0
          TrackBarTime.Value = TrackBarTime.Minimum
          TrackBarTime.Maximum = imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
          CurMax = TrackBarTime.Maximum
          TrackBarTime.Visible = True
          ToolStrip2.Visible = True
          LabelInfo.Visible = True
        Else
          CurPos = 0
          CurStep = 0
          TrackBarTime.Minimum = 0
          TrackBarTime.Value = 0
          TrackBarTime.Maximum = 0
          CurMax = 0
          TrackBarTime.Visible = False
          ToolStrip2.Visible = False
          LabelInfo.Visible = False
        End If

        ' Each range bar restores its saved channel setting and falls back to the channel's own
        ' minimum and maximum. All six bars are set even when the image has fewer channels, using
        ' whatever values those channel slots already hold.
        RangeBar1.RangeMinimum = CInt(GetSettingNumber("Ch1min", imInfo.Channel(1).Min))
        RangeBar1.TotalMaximum = CInt(imInfo.Channel(1).Max)
        RangeBar1.RangeMaximum = CInt(GetSettingNumber("Ch1max", imInfo.Channel(1).Max))
        RangeBar2.RangeMinimum = CInt(GetSettingNumber("Ch2min", imInfo.Channel(2).Min))
        RangeBar2.TotalMaximum = CInt(imInfo.Channel(2).Max)
        RangeBar2.RangeMaximum = CInt(GetSettingNumber("Ch2max", imInfo.Channel(2).Max))
        RangeBar3.RangeMinimum = CInt(GetSettingNumber("Ch3min", imInfo.Channel(3).Min))
        RangeBar3.TotalMaximum = CInt(imInfo.Channel(3).Max)
        RangeBar3.RangeMaximum = CInt(GetSettingNumber("Ch3max", imInfo.Channel(3).Max))
        RangeBar4.RangeMinimum = CInt(GetSettingNumber("Ch4min", imInfo.Channel(4).Min))
        RangeBar4.TotalMaximum = CInt(imInfo.Channel(4).Max)
        RangeBar4.RangeMaximum = CInt(GetSettingNumber("Ch4max", imInfo.Channel(4).Max))
        RangeBar5.RangeMinimum = CInt(GetSettingNumber("Ch5min", imInfo.Channel(5).Min))
        RangeBar5.TotalMaximum = CInt(imInfo.Channel(5).Max)
        RangeBar5.RangeMaximum = CInt(GetSettingNumber("Ch5max", imInfo.Channel(5).Max))
        RangeBar6.RangeMinimum = CInt(GetSettingNumber("Ch6min", imInfo.Channel(6).Min))
        RangeBar6.TotalMaximum = CInt(imInfo.Channel(6).Max)
        RangeBar6.RangeMaximum = CInt(GetSettingNumber("Ch6max", imInfo.Channel(6).Max))

        ' Clears the global per-channel minimum and maximum so they can be worked out again for
        ' the new image.
        For iChan = 1 To MaxChannels
          imChanGlobalMin(iChan) = 0
          imChanGlobalMax(iChan) = 0
        Next iChan

        ' When there is no time axis, DimensionTime is 0 and Dimension(0) is tested. Movie export
        ' allows a start of 0 to N-3 and an end of 2 to N-1, defaulting to the last frame: with
        ' N=10 the start goes up to 7 and the end defaults to 9.
        If imInfo.Dimension(imInfo.DimensionTime).NumberOfElements > 1 Then
          TabControl1.TabPages(2).Enabled = True
          NumericUpDownExportMovie1.Minimum = 0
          NumericUpDownExportMovie2.Minimum = 2
          NumericUpDownExportMovie1.Maximum = imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 3
          NumericUpDownExportMovie2.Maximum = imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
          NumericUpDownExportMovie2.Value = imInfo.Dimension(imInfo.DimensionTime).NumberOfElements - 1
        Else
          TabControl1.TabPages(2).Enabled = False
        End If

        imXS.Unload()
        Call ShowChannels()

        ' Valid is set only after the controls are prepared, and before SetMemory and the channel
        ' display run for the new image.
        imInfo.Valid = bValid
        Call SetMemory()
        Call ShowImChannels()
        ' Waits again for the background job to finish before redrawing, so the redraw does not
        ' overlap work it may have started.
        Do While BGWorker1.IsBusy
          Application.DoEvents()
        Loop

        Call Redraw(False, True)
        TabControl1.TabPages(1).Enabled = True
      End If
    End If
  End Sub
End Class
