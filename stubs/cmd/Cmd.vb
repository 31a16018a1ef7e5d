''' <summary>
''' Stand-in for Windows' command interpreter, cmd.exe, for the one form WolverineRecDev uses:
''' "cmd /C PROGRAM ARGS… [> FILE]". It runs PROGRAM with ARGS, sends its output into FILE, waits,
''' and ends with its exit code.
''' </summary>
Module Cmd

    Function Main(ByVal Args() As String) As Integer
        Dim Target As Integer = Array.IndexOf(Args, ">")
        Dim Program As New Process
        Program.StartInfo.FileName = OnDisk(Args(1))
        ' Without the shell, Mono splits Arguments as a POSIX shell does, where "\" escapes.
        Program.StartInfo.Arguments = String.Join(" ", Args, 2, If(Target < 0, Args.Length, Target) - 2).Replace("\", "\\")
        Program.StartInfo.UseShellExecute = False
        Program.StartInfo.RedirectStandardOutput = Target >= 0
        Program.Start()
        If Target >= 0 Then IO.File.WriteAllText(OnDisk(Args(Target + 1)), Program.StandardOutput.ReadToEnd())
        Program.WaitForExit()
        Return Program.ExitCode
    End Function

End Module
