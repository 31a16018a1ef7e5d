Imports System.IO
Imports System.Threading
Public Class WolverineRecDev
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' In WriteAdvancedMusic projects, Writing2Value carries the current song index from Songs
    ''' rather than a second writer's percentage. Handlers may run on the console reader thread.
    ''' </summary>
    Public Event WRD_OnProgressionChange(ByVal ReadingValue As Integer, ByVal ReadingTrackNumber As Integer, ByVal ReadingTotalTracks As Integer, ByVal ReadingDvdSection As Integer, ByVal ReadingTotalDvdSections As Integer, ByVal Writing1Value As Integer, ByVal Writing2Value As Integer, ByVal Writing1Speed As Integer)
    ''' <summary>
    ''' Raised for read projects, carrying the path after spaces in the file name have become
    ''' underscores.
    ''' </summary>
    Public Event WRD_OnImageNameChange(ByVal NewImageName As String)
    Public Event WRD_OnStatusChange(ByVal Status As WRD_Status)
    Public Event WRD_OnError(ByVal ErrorNumber As Integer, ByVal ErrorDescription As String, ByVal ErrorDevInfo As String)

    Dim myAppName As String = "WolverineRecDev"
    Dim myAppRelease As String = "v2.6.0"
    Dim myAppReleaseDate As String = "01-November-2005"
    Public AppRelease As String = "v2.6.0"

    Public WorkingMode As WorkingModeEnum

    Dim myCommand As String
    Dim myFreeFile As Integer
    Dim myBox As String = New String(Chr(0), 32768)
    Dim myStatus As WRD_Status = WRD_Status.CannotWork
    Dim MyDir As String
    Dim TempDir As String
    Dim EngineDir As String
    Dim WinDir As String
    Dim myApp As String = "WolverineRecDev"

    'Special Temporary Files Create to Avoid Auto Naming From Read/Write Processes
    Friend temp_FileName As String
    Friend temp_FolderName As String
    Friend temp_DriveName As String
    Friend temp_OneFileName As String
    Friend temp_TwoFileName As String
    Friend temp_ThreeFileName As String
    Friend temp_FourFileName As String
    '----------------------------------------------------------

    'Wolverine Paths
    Dim EnginePath As String
    Dim RealEnginePath As String
    Dim ReadPath As String
    Dim ReadDvdPath As String
    Dim WritePath As String
    Dim WriteDvdPath As String
    Dim WriteMusicPath As String
    Dim WriteDataPath As String
    Dim BusPath As String
    Dim TrayPath As String
    Dim InfoPath As String
    Dim FinalizePath As String
    Dim ErasePath As String
    Dim AspiPath As String
    Dim RecDevPath As String
    Dim SoftCorePath As String
    Dim ConsolePath As String
    Dim ExpandPath As String
    Dim TempFolder As String

    'Internal Console Codes
    Private Enum myKeyEnum
        Server
        Client
        Password
        SourceFile
        Arguments
        TargetFile
        Priority
        Boost
        AutoDestruction
        ReadTurn
        Box
    End Enum
    Private Enum mySectionEnum
        Console
        Main
    End Enum
    ''' <summary>
    ''' Values read back from key 0, by position: Ready 0, PasswordOk 1, CommandsOk 2, StartOk 3,
    ''' Running 4, JobDone 5, AutoDestructionActivated 6, Empty 7. Every read of key 0 defaults to
    ''' 7, so an absent key reads as Empty.
    ''' </summary>
    Private Enum ServerStatusEnum
        Ready
        PasswordOk
        CommandsOk
        StartOk
        Running
        JobDone
        AutoDestructionActivated
        Empty
    End Enum
    ''' <summary>
    ''' Values this side writes to key 1, by position: Password 0, Commands 1, Start 2, AutoDestruct
    ''' 3, Empty 4.
    ''' </summary>
    Private Enum ClientStatusEnum
        Password
        Commands
        Start
        AutoDestruct
        Empty
    End Enum
    ''' <summary>
    ''' Key 9 says whose turn it is to use the shared Box key (10): Empty 0, Server 1, Client 2.
    ''' This side reads the box only at 2 and writes 1 to hand it back.
    ''' </summary>
    Private Enum ReadTurnEnum
        Empty
        Server
        Client
    End Enum
    Dim mySection As mySectionEnum
    Dim myKey As myKeyEnum
    Dim ServerStatus As ServerStatusEnum
    Dim ClientStatus As ClientStatusEnum
    Private Structure myCommandsStructure
        Dim mySourceFile As String
        Dim myArguments As String
        Dim myPriority As ProcessPriorityClass
        Dim myBoost As Boolean
    End Structure
    Dim myCommands As myCommandsStructure
    Dim ReadTurn As ReadTurnEnum
    'END Internal Console Codes

    Public WRD_Status_2 As WRD_Status
    Public Enum WRD_ProjectType
        Read
        ReadDVD
        ReadISO
        Write
        WriteDVD
        WriteISO
        DualWrite
        EraseFast
        EraseFull
        Finalize
        WriteMusic
        WriteAdvancedMusic
        WriteData
    End Enum
    Public Enum WRD_ProjectEXITing
        withSuccess
        withUnitReadyFailed
        withUnsupportedReadMode
        withGeneralFailure
        withEncryptedSource
        withUnableToBurn
        withCorruptedImageFile
        withAlreadyFinalizedOrEmpty
        withUnableToBurnRawOnDvd
        withOperationAborted
    End Enum
    ''' <summary>
    ''' Tool paths copied from the short-path fields by DeclarePaths.
    ''' </summary>
    Private BatchDisc As WRD_BatchDisc
    Private ProjectType As WRD_ProjectType
    Private ProjectEXITing As WRD_ProjectEXITing
    Private ProjectRawMode As WRD_ProjectRawMode
    Private ProjectCacheSize As WRD_ProjectCacheSize
    Private ExecuteParameters As WRD_ExecuteParameters
    Private Progression As WRD_Progression

    ''' <summary>
    ''' Indexes 0 to 10000, filled by the caller. In WriteAdvancedMusic projects, the highest index
    ''' whose text appears in the console output is reported through Writing2Value. Empty entries
    ''' are skipped.
    ''' </summary>
    Public Songs(10000) As WRD_Songs
    Public Enum WRD_ProjectRawMode
        RAW
        RAW_16_PQ
        RAW_96_PW
        RAW_AUTO
        NORAW_DVD
        NORAW_ISO
    End Enum

    Public Enum WRD_ProjectCacheSize
        CACHE_16_MB
        CACHE_32_MB
        CACHE_48_MB
        CACHE_64_MB
        CACHE_AUTO_MB
    End Enum

    Private Enum WRD_OsVersion
        Win9x
        WinNt
    End Enum

    Private Structure WRD_BatchDisc
        Dim BD_GrabDisk As String
        Dim BD_GrabDvdDisk As String
        Dim BD_DiskBurn As String
        Dim BD_DiskDvdBurn As String
        Dim BD_ScanBus As String
        Dim BD_DiskTray As String
        Dim BD_DiskInfo As String
        Dim BD_Finalize As String
        Dim BD_EraseDisk As String
        Dim BD_WriteMusic As String
        Dim BD_WriteData As String
    End Structure

    Private Structure WRD_Progression
        Dim PROGR_ReadingValue As Integer
        Dim PROGR_ReadingTrackNumber As Integer
        Dim PROGR_ReadingTotalTracks As Integer
        Dim PROGR_ReadingDvdSection As Integer
        Dim PROGR_ReadingTotalDvdSections As Integer
        Dim PROGR_Writing1Value As Integer
        Dim PROGR_Writing2Value As Integer
        Dim PROGR_Writing1Speed As Integer
        Dim PROGR_WritingSongName As String
    End Structure

    ''' <summary>
    ''' Parts of one console command. Each project sets only some fields, and the rest keep the
    ''' previous project's values.
    ''' </summary>
    Private Structure WRD_ExecuteParameters
        Dim EXPARAM_AppToExecute As String
        Dim EXPARAM_ImagePath As String
        Dim EXPARAM_ReaderBusID As String
        Dim EXPARAM_Writer1BusID As String
        Dim EXPARAM_Writer2BusID As String
        Dim EXPARAM_RawMode As String
        Dim EXPARAM_CacheSize As String
        Dim EXPARAM_CommonArguments As String
        Dim EXPARAM_Arguments As String
        Dim EXPARAM_PriorityClass As ProcessPriorityClass
        Dim EXPARAM_Boost As Boolean
    End Structure

    Public Structure WRD_Songs
        Dim Song As String
    End Structure

    ''' <summary>
    ''' Row 0 also holds the disc-wide fields: free space, TOC, counts, lead-out, length, disc type,
    ''' UnitReady and DiscIsEmpty. All figures are kept as the text the info tool printed.
    ''' </summary>
    Public Structure WRD_DiscStructure
        Dim DiscIsEmpty As Boolean
        Dim Session As String
        Dim Track As String
        Dim TrackType As String
        Dim LbaStart As String
        Dim MsfStart As String
        Dim SizeKb As String
        Dim FourChannels As String
        Dim PreEmphasis As String
        Dim CopyAllowed As String
        Dim ISRC As String
        Dim FreeSectors As String
        Dim FreeDataMB As String
        Dim FreeAudioVideoMB As String
        Dim TocValic As String
        Dim NrSessions As String
        Dim NrTracks As String
        Dim LeadOutStart As String
        Dim MsfLenght As String
        Dim DiscType As Integer
        Dim UnitReady As Boolean
    End Structure

    Public Structure WRD_Devices
        Dim CompleteString As String
        Dim BusId As String
        Dim Type As String
        Dim Revision As String
    End Structure

    Public Structure WRD_RecDevices
        Dim CompleteString As String
        Dim BusId As String
        Dim Type As String
        Dim Revision As String
    End Structure

    Public Structure WRD_DeepDevices
        Dim CompleteString As String
        Dim BusId As String
        Dim Type As String
        Dim Revision As String
        Dim DVDRAM As String
        Dim DVDplusR As String
        Dim DVDplusRW As String
        Dim CDR As String
        Dim CDRW As String
        Dim DVDROM As String
        Dim DVDR As String
        Dim READ As String
        Dim SAO As String
        Dim DAO As String
        Dim SPEED As String
        Dim CACHE As String
        Dim DVDDualLayer As String
    End Structure
    Public Enum WorkingModeEnum
        Retail
        Demo
    End Enum

    Public Enum WRD_Status
        Initializing
        ReadyToWork
        CannotWork
    End Enum
    ''' <summary>
    ''' Fixed capacities: 1001 disc rows and 101 entries per device list. Each Get method rebuilds
    ''' its array on every call.
    ''' </summary>
    Dim DiscStructure(1000) As WRD_DiscStructure
    Dim Devices(100) As WRD_Devices
    Dim RecDevices(100) As WRD_RecDevices
    Dim DeepDevices(100) As WRD_DeepDevices
    ''' <summary>
    ''' Shared by the three bus scans to trim their arrays.
    ''' </summary>
    Dim IndexToReDimArrays As Integer = 0
    Dim OSVersion As WRD_OsVersion
    Dim ExpandDir As String

    Private Sub pctLogo_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pctLogo.DoubleClick
        MsgBox(myAppRelease)
    End Sub

    Private Sub WolverineRecDev_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failure during setup leaves the control in CannotWork, and the public methods then
        ' refuse to run.
        On Error GoTo NO_LOAD
        MyDir = GetMyDir()
        TempDir = GetTempDir()
        WinDir = GetWinDir()

        'Initialize Purpose Only
        SaveSetting(myApp, "xSection", "xKey", "xValue")
        ' Makes sure section 0 exists. KillConsoleRegs deletes that section, and DeleteSetting
        ' raises when the section is absent.
        SaveSetting(myApp, mySectionEnum.Console, "xKey", "xValue")
        myStatus = WRD_Status.Initializing
        ' Kept at 32x32 to match the logo. Resize enforces the same size.
        Me.Height = 32
        Me.Width = 32
        OSVersion = GetOSVersion()
        ' Needs MyDir, and must come before RegSoftware, which runs WritePath.
        DeclarePaths()
        RegSoftware()
        If myStatus = WRD_Status.CannotWork Then Exit Sub
        myStatus = WRD_Status.ReadyToWork

        RaiseEvent WRD_OnStatusChange(WRD_Status.ReadyToWork)
        Exit Sub

