' The tables, protocol bytes and flags that the modules share, the serial helpers, the messages,
' and Sub Main, which starts the program.
Module H_Public
    ' Bytes 4–11 of row r are the radio's 8 bytes at address (r − 5) × 8.
    Public ReadData(&H82, &HB) As Byte
    Public CopyReadData(&H82, &HB) As Byte
    ' Row 1 is the handshake that Connect1 sends: "ANALOG1" and a 0.
    Public WriteBuf(,) As Byte = {{0, 0, 0, 0, 0, 0, 0, 0}, {&H41, &H4E, &H41, &H4C, &H4F, &H47, &H31, 0}}
    Public TX1(7) As Byte
    Public TX2() As Byte = {&H2}
    Public TX5() As Byte = {&H5}
    Public TX6() As Byte = {&H6}
    Public TX52() As Byte = {&H52, 0, 0, &H8}
    Public TX62() As Byte = {&H62}
    Public RR() As Byte
    Public RRss, Runss, RadioPassword, ProgName As String
    Public Runcode, PassWordFlag, LangFlag, Forminit As Boolean
    Public MIMACLEAR As Boolean = True
    Public TT1, TnowRW, MsgKey, Com1Max As Integer
    Public RwLatency As Integer = 20
    Public RWCycles As Integer = 10
    Public RXFQMin, RXFQMax As Single
    ' Holds no master key: a NUL character cannot be typed into TextBox1.
    Public SuperKey As String = vbNullChar

    Sub Main()
        LangFlag = Globalization.CultureInfo.CurrentUICulture.Name.StartsWith("zh")
        ProgName = "Analog1"
        Application.Run(A)
    End Sub

    ''' <summary>
    ''' Sends the first n bytes of buf and waits up to cycles steps of latency ms for replyLen bytes,
    ''' which go into RR; True, also put into Runcode, when all came and their hex text begins with expect.
    ''' </summary>
    Public Function SCsend1(ByVal buf() As Byte, ByVal n As Integer, ByVal latency As Integer, ByVal cycles As Integer, ByVal replyLen As Integer, ByVal expect As String) As Boolean
        Dim got As Integer = 0
        ReDim RR(replyLen - 1)
        RRss = ""
        TT1 = 0
        Runcode = False
        Try
            With A.SerialPort1
                .DiscardInBuffer()
                .Write(buf, 0, n)
                Do While got < replyLen And TT1 < latency * cycles
                    Threading.Thread.Sleep(latency)
                    TT1 += latency
                    If .BytesToRead > 0 Then got += .Read(RR, got, Math.Min(.BytesToRead, replyLen - got))
                Loop
            End With
            For i = 0 To got - 1
                RRss &= NUMtoHEX(RR(i))
            Next
            Runcode = got = replyLen And RRss.StartsWith(expect)
        Catch ex As Exception
        End Try
        Return Runcode
    End Function

    Public Function NUMtoHEX(ByVal b As Byte) As String
        Return b.ToString("X2")
    End Function

    ''' <summary>A password byte as its digit; any other value (&HFF, no digit) as a space.</summary>
    Public Function MCodeREAD(ByVal b As Byte) As String
        If b <= 9 Then Return CStr(b)
        Return " "
    End Function

    ''' <summary>Puts TextBox2's password, a digit a byte and &HFF past its end, at radio addresses 0–5.</summary>
    Public Sub WRITEMIMA()
        Dim M As String = A.TextBox2.Text
        For i = 0 To 5
            If i < M.Length Then ReadData(5, 4 + i) = Val(M(i)) Else ReadData(5, 4 + i) = &HFF
        Next
    End Sub

    Public Function LangStr(ByVal n As Integer) As String
        Select Case n
            Case 1220 : Return If(LangFlag, "传输出错。", "Transfer error.")
            Case 1417 : Return If(LangFlag, "电台没有应答。", "The radio does not answer.")
            Case 1418 : Return If(LangFlag, "读取完成。", "Read done.")
            Case 1419 : Return If(LangFlag, "读取失败。", "Read failed.")
            Case 1420 : Return If(LangFlag, "写入完成。", "Write done.")
            Case 1421 : Return If(LangFlag, "写入失败。", "Write failed.")
            Case 1422 : Return If(LangFlag, "密码错误。", "Wrong password.")
            Case 1429 : Return If(LangFlag, "无", "None")
        End Select
        Return ""
    End Function

    ''' <summary>Shows text modally with an OK button; MsgKey gets the button used (1 for OK).</summary>
    Public Sub FormMsgBox(ByVal title As String, ByVal style As Integer, ByVal text As String, ByVal width As Integer, ByVal height As Integer)
        Using F As New Form With {.Text = title, .Width = width, .Height = height, .StartPosition = FormStartPosition.CenterScreen}
            Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            F.Controls.AddRange({New Label With {.Text = text, .Dock = DockStyle.Fill}, OK})
            F.AcceptButton = OK
            MsgKey = F.ShowDialog()
        End Using
    End Sub

    Public Sub Get_PortName()
        If Not A.SerialPort1.IsOpen Then A.SerialPort1.PortName = My.Settings.PortName
    End Sub

    ''' <summary>Opens A.SerialPort1 (9600, 8N1, no handshake) if it is not open; False where it can't.</summary>
    Public Function COMopen(ByVal B As Boolean) As Boolean
        Try
            If Not A.SerialPort1.IsOpen Then A.SerialPort1.Open()
        Catch ex As Exception
        End Try
        Return A.SerialPort1.IsOpen
    End Function

    Public Sub Setting_Resave()
        My.Settings.PortName = A.SerialPort1.PortName
        My.Settings.Save()
    End Sub
End Module
