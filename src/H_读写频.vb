' Runs one read or write session with the radio over the serial port. It opens the port,
' handshakes with Connect1 and checks the password with SendStart1. It then transfers the channel
' and settings rows with ReadFQData or WriteData. A read replaces ReadData only after every row
' has arrived, and then refreshes the form through ReadToLoad.
Module H_读写频
    Public RWCount As Integer = 0
    ''' <summary>
    ''' RorW True reads from the radio; False writes to it.
    ''' </summary>
    Public Sub Read_Comport(ByVal RorW As Boolean)
        Dim comopenB As Boolean
        Dim connectOK As Boolean
        Dim sendStartB As Boolean = False
        Get_PortName()
        comopenB = COMopen(True)
        If comopenB = False Then
            Acom.ShowDialog()
            Exit Sub
        End If
        TnowRW = My.Computer.Clock.TickCount
        connectOK = Connect1()
        ' A failed handshake jumps to SendFail with sendStartB still False, so the port is closed,
        ' the failure message appears and the button is re-enabled.
        If connectOK = False Then

            GoTo SendFail
        End If

        sendStartB = SendStart1()
        Select Case sendStartB
            Case True
            Case False
                GoTo SendFail
        End Select
        ' SendStart1 sets PassWordFlag by comparing TextBox1 with the radio's password; on a
        ' mismatch the session ends before any channel data moves.
        Select Case PassWordFlag
            Case False
                MsgBox(LangStr(1422), MsgBoxStyle.OkOnly)
                AFRW.Close()
                A.SerialPort1.Close()
                AFRW.Button1.Enabled = True
                AFRW.Button1.Focus()

                Exit Sub
            Case True
        End Select
        Try
            Select Case RorW
                Case False
                    Dim WB As Boolean = WriteData(&H5, &H82)
                    If WB Then
                        FormMsgBox(ProgName, &H2, LangStr(1420), 300, 160)
                        If MIMACLEAR = True Then
                            A.TextBox1.Text = ""
                            A.TextBox2.Text = ""
                        End If
                    Else
                        FormMsgBox(ProgName, &H2, LangStr(1421), 300, 160)

                    End If
                    AFRW.Close()

                Case True
                    Dim RFQB As Boolean = ReadFQData(&H5, &H82)    '读取数据返回正常

                    If RFQB = True Then
                        ' Copies only rows 5–&H26 and &H79–&H82, the same rows ReadFQData fetched;
                        ' the rows in between keep their current values.
                        For i = &H5 To &H82
                            If i > &H26 And i < &H79 Then Continue For
                            For u = 0 To &HB
                                ReadData(i, u) = CopyReadData(i, u)
                            Next
                        Next
                        FormMsgBox(ProgName, &H2, LangStr(1418), 300, 160)
                        ReadToLoad()    '读取数据结尾
                        AFRW.Close()
                    Else
                        FormMsgBox(ProgName, &H2, LangStr(1419), 300, 160)
                        AFRW.Close()

                    End If
            End Select

            RWCount = 0
            Setting_Resave()
            AFRW.Button1.Enabled = True
            AFRW.Button1.Focus()
            A.SerialPort1.Close()
            Select Case MsgKey

                Case &H1, &H8
                    AFRW.Close()
                Case &H2
                    AFRW.PG.Value = 0
            End Select

        Catch ex As Exception
            FormMsgBox(ProgName, &H2, LangStr(1220), 300, 160)
            A.SerialPort1.Close()
            AFRW.Button1.Enabled = True
            Exit Sub
        End Try
        '如果不能连接则退出，
SendFail:
        ' Completed transfers also fall through to this label; sendStartB is then True, so nothing
        ' more happens here.
        If sendStartB = False Then
            A.SerialPort1.Close()
            FormMsgBox(ProgName, &H2, LangStr(1417), 300, 160)
            AFRW.Button1.Enabled = True
            AFRW.Button1.Focus()
            Exit Sub
        End If
    End Sub


End Module
