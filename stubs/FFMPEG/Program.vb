' Stand-in for FFMPEG.exe, the ffmpeg build that sits beside SybeDex.exe on Windows. It hands its
' arguments on to Debian's ffmpeg (/usr/bin/ffmpeg, with libx264), copies ffmpeg's standard output
' and standard error through unchanged (progress lines end in a carriage return) and exits with
' ffmpeg's exit code.

Imports System.Diagnostics
Imports System.IO
Imports System.Threading

Module Program

    Function Main(args As String()) As Integer
        Dim startInfo As New ProcessStartInfo("/usr/bin/ffmpeg", String.Join(" ", args.Select(AddressOf Quote)))
        startInfo.UseShellExecute = False
        startInfo.RedirectStandardOutput = True
        startInfo.RedirectStandardError = True
        ' ffmpeg reads keys from its input; it gets none, so it never waits on a terminal.
        startInfo.RedirectStandardInput = True
        Dim proc As Process = Process.Start(startInfo)
        proc.StandardInput.Close()
        Dim outCopy As New Thread(Sub() Pass(proc.StandardOutput.BaseStream, Console.OpenStandardOutput()))
        Dim errCopy As New Thread(Sub() Pass(proc.StandardError.BaseStream, Console.OpenStandardError()))
        outCopy.Start()
        errCopy.Start()
        proc.WaitForExit()
        outCopy.Join()
        errCopy.Join()
        Return proc.ExitCode
    End Function

    ' Copies as the bytes come, so the reader sees each progress line at once.
    Private Sub Pass(source As Stream, target As Stream)
        Dim buffer(4095) As Byte
        Dim n As Integer = source.Read(buffer, 0, buffer.Length)
        While n > 0
            target.Write(buffer, 0, n)
            target.Flush()
            n = source.Read(buffer, 0, buffer.Length)
        End While
    End Sub

    ' One argument in double quotes, with backslashes and quotes escaped, so it reaches ffmpeg whole.
    Private Function Quote(arg As String) As String
        Return """" & arg.Replace("\", "\\").Replace("""", "\""") & """"
    End Function

End Module
