Imports System.Runtime.InteropServices
''' <summary>
''' Stand-in for the Windows Script Runtime's FileSystemObject (a COM class that this machine
''' lacks), with the members WolverineRecDev calls. There are no 8.3 names here, so ShortPath is the
''' path as it stands on disk.
''' </summary>
<ComVisible(True), ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    Public Function FileExists(ByVal FileSpec As String) As Boolean
        Return IO.File.Exists(OnDisk(FileSpec))
    End Function

    Public Function GetFile(ByVal FilePath As String) As File
        Return New File(OnDisk(FilePath).Replace("/", "\"))
    End Function

    Public Function OpenTextFile(ByVal FileName As String) As TextStream
        Return New TextStream(New IO.StreamReader(OnDisk(FileName)))
    End Function

End Class

Public Class File

    Public ReadOnly Property ShortPath As String

    Friend Sub New(ByVal ShortPath As String)
        Me.ShortPath = ShortPath
    End Sub

End Class

Public Class TextStream

    Private ReadOnly Reader As IO.StreamReader

    Friend Sub New(ByVal Reader As IO.StreamReader)
        Me.Reader = Reader
    End Sub

    Public ReadOnly Property AtEndOfStream As Boolean
        Get
            Return Reader.EndOfStream
        End Get
    End Property

    Public Function ReadLine() As String
        Return Reader.ReadLine()
    End Function

    Public Sub Close()
        Reader.Close()
    End Sub

End Class
