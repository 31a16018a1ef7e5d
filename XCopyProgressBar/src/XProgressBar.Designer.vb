Partial Class XProgressBar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tmr_CreateIt As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tmr_CreateIt = New System.Windows.Forms.Timer(Me.components)
        '
        'tmr_CreateIt
        '
        Me.tmr_CreateIt.Enabled = True
        Me.tmr_CreateIt.Interval = 350
        '
        'XProgressBar
        '
        Me.AccessibleName = "DorbeNia XProgressBar"
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.ProgressBar
        Me.BackColor = System.Drawing.Color.Black
        Me.Name = "XProgressBar"
        Me.Size = New System.Drawing.Size(161, 181)

    End Sub

End Class
