Imports System.IO
''' <summary>
''' Part of the stand-ins (stubs/): they take Windows paths as Windows does, with "\" as separator
''' and names matched without regard to case, on a file system that is case-sensitive.
''' </summary>
Friend Module WindowsPath

    ''' <summary>
    ''' The path with "/" as separator and each name that is on disk in the case it has there.
    ''' Example: "WolverineRecDev\Grab.exe" gives "WOLVERINERECDEV/GRAB.EXE". Names not found are
    ''' kept as given, so a file still to be made keeps its name.
    ''' </summary>
    Function OnDisk(ByVal WindowsName As String) As String
        Dim Parts() As String = WindowsName.Replace("\", "/").Split("/"c)
        Dim Result As String = Nothing
        For Each Part As String In Parts
            Dim Folder As String = If(Result Is Nothing, ".", If(Result = "", "/", Result))
            If Part <> "" AndAlso Directory.Exists(Folder) Then
                For Each Entry As String In Directory.GetFileSystemEntries(Folder)
                    If String.Equals(Path.GetFileName(Entry), Part, StringComparison.OrdinalIgnoreCase) Then
                        Part = Path.GetFileName(Entry)
                        Exit For
                    End If
                Next
            End If
            Result = If(Result Is Nothing, Part, Result & "/" & Part)
        Next
        Return Result
    End Function

End Module
