' Writes the rows that ReadFQData reads back to the radio. Each row goes as a 12-byte frame: &H57,
' a two-byte address computed as in ReadFQData, length 8, and bytes 4–11 of that ReadData row.
Module H_WriteData
Public Function WriteData(ByVal A As Integer, ByVal B As Integer) As Boolean
    Dim bArArray(11) As Byte

    WRITEMIMA()
    AFRW.PG.Maximum = B - A + 1 - &H52
    If SCsend1(TX6, &H1, RwLatency, RWCycles, &H1, "06") = False Then Runss = "命令失败 " & RRss : Return False
    bArArray(0) = &H57
    bArArray(3) = &H8
    Dim SS As Integer

    For i = A To B
        If i > &H26 And i < &H79 Then Continue For

        For K = 4 To 11
            bArArray(K) = ReadData(i, K)
        Next
        SS = (i - &H5) * &H8

        bArArray(1) = SS \ 256
        bArArray(2) = SS Mod 256
        Runcode = SCsend1(bArArray, 12, RwLatency + 10, RWCycles, &H1, "06")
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
