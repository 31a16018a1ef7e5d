Imports System.IO
Imports System.Threading
''' <summary>
''' Stand-in for the command-line CD/DVD tools that WolverineRecDev runs from its WOLVERINERECDEV
''' folder, and for the drives they drive, which this machine lacks. One program, installed under
''' the eleven upper-case names (BUS.EXE, INFO.EXE, GRAB.EXE, …), acts by the name it was started
''' under. Each drive is a folder in DRIVES beside it, named after its bus ID:
'''   DEVICE        one line: type, revision, then CDR … CACHE as BUS /PROP lists them, tab-separated
'''   DISC          the disc in the drive; without it the drive is empty
'''   DISC\MEDIA    one line: disc type number, its name, capacity in sectors, tab-separated
'''   DISC\NN.TYPE  one file a track, TYPE Audio or Mode1, one byte a sector; none on a blank disc
'''   DISC\CLOSED   the disc is finalized
''' </summary>
Module DiscTools

    Private ReadOnly Drives As String = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location), "DRIVES")

    Private Structure Track
        Dim Name As String
        Dim Type As String
        Dim Bytes As Byte()
    End Structure

    Sub Main(ByVal Args() As String)
        Dim Id As String = Argument(Args, "/ID=")
        Select Case Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location).ToUpperInvariant()
            Case "BUS"
                Bus(Args)
            Case "INFO"
                Info(Id)
            Case "GRAB"
                Read(Id, Files(Args)(0), True)
            Case "DISK2DVD"
                Read(Id, Files(Args)(0), False)
            Case "BURN"
                If Argument(Args, "/REG=") IsNot Nothing Then
                    ' The tool suite's registration is never granted here.
                    Console.WriteLine("Registration refused")
                Else
                    Burn(ImageTracks(Files(Args)(0)), Args, False, False)
                End If
            Case "DVD2DISK"
                Burn(FileTracks(Files(Args), "Mode1"), Args, False, False)
            Case "AUDIO2DISK"
                Burn(FileTracks(Files(Args), "Audio"), Args, True, True)
            Case "COPY2DISK"
                ' "in=@LIST LABEL …": the volume label is not kept.
                Burn(FileTracks(Files(Args.Take(1).ToArray()), "Mode1"), Args, False, True)
            Case "FINALIZE"
                Close(Id)
            Case "ERASE"
                Blank(Id)
        End Select
    End Sub

    ''' <summary>
    ''' The value of a switch such as "/ID=", or Nothing.
    ''' </summary>
    Private Function Argument(ByVal Args() As String, ByVal Switch As String) As String
        Dim Found As String = Args.FirstOrDefault(Function(A) A.StartsWith(Switch, StringComparison.OrdinalIgnoreCase))
        Return If(Found Is Nothing, Nothing, Found.Substring(Switch.Length))
    End Function

    ''' <summary>
    ''' The arguments that are no switches. "@LIST" and "in=@LIST" stand for the lines of LIST.
    ''' </summary>
    Private Function Files(ByVal Args() As String) As List(Of String)
        Dim Result As New List(Of String)
        For Each A As String In Args.Where(Function(X) Not X.StartsWith("/"))
            If A.StartsWith("@") OrElse A.StartsWith("in=@") Then
                Result.AddRange(File.ReadAllLines(OnDisk(A.Substring(A.IndexOf("@") + 1))).Where(Function(L) L.Trim() <> ""))
            Else
                Result.Add(A)
            End If
        Next
        Return Result
    End Function

    Private Function Device(ByVal Id As String) As String()
        Return File.ReadAllText(Path.Combine(Drives, Id, "DEVICE")).TrimEnd().Split(vbTab)
    End Function

    ''' <summary>
    ''' CDR, CDRW, DVDR, DVDRAM, DVDplusR or DVDplusRW make a writer.
    ''' </summary>
    Private Function Writes(ByVal Id As String) As Boolean
        Return {2, 3, 5, 6, 7, 8}.Any(Function(C) Device(Id)(C) = "Yes")
    End Function

    Private Function Disc(ByVal Id As String) As String
        Return Path.Combine(Drives, Id, "DISC")
    End Function

    Private Function Tracks(ByVal Id As String) As String()
        Return Directory.GetFiles(Disc(Id)).Where(Function(F) Path.GetExtension(F) <> "").OrderBy(Function(F) F, StringComparer.Ordinal).ToArray()
    End Function

    Private Function Closed(ByVal Id As String) As Boolean
        Return File.Exists(Path.Combine(Disc(Id), "CLOSED"))
    End Function

    ''' <summary>
    ''' Milliseconds a tenth of a track takes, from the drive's SPEED column.
    ''' </summary>
    Private Function StepTime(ByVal Id As String) As Integer
        Return 400 \ CInt(Device(Id)(13))
    End Function

    Private Sub Bus(ByVal Args() As String)
        For Each Folder As String In Directory.GetDirectories(Drives).OrderBy(Function(F) F, StringComparer.Ordinal)
            Dim Id As String = Path.GetFileName(Folder)
            Dim Columns() As String = Device(Id)
            If Args.Contains("/REC") AndAlso Not Writes(Id) Then Continue For
            If Args.Contains("/PROP") Then
                Console.WriteLine(Id & vbTab & String.Concat(Columns.Select(Function(C) C & vbTab)))
            Else
                Console.WriteLine(Id & vbTab & Columns(0) & vbTab & Columns(1))
            End If
        Next
    End Sub

    Private Function Capacity(ByVal Sectors As Long) As String
        Return Sectors & " free sectors, " & Sectors * 2048 \ 1048576 & " MB data, " & Sectors * 2352 \ 1048576 & " MB audio/video"
    End Function

    ''' <summary>
    ''' Minutes, seconds and frames of a sector count, 75 frames a second.
    ''' </summary>
    Private Function Msf(ByVal Sectors As Long) As String
        Return Format(Sectors \ 4500, "00") & ":" & Format(Sectors \ 75 Mod 60, "00") & ":" & Format(Sectors Mod 75, "00")
    End Function

    Private Sub Info(ByVal Id As String)
        If Not Directory.Exists(Disc(Id)) Then
            Console.WriteLine("TestUnitReady() failed")
            Return
        End If
        Dim Media() As String = File.ReadAllText(Path.Combine(Disc(Id), "MEDIA")).TrimEnd().Split(vbTab)
        Dim OnDisc() As String = Tracks(Id)
        Dim Used As Long = OnDisc.Sum(Function(T) New FileInfo(T).Length)
        Console.WriteLine("The inserted disc type " & Media(0) & " (" & Media(1) & ")")
        If Used = 0 Then
            Console.WriteLine("The inserted disc is empty !")
            Console.WriteLine("Its capacity is " & Capacity(CLng(Media(2))))
            Return
        End If
        Console.WriteLine("Disc capacity is " & Capacity(If(Closed(Id), 0, CLng(Media(2)) - Used)))
        Console.WriteLine("DiscInfo:: TOC valid: " & If(Closed(Id), "Yes", "No") & ", Number of Sessions: 1, Number of Tracks: " & OnDisc.Length)
        Dim Lba As Long = 0
        For Each T As String In OnDisc
            Dim Length As Long = New FileInfo(T).Length
            Dim Type As String = Path.GetExtension(T).Substring(1)
            Dim SectorSize As Integer = If(Type = "Audio", 2352, 2048)
            Console.WriteLine(String.Join(vbTab, "1", Path.GetFileNameWithoutExtension(T), Type, SectorSize, Lba, Lba + Length - 1, Msf(Lba + 150), Length * SectorSize \ 1024, "4ch:", "No", "PreEmph:", "No", "Copy:", "Yes", "ISRC:", "-"))
            Lba += Length
        Next
        Console.WriteLine("Leadout starts at LBA " & Lba)
        Console.WriteLine("Total MSF-Length of the disc is " & Msf(Lba))
    End Sub

    ''' <summary>
    ''' GRAB makes IMAGE.xmd, the track list, and IMAGE.xmf, the tracks' bytes; DISK2DVD makes the
    ''' one file it is given, the tracks' bytes.
    ''' </summary>
    Private Sub Read(ByVal Id As String, ByVal Image As String, ByVal CdImage As Boolean)
        If Not Directory.Exists(Disc(Id)) Then
            Console.WriteLine("Exiting with failure code 524319")
            Return
        End If
        Dim Source() As String = Tracks(Id)
        If Source.Length = 0 Then
            Console.WriteLine("The inserted disc is empty !")
            Console.WriteLine("Exiting with failure")
            Return
        End If
        Dim Pause As Integer = StepTime(Id)
        Using Data As FileStream = File.Create(OnDisk(Image) & If(CdImage, ".xmf", ""))
            For Index As Integer = 0 To Source.Length - 1
                For Percent As Integer = 0 To 100 Step 10
                    Console.WriteLine("Processing track " & Index + 1 & " of " & Source.Length & ", completed: " & Percent & "%")
                    Thread.Sleep(Pause)
                Next
                Dim Bytes() As Byte = File.ReadAllBytes(Source(Index))
                Data.Write(Bytes, 0, Bytes.Length)
            Next
        End Using
        If CdImage Then File.WriteAllLines(OnDisk(Image) & ".xmd", Source.Select(Function(T) Path.GetExtension(T).Substring(1) & vbTab & New FileInfo(T).Length))
        Console.WriteLine("Exiting with success")
    End Sub

    ''' <summary>
    ''' The tracks of an image that GRAB made, from its .xmd and the .xmf beside it; Nothing when
    ''' they are not there.
    ''' </summary>
    Private Function ImageTracks(ByVal Image As String) As List(Of Track)
        Dim Layout As String = OnDisk(Image)
        Dim Data As String = OnDisk(Path.ChangeExtension(Image, ".xmf"))
        If Not File.Exists(Layout) OrElse Not File.Exists(Data) Then
            Console.WriteLine(Image & " could not be opened - does it exist ?")
            Return Nothing
        End If
        Dim Result As New List(Of Track)
        Using Stream As FileStream = File.OpenRead(Data)
            For Each Line As String In File.ReadAllLines(Layout)
                Dim Columns() As String = Line.Split(vbTab)
                Dim Bytes(CInt(Columns(1)) - 1) As Byte
                Stream.Read(Bytes, 0, Bytes.Length)
                Result.Add(New Track With {.Name = Image, .Type = Columns(0), .Bytes = Bytes})
            Next
        End Using
        Return Result
    End Function

    ''' <summary>
    ''' One track a file for audio; data files go together into one track. Nothing when a file is
    ''' not there.
    ''' </summary>
    Private Function FileTracks(ByVal Names As IEnumerable(Of String), ByVal Type As String) As List(Of Track)
        Dim Result As New List(Of Track)
        For Each Name As String In Names
            If Not File.Exists(OnDisk(Name)) Then
                Console.WriteLine(Name & " could not be opened - does it exist ?")
                Return Nothing
            End If
            Dim Bytes() As Byte = File.ReadAllBytes(OnDisk(Name))
            If Type = "Audio" OrElse Result.Count = 0 Then
                Result.Add(New Track With {.Name = Name, .Type = Type, .Bytes = Bytes})
            Else
                Result(0) = New Track With {.Name = Name, .Type = Type, .Bytes = Result(0).Bytes.Concat(Bytes).ToArray()}
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Writes the tracks to the disc in /ID, and in /ID2 as well when given, printing "p%" (with two
    ''' writers "1:p% 2:p%") as each track goes, and closes the disc with /FINALIZE.
    ''' </summary>
    Private Sub Burn(ByVal Source As List(Of Track), ByVal Args() As String, ByVal Announce As Boolean, ByVal Synchronize As Boolean)
        If Source Is Nothing Then
            Console.WriteLine("Exiting with failure")
            Return
        End If
        Dim Writers() As String = {Argument(Args, "/ID="), Argument(Args, "/ID2=")}.Where(Function(W) W IsNot Nothing).ToArray()
        For Each Id As String In Writers
            If Not Writes(Id) Then
                Console.WriteLine("This device is unable to burn")
                Console.WriteLine("Exiting with failure")
                Return
            End If
            If Not Directory.Exists(Disc(Id)) Then
                Console.WriteLine("Exiting with failure code 524288")
                Return
            End If
            If Closed(Id) Then
                Console.WriteLine("The inserted disc is closed")
                Console.WriteLine("Exiting with failure")
                Return
            End If
        Next
        Dim Pause As Integer = Writers.Max(Function(W) StepTime(W))
        For Each T As Track In Source
            If Announce Then Console.WriteLine("Writing " & T.Name)
            For Percent As Integer = 0 To 100 Step 10
                Console.WriteLine(If(Writers.Length = 1, Percent & "%", "1:" & Percent & "% 2:" & Percent & "%"))
                Thread.Sleep(Pause)
            Next
            For Each Id As String In Writers
                File.WriteAllBytes(Path.Combine(Disc(Id), Format(Tracks(Id).Length + 1, "00") & "." & T.Type), T.Bytes)
            Next
        Next
        If Synchronize Then Console.WriteLine("SYNCHRONIZE_CACHE_BEGIN")
        If Args.Contains("/FINALIZE") Then
            For Each Id As String In Writers
                File.WriteAllText(Path.Combine(Disc(Id), "CLOSED"), "")
            Next
        End If
        Console.WriteLine("Exiting with success")
    End Sub

    Private Sub Close(ByVal Id As String)
        If Not Directory.Exists(Disc(Id)) Then
            Console.WriteLine("Exiting with failure code 524319")
        ElseIf Tracks(Id).Length = 0 OrElse Closed(Id) Then
            Console.WriteLine("There was no incomplete session found")
        Else
            File.WriteAllText(Path.Combine(Disc(Id), "CLOSED"), "")
            Console.WriteLine("Exiting with success")
        End If
    End Sub

    Private Sub Blank(ByVal Id As String)
        If Not Directory.Exists(Disc(Id)) Then
            Console.WriteLine("TestUnitReady() failed")
        ElseIf Tracks(Id).Length = 0 Then
            Console.WriteLine("The inserted disc is empty already")
        Else
            For Each T As String In Tracks(Id)
                File.Delete(T)
            Next
            File.Delete(Path.Combine(Disc(Id), "CLOSED"))
            Console.WriteLine("Exiting with success")
        End If
    End Sub

End Module