NO_LOAD:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Load")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    Private Sub WolverineRecDev_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Height = 32
        Me.Width = 32
    End Sub

    ''' <summary>
    ''' Runs the burn tool once with registration switches, hidden, and waits for it to exit.
    ''' </summary>
    Private Sub RegSoftware()
        On Error GoTo NO_REG
        Dim MyRegCmd As String = "cmd /C " & WritePath & " /REG=XXXXX-XXXXX-XXXXX-XXXXX-XXXXX /User=user@example.com /Company=ExampleCompany"
        Shell(MyRegCmd, AppWinStyle.Hide, True)
        Exit Sub
NO_REG:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Reg Software")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    Private Sub DeclarePaths()
        ReadPath = GetShortPath(MyDir & "WolverineRecDev\Grab.exe")
        ReadDvdPath = GetShortPath(MyDir & "WolverineRecDev\Disk2Dvd.exe")
        WritePath = GetShortPath(MyDir & "WolverineRecDev\Burn.exe")
        WriteDvdPath = GetShortPath(MyDir & "WolverineRecDev\Dvd2Disk.exe")
        WriteMusicPath = GetShortPath(MyDir & "WolverineRecDev\Audio2Disk.exe")
        WriteDataPath = GetShortPath(MyDir & "WolverineRecDev\Copy2Disk.exe")
        BusPath = GetShortPath(MyDir & "WolverineRecDev\Bus.exe")
        TrayPath = GetShortPath(MyDir & "WolverineRecDev\Tray.exe")
        InfoPath = GetShortPath(MyDir & "WolverineRecDev\Info.exe")
        FinalizePath = GetShortPath(MyDir & "WolverineRecDev\Finalize.exe")
        ErasePath = GetShortPath(MyDir & "WolverineRecDev\Erase.exe")
        ConsolePath = GetShortPath(MyDir & "Console.exe")

        TempFolder = MyDir & "WolverineRecDev"
        BatchDisc.BD_GrabDisk = ReadPath
        BatchDisc.BD_GrabDvdDisk = ReadDvdPath
        BatchDisc.BD_DiskBurn = WritePath
        BatchDisc.BD_DiskDvdBurn = WriteDvdPath
        BatchDisc.BD_ScanBus = BusPath
        BatchDisc.BD_DiskTray = TrayPath
        BatchDisc.BD_DiskInfo = InfoPath
        BatchDisc.BD_Finalize = FinalizePath
        BatchDisc.BD_EraseDisk = ErasePath
        BatchDisc.BD_WriteMusic = WriteMusicPath
        BatchDisc.BD_WriteData = WriteDataPath
    End Sub

    ''' <summary>
    ''' 8.3 short names contain no spaces, so tool paths can go into cmd lines unquoted. If the file
    ''' does not exist, an empty one is created just to obtain its short name and is then deleted.
    ''' On error the events are raised and Nothing is returned.
    ''' </summary>
    Private Function GetShortPath(ByVal FileName As String) As String
        On Error GoTo NO_SHORT_PATH
        Dim FileNumber As Integer
        Dim FSOObject As New Scripting.FileSystemObject
        Dim FSOObject2 As Object
        Dim tmp1 As String
        If FSOObject.FileExists(FileName) Then
            FSOObject2 = FSOObject.GetFile(FileName)
            Return UCase(FSOObject2.ShortPath)
        Else
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileName, OpenMode.Binary)
            FSOObject2 = FSOObject.GetFile(FileName)
            tmp1 = UCase(FSOObject2.ShortPath)
            FileClose(FileNumber)
            File.Delete(FileName)
            Return tmp1
        End If
NO_SHORT_PATH:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Use GET_SHORT_PATH Function")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Function

    ''' <summary>
    ''' Blocks disposal until Load has left the Initializing state.
    ''' </summary>
    Private Sub WolverineRecDev_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        While myStatus = WRD_Status.Initializing
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Sets AutoDestruction (key 8) and waits for AutoDestructionActivated (6), then blocks this
    ''' thread a further 1.5 seconds. There is no timeout, so a console that never answers keeps the
    ''' caller waiting.
    ''' </summary>
    Private Sub ConsoleAutoDestructionEvent()
        On Error GoTo NO_CLOSE_CONSOLE
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.AutoDestruction, True)
        While (GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Server, ServerStatusEnum.AutoDestructionActivated) <> ServerStatusEnum.AutoDestructionActivated)
            Application.DoEvents()
        End While
        Thread.Sleep(1500)
        Exit Sub
NO_CLOSE_CONSOLE:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot destroy internal console.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Removes the whole Console section, so later reads get their defaults.
    ''' </summary>
    Private Sub KillConsoleRegs()
        On Error GoTo NO_CLOSE_CONSOLE
        DeleteSetting(myApp, mySectionEnum.Console)
        Exit Sub
NO_CLOSE_CONSOLE:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot destroy internal console.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Clears section 0 first, so stale status values from an earlier run cannot satisfy the waits
    ''' below. With the section gone, every status read falls back to its default.
    ''' </summary>
    Private Sub StartConsole()
        On Error GoTo NO_INIT_CONSOLE
        KillConsoleRegs()
        ConsoleProcess.StartInfo.FileName = ConsolePath
        ConsoleProcess.StartInfo.CreateNoWindow = True
        ConsoleProcess.StartInfo.UseShellExecute = True
        ConsoleProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ConsoleProcess.Start()
        ConsoleProcess.PriorityClass = ProcessPriorityClass.Normal
        AuthenticateConsole("28071974")
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Client, ClientStatusEnum.Password)
        While GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Server, ServerStatusEnum.Empty) <> ServerStatusEnum.PasswordOk
            Application.DoEvents()
        End While
        Exit Sub

NO_INIT_CONSOLE:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot start internal console.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Handshake: wait for the server to report Ready (0), write key 2, set client status to
    ''' Password (0), then wait for PasswordOk (1). Each wait spins on DoEvents with no timeout, so
    ''' a console that never answers keeps the caller here.
    ''' </summary>
    Private Sub AuthenticateConsole(ByVal Password As String)
        On Error GoTo NO_REG_CONSOLE
        While (GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Server, ServerStatusEnum.Empty) <> ServerStatusEnum.Ready)
            Application.DoEvents()
        End While
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Password, Password)
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Client, ClientStatusEnum.Password)
        While (GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Server, ServerStatusEnum.Empty) <> ServerStatusEnum.PasswordOk)
            Application.DoEvents()
        End While
        Exit Sub

NO_REG_CONSOLE:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot reg internal console.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Reads key 9. An absent key reads as 0 (Empty). A non-numeric value makes CInt raise, and the
    ''' handler sets CannotWork.
    ''' </summary>
    Private Function CheckReadTurn() As ReadTurnEnum
        On Error GoTo NO_READ_TURN
        Return CInt(GetSetting(myApp, mySectionEnum.Console, myKeyEnum.ReadTurn, ReadTurnEnum.Empty))
