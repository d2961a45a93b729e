' Shared state and helpers for an image viewer: structures describing an open image, module-level
' channel buffers and lookup tables, crop and zoom state, and the type of the current file. The UI
' helpers find an open form by name and use Invoke so the update runs on that form's thread.
' GetAndCreateStorageFolder reads the CurFolder and CurFile globals as well as CurType, so those
' must be set before it is called. It returns a data folder beside the source file when that
' folder is writable and the setting allows it, and otherwise a folder under Storage_Data.
Imports System.IO
Imports ZzzzRangeBar
Module ModuleMain
    ''' <summary>
    ''' Hue, saturation and brightness are plain integers, and no range is enforced here.
    ''' </summary>
    Public Structure HSBColor
        Dim Hue As Integer
        Dim Saturation As Integer
        Dim Brightness As Integer
    End Structure

    ''' <summary>
    ''' Each component is a Byte, so values are limited to 0 to 255.
    ''' </summary>
    Public Structure RGBColor
        Dim Red As Byte
        Dim Green As Byte
        Dim Blue As Byte
    End Structure

    'hold information about the current image selection cropping
    Public Structure CropStructure
        Dim Enabled As Boolean
        Dim isSet As Boolean
        Dim Size As Rectangle
    End Structure
    ''' <summary>
    ''' VB array bounds are inclusive, so LUT(MaxChannels) has seven elements, indexed 0 to 6.
    ''' </summary>
    Public Const MaxChannels = 6

    ''' <summary>
    ''' Describes one axis of the image: its element count, its physical length in Unit, and its
    ''' BytesInc value.
    ''' </summary>
    Public Structure imDimensionStructure
        Dim DimID As Long
        Dim NumberOfElements As Long
        Dim Length As Double
        Dim Unit As String
        Dim BytesInc As Long
    End Structure
    Public Structure imChannelStructure
        Dim Resolution As Long 'bytes per sample
        Dim Min As Long
        Dim Max As Long
        Dim LUTName As String
        Dim Color As Color
        Dim ChannelTag As Long
        Dim BytesInc As Long
    End Structure
    Public Structure imMemoryStructure
        Dim Offset As Long
        Dim Size As Long
        Dim File As String
    End Structure
    ''' <summary>
    ''' The array fields stay Nothing until they are ReDim'd, and Channels and Dimensions are kept
    ''' separately from the array lengths.
    ''' </summary>
    Public Structure ImInfoStructure
        Dim Name As String
        Dim ParentName As String
        Dim FileName As String
        Dim FileNameIDS As String
        Dim XMLText As String
        Dim Valid As Boolean
        Dim Channels As Long
        'BGR - BLUE, GREEN, RED
        Dim Channel() As imChannelStructure
        Dim Dimensions As Long
        Dim Dimension() As imDimensionStructure
        Dim DimensionTime As Long
        Dim DimensionZ As Long
        Dim TimeStamp() As DateTime
        Dim RelativeTimeStampSeconds() As Double
        Dim RelativeTimeStampMinutes() As Double
        Dim RelativeTimeStampHours() As Double
        Dim Memory As imMemoryStructure
    End Structure

    Public Enum PolyImageProMouseButton
        LeftMouseButton = 1
        RightMouseButton = 2
    End Enum


    ''' <summary>
    ''' These are structures, so assigning one to another copies the scalar and string fields. The
    ''' arrays inside, such as Channel() and TimeStamp(), stay shared by reference.
    ''' </summary>
    Public imInfo As ImInfoStructure
    Public imInfoInit As ImInfoStructure
    Public imInfoOld As ImInfoStructure
    Public CurFolder As String
    Public CurFile As String
    Public DataStoragePath As String
    ''' <summary>
    ''' Three rows of 256 entries make 768 bytes, the same count as imLUTtemp(767).
    ''' </summary>
    Public imLUT(2, 255) As Byte
    Public imLUTtemp(767) As Byte
    ''' <summary>
    ''' A bound of 7 gives eight slots, indexed 0 to 7, which is more than MaxChannels.
    ''' </summary>
    Public imChanMax(7) As UInt16
    Public imChanMin(7) As UInt16
    Public imChanGlobalMax(7) As UShort
    Public imChanGlobalMin(7) As UShort
    Public LUT(MaxChannels) As String

    ' different channels, BGR color coded BGR1 - set of 3 channels (RGB)
    ' imChannelX - 1-byte
    ' im16ChannelX - 2-byte
    ' imBGRX - set of 3-bytes
    ' im16BGRX - set of 3-bytes as 3 2-bytes

    Public imChannel1() As Byte
    Public imChannel2() As Byte
    Public imChannel3() As Byte
    Public imChannel4() As Byte
    Public imChannel5() As Byte
    Public imChannel6() As Byte
    ''' <summary>
    ''' These arrays hold 2-byte samples and match the 1-byte imChannelX arrays above.
    ''' </summary>
    Public im16Channel1() As UShort
    Public im16Channel2() As UShort
    Public im16Channel3() As UShort
    Public im16Channel4() As UShort
    Public im16Channel5() As UShort
    Public im16Channel6() As UShort
    Public imBGR1() As Byte
    Public im16BGR1() As UShort
    Public imBGR2() As Byte
    Public im16BGR2() As UShort
    Public imBGR3() As Byte
    Public im16BGR3() As UShort
    Public imBGR4() As Byte
    Public im16BGR4() As UShort
    Public imBGR5() As Byte
    Public im16BGR5() As UShort
    Public imBGR6() As Byte
    Public im16BGR6() As UShort
    Public imOverlay() As Byte
    Public im16Overlay() As UShort
    Public imReadInBytes() As Byte
    Public imTemp16() As UInt16

    Public imAreaMask() As Byte
    Public imAreaOrg() As Byte
    Public imAreaOverlay() As Byte
    Public imAreaOrg16() As UInt16
    Public imAreaOverlay16() As UInt16

    Public CurCrop As CropStructure
    Public CurZoom As Double

    Public icsInfo As ICSInfoType
    Public bStack As Boolean = False
    Public numZ As Integer = 1

    Public Enum CurTypeTag
        None = 0
        XLEF = 1
        LIF = 2
        LAS_X_Export = 3
        CI = 4
        TIFF = 5
        JPEG = 6
        ICS = 7
        ImageFiles = 8
    End Enum
    ''' <summary>
    ''' GetAndCreateStorageFolder reads this value to choose a folder layout; None and ImageFiles
    ''' give no folder.
    ''' </summary>
    Public CurType As CurTypeTag = CurTypeTag.None

    ''' <summary>
    ''' Each path ends in a backslash, so callers append names directly, as in Storage_Data &amp;
    ''' "db_" &amp; name.
    ''' </summary>
    Public MyDocs As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\"
    Public Storage_Application As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\SybeDex\"
    Public Storage_Data As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\SybeDex\Data\"
    Public Storage_Plugins As String = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\SybeDex\Plugins\"
    ''' <summary>
    ''' Any name outside the seven listed ones falls back to gray, and so does Nothing, because
    ''' Nothing compares equal to an empty string.
    ''' </summary>
    Public Function GetChannelColor(LUTName As String) As Color
        Dim cColor As Color
        Select Case LUTName
            Case "Gray"
                cColor = Color.Gray
            Case "Blue"
                cColor = Color.Blue
            Case "Green"
                cColor = Color.Green
            Case "Red"
                cColor = Color.Red
            Case "Cyan"
                cColor = Color.Cyan
            Case "Yellow"
                cColor = Color.Yellow
            Case "Magenta"
                cColor = Color.Magenta
            Case Else
                cColor = Color.Gray
        End Select
        ' Return
        GetChannelColor = cColor
    End Function

    ''' <summary>
    ''' The border override has an empty body, so tool strips drawn with this renderer get no
    ''' border.
    ''' </summary>
    Public Class TSCustomRenderer
        Inherits ToolStripSystemRenderer

        Protected Overrides Sub OnRenderToolStripBorder(ByVal e As ToolStripRenderEventArgs)
        End Sub
    End Class

    Public Delegate Sub UpdateGridViewHandler(ByVal dtView As DataTable, ByVal sTitle As String)
    ''' <summary>
    ''' The cast from OpenForms gives Nothing if no form named "formgrid" is open, and Invoke then
    ''' throws. Invoke blocks until the form's thread has run the method.
    ''' </summary>
    Public Sub UpdateGridView(ByVal dtView As DataTable, ByVal sTitle As String)
        Dim dialog As FormGrid = My.Application.OpenForms("formgrid")
        dialog.Invoke(New UpdateGridViewHandler(AddressOf dialog.UpdateGridViewMethod), dtView, sTitle)
    End Sub

    Public Delegate Sub UpdatePropertiesHandler(ByVal sText As String)
    Public Sub UpdateProperties(ByVal sText As String)
        Dim dialog As DialogProperties = My.Application.OpenForms("dialogproperties")
        dialog.Invoke(New UpdatePropertiesHandler(AddressOf dialog.UpdatePropertiesMethod), sText)
    End Sub

    Public Delegate Sub AddToMovieLogHandler(ByVal sText As String)
    ''' <summary>
    ''' Text that is Nothing or empty returns early, before any form lookup or cross-thread call.
    ''' </summary>
    Public Sub AddToMovieLog(ByVal sText As String)
        If Not IsNothing(sText) Then
            If Len(sText) > 0 Then
                Dim dialog As FormMain = My.Application.OpenForms("formmain")
                dialog.Invoke(New AddToMovieLogHandler(AddressOf dialog.AddToMovieLogMethod), sText)
            End If
        End If
    End Sub

    Public Delegate Sub AddToPluginLogHandler(ByVal sText As String, ByVal bNewLine As Boolean)
    ''' <summary>
    ''' bNewline defaults to True and is passed through unchanged to the form method.
    ''' </summary>
    Public Sub AddToPluginLog(ByVal sText As String, Optional bNewline As Boolean = True)
        If Not IsNothing(sText) Then
            If Len(sText) > 0 Then
                Dim dialog As FormMain = My.Application.OpenForms("formmain")
                dialog.Invoke(New AddToPluginLogHandler(AddressOf dialog.AddToPluginLogMethod), sText, bNewline)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Computes hi * 2^32 + lo in Double, so lo = 5 and hi = 1 gives 4294967301. Results above 2^53
    ''' lose precision, and lo is added as a whole rather than masked to 32 bits.
    ''' </summary>
    Public Function MakeLong(ByVal lo As Long, ByVal hi As Long) As Long
        Return CLng(hi * 4294967296.0 + lo)
    End Function

    ''' <summary>
    ''' Example: sFile is C:\data\exp\img.tif with CurType TIFF. If C:\data\exp is writable, the
    ''' function creates C:\data\exp\db and returns "C:\data\exp\db\". Otherwise it returns
    ''' Storage_Data &amp; "db_" &amp; (last segment of CurFolder) &amp; "_ddMMyy_HHmmss" &amp;
    ''' "\img\", where the timestamp is CurFolder's creation time.
    ''' </summary>
    Public Function GetAndCreateStorageFolder(sFile As String, CurType As CurTypeTag) As String
        Dim sQueryFileName As String = Path.GetFileNameWithoutExtension(sFile)
        Dim sQueryParentFolder As String = Directory.GetParent(sFile).ToString
        Dim sQueryParentFolderRoot As String = Directory.GetParent(sQueryParentFolder).ToString
        ' InStrRev gives the 1-based position of the last backslash, and Substring is 0-based, so
        ' the result starts just after it. For "C:\data\exp", the position is 8 and Substring(8)
        ' is "exp". With no backslash, the position is 0 and the whole string is kept.
        Dim sQueryParentFolderRoot2 As String = sQueryParentFolderRoot.Substring(InStrRev(sQueryParentFolderRoot, "\"))
        Dim sSearchDate As String
        Dim sSearchFile As String
        ' Folder-based types take their name and timestamp from CurFolder. LIF and XLEF use
        ' CurFile's name and its last write time.
        If CurType = CurTypeTag.CI Or CurType = CurTypeTag.LAS_X_Export Or CurType = CurTypeTag.TIFF Or CurType = CurTypeTag.JPEG Or CurType = CurTypeTag.ICS Then
            sSearchDate = "_" & Format(File.GetCreationTime(CurFolder), "ddMMyy_HHmmss")
            sSearchFile = CurFolder.Substring(InStrRev(CurFolder, "\"))
        Else
            sSearchDate = "_" & Format(File.GetLastWriteTime(CurFile), "ddMMyy_HHmmss")
            sSearchFile = Path.GetFileNameWithoutExtension(CurFile)
        End If

        ' And evaluates both sides, so the writability test creates its test file even when the
        ' setting forces the application path.
        If IsPathWritable(sQueryParentFolder) And Not My.Settings.ForceUseAppPathForDataStorage Then
            Select Case CurType
                Case CurTypeTag.CI
                    Directory.CreateDirectory(sQueryParentFolder & "\db")
                    GetAndCreateStorageFolder = sQueryParentFolder & "\db\"
                Case CurTypeTag.LAS_X_Export
                    Directory.CreateDirectory(sQueryParentFolder & "\db")
                    GetAndCreateStorageFolder = sQueryParentFolder & "\db\"
                Case CurTypeTag.LIF
                    ' Each LIF file gets its own db_<name> folder, so several LIF files in one
                    ' folder don't share storage.
                    Directory.CreateDirectory(sQueryParentFolder & "\db_" & sQueryFileName)
                    GetAndCreateStorageFolder = sQueryParentFolder & "\db_" & sQueryFileName & "\"
                Case CurTypeTag.XLEF
                    Directory.CreateDirectory(sQueryParentFolder & "\db")
                    GetAndCreateStorageFolder = sQueryParentFolder & "\db\"
                Case CurTypeTag.TIFF, CurTypeTag.JPEG, CurTypeTag.ICS
                    Directory.CreateDirectory(sQueryParentFolder & "\db")
                    GetAndCreateStorageFolder = sQueryParentFolder & "\db\"
                ' No folder is created, and the empty string goes back to the caller.
                Case Else
                    GetAndCreateStorageFolder = ""
            End Select
        Else
            Select Case CurType
                Case CurTypeTag.CI
                    ' The parent folder is created first, then the per-file subfolder inside it.
                    Directory.CreateDirectory(Storage_Data & "db_" & sSearchFile & sSearchDate)
                    Directory.CreateDirectory(Storage_Data & "db_" & sSearchFile & sSearchDate & "\" & sQueryFileName)
                    GetAndCreateStorageFolder = Storage_Data & "db_" & sSearchFile & sSearchDate & "\" & sQueryFileName & "\"
                Case CurTypeTag.LAS_X_Export
                    Directory.CreateDirectory(Storage_Data & "db_" & sSearchFile & sSearchDate)
                    Directory.CreateDirectory(Storage_Data & "db_" & sSearchFile & sSearchDate & "\" & sQueryFileName)
                    GetAndCreateStorageFolder = Storage_Data & "db_" & sSearchFile & sSearchDate & "\" & sQueryFileName & "\"
                Case CurTypeTag.LIF
                    Directory.CreateDirectory(Storage_Data & "db_" & sQueryFileName & sSearchDate)
                    GetAndCreateStorageFolder = Storage_Data & "db_" & sQueryFileName & sSearchDate & "\"
                Case CurTypeTag.XLEF
                    ' XLEF folder names also include the grandparent folder's last segment, placed
                    ' before the search file name.
                    Directory.CreateDirectory(Storage_Data & "db_" & sQueryParentFolderRoot2 & sSearchFile & sSearchDate)
                    Directory.CreateDirectory(Storage_Data & "db_" & sQueryParentFolderRoot2 & sSearchFile & sSearchDate & "\" & sQueryFileName)
                    GetAndCreateStorageFolder = Storage_Data & "db_" & sQueryParentFolderRoot2 & sSearchFile & sSearchDate & "\" & sQueryFileName & "\"
                Case CurTypeTag.TIFF, CurTypeTag.JPEG, CurTypeTag.ICS
                    Directory.CreateDirectory(Storage_Data & "db_" & sSearchFile & sSearchDate)
                    Directory.CreateDirectory(Storage_Data & "db_" & sSearchFile & sSearchDate & "\" & sQueryFileName)
                    GetAndCreateStorageFolder = Storage_Data & "db_" & sSearchFile & sSearchDate & "\" & sQueryFileName & "\"
                Case Else
                    GetAndCreateStorageFolder = ""
            End Select
        End If

    End Function

    ''' <summary>
    ''' A missing folder returns False. Otherwise the function creates and closes WriteTest.txt in
    ''' the folder, and only IOException and UnauthorizedAccessException mark the folder not
    ''' writable. Any other exception propagates, and an existing WriteTest.txt is overwritten.
    ''' </summary>
    Public Function IsPathWritable(ByVal strPath As String) As Boolean
        Dim blnValid As Boolean = True
        If Not (Directory.Exists(strPath)) Then
            '// Does not exist
            blnValid = False
        Else
            Try
                '// Try to create an empty test file
                File.Create(strPath & "\" & "WriteTest.txt").Close()
            Catch ex As IOException
                '// Failed write
                blnValid = False
            Catch ex As UnauthorizedAccessException
                '// No write permission
                blnValid = False
            Finally
                ' The test file is deleted only after a successful write.
                If File.Exists(strPath & "\" & "WriteTest.txt") And blnValid Then
                    File.Delete(strPath & "\" & "WriteTest.txt")
                End If
            End Try
        End If
        Return blnValid
    End Function

    ''' <summary>
    ''' CloseMainWindow only asks each window to close and doesn't wait or kill. Contains is
    ''' case-sensitive, and an empty sTitle matches every process, including those with no window.
    ''' </summary>
    Public Sub CloseProcesses(Optional sTitle As String = "3DViewer")
        'Start By Getting All Running Processes
        'Then Loop Through local array and close the main window of each process
        '       whose window title contains sTitle

        Dim prolist As Process() = Process.GetProcesses()

        For Each ps As Process In prolist
            If (ps.MainWindowTitle.Contains(sTitle)) Then
                ps.CloseMainWindow()
            End If
        Next ps
    End Sub

    ''' <summary>
    ''' Both arguments are ByRef, so the caller's two variables exchange values; for reference types
    ''' the references are swapped.
    ''' </summary>
    Public Sub SwapWith(Of T)(ByRef thisObj As T, ByRef withThisObj As T)
        Dim tempObj As T = thisObj
        thisObj = withThisObj
        withThisObj = tempObj
    End Sub

    Public Matlab As Object

    ''' <summary>
    ''' These are fixed arrays: 201 entries, and 201 by 3001 entries in the two-dimensional arrays,
    ''' with the first index shared between them.
    ''' </summary>
    Public mBlockLIF(200) As String
    Public mBlockID(200, 3000) As String
    Public mBlockOffset(200, 3000) As Long
End Module
