' Reads and writes the tab-separated text header of ICS image files, held in memory as an
' ICSInfoType. SaveICS starts the header with a tab and a line feed. ReadICS reads those first two
' characters back as the field separator and line terminator, splits each later line into tokens,
' and fills the structure according to each line's second token. Both methods share one layout:
' Order lists axis names from index 1, sizes go to the scalar fields, and scale and units go to
' fixed slots 1 to 6 for bits, ch, x, y, z and t. Sizes, scales and units land in the right fields
' only when the order line comes before them in the file, which is how SaveICS writes it.
Imports System.IO
Imports VB = Microsoft.VisualBasic

Module ModuleICS

    Public Structure ICSInfoType
        ''' <summary>
        ''' Axis lengths, matched to entries of Order by name (ch, x, y, z, t); Bits below holds the
        ''' size given for the bits axis.
        ''' </summary>
        Dim CHs As Long
        Dim Xs As Long
        Dim Ys As Long
        Dim Zs As Long
        Dim Ts As Long
        ''' <summary>
        ''' Number of used entries in Order; ReadICS counts it, up to six.
        ''' </summary>
        Dim Parameters As Long
        ''' <summary>
        ''' Axis names from index 1; neither method reads or writes index 0.
        ''' </summary>
        Dim Order() As String
        ''' <summary>
        ''' Byte order tokens from index 1; SaveICS writes two of them when Bits is 16 and four
        ''' otherwise.
        ''' </summary>
        Dim ByteOrder() As String
        Dim Sizes() As String
        Dim Bits As Long
        Dim SignificantBits As Long
        Dim Sign As String
        Dim Format As String
        ''' <summary>
        ''' Per-axis scale in fixed slots, 1 for bits through 6 for t, whatever the axis position in
        ''' Order; Units uses the same slots.
        ''' </summary>
        Dim pScale() As Double
        Dim Units() As String
        Dim micType As String
        Dim Model As String
        Dim Objective As String
        ''' <summary>
        ''' Six wavelengths each, indices 1 to 6, stored as whole numbers although the header writes
        ''' them with six decimals.
        ''' </summary>
        Dim LambdaEx() As Long
        Dim LambdaEm() As Long
        Dim NumAperture As Double
        Dim RefrInxMedium As Double
        Dim RefrInxLensMedium As Double
        Dim PinholeRadius As Double
        Dim ExPhotonCnt As Long
        ''' <summary>
        ''' Taken from the Channels s_params entry and set to 1 by ReadICS when absent or zero;
        ''' separate from CHs, the length of the ch axis.
        ''' </summary>
        Dim Channels As Long
        Dim Compression As String

    End Structure

    ''' <summary>
    ''' Writes the header for sICSInfo; Order, pScale, Units, ByteOrder and both Lambda arrays must
    ''' already be sized, because it reads Order up to Parameters, slots up to 6 and ByteOrder up to
    ''' 4.
    ''' </summary>
    Public Sub SaveICS(ByVal sICSInfo As ICSInfoType, ByVal sFile As String, Optional ByVal writeHistory As Boolean = False)
        Dim ch As Long
        Dim s As String
        Dim writerICS As StreamWriter

        ' A data file name (.ids) is turned into its header name, e.g. scan.IDS becomes scan.ics;
        ' the test ignores case.
        If LCase(VB.Right(sFile, 3)) = "ids" Then
            sFile = VB.Left(sFile, Len(sFile) - 3) & "ics"
        End If

        ' Any existing header is deleted first, so the writer opened below in append mode still
        ' starts from an empty file.
        If System.IO.File.Exists(sFile) Then
            FileSystem.Kill(sFile)
        End If

        writerICS = New StreamWriter(sFile, True)

        Using (writerICS)
            ' These first two characters declare the separator (tab) and terminator (line feed)
            ' that ReadICS takes from the start of the file.
            writerICS.Write(vbTab & vbLf)
            writerICS.Write("ics_version" & vbTab & "1.0" & vbLf)
            writerICS.Write("filename" & vbTab & Path.GetFileNameWithoutExtension(sFile) & ".ics" & vbLf)
            writerICS.Write("layout" & vbTab & "parameters" & vbTab & CStr(sICSInfo.Parameters) & vbLf)
            writerICS.Write("layout" & vbTab & "order")
            For ch = 1 To sICSInfo.Parameters
                writerICS.Write(vbTab & sICSInfo.Order(ch))
            Next ch
            writerICS.Write(vbLf)

            ' Sizes follow the order line position by position, each looked up by axis name; a
            ' name outside the six known ones writes nothing there, which shifts the later
            ' columns.
            writerICS.Write("layout" & vbTab & "sizes")
            For ch = 1 To sICSInfo.Parameters
                s = sICSInfo.Order(ch)
                Select Case s
                    Case "bits"
                        writerICS.Write(vbTab & CStr(sICSInfo.Bits))
                    Case "ch"
                        writerICS.Write(vbTab & CStr(sICSInfo.CHs))
                    Case "x"
                        writerICS.Write(vbTab & CStr(sICSInfo.Xs))
                    Case "y"
                        writerICS.Write(vbTab & CStr(sICSInfo.Ys))
                    Case "z"
                        writerICS.Write(vbTab & CStr(sICSInfo.Zs))
                    Case "t"
                        writerICS.Write(vbTab & CStr(sICSInfo.Ts))
                End Select
            Next ch
            writerICS.Write(vbLf)

            writerICS.Write("layout" & vbTab & "significant_bits" & vbTab & CStr(sICSInfo.SignificantBits) & vbLf)
            writerICS.Write("layout" & vbTab & "coordinates" & vbTab & "video" & vbLf)
            writerICS.Write("representation" & vbTab & "format" & vbTab & sICSInfo.Format & vbLf)
            writerICS.Write("representation" & vbTab & "sign" & vbTab & sICSInfo.Sign & vbLf)
            writerICS.Write("representation" & vbTab & "compression" & vbTab & sICSInfo.Compression & vbLf)
            ' Example: Bits = 16 writes two byte order tokens; any other value, such as 32, writes
            ' four, so ByteOrder then needs entries 3 and 4.
            writerICS.Write("representation" & vbTab & "byte_order" & vbTab & sICSInfo.ByteOrder(1) & vbTab & sICSInfo.ByteOrder(2))
            If sICSInfo.Bits = 16 Then
                writerICS.Write(vbLf)
            Else
                writerICS.Write(vbTab & sICSInfo.ByteOrder(3) & vbTab & sICSInfo.ByteOrder(4) & vbLf)
            End If
            writerICS.Write("parameter" & vbTab & "origin")
            For ch = 1 To sICSInfo.Parameters
                writerICS.Write(vbTab & "0.000000")
            Next ch
            writerICS.Write(vbLf)
            ' Scale and units pick fixed slots by axis name, so Order = bits, x, y writes
            ' pScale(1), pScale(3), pScale(4) in that sequence.
            writerICS.Write("parameter" & vbTab & "scale")
            For ch = 1 To sICSInfo.Parameters
                s = sICSInfo.Order(ch)
                Select Case s
                    Case "bits"
                        writerICS.Write(vbTab & CStr(sICSInfo.pScale(1)))
                    Case "ch"
                        writerICS.Write(vbTab & CStr(sICSInfo.pScale(2)))
                    Case "x"
                        writerICS.Write(vbTab & CStr(sICSInfo.pScale(3)))
                    Case "y"
                        writerICS.Write(vbTab & CStr(sICSInfo.pScale(4)))
                    Case "z"
                        writerICS.Write(vbTab & CStr(sICSInfo.pScale(5)))
                    Case "t"
                        writerICS.Write(vbTab & CStr(sICSInfo.pScale(6)))
                End Select
            Next ch
            writerICS.Write(vbLf)
            writerICS.Write("parameter" & vbTab & "Units")
            For ch = 1 To sICSInfo.Parameters
                Select Case sICSInfo.Order(ch)
                    Case "bits"
                        writerICS.Write(vbTab & sICSInfo.Units(1))
                    Case "ch"
                        writerICS.Write(vbTab & sICSInfo.Units(2))
                    Case "x"
                        writerICS.Write(vbTab & sICSInfo.Units(3))
                    Case "y"
                        writerICS.Write(vbTab & sICSInfo.Units(4))
                    Case "z"
                        writerICS.Write(vbTab & sICSInfo.Units(5))
                    Case "t"
                        writerICS.Write(vbTab & sICSInfo.Units(6))
                End Select
            Next ch

            writerICS.Write(vbLf)
            ' Sensor values follow the second token, which ReadICS matches on; s_params lines add
            ' a third token that names the value.
            writerICS.Write("sensor" & vbTab & "type" & vbTab & sICSInfo.micType & vbLf)
            writerICS.Write("sensor" & vbTab & "model" & vbTab & sICSInfo.Model & vbLf)
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "Channels" & vbTab & Format(sICSInfo.Channels) & vbLf)
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "PinholeRadius" & vbTab & Format(sICSInfo.PinholeRadius, "0.000000") & vbLf)
            ' Format with "0.000000" gives six decimals, e.g. 488 becomes 488.000000; ReadICS
            ' reads these back through Val and CLng.
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "LambdaEx" & vbTab & Format(sICSInfo.LambdaEx(1), "0.000000 ") & vbTab & Format(sICSInfo.LambdaEx(2), "0.000000 ") & vbTab & Format(sICSInfo.LambdaEx(3), "0.000000 ") & vbTab & Format(sICSInfo.LambdaEx(4), "0.000000 ") & vbTab & Format(sICSInfo.LambdaEx(5), "0.000000 ") & vbTab & Format(sICSInfo.LambdaEx(6), "0.000000 ") & vbLf)
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "LambdaEm" & vbTab & Format(sICSInfo.LambdaEm(1), "0.000000") & vbTab & Format(sICSInfo.LambdaEm(2), "0.000000") & vbTab & Format(sICSInfo.LambdaEm(3), "0.000000") & vbTab & Format(sICSInfo.LambdaEm(4), "0.000000") & vbTab & Format(sICSInfo.LambdaEm(5), "0.000000") & vbTab & Format(sICSInfo.LambdaEm(6), "0.000000") & vbLf)
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "ExPhotonCnt" & vbTab & Format(sICSInfo.ExPhotonCnt) & vbLf)
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "RefrInxMedium" & vbTab & Format(sICSInfo.RefrInxMedium, "0.000000") & vbLf)
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "NumAperture" & vbTab & Format(sICSInfo.NumAperture, "0.000000") & vbLf)
            writerICS.Write("sensor" & vbTab & "s_params" & vbTab & "RefrInxLensMedium" & vbTab & Format(sICSInfo.RefrInxLensMedium, "0.000000") & vbLf)
        End Using

    End Sub
    ''' <summary>
    ''' Fills sICSInfo from the header file fName and returns True, or False if one line reaches
    ''' 10000 characters without a terminator; sICSInfo is ByRef, so the caller's structure is
    ''' updated.
    ''' </summary>
    Public Function ReadICS(ByRef sICSInfo As ICSInfoType, ByVal fName As String) As Boolean
        Dim ch As Integer
        Dim t, t3 As String
        Dim argCount As Long
        Dim p As Long
        Dim sSeparator, sTerminator As String
        Dim streamReaderICS As StreamReader

        ' Arrays are recreated with indices 0 to 10, which clears values from any earlier read
        ' into the same structure.
        ReDim sICSInfo.Order(10)
        ReDim sICSInfo.ByteOrder(10)
        ReDim sICSInfo.Sizes(10)
        ReDim sICSInfo.pScale(10)
        ReDim sICSInfo.Units(10)
        ReDim sICSInfo.LambdaEm(10)
        ReDim sICSInfo.LambdaEx(10)

        streamReaderICS = New StreamReader(fName)


        Using (streamReaderICS)
            ' The first two characters of the file define the separator and terminator used for
            ' every later line.
            sSeparator = Convert.ToChar(streamReaderICS.Read)
            sTerminator = Convert.ToChar(streamReaderICS.Read)

            'Read line by line of text to populate section with format "line text"
            Do While Not (streamReaderICS.EndOfStream)

                t3 = ""
                t = " "
                argCount = 0
                p = 0
                ' pp is created anew for each line, so tokens from an earlier, longer line do not
                ' carry over; tokens start at index 1.
                Dim pp(20) As String
                Do While Not (t = sTerminator Or streamReaderICS.EndOfStream Or p = 10000)
                    p = p + 1
                    t = Convert.ToChar(streamReaderICS.Read)

                    ' Example: layout, tab, sizes, tab, 16, tab, 512, line feed gives pp(1) =
                    ' layout, pp(2) = sizes, pp(3) = 16, pp(4) = 512; text after the last
                    ' separator is stored only once a separator or the terminator is read.
                    If t = sSeparator Or t = sTerminator Then
                        argCount = argCount + 1
                        pp(argCount) = t3
                        t3 = ""
                    Else
                        t3 = t3 & t
                    End If

                Loop

                ' p counts the characters read for the current line, so this ends the whole read
                ' with False when a line gets that long.
                If p = 10000 Then ReadICS = False : Exit Function


                ' Lines are dispatched on their second token only; the first token, such as
                ' layout, representation, parameter or sensor, is not checked.
                Select Case LCase$(pp(2))
                    Case "objective", "set_obj"
                        sICSInfo.Objective = pp(3)

                    Case "order"
                        sICSInfo.Parameters = 0
                        For ch = 1 To 6
                            ' In Visual Basic an absent token equals "", so the count stops at the
                            ' first missing value. The loop stops there.
                            If pp(2 + ch) = "" Then Exit For
                            sICSInfo.Parameters += 1
                            sICSInfo.Order(ch) = pp(2 + ch)
                        Next ch

                    ' Values are matched to axes through Order, so an order line must come first;
                    ' without one, no size is set.
                    Case "sizes"
                        For ch = 1 To 6
                            Select Case sICSInfo.Order(ch)
                                Case "bits"
                                    sICSInfo.Bits = CLng(Val(pp(2 + ch)))
                                Case "ch"
                                    sICSInfo.CHs = CLng(Val(pp(2 + ch)))
                                Case "x"
                                    sICSInfo.Xs = CLng(Val(pp(2 + ch)))
                                Case "y"
                                    sICSInfo.Ys = CLng(Val(pp(2 + ch)))
                                Case "z"
                                    sICSInfo.Zs = CLng(Val(pp(2 + ch)))
                                Case "t"
                                    sICSInfo.Ts = CLng(Val(pp(2 + ch)))
                            End Select
                        Next ch

                    ' Units go to the same fixed slots SaveICS reads from, so a written header
                    ' reads back into the same positions.
                    Case "units"
                        For ch = 1 To 6
                            Select Case sICSInfo.Order(ch)
                                Case "bits"
                                    sICSInfo.Units(1) = pp(2 + ch)
                                Case "ch"
                                    sICSInfo.Units(2) = pp(2 + ch)
                                Case "x"
                                    sICSInfo.Units(3) = pp(2 + ch)
                                Case "y"
                                    sICSInfo.Units(4) = pp(2 + ch)
                                Case "z"
                                    sICSInfo.Units(5) = pp(2 + ch)
                                Case "t"
                                    sICSInfo.Units(6) = pp(2 + ch)
                            End Select
                        Next ch

                    Case "significant_bits"
                        sICSInfo.SignificantBits = CLng(Val(pp(3)))

                    Case "format"
                        sICSInfo.Format = pp(3)

                    Case "compression"
                        sICSInfo.Compression = pp(3)

                    ' Keeps up to six tokens, stopping at the first missing one, so two or four
                    ' written tokens read back as written.
                    Case "byte_order"
                        For ch = 1 To 6
                            If pp(2 + ch) = "" Then Exit For
                            sICSInfo.ByteOrder(ch) = pp(2 + ch)
                        Next ch

                    Case "sign"
                        sICSInfo.Sign = pp(3)

                    ' Val gives 0 for text that does not start with a number, so a bad entry
                    ' becomes a zero scale.
                    Case "scale"
                        For ch = 1 To 6
                            Select Case sICSInfo.Order(ch)
                                Case "bits"
                                    sICSInfo.pScale(1) = Val(pp(2 + ch))
                                Case "ch"
                                    sICSInfo.pScale(2) = Val(pp(2 + ch))
                                Case "x"
                                    sICSInfo.pScale(3) = Val(pp(2 + ch))
                                Case "y"
                                    sICSInfo.pScale(4) = Val(pp(2 + ch))
                                Case "z"
                                    sICSInfo.pScale(5) = Val(pp(2 + ch))
                                Case "t"
                                    sICSInfo.pScale(6) = Val(pp(2 + ch))
                            End Select
                        Next ch

                    Case "type"
                        ' Any other type, including an empty one, is stored as IncohWFMicr.
                        If pp(3) = "IncohConfMicr" Then
                            sICSInfo.micType = "IncohConfMicr"
                        Else
                            sICSInfo.micType = "IncohWFMicr"
                        End If
                    Case "model"
                        sICSInfo.Model = pp(3)

                    Case "s_params"
                        ' For s_params the third token names the value and the fourth and later
                        ' tokens hold it, matching the lines SaveICS writes.
                        Select Case LCase$(pp(3))
                            Case "pinholeradius"
                                sICSInfo.PinholeRadius = Val(pp(4))

                            Case "exphotoncnt"
                                sICSInfo.ExPhotonCnt = CLng(Val(pp(4)))

                            Case "channels"
                                sICSInfo.Channels = CLng(Val(pp(4)))

                            Case "lambdaex"
                                ' Val reads the leading number, e.g. 488.000000 becomes 488, and
                                ' CLng stores it as Long; all six positions are read even when the
                                ' line has fewer values.
                                sICSInfo.LambdaEx(1) = CLng(Val(pp(4)))
                                sICSInfo.LambdaEx(2) = CLng(Val(pp(5)))
                                sICSInfo.LambdaEx(3) = CLng(Val(pp(6)))
                                sICSInfo.LambdaEx(4) = CLng(Val(pp(7)))
                                sICSInfo.LambdaEx(5) = CLng(Val(pp(8)))
                                sICSInfo.LambdaEx(6) = CLng(Val(pp(9)))

                            Case "lambdaem"
                                sICSInfo.LambdaEm(1) = CLng(Val(pp(4)))
                                sICSInfo.LambdaEm(2) = CLng(Val(pp(5)))
                                sICSInfo.LambdaEm(3) = CLng(Val(pp(6)))
                                sICSInfo.LambdaEm(4) = CLng(Val(pp(7)))
                                sICSInfo.LambdaEm(5) = CLng(Val(pp(8)))
                                sICSInfo.LambdaEm(6) = CLng(Val(pp(9)))

                            Case "numaperture"
                                sICSInfo.NumAperture = Val(pp(4))

                            Case "refrinxmedium"
                                sICSInfo.RefrInxMedium = Val(pp(4))

                            Case "refrinxlensmedium"
                                sICSInfo.RefrInxLensMedium = Val(pp(4))

                        End Select
                End Select
            Loop

        End Using

        'Default to one channel for older ICS files
        If sICSInfo.Channels = 0 Then
            sICSInfo.Channels = 1
        End If

        ' True is returned whenever the file reads through, even if no line matched a known
        ' keyword.
        ReadICS = True

    End Function

End Module
