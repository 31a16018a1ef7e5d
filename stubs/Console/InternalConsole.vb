Imports System.Threading
''' <summary>
''' Stand-in for WolverineRecDev's internal console, CONSOLE.EXE, which is not in the source. It
''' runs one tool for the control and hands its output over through section "0" of the app
''' "WolverineRecDev" in the registry (SaveSetting/GetSetting). Keys: 0 this side's status, 1 the
''' control's status, 2 password, 3 program, 4 arguments, 6 priority class, 7 boost,
''' 8 auto-destruction, 9 whose turn it is at key 10 (Server 1, Client 2), 10 the output so far.
''' </summary>
Module InternalConsole

    Const App As String = "WolverineRecDev"
    Const Section As String = "0"
    Private ReadOnly Output As New Text.StringBuilder
    Private HandedOver As Integer

    Sub Main()
        ' The turn starts with this side. A read that meets the file half written gets "", so the
        ' turn is only ever taken as "1", never as "not 2".
        SaveSetting(App, Section, "9", "1")
        SaveSetting(App, Section, "0", "0") ' Ready
        WaitUntil(Function() Key("1") = "0") ' Password
        SaveSetting(App, Section, "0", "1") ' PasswordOk
        WaitUntil(Function() Key("1") = "1") ' Commands
        Dim Tool As New Process
        Tool.StartInfo.FileName = OnDisk(Key("3"))
        ' Without the shell, Mono splits Arguments as a POSIX shell does, where "\" escapes.
        Tool.StartInfo.Arguments = Key("4").Replace("\", "\\")
        Tool.StartInfo.UseShellExecute = False
        Tool.StartInfo.RedirectStandardOutput = True
        Dim Priority As ProcessPriorityClass = CInt(Key("6"))
        Dim Boost As Boolean = CBool(Key("7"))
        SaveSetting(App, Section, "0", "2") ' CommandsOk
        WaitUntil(Function() Key("1") = "2") ' Start
        Tool.Start()
        Tool.PriorityClass = Priority
        Tool.PriorityBoostEnabled = Boost
        SaveSetting(App, Section, "0", "3") ' StartOk
        Dim Reader As New Thread(Sub() Collect(Tool.StandardOutput))
        Reader.Start()
        SaveSetting(App, Section, "0", "4") ' Running
        ' Mono keeps the section in one file that every SaveSetting reads and writes whole, so
        ' this side writes only while the turn is its own, and hands over only new output.
        While Not Tool.HasExited
            If Key("9") = "1" AndAlso Output.Length > HandedOver Then HandOver()
            If Key("8") = "True" Then Tool.Kill()
            Thread.Sleep(50)
        End While
        Reader.Join()
        WaitUntil(Function() Key("9") = "1")
        HandOver()
        WaitUntil(Function() Key("9") = "1")
        SaveSetting(App, Section, "0", "5") ' JobDone
        ' The control reads key 0 only between turns: JobDone stays until it has handed the turn
        ' back, and a moment more.
        WaitUntil(Function() Key("9") = "1" AndAlso Key("8") = "True")
        Thread.Sleep(500)
        SaveSetting(App, Section, "0", "6") ' AutoDestructionActivated
    End Sub

    Private Function Key(ByVal Name As String) As String
        Return GetSetting(App, Section, Name, "")
    End Function

    Private Sub WaitUntil(ByVal Condition As Func(Of Boolean))
        While Not Condition()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Writes all the output so far to the box and gives the turn to the control.
    ''' </summary>
    Private Sub HandOver()
        SyncLock Output
            HandedOver = Output.Length
            SaveSetting(App, Section, "10", Output.ToString())
        End SyncLock
        SaveSetting(App, Section, "9", "2")
    End Sub

    Private Sub Collect(ByVal Stream As IO.StreamReader)
        Dim Buffer(4095) As Char
        Dim Count As Integer = Stream.Read(Buffer, 0, Buffer.Length)
        While Count > 0
            SyncLock Output
                Output.Append(Buffer, 0, Count)
            End SyncLock
            Count = Stream.Read(Buffer, 0, Buffer.Length)
        End While
    End Sub

End Module
