' The port dialog: lists the serial ports, takes any typed name (a pty path too) and saves it.
Public Class Acom
    Inherits Form
    Public ComboBox1 As New ComboBox With {.Dock = DockStyle.Top}
    Public WithEvents Button1 As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = ProgName
        Width = 260
        Height = 110
        ComboBox1.Items.AddRange(IO.Ports.SerialPort.GetPortNames())
        ComboBox1.Text = A.SerialPort1.PortName
        Controls.AddRange({ComboBox1, Button1})
    End Sub

    Private Sub Button1_Click() Handles Button1.Click
        A.SerialPort1.PortName = ComboBox1.Text
        Setting_Resave()
        AFRW.Button1.Enabled = True
        Close()
    End Sub
End Class
