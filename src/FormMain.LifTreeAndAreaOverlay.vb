' Builds tree views of image container files and tints marked areas of the shown picture.
' TreeAddXLEF reads an XML container and up to two levels of referenced metadata files. Each image
' leaf gets its metadata path as Tag. TreeAddLIF reads a binary file whose XML header gives the
' tree and whose following blocks are indexed into mBlockLIF, mBlockID and mBlockOffset.
' GetLIFFilePos and GetLIFMemPos search those tables, so TreeAddLIF must have run for a file
' before its block offsets can be found. opOverlayArea16 and opOverlayArea8 copy the picture and
' blend the brush colour into each pixel set in imAreaMask.
Imports System.IO
Imports System.Net
Imports System.Xml
Imports System.Collections.Concurrent

Partial Public Class FormMain
    Inherits Form

    ''' <summary>
    ''' Fills tvNode with up to three levels of entries named in the XML file sFile and in the
    ''' metadata files it references. Each kept Reference adds one node. At levels 1 and 2, a .xlcf
    ''' reference becomes a folder whose own metadata file is loaded for the next level, and any
    ''' other reference becomes a leaf whose Tag is the path of its metadata file. At level 3 every
    ''' kept entry is a leaf. The counters i, j and k index the node just added at each level, so
    ''' tvNode is expected to start with no children.
    ''' </summary>
    Private Sub TreeAddXLEF(ByVal sFile As String, ByVal tvNode As TreeNode)

        tvNode.SelectedImageKey = "folder"
        tvNode.ImageKey = "folder"
        tvNode.Tag = sFile

        Dim xmlDocument1 As XmlDocument
        xmlDocument1 = New XmlDocument()
        xmlDocument1.Load(sFile)

        ' Only Reference children of the top Element are read, and each one must carry a File
        ' attribute for the lookup below.
        Dim xmlElement As XmlNodeList = xmlDocument1.SelectNodes("/LMSDataContainerHeader/Element/Children/Reference")
        Dim i, j As Integer
        i = 0
        For Each Child As XmlNode In xmlElement
            ' The File attribute is URL-decoded before use, so "Series%201.xlif" gives the file
            ' name "Series 1.xlif" and the node text "Series 1".
            Dim xmlName As String = WebUtility.UrlDecode((Child.Attributes.GetNamedItem("File").Value))
            Dim xmlNName As String = Path.GetFileNameWithoutExtension(xmlName)
            ' Names are lowercased before they are matched, as in TreeAddLIF.
            If LCase(xmlNName) <> "iomanagerconfiguation" And InStr(LCase(xmlNName), "environmentalgraph") = 0 Then
                ' A node is added only for a kept entry, so i stays equal to the index of the node
                ' just added, and excluded references leave no gaps.
                tvNode.Nodes.Add(New TreeNode(xmlNName))
                If Path.GetExtension(xmlName) = ".xlcf" Then
                    tvNode.Nodes(i).ImageKey = "images"
                    tvNode.Nodes(i).SelectedImageKey = "images"

                    Dim xmlDocument2 As XmlDocument
                    xmlDocument2 = New XmlDocument()
                    ' A level-1 folder's metadata lies in the metadata folder beside sFile. With
                    ' sFile C:\data\exp.xlef and reference "Run.xlcf", this loads
                    ' C:\data\metadata\Run.xlcf.
                    xmlDocument2.Load(Path.GetDirectoryName(sFile) & "\metadata\" & Path.GetFileName(xmlName))

                    Dim xmlElement2 As XmlNodeList = xmlDocument2.SelectNodes("/LMSDataContainerHeader/Element/Children/Reference")
                    j = 0
                    For Each Child2 As XmlNode In xmlElement2
                        Dim xmlName2 As String = WebUtility.UrlDecode((Child2.Attributes.GetNamedItem("File").Value))
                        Dim xmlNName2 As String = Path.GetFileNameWithoutExtension(xmlName2)
                        If LCase(xmlNName2) <> "iomanagerconfiguation" And InStr(LCase(xmlNName2), "environmentalgraph") = 0 Then
                            tvNode.Nodes(i).Nodes.Add(New TreeNode(xmlNName2))
                            If Path.GetExtension(xmlName2) = ".xlcf" Then
                                tvNode.Nodes(i).Nodes(j).ImageKey = "images"
                                tvNode.Nodes(i).Nodes(j).SelectedImageKey = "images"

                                Dim xmlDocument3 As XmlDocument
                                xmlDocument3 = New XmlDocument()
                                ' A level-2 folder is looked up under a directory named after its
                                ' level-1 node text. Continuing the example above, reference
                                ' "Tile.xlcf" loads C:\data\Run\metadata\Tile.xlcf.
                                xmlDocument3.Load(Path.GetDirectoryName(sFile) & "\" & tvNode.Nodes(i).Text & "\metadata\" & Path.GetFileName(xmlName2))

                                Dim xmlElement3 As XmlNodeList = xmlDocument3.SelectNodes("/LMSDataContainerHeader/Element/Children/Reference")
                                Dim k As Integer = 0
                                For Each Child3 As XmlNode In xmlElement3
                                    Dim xmlName3 As String = WebUtility.UrlDecode((Child3.Attributes.GetNamedItem("File").Value))
                                    Dim xmlNName3 As String = Path.GetFileNameWithoutExtension(xmlName3)
                                    If LCase(xmlNName3) <> "iomanagerconfiguation" And InStr(LCase(xmlNName3), "environmentalgraph") = 0 Then
                                        tvNode.Nodes(i).Nodes(j).Nodes.Add(New TreeNode(xmlNName3))
                                        ' Third-level leaves carry both folder names in their
                                        ' path. Reference "Pos.xlif" in the example gives
                                        ' C:\data\Run\Tile\metadata\Pos.xlif.
                                        tvNode.Nodes(i).Nodes(j).Nodes(k).Tag = Path.GetDirectoryName(sFile) & "\" & tvNode.Nodes(i).Text & "\" & tvNode.Nodes(i).Nodes(j).Text & "\metadata\" & Path.GetFileName(xmlName3)
                                        tvNode.Nodes(i).Nodes(j).Nodes(k).ImageKey = "image"
                                        tvNode.Nodes(i).Nodes(j).Nodes(k).SelectedImageKey = "film"
                                        tvNode.Nodes(i).Nodes(j).Nodes(k).Name = CStr(CurTypeTag.XLEF)
                                        k = k + 1
                                    End If
                                Next
                                ' j advances once per level-2 folder here and once per level-2
                                ' leaf below, so it always equals the next child index of the
                                ' level-1 node.
                                j = j + 1
                            Else
                                tvNode.Nodes(i).Nodes(j).Tag = Path.GetDirectoryName(sFile) & "\" & tvNode.Nodes(i).Text & "\metadata\" & Path.GetFileName(xmlName2)
                                tvNode.Nodes(i).Nodes(j).ImageKey = "image"
                                tvNode.Nodes(i).Nodes(j).SelectedImageKey = "film"
                                tvNode.Nodes(i).Nodes(j).Name = CStr(CurTypeTag.XLEF)
                                j = j + 1
                            End If
                        End If
                    Next
                Else
                    ' A top-level leaf points into the metadata folder beside sFile, as in
                    ' C:\data\metadata\Pos.xlif.
                    tvNode.Nodes(i).Tag = Path.GetDirectoryName(sFile) & "\metadata\" & Path.GetFileName(xmlName)
                    tvNode.Nodes(i).ImageKey = "image"
                    tvNode.Nodes(i).SelectedImageKey = "image"
                    tvNode.Nodes(i).Name = CStr(CurTypeTag.XLEF)
                End If
                i = i + 1
            End If
        Next
        ' The first child is also expanded, so at least one entry must have been kept or Nodes(0)
        ' is out of range.
        tvNode.Expand()
        tvNode.Nodes(0).Expand()
        ' CurType is set only after the whole tree is built. An exception while loading any
        ' metadata file leaves it unchanged.
        CurType = CurTypeTag.XLEF
    End Sub
    ''' <summary>
    ''' Reads the binary file sFile in two parts: a header block holding an XML description, then
    ''' one data block per counted element. The XML becomes up to four levels of nodes under tvNode.
    ''' Each data block's ID and data offset go into row LIFilesCount of mBlockID and mBlockOffset.
    ''' Each failed check shows a message and stops reading.
    ''' </summary>
    Private Sub TreeAddLIF(ByVal sFile As String, ByVal tvNode As TreeNode)

        tvNode.SelectedImageKey = "folder"
        tvNode.ImageKey = "folder"
        tvNode.Tag = sFile

        ' Encoding.Unicode makes ReadChars consume UTF-16 code units, which is how the XML header
        ' and the block IDs are stored.
        ' Using closes the file however the reading ends: an early Exit Sub or an exception.
        Using Bin As New BinaryReader(File.Open(sFile, FileMode.Open, FileAccess.Read), System.Text.Encoding.Unicode)

            ' Every block, this header included, starts with the Int32 112, then an Int32 that is
            ' read past without use, then the byte 42.
            Dim TestByte As Integer = Bin.ReadInt32
            If TestByte <> 112 Then
                MsgBox("Error in LIF File")
                Exit Sub
            End If

            Dim TestSize As Integer = Bin.ReadInt32

            TestByte = Bin.ReadByte
            If TestByte <> 42 Then
                MsgBox("Error in LIF File")
                Exit Sub
            End If

            Dim StringLength As Integer = Bin.ReadInt32
            ' The length counts UTF-16 characters of two bytes each. With 1000 bytes left after
            ' the length, at most 500 characters are accepted. A negative or larger value ends the
            ' load before ReadChars is asked for more than the stream holds.
            If StringLength < 0 OrElse StringLength > (Bin.BaseStream.Length - Bin.BaseStream.Position) \ 2 Then
                MsgBox("Error in LIF File")
                Exit Sub
            End If

            Dim XMLData As String = New String(Bin.ReadChars(StringLength))

            Dim xmlDocument As XmlDocument
            xmlDocument = New XmlDocument()
            xmlDocument.LoadXml(XMLData)

            ' Version 1 blocks store their data length as Int32, and any other version as Int64;
            ' the block loop depends on this.
            Dim LifVersion As Integer = CInt(xmlDocument.SelectSingleNode("/LMSDataContainerHeader").Attributes.GetNamedItem("Version").Value)
            'draw Tree on Form
            Dim xmlElement As XmlNodeList = xmlDocument.SelectNodes("/LMSDataContainerHeader/Element/Children/Element")
            ' IDCount starts at 1 and gains one for each element kept at any level, folder or
            ' leaf. The block loop reads exactly that many blocks. A top-level entry dropped by
            ' the name filter adds nothing for itself or for anything under it, and a dropped leaf
            ' at a lower level adds nothing either.
            Dim IDCount As Integer = 1
            Dim i As Integer = 0

            For Each Child As XmlNode In xmlElement

                Dim xmlName As String = (Child.Attributes.GetNamedItem("Name").Value)
                ' The name filter runs before the element's children are looked at, so an excluded
                ' top-level element hides its whole subtree.
                If LCase(xmlName) <> "iomanagerconfiguation" And InStr(LCase(xmlName), "environmentalgraph") = 0 Then

                    tvNode.Nodes.Add(New TreeNode(xmlName))

                    Dim xmlElement2 As XmlNodeList = Child.SelectNodes("Children/Element")
                    ' A nonzero child count makes the entry a folder. Elements without children
                    ' become leaves in the Else branch.
                    If xmlElement2.Count Then
                        IDCount += 1

                        tvNode.Nodes(i).ImageKey = "images"
                        tvNode.Nodes(i).SelectedImageKey = "images"

                        Dim j As Integer = 0
                        For Each Child2 As XmlNode In xmlElement2
                            Dim xmlName2 As String = (Child2.Attributes.GetNamedItem("Name").Value)
                            tvNode.Nodes(i).Nodes.Add(New TreeNode(xmlName2))

                            Dim xmlElement3 As XmlNodeList = Child2.SelectNodes("Children/Element")
                            ' At levels 2 and 3 the name filter applies only to leaves, so a
                            ' folder is kept whatever its name.
                            If xmlElement3.Count Then
                                IDCount += 1

                                tvNode.Nodes(i).Nodes(j).ImageKey = "images"
                                tvNode.Nodes(i).Nodes(j).SelectedImageKey = "images"

                                Dim k As Integer = 0
                                For Each Child3 As XmlNode In xmlElement3
                                    Dim xmlName3 As String = (Child3.Attributes.GetNamedItem("Name").Value)
                                    tvNode.Nodes(i).Nodes(j).Nodes.Add(New TreeNode(xmlName3))

                                    Dim xmlElement4 As XmlNodeList = Child3.SelectNodes("Children/Element")
                                    If xmlElement4.Count Then
                                        IDCount += 1

                                        tvNode.Nodes(i).Nodes(j).Nodes(k).ImageKey = "images"
                                        tvNode.Nodes(i).Nodes(j).Nodes(k).SelectedImageKey = "images"


                                        Dim l As Integer = 0
                                        For Each Child4 As XmlNode In xmlElement4
                                            Dim xmlName4 As String = (Child4.Attributes.GetNamedItem("Name").Value)
                                            ' Level-4 entries are filtered before a node is added,
                                            ' so no removal step is needed and l always equals the
                                            ' next node index.
                                            If LCase(xmlName4) <> "iomanagerconfiguation" And InStr(LCase(xmlName4), "environmentalgraph") = 0 Then
                                                tvNode.Nodes(i).Nodes(j).Nodes(k).Nodes.Add(New TreeNode(xmlName4))
                                                ' A leaf keeps the element's inner XML as Tag. Its
                                                ' Name is the type tag joined by "|" to sFile, the
                                                ' same string stored in mBlockLIF, so the leaf can
                                                ' lead back to its file's row.
                                                tvNode.Nodes(i).Nodes(j).Nodes(k).Nodes(l).Tag = Child4.InnerXml
                                                tvNode.Nodes(i).Nodes(j).Nodes(k).Nodes(l).ImageKey = "image"
                                                tvNode.Nodes(i).Nodes(j).Nodes(k).Nodes(l).SelectedImageKey = "film"
                                                tvNode.Nodes(i).Nodes(j).Nodes(k).Nodes(l).Name = CurTypeTag.LIF & "|" & sFile
                                                IDCount += 1
                                                l = l + 1
                                            End If
                                        Next
                                        k = k + 1
                                    Else
                                        If LCase(xmlName3) <> "iomanagerconfiguation" And InStr(LCase(xmlName3), "environmentalgraph") = 0 Then
                                            tvNode.Nodes(i).Nodes(j).Nodes(k).Tag = Child3.InnerXml
                                            tvNode.Nodes(i).Nodes(j).Nodes(k).ImageKey = "image"
                                            tvNode.Nodes(i).Nodes(j).Nodes(k).SelectedImageKey = "film"
                                            tvNode.Nodes(i).Nodes(j).Nodes(k).Name = CurTypeTag.LIF & "|" & sFile
                                            IDCount += 1
                                            k = k + 1
                                        Else
                                            ' The excluded entry's node is taken out again, so the next
                                            ' entry gets index k.
                                            tvNode.Nodes(i).Nodes(j).Nodes.RemoveAt(k)
                                        End If
                                    End If
                                Next
                                j = j + 1
                            Else
                                If LCase(xmlName2) <> "iomanagerconfiguation" And InStr(LCase(xmlName2), "environmentalgraph") = 0 Then
                                    tvNode.Nodes(i).Nodes(j).Tag = Child2.InnerXml

                                    tvNode.Nodes(i).Nodes(j).ImageKey = "image"
                                    tvNode.Nodes(i).Nodes(j).SelectedImageKey = "film"
                                    tvNode.Nodes(i).Nodes(j).Name = CurTypeTag.LIF & "|" & sFile
                                    IDCount += 1
                                    j = j + 1
                                Else
                                    ' The excluded entry's node is taken out again, so the next entry
                                    ' gets index j.
                                    tvNode.Nodes(i).Nodes.RemoveAt(j)
                                End If
                            End If

                        Next
                    Else
                        ' A top-level element without children is a leaf tagged the same way as
                        ' the deeper ones. Below, i moves on for folders and leaves alike.
                        tvNode.Nodes(i).Tag = Child.InnerXml

                        tvNode.Nodes(i).ImageKey = "image"
                        tvNode.Nodes(i).SelectedImageKey = "film"
                        tvNode.Nodes(i).Name = CurTypeTag.LIF & "|" & sFile
                        IDCount += 1
                    End If
                    i = i + 1
                End If
            Next

            'write  ID + file position
            If LIFilesCount < 0 OrElse LIFilesCount > mBlockLIF.GetUpperBound(0) OrElse
               LIFilesCount > mBlockID.GetUpperBound(0) OrElse LIFilesCount > mBlockOffset.GetUpperBound(0) OrElse
               IDCount > mBlockID.GetUpperBound(1) OrElse IDCount > mBlockOffset.GetUpperBound(1) Then
                ' Reached when LIFilesCount lies outside the first dimension of any of the three
                ' tables, or IDCount lies outside the second dimension of mBlockID or
                ' mBlockOffset. No block is recorded then, although the tree is already built.
                MsgBox("Error in LIF File")
                Exit Sub
            End If
            ' This method reads LIFilesCount but never changes it, so loading another file while
            ' it holds the same value overwrites this row.
            mBlockLIF(LIFilesCount) = sFile

            Dim ItemLength As Long
            Dim ItemID As String
            ' Blocks are stored in columns 1 to IDCount; column 0 is not written here. i is reused
            ' from the finished tree loop.
            For i = 1 To IDCount

                TestByte = Bin.ReadInt32
                If TestByte <> 112 Then
                    MsgBox("Error in LIF File")
                    Exit Sub
                End If

                TestSize = Bin.ReadInt32

                TestByte = Bin.ReadByte
                If TestByte <> 42 Then
                    MsgBox("Error in LIF File")
                    Exit Sub
                End If
                ' The fixed fields take 18 bytes with an Int32 length or 22 bytes with an Int64
                ' length. With a 10-character ID, the data therefore starts 38 bytes after the
                ' block start for version 1 and 42 bytes otherwise.
                If LifVersion = 1 Then
                    ItemLength = Bin.ReadInt32
                Else
                    ItemLength = Bin.ReadInt64
                End If

                TestByte = Bin.ReadByte
                If TestByte <> 42 Then
                    MsgBox("Error in LIF File")
                    Exit Sub
                End If

                StringLength = Bin.ReadInt32
                ' This is the same bounds check as for the header text, applied to the block ID.
                If StringLength < 0 OrElse StringLength > (Bin.BaseStream.Length - Bin.BaseStream.Position) \ 2 Then
                    MsgBox("Error in LIF File")
                    Exit Sub
                End If
                ItemID = New String(Bin.ReadChars(StringLength))

                ' ID and offset share column i, so the index found for an ID is also the index of
                ' its offset.
                mBlockID(LIFilesCount, i) = ItemID
                ' GetLIFMemPos returns this offset for the matching ID.
                mBlockOffset(LIFilesCount, i) = Bin.BaseStream.Position

                ' A negative length would move the position backwards, so it ends the load. The ID
                ' and offset just stored remain in the tables.
                If ItemLength < 0 Then
                    MsgBox("Error in LIF File")
                    Exit Sub
                End If
                ' Skipping ItemLength bytes places the stream where the next pass reads its header
                ' fields.
                Bin.BaseStream.Position += ItemLength
            Next
        End Using
        ' The tree is expanded only when reading completes; any Exit Sub inside the Using skips
        ' this step.
        tvNode.Expand()
        tvNode.Nodes(0).Expand()

    End Sub
    ''' <summary>
    ''' Returns the stream offset where the data of the block with ID sID starts in sFile. When the
    ''' file or the ID is not in the tables, it shows a message and returns -1. The result is
    ''' untyped, as is the row number returned by GetLIFFilePos.
    ''' </summary>
    Private Function GetLIFMemPos(ByVal sFile As String, ByVal sID As String)
        Dim LIFFilePOS As Object = GetLIFFilePos(sFile)
        ' A file missing from the table has been reported by GetLIFFilePos already.
        If LIFFilePOS = -1 Then Return -1
        ' Only columns 0 to 1999 of the file's row are searched. IDArr has 2001 slots, and the
        ' last one stays Nothing.
        Dim IDArr(2000) As String
        For j = 0 To 1999
            IDArr(j) = mBlockID(LIFFilePOS, j)
        Next
        ' FindIndex gives the first matching column, so if an ID appears twice, the earlier
        ' block's offset is returned.
        Dim idx As Integer = Array.FindIndex(IDArr, Function(s) s = sID)

        If idx = -1 Then
            MsgBox("Error Reading LIF File")
            GetLIFMemPos = -1
            Exit Function
        End If

        GetLIFMemPos = mBlockOffset(LIFFilePOS, idx)
    End Function
    ''' <summary>
    ''' Finds the row of mBlockLIF that holds sFile, as written by TreeAddLIF. If a file was stored
    ''' in more than one row, the first matching row wins. When the name is absent, it shows a
    ''' message and returns -1.
    ''' </summary>
    Private Function GetLIFFilePos(ByVal sFile As String)

        Dim idx As Integer = Array.FindIndex(mBlockLIF, Function(s) s = sFile)

        If idx = -1 Then
            MsgBox("Error Reading LIF File")
            GetLIFFilePos = -1
            Exit Function
        End If

        GetLIFFilePos = idx
    End Function
    ''' <summary>
    ''' Starts from the shown picture (imAreaOrg16, blue, green, red per pixel) and mixes the brush
    ''' colour into each pixel where imAreaMask is set, weighted by the brush transparency.
    ''' </summary>
    Private Sub opOverlayArea16()
        ' A transparency of 30 gives cAlpha 0.7, and a transparency of 0 gives 1. The same value
        ' goes to every blend call.
        Dim cAlpha As Double = (100 - My.Settings.AreaBrushTransparency) / 100.0
        ' THIS PARTITIONER CREATES A SEQUENCE OF PAIRS THAT DENOTE THE RANGE INCLUSIVE OF THE
        ' LOWER BOUND BUT EXCLUSIVE OF THE HIGHER BOUND "Item2"
        Dim rangePartitioner = Partitioner.Create(0, imAreaMask.Length)
        ' Pixels with a zero mask keep the picture's values. An empty mask gives no work.
        imAreaOverlay16 = CType(imAreaOrg16.Clone(), UShort())

        ' A maxScale of 65536 adds the brush component times 256 (a full 16-bit range), as 256 does
        ' for the 8-bit overlay.
        Select Case My.Settings.AreaBrushColor
            ' AreaBrushColor 1 blends only the brush's green component and 2 only its blue
            ' component; any other value uses red.
            Case 1
                ' The partitioner's ranges do not overlap, and each pass writes only the three
                ' slots of its own pixels, so the threads need no locking.
                Parallel.ForEach(rangePartitioner,
                                Sub(range, loopState)
                                    Dim r, g, b As Integer
                                    For j = range.Item1 To range.Item2 - 1
                                        ' imAreaOrg16 and imAreaOverlay16 must hold three values
                                        ' for each mask entry, or index 3 * j + 2 runs past their
                                        ' end.
                                        If imAreaMask(j) <> 0 Then
                                            ' The picture's values go to the blend in red, green,
                                            ' blue order, the reverse of how they are stored. The
                                            ' results are written back to their stored places.
                                            BlendAGreen(imAreaOrg16(3 * j + 2), imAreaOrg16(3 * j + 1), imAreaOrg16(3 * j), cBrushColor.G, cAlpha, r, g, b, 65536)
                                            imAreaOverlay16(3 * j) = b
                                            imAreaOverlay16(3 * j + 1) = g
                                            imAreaOverlay16(3 * j + 2) = r
                                        End If
                                    Next j
                                End Sub)
            Case 2
                Parallel.ForEach(rangePartitioner,
                                Sub(range, loopState)
                                    Dim r, g, b As Integer
                                    For j = range.Item1 To range.Item2 - 1
                                        If imAreaMask(j) <> 0 Then
                                            BlendABlue(imAreaOrg16(3 * j + 2), imAreaOrg16(3 * j + 1), imAreaOrg16(3 * j), cBrushColor.B, cAlpha, r, g, b, 65536)
                                            imAreaOverlay16(3 * j) = b
                                            imAreaOverlay16(3 * j + 1) = g
                                            imAreaOverlay16(3 * j + 2) = r
                                        End If
                                    Next j
                                End Sub)
            Case Else
                Parallel.ForEach(rangePartitioner,
                                Sub(range, loopState)
                                    Dim r, g, b As Integer
                                    For j = range.Item1 To range.Item2 - 1
                                        If imAreaMask(j) <> 0 Then
                                            ' A grey 40000 under red (255) at alpha 0.5 gives red
                                            ' 40000 * 0.5 + 32640 = 52640 and green and blue 20000.
                                            BlendARed(imAreaOrg16(3 * j + 2), imAreaOrg16(3 * j + 1), imAreaOrg16(3 * j), cBrushColor.R, cAlpha, r, g, b, 65536)
                                            imAreaOverlay16(3 * j) = b
                                            imAreaOverlay16(3 * j + 1) = g
                                            imAreaOverlay16(3 * j + 2) = r
                                        End If
                                    Next j
                                End Sub)
        End Select
    End Sub
    ''' <summary>
    ''' Reads imAreaMask and cBrushColor from the form and, like the 16-bit version, replaces
    ''' imAreaOverlay with a new array on every call.
    ''' </summary>
    Private Sub opOverlayArea8()
        Dim cAlpha As Double = (100 - My.Settings.AreaBrushTransparency) / 100.0
        ' THIS PARTITIONER CREATES A SEQUENCE OF PAIRS THAT DENOTE THE RANGE INCLUSIVE OF THE
        ' LOWER BOUND BUT EXCLUSIVE OF THE HIGHER BOUND "Item2"
        Dim rangePartitioner = Partitioner.Create(0, imAreaMask.Length)
        ' Same as the 16-bit overlay on imAreaOrg, with a maxScale of 256 that keeps the 0 to 255
        ' range.
        imAreaOverlay = CType(imAreaOrg.Clone(), Byte())

        ' Each case passes only its own component of cBrushColor, so the other two components have
        ' no effect on the overlay.
        Select Case My.Settings.AreaBrushColor
            Case 1
                Parallel.ForEach(rangePartitioner,
                                Sub(range, loopState)
                                    Dim r, g, b As Integer
                                    For j = range.Item1 To range.Item2 - 1
                                        If imAreaMask(j) <> 0 Then
                                            BlendAGreen(imAreaOrg(3 * j + 2), imAreaOrg(3 * j + 1), imAreaOrg(3 * j), cBrushColor.G, cAlpha, r, g, b, 256)
                                            imAreaOverlay(3 * j) = b
                                            imAreaOverlay(3 * j + 1) = g
                                            imAreaOverlay(3 * j + 2) = r
                                        End If
                                    Next j
                                End Sub)
            Case 2
                Parallel.ForEach(rangePartitioner,
                                Sub(range, loopState)
                                    Dim r, g, b As Integer
                                    For j = range.Item1 To range.Item2 - 1
                                        If imAreaMask(j) <> 0 Then
                                            BlendABlue(imAreaOrg(3 * j + 2), imAreaOrg(3 * j + 1), imAreaOrg(3 * j), cBrushColor.B, cAlpha, r, g, b, 256)
                                            imAreaOverlay(3 * j) = b
                                            imAreaOverlay(3 * j + 1) = g
                                            imAreaOverlay(3 * j + 2) = r
                                        End If
                                    Next j
                                End Sub)
            Case Else
                Parallel.ForEach(rangePartitioner,
                                Sub(range, loopState)
                                    Dim r, g, b As Integer
                                    For j = range.Item1 To range.Item2 - 1
                                        If imAreaMask(j) <> 0 Then
                                            ' A grey 102 under red (255) at alpha 0.5 gives red
                                            ' 51 + 127.5 = 178.5, stored as 178, and green and
                                            ' blue 51.
                                            BlendARed(imAreaOrg(3 * j + 2), imAreaOrg(3 * j + 1), imAreaOrg(3 * j), cBrushColor.R, cAlpha, r, g, b, 256)
                                            ' As in the 16-bit overlay, blue is stored first and
                                            ' red last for each pixel.
                                            imAreaOverlay(3 * j) = b
                                            imAreaOverlay(3 * j + 1) = g
                                            imAreaOverlay(3 * j + 2) = r
                                        End If
                                    Next j
                                End Sub)
        End Select
    End Sub
End Class
