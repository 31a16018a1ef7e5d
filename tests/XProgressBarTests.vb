''' <summary>
''' XProgressBar's jobs on the example's form, read off the screen: each dot's circle passes through
''' the middle of its 8 by 8 box's left side.
''' </summary>
Public Class XProgressBarTests

    <Fact>
    Public Sub StartUpDrawsTheGridAgainAndAgainInItsColours()
        Shown(Sub(Form)
                  With Form.XProgressBar
                      .StartUp(Color.Navy, Color.Yellow, Color.Red, Color.Lime)
                      Pump(500)
                      ' Refresh forces a paint before the screenshot, and after the first half
                      ' second the sampled point still shows the background colour.
                      .Refresh()
                      Assert.Equal(Color.Navy.ToArgb(), Screenshot(Form.XProgressBar).GetPixel(1, 90).ToArgb())
                      Pump(500)
                      Dim Shot As Bitmap = Screenshot(Form.XProgressBar)
                      ' After another half second the same point shows the second colour; two of
                      ' the other points show the third colour and two show the first.
                      Assert.Equal({Color.Yellow, Color.Red, Color.Red, Color.Navy, Color.Navy}.Select(Function(C) C.ToArgb()), {Shot.GetPixel(1, 90), Shot.GetPixel(16, 170), Shot.GetPixel(100, 32), Shot.GetPixel(24, 24), Shot.GetPixel(5, 9)}.Select(Function(C) C.ToArgb()))
                  End With
              End Sub)
    End Sub

    <Fact>
    Public Sub SetNewValueColoursDotNPlusOneAndDrawsTheDotsUpToIt()
        Shown(Sub(Form)
                  With Form.XProgressBar
                      .StartUp(Color.Black, Color.White, Color.White, Color.Lime)
                      ' With ten dots to a row, as the positions below show, dot 40 ends the
                      ' fourth row. Dots 1 and 40 must come out in the fourth StartUp colour and
                      ' dot 41 in the given one, and Value reads 41.
                      .SetNewValue(40, Color.Red)
                      Pump(500)
                      Dim Shot As Bitmap = Screenshot(Form.XProgressBar)
                      ' Dot 1 at 5,5, dot 40 at 147,52, dot 41 at 5,68, dot 42 at 20,68.
                      Assert.Equal({Color.Lime, Color.Lime, Color.Red, Color.Black}.Select(Function(C) C.ToArgb()), {Shot.GetPixel(5, 9), Shot.GetPixel(147, 56), Shot.GetPixel(5, 72), Shot.GetPixel(20, 72)}.Select(Function(C) C.ToArgb()))
                      Assert.Equal(41, .Value)
                  End With
              End Sub)
    End Sub

    <Fact>
    Public Sub ADropRedrawsTheGridAndZeroClears()
        Shown(Sub(Form)
                  With Form.XProgressBar
                      .StartUp(Color.Black, Color.White, Color.White, Color.Lime)
                      .SetNewValue(40, Color.Red)
                      Pump(500)
                      ' Lowering the value redraws the grid, so dot 11 takes the new colour and
                      ' dot 41 goes back to the first colour.
                      .SetNewValue(10, Color.Blue)
                      Pump(500)
                      Dim Shot As Bitmap = Screenshot(Form.XProgressBar)
                      ' Dot 11 at 5,20 in the new colour; dot 41 at 5,68 is gone.
                      Assert.Equal({Color.Blue, Color.Black}.Select(Function(C) C.ToArgb()), {Shot.GetPixel(5, 24), Shot.GetPixel(5, 72)}.Select(Function(C) C.ToArgb()))
                      ' Zero takes effect at once, with no Pump before the screenshot, and Value
                      ' stays 0 rather than becoming 1.
                      .SetNewValue(0, Color.Blue)
                      Assert.Equal(Color.Black.ToArgb(), Screenshot(Form.XProgressBar).GetPixel(5, 24).ToArgb())
                      ' And the timer draws no dot again.
                      Pump(500)
                      Assert.Equal({Color.Black, Color.Black}.Select(Function(C) C.ToArgb()), {Screenshot(Form.XProgressBar).GetPixel(5, 24), Screenshot(Form.XProgressBar).GetPixel(5, 9)}.Select(Function(C) C.ToArgb()))
                      Assert.Equal(0, .Value)
                  End With
              End Sub)
    End Sub

    <Fact>
    Public Sub AValueOutsideTheRangeShowsAMessageAndChangesNothing()
        Dim Message As String = Nothing
        Shown(Sub(Form)
                  Form.XProgressBar.StartUp(Color.Black, Color.White, Color.White, Color.Lime)
                  Form.XProgressBar.SetNewValue(40, Color.Red)
                  ' 101 is refused with a message, while 100 is accepted, since a full read in
                  ' ProjectTests leaves Value at 101.
                  Message = MessageOf(Sub() Form.XProgressBar.SetNewValue(101, Color.Blue))
                  Pump(500)
                  ' The refused call leaves both Value and dot 41's colour as SetNewValue(40) left
                  ' them.
                  Assert.Equal(41, Form.XProgressBar.Value)
                  Assert.Equal(Color.Red.ToArgb(), Screenshot(Form.XProgressBar).GetPixel(5, 72).ToArgb())
              End Sub)
        Assert.Equal("DorbeNia XProgressBar does not support this value: 101", Message)
    End Sub

End Class
