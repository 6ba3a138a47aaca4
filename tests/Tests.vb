' Runs the program's jobs against the radio stand-in on /tmp/analog1-pc (memory /tmp/analog1-memory.txt)
' and its rules against replies the tests give themselves on /tmp/analog1-test-radio; ./run.sh test starts both.
<TestFixture, SingleThreaded>
Public Class Tests
    Const Memory As String = "/tmp/analog1-memory.txt"
    Dim F As A
    Dim Closer As New Timer With {.Interval = 200}

    <OneTimeSetUp> Public Sub Start()
        ' F is the same default instance that the module code reaches as A, so the tests see its
        ' controls directly.
        F = Analog1.My.MyProject.Forms.A
        F.Show()
        ' Closes each modal box (FormMsgBox, MsgBox, Acom) as the user's OK would.
        AddHandler Closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(M) M.Modal).ToList().ForEach(Sub(M) M.Close())
        Closer.Start()
    End Sub

    <SetUp> Public Sub Reset()
        IO.File.Copy("stubs/memory.txt", Memory, True)
        ' SerialPort refuses a new PortName while open, so the port is closed first, and the next
        ' transfer opens it again.
        If F.SerialPort1.IsOpen Then F.SerialPort1.Close()
        F.SerialPort1.PortName = "/tmp/analog1-pc"
        Setting_Resave()
        ' Clearing the default instance makes the next access build a new transfer window, with
        ' Button1 enabled again and RorW back to False.
        Analog1.My.MyProject.Forms.AFRW = Nothing
        F.TextBox1.Text = ""
        F.TextBox2.Text = ""
    End Sub

    ' Opens the transfer window and presses its button, as A's Read and Write do.
    Private Sub Transfer(ByVal RorW As Boolean)
        Analog1.My.MyProject.Forms.AFRW.RorW = RorW
        Analog1.My.MyProject.Forms.AFRW.Show()
        ' Show comes first because PerformClick raises Click only on a visible, enabled button;
        ' the click runs the whole transfer before this returns.
        Analog1.My.MyProject.Forms.AFRW.Button1.PerformClick()
    End Sub

    <Test> Public Sub StartShowsSixteenChannelsAndTheBands()
        Assert.AreEqual(16, F.DGV.Rows.Count)
        Assert.AreEqual(2, F.ComboBox1.Items.Count)
        Assert.AreEqual(2, Com1Max)
    End Sub

    <Test> Public Sub ReadShowsTheRadiosChannelsAndSettings()
        Transfer(True)
        Assert.AreEqual(145.5, F.DGV(1, 0).Value)
        Assert.AreEqual("88.5", F.DGV(2, 0).Value)
        Assert.AreEqual("D023N", F.DGV(4, 1).Value)
        Assert.AreEqual("On", F.DGV(5, 1).Value)
        Assert.AreEqual("B", F.DGV(8, 0).Value)
        Assert.IsNull(F.DGV(1, 2).Value)
        ' Only rows holding a channel are listed: channel 3 is empty, so the list is 1, 2 and 4.
        Assert.AreEqual({1, 2, 4}, F.ComboBox14.Items.Cast(Of Integer).ToArray())
        Assert.AreEqual("4", F.ComboBox14.Text)
        Assert.AreEqual(3, F.ComboBox2.SelectedIndex)
        Assert.AreEqual(1, F.ComboBox8.SelectedIndex)
        Assert.IsTrue(F.CheckBox4.Checked)
        Transfer(True)
        Assert.AreEqual(3, F.ComboBox14.Items.Count)
        ' No channel in use and a stored channel above 15: the load still ends.
        Dim Lines() As String = IO.File.ReadAllLines(Memory)
        For i = 2 To 33
            Lines(i) = "FF FF FF FF FF FF FF FF"
        Next
        Lines(120) = "47 03 00 05 02 00 10 04"
        IO.File.WriteAllLines(Memory, Lines)
        Transfer(True)
        Assert.AreEqual(0, F.ComboBox14.Items.Count)
        Assert.IsFalse(Forminit)
    End Sub

    <Test> Public Sub WriteStoresTheTableAndTheNewPassword()
        Transfer(True)
        ReadData(7, 6) = &H60
        F.TextBox2.Text = "1234"
        Transfer(False)
        Threading.Thread.Sleep(500)
        Dim Lines() As String = IO.File.ReadAllLines(Memory)
        Assert.AreEqual("01 02 03 04 FF FF FF FF", Lines(0))
        Assert.AreEqual("00 00 60 14 00 00 55 14", Lines(2))
        Assert.AreEqual("", F.TextBox2.Text)
    End Sub

    <Test> Public Sub WrongPasswordMovesNothing()
        Dim Lines() As String = IO.File.ReadAllLines(Memory)
        Lines(0) = "01 02 03 04 FF FF FF FF"
        IO.File.WriteAllLines(Memory, Lines)
        Dim Before = ReadData.Clone()
        F.TextBox1.Text = "1299"
        F.TextBox2.Text = "5"
        Transfer(False)
        Assert.IsFalse(PassWordFlag)
        Transfer(True)
        Assert.IsFalse(PassWordFlag)
        Assert.AreEqual(Before, ReadData)
        Assert.AreEqual(Lines, IO.File.ReadAllLines(Memory))
        F.TextBox1.Text = "1234"
        Transfer(True)
        Assert.IsTrue(PassWordFlag)
        Assert.AreEqual("1234", RadioPassword)
    End Sub

    <Test> Public Sub PortThatCannotOpenAndTheSavedPort()
        F.SerialPort1.PortName = "/tmp/analog1-none"
        ' No device exists at this path, so COMopen swallows the open failure and returns False.
        Assert.IsFalse(COMopen(True))
        Setting_Resave()
        F.SerialPort1.PortName = "COM1"
        Get_PortName()
        Assert.AreEqual("/tmp/analog1-none", F.SerialPort1.PortName)
    End Sub

    <Test> Public Sub BandFollowsAFrequencyOutsideIt()
        F.ComboBox1.SelectedIndex = 0
        Assert.AreEqual({136, 174}, {RXFQMin, RXFQMax})
        Transfer(True)
        ' After the read the band is index 1, and the handler has moved the limits to 400 and 480.
        Assert.AreEqual(1, F.ComboBox1.SelectedIndex)
        Assert.AreEqual({400, 480}, {RXFQMin, RXFQMax})
    End Sub

    <Test> Public Sub ToneAndFrequencyText()
        For Each T In {({&HFF, &HFF, "OFF"}), ({&H23, &H80, "D023N"}), ({&H54, &HC1, "D154I"}), ({&H85, &H8, "88.5"})}
            ' Each case puts two bytes into row 8, which is radio address 24, and checks the text
            ' CTCss makes of them.
            ReadData(8, 4) = T(0)
            ReadData(8, 5) = T(1)
            Assert.AreEqual(T(2), CTCss(8, 4))
        Next
        For i = 4 To 7
            ReadData(7, i) = {0, &H50, &H45, &H14}(i - 4)
        Next
        ' The text is the hex of bytes 7 down to 4: 14, 45, 50, 00.
        Assert.AreEqual("14455000", FreqSS(7, 4))
    End Sub

    <Test> Public Sub OutOfRangeSettingIsReset()
        ReadData(&H7D, 5) = 12
        ' 12 is above the limit 9, so ReadDataCheckB returns 0 and also writes 0 back; 9 itself is
        ' kept.
        Assert.AreEqual(0, ReadDataCheckB(&H7D, 5, 9))
        Assert.AreEqual(0, ReadData(&H7D, 5))
        ReadData(&H7D, 5) = 9
        Assert.AreEqual(9, ReadDataCheckB(&H7D, 5, 9))
    End Sub

    ' Answers on the test pair's radio end: Reply gets each chunk that comes and gives the bytes to send, or Nothing.
    Private Function Answer(ByVal Reply As Func(Of Byte(), Byte())) As IO.FileStream
        Dim PortIn As New IO.FileStream("/tmp/analog1-test-radio", IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        Dim PortOut As New IO.FileStream("/tmp/analog1-test-radio", IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        Dim T As New Threading.Thread(Sub()
                                          Dim Buf(63) As Byte
                                          Try
                                              Do
                                                  ' Read returns whatever chunk has arrived, so Reply
                                                  ' works on chunks rather than whole frames, and C(0)
                                                  ' is a chunk's first byte.
                                                  Dim N As Integer = PortIn.Read(Buf, 0, 64)
                                                  Dim R() As Byte = Reply(Buf.Take(N).ToArray())
                                                  If R IsNot Nothing Then PortOut.Write(R, 0, R.Length) : PortOut.Flush()
                                              Loop
                                          Catch
                                          End Try
                                      End Sub) With {.IsBackground = True}
        T.Start()
        ' The program talks on the other end of the pair, and SetUp has closed the port, so the
        ' name can change.
        F.SerialPort1.PortName = "/tmp/analog1-test-pc"
        COMopen(True)
        Return PortIn
    End Function

    <Test> Public Sub ReadThatStopsHalfWayLeavesReadData()
        Dim Rows As Integer = 0
        Dim Radio = Answer(Function(C)
                               Select Case C(0)
                                   Case &H41, 6 : Return {6}
                                   Case 2 : Return {&H53, 0, 0, 0, 0, 0, 0, 0}
                                   Case 5 : Return {&HFF, &HFF, &HFF, &HFF, &HFF, &HFF}
                                   Case &H52
                                       Rows += 1
                                       ' Only the first three row requests get an answer; the
                                       ' fourth is left to time out.
                                       If Rows < 4 Then Return {&H57, C(1), C(2), 8, 1, 2, 3, 4, 5, 6, 7, 8}
                               End Select
                               Return Nothing
                           End Function)
        Dim Before = ReadData.Clone()
        Transfer(True)
        Radio.Close()
        ' Rows = 4 shows that the program asks for no row after the unanswered one, and ReadData
        ' keeps its old values.
        Assert.AreEqual(4, Rows)
        Assert.AreEqual(Before, ReadData)
        Assert.IsTrue(Analog1.My.MyProject.Forms.AFRW.Button1.Enabled)
    End Sub

    <Test> Public Sub WritePassesOverA86ReplyAndStopsOnAnyOther()
        Dim Frames As Integer = 0
        Dim Radio = Answer(Function(C)
                               If C(0) = 6 Then Return {6}
                               Frames += 1
                               ' The first frame gets &H86, which WriteData passes over; the
                               ' second gets &H15, which ends the write with False after 2 frames.
                               Return {If(Frames = 1, &H86, &H15)}
                           End Function)
        Assert.IsFalse(WriteData(5, &H82))
        Radio.Close()
        Assert.AreEqual(2, Frames)
    End Sub

    <Test> Public Sub NoRadioAnsweringFailsTheHandshake()
        F.SerialPort1.PortName = "/tmp/analog1-test-pc"
        COMopen(True)
        ' Nothing answers on the test pair here, so the handshake times out.
        Assert.IsFalse(Connect1())
        Setting_Resave()
        Transfer(True)
        Assert.IsFalse(F.SerialPort1.IsOpen)
    End Sub
End Class
