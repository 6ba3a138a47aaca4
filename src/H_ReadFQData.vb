' Reads channel rows 5–&H26 and settings rows &H79–&H82 from the radio into CopyReadData, twelve
' reply bytes per row, and advances the progress bar once per row. The first failed request
' returns False, and ReadData is left untouched.
Module H_ReadFQData
    Public Function ReadFQData(ByVal FirstRow As Integer, ByVal LastRow As Integer) As Boolean
        If SCsend1(TX6, &H1, RwLatency, RWCycles, &H1, "06") = False Then
            Runss = "命令失败 " & RRss
            Return False
        End If
        Dim Address As Integer

        '读写进度条最大值-----
        AFRW.PG.Maximum = LastRow - FirstRow + 1 - &H52
        For i = &H5 To &H26
            ' Each row covers 8 bytes of radio memory counted from row 5: row &H79 gives (121 − 5)
            ' × 8 = 928, sent as bytes 3 and 160.
            Address = (i - &H5) * &H8
            TX52(1) = Address \ 256
            TX52(2) = Address Mod 256
            Runss = "52 " & NUMtoHEX(TX52(1)) & " " & NUMtoHEX(TX52(2)) & " 08"
            Runcode = SCsend1(TX52, 4, RwLatency + 25, RWCycles, &HC, "")
            If Runcode = False Then Exit Function
            For F = 0 To 11
                CopyReadData(i, F) = RR(F)
            Next

            AFRW.PG.Value += 1
        Next
        For i = &H79 To &H82

            Address = (i - &H5) * &H8

            TX52(1) = Address \ 256

            TX52(2) = Address Mod 256
            Runcode = SCsend1(TX52, 4, RwLatency + 25, RWCycles, &HC, "")
            If Runcode = False Then Runss = "52 " & NUMtoHEX(TX52(1)) & " " & NUMtoHEX(TX52(2)) & " 08" : Exit Function
            For F = 0 To 11
                CopyReadData(i, F) = RR(F)
            Next
            AFRW.PG.Value += 1
        Next

        Return True

    End Function
End Module
