Imports System.IO
Imports System.Reflection
Imports Recorder = WolverineRecDev.WolverineRecDev
''' <summary>
''' WolverineRecDev's jobs through the example's form, over drives that each test lays out.
''' </summary>
Public Class WolverineRecDevTests

    ''' <summary>
    ''' xUnit builds a fresh instance for every test, so NewDrives lays out the drives again before
    ''' each one.
    ''' </summary>
    Public Sub New()
        NewDrives()
    End Sub

    <Fact>
    Public Sub LoadEndsInReadyToWork()
        ' Nothing is called on the control here, so the ReadyToWork status and the absence of
        ' WRD_OnError come from loading alone.
        Dim Printed As String = Shown(Sub(Form) Pump(100))
        Assert.Contains("WRD_OnStatusChange: ReadyToWork", Printed)
        Assert.DoesNotContain("WRD_OnError", Printed)
    End Sub

    <Fact>
    Public Sub FailedLoadEndsInCannotWorkAndTheCallsRefuse()
        ' Taking INFO.EXE out of the WOLVERINERECDEV folder makes loading fail; the Finally puts
        ' it back even when an assertion throws, so later tests load normally.
        File.Move("WOLVERINERECDEV/INFO.EXE", "INFO.EXE.AWAY")
        Try
            ' Starting from an empty array lets Assert.Null prove that WRD_GetDevices itself
            ' returned Nothing.
            Dim Devices() As Recorder.WRD_Devices = {}
            Dim Printed As String = Shown(Sub(Form)
                                              Devices = Form.WolverineRecDev.WRD_GetDevices()
                                              Form.Run({"EraseFast", "", "", "1,0,0", "", "RAW", "CACHE_AUTO_MB", "False"})
                                          End Sub)
            Assert.Equal("withGeneralFailure", LastLine(Printed))
            Assert.Contains("WRD_OnError", Printed)
            Assert.Contains("WRD_OnStatusChange: CannotWork", Printed)
            Assert.Contains("WRD_OnError: 5 Unable To Continue", Printed)
            Assert.Null(Devices)
        Finally
            File.Move("INFO.EXE.AWAY", "WOLVERINERECDEV/INFO.EXE")
        End Try
    End Sub

    <Fact>
    Public Sub AControlNeverShownIsDisposedAtOnce()
        ' The control is made and disposed on a thread of its own without ever being shown; Join
        ' must return within ten seconds, and IsBackground keeps a hung thread from holding the
        ' test process open.
        Dim Worker As New Threading.Thread(Sub() Call New Recorder().Dispose()) With {.IsBackground = True}
        Worker.Start()
        Assert.True(Worker.Join(10000))
    End Sub

    <Fact>
    Public Sub DoubleClickOnTheLogoShowsTheRelease()
        Dim Message As String = Nothing
        ' OnDoubleClick is protected, so reflection raises it on the control's first child, and
        ' MessageOf collects the text shown.
        Shown(Sub(Form) Message = MessageOf(Sub() GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form.WolverineRecDev.Controls(0), {EventArgs.Empty})))
        Assert.Equal("v2.6.0", Message)
    End Sub

    <Fact>
    Public Sub ListsTheDrives()
        Dim Devices() As Recorder.WRD_Devices = Nothing
        Shown(Sub(Form) Devices = Form.WolverineRecDev.WRD_GetDevices())
        Assert.Equal({"1,0,0", "2,0,0", "3,0,0"}, Devices.Select(Function(D) D.BusId))
        ' CompleteString holds the bus id, the name with its hyphen and the revision, while Type
        ' drops the hyphen.
        Assert.Equal("1,0,0 SIM-WRITER ONE 2.10", Devices(0).CompleteString)
        Assert.Equal("SIMWRITER ONE", Devices(0).Type)
        Assert.Equal("2.10", Devices(0).Revision)
    End Sub

    <Fact>
    Public Sub ListsTheWriters()
        Dim Writers() As Recorder.WRD_RecDevices = Nothing
        Shown(Sub(Form) Writers = Form.WolverineRecDev.WRD_GetRecDevices())
        ' 3,0,0 is listed as a drive but not as a writer, matching its CDR value of No in the next
        ' test.
        Assert.Equal({"1,0,0", "2,0,0"}, Writers.Select(Function(D) D.BusId))
        Assert.Equal("SIMWRITER TWO", Writers(1).Type)
    End Sub

    <Fact>
    Public Sub ListsTheDrivesWithTheirCapabilities()
        Dim Devices() As Recorder.WRD_DeepDevices = Nothing
        Shown(Sub(Form) Devices = Form.WolverineRecDev.WRD_GetDeepDevices())
        Assert.Equal({"1,0,0", "2,0,0", "3,0,0"}, Devices.Select(Function(D) D.BusId))
        ' The flags are checked in declaration order for the first drive; SPEED and CACHE are
        ' numbers carried as strings.
        Assert.Equal({"Yes", "Yes", "Yes", "Yes", "No", "Yes", "Yes", "No", "Yes", "Yes", "Yes", "40", "1024"}, {Devices(0).CDR, Devices(0).CDRW, Devices(0).DVDROM, Devices(0).DVDR, Devices(0).DVDRAM, Devices(0).DVDplusR, Devices(0).DVDplusRW, Devices(0).DVDDualLayer, Devices(0).READ, Devices(0).SAO, Devices(0).DAO, Devices(0).SPEED, Devices(0).CACHE})
        Assert.Equal({"No", "Yes"}, {Devices(2).CDR, Devices(2).READ})
    End Sub

    <Fact>
    Public Sub TakesTheBusIdOutOfEveryListedCompleteString()
        Dim Ids As New List(Of String)
        Shown(Sub(Form)
                  With Form.WolverineRecDev
                      ' All three listings are joined, 3 + 2 + 3 entries, so eight ids come back
                      ' in the same order.
                      For Each Listed As String In .WRD_GetDevices().Select(Function(D) D.CompleteString).Concat(.WRD_GetRecDevices().Select(Function(D) D.CompleteString)).Concat(.WRD_GetDeepDevices().Select(Function(D) D.CompleteString))
                          Ids.Add(.WRD_GetDeviceId(Listed))
                      Next
                  End With
              End Sub)
        Assert.Equal({"1,0,0", "2,0,0", "3,0,0", "1,0,0", "2,0,0", "1,0,0", "2,0,0", "3,0,0"}, Ids)
    End Sub

    <Fact>
    Public Sub AStringWithNoSpaceGivesNoBusId()
        Dim Id As String = ""
        ' Id starts as an empty string, so Assert.Null shows the call returned Nothing for a
        ' string with no space.
        Dim Printed As String = Shown(Sub(Form) Id = Form.WolverineRecDev.WRD_GetDeviceId("1,0,0"))
        Assert.Null(Id)
        Assert.Contains("WRD_OnError: 5 Cannot get the BUS ID from the CompleteString.", Printed)
    End Sub

    <Fact>
    Public Sub ReadsTheLayoutOfADisc()
        Insert("3,0,0", True, "Audio", "Mode1")
        Dim Rows() As Recorder.WRD_DiscStructure = Nothing
        Shown(Sub(Form) Rows = Form.WolverineRecDev.WRD_GetDiscStructure("3,0,0"))
        ' Two tracks give three rows, and the last row has an empty Session.
        Assert.Equal(3, Rows.Length)
        With Rows(0)
            Assert.Equal({"1", "01", "Audio", "0", "00:02:00", "229", "Yes"}, { .Session, .Track, .TrackType, .LbaStart, .MsfStart, .SizeKb, .CopyAllowed})
            ' MsfLenght of 00:04:00 is the 300-sector lead-out at 75 frames a second, with no
            ' offset added.
            Assert.Equal({"0", "0", "0", "Yes", "1", "2", "300", "00:04:00"}, { .FreeSectors, .FreeDataMB, .FreeAudioVideoMB, .TocValic, .NrSessions, .NrTracks, .LeadOutStart, .MsfLenght})
            Assert.Equal(1, .DiscType)
            Assert.True(.UnitReady)
            Assert.False(.DiscIsEmpty)
        End With
        ' The figures agree with CD rules: LBA 100 plus the 150-frame offset is 250 frames, or
        ' 00:03:25; 100 audio sectors × 2352 / 1024 truncates to 229; the 200 Mode1 sectors from
        ' 100 to lead-out 300 × 2048 / 1024 give 400.
        Assert.Equal({"02", "Mode1", "100", "00:03:25", "400"}, {Rows(1).Track, Rows(1).TrackType, Rows(1).LbaStart, Rows(1).MsfStart, Rows(1).SizeKb})
        Assert.Equal("", Rows(2).Session)
    End Sub

    <Fact>
    Public Sub TellsABlankDiscAndAnEmptyDrive()
        Insert("1,0,0", False)
        Dim Blank() As Recorder.WRD_DiscStructure = Nothing
        Dim Empty() As Recorder.WRD_DiscStructure = Nothing
        Shown(Sub(Form)
                  Blank = Form.WolverineRecDev.WRD_GetDiscStructure("1,0,0")
                  Empty = Form.WolverineRecDev.WRD_GetDiscStructure("2,0,0")
              End Sub)
        ' The 1000 free sectors agree with the MB figures: 1000 × 2048 bytes is under 2 MiB,
        ' giving 1, and 1000 × 2352 is over 2 MiB, giving 2.
        Assert.True(Blank(0).DiscIsEmpty)
        Assert.True(Blank(0).UnitReady)
        Assert.Equal({"1000", "1", "2", "0"}, {Blank(0).FreeSectors, Blank(0).FreeDataMB, Blank(0).FreeAudioVideoMB, Blank(0).NrTracks})
        ' A drive with nothing inserted reports not ready and is not taken for an empty disc.
        Assert.False(Empty(0).UnitReady)
        Assert.False(Empty(0).DiscIsEmpty)
    End Sub

End Class
