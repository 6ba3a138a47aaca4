' Fills form A's channel grid and general-settings controls from the ReadData byte table once a
' read has finished. Grid row i takes its two frequencies from table row 2i+7 and its tone codes
' and flag bits from row 2i+8. The settings come from rows &H7D and &H7E. FreqSS and CTCss turn
' byte groups into display text, with the byte at the highest offset leading. ReadDataCheckB
' resets out-of-range setting bytes in the table itself, so loading can change the data that a
' later write sends.
Module G_ReadToLoad
    Public ReadBeginL As Boolean = False
    ''' <summary>
    ''' Read_Comport calls this only after a complete read, once CopyReadData has been copied into
    ''' ReadData; the only table bytes it changes are invalid ones it resets.
    ''' </summary>
    Public Sub ReadToLoad()
        Dim CHI As Integer
        Dim CLO As Integer
        Dim i As Integer

        Dim ReadDGVHZ As String
        Dim ReadDGVMX As String
        '-------------------------------
        Dim CTemp As Byte
        Dim CTemp1 As Byte
        Forminit = True '页面加载到数据标志
        A.ComboBox14.Items.Clear()
        With A

            For i = 0 To A.DGV.Rows.Count - 1
                ' Each channel uses two table rows: grid row 0 uses rows 7 and 8, row 1 uses 9 and
                ' 10, and so on; CHI holds the frequencies, CLO the tones and flags.
                CHI = 2 * i + 7
                CLO = CHI + 1
                ' Bytes 4–7 of row CHI give grid column 1 and bytes 8–11 give column 3.
                ReadDGVHZ = FreqSS(CHI, &H4)
                ReadDGVMX = FreqSS(CHI, &H8)

                CTemp = (ReadData(CLO, 8) And &H4) \ &H4
                CTemp = 0
                ' CTemp is held at 0 just above, so this first branch handles every row.
                If CTemp = 0 Then
                    ' All-F or all-zero text marks an unused channel; its cell is cleared and its
                    ' number is not added to ComboBox14.
                    If ReadDGVHZ = "FFFFFFFF" Or ReadDGVHZ = "00000000" Then
                        .DGV(1, i).Value = Nothing
                    Else

                        ' ComboBox14 collects the 1-based numbers of channels that hold a
                        ' frequency; the settings code after the loop selects from this list.
                        .ComboBox14.Items.Add(i + 1)
                        Dim Freq_hz As Single
                        ' The hex text is read as decimal digits: text "14455000" gives Val
                        ' 14455000, and dividing by 100000 gives 144.55.
                        Freq_hz = Val(ReadDGVHZ) / 100000

                        If RXFQMin <= Freq_hz And Freq_hz <= RXFQMax Then
                        Else
                            ' Steps ComboBox1 through its first Com1Max indices and stops at the
                            ' first one after which the frequency lies within RXFQMin..RXFQMax;
                            ' this ends early only if changing the selection changes those limits,
                            ' otherwise the last index stays selected.
                            Dim CBI As Integer
                            For CBI = 0 To Com1Max - 1
                                .CB1index = CBI
                                .ComboBox1.SelectedIndex = CBI
                                If RXFQMin <= Freq_hz And Freq_hz <= RXFQMax Then
                                    Exit For
                                End If
                            Next
                        End If
                        .DGV(1, i).Value = Val(ReadDGVHZ) / 100000
                    End If
                    If ReadDGVMX = "FFFFFFFF" Or ReadDGVMX = "00000000" Then
                        .DGV(3, i).Value = Nothing
                    Else
                        .DGV(3, i).Value = (Val(ReadDGVMX) / 100000)
                    End If
                Else
                    '--------------------------------
                    If ReadDGVHZ = "FFFFFFFF" Or ReadDGVHZ = "00000000" Then
                        A.DGV(1, i).Value = Nothing
                    Else

                        A.ComboBox14.Items.Add(i + 1)
                        Try
                            .DGV(1, i).Value = CInt(ReadDGVHZ) / 100000
                        Catch
                            A.DGV(1, i).Value = ""
                            ReadData(CHI, 11) = &HFF
                            ReadData(CHI, 8) = &HFF
                            ReadData(CHI, 9) = &HFF
                            ReadData(CHI, 10) = &HFF
                            Continue For
                        End Try
                    End If
                    .DGV(3, i).Value = .DGV(1, i).Value
                End If
                ' Rows without a first frequency stop here, so their tone and flag cells keep
                ' whatever they held before.
                If .DGV(1, i).Value = Nothing Then
                    Continue For
                End If
                If CTemp = 0 Then
                    ' The two tone codes come from bytes 4–5 and 6–7 of row CLO.
                    .DGV(2, i).Value = CTCss(CLO, &H4)
                    .DGV(4, i).Value = CTCss(CLO, &H6)
                Else
                    .DGV(2, i).Value = LangStr(1429)
                    .DGV(4, i).Value = LangStr(1429)
                End If
                ' Byte 8 of row CLO packs the flags; each single bit picks item 0 or 1 of its
                ' column's list, e.g. bit &H10 set puts Column5 item 1 in column 5.
                CTemp1 = ReadData(CLO, 8)
                .DGV(5, i).Value = .Column5.Items((CTemp1 And &H10) \ &H10)
                .DGV(6, i).Value = .Column6.Items((CTemp1 And &H4) \ &H4)
                .DGV(7, i).Value = .Column7.Items((CTemp1 And &H8) \ &H8)
                ' Bits 0–1 give 0 to 3: 0 shows item 1, 1 shows item 0, 2 shows item 2, and 3
                ' matches no case, so column 8 keeps its old value.
                Select Case ((CTemp1 And &H3) \ &H1)
                    Case 0
                        .DGV(8, i).Value = .Column8.Items(1)
                    Case 1
                        .DGV(8, i).Value = .Column8.Items(0)
                    Case 2
                        .DGV(8, i).Value = .Column8.Items(2)
                End Select
                .DGV(9, i).Value = .Column9.Items((CTemp1 And &H20) \ &H20)
                .DGV(10, i).Value = .Column10.Items((CTemp1 And &H40) \ &H40)
                .DGV(11, i).Value = .Column11.Items((CTemp1 And &H80) \ &H80)

            Next
        End With
        ReadBeginL = False
        With A
            ' A setting byte above its limit is zeroed in ReadData before use; for example, byte 5
            ' of row &H7D holding 12 with limit 9 becomes 0.
            .ComboBox2.SelectedIndex = ReadDataCheckB(&H7D, &H5, 9)

            .ComboBox3.SelectedIndex = ReadDataCheckB(&H7D, &H7, 10)

            ' Bits 2–3 of byte 4 give ComboBox8's index; if that index is not valid, the
            ' assignment throws, and both the control and those bits are reset to 0.
            Try
                .ComboBox8.SelectedIndex = (ReadData(&H7D, &H4) And &HC) \ 4
            Catch ex As Exception
                .ComboBox8.SelectedIndex = 0
                ReadData(&H7D, &H4) = ReadData(&H7D, &H4) And &HF3
            End Try

            .ComboBox4.SelectedIndex = ReadDataCheckB(&H7D, &H8, 9)

            .ComboBox5.SelectedIndex = ReadDataCheckB(&H7D, &HB, 5)

            'CheckBox1->LH
            .CheckBox1.Checked = (ReadData(&H7D, &H4) And &H2) <> 0
            'CheckBox2->TBOT
            .CheckBox2.Checked = (ReadData(&H7D, &H4) And &H1) <> 0

            ' CheckBox4 is the one setting in this method read from row &H7E.
            .CheckBox4.Checked = (ReadData(&H7E, &H9) And &H1) <> 0

            Try
                .ComboBox7.SelectedIndex = (ReadData(&H7D, &H4) And &H40) \ &H40
            Catch
                .ComboBox7.SelectedIndex = 0
                ReadData(&H7D, &H4) = ReadData(&H7D, &H4) And &H7F
            End Try
            Dim TTA As Byte
            ' Byte 10 of row &H7D holds a 0-based channel number; a value above 15 is replaced by
            ' &HFF, and the first listed channel, if any, is selected.
            TTA = ReadData(&H7D, 10)
            If TTA > 15 Then GoTo TTAT
            For i = 0 To .ComboBox14.Items.Count - 1
                ' Stored 2 selects the entry for channel 3; if that channel is empty it is not
                ' listed, and the selection stays unchanged.
                If Val(.ComboBox14.Items(i)) = ReadData(&H7D, 10) + 1 Then
                    .ComboBox14.SelectedIndex = i
                    Exit For
                End If
            Next
            GoTo TTAC
