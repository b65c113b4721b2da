' Sends one command to a device over UDP, TCP or a serial port, returns whether it was accepted,
' and leaves the reply text in RitornaCom. The UDP and RS232 paths use the same handshake: send
' ENQ and wait for ACK, resending after NAK or an unexpected reply, then send the command as
' completed by CompletaSF20, wait for the reply, and finish by sending ACK. Both paths poll shared
' Wait flags against TimeoutRisposta. On the serial path only the timeout clears those flags
' inside these methods, so the reply fields and flags must be set by handlers that run during
' DoEvents. The TCP path writes the command unchanged to the open stream, or hands off to
' InviaUnoTCP_DCR when CommType is 4.
Partial Public Class UsoComeECR
    Inherits System.Windows.Forms.Form

#Region "Variables"
    ''' <summary>
    ''' bACK, bENQ and bCAN hold single control bytes, and every send of them uses a count of 1.
    ''' </summary>
    Private bACK As Byte()
    Private bENQ As Byte()
    Private bCAN As Byte()
    ''' <summary>
    ''' Receives the result of CompletaSF20; the send methods call it and then read the completed
    ''' command back from here.
    ''' </summary>
    Private ComandoSF20 As String
    ''' <summary>
    ''' Reply text of the last successful send. TCP sets it to "" on failure, while UDP and RS232
    ''' leave the previous value untouched when they fail.
    ''' </summary>
    Private RitornaCom As String

    ''' <summary>
    ''' True while waiting for the answer to ENQ, set False once the command itself has been sent.
    ''' </summary>
    Private AspettoACKNAK As Boolean


#Region "Funzioni x gestione UDP"
    '-------------------------------- Gestione UDP -----------------------------
    '
    Private RXUdpClient As System.Net.Sockets.UdpClient
    ''' <summary>
    ''' Passed to Receive, which overwrites it with the sender of each datagram.
    ''' </summary>
    Private RemoteIpEndPoint As System.Net.IPEndPoint
    '--------------------------------------------------------------------------------
    Private RXbufferUDP As String
    ''' <summary>
    ''' WaitRispostaUDP waits for ACK/NAK and WaitRispostaComandoUDP for the framed reply; the
    ''' command loop runs while either is set.
    ''' </summary>
    Private WaitRispostaUDP As Boolean
    Private WaitRispostaComandoUDP As Boolean
    Private RispostaUDP As String
    ''' <summary>
    ''' Holds the reply with its leading character and last three characters removed.
    ''' </summary>
    Private RispostaComandoUDP As String
#End Region


#Region "TCP"
    ''' <summary>
    ''' Shared stream used by InviaUnoTCP. ServizioTCPattivo tells whether it is usable and is
    ''' cleared when a read returns 0 bytes.
    ''' </summary>
    Private netstream As System.Net.Sockets.NetworkStream
    Private ServizioTCPattivo As Boolean
#End Region