NO_READ_TURN:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot communicate with internal console.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Function

    ''' <summary>
    ''' Builds the tool command for the project, runs it through the console process, parses its
    ''' output and returns the outcome. The calling thread is blocked, though it keeps pumping
    ''' messages, until the tool ends. MustFinalize is only read by WriteMusic.
    ''' </summary>
    Public Function WRD_ExecuteProject(ByVal Project As WRD_ProjectType, ByVal ImagePath As String, ByVal ReaderBusID As String, ByVal Writer1BusID As String, ByVal Writer2BusID As String, ByVal RawMode As WRD_ProjectRawMode, ByVal CacheSize As WRD_ProjectCacheSize, ByVal MustFinalize As Boolean) As WRD_ProjectEXITing
        Dim ProcessIsWorkingOnDefaultNames As Boolean
        On Error GoTo NO_PROJ2
        If myStatus = WRD_Status.CannotWork Then
            RaiseEvent WRD_OnError(3, "Internal Error", "Cannot Create Engine")
            Return WRD_ProjectEXITing.withGeneralFailure
        End If
        Dim myScanLine As String
        Dim ScanFileNumber As Integer
        myScanLine = New String(Chr(0), 32000)
        'Popolate Special EXPARAM_ImagePath To Avoid Auto Naming on Read/Write
        ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
        ExecuteParameters.EXPARAM_Arguments = ""
        ' Only the Read project adds EXPARAM_RawMode to its arguments. RAW_AUTO and both NORAW
        ' modes add nothing.
        Select Case RawMode
            Case WRD_ProjectRawMode.RAW
                ExecuteParameters.EXPARAM_RawMode = " /RAW"
            Case WRD_ProjectRawMode.RAW_16_PQ
                ExecuteParameters.EXPARAM_RawMode = " /PQ"
            Case WRD_ProjectRawMode.RAW_96_PW
                ExecuteParameters.EXPARAM_RawMode = " /ALL"
            Case WRD_ProjectRawMode.RAW_AUTO
                ExecuteParameters.EXPARAM_RawMode = ""
            Case WRD_ProjectRawMode.NORAW_DVD
                ExecuteParameters.EXPARAM_RawMode = ""
            Case WRD_ProjectRawMode.NORAW_ISO
                ExecuteParameters.EXPARAM_RawMode = ""
        End Select

        ' CACHE_AUTO_MB leaves the switch out. Music and data projects ignore this value and use
        ' their own fixed /CACHE setting.
        Select Case CacheSize
            Case WRD_ProjectCacheSize.CACHE_16_MB
                ExecuteParameters.EXPARAM_CacheSize = " /CACHE=16"
            Case WRD_ProjectCacheSize.CACHE_32_MB
                ExecuteParameters.EXPARAM_CacheSize = " /CACHE=32"
            Case WRD_ProjectCacheSize.CACHE_48_MB
                ExecuteParameters.EXPARAM_CacheSize = " /CACHE=48"
            Case WRD_ProjectCacheSize.CACHE_64_MB
                ExecuteParameters.EXPARAM_CacheSize = " /CACHE=64"
            Case WRD_ProjectCacheSize.CACHE_AUTO_MB
                ExecuteParameters.EXPARAM_CacheSize = ""
        End Select
        If Project = WRD_ProjectType.Read Or Project = WRD_ProjectType.ReadDVD Or Project = WRD_ProjectType.ReadISO Then
            ' Example: "D:\My Images\disc one" gives temp_FileName "disc_one", temp_FolderName
            ' "D:\My Images\", tool path "D:\disc_one" and, after the run, files such as "D:\My
            ' Images\disc_one.xmd". A path with no backslash keeps the whole string as the name
            ' and leaves the folder empty.
            temp_FileName = Right(ImagePath, Len(ImagePath) - InStrRev(ImagePath, "\", , CompareMethod.Text))
            temp_FileName = Replace(temp_FileName, " ", "_", 1, , CompareMethod.Text)
            temp_FolderName = Left(ImagePath, InStrRev(ImagePath, "\", , CompareMethod.Text))
            Dim OriginalImagePath As String = ImagePath
            ImagePath = temp_FolderName & temp_FileName
            ' The caller learns the name actually used, since spaces in the file name become
            ' underscores.
            RaiseEvent WRD_OnImageNameChange(ImagePath)
            ' The first three characters are taken as the drive root, so ImagePath must start with
            ' a drive such as "C:\".
            temp_DriveName = Left(ImagePath, 3)
            temp_OneFileName = temp_DriveName & temp_FileName & ".xmd"
            temp_TwoFileName = temp_DriveName & temp_FileName & ".xmf"
            temp_ThreeFileName = temp_DriveName & temp_FileName & ".dvd"
            temp_FourFileName = temp_DriveName & temp_FileName & ".iso"
            ExecuteParameters.EXPARAM_ImagePath = temp_DriveName & temp_FileName
            ' True when the caller's path already is the drive-root temporary path. In that case
            ' the tool writes straight to the final place and nothing is moved afterwards.
            If OriginalImagePath = temp_DriveName & temp_FileName Then
                ProcessIsWorkingOnDefaultNames = True
            Else
                ProcessIsWorkingOnDefaultNames = False
            End If
        ElseIf Not Project = WRD_ProjectType.WriteMusic And Not Project = WRD_ProjectType.WriteData Then
            ExecuteParameters.EXPARAM_ImagePath = ImagePath
            ' GetShortPath creates and removes an empty file if the image does not exist, so a
            ' path comes back even for a missing image.
            ExecuteParameters.EXPARAM_ImagePath = GetShortPath(ExecuteParameters.EXPARAM_ImagePath)
        End If
        'Popolate Priority In ExecuteParameters.EXPARAM_PriorityClass
        ExecuteParameters.EXPARAM_PriorityClass = ProcessPriorityClass.Normal
        ExecuteParameters.EXPARAM_Boost = True
        Select Case Project

            Case WRD_ProjectType.Read
                ProjectType = WRD_ProjectType.Read
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_GrabDisk
                ExecuteParameters.EXPARAM_ReaderBusID = " /ID=" & ReaderBusID
                ExecuteParameters.EXPARAM_CommonArguments = " /NOCONFIRM /NOEJECT"
                ' Example: "C:\disc_one /ID=2 /RAW /NOCONFIRM /NOEJECT /CACHE=32". Every part
                ' after the image path brings its own leading space.
                ExecuteParameters.EXPARAM_Arguments = ExecuteParameters.EXPARAM_ImagePath & ExecuteParameters.EXPARAM_ReaderBusID & ExecuteParameters.EXPARAM_RawMode & ExecuteParameters.EXPARAM_CommonArguments & ExecuteParameters.EXPARAM_CacheSize
            Case WRD_ProjectType.ReadDVD
                ProjectType = WRD_ProjectType.ReadDVD
                ' DVD and ISO reads give the tool the name with its extension, matching
                ' temp_ThreeFileName and temp_FourFileName.
                ExecuteParameters.EXPARAM_ImagePath = ExecuteParameters.EXPARAM_ImagePath & ".dvd"
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_GrabDvdDisk
                ExecuteParameters.EXPARAM_ReaderBusID = " /ID=" & ReaderBusID
                ExecuteParameters.EXPARAM_CommonArguments = " /NOCONFIRM /NOEJECT"
                ExecuteParameters.EXPARAM_Arguments = ExecuteParameters.EXPARAM_ImagePath & ExecuteParameters.EXPARAM_ReaderBusID & ExecuteParameters.EXPARAM_CommonArguments & ExecuteParameters.EXPARAM_CacheSize
            Case WRD_ProjectType.ReadISO
                ProjectType = WRD_ProjectType.ReadISO
                ExecuteParameters.EXPARAM_ImagePath = ExecuteParameters.EXPARAM_ImagePath & ".iso"
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_GrabDvdDisk
                ExecuteParameters.EXPARAM_ReaderBusID = " /ID=" & ReaderBusID
                ExecuteParameters.EXPARAM_CommonArguments = " /NOCONFIRM /NOEJECT"
                ExecuteParameters.EXPARAM_Arguments = ExecuteParameters.EXPARAM_ImagePath & ExecuteParameters.EXPARAM_ReaderBusID & ExecuteParameters.EXPARAM_CommonArguments & ExecuteParameters.EXPARAM_CacheSize
            Case WRD_ProjectType.Write
                ProjectType = WRD_ProjectType.Write
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_DiskBurn
                ExecuteParameters.EXPARAM_Writer1BusID = " /ID=" & Writer1BusID
                ' Retail and Demo differ here only in the /SPEED value.
                Select Case WorkingMode
                    Case WorkingModeEnum.Retail
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /BUP=ON /SPEED=10"
                    Case WorkingModeEnum.Demo
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /BUP=ON /SPEED=2"
                End Select
                ExecuteParameters.EXPARAM_Arguments = ExecuteParameters.EXPARAM_ImagePath & ExecuteParameters.EXPARAM_Writer1BusID & ExecuteParameters.EXPARAM_CommonArguments & ExecuteParameters.EXPARAM_CacheSize
            Case WRD_ProjectType.WriteDVD
                ProjectType = WRD_ProjectType.WriteDVD
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_DiskDvdBurn
                ExecuteParameters.EXPARAM_Writer1BusID = " /ID=" & Writer1BusID
                Select Case WorkingMode
                    Case WorkingModeEnum.Retail
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=10"
                    Case WorkingModeEnum.Demo
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=2"
                End Select
                ExecuteParameters.EXPARAM_Arguments = ExecuteParameters.EXPARAM_ImagePath & ExecuteParameters.EXPARAM_Writer1BusID & ExecuteParameters.EXPARAM_CommonArguments & ExecuteParameters.EXPARAM_CacheSize
            Case WRD_ProjectType.WriteISO
                ProjectType = WRD_ProjectType.WriteISO
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_DiskDvdBurn
                ExecuteParameters.EXPARAM_Writer1BusID = " /ID=" & Writer1BusID
                Select Case WorkingMode
                    Case WorkingModeEnum.Retail
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=10"
                    Case WorkingModeEnum.Demo
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=2"
                End Select
                ExecuteParameters.EXPARAM_Arguments = ExecuteParameters.EXPARAM_ImagePath & ExecuteParameters.EXPARAM_Writer1BusID & ExecuteParameters.EXPARAM_CommonArguments & ExecuteParameters.EXPARAM_CacheSize
            Case WRD_ProjectType.DualWrite
                ProjectType = WRD_ProjectType.DualWrite
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_DiskBurn
                ExecuteParameters.EXPARAM_Writer1BusID = " /ID=" & Writer1BusID
                ' The second writer's switch goes last, after the cache switch.
                ExecuteParameters.EXPARAM_Writer2BusID = " /ID2=" & Writer2BusID
                Select Case WorkingMode
                    Case WorkingModeEnum.Retail
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /BUP=ON /SPEED=10"
                    Case WorkingModeEnum.Demo
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /BUP=ON /SPEED=2"
                End Select
                ExecuteParameters.EXPARAM_Arguments = " " & ExecuteParameters.EXPARAM_ImagePath & ExecuteParameters.EXPARAM_Writer1BusID & ExecuteParameters.EXPARAM_CommonArguments & ExecuteParameters.EXPARAM_CacheSize & ExecuteParameters.EXPARAM_Writer2BusID
            Case WRD_ProjectType.Finalize
                ' Finalize runs its tool directly through cmd and captures stdout in a text file
                ' at the Windows drive root. The old file is deleted first and the loop waits
                ' until it is gone, so stale output from an earlier run cannot be read.
                If File.Exists(Left(WinDir, 3) & "X_Copy_Finalize.txt") Then
                    File.Delete(Left(WinDir, 3) & "X_Copy_Finalize.txt")
                    While File.Exists(Left(WinDir, 3) & "X_Copy_Finalize.txt")
                        Application.DoEvents()
                    End While
                End If
                ' The bus ID goes through SafeCommandArg because it lands inside a cmd /C line.
                myCommand = "cmd /C " & FinalizePath & " /ID=" & SafeCommandArg(Writer1BusID) & " /BEEP /NOEJECT /NOCONFIRM > " & Left(WinDir, 3) & "X_Copy_Finalize.txt"
                Shell(myCommand, AppWinStyle.Hide, True)
                ScanFileNumber = FreeFile()
                FileOpen(ScanFileNumber, Left(WinDir, 3) & "X_Copy_Finalize.txt", OpenMode.Binary)
                ' In Binary mode FileGet fills the string to its current length, so at most 32000
                ' characters of output are read.
                FileGet(ScanFileNumber, myScanLine)
                FileClose(ScanFileNumber)
                If File.Exists(Left(WinDir, 3) & "X_Copy_Finalize.txt") Then
                    File.Delete(Left(WinDir, 3) & "X_Copy_Finalize.txt")
                End If
                ' Bypasses the console, and ProjectType keeps the value from the previous project.
                GoTo NO_PROJ
            Case WRD_ProjectType.EraseFast
                If File.Exists(Left(WinDir, 3) & "X_Copy_Erase.txt") Then
                    File.Delete(Left(WinDir, 3) & "X_Copy_Erase.txt")
                    While File.Exists(Left(WinDir, 3) & "X_Copy_Erase.txt")
                        Application.DoEvents()
                    End While
                End If
                ' Same pattern as Finalize, with its own output file.
                myCommand = "cmd /C " & ErasePath & " /ID=" & SafeCommandArg(Writer1BusID) & " /BEEP /NOEJECT /NOCONFIRM > " & Left(WinDir, 3) & "X_Copy_Erase.txt"
                Shell(myCommand, AppWinStyle.Hide, True)
                ScanFileNumber = FreeFile()
                FileOpen(ScanFileNumber, Left(WinDir, 3) & "X_Copy_Erase.txt", OpenMode.Binary)
                FileGet(ScanFileNumber, myScanLine)
                FileClose(ScanFileNumber)
                If File.Exists(Left(WinDir, 3) & "X_Copy_Erase.txt") Then
                    File.Delete(Left(WinDir, 3) & "X_Copy_Erase.txt")
                End If
                GoTo NO_PROJ
            Case WRD_ProjectType.WriteMusic
                ProjectType = WRD_ProjectType.WriteMusic
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_WriteMusic
                ExecuteParameters.EXPARAM_Writer1BusID = " /ID=" & Writer1BusID
                Select Case WorkingMode
                    Case WorkingModeEnum.Retail
                        If Not MustFinalize Then
                            ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /BUP=ON /SPEED=10 /CACHE=32"
                        Else
                            ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=10 /CACHE=32"
                        End If
                    Case WorkingModeEnum.Demo
                        If Not MustFinalize Then
                            ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /BUP=ON /SPEED=2 /CACHE=32"
                        Else
                            ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=2 /CACHE=32"
                        End If
                End Select
                ExecuteParameters.EXPARAM_Arguments = ImagePath & ExecuteParameters.EXPARAM_Writer1BusID & ExecuteParameters.EXPARAM_CommonArguments
            Case WRD_ProjectType.WriteAdvancedMusic
                'Here Should Go Full Original Arguments In ImagePath
                ProjectType = WRD_ProjectType.WriteAdvancedMusic
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_WriteMusic
                ExecuteParameters.EXPARAM_Writer1BusID = " /ID=" & Writer1BusID
                Select Case WorkingMode
                    Case WorkingModeEnum.Retail
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=12 /CACHE=64"
                    Case WorkingModeEnum.Demo
                        ExecuteParameters.EXPARAM_CommonArguments = " /NOEJECT /NOCONFIRM /FINALIZE /BUP=ON /SPEED=2 /CACHE=64"
                End Select
                ' ImagePath is placed unchanged right after "@".
                ExecuteParameters.EXPARAM_Arguments = "@" & ImagePath & ExecuteParameters.EXPARAM_Writer1BusID & ExecuteParameters.EXPARAM_CommonArguments
            Case WRD_ProjectType.WriteData
                ProjectType = WRD_ProjectType.WriteData
                ExecuteParameters.EXPARAM_AppToExecute = BatchDisc.BD_WriteData
                ExecuteParameters.EXPARAM_Writer1BusID = " /ID=" & Writer1BusID
                Select Case WorkingMode
                    Case WorkingModeEnum.Retail
                        ExecuteParameters.EXPARAM_CommonArguments = " /BUP=ON /SPEED=12 /JOLIET /NOCONFIRM /FINALIZE /NOEJECT"
                    Case WorkingModeEnum.Demo
                        ExecuteParameters.EXPARAM_CommonArguments = " /BUP=ON /SPEED=2 /JOLIET /NOCONFIRM /FINALIZE /NOEJECT"
                End Select
                ExecuteParameters.EXPARAM_Arguments = "in=@" & ImagePath & " SubSonic" & ExecuteParameters.EXPARAM_Writer1BusID & ExecuteParameters.EXPARAM_CommonArguments

        End Select
        ' Must come before the command keys are written, because StartConsole wipes section 0.
        StartConsole()
        'Please Write To All Registration Keys In the Following Order
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.SourceFile, ExecuteParameters.EXPARAM_AppToExecute)
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Arguments, ExecuteParameters.EXPARAM_Arguments)
        ' CStr on the enum stores its number, 32 for Normal, not the member name.
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Priority, CStr(ExecuteParameters.EXPARAM_PriorityClass))
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Boost, ExecuteParameters.EXPARAM_Boost)
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Client, ClientStatusEnum.Commands)
        ' Wait for CommandsOk (2), then request Start (2) in the client key.
        While GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Server, ServerStatusEnum.Empty) <> ServerStatusEnum.CommandsOk
            Application.DoEvents()
        End While
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.Client, ClientStatusEnum.Start)
        ' Console output is read on a second thread while this thread keeps pumping messages.
        ' Events raised by that thread run their handlers on it, not on the UI thread.
        Dim ReaderThread As New System.Threading.Thread(AddressOf ReadConsole)
        ReaderThread.Priority = ThreadPriority.Normal
        ReaderThread.Start()
        ReaderThread.Priority = ThreadPriority.Normal
        ' DoEvents lets other UI messages run here, so callers can re-enter the control, for
        ' example through StopProject, while a project is still running.
        While ReaderThread.IsAlive
            Application.DoEvents()
        End While
        ' Shut the console down once the reader has seen JobDone (5).
        ConsoleAutoDestructionEvent()
' Finalize and EraseFast jump here without starting the console. For them, only myScanLine decides
' the result.
NO_PROJ:
        ' Read projects that never reported any progress are downgraded from success to general
        ' failure. This must run before Progression is cleared below.
        Select Case Project
            Case WRD_ProjectType.Read
                If Progression.PROGR_ReadingValue = 0 Then
                    If ProjectEXITing = WRD_ProjectEXITing.withSuccess Then
                        ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
                    End If
                End If
            Case WRD_ProjectType.ReadDVD
                If Progression.PROGR_ReadingValue = 0 Then
                    If ProjectEXITing = WRD_ProjectEXITing.withSuccess Then
                        ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
                    End If
                End If
            Case WRD_ProjectType.ReadISO
                If Progression.PROGR_ReadingValue = 0 Then
                    If ProjectEXITing = WRD_ProjectEXITing.withSuccess Then
                        ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
                    End If
                End If
            Case WRD_ProjectType.Finalize
                If InStr(myScanLine, "Exiting with failure code 524319", CompareMethod.Text) > 0 Then
                    ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
                Else
                    If InStr(myScanLine, "There was no incomplete session found", CompareMethod.Text) > 0 Then
                        ProjectEXITing = WRD_ProjectEXITing.withAlreadyFinalizedOrEmpty
                    Else
                        ProjectEXITing = WRD_ProjectEXITing.withSuccess
                    End If
                End If
            Case WRD_ProjectType.EraseFast
                If InStr(myScanLine, "TestUnitReady() failed", CompareMethod.Text) > 0 Then
                    ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
                Else
                    If InStr(myScanLine, "Exiting with failure code 2", CompareMethod.Text) > 0 Then
                        ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
                    Else
                        If InStr(myScanLine, "The inserted disc is empty already", CompareMethod.Text) > 0 Then
                            ProjectEXITing = WRD_ProjectEXITing.withAlreadyFinalizedOrEmpty
                        Else
                            ProjectEXITing = WRD_ProjectEXITing.withSuccess
                        End If
                    End If
                End If
        End Select
        ' Progression is shared by all projects. Clearing it here keeps one project's figures out
        ' of the next.
        Progression.PROGR_ReadingDvdSection = 0
        Progression.PROGR_ReadingTotalDvdSections = 0
        Progression.PROGR_ReadingTotalTracks = 0
        Progression.PROGR_ReadingTrackNumber = 0
        Progression.PROGR_ReadingValue = 0
        Progression.PROGR_Writing1Speed = 0
        Progression.PROGR_Writing1Value = 0
        Progression.PROGR_Writing2Value = 0
        myScanLine = ""
        ' Read tools wrote under the drive root with the temporary name. Move the results to the
        ' folder the caller asked for, replacing any older files of the same name there.
        If Project = WRD_ProjectType.Read Or Project = WRD_ProjectType.ReadDVD Or Project = WRD_ProjectType.ReadISO Then
            If ProcessIsWorkingOnDefaultNames = False Then
                Select Case ProjectType
                    Case WRD_ProjectType.Read
                        If File.Exists(ImagePath & ".xmd") Then
                            File.Delete(ImagePath & ".xmd")
                        End If
                        If File.Exists(ImagePath & ".xmf") Then
                            File.Delete(ImagePath & ".xmf")
                        End If
                        If File.Exists(temp_OneFileName) Then
                            File.Move(temp_OneFileName, ImagePath & ".xmd")
                        End If
                        If File.Exists(temp_TwoFileName) Then
                            File.Move(temp_TwoFileName, ImagePath & ".xmf")
                        End If
                    Case WRD_ProjectType.ReadDVD
                        If File.Exists(ImagePath & ".dvd") Then
                            File.Delete(ImagePath & ".dvd")
                        End If
                        If File.Exists(temp_ThreeFileName) Then
                            File.Move(temp_ThreeFileName, ImagePath & ".dvd")
                        End If
                    Case WRD_ProjectType.ReadISO
                        If File.Exists(ImagePath & ".iso") Then
                            File.Delete(ImagePath & ".iso")
                        End If
                        If File.Exists(temp_FourFileName) Then
                            File.Move(temp_FourFileName, ImagePath & ".iso")
                        End If
                End Select
            End If
        End If
        Return ProjectEXITing
NO_PROJ2:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot perform the Read/Write process.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
        ConsoleAutoDestructionEvent()
        Return WRD_ProjectEXITing.withGeneralFailure
    End Function

    ''' <summary>
    ''' Works during a running project only because WRD_ExecuteProject pumps messages while it
    ''' waits.
    ''' </summary>
    Public Sub StopProject()
        ConsoleAutoDestructionEvent()
    End Sub

    ''' <summary>
    ''' Example: "1,0,0 DRIVE REV" gives "1,0,0". A string without a space makes Left get a negative
    ''' length, so the error event is raised and Nothing is returned.
    ''' </summary>
    Public Function WRD_GetDeviceId(ByVal CompleteString As String) As String
        On Error GoTo GET_DEV_ID
        Return Left(CompleteString, (InStr(CompleteString, " ") - 1))
GET_DEV_ID:
        RaiseEvent WRD_OnError(Err.Number, "Cannot get the BUS ID from the CompleteString.", "Please make sure you have passed the property CompleteString, any other string should not be processed.")
        Err.Clear()
    End Function

    ''' <summary>
    ''' Reader thread. It keeps pulling console output until the server reports JobDone (5), then
    ''' reads once more so the final text, which carries the exit message, is parsed.
    ''' </summary>
    Private Sub ReadConsole()
        On Error GoTo CONS_ERROR

        While GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Server, ServerStatusEnum.Empty) <> ServerStatusEnum.JobDone
            ReadConsoleNow()
            Application.DoEvents()
        End While
        ReadConsoleNow()
        Exit Sub
CONS_ERROR:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot read internal console.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Waits for the console to hand over the turn (key 9 = Client, 2) or to finish. It then reads
    ''' the whole Box text (key 10), parses it for the current project type and hands the turn back.
    ''' </summary>
    Private Sub ReadConsoleNow()
        On Error GoTo CONS_ERROR
        ' The JobDone check keeps this wait from hanging when the server ends without passing the
        ' turn.
        While CheckReadTurn() <> ReadTurnEnum.Client
            If GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Server, ServerStatusEnum.Empty) = ServerStatusEnum.JobDone Then
                Exit While
            End If
            Application.DoEvents()
        End While
        myBox = ""
        ' An absent Box key yields an empty string, which the parsers treat as no progress and no
        ' exit text.
        myBox = GetSetting(myApp, mySectionEnum.Console, myKeyEnum.Box, myBox)
        Application.DoEvents()
        If ProjectType = WRD_ProjectType.Read Or ProjectType = WRD_ProjectType.ReadDVD Or ProjectType = WRD_ProjectType.ReadISO Then
            ProcessRead(myBox)
        End If
        If ProjectType = WRD_ProjectType.Write Or ProjectType = WRD_ProjectType.WriteDVD Or ProjectType = WRD_ProjectType.WriteISO Then
            ProcessWrite(myBox)
        End If
        If ProjectType = WRD_ProjectType.DualWrite Then
            ProcessDualWrite(myBox)
        End If
        If ProjectType = WRD_ProjectType.WriteMusic Or ProjectType = WRD_ProjectType.WriteData Then
            ProcessWriteMusic(myBox)
        End If
        If ProjectType = WRD_ProjectType.WriteAdvancedMusic Then
            ProcessWriteAdvancedMusic(myBox)
        End If

        ' Hands the turn back to the server (Server = 1).
        SaveSetting(myApp, mySectionEnum.Console, myKeyEnum.ReadTurn, ReadTurnEnum.Server)
        Application.DoEvents()
        Exit Sub
CONS_ERROR:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot read internal console.")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Parses one snapshot of console text for the read projects. Progress and counters are
    ''' searched from the end, so the latest line wins.
    ''' </summary>
    Private Sub ProcessRead(ByVal myReadBox As String)
        Dim myValue As String
        Dim Temp As String
        On Error GoTo PR_READ_ERR
        If ProjectType <> WRD_ProjectType.ReadDVD Then
            If ProjectType <> WRD_ProjectType.ReadISO Then
                ' Only plain reads parse the track and split-section counters. DVD and ISO reads
                ' update the percentage only.
                If InStr(myReadBox, "Processing track", CompareMethod.Text) >= 1 And InStr(myReadBox, "completed:", CompareMethod.Text) > InStr(myReadBox, "Processing track", CompareMethod.Text) Then
                    ' Example: for "Processing track 3 of 12, completed: 45%", the text from the
                    ' last "Processing track" to the next comma trims to "3 of 12". The word
                    ' before the first space gives 3 and the word after the last space gives 12. A
                    ' non-numeric part gives 0.
                    Temp = Right(myReadBox, Len(myReadBox) - InStrRev(myReadBox, "Processing track", , CompareMethod.Text) + 1)
                    Temp = Left(Temp, InStr(Temp, ",", CompareMethod.Text) - 1)
                    Temp = LTrim(Temp)
                    Temp = RTrim(Temp)
                    Temp = Replace(Temp, "Processing track", "", 1, , CompareMethod.Text)
                    Temp = LTrim(Temp)
                    Temp = RTrim(Temp)
                    If IsNumeric(Left(Temp, InStr(Temp, " ", CompareMethod.Text) - 1)) Then
                        Progression.PROGR_ReadingTrackNumber = CInt(Left(Temp, InStr(Temp, " ", CompareMethod.Text) - 1))
                    Else
                        Progression.PROGR_ReadingTrackNumber = 0
                    End If
                    If IsNumeric(Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))) Then
                        Progression.PROGR_ReadingTotalTracks = CInt(Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text)))
                    Else
                        Progression.PROGR_ReadingTotalTracks = 0
                    End If
                End If
                ' Same parse, for the split-section counter.
                If InStr(myReadBox, "Processing split section", CompareMethod.Text) >= 1 And InStr(myReadBox, "completed:", CompareMethod.Text) > InStr(myReadBox, "Processing split section", CompareMethod.Text) Then
                    Temp = Right(myReadBox, Len(myReadBox) - InStrRev(myReadBox, "Processing split section", , CompareMethod.Text) + 1)
                    Temp = Left(Temp, InStr(Temp, ",", CompareMethod.Text) - 1)
                    Temp = LTrim(Temp)
                    Temp = RTrim(Temp)
                    Temp = Replace(Temp, "Processing split section", "", 1, , CompareMethod.Text)
                    Temp = LTrim(Temp)
                    Temp = RTrim(Temp)
                    If IsNumeric(Left(Temp, InStr(Temp, " ", CompareMethod.Text) - 1)) Then
                        Progression.PROGR_ReadingDvdSection = CInt(Left(Temp, InStr(Temp, " ", CompareMethod.Text) - 1))
                    Else
                        Progression.PROGR_ReadingDvdSection = 0
                    End If
                    If IsNumeric(Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))) Then
                        Progression.PROGR_ReadingTotalDvdSections = CInt(Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text)))
                    Else
                        Progression.PROGR_ReadingTotalDvdSections = 0
                    End If
                End If
            End If
        End If

        ' Looks at the two characters before the last "%", three for "100%". Example: "...45%"
        ' gives "45". "... 7%" gives " 7", whose first character is not a digit, so the one-digit
        ' branch takes "7".
        If InStrRev(myReadBox, "%", , CompareMethod.Text) >= 1 Then
            myValue = Left(myReadBox, InStrRev(myReadBox, "%", , CompareMethod.Text) - 1)
            myValue = Right(myValue, If(Right(myValue, 3) = "100", 3, 2))
            If IsNumeric(Left(myValue, 1)) Then
                'First Case xx%
                myValue = LTrim(myValue)
                myValue = RTrim(myValue)
                If IsNumeric(myValue) Then
                    Progression.PROGR_ReadingValue = CInt(myValue)
                    RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                Else
                    Application.DoEvents()
                End If
            Else
                'Second Case x% or Third Case x nm%
                myValue = LTrim(myValue)
                myValue = RTrim(myValue)
                If IsNumeric(Right(myValue, 1)) Then
                    myValue = Right(myValue, 1)
                    Progression.PROGR_ReadingValue = CInt(myValue)
                    RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                Else
                    Application.DoEvents()
                End If
            End If
        End If

        ' CompareMethod.Text makes every match ignore case, so "EXITing" and "Exiting" find the
        ' same text. Success needs the success text and no failure text at all. Otherwise the
        ' checks below run in order and a later, more specific match overwrites an earlier one.
        ' Example: text with "Exiting with failure code 851999" first sets withGeneralFailure,
        ' then withEncryptedSource.
        If (InStr(myReadBox, "EXITing with success", CompareMethod.Text) >= 1) And (InStr(myReadBox, "Exiting with failure", CompareMethod.Text) = 0) And (InStr(myReadBox, "Exiting with failure code 653391", CompareMethod.Text) = 0) And (InStr(myReadBox, "Exiting with failure code 524319", CompareMethod.Text) = 0) And InStr(myReadBox, "Exiting with failure code 851999", CompareMethod.Text) = 0 Then
            ProjectEXITing = WRD_ProjectEXITing.withSuccess
        Else
            ' Text with neither success nor failure leaves ProjectEXITing as it was.
            If InStr(myReadBox, "Exiting with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If (InStr(myReadBox, "Exiting with failure code 653391", CompareMethod.Text) >= 1) Or (InStr(myReadBox, "Exiting with failure code 655391", CompareMethod.Text) >= 1) Or (InStr(myReadBox, "Read mode is unsupported !!!", CompareMethod.Text) >= 1) Then
                ProjectEXITing = WRD_ProjectEXITing.withUnsupportedReadMode
            End If
            If InStr(myReadBox, "Exiting with failure code 524319", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
            End If
            If InStr(myReadBox, "Exiting with failure code 851999", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withEncryptedSource
            End If
            If InStr(myReadBox, "Exiting with failure code 196639", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurnRawOnDvd
            End If
            If InStr(myReadBox, "RAW data writing to CD-R(W) media only", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurnRawOnDvd
            End If
        End If
        Application.DoEvents()
        Exit Sub
PR_READ_ERR:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot read internal console.")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Same percentage rules as ProcessRead, for single-writer projects. Unlike the read parser, if
    ''' the last "%" has no digit before it, Writing1Value is reset to 0 and the event is still
    ''' raised.
    ''' </summary>
    Private Sub ProcessWrite(ByVal myWriteBox As String)
        Dim Temp As String
        On Error GoTo PR_WRITE_ERR
        If InStrRev(myWriteBox, "%", , CompareMethod.Text) >= 1 Then
            Temp = Left(myWriteBox, InStrRev(myWriteBox, "%", , CompareMethod.Text) - 1)
            Temp = Right(Temp, If(Right(Temp, 3) = "100", 3, 2))
            If IsNumeric(Left(Temp, 1)) Then
                'First Case xx%
                Progression.PROGR_Writing1Value = CInt(Temp)
                RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
            Else
                If IsNumeric(Right(Temp, 1)) Then
                    'Second Case x% or Third Case x nm%
                    Temp = Right(Temp, 1)
                    Progression.PROGR_Writing1Value = CInt(Temp)
                    RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                Else
                    Progression.PROGR_Writing1Value = 0
                    RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                End If
            End If
        End If
        ' Here success text wins even when failure text is also present.
        If InStr(myWriteBox, "EXITing with success", CompareMethod.Text) >= 1 Then
            ProjectEXITing = WRD_ProjectEXITing.withSuccess
        Else
            If InStr(myWriteBox, "Exiting with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            ' With CompareMethod.Text this matches the same text as the check above.
            If InStr(myWriteBox, "EXITing with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If InStr(myWriteBox, "Exiting with failure code 524288", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
            End If
            If InStr(myWriteBox, "This device is unable to burn", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurn
            End If
            If InStr(myWriteBox, "could not be opened - does it exist ?", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withCorruptedImageFile
            End If
            If InStr(myWriteBox, "Exiting with failure code 196639", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurnRawOnDvd
            End If
            If InStr(myWriteBox, "RAW data writing to CD-R(W) media only", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurnRawOnDvd
            End If
        End If
        Application.DoEvents()
        Exit Sub
PR_WRITE_ERR:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot read internal console.")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Two writers report as "1:" and "2:" followed by their percentage. Example: "1:45% 2:38%"
    ''' sets Writing1Value 45 and Writing2Value 38. Only the four characters after the colon are
    ''' examined, and they must include the "%".
    ''' </summary>
    Private Sub ProcessDualWrite(ByVal myWriteBox As String)
        Dim Temp As String
        On Error GoTo PR_WRITE_ERR
        If InStrRev(myWriteBox, "%", , CompareMethod.Text) >= 1 Then
            If InStrRev(myWriteBox, "1:", , CompareMethod.Text) >= 1 Then
                ' The last "%" must come after the last marker, so a marker with no percentage yet
                ' is skipped.
                If InStrRev(myWriteBox, "%", , CompareMethod.Text) > InStrRev(myWriteBox, "1:", , CompareMethod.Text) Then
                    Temp = Right(myWriteBox, Len(myWriteBox) - (InStrRev(myWriteBox, "1:", , CompareMethod.Text) + 1))
                    If Len(Temp) >= 3 Then
                        Temp = Left(Temp, 4)
                        If InStr(Temp, "%", CompareMethod.Text) >= 1 Then
                            Temp = Left(Temp, InStr(Temp, "%") - 1)
                            If IsNumeric(Temp) Then
                                Progression.PROGR_Writing1Value = CInt(Temp)
                                RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                            End If
                        End If
                    End If
                End If
            End If
            If InStrRev(myWriteBox, "2:", , CompareMethod.Text) >= 1 Then
                If InStrRev(myWriteBox, "%", , CompareMethod.Text) > InStrRev(myWriteBox, "2:", , CompareMethod.Text) Then
                    Temp = Right(myWriteBox, Len(myWriteBox) - (InStrRev(myWriteBox, "2:", , CompareMethod.Text) + 1))
                    If Len(Temp) >= 3 Then
                        Temp = Left(Temp, 4)
                        If InStr(Temp, "%", CompareMethod.Text) >= 1 Then
                            Temp = Left(Temp, InStr(Temp, "%") - 1)
                            If IsNumeric(Temp) Then
                                Progression.PROGR_Writing2Value = CInt(Temp)
                                RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If InStr(myWriteBox, "EXITing with success", CompareMethod.Text) >= 1 Then
            ProjectEXITing = WRD_ProjectEXITing.withSuccess
        Else
            If InStr(myWriteBox, "Exiting with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If InStr(myWriteBox, "EXITing with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If InStr(myWriteBox, "Exiting with failure code 524288", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
            End If
            If InStr(myWriteBox, "This device is unable to burn", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurn
            End If
            If InStr(myWriteBox, "could not be opened - does it exist ?", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withCorruptedImageFile
            End If
        End If
        Application.DoEvents()
        Exit Sub
PR_WRITE_ERR:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot read internal console.")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Used by both WriteMusic and WriteData. Once "SYNCHRONIZE_CACHE_BEGIN" appears anywhere in
    ''' the text, progress is reported as 100.
    ''' </summary>
    Private Sub ProcessWriteMusic(ByVal myMusicWriteBox As String)
        Dim Temp As String
        Dim myFoundPosition As Integer
        Dim myCurrentPercentagePosition As Integer
        On Error GoTo PROC_MUSIC_ERROR
        If InStrRev(myMusicWriteBox, "%", , CompareMethod.Text) >= 1 Then
            myCurrentPercentagePosition = InStrRev(myMusicWriteBox, "%", , CompareMethod.Text)
            myFoundPosition = InStrRev(myMusicWriteBox, "SYNCHRONIZE_CACHE_BEGIN", , CompareMethod.Text)
            If myFoundPosition > 0 Then
                Progression.PROGR_Writing1Value = 100
                RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
            Else
                Temp = Left(myMusicWriteBox, InStrRev(myMusicWriteBox, "%", , CompareMethod.Text) - 1)
                Temp = Right(Temp, If(Right(Temp, 3) = "100", 3, 2))
                If IsNumeric(Left(Temp, 1)) Then
                    'First Case xx%
                    Progression.PROGR_Writing1Value = CInt(Temp)
                    RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                Else
                    If IsNumeric(Right(Temp, 1)) Then
                        'Second Case x% or Third Case x nm%
                        Temp = Right(Temp, 1)
                        Progression.PROGR_Writing1Value = CInt(Temp)
                        RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                    Else
                        Progression.PROGR_Writing1Value = 0
                    End If
                End If
            End If
        End If
        If InStr(myMusicWriteBox, "EXITing with success", CompareMethod.Text) >= 1 Then
            ProjectEXITing = WRD_ProjectEXITing.withSuccess
        Else
            If InStr(myMusicWriteBox, "Exiting with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If InStr(myMusicWriteBox, "EXITing with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If InStr(myMusicWriteBox, "Exiting with failure code 524288", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
            End If
            If InStr(myMusicWriteBox, "This device is unable to burn", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurn
            End If
            If InStr(myMusicWriteBox, "could not be opened - does it exist ?", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withCorruptedImageFile
            End If
        End If
        Application.DoEvents()
        Exit Sub
PROC_MUSIC_ERROR:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot read internal console.")
        Err.Clear()
    End Sub

    Private Sub ProcessWriteAdvancedMusic(ByVal myMusicWriteBox As String)
        Dim Temp As String
        Dim myFoundPosition As Integer
        Dim myGreatestFoundPosition As Integer
        Dim myCurrentPercentagePosition As Integer
        Dim mySongNumber As Integer
        On Error GoTo PROC_MUSIC_ERROR
        If InStrRev(myMusicWriteBox, "%", , CompareMethod.Text) >= 1 Then
            ' Scans Songs from the highest index down. The first non-empty entry found in the
            ' output gives its index in Writing2Value and the position of that occurrence.
            For mySongNumber = 10000 To 0 Step -1
                If Songs(mySongNumber).Song <> "" Then
                    If InStrRev(myMusicWriteBox, Songs(mySongNumber).Song, , CompareMethod.Text) >= 1 Then
                        myGreatestFoundPosition = InStrRev(myMusicWriteBox, Songs(mySongNumber).Song, , CompareMethod.Text)
                        Progression.PROGR_Writing2Value = mySongNumber
                        Exit For
                    End If
                End If
            Next
            myCurrentPercentagePosition = InStrRev(myMusicWriteBox, "%", , CompareMethod.Text)
            myFoundPosition = InStrRev(myMusicWriteBox, "SYNCHRONIZE_CACHE_BEGIN", , CompareMethod.Text)
            ' If the song text comes after the last "%", that song has started but has printed no
            ' percentage yet, so progress is 0.
            If myGreatestFoundPosition > myCurrentPercentagePosition Then
                Progression.PROGR_Writing1Value = 0
                RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
            Else
                If myCurrentPercentagePosition >= myGreatestFoundPosition Then
                    ' "SYNCHRONIZE_CACHE_BEGIN" after the current song's text means 100.
                    If myFoundPosition > myGreatestFoundPosition Then
                        Progression.PROGR_Writing1Value = 100
                        RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                    Else
                        Temp = Left(myMusicWriteBox, InStrRev(myMusicWriteBox, "%", , CompareMethod.Text) - 1)
                        Temp = Right(Temp, If(Right(Temp, 3) = "100", 3, 2))
                        If IsNumeric(Left(Temp, 1)) Then
                            'First Case xx%
                            Progression.PROGR_Writing1Value = CInt(Temp)
                            RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                        Else
                            If IsNumeric(Right(Temp, 1)) Then
                                'Second Case x% or Third Case x nm%
                                Temp = Right(Temp, 1)
                                Progression.PROGR_Writing1Value = CInt(Temp)
                                RaiseEvent WRD_OnProgressionChange(Progression.PROGR_ReadingValue, Progression.PROGR_ReadingTrackNumber, Progression.PROGR_ReadingTotalTracks, Progression.PROGR_ReadingDvdSection, Progression.PROGR_ReadingTotalDvdSections, Progression.PROGR_Writing1Value, Progression.PROGR_Writing2Value, Progression.PROGR_Writing1Speed)
                            Else
                                Progression.PROGR_Writing1Value = 0
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If InStr(myMusicWriteBox, "EXITing with success", CompareMethod.Text) >= 1 Then
            ProjectEXITing = WRD_ProjectEXITing.withSuccess
        Else
            If InStr(myMusicWriteBox, "Exiting with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If InStr(myMusicWriteBox, "EXITing with failure", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withGeneralFailure
            End If
            If InStr(myMusicWriteBox, "Exiting with failure code 524288", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnitReadyFailed
            End If
            If InStr(myMusicWriteBox, "This device is unable to burn", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withUnableToBurn
            End If
            If InStr(myMusicWriteBox, "could not be opened - does it exist ?", CompareMethod.Text) >= 1 Then
                ProjectEXITing = WRD_ProjectEXITing.withCorruptedImageFile
            End If
        End If
        Application.DoEvents()
        Exit Sub
PROC_MUSIC_ERROR:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot read internal console.")
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Runs the info tool through cmd, captures its output in a text file at the Windows drive root
    ''' and fills DiscStructure from it. There is no error handler here, so a line that does not fit
    ''' a parser raises to the caller.
    ''' </summary>
    Public Function WRD_GetDiscStructure(ByVal BusId As String) As WRD_DiscStructure()
        Dim Info As Object
        Dim i As Integer
        ' ReDim clears every row. The row search and the final trim treat an empty Session as the
        ' first free row.
        ReDim DiscStructure(1000)
        DiscStructure(0).FreeAudioVideoMB = ""
        DiscStructure(0).FreeDataMB = ""
        DiscStructure(0).FreeSectors = ""
        DiscStructure(0).LeadOutStart = ""
        DiscStructure(0).MsfLenght = ""
        DiscStructure(0).NrSessions = ""
        DiscStructure(0).NrTracks = ""
        DiscStructure(0).TocValic = ""
        DiscStructure(0).DiscIsEmpty = False
        DiscStructure(0).UnitReady = True
        For i = 0 To 1000
            DiscStructure(i).CopyAllowed = ""
            DiscStructure(i).FourChannels = ""
            DiscStructure(i).ISRC = ""
            DiscStructure(i).LbaStart = ""
            DiscStructure(i).MsfStart = ""
            DiscStructure(i).PreEmphasis = ""
            DiscStructure(i).Session = ""
            DiscStructure(i).SizeKb = ""
            DiscStructure(i).Track = ""
            DiscStructure(i).TrackType = ""
        Next
        i = 0
        If File.Exists(Left(WinDir, 3) & "X_Copy_Info.txt") Then
            File.Delete(Left(WinDir, 3) & "X_Copy_Info.txt")
            While File.Exists(Left(WinDir, 3) & "X_Copy_Info.txt")
                Application.DoEvents()
            End While
        End If
        myCommand = "cmd /C " & InfoPath & " /ID=" & SafeCommandArg(BusId) & " /NOCONFIRM > " & Left(WinDir, 3) & "X_Copy_Info.txt"
        ' The shell call runs on its own thread and reads myCommand, so myCommand must be set
        ' before Start and left alone while the thread is alive.
        Dim InfoThread As New System.Threading.Thread(AddressOf ExecuteScanDiscInfo)
        InfoThread.Priority = ThreadPriority.Highest
        InfoThread.Start()
        InfoThread.Priority = ThreadPriority.Highest
        While InfoThread.IsAlive
            Application.DoEvents()
        End While
        Dim Temp As String
        'Read X_Copy_Info.txt to get the disc layout
        Info = CreateObject("Scripting.FileSystemObject")
        Info = Info.OpenTextFile(Left(WinDir, 3) & "X_Copy_Info.txt")
        i = 0
        While Info.AtEndOfStream <> True
            Temp = Info.ReadLine()
            If InStr(Temp, "Disc capacity is", CompareMethod.Text) >= 1 Then ProcessDiscCapacityInfo(Temp)
            If InStr(Temp, "DiscInfo::", CompareMethod.Text) >= 1 Then ProcessDiscLayoutInfo(Temp)
            If InStr(Temp, "Leadout starts at LBA", CompareMethod.Text) >= 1 Then ProcessLeadOutInfo(Temp)
            If InStr(Temp, "Total MSF-Length of the disc is", CompareMethod.Text) >= 1 Then ProcessMsfLenghtInfo(Temp)
            ' Any line whose first character is a digit is taken as a track row.
            If IsNumeric(Left(Temp, 1)) Then ProcessDiscStructureInfo(Temp)
            If InStr(Temp, "inserted disc type", CompareMethod.Text) >= 1 Then ProcessDiscType(Temp)
            ' An empty disc sets row 0's Session to "0", so row 0 survives the final trim.
            If InStr(Temp, "The inserted disc is empty !", CompareMethod.Text) >= 1 Then
                DiscStructure(0).DiscIsEmpty = True
                DiscStructure(0).LeadOutStart = "0"
                DiscStructure(0).MsfLenght = "0"
                DiscStructure(0).NrSessions = "0"
                DiscStructure(0).NrTracks = "0"
                DiscStructure(0).TocValic = "0"
                DiscStructure(0).CopyAllowed = "0"
                DiscStructure(0).FourChannels = "0"
                DiscStructure(0).ISRC = "0"
                DiscStructure(0).LbaStart = "0"
                DiscStructure(0).MsfStart = "0"
                DiscStructure(0).PreEmphasis = "0"
                DiscStructure(0).Session = "0"
                DiscStructure(0).SizeKb = "0"
                DiscStructure(0).Track = "0"
                DiscStructure(0).TrackType = "0"
            End If
            If InStr(Temp, "Its capacity is ", CompareMethod.Text) >= 1 Then
                ProcessDiscEmptyInfo(Temp)
            End If
            ' A drive that is not ready zeroes every field and sets UnitReady False. The failure
            ' code below does the same.
            If InStr(Temp, "TestUnitReady() failed", CompareMethod.Text) >= 1 Then
                DiscStructure(0).UnitReady = False
                DiscStructure(0).DiscIsEmpty = False
                DiscStructure(0).FreeAudioVideoMB = "0"
                DiscStructure(0).FreeDataMB = "0"
                DiscStructure(0).FreeSectors = "0"
                DiscStructure(0).LeadOutStart = "0"
                DiscStructure(0).MsfLenght = "0"
                DiscStructure(0).NrSessions = "0"
                DiscStructure(0).NrTracks = "0"
                DiscStructure(0).TocValic = "0"
                DiscStructure(0).CopyAllowed = "0"
                DiscStructure(0).FourChannels = "0"
                DiscStructure(0).ISRC = "0"
                DiscStructure(0).LbaStart = "0"
                DiscStructure(0).MsfStart = "0"
                DiscStructure(0).PreEmphasis = "0"
                DiscStructure(0).Session = "0"
                DiscStructure(0).SizeKb = "0"
                DiscStructure(0).Track = "0"
                DiscStructure(0).TrackType = "0"
            End If
            If InStr(Temp, "Exiting with failure code 524319", CompareMethod.Text) >= 1 Then
                DiscStructure(0).UnitReady = False
                DiscStructure(0).DiscIsEmpty = False
                DiscStructure(0).FreeAudioVideoMB = "0"
                DiscStructure(0).FreeDataMB = "0"
                DiscStructure(0).FreeSectors = "0"
                DiscStructure(0).LeadOutStart = "0"
                DiscStructure(0).MsfLenght = "0"
                DiscStructure(0).NrSessions = "0"
                DiscStructure(0).NrTracks = "0"
                DiscStructure(0).TocValic = "0"
                DiscStructure(0).CopyAllowed = "0"
                DiscStructure(0).FourChannels = "0"
                DiscStructure(0).ISRC = "0"
                DiscStructure(0).LbaStart = "0"
                DiscStructure(0).MsfStart = "0"
                DiscStructure(0).PreEmphasis = "0"
                DiscStructure(0).Session = "0"
                DiscStructure(0).SizeKb = "0"
                DiscStructure(0).Track = "0"
                DiscStructure(0).TrackType = "0"
            End If
        End While
        Info.Close()
        If File.Exists(Left(WinDir, 3) & "X_Copy_Info.txt") Then
            File.Delete(Left(WinDir, 3) & "X_Copy_Info.txt")
        End If
        ' Finds the first row without a Session. The returned array ends at that row, so its last
        ' element is blank. Example: two track rows give a three-element array.
        For i = 0 To 1000
            If DiscStructure(i).Session = "" Then
                Exit For
            End If
        Next
        ReDim Preserve DiscStructure(i)
        Return DiscStructure

    End Function

    Friend Sub ExecuteScanDiscInfo()
        Shell(myCommand, AppWinStyle.Hide, True)
    End Sub

    ''' <summary>
    ''' Inside this UserControl, Left and Right would bind to Control.Left and Control.Right; these
    ''' two give the string functions back to the code of this class.
    ''' </summary>
    Private Shadows Function Left(ByVal Str As String, ByVal Length As Integer) As String
        Return Strings.Left(Str, Length)
    End Function

    Private Shadows Function Right(ByVal Str As String, ByVal Length As Integer) As String
        Return Strings.Right(Str, Length)
    End Function

    ''' <summary>
    ''' Removes the characters cmd treats specially: &amp; | &lt; &gt; ^ " %. Example: "1,0,0 &amp;
    ''' x" becomes "1,0,0  x". Finalize, EraseFast and the disc-info command pass their bus ID
    ''' through this.
    ''' </summary>
    Private Function SafeCommandArg(ByVal Value As String) As String
        Dim Unsafe As String = "&|<>^""%"
        Dim Index As Integer
        Dim Result As String = Value
        For Index = 1 To Len(Unsafe)
            Result = Replace(Result, Mid(Unsafe, Index, 1), "")
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Example: "... inserted disc type 3 ..." gives 3. The number must be followed by a space.
    ''' Otherwise the slice is empty and DiscType is 0.
    ''' </summary>
    Private Sub ProcessDiscType(ByVal StringToProcess As String)
        Dim Temp As String
        Temp = StringToProcess
        Temp = Right(StringToProcess, Len(Temp) - InStr(Temp, " inserted disc type", CompareMethod.Text))
        Temp = Replace(Temp, "inserted disc type ", "", 1, , CompareMethod.Text)
        Temp = Left(Temp, InStr(Temp, " ", CompareMethod.Text))
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        If IsNumeric(Temp) Then
            DiscStructure(0).DiscType = CInt(Temp)
        Else
            DiscStructure(0).DiscType = 0
        End If
    End Sub

    ''' <summary>
    ''' Takes the word just before each label. Example: "... 359847 free sectors" gives "359847",
    ''' and "... 702 MB data" gives "702". FreeAudioVideoMB is "-" when the line has no audio/video
    ''' figure. A line without "free sectors" or "MB data" makes Left get a negative length and
    ''' raises.
    ''' </summary>
    Private Sub ProcessDiscCapacityInfo(ByVal StringToProcess As String)
        Dim Temp As String
        Temp = StringToProcess
        Temp = Left(Temp, InStr(Temp, "free sectors", CompareMethod.Text) - 2)
        Temp = Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))
        DiscStructure(0).FreeSectors = Temp
        Temp = StringToProcess
        Temp = Left(Temp, InStr(Temp, "MB data", CompareMethod.Text) - 2)
        Temp = Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))
        DiscStructure(0).FreeDataMB = Temp
        Temp = StringToProcess
        If InStr(Temp, "MB audio/video", CompareMethod.Text) = 0 Then
            DiscStructure(0).FreeAudioVideoMB = "-"
        Else
            Temp = Left(Temp, InStr(Temp, "MB audio") - 2)
            Temp = Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))
            DiscStructure(0).FreeAudioVideoMB = Temp
        End If
    End Sub

    Private Sub ProcessDiscLayoutInfo(ByVal StringToProcess As String)
        Dim Temp As String
        Temp = ""
        ' Skips a fixed 22-character prefix, then takes the text up to two characters before
        ' "Number of Sessions" as TocValic.
        Temp = Right(StringToProcess, Len(StringToProcess) - 22)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        Temp = Left(Temp, InStr(Temp, "Number of Sessions", CompareMethod.Text) - 3)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(0).TocValic = Temp
        Temp = ""
        ' "Number of Sessions:" is 19 characters, so adding 19 to its start position skips the
        ' label and one more character. The same holds for the 17-character "Number of Tracks:".
        Temp = Right(StringToProcess, Len(StringToProcess) - (InStr(StringToProcess, "Number of Sessions:", CompareMethod.Text) + 19))
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        Temp = Left(Temp, InStr(Temp, "Number of Tracks", CompareMethod.Text) - 3)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(0).NrSessions = Temp
        Temp = ""
        Temp = Right(StringToProcess, Len(StringToProcess) - (InStr(StringToProcess, "Number of Tracks:", CompareMethod.Text) + 17))
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(0).NrTracks = Temp
    End Sub

    Private Sub ProcessLeadOutInfo(ByVal StringToProcess As String)
        Dim Temp As String
        Temp = ""
        ' "Leadout starts at LBA" is 21 characters. Skipping 22 drops it and the following
        ' character, so the label must start the line.
        Temp = Right(StringToProcess, Len(StringToProcess) - 22)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(0).LeadOutStart = Temp
    End Sub

    Private Sub ProcessMsfLenghtInfo(ByVal StringToProcess As String)
        Dim Temp As String
        Temp = ""
        ' "Total MSF-Length of the disc is" is 31 characters. Skipping 32 drops it and the
        ' following character, so the label must start the line.
        Temp = Right(StringToProcess, Len(StringToProcess) - 32)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(0).MsfLenght = Temp
    End Sub

    ''' <summary>
    ''' Appends one tab-separated track row at the first row whose Session is empty. Columns in
    ''' order: Session, Track (dashes removed), TrackType, LbaStart, MsfStart, SizeKb, FourChannels,
    ''' PreEmphasis, CopyAllowed, ISRC, with some columns in between skipped as marked below. ISRC
    ''' runs to the end of the line.
    ''' </summary>
    Private Sub ProcessDiscStructureInfo(ByVal StringToProcess As String)
        Dim ThisTab As Integer
        Dim Temp As String
        Dim i As Integer
        ' More than 1001 rows leaves i at 1001, and the first write below raises.
        For i = 0 To 1000
            If DiscStructure(i).Session = "" Then
                Exit For
            End If
        Next
        ThisTab = 1
        Temp = StringToProcess
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Left(Temp, InStr(ThisTab, Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).Session = Temp

        Temp = StringToProcess
        ' Searching from the tab's own position finds the same tab again, so this reads the second
        ' column.
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = Replace(Temp, "-", "", 1, , CompareMethod.Text)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).Track = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).TrackType = Temp

        ' A track type containing "Form" is followed directly by LbaStart. Any other type has one
        ' extra column, which is skipped here.
        If InStr(Temp, "Form", CompareMethod.Text) > 0 Then
            System.Windows.Forms.Application.DoEvents()
        Else
            Temp = StringToProcess
            ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        End If

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).LbaStart = Temp

        ' Two advances skip one column before MsfStart.
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).MsfStart = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).SizeKb = Temp

        ' Two advances skip one column before FourChannels.
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).FourChannels = Temp

        ' Two advances skip one column before PreEmphasis.
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).PreEmphasis = Temp

        ' Two advances skip one column before CopyAllowed.
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).CopyAllowed = Temp

        ' Two advances skip one column before ISRC.
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DiscStructure(i).ISRC = Temp
    End Sub

    ''' <summary>
    ''' Same parse as ProcessDiscCapacityInfo, for an empty disc's capacity line. Here "free
    ''' sectors" and "MB data" are matched case-sensitively.
    ''' </summary>
    Private Sub ProcessDiscEmptyInfo(ByVal StringToProcess As String)
        Dim Temp As String
        Temp = StringToProcess
        Temp = Left(Temp, InStr(Temp, "free sectors") - 2)
        Temp = Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))
        DiscStructure(0).FreeSectors = Temp
        Temp = StringToProcess
        Temp = Left(Temp, InStr(Temp, "MB data") - 2)
        Temp = Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))
        DiscStructure(0).FreeDataMB = Temp
        Temp = StringToProcess
        If InStr(Temp, "MB audio/video", CompareMethod.Text) = 0 Then
            DiscStructure(0).FreeAudioVideoMB = "-"
        Else
            Temp = Left(Temp, InStr(Temp, "MB audio/video") - 2)
            Temp = Right(Temp, Len(Temp) - InStrRev(Temp, " ", , CompareMethod.Text))
            DiscStructure(0).FreeAudioVideoMB = Temp
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the control cannot work. Otherwise the array always has at least one
    ''' element.
    ''' </summary>
    Public Function WRD_GetDevices() As WRD_Devices()
        If myStatus = WRD_Status.CannotWork Then
            RaiseEvent WRD_OnError(5, "Unable To Continue", "WolverineRecDev has failed to initilize.")
            Exit Function
        Else
            ScanBus()
            If File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt") Then
                File.Delete(Left(WinDir, 3) & "X_Copy_Bus.txt")
            End If
            Return Devices
        End If
    End Function

    ''' <summary>
    ''' Lists devices by running the bus tool through cmd, with output captured in a text file at
    ''' the Windows drive root. Every line starting with a digit becomes one entry.
    ''' </summary>
    Private Sub ScanBus()
        Dim Info As Object
        Dim i As Integer
        Dim Temp As String

        On Error GoTo NO_ASPI

        IndexToReDimArrays = 0
        If myStatus = WRD_Status.CannotWork Then
            RaiseEvent WRD_OnError(3, "Internal Error", "Cannot Create Engine")
            Exit Sub
        End If
        'Read Bus Writers And Readers
        Dim FSOObject1 As New Scripting.FileSystemObject
        If File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt") Then
            File.Delete(Left(WinDir, 3) & "X_Copy_Bus.txt")
            While (File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt"))
                Application.DoEvents()
            End While
        End If
        myCommand = "cmd /C " & BusPath & " > " & Left(WinDir, 3) & "X_Copy_Bus.txt"
        Shell(myCommand, AppWinStyle.Hide, True)
        ReDim Devices(100)
        For i = 0 To 100
            Devices(i).CompleteString = ""
            Devices(i).BusId = ""
            Devices(i).Revision = ""
            Devices(i).Type = ""
        Next
        'Read X_Copy_Bus.txt to get the list of devices
        Info = FSOObject1.OpenTextFile(Left(WinDir, 3) & "X_Copy_Bus.txt")
        i = 0
        While Info.AtEndOfStream <> True
            Temp = Info.ReadLine()
            If IsNumeric(Left(Temp, 1)) Then ProcessScanBus(Temp)
        End While
        Info.Close()
        ' IndexToReDimArrays is one less than the last filled index, so adding 1 keeps exactly the
        ' filled entries. Example: three device lines fill 0 to 2, and the array is trimmed to
        ' 0..2. With no device lines, a single blank entry is returned.
        If Devices(0).BusId = "" Then
            ReDim Devices(0)
        Else
            ReDim Preserve Devices(IndexToReDimArrays + 1)
        End If
        Exit Sub
NO_ASPI:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get Devices")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Adds one tab-separated line at the first entry with an empty BusId: bus ID, type (dashes
    ''' removed), then revision (the rest of the line). CompleteString keeps the whole line with
    ''' tabs turned into spaces. At most 101 entries fit. One more line makes the write raise and
    ''' sets CannotWork.
    ''' </summary>
    Private Sub ProcessScanBus(ByVal StringToProcess As String)
        On Error GoTo PS_SCAN_BUS
        Dim Temp As String
        Dim ThisTab As Integer = 1
        Dim i As Integer

        For i = 0 To 100
            If Devices(i).BusId = "" Then
                Exit For
            End If
        Next
        ' Read by the calling scan to trim its array. The three scans reset it at their start and
        ' must not overlap.
        IndexToReDimArrays = i - 1
        Devices(i).CompleteString = Replace(StringToProcess, vbTab, " ", 1, , CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Left(Temp, InStr(ThisTab, Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        Devices(i).BusId = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = Replace(Temp, "-", "", 1, , CompareMethod.Text)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        Devices(i).Type = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        Devices(i).Revision = Temp
        Exit Sub
PS_SCAN_BUS:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get Devices")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    Public Function WRD_GetRecDevices() As WRD_RecDevices()
        If myStatus = WRD_Status.CannotWork Then
            RaiseEvent WRD_OnError(5, "Unable To Continue", "WolverineRecDev has failed to initilize.")
            Exit Function
        Else
            ScanRecBus()
            If File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt") Then
                File.Delete(Left(WinDir, 3) & "X_Copy_Bus.txt")
            End If
            Return RecDevices
        End If
    End Function

    ''' <summary>
    ''' Same as ScanBus with the /REC switch, filling RecDevices.
    ''' </summary>
    Private Sub ScanRecBus()
        Dim Info As Object
        Dim i As Integer
        Dim Temp As String
        On Error GoTo NO_ASPI

        IndexToReDimArrays = 0
        If myStatus = WRD_Status.CannotWork Then
            RaiseEvent WRD_OnError(3, "Internal Error", "Cannot Create Engine")
            Exit Sub
        End If
        'Read Bus Writers And Readers
        Dim FSOObject1 As New Scripting.FileSystemObject
        If File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt") Then
            File.Delete(Left(WinDir, 3) & "X_Copy_Bus.txt")
            While (File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt"))
                Application.DoEvents()
            End While
        End If
        myCommand = "cmd /C " & BusPath & " /REC > " & Left(WinDir, 3) & "X_Copy_Bus.txt"
        Shell(myCommand, AppWinStyle.Hide, True)
        ReDim RecDevices(100)
        For i = 0 To 100
            RecDevices(i).CompleteString = ""
            RecDevices(i).BusId = ""
            RecDevices(i).Revision = ""
            RecDevices(i).Type = ""
        Next
        'Read X_Copy_Bus.txt to get the list of devices
        Info = FSOObject1.OpenTextFile(Left(WinDir, 3) & "X_Copy_Bus.txt")
        i = 0
        While Info.AtEndOfStream <> True
            Temp = Info.ReadLine()
            If IsNumeric(Left(Temp, 1)) Then ProcessRecScanBus(Temp)
        End While
        Info.Close()
        If RecDevices(0).BusId = "" Then
            ReDim RecDevices(0)
        Else
            ReDim Preserve RecDevices(IndexToReDimArrays + 1)
        End If
        Exit Sub
NO_ASPI:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get RecDevices")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    Private Sub ProcessRecScanBus(ByVal StringToProcess As String)
        On Error GoTo NO_ASPI
        Dim Temp As String
        Dim ThisTab As Integer = 1
        Dim i As Integer

        For i = 0 To 100
            If RecDevices(i).BusId = "" Then
                Exit For
            End If
        Next
        IndexToReDimArrays = i - 1
        RecDevices(i).CompleteString = Replace(StringToProcess, vbTab, " ", 1, , CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Left(Temp, InStr(ThisTab, Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        RecDevices(i).BusId = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = Replace(Temp, "-", "", 1, , CompareMethod.Text)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        RecDevices(i).Type = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        RecDevices(i).Revision = Temp
        Exit Sub
NO_ASPI:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get RecDevices")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    Public Function WRD_GetDeepDevices() As WRD_DeepDevices()
        If myStatus = WRD_Status.CannotWork Then
            RaiseEvent WRD_OnError(5, "Unable To Continue", "WolverineRecDev has failed to initilize.")
            Exit Function
        Else
            ScanDeepBus()
            If File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt") Then
                File.Delete(Left(WinDir, 3) & "X_Copy_Bus.txt")
            End If
            Return DeepDevices
        End If
    End Function

    ''' <summary>
    ''' Same as ScanBus with the /PROP switch, filling DeepDevices with capability columns.
    ''' </summary>
    Private Sub ScanDeepBus()
        Dim Info As Object
        Dim i As Integer
        Dim Temp As String

        On Error GoTo NO_ASPI

        IndexToReDimArrays = 0
        If myStatus = WRD_Status.CannotWork Then
            RaiseEvent WRD_OnError(3, "Internal Error", "Cannot Create Engine")
            Exit Sub
        End If
        'Read Bus Writers And Readers
        Dim FSOObject1 As New Scripting.FileSystemObject
        If File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt") Then
            File.Delete(Left(WinDir, 3) & "X_Copy_Bus.txt")
            While (File.Exists(Left(WinDir, 3) & "X_Copy_Bus.txt"))
                Application.DoEvents()
            End While
        End If
        myCommand = "cmd /C " & BusPath & " /PROP > " & Left(WinDir, 3) & "X_Copy_Bus.txt"
        Shell(myCommand, AppWinStyle.Hide, True)
        ReDim DeepDevices(100)
        For i = 0 To 100
            DeepDevices(i).CompleteString = ""
            DeepDevices(i).BusId = ""
            DeepDevices(i).Type = ""
            DeepDevices(i).Revision = ""
            DeepDevices(i).CACHE = ""
            DeepDevices(i).CDR = ""
            DeepDevices(i).CDRW = ""
            DeepDevices(i).DAO = ""
            DeepDevices(i).DVDplusR = ""
            DeepDevices(i).DVDplusRW = ""
            DeepDevices(i).DVDR = ""
            DeepDevices(i).DVDRAM = ""
            DeepDevices(i).DVDROM = ""
            DeepDevices(i).READ = ""
            DeepDevices(i).SAO = ""
            DeepDevices(i).SPEED = ""
        Next
        'Read X_Copy_Bus.txt to get the list of devices
        Info = FSOObject1.OpenTextFile(Left(WinDir, 3) & "X_Copy_Bus.txt")
        i = 0
        While Info.AtEndOfStream <> True
            Temp = Info.ReadLine()
            If IsNumeric(Left(Temp, 1)) Then ProcessDeepScanBus(Temp)
        End While
        Info.Close()
        If DeepDevices(0).BusId = "" Then
            ReDim DeepDevices(0)
        Else
            ReDim Preserve DeepDevices(IndexToReDimArrays + 1)
        End If
        Exit Sub
NO_ASPI:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get DeepDevices")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Columns after the revision, in order: CDR, CDRW, DVDROM, DVDR, DVDRAM, DVDplusR, DVDplusRW,
    ''' DVDDualLayer, READ, SAO, DAO, SPEED, CACHE. Every column, CACHE included, must be followed
    ''' by a tab. Otherwise Left gets a negative length and the handler sets CannotWork.
    ''' </summary>
    Private Sub ProcessDeepScanBus(ByVal StringToProcess As String)
        On Error GoTo NO_ASPI
        Dim Temp As String
        Dim ThisTab As Integer = 1
        Dim i As Integer

        For i = 0 To 100
            If DeepDevices(i).BusId = "" Then
                Exit For
            End If
        Next
        IndexToReDimArrays = i - 1
        DeepDevices(i).CompleteString = Replace(StringToProcess, vbTab, " ", 1, , CompareMethod.Text)
        Temp = StringToProcess
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Left(Temp, InStr(ThisTab, Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).BusId = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = Replace(Temp, "-", "", 1, , CompareMethod.Text)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).Type = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).Revision = Temp

        'CDR
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).CDR = Temp
        'CDRW
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).CDRW = Temp
        ' DVDROM
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).DVDROM = Temp
        'DVDR
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).DVDR = Temp
        'DVDRAM
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).DVDRAM = Temp
        ' DVDplusR
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).DVDplusR = Temp
        ' DVDplusRW
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).DVDplusRW = Temp
        'Dual Layer
        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).DVDDualLayer = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).READ = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).SAO = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).DAO = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).SPEED = Temp

        Temp = StringToProcess
        ThisTab = InStr(ThisTab + 1, Temp, vbTab, CompareMethod.Text)
        Temp = Right(Temp, Len(Temp) - ThisTab)
        Temp = Left(Temp, InStr(Temp, vbTab, CompareMethod.Text) - 1)
        Temp = LTrim(Temp)
        Temp = RTrim(Temp)
        DeepDevices(i).CACHE = Temp
        Exit Sub
