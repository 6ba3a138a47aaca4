' The transfer window: Button1 runs one read (RorW True) or write (RorW False) with the radio.
Public Class AFRW
    Inherits Form
    Public RorW As Boolean
    Public PG As New ProgressBar With {.Dock = DockStyle.Top}
    Public WithEvents Button1 As New Button With {.Text = "Start", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = ProgName
        Width = 320
        Height = 110
        Controls.AddRange({PG, Button1})
    End Sub

    Private Sub Button1_Click() Handles Button1.Click
        Button1.Enabled = False
        Read_Comport(RorW)
    End Sub
End Class
