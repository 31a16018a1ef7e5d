''' <summary>
''' With no arguments the form stays open until it is closed. With arguments it makes one call of
''' WolverineRecDev, prints what comes back and closes. Run it with its own folder as the current
''' folder.
''' </summary>
Module Program

    Sub Main(ByVal Args() As String)
        Dim Form As New MainForm
        If Args.Length = 0 Then
            Application.Run(Form)
        Else
            Form.Show()
            Form.Run(Args)
            Form.Close()
        End If
    End Sub

End Module
