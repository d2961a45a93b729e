Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs test code on one long-lived UI thread (Mono's Windows Forms wants its controls used from the
''' thread that made them) and opens FormMain as the program does: My.Forms' default instance, shown.
''' </summary>
Public Module Ui
    Private ReadOnly Work As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private UiThread As Thread

    Private Stuck As Boolean

    ''' <summary>
    ''' Runs body on the UI thread and hands back its exception, if any. A body still running after
    ''' three minutes (a modal message box waiting for a click, say) fails its test and every later one.
    ''' </summary>
    Public Sub Run(body As Action)
        If Stuck Then Throw New Exception("The UI thread is still held by an earlier test.")
        If UiThread Is Nothing Then
            UiThread = New Thread(Sub()
                                      For Each a In Work.GetConsumingEnumerable()
                                          a()
                                      Next
                                  End Sub)
            UiThread.IsBackground = True
            UiThread.SetApartmentState(ApartmentState.STA)
            UiThread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim(False)
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(3)) Then
            Stuck = True
            Throw New TimeoutException("The test did not end within three minutes; open windows: " &
                                       String.Join(", ", Application.OpenForms.Cast(Of Form).Select(Function(f) f.Name & " " & f.Text)))
        End If
        If failure IsNot Nothing Then Throw New Exception(failure.ToString(), failure)
    End Sub

    ''' <summary>
    ''' Opens a fresh main window (closing the last one), shown and loaded. The image state is
    ''' module-wide and outlives the last window, so it starts empty as when the program starts.
    ''' </summary>
    Public Function OpenMain() As FormMain
        ' The windows an earlier test left open (grids, dialogs) would be found by name first.
        For Each old In Application.OpenForms.Cast(Of Form)().ToList()
            old.Dispose()
        Next
        My.Forms.FormMain = Nothing
        imInfo.Valid = False
        Dim f = My.Forms.FormMain
        f.Show()
        Pump()
        Return f
    End Function

    ''' <summary>Waits for the background load and the display that follows it (BGWorker1).</summary>
    Public Sub Wait(f As FormMain)
        Do
            Pump(20)
        Loop While f.BGWorker1.IsBusy
    End Sub

    ''' <summary>A fresh main window with the folder opened as the folder button opens it.</summary>
    Public Function OpenFolder(folder As String) As FormMain
        Dim f = OpenMain()
        CurFolder = folder
        CallMember(f, "GetCurFolder")
        Wait(f)
        Return f
    End Function

    ''' <summary>Selects the image of that name under the tree's first node, as a click on it does.</summary>
    Public Sub SelectImage(f As FormMain, name As String)
        f.TreeView1.SelectedNode = f.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = name)
        Wait(f)
    End Sub

    ''' <summary>Lets queued window messages, timers and paints run.</summary>
    Public Sub Pump(Optional milliseconds As Integer = 50)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        Do
            Application.DoEvents()
            Thread.Sleep(5)
        Loop While DateTime.Now < until
    End Sub

    ''' <summary>Calls a member of the form (or any object) by name, private ones included.</summary>
    Public Function CallMember(target As Object, name As String, ParamArray args() As Object) As Object
        Dim m = target.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).
            First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>Reads a field of the form (or any object) by name, private ones included.</summary>
    Public Function GetField(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(target)
    End Function

    ''' <summary>A new empty folder under the system's temporary folder.</summary>
    Public Function NewFolder() As String
        Dim d = Path.Combine(Path.GetTempPath(), "sybedex-test-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module
