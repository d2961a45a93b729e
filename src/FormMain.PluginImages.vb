Imports System.IO

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the image's channels for a plug-in: one raw file a channel,
    ''' Path.GetTempPath & "sybedexchanneltemp" & channel & ".bin", holding the current time
    ''' point's planes (width x height values of the channel's bit depth, slice after slice for
    ''' the numZ slices) as ButtonPluginRun_Click's fread lines read them. With bUseAllTimePoints
    ''' the planes of every time point follow one another instead. The planes pass through the
    ''' channel buffers; the caller's Redraw loads the shown frame again afterwards.
    ''' </summary>
    Private Sub SavePluginImages(ByVal bUseAllTimePoints As Boolean)
        Dim w As Long = imInfo.Dimension(1).NumberOfElements
        Dim h As Long = imInfo.Dimension(2).NumberOfElements
        Dim tFirst As Long = CurPos
        Dim tLast As Long = CurPos
        ' The first plane starts each file over; every later plane is appended.
        Dim bAppend As Boolean = False

        If bUseAllTimePoints Then
            tFirst = 0
            tLast = CurMax
        End If

        ' The loaders fill the buffers that the background worker uses, so wait for it first.
        While (BGWorker1.IsBusy)
            Application.DoEvents()
        End While

        For t As Long = tFirst To tLast
            For z As Long = 0 To numZ - 1
                ' A TIFF or JPEG plane holds all channels and is loaded in one call.
                If CurType = CurTypeTag.TIFF Or CurType = CurTypeTag.JPEG Then DoLoadImageFF(z)
                For ch As Long = 1 To imInfo.Channels
                    Select Case CurType
                        Case CurTypeTag.CI
                            DoLoadImageCI(ch, t)
                        Case CurTypeTag.LAS_X_Export
                            DoLoadImageExport(ch, imInfo.Channel(ch).Resolution, w, h, t, z)
                        Case CurTypeTag.ICS
                            DoLoadImageICS(ch, imInfo.Channel(ch).Resolution, w, h, t, z)
                        Case CurTypeTag.XLEF, CurTypeTag.LIF
                            DoLoadImage(ch, imInfo.Channel(ch).Resolution, w, h, t, z)
                    End Select
                    DoSavePluginInputImage(Path.GetTempPath & "sybedexchanneltemp" & ch & ".bin", ch, imInfo.Channel(ch).Resolution, bAppend)
                Next
                bAppend = True
            Next
        Next
    End Sub
End Class
