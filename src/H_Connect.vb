' Sends the handshake from WriteBuf row 1 expecting reply 06, after setting PassWordFlag True and
' resetting an RwLatency above 400 to 20; returns Runcode.
Module H_Connect
    Public Function Connect1() As Boolean
        PassWordFlag = True
        If RwLatency > 400 Then
            RwLatency = 20
        End If
        For u = 0 To &H7
            TX1(u) = WriteBuf(1, u)
        Next
        If SCsend1(TX1, &H8, RwLatency, RWCycles, &H1, "06") = False Then Runss = "握手命令失败 <" & RRss
        Return Runcode
    End Function
End Module
