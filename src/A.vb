' The main window: the 16-channel grid, the band list, the settings controls, the serial port,
' and the Read and Write buttons that open the transfer window.
Public Class A
    Inherits Form
    ''' <summary>
    ''' AllowUserToAddRows off keeps the grid at the 16 rows added in the constructor, with no blank
    ''' new-row at the end.
    ''' </summary>
    Public DGV As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
    ''' <summary>
    ''' Each ColumnN ends up at grid column index N, because the five text columns take indices 0 to
    ''' 4 and the flag columns are appended after them in order.
    ''' </summary>
    Public Column5, Column6, Column7, Column8, Column9, Column10, Column11 As DataGridViewComboBoxColumn
    Public ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox7, ComboBox8, ComboBox14 As ComboBox
    Public CheckBox1 As New CheckBox With {.Text = "LH"}
    Public CheckBox2 As New CheckBox With {.Text = "TBOT"}
    Public CheckBox4 As New CheckBox With {.Text = "Setting 4"}
    Public TextBox1 As New TextBox
    Public TextBox2 As New TextBox
    Public SerialPort1 As New IO.Ports.SerialPort
    Public Property CB1index As Integer
    ' The bands of ComboBox1, lowest and highest MHz.
    Dim Bands(,) As Single = {{136, 174}, {400, 480}}
    Dim Bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 130}

    Public Sub New()
        Text = ProgName
        Width = 960
        Height = 640
        For Each H In {"CH", "RX MHz", "RX tone", "TX MHz", "TX tone"}
            DGV.Columns.Add(H, H)
        Next
        Column5 = Flag("Flag 5", "Off", "On")
        Column6 = Flag("Flag 6", "Off", "On")
        Column7 = Flag("Flag 7", "Off", "On")
        Column8 = Flag("Flag 8", "A", "B", "C")
        Column9 = Flag("Flag 9", "Off", "On")
        Column10 = Flag("Flag 10", "Off", "On")
        Column11 = Flag("Flag 11", "Off", "On")
        DGV.Rows.Add(16)
        For i = 0 To 15
            ' The CH cell shows the channel number, which is one more than the row index, so row 0
            ' is channel 1.
            DGV(0, i).Value = i + 1
        Next
        ComboBox1 = List("Band", "136-174 MHz", "400-480 MHz")
        ' The handler copies the chosen band's limits into the shared RXFQMin and RXFQMax; index
        ' 1, for example, gives 400 and 480.
        AddHandler ComboBox1.SelectedIndexChanged, Sub()
                                                       RXFQMin = Bands(ComboBox1.SelectedIndex, 0)
                                                       RXFQMax = Bands(ComboBox1.SelectedIndex, 1)
                                                   End Sub
        ' Selecting here, after the handler is attached, fires it, so the limits start at 136 and
        ' 174; attaching it later would leave them at zero.
        ComboBox1.SelectedIndex = 0
        Com1Max = ComboBox1.Items.Count
        ComboBox2 = List("Setting 2", 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
        ComboBox3 = List("Setting 3", 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10)
        ComboBox4 = List("Setting 4", 0, 1, 2, 3, 4, 5, 6, 7, 8, 9)
        ComboBox5 = List("Setting 5", 0, 1, 2, 3, 4, 5)
        ComboBox7 = List("Setting 7", "Off", "On")
        ComboBox8 = List("Setting 8", "A", "B", "C")
        ComboBox14 = List("Channel")
        Bar.Controls.AddRange({CheckBox1, CheckBox2, CheckBox4, New Label With {.Text = "Password"}, TextBox1,
                               New Label With {.Text = "New password"}, TextBox2})
        For Each RW In {"Read", "Write"}
            Dim B As New Button With {.Text = RW}
            AddHandler B.Click, Sub()
                                    ' The first = assigns and the second compares, so Read sets
                                    ' RorW True and Write sets it False; each pass of For Each
                                    ' gives the lambda its own RW.
                                    AFRW.RorW = RW = "Read"
                                    ' AFRW is the default form instance, so both buttons show the
                                    ' same window.
                                    AFRW.Show()
                                End Sub
            Bar.Controls.Add(B)
        Next
        Controls.AddRange({DGV, Bar})
    End Sub

    Private Function Flag(ByVal Header As String, ByVal ParamArray Items() As Object) As DataGridViewComboBoxColumn
        Flag = New DataGridViewComboBoxColumn With {.HeaderText = Header}
        Flag.Items.AddRange(Items)
        DGV.Columns.Add(Flag)
    End Function

    ''' <summary>
    ''' DropDownList lets the box hold only one of its items, and each box goes into Bar right after
    ''' its label, in call order.
    ''' </summary>
    Private Function List(ByVal Label As String, ByVal ParamArray Items() As Object) As ComboBox
        List = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 80}
        List.Items.AddRange(Items)
        Bar.Controls.AddRange({New Label With {.Text = Label, .AutoSize = True}, List})
    End Function
End Class
