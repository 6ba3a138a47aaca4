' Stands in for the 16-channel radio: answers the program's serial protocol on its end of a pty
' pair. Arguments: that end's path and the memory file (8 hex bytes a line, line k holding
' addresses k × 8 to k × 8 + 7). The file is loaded at each handshake and saved when a session ends.
Module Radio
    ' One stream for each direction: Mono's FileStream writes back bytes it has read when one stream does both.
    Dim PortIn, PortOut As IO.FileStream
    Dim Mem As New List(Of Byte)

    Sub Main(ByVal Args() As String)
        Dim Handshake() As Byte = {&H41, &H4E, &H41, &H4C, &H4F, &H47, &H31, 0}
        Dim Last As New List(Of Byte)
        Dim Connected As Boolean = False
        PortIn = New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite, 1)
        PortOut = New IO.FileStream(Args(0), IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
        Do
            Dim B As Byte = Take(1)(0)
            Last.Add(B)
            If Last.Count > 8 Then Last.RemoveAt(0)
            If Last.SequenceEqual(Handshake) Then
                Mem = IO.File.ReadAllLines(Args(1)).SelectMany(Function(L) L.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).Select(Function(H) Convert.ToByte(H, 16)).ToList()
                Connected = True
                Send(6)
            ElseIf Connected Then
                Select Case B
                    Case 2 : Send(Text.Encoding.ASCII.GetBytes("STANDIN1"))
                    Case 6 : Send(6)
                    Case 5 : Send(Mem.GetRange(0, 6).ToArray())
                    Case &H52, &H57
                        Dim Head() As Byte = Take(3)
                        Dim Address As Integer = Head(0) * 256 + Head(1)
                        If B = &H57 Then
                            Dim Data() As Byte = Take(8)
                            For i = 0 To 7
                                Mem(Address + i) = Data(i)
                            Next
                            Send(6)
                        ElseIf Address + 8 <= Mem.Count Then
                            Send(New Byte() {&H57, Head(0), Head(1), 8}.Concat(Mem.GetRange(Address, 8)).ToArray())
                        End If
                    Case &H62
                        Dim Lines As New List(Of String)
                        For i = 0 To Mem.Count - 1 Step 8
                            Lines.Add(String.Join(" ", Mem.Skip(i).Take(8).Select(Function(M) M.ToString("X2"))))
                        Next
                        IO.File.WriteAllLines(Args(1), Lines)
                        Connected = False
                End Select
            End If
        Loop
    End Sub

    Function Take(ByVal N As Integer) As Byte()
        Dim Buf(N - 1) As Byte
        Dim Got As Integer = 0
        While Got < N
            Dim R As Integer = PortIn.Read(Buf, Got, N - Got)
            If R = 0 Then End
            Got += R
        End While
        Return Buf
    End Function

    Sub Send(ByVal ParamArray Bytes() As Byte)
        PortOut.Write(Bytes, 0, Bytes.Length)
        PortOut.Flush()
    End Sub
End Module