#Region "Funzioni RS232"
    ''' <summary>
    ''' Declared WithEvents so its handlers can run while the send loops call DoEvents.
    ''' </summary>
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Private COMattiva As Boolean

    ''' <summary>
    ''' Same roles as the UDP fields; the RS232 send loop only reads them and waits for them to
    ''' change.
    ''' </summary>
    Private RispostaRS232 As String
    Private RispostaComandoRS232 As String
    Private WaitRispostaRS232 As Boolean
    Private WaitRispostaComandoRS232 As Boolean

#End Region


#End Region
#Region "Funzione X invio su COM/TCP/UDP singolo Comando"
    Private Function InviaUnoUDP(ByVal cCom As String) As Boolean
        '-------------------------------------------------------------------------
        ' Funzione X invio su UDP del comando cCom
        ' restituisce TRUE se la risposta è ACK altrimenti FALSE
        '-------------------------------------------------------------------------
        Dim nTimer As Long = 0
        ' A value of 0 or less disables the timeout, so the wait loops then run until a reply
        ' arrives.
        Dim NTimeout As Long = TimeoutRisposta 'Timeout in ms

        Dim b() As Byte
        Dim ScadutoTempo As Boolean = False
        Dim comando As String
        comando = cCom

        ' Flags are reset so no state left over from an earlier call ends a wait early.
        WaitRispostaUDP = False
        WaitRispostaComandoUDP = False
        '--------------------------
        Dim dataInizio As DateTime
        ' The UDP and RS232 paths both send the completed form of the command; TCP sends cCom as
        ' given.
        CompletaSF20(comando)
        comando = ComandoSF20
        Dim BytesDaInviare() As Byte = System.Text.Encoding.Default.GetBytes(comando)
        '-------------------------------------------------------------------------

        Try

            ' Connect fixes the default remote endpoint, so the Send calls below need no address.
            RXUdpClient.Connect(IPprint, PortaUDP)
            '---------------------------------------------------
            ' INVIO ENQ 
            Do

                ' Each ENQ attempt restarts its own timeout window.
                nTimer = 0
                ScadutoTempo = False

                WaitRispostaUDP = True
                AspettoACKNAK = True
                '---------------------------------
                dataInizio = DateTime.Now
                RXUdpClient.Send(bENQ, 1)

                Do While WaitRispostaUDP

                    ' Available is polled so that Receive never blocks; the loop spins until data
                    ' or the timeout arrives.
                    If RXUdpClient.Available > 0 Then
                        b = RXUdpClient.Receive(RemoteIpEndPoint)
                        RXbufferUDP = System.Text.Encoding.Default.GetChars(b)

                        'ACK o NAK
                        If RXbufferUDP.Length = 1 Then

                            If RXbufferUDP = NAK Then
                                RispostaUDP = "NAK"
                                WaitRispostaUDP = False
                            ElseIf RXbufferUDP = ACK Then
                                RispostaUDP = "ACK"
                                WaitRispostaUDP = False
                            Else
                                RispostaUDP = "ERR"
                                WaitRispostaUDP = False
                            End If
                        Else
                            RispostaUDP = "ERR"
                            WaitRispostaUDP = False
                        End If

                    End If
                    If NTimeout > 0 Then
                        '--------------------------
                        Dim ts As TimeSpan = DateTime.Now.Subtract(dataInizio)
                        ' Elapsed time in ms from minutes, seconds and milliseconds, e.g. 1 min 2
                        ' s 500 ms gives 60000 + 2000 + 500 = 62500.
                        nTimer = ts.Minutes * 60 * 1000 + ts.Seconds * 1000 + ts.Milliseconds
                        '-------------------------------------------------------------------------------
                        If nTimer >= NTimeout Then

                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            RispostaUDP = ""
                            ScadutoTempo = True
                        End If

                    End If
                Loop

                ' The ENQ is resent after NAK or an unexpected reply, with a 50 ms pause each
                ' time. A timeout returns False; only an ACK moves on to the command.
                If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then

                    System.Threading.Thread.Sleep(50)

                ElseIf ScadutoTempo = True Then

                    ScadutoTempo = False
                    RispostaUDP = ""
                    InviaUnoUDP = False
                    Exit Function

                Else
                    Exit Do
                End If
            Loop
            '---------------------------------------------------
            ' INVIO COMANDO

            Do

                AspettoACKNAK = False
                ' The buffer is reset for each attempt because a reply may arrive over several
                ' datagrams that are appended below.
                RXbufferUDP = ""
                WaitRispostaUDP = True
                WaitRispostaComandoUDP = True
                dataInizio = DateTime.Now
                RXUdpClient.Send(BytesDaInviare, BytesDaInviare.Length)
                nTimer = 0
                ScadutoTempo = False

                Do While WaitRispostaUDP Or WaitRispostaComandoUDP

                    If RXUdpClient.Available > 0 Then
                        b = RXUdpClient.Receive(RemoteIpEndPoint)

                        RXbufferUDP = RXbufferUDP & System.Text.Encoding.Default.GetChars(b)

                        'ETX??
                        '-----------------------------
                        '
                        If RXbufferUDP.Substring(RXbufferUDP.Length - 1, 1) = ETX Then
                            ' se sulla stessa stringa c'è ACK ETX allora lo elimino
                            If RXbufferUDP.Substring(0, 1) = ACK Then
                                RispostaUDP = "ACK"
                                WaitRispostaUDP = False
                                RXbufferUDP = RXbufferUDP.Substring(1)
                            End If
                            RispostaComandoUDP = RXbufferUDP

                            ' Drops the first character and then the last three, e.g. a
                            ' 10-character frame leaves 9 characters and then 6.
                            RispostaComandoUDP = RispostaComandoUDP.Substring(1)
                            RispostaComandoUDP = RispostaComandoUDP.Substring(0, RispostaComandoUDP.Length - 3)
                            RXbufferUDP = ""

                            ' RispostaUDP is cleared so the check after the loop exits rather than
                            ' resending.
                            RispostaUDP = ""

                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False

                        ElseIf RXbufferUDP.Substring(0, 1) = ACK Then
                            RispostaUDP = "ACK"
                            WaitRispostaUDP = False
                            If RXbufferUDP.Length = 1 Then
                                RXbufferUDP = ""
                            Else
                                RXbufferUDP = RXbufferUDP.Substring(1)
                            End If

                        ElseIf RXbufferUDP.Substring(0, 1) = NAK Then
                            RispostaUDP = "NAK"
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            RXbufferUDP = ""

                        End If
                    End If
                    If TimeoutRisposta > 0 Then
                        '--------------------------
                        Dim ts As TimeSpan = DateTime.Now.Subtract(dataInizio)
                        nTimer = ts.Minutes * 60 * 1000 + ts.Seconds * 1000 + ts.Milliseconds
                        '-------------------------------------------------------------------------------
                        If nTimer >= TimeoutRisposta Then
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            ScadutoTempo = True
                        End If

                    End If
                Loop

                ' Only NAK or ERR cause a resend. A timeout leaves "" or "ACK" here, so it exits
                ' and is handled below.
                If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then

                    RispostaUDP = ""

                    System.Threading.Thread.Sleep(50)

                Else
                    Exit Do
                End If
            Loop

            If ScadutoTempo = True Then
                ScadutoTempo = False
                InviaUnoUDP = False
                RispostaUDP = ""
            Else
                ' The final ACK confirms the reply to the device, and only then is the reply
                ' published in RitornaCom.
                RXUdpClient.Send(bACK, 1)
                RitornaCom = RispostaComandoUDP
                RispostaComandoUDP = ""
                InviaUnoUDP = True


            End If


        Catch e As Exception
            ' Any exception during the exchange returns False without sending the final ACK.
            InviaUnoUDP = False
        End Try
    End Function
    Private Function InviaUnoTCP(ByVal cCom As String) As Boolean
        Dim ScadutoTempo As Boolean = False
        Dim EccezioneTCP As Boolean = False
        Dim mystream As System.IO.BinaryWriter = Nothing
        Dim myreader As System.IO.BinaryReader = Nothing
        Dim bytesrx(512) As Byte
        Dim RispostaDaEcr As String = ""
        Dim lunghezzaComando As Long = 0
        Dim bytesricevuti As String = ""
        Dim ComandoTX As String
        Dim b() As Byte

        ' CommType 4 uses a separate TCP routine, and none of the logic below runs.
        If CommType = 4 Then Return InviaUnoTCP_DCR(cCom)
        ' The connection is opened on demand. If it is still inactive after the attempt, the call
        ' fails through ErroreTCP.
        If Not (ServizioTCPattivo) Then
            ApriTCPIP()

        End If

        If Not (ServizioTCPattivo) Then
            GoTo ErroreTCP
        End If

        '-------------------------------------------------------------------------
        EccezioneTCP = False

        Try
            ' The reader and writer wrap the shared netstream and are created anew on each call.
            mystream = New System.IO.BinaryWriter(netstream)
            myreader = New System.IO.BinaryReader(netstream)
        Catch exc As Exception
            EccezioneTCP = True
        End Try

        If EccezioneTCP Then GoTo ErroreTCP
        Dim Intervallo As Long = TimeoutRisposta
        ScadutoTempo = False
        Dim contaTempo As Long = 0
        Dim HoRisposta As Boolean = False

        Try
            If netstream.CanWrite Then
                ComandoTX = cCom
                b = System.Text.Encoding.Default.GetBytes(ComandoTX)
                mystream.Write(b, 0, b.Length)

            Else
                EccezioneTCP = True
            End If

            If Not (EccezioneTCP) Then
                If netstream.CanRead Then
                    ' The loop reads whatever is available and appends it, ending on a long enough
                    ' reply or on the timeout.
                    Do While Not (ScadutoTempo) And Not (HoRisposta)

                        If netstream.DataAvailable Then
                            lunghezzaComando = myreader.Read(bytesrx, 0, bytesrx.Length)
                            ' A read of 0 bytes means the remote side closed the connection, so
                            ' the service is marked inactive and the next call reopens it.
                            If lunghezzaComando = 0 Then
                                ServizioTCPattivo = False
                                GoTo ErroreTCP
                            End If
                            bytesricevuti = bytesricevuti & System.Text.Encoding.Default.GetString(bytesrx, 0, CInt(lunghezzaComando))
                            RispostaDaEcr = bytesricevuti

                            ' A reply shorter than 8 characters so far waits for more data.
                            If RispostaDaEcr.Length >= 8 Then
                                HoRisposta = True

                            End If

                        End If


                        ' Time is counted in 10 ms sleep steps, not by the clock. For example, a
                        ' TimeoutRisposta of 3000 allows 300 passes, and time spent inside Read is
                        ' not counted.
                        Threading.Thread.Sleep(10)
                        contaTempo = contaTempo + 10
                        If contaTempo >= Intervallo Then
                            ScadutoTempo = True
                        End If
                    Loop

                    If ScadutoTempo Then
                        ScadutoTempo = False
                        GoTo ErroreTCP
                    End If
                    InviaUnoTCP = True
                    RitornaCom = RispostaDaEcr
                    Exit Function
                End If
            End If
        Catch exc As Exception

        End Try


' Reached by the GoTo jumps and after any exception swallowed above; clears RitornaCom so no old
' reply is returned.
ErroreTCP:
        InviaUnoTCP = False
        RitornaCom = ""

    End Function
    Private Function InviaUnoRS232(ByVal cCom As String) As Boolean
        '-------------------------------------------------------------------------
        ' Funzione X invio su COM del comando cCom
        ' restituisce TRUE se la risposta è ACK altrimenti FALSE
        '-------------------------------------------------------------------------
        Dim nTimer As Long = 0
        Dim NTimeout As Long = TimeoutRisposta 'Timeout in ms

        Dim ScadutoTempo As Boolean = False
        Dim comando As String
        comando = cCom
        WaitRispostaRS232 = False
        WaitRispostaComandoRS232 = False
        '--------------------------
        Dim dataInizio As DateTime
        CompletaSF20(comando)
        comando = ComandoSF20
        Dim BytesDaInviare() As Byte = System.Text.Encoding.Default.GetBytes(comando)
        '-------------------------------------------------------------------------

        Try
            ' The port is opened here when it is closed; both timeout exits and the success path
            ' close it again.
            If Not (SerialPort1.IsOpen) Then
                ApriCOM()
            End If

            '---------------------------------------------------
            ' INVIO ENQ 
            Do

                nTimer = 0
                ScadutoTempo = False

                ' INVIO CAN
                SerialPort1.Write(bCAN, 0, 1)
                ' Together with the write above, three CAN bytes go out before every ENQ attempt,
                ' retries included.
                SerialPort1.Write(bCAN, 0, 1)
                SerialPort1.Write(bCAN, 0, 1)

                WaitRispostaRS232 = True
                AspettoACKNAK = True
                dataInizio = DateTime.Now
                SerialPort1.Write(bENQ, 0, 1)

                ' Within this method only the timeout clears WaitRispostaRS232; an ACK or NAK must
                ' be recorded while DoEvents runs other handlers.
                Do While WaitRispostaRS232
                    My.Application.DoEvents()
                    If NTimeout > 0 Then
                        '--------------------------
                        Dim ts As TimeSpan = DateTime.Now.Subtract(dataInizio)
                        nTimer = ts.Minutes * 60 * 1000 + ts.Seconds * 1000 + ts.Milliseconds
                        '-------------------------------------------------------------------------------
                        If nTimer >= NTimeout Then
                            WaitRispostaRS232 = False
                            WaitRispostaComandoRS232 = False
                            RispostaRS232 = ""
                            ScadutoTempo = True
                        End If
                    End If

                Loop

                ' Retry rules match the UDP path: NAK or ERR resend the ENQ after 50 ms, a timeout
                ' returns False, and any other result moves on.
                If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then

                    System.Threading.Thread.Sleep(50)

                Else

                    If ScadutoTempo = True Then
                        ScadutoTempo = False
                        RispostaRS232 = ""
                        ' On an ENQ timeout the port is closed and marked inactive, and close
                        ' errors are ignored so the method still returns False.
                        COMattiva = False
                        Try
                            If SerialPort1.IsOpen Then
                                SerialPort1.Close()
                            End If
                        Catch e As Exception
                        End Try
                        Return False


                    Else
                        Exit Do
                    End If
                End If

            Loop

            '---------------------------------------------------
            ' INVIO COMANDO

            Do
                AspettoACKNAK = False
                WaitRispostaRS232 = True
                WaitRispostaComandoRS232 = True

                dataInizio = DateTime.Now
                SerialPort1.Write(BytesDaInviare, 0, BytesDaInviare.Length)
                nTimer = 0
                ScadutoTempo = False

                ' The loop waits until both the acknowledgement and the reply text have been
                ' recorded, or until the timeout.
                Do While WaitRispostaRS232 Or WaitRispostaComandoRS232
                    My.Application.DoEvents()

                    If TimeoutRisposta > 0 Then
                        '--------------------------
                        Dim ts As TimeSpan = DateTime.Now.Subtract(dataInizio)
                        nTimer = ts.Minutes * 60 * 1000 + ts.Seconds * 1000 + ts.Milliseconds
                        '-------------------------------------------------------------------------------
                        If nTimer >= TimeoutRisposta Then
                            WaitRispostaRS232 = False
                            WaitRispostaComandoRS232 = False
                            RispostaRS232 = ""
                            ScadutoTempo = True
                        End If
                    End If

                Loop

                ' A timeout sets RispostaRS232 to "", so it exits here and is reported below
                ' instead of resending.
                If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                    RispostaRS232 = ""
                    System.Threading.Thread.Sleep(50)

                Else

                    Exit Do

                End If
            Loop

            If ScadutoTempo = True Then
                ScadutoTempo = False
                InviaUnoRS232 = False
                RispostaRS232 = ""
                COMattiva = False
                Try
                    If SerialPort1.IsOpen Then
                        SerialPort1.Close()
                    End If
                Catch e As Exception

                End Try
            Else
                ' INVIO ACK
                SerialPort1.Write(bACK, 0, 1)
                ' The reply recorded during the wait becomes RitornaCom, and the field is cleared
                ' for the next command.
                RitornaCom = RispostaComandoRS232
                RispostaComandoRS232 = ""
                InviaUnoRS232 = True
                ' The port is also closed after a success, so each call opens it afresh through
                ' ApriCOM.
                COMattiva = False
                Try
                    If SerialPort1.IsOpen Then
                        SerialPort1.Close()
                    End If
                Catch e As Exception

                End Try
            End If
        Catch e As Exception
            ' Exceptions return False; in this case the port is left in whatever state it had.
            InviaUnoRS232 = False
        End Try
    End Function


#End Region

End Class
