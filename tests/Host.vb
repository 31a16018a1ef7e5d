Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Example
''' <summary>
''' The example's form shown on a thread of its own, as the program shows it, and the simulated
''' drives of the disc tools stand-in, laid out by each test.
''' </summary>
Friend Module Host

    Const Drives As String = "WOLVERINERECDEV/DRIVES/"
    Public Const Images As String = "../images/"

    ''' <summary>
    ''' Shows the example's form, runs Job on the form's thread and returns what the example printed
    ''' meanwhile. A Job that has not ended within two minutes fails the test.
    ''' </summary>
    Function Shown(ByVal Job As Action(Of MainForm)) As String
        Dim Printed As New StringWriter
        Dim Failure As Exception = Nothing
        Dim Saved As TextWriter = Console.Out
        Console.SetOut(TextWriter.Synchronized(Printed))
        Dim Worker As New Thread(Sub()
                                     Try
                                         Using Form As New MainForm
                                             Form.Show()
                                             Job(Form)
                                         End Using
                                     Catch Thrown As Exception
                                         Failure = Thrown
                                     End Try
                                 End Sub) With {.IsBackground = True}
        Worker.Start()
        Dim Ended As Boolean = Worker.Join(120000)
        Console.SetOut(Saved)
        Assert.True(Ended, "hung after: " & Printed.ToString())
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
        Return Printed.ToString()
    End Function

    ''' <summary>
    ''' Runs the example with these arguments and returns what it printed.
    ''' </summary>
    Function Example(ParamArray Args() As String) As String
        Return Shown(Sub(Form) Form.Run(Args))
    End Function

    Function LastLine(ByVal Printed As String) As String
        Return Printed.TrimEnd().Split(vbLf).Last()
    End Function

    ''' <summary>
    ''' Lets the form's thread handle its messages and timers for a while.
    ''' </summary>
    Sub Pump(ByVal Milliseconds As Integer)
        Dim Until As Date = Now.AddMilliseconds(Milliseconds)
        While Now < Until
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Runs Action, closes the message box it opens on this thread and returns the box's text;
    ''' Nothing when no box opened.
    ''' </summary>
    Function MessageOf(ByVal Action As Action) As String
        Dim Text As String = Nothing
        Dim Closer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler Closer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(F) TypeOf F IsNot MainForm).ToArray()
                                        Text = Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box)
                                        Box.Close()
                                    Next
                                End Sub
        Closer.Start()
        Action()
        Closer.Dispose()
        Return Text
    End Function

    Function Screenshot(ByVal Control As Control) As Bitmap
        Dim Shot As New Bitmap(Control.Width, Control.Height)
        Using Canvas As Graphics = Graphics.FromImage(Shot)
            Canvas.CopyFromScreen(Control.PointToScreen(Point.Empty), Point.Empty, Shot.Size)
        End Using
        Return Shot
    End Function

    ''' <summary>
    ''' Replaces the simulated drives with the writers 1,0,0 and 2,0,0 and the reader 3,0,0, all
    ''' empty, at the given SPEED, and empties the images folder.
    ''' </summary>
    Sub NewDrives(Optional ByVal Speed As Integer = 40)
        If Directory.Exists(Drives) Then Directory.Delete(Drives, True)
        If Directory.Exists(Images) Then Directory.Delete(Images, True)
        Directory.CreateDirectory(Images)
        For Each Drive As String() In {({"1,0,0", "SIM-WRITER ONE", "Yes"}), ({"2,0,0", "SIM-WRITER TWO", "Yes"}), ({"3,0,0", "SIM-READER", "No"})}
            Dim Writes As String = Drive(2)
            Directory.CreateDirectory(Drives & Drive(0))
            File.WriteAllText(Drives & Drive(0) & "/DEVICE", String.Join(vbTab, Drive(1), "2.10", Writes, Writes, "Yes", Writes, "No", Writes, Writes, "No", "Yes", Writes, Writes, Speed, "1024"))
        Next
    End Sub

    ''' <summary>
    ''' Puts a disc into the drive: blank without Tracks, else one track a type given (Audio or
    ''' Mode1), of 100, 200, … sectors.
    ''' </summary>
    Sub Insert(ByVal Id As String, ByVal Closed As Boolean, ParamArray Tracks() As String)
        Dim Disc As String = Drives & Id & "/DISC/"
        Directory.CreateDirectory(Disc)
        File.WriteAllText(Disc & "MEDIA", "1" & vbTab & "CD-R" & vbTab & "1000")
        For Index As Integer = 0 To Tracks.Length - 1
            File.WriteAllText(Disc & Format(Index + 1, "00") & "." & Tracks(Index), New String(Chr(65 + Index), 100 * (Index + 1)))
        Next
        If Closed Then File.WriteAllText(Disc & "CLOSED", "")
    End Sub

    ''' <summary>
    ''' The disc's track files with their contents, and CLOSED when the disc is finalized.
    ''' </summary>
    Function DiscIn(ByVal Id As String) As String
        Return String.Join(" ", Directory.GetFiles(Drives & Id & "/DISC").Where(Function(F) Not F.EndsWith("MEDIA")).OrderBy(Function(F) F).Select(Function(F) Path.GetFileName(F) & "=" & File.ReadAllText(F)))
    End Function

End Module
