''' <summary>
''' A square progress display drawn straight onto the control with GDI+: a grid of ten by ten cells,
''' plus one extra cell below it, each holding a small circle, or "dot". AssignValueCoordinates
''' places the dots at Load. StartUp resets the colours and dots and starts the timer. SetNewValue
''' only records the new length and the colour of the newest dot. Each tmr_CreateIt tick redraws the
''' grid with CreateBackground, then the circles with CreateValues, all from that shared state.
''' Nothing is painted in response to a paint event, so the visible bar depends on the timer keeping
''' it redrawn.
''' </summary>
Public Class XProgressBar

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' StartUp overwrites the first three colours. DefaultValueColor is read only by CreateValues
    ''' as the pen's starting colour, and each dot's own ForeColor replaces it before anything is
    ''' drawn.
    ''' </summary>
    Friend BackGroundColor As Color = Color.Black
    Friend OutLineColor As Color = Color.White
    Friend InLineColor As Color = Color.White
    Friend DefaultValueColor As Color = Color.LimeGreen

    ''' <summary>
    ''' Holds one more than the last accepted value, because SetNewValue stores NewValue + 1. It is
    ''' therefore also the number of dots CreateValues draws, and 0 means none are drawn.
    ''' </summary>
    Public Value As Integer 'Current Value 

    Friend CurrentVersion As String = "v1.0.20"
    Public AppRelease As String = "v1.0.20"

    ''' <summary>
    ''' The upper bound is 101, so indexes 0 to 101 exist. Only 1 to 101 are used, and dot N is
    ''' drawn once Value reaches N.
    ''' </summary>
    Friend Values(101) As myValues ' 101 Different Values

    ''' <summary>
    ''' One dot: the top-left corner of its circle in control pixels, the colour it is drawn in, and
    ''' a flag that CreateValues spreads to lower dots.
    ''' </summary>
    Friend Structure myValues

        Public X As Integer
        Public Y As Integer
        Public ForeColor As Color
        Public Active As Boolean

    End Structure

    ''' <summary>
    ''' The coordinates must be filled before the first tick, otherwise every circle would be drawn
    ''' at 0,0.
    ''' </summary>
    Private Sub XProgressBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AssignValueCoordinates()

    End Sub
    ''' <summary>
    ''' The timer is stopped while the state is reset, and Refresh erases whatever CreateGraphics
    ''' had drawn. Re-enabling the timer lets the next tick redraw with the new colours. The
    ''' DefaultValueColor argument goes only into each dot's ForeColor, not into the field of the
    ''' same name.
    ''' </summary>
    Public Sub StartUp(ByVal BackGroundColor As Color, ByVal OutLineColor As Color, ByVal InLineColor As Color, ByVal DefaultValueColor As Color)

        'Beging the EndLess Progressbar 

        tmr_CreateIt.Enabled = False
        Me.Refresh()

        Me.BackGroundColor = BackGroundColor
        Me.OutLineColor = OutLineColor
        Me.InLineColor = InLineColor

        Value = 0

        'Set to Default Color
        Dim X As Integer
        ' Index 0 is skipped to match the 1-based dot numbering used everywhere else.
        For X = 1 To 101

            Values(X).Active = False
            Values(X).ForeColor = DefaultValueColor

        Next

        tmr_CreateIt.Enabled = True

    End Sub
    ''' <summary>
    ''' Draws with CreateGraphics, so nothing here survives a Refresh or repaint, which is why each
    ''' tick calls it again. The outline is 160 by 180: ten 16-pixel columns by ten 16-pixel rows,
    ''' leaving a 20-pixel strip below the grid.
    ''' </summary>
    Private Sub CreateBackground()

        Me.BackColor = BackGroundColor 'choose your backcolor

        Dim XPen As New Pen(OutLineColor, 5)
        Dim XGraphics As Graphics = Me.CreateGraphics

        Dim InnerPen As Pen

        Dim xWidth As Single, yWidth As Single

        Dim StartX As Single = 0
        Dim StartY As Single = 0

        Dim EndX As Single = 0
        Dim EndY As Single = 0

        'outline
        xWidth = 160
        yWidth = 180

        XGraphics.DrawRectangle(XPen, StartX, StartY, xWidth, yWidth)

        'inner lines color
        InnerPen = New Pen(InLineColor, 1)

        'Inner Lines

        'Columes
        StartX = 16
        StartY = 0

        ' Only this first column line runs down to 180, which closes off the left cell of the
        ' bottom strip where dot 101 sits.
        EndX = 16
        EndY = 180
        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 32
        StartY = 0

        EndX = 32
        EndY = 160
        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 48
        StartY = 0

        EndX = 48
        EndY = 160
        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 64
        StartY = 0

        EndX = 64
        EndY = 160
        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 80
        StartY = 0

        EndX = 80
        EndY = 160

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 96
        StartY = 0

        EndX = 96
        EndY = 160

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 112
        StartY = 0

        EndX = 112
        EndY = 160

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 128
        StartY = 0

        EndX = 128
        EndY = 160

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 144
        StartY = 0

        EndX = 144
        EndY = 160

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)


        'rows
        StartX = 0
        StartY = 16

        EndX = 160
        EndY = 16

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 32

        EndX = 160
        EndY = 32

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 48

        EndX = 160
        EndY = 48

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 64

        EndX = 160
        EndY = 64

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 80

        EndX = 160
        EndY = 80

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 96

        EndX = 160
        EndY = 96

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 112

        EndX = 160
        EndY = 112

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 128

        EndX = 160
        EndY = 128

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 144

        EndX = 160
        EndY = 144

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)

        StartX = 0
        StartY = 160

        EndX = 160
        EndY = 160

        XGraphics.DrawLine(InnerPen, StartX, StartY, EndX, EndY)


        ' The Graphics object and both pens are created on every call, so they are released here
        ' each time.
        XGraphics.Dispose()
        XPen.Dispose()
        InnerPen.Dispose()

    End Sub
    ''' <summary>
    ''' Dots 1 to 100 fill the grid row by row, ten per row, so dot N is in row (N-1)\10 and column
    ''' (N-1) Mod 10. For example, dot 23 is row 2, column 2, at (36, 36). Offsets are 5, 20, then
    ''' 16 more per cell, with 147 in the last column, so each 8-pixel circle stays inside its
    ''' 16-pixel cell.
    ''' </summary>
    Private Sub AssignValueCoordinates()

        'assign the location of the values
        Values(1).X = 5
        Values(1).Y = 5

        Values(2).X = 20
        Values(2).Y = 5

        Values(3).X = 36
        Values(3).Y = 5

        Values(4).X = 52
        Values(4).Y = 5

        Values(5).X = 68
        Values(5).Y = 5

        Values(6).X = 84
        Values(6).Y = 5


        Values(7).X = 100
        Values(7).Y = 5

        Values(8).X = 116
        Values(8).Y = 5

        Values(9).X = 132
        Values(9).Y = 5

        Values(10).X = 147
        Values(10).Y = 5
        'first row 

        Values(11).X = 5
        Values(11).Y = 20

        Values(12).X = 20
        Values(12).Y = 20

        Values(13).X = 36
        Values(13).Y = 20

        Values(14).X = 52
        Values(14).Y = 20

        Values(15).X = 68
        Values(15).Y = 20

        Values(16).X = 84
        Values(16).Y = 20

        Values(17).X = 100
        Values(17).Y = 20

        Values(18).X = 116
        Values(18).Y = 20

        Values(19).X = 132
        Values(19).Y = 20


        Values(20).X = 147
        Values(20).Y = 20
        '2nd row 

        Values(21).X = 5
        Values(21).Y = 36

        Values(22).X = 20
        Values(22).Y = 36

        Values(23).X = 36
        Values(23).Y = 36

        Values(24).X = 52
        Values(24).Y = 36

        Values(25).X = 68
        Values(25).Y = 36

        Values(26).X = 84
        Values(26).Y = 36

        Values(27).X = 100
        Values(27).Y = 36

        Values(28).X = 116
        Values(28).Y = 36

        Values(29).X = 132
        Values(29).Y = 36

        Values(30).X = 147
        Values(30).Y = 36
        '3rd row 


        Values(31).X = 5
        Values(31).Y = 52

        Values(32).X = 20
        Values(32).Y = 52

        Values(33).X = 36
        Values(33).Y = 52

        Values(34).X = 52
        Values(34).Y = 52

        Values(35).X = 68
        Values(35).Y = 52

        Values(36).X = 84
        Values(36).Y = 52

        Values(37).X = 100
        Values(37).Y = 52

        Values(38).X = 116
        Values(38).Y = 52

        Values(39).X = 132
        Values(39).Y = 52

        Values(40).X = 147
        Values(40).Y = 52
        '4th row 

        Values(41).X = 5
        Values(41).Y = 68

        Values(42).X = 20
        Values(42).Y = 68

        Values(43).X = 36
        Values(43).Y = 68

        Values(44).X = 52
        Values(44).Y = 68

        Values(45).X = 68
        Values(45).Y = 68

        Values(46).X = 84
        Values(46).Y = 68

        Values(47).X = 100
        Values(47).Y = 68

        Values(48).X = 116
        Values(48).Y = 68

        Values(49).X = 132
        Values(49).Y = 68

        Values(50).X = 147
        Values(50).Y = 68
        '5th row 

        Values(51).X = 5
        Values(51).Y = 84

        Values(52).X = 20
        Values(52).Y = 84

        Values(53).X = 36
        Values(53).Y = 84

        Values(54).X = 52
        Values(54).Y = 84

        Values(55).X = 68
        Values(55).Y = 84

        Values(56).X = 84
        Values(56).Y = 84

        Values(57).X = 100
        Values(57).Y = 84

        Values(58).X = 116
        Values(58).Y = 84

        Values(59).X = 132
        Values(59).Y = 84

        Values(60).X = 147
        Values(60).Y = 84
        '6th row 


        Values(61).X = 5
        Values(61).Y = 100

        Values(62).X = 20
        Values(62).Y = 100

        Values(63).X = 36
        Values(63).Y = 100

        Values(64).X = 52
        Values(64).Y = 100

        Values(65).X = 68
        Values(65).Y = 100

        Values(66).X = 84
        Values(66).Y = 100

        Values(67).X = 100
        Values(67).Y = 100

        Values(68).X = 116
        Values(68).Y = 100

        Values(69).X = 132
        Values(69).Y = 100

        Values(70).X = 147
        Values(70).Y = 100
        '7th row 

        Values(71).X = 5
        Values(71).Y = 116

        Values(72).X = 20
        Values(72).Y = 116

        Values(73).X = 36
        Values(73).Y = 116

        Values(74).X = 52
        Values(74).Y = 116

        Values(75).X = 68
        Values(75).Y = 116

        Values(76).X = 84
        Values(76).Y = 116

        Values(77).X = 100
        Values(77).Y = 116

        Values(78).X = 116
        Values(78).Y = 116

        Values(79).X = 132
        Values(79).Y = 116

        Values(80).X = 147
        Values(80).Y = 116
        '8th row 

        Values(81).X = 5
        Values(81).Y = 132

        Values(82).X = 20
        Values(82).Y = 132

        Values(83).X = 36
        Values(83).Y = 132

        Values(84).X = 52
        Values(84).Y = 132

        Values(85).X = 68
        Values(85).Y = 132

        Values(86).X = 84
        Values(86).Y = 132

        Values(87).X = 100
        Values(87).Y = 132

        Values(88).X = 116
        Values(88).Y = 132

        Values(89).X = 132
        Values(89).Y = 132

        Values(90).X = 147
        Values(90).Y = 132
        '9tn row 

        Values(91).X = 5
        Values(91).Y = 148

        Values(92).X = 20
        Values(92).Y = 148

        Values(93).X = 36
        Values(93).Y = 148

        Values(94).X = 52
        Values(94).Y = 148

        Values(95).X = 68
        Values(95).Y = 148

        Values(96).X = 84
        Values(96).Y = 148

        Values(97).X = 100
        Values(97).Y = 148

        Values(98).X = 116
        Values(98).Y = 148

        Values(99).X = 132
        Values(99).Y = 148

        Values(100).X = 147
        Values(100).Y = 148
        '10th row cuts off at 100%

        Values(101).X = 5
        Values(101).Y = 164

    End Sub
    ''' <summary>
    ''' Nothing is drawn here; the next tick draws. For example, after SetNewValue(40, c) Value is
    ''' 41, dot 41 takes colour c, and the tick draws dots 1 to 41. Lower dots keep whatever colour
    ''' they were last given.
    ''' </summary>
    Public Sub SetNewValue(ByVal NewValue As Integer, ByVal ValueColor As Color)

        'These are the valid values!!
        If NewValue < 0 Or NewValue > 100 Then
            MsgBox("DorbeNia XProgressBar does not support this value: " & NewValue)
            Exit Sub
        End If

        ' Zero clears what is drawn and sets Value back to 0, so the next tick draws no dots.
        If NewValue = 0 Then
            Value = 0
            Me.Refresh()
            Exit Sub
        End If

        ' Value - 1 is the previous NewValue, so this is true only when the bar moves backwards,
        ' and the erase lets the shorter run be redrawn. For example, going from 50 (Value 51) to
        ' 30 gives 30 < 50 and redraws, while repeating 50 does not.
        If NewValue < (Value - 1) Then
            Me.Refresh()
            CreateBackground()
        End If

        Value = NewValue + 1
        Values(Value).ForeColor = ValueColor

    End Sub
    ''' <summary>
    ''' Draws dots 1 to Value as 8 by 8 circles, each in its own ForeColor. The tick calls it after
    ''' CreateBackground, so the circles land on top of the grid lines.
    ''' </summary>
    Private Sub CreateValues()
        If Value = 0 Then Exit Sub

        Dim XPen As New Pen(DefaultValueColor, 1)

        Dim I As Integer
        ' If any dot up to Value is flagged Active, every dot from 1 up to that one is flagged
        ' too. The drawing loop below does not read this flag.
        For I = 1 To Value

            If Values(I).Active = True Then

                Dim II As Integer
                For II = 1 To I

                    Values(II).Active = True

                Next

            End If

        Next

        Dim XGraphics As Graphics = Me.CreateGraphics
        For I = 1 To Value
            ' One pen is reused for every circle, with its colour switched per dot.
            XPen.Color = Values(I).ForeColor
            XGraphics.DrawEllipse(XPen, Values(I).X, Values(I).Y, 8, 8)
        Next

        XGraphics.Dispose()
        XPen.Dispose()

    End Sub
    ''' <summary>
    ''' Every tick rebuilds the whole picture from the stored state, grid first and then dots. This
    ''' repeated redraw is what brings the bar back after SetNewValue or StartUp calls Refresh.
    ''' </summary>
    Private Sub tmr_CreateIt_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmr_CreateIt.Tick

        CreateBackground()

        CreateValues()

    End Sub

End Class
