Imports X_Copy_ProgressBar
Imports Recorder = WolverineRecDev.WolverineRecDev
''' <summary>
''' The host's part: a form holding a WolverineRecDev, an XProgressBar and a Stop button. It prints
''' every event of the control as it comes, and the XProgressBar follows a running project.
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below bind to the recorder's events.
    ''' </summary>
    Public WithEvents WolverineRecDev As New Recorder
    Public ReadOnly XProgressBar As New XProgressBar
    Public WithEvents StopButton As New Button
    ''' <summary>
    ''' Run sets this before it starts a project, and it decides which progress value the bar shows.
    ''' </summary>
    Private ReadingProject As Boolean

    Public Sub New()
        Text = "WolverineRecDev example"
        XProgressBar.Location = New Point(40, 0)
        StopButton.Text = "Stop"
        StopButton.Location = New Point(40, 190)
        ClientSize = New Size(210, 220)
        Controls.AddRange({WolverineRecDev, XProgressBar, StopButton})
    End Sub

    ''' <summary>
    ''' devices, recdevices, deepdevices, info BUSID, or
    ''' PROJECT IMAGE READER WRITER1 WRITER2 RAWMODE CACHE FINALIZE [SONG…].
    ''' </summary>
    Public Sub Run(ByVal Args() As String)
        ' Args(0) must exist, so an empty array throws here; Program only calls Run when there are
        ' arguments.
        Select Case Args(0)
            Case "devices"
                PrintDevices(WolverineRecDev.WRD_GetDevices())
            Case "recdevices"
                PrintDevices(WolverineRecDev.WRD_GetRecDevices())
            Case "deepdevices"
                PrintDevices(WolverineRecDev.WRD_GetDeepDevices())
            Case "info"
                PrintFields(WolverineRecDev.WRD_GetDiscStructure(Args(1)))
            Case Else
                ' Any other first word must be the name of a WRD_ProjectType member, or Enum.Parse
                ' throws before anything starts.
                Dim Project As Recorder.WRD_ProjectType = [Enum].Parse(GetType(Recorder.WRD_ProjectType), Args(0))
                ' Arguments from index 8 on are songs: Args(8) fills Songs(0), Args(9) fills
                ' Songs(1), and so on. With exactly eight arguments the loop does not run.
                For Song As Integer = 8 To Args.Length - 1
                    WolverineRecDev.Songs(Song - 8).Song = Args(Song)
                Next
                ' A project whose name begins with "Read" follows the reading percentage, and any
                ' other follows the first writer's.
                ReadingProject = Args(0).StartsWith("Read")
                XProgressBar.StartUp(Color.Black, Color.White, Color.White, Color.LimeGreen)
                ' Args(1) to Args(7) go in order to image, reader, writer 1, writer 2, raw mode,
                ' cache size and finalize. The raw mode and cache size must also parse as enum
                ' names, and the finalize value must convert with CBool.
                Console.WriteLine(WolverineRecDev.WRD_ExecuteProject(Project, Args(1), Args(2), Args(3), Args(4), [Enum].Parse(GetType(Recorder.WRD_ProjectRawMode), Args(5)), [Enum].Parse(GetType(Recorder.WRD_ProjectCacheSize), Args(6)), CBool(Args(7))).ToString())
        End Select
    End Sub

    Private Sub PrintDevices(ByVal Devices As IEnumerable)
        PrintFields(Devices)
        ' If(Devices, {}) turns a Nothing list into no output instead of an exception.
        For Each Device As Object In If(Devices, {})
            ' Device is late-bound, so every entry must have a CompleteString member or this
            ' throws at run time.
            Console.WriteLine("WRD_GetDeviceId: " & WolverineRecDev.WRD_GetDeviceId(Device.CompleteString))
        Next
    End Sub

    ''' <summary>
    ''' One line an entry: each field's name and value.
    ''' </summary>
    Private Sub PrintFields(ByVal Entries As IEnumerable)
        For Each Entry As Object In If(Entries, {})
            ' GetFields lists only public fields, so properties of an entry are not printed.
            Console.WriteLine(String.Join(" | ", Entry.GetType().GetFields().Select(Function(Field) Field.Name & "=" & CStr(Field.GetValue(Entry)))))
        Next
    End Sub

    Private Sub StopButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StopButton.Click
        WolverineRecDev.StopProject()
    End Sub

    ''' <summary>
    ''' Comes on the control's reader thread: the XProgressBar is set on the form's own thread.
    ''' </summary>
    Private Sub WolverineRecDev_WRD_OnProgressionChange(ByVal ReadingValue As Integer, ByVal ReadingTrackNumber As Integer, ByVal ReadingTotalTracks As Integer, ByVal ReadingDvdSection As Integer, ByVal ReadingTotalDvdSections As Integer, ByVal Writing1Value As Integer, ByVal Writing2Value As Integer, ByVal Writing1Speed As Integer) Handles WolverineRecDev.WRD_OnProgressionChange
        Console.WriteLine("WRD_OnProgressionChange: " & String.Join(" ", ReadingValue, ReadingTrackNumber, ReadingTotalTracks, ReadingDvdSection, ReadingTotalDvdSections, Writing1Value, Writing2Value, Writing1Speed))
        ' For example, if a Read project reports ReadingValue 40 and Writing1Value 0, the bar is
        ' set to 40.
        Dim Percent As Integer = If(ReadingProject, ReadingValue, Writing1Value)
        ' BeginInvoke only queues the update for the form's thread, so the reader thread goes on
        ' without waiting.
        BeginInvoke(Sub() XProgressBar.SetNewValue(Percent, Color.LimeGreen))
    End Sub

    Private Sub WolverineRecDev_WRD_OnImageNameChange(ByVal NewImageName As String) Handles WolverineRecDev.WRD_OnImageNameChange
        Console.WriteLine("WRD_OnImageNameChange: " & NewImageName)
    End Sub

    Private Sub WolverineRecDev_WRD_OnStatusChange(ByVal Status As Recorder.WRD_Status) Handles WolverineRecDev.WRD_OnStatusChange
        Console.WriteLine("WRD_OnStatusChange: " & Status.ToString())
    End Sub

    Private Sub WolverineRecDev_WRD_OnError(ByVal ErrorNumber As Integer, ByVal ErrorDescription As String, ByVal ErrorDevInfo As String) Handles WolverineRecDev.WRD_OnError
        Console.WriteLine("WRD_OnError: " & ErrorNumber & " " & ErrorDescription & " (" & ErrorDevInfo & ")")
    End Sub

End Class
