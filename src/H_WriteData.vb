' Writes the rows that ReadFQData reads back to the radio. Each row goes as a 12-byte frame: &H57,
' a two-byte address computed as in ReadFQData, length 8, and bytes 4–11 of that ReadData row.
Module H_WriteData
Public Function WriteData(ByVal FirstRow As Integer, ByVal LastRow As Integer) As Boolean
    Dim Frame(11) As Byte

    WRITEMIMA()
    AFRW.PG.Maximum = LastRow - FirstRow + 1 - &H52
    If SCsend1(TX6, &H1, RwLatency, RWCycles, &H1, "06") = False Then Runss = "命令失败 " & RRss : Return False
    Frame(0) = &H57
    Frame(3) = &H8
    Dim Address As Integer

    For i = FirstRow To LastRow
        If i > &H26 And i < &H79 Then Continue For

        For K = 4 To 11
            Frame(K) = ReadData(i, K)
        Next
        Address = (i - &H5) * &H8

        Frame(1) = Address \ 256
        Frame(2) = Address Mod 256
        Runcode = SCsend1(Frame, 12, RwLatency + 10, RWCycles, &H1, "06")
        If Runcode = False Then
            ' A failed send is passed over when the reply begins with &H86; any other failure
            ' ends the write with False.
            If RR(0) <> &H86 Then Return False
        End If
        AFRW.PG.Value += 1

    Next
    SCsend1(TX62, 1, RwLatency, RWCycles, &H1, "")
    Return True
End Function
End Module