TTAT:
            ReadData(&H7D, 10) = &HFF
            If .ComboBox14.Items.Count > 0 Then .ComboBox14.SelectedIndex = 0
TTAC:

        End With
        Forminit = False '页面加载到数据标志

    End Sub
    ''' <summary>
    ''' Concatenates the hex text of bytes P+3, P+2, P+1 and P in that order; an exception from any
    ''' table access returns an empty string.
    ''' </summary>
    Public Function FreqSS(ByVal L As Integer, ByVal P As Integer) As String
        Dim BackS As String = ""
        Try
            BackS = NUMtoHEX(ReadData(L, P + 3)) & NUMtoHEX(ReadData(L, P + 2)) _
            & NUMtoHEX(ReadData(L, P + 1)) & NUMtoHEX(ReadData(L, P))
        Catch ex As Exception

        End Try
        Return BackS

    End Function
    ''' <summary>
    ''' Reads bytes P+1 and P as hex text and formats by the first character: F means off, 8 and C
    ''' give a D code ending in N or I ("8023" becomes "D023N"), and anything else is read as tenths
    ''' ("0885" gives 88.5).
    ''' </summary>
    Public Function CTCss(ByVal L As Integer, ByVal P As Integer) As String
        Dim BackS As String
        Dim Temp As String
        BackS = NUMtoHEX(ReadData(L, P + 1)) & NUMtoHEX(ReadData(L, P))
        Temp = Left(BackS, 1)
        Select Case Temp
            Case "F"
                If LangFlag Then
                    BackS = "关闭"
                Else
                    BackS = "OFF"
                End If
            Case "8"
                BackS = "D" & Mid(BackS, 2, 3) & "N"
            Case "C"
                BackS = "D" & Mid(BackS, 2, 3) & "I"
            Case Else
                BackS = Format(Val(BackS) / 10, "0.0")
        End Select
        CTCss = BackS
    End Function

    ''' <summary>
    ''' Writes 0 back to the table when the byte exceeds MX, so the caller always gets a value from
    ''' 0 to MX.
    ''' </summary>
    Public Function ReadDataCheckB(ByVal L As Integer, ByVal P As Integer, ByVal MX As Byte) As Byte
        If ReadData(L, P) > MX Then
            ReadData(L, P) = 0
        End If
        Return ReadData(L, P)
    End Function

End Module
