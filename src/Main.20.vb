' Sends one printer command over UDP, TCP or a serial port and puts the reply in RitornaCom,
' returning True on success and False on timeout or error. Each sender prefixes the command with
' PrimoCarattere; the UDP, serial and DCR senders also pass it through CompletaSF20 and send the
' ComandoSF20 text it leaves behind. The UDP and serial senders run an enquiry handshake and then
' send the command, and each step is a busy wait that pumps DoEvents until the Wait flags are
' cleared outside these methods or the timeout expires; they finish by sending bACK. The TCP
' senders instead write to the shared netstream and poll it every 10 ms, and any failure closes
' netstream and client1 and clears ServizioTCPattivo, so ApriTCPIP runs on the next call.
Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only after both the enquiry and the command are answered without a timeout,
    ''' with the reply taken from RispostaComandoUDP.
    ''' </summary>
    Private Function InviaUnoUDP(cCom As String) As Boolean
        Dim Attesa As Boolean = False
        Dim TempoPassato As Long = 0
        ' A Timeout of zero or less disables both timeout checks, so each wait ends only when its
        ' flags are cleared outside this method.
        Dim Timeout As Long = TimeoutRisposta

        Dim ComandoStampante As String = PrimoCarattere & cCom
        WaitRispostaUDP = False
        WaitRispostaComandoUDP = False
        ' CompletaSF20 works through shared state: it takes the prefixed command and leaves the
        ' finished text in ComandoSF20, which the next line reads.
        CompletaSF20(ComandoStampante)
        ComandoStampante = ComandoSF20
        ' Encoding.Default turns characters into bytes with a code page that depends on the
        ' runtime and machine, so non-ASCII characters may be sent differently elsewhere.
        Dim ByToSend As Byte() = System.Text.Encoding.Default.GetBytes(ComandoStampante)
        Try
            RXUdpClient.Connect(IPprint, PortaUDP)

            ' In the enquiry phase a NAK or an ERR starts the handshake again after 50 ms, while a
            ' timeout makes the method return False.
            Do
                TempoPassato = 0
                Attesa = False
                ' The bCAN byte goes out before each enquiry only when InviaCAN is exactly 1.
                If InviaCAN = 1 Then
                    RXUdpClient.Send(bCAN, 1)
                End If
                WaitRispostaUDP = True
                ' AspettoACKNAK is True only during this enquiry wait, and the command phase sets
                ' it back to False.
                AspettoACKNAK = True
                Dim InizioAttesa As DateTime = DateTime.Now
                RXUdpClient.Send(bENQ, 1)
                Do While WaitRispostaUDP
                    ' DoEvents lets queued window messages run during the busy wait, so the flags
                    ' can change while this loop spins.
                    My.Application.DoEvents()
                    If Timeout > 0 Then
                        Dim TempoAttuale As DateTime = DateTime.Now
                        Dim TempoT As TimeSpan = TempoAttuale.Subtract(InizioAttesa)
                        ' Elapsed milliseconds are built only from the Minutes, Seconds and
                        ' Milliseconds parts, so 1 min 2.5 s gives 60000 + 2000 + 500 = 62500, and
                        ' the Hours part is dropped.
                        TempoPassato = (TempoT.Minutes * 60 * 1000) + (TempoT.Seconds * 1000) + TempoT.Milliseconds
                        If TempoPassato >= Timeout Then
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            ' Clearing RispostaUDP on timeout stops a leftover NAK or ERR from
                            ' sending the code into the retry branch instead of the return False
                            ' branch.
                            RispostaUDP = ""
                            Attesa = True
                        End If
                    End If
                Loop

                If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                    Threading.Thread.Sleep(50)
                    Continue Do
                ElseIf Attesa = True Then
                    Attesa = False
                    RispostaUDP = ""
                    Return False
                End If

                ' Any other value of RispostaUDP ends the handshake and moves on to the command.
                Exit Do
            Loop

            Do
                AspettoACKNAK = False
                WaitRispostaUDP = True
                WaitRispostaComandoUDP = True
                ' The clock starts before Send, so the time spent sending counts toward
                ' TimeoutRisposta.
                Dim InizioAttesa As DateTime = DateTime.Now
                RXUdpClient.Send(ByToSend, ByToSend.Length)
                TempoPassato = 0
                Attesa = False
                Do While WaitRispostaUDP Or WaitRispostaComandoUDP
                    My.Application.DoEvents()
                    If TimeoutRisposta > 0 Then
                        Dim TempoAttuale As DateTime = DateTime.Now
                        Dim TempoT As TimeSpan = TempoAttuale.Subtract(InizioAttesa)
                        TempoPassato = (TempoT.Minutes * 60 * 1000) + (TempoT.Seconds * 1000) + TempoT.Milliseconds
                        If TempoPassato >= TimeoutRisposta Then
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            Attesa = True
                        End If
                    End If
                Loop

                ' A NAK or ERR resends the same bytes after 50 ms with no retry limit, and each
                ' pass restarts the clock.
                If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                    RispostaUDP = ""
                    Threading.Thread.Sleep(50)
                Else
                    ' A timeout also reaches this exit unless RispostaUDP still reads NAK or ERR,
                    ' and the Attesa check below then turns it into False.
                    Exit Do
                End If
            Loop

            If Attesa = True Then
                Attesa = False
                RispostaUDP = ""
                Return False
            End If

            ' Only a completed command is acknowledged with bACK; the reply then moves into
            ' RitornaCom and RispostaComandoUDP is emptied for the next call.
            RXUdpClient.Send(bACK, 1)
            RitornaCom = RispostaComandoUDP
            RispostaComandoUDP = ""

            Return True
        Catch ex As Exception
            ' Exceptions are swallowed, and on this path RitornaCom keeps whatever value it had
            ' before.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends the command with only the PrimoCarattere prefix, skipping the CompletaSF20 step, and
    ''' succeeds once at least 8 characters have arrived; after a success the connection stays open
    ''' for the next call.
    ''' </summary>
    Private Function InviaUnoTCP(cCom As String) As Boolean
        Dim Attesa As Boolean = False
        Dim FineStampa As Boolean = False
        Dim ReadBW As IO.BinaryWriter = Nothing
        Dim ReadBR As IO.BinaryReader = Nothing
        ' readNetwork(1536) declares 1537 bytes, which is the most a single Read can return.
        Dim readNetwork(1536) As Byte
        Dim TempoPassato As Long
        Dim NReadTotal As Long = 0
        Dim ResponseDATA As String = ""
        Dim ResponseString As String = ""
        Dim comando As String
        Dim Timeout As Long

        TempoPassato = 0

        comando = PrimoCarattere & cCom

        ' If ApriTCPIP leaves ServizioTCPattivo False, the call fails through FineTCP without
        ' writing anything.
        If ServizioTCPattivo = False Then
            ApriTCPIP()
            If ServizioTCPattivo = False Then
                GoTo FineTCP
            End If
        End If

        Dim Errore As Boolean = False

        Dim NRead As Long
        Attesa = False
        TempoPassato = 0
        Timeout = TimeoutRisposta

        Try
            ' A new reader and writer wrap netstream on every call and are not closed here, which
            ' leaves netstream open for later calls.
            ReadBW = New IO.BinaryWriter(netstream)
            ReadBR = New IO.BinaryReader(netstream)
        Catch ex As Exception
            Errore = True
        End Try
        If Errore = True Then GoTo FineTCP

        Dim nTotalReade As Integer

        Dim SerialDATAInBuffer As Boolean
        Dim BYtoRead As Byte()
        SerialDATAInBuffer = False
        Try
            If netstream.CanWrite Then
                BYtoRead = System.Text.Encoding.Default.GetBytes(comando)
                ReadBW.Write(BYtoRead, 0, BYtoRead.Length)
            Else
                Errore = True
            End If

            If Not Errore Then
                If netstream.CanRead Then
                    Do
                        ' Read runs only when DataAvailable is True, so a pass does not block; a
                        ' Read of 0 bytes means the peer closed the connection, and the call
                        ' fails.
                        If netstream.DataAvailable Then
                            NRead = 0
                            NRead = ReadBR.Read(readNetwork, 0, readNetwork.Length)
                            If NRead = 0 Then
                                GoTo FineTCP
                            End If
                            ' Chunks are appended because one reply can arrive over several reads.
                            ResponseDATA = ResponseDATA & System.Text.Encoding.Default.GetString(readNetwork, 0, CInt(NRead))
                            ResponseString = ResponseDATA
                            nTotalReade = ResponseString.Length
                            ' Fewer than 8 characters so far waits for the rest of the reply.
                            If nTotalReade >= 8 Then SerialDATAInBuffer = True
                        End If
                        ' The timeout counts 10 ms per pass rather than clock time, so
                        ' TimeoutRisposta 3000 allows 300 passes and time spent in Read is not
                        ' counted; a Timeout of zero or less ends after one pass.
                        Threading.Thread.Sleep(10)
                        TempoPassato += 10
                        If TempoPassato >= Timeout Then FineStampa = True
                    Loop Until FineStampa Or SerialDATAInBuffer
                    If FineStampa Then
                        FineStampa = False
                        GoTo FineTCP
                    End If
                    ' The whole accumulated text is returned, including anything past the first 8
                    ' characters.
                    RitornaCom = ResponseString
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

' Every failure lands here, including a swallowed exception or a stream that cannot read: the
' connection is closed and ServizioTCPattivo is cleared, so the next call reopens it through
' ApriTCPIP.
FineTCP:

        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try

        RitornaCom = ""
        Return False


    End Function

    ''' <summary>
    ''' Follows the same flow as InviaUnoTCP, but the command goes through CompletaSF20 and the
    ''' reply counts as complete only once it contains ChrW(3).
    ''' </summary>
    Private Function InviaUnoTCP_DCR(cCom As String) As Boolean
        Dim Attesa As Boolean = False
        Dim FineStampa As Boolean = False
        Dim ReadBW As IO.BinaryWriter = Nothing
        Dim ReadBR As IO.BinaryReader = Nothing
        Dim readNetwork(1536) As Byte
        Dim TempoPassato As Long
        Dim NReadTotal As Long = 0
        Dim ResponseDATA As String = ""
        Dim ResponseString As String = ""
        Dim comando As String
        Dim Timeout As Long

        Dim Posizione, Posizione2 As Integer
        Dim LoopDCR As Integer

        TempoPassato = 0

        comando = PrimoCarattere & cCom
        CompletaSF20(comando)
        comando = ComandoSF20

        If ServizioTCPattivo = False Then
            ApriTCPIP()
            If ServizioTCPattivo = False Then
                GoTo FineTCP
            End If
        End If

        Dim Errore As Boolean = False

        Dim NRead As Long
        Attesa = False
        TempoPassato = 0
        Timeout = TimeoutRisposta
        Posizione = 0
        Posizione2 = 0
        LoopDCR = 0
        Try
            ReadBW = New IO.BinaryWriter(netstream)
            ReadBR = New IO.BinaryReader(netstream)
        Catch ex As Exception
            Errore = True
        End Try
        If Errore = True Then GoTo FineTCP

        LoopDCR = 5
        Timeout = TimeoutRisposta

        Dim nTotalReade As Integer

        Dim SerialDATAInBuffer As Boolean
        Dim BYtoRead As Byte()
        SerialDATAInBuffer = False
        Try
            If netstream.CanWrite Then
                BYtoRead = System.Text.Encoding.Default.GetBytes(comando)
                ReadBW.Write(BYtoRead, 0, BYtoRead.Length)
            Else
                Errore = True
            End If

            If Not Errore Then
                If netstream.CanRead Then
                    Do
                        If netstream.DataAvailable Then
                            NRead = 0
                            NRead = ReadBR.Read(readNetwork, 0, readNetwork.Length)
                            If NRead = 0 Then
                                GoTo FineTCP
                            End If
                            ResponseDATA = ResponseDATA & System.Text.Encoding.Default.GetString(readNetwork, 0, CInt(NRead))
                            ResponseString = ResponseDATA
                            ' Until ChrW(3) appears the loop keeps reading, so a reply without it
                            ' fails on timeout.
                            If ResponseString.Contains(ChrW(3)) Then
                                Posizione = ResponseString.IndexOf(ChrW(2))
                                If Posizione > -1 Then
                                    ' Text up to and including the first ChrW(2) is dropped; if
                                    ' there is no ChrW(2), the whole text is kept.
                                    ResponseString = ResponseString.Substring(Posizione + 1)
                                End If
                                ' The last three characters are cut off, e.g. ChrW(2) &
                                ' "ABCDEFGHIJ" & ChrW(3) & "XY" becomes 13 characters after the
                                ' ChrW(2) cut and then "ABCDEFGHIJ" (10), which passes the check
                                ' below; if fewer than 3 characters remain, as with ChrW(2) &
                                ' ChrW(3), Substring throws and control reaches FineTCP.
                                ResponseString = ResponseString.Substring(0, ResponseString.Length - 3)
                                nTotalReade = ResponseString.Length
                                ' A framed reply shorter than 8 characters fails at once instead
                                ' of waiting for more data.
                                If nTotalReade < 8 Then
                                    GoTo FineTCP
                                End If
                                SerialDATAInBuffer = True
                            End If
                        End If
                        Threading.Thread.Sleep(10)
                        TempoPassato += 10
                        If TempoPassato >= Timeout Then FineStampa = True
                    Loop Until FineStampa Or SerialDATAInBuffer
                    If FineStampa Then
                        FineStampa = False
                        GoTo FineTCP
                    End If
                    RitornaCom = ResponseString
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

' Same teardown as InviaUnoTCP: the connection is closed and the next call reopens it.
FineTCP:

        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try

        RitornaCom = ""
        Return False


    End Function

    ''' <summary>
    ''' Runs the same two-phase handshake as InviaUnoUDP over SerialPort1, but closes the port and
    ''' clears COMattiva after a success or a timeout, so ApriCOM opens it again on the next call.
    ''' </summary>
    Private Function InviaUnoRS232(cCom As String) As Boolean
        Dim ComandoStampante As String = PrimoCarattere & cCom
        Dim Attesa As Boolean = False
        Dim TempoPassato As Long = 0
        Dim Timeout As Long = TimeoutRisposta

        WaitRispostaRS232 = False
        WaitRispostaComandoRS232 = False
        CompletaSF20(ComandoStampante)
        ComandoStampante = ComandoSF20
        Dim ByToSend As Byte() = System.Text.Encoding.Default.GetBytes(ComandoStampante)
        Try

            ' If ApriCOM does not open the port, the first Write throws InvalidOperationException
            ' and the catch returns False.
            If SerialPort1.IsOpen = False Then
                ApriCOM()
            End If

            Do
                TempoPassato = 0
                Attesa = False
                ' Three bCAN bytes go out before every enquiry attempt unconditionally, unlike the
                ' UDP path, which checks InviaCAN.
                SerialPort1.Write(bCAN, 0, 1)
                SerialPort1.Write(bCAN, 0, 1)
                SerialPort1.Write(bCAN, 0, 1)

                WaitRispostaRS232 = True
                AspettoACKNAK = True
                Dim InizioAttesa As DateTime = DateTime.Now
                SerialPort1.Write(bENQ, 0, 1)
                Do While WaitRispostaRS232
                    My.Application.DoEvents()
                    If Timeout > 0 Then
                        Dim TempoAttuale As DateTime = DateTime.Now
                        Dim TempoT As TimeSpan = TempoAttuale.Subtract(InizioAttesa)
                        TempoPassato = (TempoT.Minutes * 60 * 1000) + (TempoT.Seconds * 1000) + TempoT.Milliseconds
                        If TempoPassato >= Timeout Then
                            WaitRispostaRS232 = False
                            WaitRispostaComandoRS232 = False
                            RispostaRS232 = ""
                            Attesa = True
                        End If
                    End If
                Loop

                ' A NAK or ERR retries the enquiry after 50 ms with no limit on attempts.
                If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                    Threading.Thread.Sleep(50)
                    Continue Do
                ElseIf Attesa = True Then
                    Attesa = False
                    RispostaRS232 = ""
                    COMattiva = False
                    Try
                        If SerialPort1.IsOpen = True Then
                            SerialPort1.Close()
                        End If
                    Catch ex As Exception
                    End Try
                    Return False
                End If

                Exit Do
            Loop

            Do
                AspettoACKNAK = False
                WaitRispostaRS232 = True
                WaitRispostaComandoRS232 = True
                Dim InizioAttesa As DateTime = DateTime.Now
                SerialPort1.Write(ByToSend, 0, ByToSend.Length)
                TempoPassato = 0
                Attesa = False
                Do While WaitRispostaRS232 Or WaitRispostaComandoRS232
                    My.Application.DoEvents()
                    If TimeoutRisposta > 0 Then
                        Dim TempoAttuale As DateTime = DateTime.Now
                        Dim TempoT As TimeSpan = TempoAttuale.Subtract(InizioAttesa)
                        TempoPassato = (TempoT.Minutes * 60 * 1000) + (TempoT.Seconds * 1000) + TempoT.Milliseconds
                        If TempoPassato >= TimeoutRisposta Then
                            WaitRispostaRS232 = False
                            WaitRispostaComandoRS232 = False
                            ' Unlike the UDP path, a command timeout also clears RispostaRS232, so
                            ' the loop always exits and the Attesa check decides the result.
                            RispostaRS232 = ""
                            Attesa = True
                        End If
                    End If
                Loop

                If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                    RispostaRS232 = ""
                    Threading.Thread.Sleep(50)
                Else
                    Exit Do
                End If
            Loop

            If Attesa = True Then
                Attesa = False
                RispostaRS232 = ""
                COMattiva = False
                Try
                    If SerialPort1.IsOpen = True Then
                        SerialPort1.Close()
                    End If
                Catch ex As Exception
                End Try
                Return False
            End If

            ' bACK is written before the port closes so the acknowledgement actually goes out.
            SerialPort1.Write(bACK, 0, 1)
            RitornaCom = RispostaComandoRS232
            RispostaComandoRS232 = ""
            COMattiva = False
            Try
                If SerialPort1.IsOpen = True Then
                    SerialPort1.Close()
                End If
            Catch ex As Exception
            End Try
            Return True
        Catch ex As Exception
            ' An exception returns False without closing the port or clearing COMattiva, so an
            ' open port is reused by the next call without ApriCOM.
            Return False
        End Try
    End Function

End Class