NO_ASPI:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get DeepDevices")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Folder of this assembly, with its trailing backslash. Example: "C:\App\Control.dll" gives
    ''' "C:\App\". The tools are looked for in a "WolverineRecDev" subfolder and Console.exe beside
    ''' the assembly.
    ''' </summary>
    Private Function GetMyDir() As String
        Dim MyDir As String
        On Error GoTo NO_APP_PATH
        MyDir = System.Reflection.Assembly.GetExecutingAssembly().Location
        Return Left(MyDir, InStrRev(MyDir, "\"))
NO_APP_PATH:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get System Information")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Function

    Private Function GetTempDir() As String
        On Error GoTo NO_APP_PATH
        Return Path.GetTempPath()
NO_APP_PATH:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get Temp Directory")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Function

    Public Declare Function GetWindowsDirectory Lib "kernel32.dll" Alias _
     "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Int32) _
     As Int32

    ''' <summary>
    ''' Also sets the WinDir field. The API returns the path length, which trims the 255-space
    ''' buffer. If the call fails it returns 0 and WinDir becomes empty. Output text files go to
    ''' Left(WinDir, 3), the drive root of the Windows folder.
    ''' </summary>
    Private Function GetWinDir()
        Dim wdSize As Int32
        WinDir = Space(255)
        wdSize = GetWindowsDirectory(WinDir, 255)
        WinDir = Left(WinDir, wdSize)
        Return WinDir
    End Function

    ''' <summary>
    ''' Any other platform reaches Exit Function and returns the enum's first member, Win9x.
    ''' </summary>
    Private Function GetOSVersion() As WRD_OsVersion
        On Error GoTo NO_OS_VERSION
        Dim ver As OperatingSystem = Environment.OSVersion
        If ver.Platform = PlatformID.Win32NT Then
            Return WRD_OsVersion.WinNt
        End If
        If ver.Platform = PlatformID.Win32Windows Then
            Return WRD_OsVersion.Win9x
        End If
        Exit Function
NO_OS_VERSION:
        RaiseEvent WRD_OnError(Err.Number, Err.Description, "Cannot Get OS Type")
        RaiseEvent WRD_OnStatusChange(WRD_Status.CannotWork)
        myStatus = WRD_Status.CannotWork
        Err.Clear()
    End Function

End Class
