Imports System.IO
Imports System.Text.RegularExpressions
''' <summary>
''' WRD_ExecuteProject's jobs through the example, each on input the test makes. All but Finalize
''' and EraseFast run their tool through the console stand-in.
''' </summary>
Public Class ProjectTests

    ''' <summary>
    ''' xUnit builds a fresh instance for every test, so NewDrives runs before each one and no test
    ''' sees drives, discs or images left by another.
    ''' </summary>
    Public Sub New()
        NewDrives()
    End Sub

    ''' <summary>
    ''' Reads a closed disc holding an Audio and a Mode1 track from 3,0,0 into disc_one, so the
    ''' write tests have a .xmd image to burn and a source disc to compare the copy with.
    ''' </summary>
    Private Shared Function ReadImage() As String
        Insert("3,0,0", True, "Audio", "Mode1")
        ' The name is given with a space, and ReadsACdImage shows the image then appears as
        ' disc_one, with an underscore.
        Return Example("Read", "..\images\disc one", "3,0,0", "", "", "RAW", "CACHE_AUTO_MB", "False")
    End Function

    <Fact>
    Public Sub ReadsACdImage()
        Insert("3,0,0", True, "Audio", "Audio", "Mode1")
        Dim Shown As Integer
        ' Run goes through the form here rather than Example, so the bar's Value can be read in
        ' the same callback, right after the job ends.
        Dim Printed As String = Host.Shown(Sub(Form)
                                               Form.Run({"Read", "..\images\disc one", "3,0,0", "", "", "RAW", "CACHE_AUTO_MB", "False"})
                                               Shown = Form.XProgressBar.Value
                                           End Sub)
        Assert.Equal("withSuccess", LastLine(Printed))
        ' The example's XProgressBar follows the reading percentage: 100 lights dot 101.
        Assert.Equal(101, Shown)
        Assert.Contains("WRD_OnImageNameChange: ..\images\disc_one", Printed)
        Assert.Contains("WRD_OnProgressionChange: 100 3 3 0 0 0 0 0", Printed)
        ' The .xmf lands in the images folder and nowhere else, as the assertion after the next
        ' one checks.
        Assert.Equal(600, New FileInfo(Images & "disc_one.xmf").Length)
        Assert.True(File.Exists(Images & "disc_one.xmd"))
        Assert.False(File.Exists("../disc_one.xmf"))
    End Sub

    <Fact>
    Public Sub ReadsADvdImage()
        Insert("3,0,0", True, "Mode1")
        ' A Mode1 track laid down by Insert holds 100 'A' characters, so the DVD image holds
        ' exactly that text, as the ISO and Finalize tests also expect.
        Dim Printed As String = Example("ReadDVD", "..\images\movie", "3,0,0", "", "", "NORAW_DVD", "CACHE_AUTO_MB", "False")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Contains("WRD_OnProgressionChange: 100 0 0 0 0 0 0 0", Printed)
        Assert.Equal(New String("A"c, 100), File.ReadAllText(Images & "movie.dvd"))
    End Sub

    <Fact>
    Public Sub ReadsAnIsoImage()
        Insert("3,0,0", True, "Mode1")
        Dim Printed As String = Example("ReadISO", "..\images\movie", "3,0,0", "", "", "NORAW_ISO", "CACHE_AUTO_MB", "False")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Equal(New String("A"c, 100), File.ReadAllText(Images & "movie.iso"))
    End Sub

    <Fact>
    Public Sub WritesACdImageThatWasRead()
        ReadImage()
        Insert("1,0,0", False)
        Dim Printed As String = Example("Write", "..\images\disc_one.xmd", "", "1,0,0", "", "RAW", "CACHE_32_MB", "False")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Contains("WRD_OnProgressionChange: 0 0 0 0 0 100 0 0", Printed)
        ' The copy must hold the source's tracks but not its trailing CLOSED=, so this RAW write
        ' from an image is expected to leave the disc open, unlike the DVD and ISO writes below.
        Assert.Equal(DiscIn("3,0,0"), DiscIn("1,0,0") & " CLOSED=")
    End Sub

    <Fact>
    Public Sub WritesADvdImage()
        ' The image is plain text written straight to disk, so the disc afterwards holds exactly
        ' that text as one closed Mode1 track.
        File.WriteAllText(Images & "movie.dvd", "DVD DATA")
        Insert("1,0,0", False)
        Dim Printed As String = Example("WriteDVD", "..\images\movie.dvd", "", "1,0,0", "", "NORAW_DVD", "CACHE_AUTO_MB", "False")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Contains("WRD_OnProgressionChange: 0 0 0 0 0 100 0 0", Printed)
        Assert.Equal("01.Mode1=DVD DATA CLOSED=", DiscIn("1,0,0"))
    End Sub

    <Fact>
    Public Sub WritesAnIsoImage()
        File.WriteAllText(Images & "disc.iso", "ISO DATA")
        Insert("1,0,0", False)
        Dim Printed As String = Example("WriteISO", "..\images\disc.iso", "", "1,0,0", "", "NORAW_ISO", "CACHE_AUTO_MB", "False")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Equal("01.Mode1=ISO DATA CLOSED=", DiscIn("1,0,0"))
    End Sub

    <Fact>
    Public Sub WritesTwoDiscsAtOnce()
        ReadImage()
        Insert("1,0,0", False)
        Insert("2,0,0", False)
        ' Both writers are named, and the progress line expects 100 in the sixth and seventh
        ' fields, where one-writer jobs leave the seventh at 0.
        Dim Printed As String = Example("DualWrite", "..\images\disc_one.xmd", "", "1,0,0", "2,0,0", "RAW", "CACHE_AUTO_MB", "False")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Contains("WRD_OnProgressionChange: 0 0 0 0 0 100 100 0", Printed)
        Assert.Equal(DiscIn("3,0,0"), DiscIn("1,0,0") & " CLOSED=")
        ' The second disc must match the first exactly, so both copies come out equally open.
        Assert.Equal(DiscIn("1,0,0"), DiscIn("2,0,0"))
    End Sub

    <Fact>
    Public Sub ErasesADisc()
        Insert("1,0,0", True, "Audio")
        ' EraseFast takes no image path and reads its drive from the first writer slot; a disc
        ' inserted with True is left with no content at all.
        Assert.Equal("withSuccess", LastLine(Example("EraseFast", "", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        Assert.Equal("", DiscIn("1,0,0"))
    End Sub

    <Fact>
    Public Sub EraseTellsABlankDiscAndAnEmptyDrive()
        Insert("1,0,0", False)
        ' A disc inserted with False and no tracks counts as blank and is refused with
        ' withAlreadyFinalizedOrEmpty, while 2,0,0, which got no Insert, fails earlier with
        ' withUnitReadyFailed.
        Assert.Equal("withAlreadyFinalizedOrEmpty", LastLine(Example("EraseFast", "", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        Assert.Equal("withUnitReadyFailed", LastLine(Example("EraseFast", "", "", "2,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
    End Sub

    <Fact>
    Public Sub FinalizesADisc()
        ' Inserted with False, the disc is open; finalizing appends CLOSED= and leaves the Audio
        ' track's 100 'A' characters in place.
        Insert("1,0,0", False, "Audio")
        Assert.Equal("withSuccess", LastLine(Example("Finalize", "", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        Assert.Equal("01.Audio=" & New String("A"c, 100) & " CLOSED=", DiscIn("1,0,0"))
    End Sub

    <Fact>
    Public Sub FinalizeTellsAClosedDiscAndAnEmptyDrive()
        Insert("1,0,0", True, "Audio")
        ' The same disc inserted with True is already closed, so Finalize refuses it with the
        ' status EraseFast gives a blank disc.
        Assert.Equal("withAlreadyFinalizedOrEmpty", LastLine(Example("Finalize", "", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        Assert.Equal("withUnitReadyFailed", LastLine(Example("Finalize", "", "", "2,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
    End Sub

    <Fact>
    Public Sub WritesMusicAndFinalizesOnlyWhenAsked()
        File.WriteAllText(Images & "song.wav", "la la la")
        Insert("1,0,0", False)
        Insert("2,0,0", False)
        ' The final argument True asks for the disc to be closed; the second run below passes
        ' False, and its disc ends without CLOSED=.
        Dim Printed As String = Example("WriteMusic", "..\images\song.wav", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "True")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Contains("WRD_OnProgressionChange: 0 0 0 0 0 100 0 0", Printed)
        Assert.Equal("01.Audio=la la la CLOSED=", DiscIn("1,0,0"))
        Assert.Equal("withSuccess", LastLine(Example("WriteMusic", "..\images\song.wav", "", "2,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        Assert.Equal("01.Audio=la la la", DiscIn("2,0,0"))
    End Sub

    <Fact>
    Public Sub WritesAListOfSongsReportingEachSong()
        NewDrives(4)
        File.WriteAllText(Images & "one.wav", "one")
        File.WriteAllText(Images & "two.wav", "two")
        File.WriteAllLines(Images & "songs.txt", {"..\images\one.wav", "..\images\two.wav"})
        Insert("1,0,0", False)
        ' The two arguments after the flag name the songs in the order the list file gives them.
        Dim Printed As String = Example("WriteAdvancedMusic", "..\images\songs.txt", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False", "one.wav", "two.wav")
        Assert.Equal("withSuccess", LastLine(Printed))
        ' Part-way progress must show in the sixth field as a multiple of ten below 100, before
        ' the final line, which reads 1 in the seventh field.
        Assert.Matches(New Regex("WRD_OnProgressionChange: 0 0 0 0 0 [1-9]0 0 0"), Printed)
        Assert.Contains("WRD_OnProgressionChange: 0 0 0 0 0 100 1 0", Printed)
        ' Each listed song becomes its own Audio track, numbered in list order, and the disc is
        ' closed.
        Assert.Equal("01.Audio=one 02.Audio=two CLOSED=", DiscIn("1,0,0"))
    End Sub

    <Fact>
    Public Sub WritesFilesAsOneDataTrack()
        File.WriteAllText(Images & "a.txt", "first ")
        File.WriteAllText(Images & "b.txt", "second")
        File.WriteAllLines(Images & "files.txt", {"..\images\a.txt", "..\images\b.txt"})
        Insert("1,0,0", False)
        ' The listed files are joined into a single Mode1 track in list order; "first " keeps its
        ' trailing space, so the track reads "first second".
        Dim Printed As String = Example("WriteData", "..\images\files.txt", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False")
        Assert.Equal("withSuccess", LastLine(Printed))
        Assert.Contains("WRD_OnProgressionChange: 0 0 0 0 0 100 0 0", Printed)
        Assert.Equal("01.Mode1=first second CLOSED=", DiscIn("1,0,0"))
    End Sub

    <Fact>
    Public Sub StopEndsARunningProjectAndItsConsole()
        NewDrives(1)
        Insert("3,0,0", True, "Audio", "Audio", "Audio")
        Dim Took As Stopwatch = Stopwatch.StartNew()
        Dim Printed As String = Shown(Sub(Form)
                                          Dim Stopped As Boolean
                                          ' Only the first progress event acts: BeginInvoke queues
                                          ' the Stop click to run on the form's thread after the
                                          ' handler returns, and the flag keeps later events from
                                          ' queuing more clicks.
                                          AddHandler Form.WolverineRecDev.WRD_OnProgressionChange, Sub()
                                                                                                      If Not Stopped Then Form.BeginInvoke(Sub() Form.StopButton.PerformClick())
                                                                                                      Stopped = True
                                                                                                  End Sub
                                          Form.Run({"Read", "..\images\disc one", "3,0,0", "", "", "RAW", "CACHE_AUTO_MB", "False"})
                                      End Sub)
        ' Reading all three tracks takes thirteen seconds at this speed.
        Assert.InRange(Took.ElapsedMilliseconds, 0, 9000)
        Assert.Equal("withGeneralFailure", LastLine(Printed))
        ' GetSetting reads the value saved under the WolverineRecDev application, section 0, key
        ' 0, and the stopped job must leave it at 6 and keep no partial image.
        Assert.Equal("6", GetSetting("WolverineRecDev", "0", "0"))
        Assert.False(File.Exists(Images & "disc_one.xmd"))
    End Sub

    <Fact>
    Public Sub ProjectsReportWhatWentWrong()
        ' x.xmd and x.xmf form a small image the later writes can open, so the failures that
        ' follow come from the drives and not from the file.
        File.WriteAllText(Images & "x.xmd", "Audio" & vbTab & "3")
        File.WriteAllText(Images & "x.xmf", "abc")
        Insert("2,0,0", False)
        ' Only 2,0,0 holds a disc, so reading 3,0,0 fails at the unit check.
        Assert.Equal("withUnitReadyFailed", LastLine(Example("Read", "..\images\disc one", "3,0,0", "", "", "RAW", "CACHE_AUTO_MB", "False")))
        ' The image read fine, but its folder is not there to move it into.
        Insert("3,0,0", True, "Mode1")
        Assert.Equal("withGeneralFailure", LastLine(Example("ReadISO", "..\no folder\movie", "3,0,0", "", "", "NORAW_ISO", "CACHE_AUTO_MB", "False")))
        ' An image that does not exist is reported as corrupted, and the failed write must not
        ' create it.
        Assert.Equal("withCorruptedImageFile", LastLine(Example("Write", "..\images\missing.xmd", "", "2,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        ' 1,0,0 got no Insert in this test, so the write fails at the unit check.
        Assert.Equal("withUnitReadyFailed", LastLine(Example("Write", "..\images\x.xmd", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        ' 3,0,0 now holds a disc inserted with True, and the write refuses it with
        ' withUnableToBurn.
        Assert.Equal("withUnableToBurn", LastLine(Example("Write", "..\images\x.xmd", "", "3,0,0", "", "RAW", "CACHE_AUTO_MB", "False")))
        Assert.False(File.Exists(Images & "missing.xmd"))
    End Sub

End Class
