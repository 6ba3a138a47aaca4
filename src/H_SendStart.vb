' Performs the three exchanges that follow the handshake and checks the password. Only when all
' three replies arrive does it turn the third reply's bytes into text with MCodeREAD and store
' that text in RadioPassword. It then sets PassWordFlag by whether TextBox1 equals SuperKey or that
' text.
Module H_SendStart
    Public Function SendStart1() As Boolean
        Try
            If SCsend1(TX2, &H1, RwLatency, RWCycles, 8, "53") = False Then
                Runss = "02 返回失败" & RRss & " ,[" & TT1 & "]"
            Else
                If SCsend1(TX6, 1, RwLatency, RWCycles, 1, "06") = False Then
                    Runss = "命令失败 " & RRss
                Else
                    If SCsend1(TX5, 1, RwLatency, RWCycles, 6, "") = False Then
                        Runss = "05 返回失败 " & RRss
                    Else
                        Dim Mimas, Mimas1 As String
                        Mimas = ""
                        For i = 0 To UBound(RR)
                            Mimas = Replace(Mimas & MCodeREAD(RR(i)), " ", "")
                        Next
                        RadioPassword = Mimas
                        Mimas1 = A.TextBox1.Text

                        Select Case Mimas1
                            Case SuperKey
                                PassWordFlag = True
                            Case Mimas
                                PassWordFlag = True
                            Case Else
                                PassWordFlag = False
                        End Select

                        Runcode = True
                    End If
                End If
            End If
        Catch ex As Exception

            Runcode = False
        End Try

        ' This function sets Runcode only on full success or on an exception; after a failed step
        ' it returns whatever Runcode already held.
        Return Runcode
    End Function
End Module
