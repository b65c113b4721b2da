Imports System.IO.Ports
Imports System.Net.Sockets

Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    'ASCII Ricevuti da SF20
    Private cACK, cNAK, cENQ, cCAN, cTilde As String
    ''' <summary>
    ''' Set to True by ApriCOM only after Open succeeds; InviaUnoRS232 clears it whenever it closes
    ''' the port, so it reports whether the last open attempt left the port usable.
    ''' </summary>
    Private COMattiva As Boolean
    ''' <summary>
    ''' Switches SerialPort1_DataReceived between two modes: while True the whole accumulated buffer
    ''' must be exactly one handshake character, while False the handler waits for framed text
    ''' ending in ETX. InviaUnoRS232 must set it before writing ENQ or the command, or the first
    ''' bytes are parsed in the wrong mode; InviaUnoUDP also sets it, but its own loop does not read
    ''' it.
    ''' </summary>
    Private AspettoACKNAK As Boolean
    ''' <summary>
    ''' Output of CompletaSF20: every caller reads it straight after calling, so it acts as shared
    ''' scratch space between the framing routine and the three senders that use it.
    ''' </summary>
    Private ComandoSF20 As String
    Private T2step As Integer

    'Gestione UDP
    Private RXbufferUDP As String
    ''' <summary>
    ''' Handshake wait for UDP: cleared once an ACK, NAK or unrecognised answer is parsed, or when
    ''' the timeout expires.
    ''' </summary>
    Private WaitRispostaUDP As Boolean
    ''' <summary>
    ''' Reply wait for UDP: cleared only by a complete ETX-terminated reply, a NAK or the timeout,
    ''' so an ACK alone does not end the command phase.
    ''' </summary>
    Private WaitRispostaComandoUDP As Boolean
    ''' <summary>
    ''' Holds "ACK", "NAK", "ERR" or "" after each wait; the retry decisions in InviaUnoUDP test
    ''' only for "NAK" and "ERR".
    ''' </summary>
    Private RispostaUDP As String
    ''' <summary>
    ''' Payload of the last framed reply with STX, checksum and ETX removed; copied to RitornaCom on
    ''' success and then emptied.
    ''' </summary>
    Private RispostaComandoUDP As String

    'Gestione RS232
    Private RXbufferRS232 As String
    ''' <summary>
    ''' Written by SerialPort1_DataReceived, which runs on the port's event thread, and polled by
    ''' InviaUnoRS232; holds "ACK", "NAK", "ERR" or "".
    ''' </summary>
    Private RispostaRS232 As String
    ''' <summary>
    ''' Reply payload with STX, the two checksum digits and ETX stripped by the DataReceived
    ''' handler; InviaUnoRS232 moves it to RitornaCom and empties it.
    ''' </summary>
    Private RispostaComandoRS232 As String
    ''' <summary>
    ''' Polled by InviaUnoRS232 and cleared by the DataReceived handler when a handshake answer or
    ''' NAK arrives, or by the poll loop on timeout.
    ''' </summary>
    Private WaitRispostaRS232 As Boolean
    ''' <summary>
    ''' Stays True after a bare ACK in the command phase, so InviaUnoRS232 keeps polling until the
    ''' ETX-terminated text, a NAK or the timeout ends the wait.
    ''' </summary>
    Private WaitRispostaComandoRS232 As Boolean

#Region "Funzione X invio su COM/TCP/UDP singolo Comando"

    ''' <summary>
    ''' Runs an ENQ handshake followed by the framed command over UDP, parsing the datagrams in its
    ''' own polling loop. Returns True and puts the reply payload in RitornaCom only when a full
    ''' reply arrived; it returns False on a handshake timeout, a command timeout or any exception.
    ''' </summary>
    Private Function InviaUnoUDP(ByVal cCom As String) As Boolean
        '-------------------------------------------------------------------------
        ' Funzione X invio su UDP del comando cCom
        ' restituisce TRUE se la risposta è ACK altrimenti FALSE
        '-------------------------------------------------------------------------
        Dim nTimer As Long = 0
        ' A value of zero or less skips the elapsed-time check in the handshake loop, so the wait
        ' lasts until a datagram arrives.
        Dim NTimeout As Long = TimeoutRisposta 'Timeout in ms

        Dim b() As Byte
        Dim ScadutoTempo As Boolean = False
        Dim comando As String
        ' PrimoCarattere is prepended before framing, so it is part of the frame and is counted in
        ' the checksum computed by CompletaSF20.
        comando = PrimoCarattere & cCom

        WaitRispostaUDP = False
        WaitRispostaComandoUDP = False
        Dim dataInizio As DateTime
        ' Builds STX + comando + two checksum digits + ETX into ComandoSF20, which is read back on
        ' the next line.
        CompletaSF20(comando)
        comando = ComandoSF20
        Dim BytesDaInviare() As Byte = System.Text.Encoding.Default.GetBytes(comando)

        Try
            ' Connect fixes the default remote host, so the Send calls below need no endpoint;
            ' Receive still fills RemoteIpEndPoint with each sender's address.
            RXUdpClient.Connect(IPprint, PortaUDP)
            '---------------------------------------------------
            ' INVIO ENQ 
            Do
                ' Each handshake attempt resets the timer and the flags, so the timeout applies
                ' per ENQ sent rather than to the whole exchange.
                nTimer = 0
                ScadutoTempo = False
                WaitRispostaUDP = True
                AspettoACKNAK = True
                dataInizio = DateTime.Now
                RXUdpClient.Send(bENQ, 1)

                Do While WaitRispostaUDP
                    If RXUdpClient.Available > 0 Then
                        b = RXUdpClient.Receive(RemoteIpEndPoint)
                        RXbufferUDP = System.Text.Encoding.Default.GetChars(b)

                        'ACK o NAK
                        If RXbufferUDP.Length = 1 Then
                            ' The handshake answer must arrive as one datagram holding one
                            ' character; a longer datagram or an unknown character counts as "ERR"
                            ' and causes ENQ to be sent again.
                            If RXbufferUDP = cNAK Then
                                RispostaUDP = "NAK"
                                WaitRispostaUDP = False
                            ElseIf RXbufferUDP = cACK Then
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
                        Dim ts As TimeSpan = DateTime.Now.Subtract(dataInizio)
                        ' Elapsed time in milliseconds is rebuilt from the Minutes, Seconds and
                        ' Milliseconds parts. For example, 1.25 s gives 0*60000 + 1*1000 + 250 =
                        ' 1250; the Hours part is not included.
                        nTimer = ts.Minutes * 60 * 1000 + ts.Seconds * 1000 + ts.Milliseconds
                        If nTimer >= NTimeout Then
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            RispostaUDP = ""
                            ScadutoTempo = True
                        End If
                    End If
                Loop

                ' NAK or ERR waits 50 ms and sends ENQ again, with no cap on the number of
                ' attempts. A timeout returns False before the command is sent, and ACK leaves the
                ' loop to send the command.
                If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                    System.Threading.Thread.Sleep(50)
                ElseIf ScadutoTempo = True Then
                    ScadutoTempo = False
                    RispostaUDP = ""
                    Return False
                Else
                    Exit Do
                End If
            Loop
            '---------------------------------------------------
            ' INVIO COMANDO
            Do
                AspettoACKNAK = False
                ' Cleared on each attempt so that bytes left over from a rejected attempt are not
                ' joined to the new reply.
                RXbufferUDP = ""
                WaitRispostaUDP = True
                WaitRispostaComandoUDP = True
                dataInizio = DateTime.Now
                ' The framed bytes were encoded once before the loop, so every resend after a NAK
                ' transmits the same frame.
                RXUdpClient.Send(BytesDaInviare, BytesDaInviare.Length)
                nTimer = 0
                ScadutoTempo = False

                ' Both flags must clear; an ACK alone clears only WaitRispostaUDP, and the loop
                ' keeps reading until the text reply, a NAK or the timeout.
                Do While WaitRispostaUDP Or WaitRispostaComandoUDP
                    If RXUdpClient.Available > 0 Then
                        b = RXUdpClient.Receive(RemoteIpEndPoint)
                        ' Datagrams are appended, so a reply split across several datagrams is
                        ' collected until its last character is ETX.
                        RXbufferUDP = RXbufferUDP & System.Text.Encoding.Default.GetChars(b)

                        'ETX??
                        If RXbufferUDP.Substring(RXbufferUDP.Length - 1, 1) = ChrW(3) Then
                            ' se sulla stessa stringa c'è ACK ETX allora lo elimino
                            If RXbufferUDP.Substring(0, 1) = cACK Then
                                ' An ACK and the framed text can arrive in one datagram; the ACK
                                ' is recorded and removed so that the STX is at position 0 for the
                                ' stripping below.
                                RispostaUDP = "ACK"
                                WaitRispostaUDP = False
                                RXbufferUDP = RXbufferUDP.Substring(1)
                            End If
                            ' Removing the first character (STX) and the last three (two checksum
                            ' digits and ETX) leaves the payload. For example, STX "00/ABC" "42"
                            ' ETX becomes "00/ABC"; the checksum is not verified.
                            RispostaComandoUDP = RXbufferUDP
                            RispostaComandoUDP = RispostaComandoUDP.Substring(1)
                            RispostaComandoUDP = RispostaComandoUDP.Substring(0, RispostaComandoUDP.Length - 3)
                            RXbufferUDP = ""
                            ' RispostaUDP is reset so the NAK/ERR test after the loop fails and
                            ' the command loop exits as a success.
                            RispostaUDP = ""
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                        ElseIf RXbufferUDP.Substring(0, 1) = cACK Then
                            ' A bare ACK ends the handshake part of the wait; any characters after
                            ' it stay in the buffer as the start of the reply text.
                            RispostaUDP = "ACK"
                            WaitRispostaUDP = False
                            If RXbufferUDP.Length = 1 Then
                                RXbufferUDP = ""
                            Else
                                RXbufferUDP = RXbufferUDP.Substring(1)
                            End If
                        ElseIf RXbufferUDP.Substring(0, 1) = cNAK Then
                            ' A NAK in the command phase ends both waits and empties the buffer,
                            ' so the frame is resent after 50 ms.
                            RispostaUDP = "NAK"
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            RXbufferUDP = ""
                        End If
                    End If
                    ' Uses TimeoutRisposta directly, the same value NTimeout copied; as above,
                    ' zero or less disables the timeout.
                    If TimeoutRisposta > 0 Then
                        Dim ts As TimeSpan = DateTime.Now.Subtract(dataInizio)
                        nTimer = ts.Minutes * 60 * 1000 + ts.Seconds * 1000 + ts.Milliseconds
                        If nTimer >= TimeoutRisposta Then
                            WaitRispostaUDP = False
                            WaitRispostaComandoUDP = False
                            ScadutoTempo = True
                        End If
                    End If
                Loop

                ' Only a NAK causes a resend; a timeout leaves the loop with ScadutoTempo set, and
                ' that is handled below.
                If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                    RispostaUDP = ""
                    System.Threading.Thread.Sleep(50)
                Else
                    Exit Do
                End If
            Loop

            ' After a command-phase timeout, RitornaCom keeps whatever an earlier call left in it.
            If ScadutoTempo = True Then
                ScadutoTempo = False
                InviaUnoUDP = False
                RispostaUDP = ""
            Else
                ' The reply is acknowledged with ACK before the payload is handed to callers
                ' through RitornaCom.
                RXUdpClient.Send(bACK, 1)
                RitornaCom = RispostaComandoUDP
                RispostaComandoUDP = ""
                InviaUnoUDP = True
            End If

        Catch e As Exception
            ' Any exception raised while connecting, sending, receiving or parsing ends the call
            ' with False.
            InviaUnoUDP = False
        End Try
    End Function

    ''' <summary>
    ''' Sends the unframed command over the shared TCP stream, with no ENQ handshake and no ACK, and
    ''' treats any accumulated response of 8 or more characters as the full reply. The connection is
    ''' opened on demand and kept open after a success; every failure path closes the stream and the
    ''' client and clears ServizioTCPattivo, so the next call reconnects through ApriTCPIP.
    ''' </summary>
    Private Function InviaUnoTCP(ByVal cCom As String) As Boolean
        Dim FineStampa As Boolean = False
        Dim ReadBW As IO.BinaryWriter = Nothing
        Dim ReadBR As IO.BinaryReader = Nothing
        ' A VB array bound of 1536 gives a buffer of 1537 bytes for each read.
        Dim readNetwork(1536) As Byte
        Dim TempoPassato As Long = 0
        Dim ResponseDATA As String = ""
        Dim ResponseString As String = ""
        Dim comando As String = PrimoCarattere & cCom
        Dim Timeout As Long = TimeoutRisposta

        ' Opens the connection on demand; if ApriTCPIP cannot connect, the call fails straight
        ' away without writing.
        If ServizioTCPattivo = False Then
            ApriTCPIP()
            If ServizioTCPattivo = False Then
                GoTo FineTCP
            End If
        End If

        Dim Errore As Boolean = False
        Dim NRead As Long

        Try
            ReadBW = New IO.BinaryWriter(netstream)
            ReadBR = New IO.BinaryReader(netstream)
        Catch ex As Exception
            Errore = True
        End Try
        If Errore = True Then GoTo FineTCP

        Dim SerialDATAInBuffer As Boolean = False
        Dim BYtoRead As Byte()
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
                            NRead = ReadBR.Read(readNetwork, 0, readNetwork.Length)
                            ' Read returning 0 means the remote end closed the connection, so the
                            ' connection is torn down.
                            If NRead = 0 Then
                                GoTo FineTCP
                            End If
                            ResponseDATA = ResponseDATA & System.Text.Encoding.Default.GetString(readNetwork, 0, CInt(NRead))
                            ResponseString = ResponseDATA
                            ' Completion is judged by length alone, with no terminator check: the
                            ' first time 8 or more characters have accumulated, the loop ends and
                            ' they are returned as they are.
                            If ResponseString.Length >= 8 Then SerialDATAInBuffer = True
                        End If
                        ' TempoPassato counts only the 10 ms sleeps, not the time spent in reads.
                        ' For example, a Timeout of 2000 allows 200 polls, and the real wait can
                        ' be longer.
                        Threading.Thread.Sleep(10)
                        TempoPassato += 10
                        If TempoPassato >= Timeout Then FineStampa = True
                    Loop Until FineStampa Or SerialDATAInBuffer
                    If FineStampa Then
                        GoTo FineTCP
                    End If
                    ' On success the stream and the client stay open for the next command.
                    RitornaCom = ResponseString
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

' Shared exit for every failure, including exceptions caught above: the connection is closed,
' ServizioTCPattivo is cleared and RitornaCom is set to "".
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
    ''' Same connection handling as InviaUnoTCP, but the command is framed by CompletaSF20 and the
    ''' reply is taken as complete once an ETX is present. STX, checksum and ETX are then stripped;
    ''' there is still no ENQ handshake and no final ACK.
    ''' </summary>
    Private Function InviaUnoTCP_DCR(ByVal cCom As String) As Boolean
        Dim FineStampa As Boolean = False
        Dim ReadBW As IO.BinaryWriter = Nothing
        Dim ReadBR As IO.BinaryReader = Nothing
        Dim readNetwork(1536) As Byte
        Dim TempoPassato As Long = 0
        Dim ResponseDATA As String = ""
        Dim ResponseString As String = ""
        Dim comando As String = PrimoCarattere & cCom
        Dim Timeout As Long = TimeoutRisposta
        Dim Posizione As Integer = 0

        ' Framing happens before the connection check, so the frame is built even when the call
        ' later fails to connect.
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

        Try
            ReadBW = New IO.BinaryWriter(netstream)
            ReadBR = New IO.BinaryReader(netstream)
        Catch ex As Exception
            Errore = True
        End Try
        If Errore = True Then GoTo FineTCP

        Dim SerialDATAInBuffer As Boolean = False
        Dim BYtoRead As Byte()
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
                            NRead = ReadBR.Read(readNetwork, 0, readNetwork.Length)
                            If NRead = 0 Then
                                GoTo FineTCP
                            End If
                            ResponseDATA = ResponseDATA & System.Text.Encoding.Default.GetString(readNetwork, 0, CInt(NRead))
                            ResponseString = ResponseDATA
                            ' Attende l'ETX, poi toglie STX, checksum ed ETX
                            If ResponseString.Contains(ChrW(3)) Then
                                ' Anything before the first STX, such as a leading ACK, is
                                ' dropped; if there is no STX, the text is kept from its start.
                                Posizione = ResponseString.IndexOf(ChrW(2))
                                If Posizione > -1 Then
                                    ResponseString = ResponseString.Substring(Posizione + 1)
                                End If
                                ' The last three characters are taken to be the two checksum
                                ' digits and ETX. For example, STX "00/ABCDEFGH" "57" ETX becomes
                                ' "00/ABCDEFGH".
                                ResponseString = ResponseString.Substring(0, ResponseString.Length - 3)
                                If ResponseString.Length < 8 Then
                                    ' A payload shorter than 8 characters counts as a failure and
                                    ' also closes the connection.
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
                        GoTo FineTCP
                    End If
                    RitornaCom = ResponseString
                    Return True
                End If
            End If
        Catch ex As Exception
        End Try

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
    ''' Performs the ENQ handshake and the framed command over SerialPort1, like InviaUnoUDP, but
    ''' the bytes are parsed by SerialPort1_DataReceived, which clears the Wait flags; this method
    ''' only writes and polls them. The port is opened on demand and closed again at the end of
    ''' every outcome except an exception.
    ''' </summary>
    Private Function InviaUnoRS232(ByVal cCom As String) As Boolean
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
            ' If ApriCOM fails, the port stays closed, so the first Write throws and the outer
            ' Catch returns False.
            If SerialPort1.IsOpen = False Then
                ApriCOM()
            End If

            Do
                TempoPassato = 0
                Attesa = False
                ' Each handshake attempt, including every retry after NAK or ERR, begins with
                ' three CAN bytes before the ENQ.
                SerialPort1.Write(bCAN, 0, 1)
                SerialPort1.Write(bCAN, 0, 1)
                SerialPort1.Write(bCAN, 0, 1)

                WaitRispostaRS232 = True
                ' Handshake mode is set before ENQ is written, so the handler compares the first
                ' bytes received against ACK and NAK.
                AspettoACKNAK = True
                Dim InizioAttesa As DateTime = DateTime.Now
                SerialPort1.Write(bENQ, 0, 1)
                Do While WaitRispostaRS232
                    ' DoEvents keeps the form responsive while polling; the Wait flags change on
                    ' the port's own event thread.
                    My.Application.DoEvents()
                    If Timeout > 0 Then
                        Dim TempoT As TimeSpan = DateTime.Now.Subtract(InizioAttesa)
                        TempoPassato = (TempoT.Minutes * 60 * 1000) + (TempoT.Seconds * 1000) + TempoT.Milliseconds
                        If TempoPassato >= Timeout Then
                            WaitRispostaRS232 = False
                            WaitRispostaComandoRS232 = False
                            RispostaRS232 = ""
                            Attesa = True
                        End If
                    End If
                Loop

                ' NAK or ERR waits 50 ms and restarts the attempt with the CAN bytes; a timeout
                ' closes the port and returns False; ACK falls through to Exit Do.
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
                ' Reply mode must be set before the frame is written, so that the handler treats a
                ' leading ACK as a prefix and waits for text ending in ETX.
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
                        Dim TempoT As TimeSpan = DateTime.Now.Subtract(InizioAttesa)
                        TempoPassato = (TempoT.Minutes * 60 * 1000) + (TempoT.Seconds * 1000) + TempoT.Milliseconds
                        If TempoPassato >= TimeoutRisposta Then
                            WaitRispostaRS232 = False
                            WaitRispostaComandoRS232 = False
                            RispostaRS232 = ""
                            Attesa = True
                        End If
                    End If
                Loop

                ' Only a NAK reported by the handler leads to a resend of the same frame after 50
                ' ms; a timeout exits and is handled below.
                If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                    RispostaRS232 = ""
                    Threading.Thread.Sleep(50)
                Else
                    Exit Do
                End If
            Loop

            If Attesa = True Then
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

            ' The reply is acknowledged before the port is closed; the next command reopens the
            ' port through ApriCOM.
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
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The checksum is the sum of the character codes of cCom, kept modulo 256, then taken modulo
    ''' 100 and written as two digits. For example, "AB" gives 65 + 66 = 131, then 131 mod 100 = 31,
    ''' so the frame is STX "AB" "31" ETX; the frame is always four characters longer than cCom.
    ''' </summary>
    Private Sub CompletaSF20(ByVal cCom As String)
        'completa il comando costruito per SF20
        Dim CKbyte As String
        ComandoSF20 = Chr(2) + cCom
        Dim t As Integer = 0
        Dim i As Integer = 0
        For i = 0 To cCom.Length - 1
            t += Asc(cCom.Substring(i, 1))
            t = t Mod 256
        Next
        ' Modulo 100 keeps the value within two decimal digits, and PadLeft keeps the width fixed;
        ' for example, 7 becomes "07".
        t = t Mod 100
        CKbyte = t.ToString.Trim.PadLeft(2, "0"c)
        ComandoSF20 += CKbyte + Chr(3)
    End Sub

    ''' <summary>
    ''' May run several times for one reply, because ApriCOM sets ReceivedBytesThreshold to 1; bytes
    ''' build up in RXbufferRS232 between calls until a mode's completion test is met.
    ''' </summary>
    Private Sub SerialPort1_DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles SerialPort1.DataReceived
        Dim buffer_att As String
        Try
            Do
                ' buffer_att is a snapshot of the buffer after each read, and the tests below look
                ' at the snapshot.
                RXbufferRS232 = RXbufferRS232 & SerialPort1.ReadExisting()
                buffer_att = RXbufferRS232
                ' In handshake mode the whole buffer is compared, so an ACK that arrives together
                ' with other bytes counts as ERR; the buffer is always emptied here.
                If AspettoACKNAK = True Then ' aspetto solo ACK o NAK
                    If buffer_att = cNAK Then
                        RispostaRS232 = "NAK"
                    ElseIf buffer_att = cACK Then
                        RispostaRS232 = "ACK"
                    Else
                        RispostaRS232 = "ERR"
                    End If
                    WaitRispostaRS232 = False
                    RXbufferRS232 = ""
                    Exit Sub
                End If
                ' attesa codice lungo
                If buffer_att.Substring(0, 1) = cACK Then
                    ' A leading ACK is consumed and the loop reads again, so the snapshot that
                    ' leaves the loop does not start with ACK; the text wait stays open.
                    RispostaRS232 = "ACK"
                    WaitRispostaRS232 = False
                    If buffer_att.Length = 1 Then
                        RXbufferRS232 = ""
                    Else
                        RXbufferRS232 = RXbufferRS232.Substring(1)
                    End If
                Else
                    Exit Do
                End If
            Loop
            ' posso ricevere il NAK
            If buffer_att.Substring(0, 1) = cNAK Then
                ' A NAK in reply mode ends both waits, so InviaUnoRS232 resends the frame.
                RispostaRS232 = "NAK"
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False
                RXbufferRS232 = ""
            End If
            ' The reply is complete only when the last character received is ETX; text without it
            ' stays buffered for the next event.
            If buffer_att.Substring(buffer_att.Length - 1, 1) = ChrW(3) Then
                ' è arrivato il testo che attendevo
                If buffer_att.Substring(0, 1) = cACK Then
                    RispostaRS232 = "ACK"
                    buffer_att = buffer_att.Substring(1)
                End If
                ' Dropping the STX and then the two checksum digits plus ETX leaves the payload,
                ' as in the UDP parser.
                RispostaComandoRS232 = buffer_att.Substring(1)
                RispostaComandoRS232 = RispostaComandoRS232.Substring(0, RispostaComandoRS232.Length - 3)
                RXbufferRS232 = ""
                WaitRispostaRS232 = False
                WaitRispostaComandoRS232 = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Binds a local UdpClient on PortaUDP, the same number used as the printer's port; on failure
    ''' ServizioUDPattivo is left as it was.
    ''' </summary>
    Private Sub ApriUDP()
        Try
            RXUdpClient = New UdpClient(PortaUDP)
            ServizioUDPattivo = True
            RXbufferUDP = ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The TcpClient constructor connects synchronously to IPprint on PortaUDP; after a 300 ms
    ''' pause the Connected check decides whether netstream is taken. ServizioTCPattivo ends up True
    ''' only on success.
    ''' </summary>
    Private Sub ApriTCPIP()
        Dim ErroreTCP As Boolean = False
        Try
            client1 = New TcpClient(IPprint, PortaUDP)
            System.Threading.Thread.Sleep(300)
            If client1.Connected = False Then
                ErroreTCP = True
            Else
                netstream = client1.GetStream()
            End If
        Catch ex As Exception
            ErroreTCP = True
        End Try
        ServizioTCPattivo = False
        If ErroreTCP = False Then ServizioTCPattivo = True
    End Sub

    ''' <summary>
    ''' Reconfigures SerialPort1 from PortaCOM and PortaSpeed as 8 data bits, no parity, one stop
    ''' bit and no flow control, with 500 ms read and write timeouts. The port is closed first,
    ''' because these settings are applied before Open; a non-numeric speed or a failed Open leaves
    ''' COMattiva False.
    ''' </summary>
    Private Sub ApriCOM()
        COMattiva = False
        With Me.SerialPort1
            Try
                Me.Cursor = Cursors.WaitCursor
                If .IsOpen() Then
                    .Close()
                End If
                .PortName = "COM" & PortaCOM.ToString.Trim
                .BaudRate = CType(PortaSpeed.ToString.Trim, Integer)
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                .Handshake = Handshake.None
                .ReadTimeout = 500
                .WriteTimeout = 500
                ' A threshold of 1 raises DataReceived as soon as any byte arrives, which the
                ' single-character handshake parsing depends on.
                .ReceivedBytesThreshold = 1
                .Open()
                Me.Cursor = Cursors.Default
                COMattiva = True
            Catch ex As Exception
                Me.Cursor = Cursors.Default
                COMattiva = False
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Dispatches one command on the link chosen by CommType; a "1A" (busy) reply is sent again up
    ''' to ten times, 50 ms apart. False only when no reply arrived.
    ''' </summary>
    Private Function InviaTec(ByVal cCom As String) As Boolean
        ' Counting from 10 down to 0 gives one send plus up to ten resends. A CommType outside 1
        ' to 4 leaves ritorno False, and the call returns at once.
        Dim K2 As Integer = 10
        Dim ritorno As Boolean
        Do
            ritorno = False
            If CommType = 1 Then
                ritorno = InviaUnoRS232(cCom)
            ElseIf CommType = 2 Then
                ritorno = InviaUnoUDP(cCom)
            ElseIf CommType = 3 Then
                ritorno = InviaUnoTCP(cCom)
            ElseIf CommType = 4 Then
                ritorno = InviaUnoTCP_DCR(cCom)
            End If
            ' OrElse short-circuits, so RitornaCom is examined only after a successful send; any
            ' code other than "1A", or a spent counter, returns the send's result.
            If ritorno = False OrElse RitornaCom.Substring(0, 2) <> "1A" OrElse K2 = 0 Then Return ritorno
            K2 -= 1
            Threading.Thread.Sleep(50)
        Loop
    End Function

#End Region

#Region "Sub Necessarie"

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' One-shot: opens the link after Load, as the other windows do.
        Timer1.Enabled = False
        ' Only UDP and TCP are opened here; the serial port is opened by InviaUnoRS232 for each
        ' command.
        If CommType = 2 Then
            If ServizioUDPattivo = False Then ApriUDP()
        ElseIf CommType = 3 Or CommType = 4 Then
            If ServizioTCPattivo = False Then ApriTCPIP()
        End If
        Button416.Enabled = True
    End Sub

    Private Sub ChiudiPannelliTec()
        ' Hides and disables the nine technician panels so that only the panel opened by the next
        ' handler is shown.
        For Each Pannello As Panel In {Panel301, Panel302, Panel303, Panel304, Panel305, Panel306, Panel307, Panel308, Panel314}
            Pannello.Enabled = False
            Pannello.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' TastoSeloTec 1 to 13 select Button401 to Button413, 14 Button415 and 15 Button416.
    ''' </summary>
    Private Sub SettaColoreTastiTec()
        ' Every key is first given the unselected colours, and only the one whose position matches
        ' TastoSeloTec is highlighted; a value of 0 leaves all keys unselected.
        Dim Tasti() As Button = {Button401, Button402, Button403, Button404, Button405, Button406, Button407, Button408, Button409, Button410, Button411, Button412, Button413, Button415, Button416}
        For i As Integer = 0 To Tasti.Length - 1
            Tasti(i).BackColor = Color.FromArgb(60, 60, 59)
            Tasti(i).ForeColor = Color.FromArgb(54, 169, 225)
            If TastoSeloTec = i + 1 Then
                Tasti(i).BackColor = Color.LightGray
                Tasti(i).ForeColor = Color.Black
            End If
        Next
    End Sub

    Private Sub AbilitaTastiDisplay()
        ' On new firmware the keypad stays off, as Load left it.
        If ModelloNewFW = False Then GroupBox11.Enabled = True
    End Sub

    Private Sub DisabilitaTastiDisplay()
        ' Disabling the GroupBox disables every key inside it at once, without changing each key's
        ' own Enabled state.
        GroupBox11.Enabled = False
    End Sub

    Private Sub TastiDisplayOFF()
        ' Unlike DisabilitaTastiDisplay, this clears each key's own Enabled flag, so re-enabling
        ' GroupBox11 later does not bring these keys back.
        For Each Tasto As Control In GroupBox11.Controls
            Tasto.Enabled = False
        Next
    End Sub

    Private Sub InitDisplay()
        ' Display 2 x 20: riga 1 Label177-196, riga 2 Label197-216
        For i As Integer = 177 To 216
            ' Labels are found by their name in Panel21, so the names must stay Label177 to
            ' Label216 for this loop to work.
            Panel21.Controls("Label" & i.ToString).Text = ""
        Next
    End Sub

    Private Sub CheckFTPpresente()
        ' FTPpresente reports only whether ftp.exe exists in the system directory.
        FTPpresente = System.IO.File.Exists(System.IO.Path.Combine(Environment.SystemDirectory, "ftp.exe"))
    End Sub

#End Region

#Region "Configurazione: lettura da stampante"

    ''' <summary>
    ''' Opens the panel that reads the configuration. The click sound plays before the LockKey
    ''' check, and the key is deselected again when the printer is offline or the file dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub Button401_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button401.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub
        ChiudiPannelliTec()
        TastoSeloTec = 1
        SettaColoreTastiTec()

        If StampanteConnessa = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTec = 0
            SettaColoreTastiTec()
            Exit Sub
        End If

        ' The dialog only chooses the folder: the path of the chosen file is reduced to its
        ' directory, and LeggiConfigurazioni always writes Configurazione.TXT there.
        SaveFileDialog1.FileName = "Configurazione.TXT"
        SaveFileDialog1.Filter = "File configurazione (Configurazione.txt)|Configurazione.txt"
        If SaveFileDialog1.ShowDialog <> Windows.Forms.DialogResult.OK Then
            TastoSeloTec = 0
            SettaColoreTastiTec()
            Exit Sub
        End If
        PathSalvaFileConfigurazioni = System.IO.Path.GetDirectoryName(SaveFileDialog1.FileName)

        ' The display keys and Timer2 stay off until Button17 or the end of LeggiConfigurazioni
        ' turns them back on.
        DisabilitaTastiDisplay()
        LockKey = True
        Timer2.Enabled = False

        Label64.Text = "Leggi Configurazione Stampante"
        Button18.Text = "AVVIA LETTURA"
        ' Loghi, tastiera e parametri di vendita non si leggono
        CheckBox13.Checked = False
        ' These options are unchecked and disabled because the reading does not cover them.
        CheckBox13.Enabled = False
        CheckBox14.Checked = False
        CheckBox14.Enabled = False
        CheckBox15.Checked = False
        CheckBox15.Enabled = False

        ' Button18 is shared between reading and writing; 1 selects LeggiConfigurazioni and 2
        ' selects ScriviConfigurazioni.
        Button18sele = 1

        Panel307.Visible = True
        Panel307.Enabled = True
    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If Button18sele = 2 Then
            ScriviConfigurazioni()
        ElseIf Button18sele = 1 Then
            LeggiConfigurazioni()
        End If
    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\click.wav"))
        ' Closes the panel without reading, and restores the keys and the Timer2 polling at 200
        ' ms.
        Panel307.Enabled = False
        Panel307.Visible = False
        Call ChiudiPannelliTec()
        TastoSeloTec = 0
        Call SettaColoreTastiTec()
        LockKey = False
        Call AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes Configurazione.TXT in PathSalvaFileConfigurazioni in the layout ScriviConfigurazioni
    ''' reads: "MODELLO;VERSIONE;", the TELRERIO marker, then one KEY=v1;v2;… line per key. Rates
    ''' come from "e/", departments from ":/n/" and payments from "{/n/"; keys with no read command
    ''' are written empty, so ScriviConfigurazioni sends its own defaults for them.
    ''' </summary>
    Private Sub LeggiConfigurazioni()
        ' Every InviaTec call blocks the UI thread; DoEvents after each label change lets the
        ' progress text appear.
        Me.Cursor = Cursors.WaitCursor
        Label242.Text = "Lettura configurazione stampante in corso..."
        Panel28.Visible = True
        My.Application.DoEvents()

        Dim Testo As String = Modello & ";" & VersioneFW & ";" & vbCrLf & "TELRERIO" & vbCrLf
        Dim Campi() As String
        Dim Codice As String = ""
        Dim x, k As Integer

        For x = 1 To 8
            Testo &= "HEADER" & x & "=" & vbCrLf
        Next
        For x = 1 To 6
            Testo &= "FOOTER" & x & "=" & vbCrLf
        Next
        Testo &= "DENOMINAZIONE=" & vbCrLf

        ' No reply at all goes to FineErrore; a reply code other than "00" goes to Fine, which
        ' reports the code.
        If InviaTec("e/") = False Then GoTo FineErrore
        Codice = RitornaCom.Substring(0, 2)
        If Codice <> "00" Then GoTo Fine
        ' Old firmware 5 rates; new firmware the 36 fields of "b/"
        Campi = RitornaCom.Substring(9).Split("/"c)
        ' Rate fields start at index 9 of the reply and are separated by "/". The loop writes 36
        ' entries for new firmware (k from 0 to 35) and 5 otherwise, leaving an entry blank when
        ' the reply has fewer fields.
        Testo &= "ALIQUOTE_IVA="
        For k = 0 To If(ModelloNewFW, 35, 4)
            If k < Campi.Length Then Testo &= Campi(k).Trim
            Testo &= ";"
        Next
        Testo &= vbCrLf & "VENTILAZIONE=" & vbCrLf & "ARROTONDAMENTO=" & vbCrLf
        Testo &= "ATECO_CODICI=" & vbCrLf & "ATECO_DESCRIZIONI=" & vbCrLf & "ATECO_ALIQUOTE=" & vbCrLf

        For x = 1 To 20
            Testo &= "CATEGORIA" & x & "=" & vbCrLf
        Next

        Label242.Text = "Lettura Reparti in corso..."
        My.Application.DoEvents()
        For x = 1 To 60
            ' Each of the 60 departments costs one command; a missing reply aborts the whole
            ' reading, while a code other than "00" writes an empty value and goes on.
            If InviaTec(":/" & x & "/") = False Then GoTo FineErrore
            Testo &= "REPARTO" & x & "="
            ' The "/" separators of the reply become ";" so that the line keeps the KEY=v1;v2;...
            ' layout.
            If RitornaCom.Substring(0, 2) = "00" Then Testo &= RitornaCom.Substring(9).Replace("/", ";")
            Testo &= vbCrLf
        Next

        Label242.Text = "Lettura Pagamenti in corso..."
        My.Application.DoEvents()
        For x = 1 To 20
            If InviaTec("{/" & x & "/") = False Then GoTo FineErrore
            ' Campi is reset on each pass so that a failed payment read writes nine empty fields
            ' instead of repeating the previous payment's values.
            Campi = {}
            If RitornaCom.Substring(0, 2) = "00" Then Campi = RitornaCom.Substring(9).Split("/"c)
            Testo &= "PAGAMENTO" & x & "="
            For k = 0 To 8
                If k < Campi.Length Then Testo &= Campi(k)
                Testo &= ";"
            Next
            Testo &= vbCrLf
        Next

        For x = 1 To 10
            ' Messages are not read from the printer; each line is written with the fixed content
            ' "0;;".
            Testo &= "MESSAGGIO" & x & "=0;;" & vbCrLf
        Next
        Testo &= "TEMPO_SCROLL=" & vbCrLf & "DATA_ORA=" & vbCrLf & "FLAG_S=" & vbCrLf & "MASSIMALI_S=" & vbCrLf
        Testo &= "ECR_S=" & vbCrLf & "WLC_S=" & vbCrLf & "PLC_S=" & vbCrLf & "PRINTER_S=" & vbCrLf

        Try
            ' The StreamWriter replaces any existing file; a write error takes the same path as a
            ' communication failure.
            Using outputFile As New System.IO.StreamWriter(System.IO.Path.Combine(PathSalvaFileConfigurazioni, "Configurazione.TXT"))
                outputFile.Write(Testo)
            End Using
        Catch ex As Exception
            GoTo FineErrore
        End Try

        Me.Cursor = Cursors.Default
        Panel28.Visible = False
        Label242.Text = ""
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Lettura configurazione stampante eseguita con successo.", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        GoTo FineLettura

Fine:
        ' The message shows MsgCodice and MsgDescrizione, which are read after DammiPostaction has
        ' been given the failing code.
        DammiPostaction(Codice)
        Me.Cursor = Cursors.Default
        Panel28.Visible = False
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Lettura configurazione stampante non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        GoTo FineLettura

FineErrore:
        ' Reached when a command got no reply or when the file could not be written; no reply code
        ' is shown.
        Me.Cursor = Cursors.Default
        Panel28.Visible = False
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Lettura configurazione stampante non riuscita! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()

FineLettura:
        ' Common exit for all three outcomes: it unlocks the keys, deselects the key and restarts
        ' Timer2 polling at 200 ms.
        Label242.Text = ""
        LockKey = False
        TastoSeloTec = 0
        SettaColoreTastiTec()
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

#End Region

#Region "Collaudo"

    ''' <summary>
    ''' Reopens the acceptance test at the stored step, so a procedure left midway resumes where it
    ''' stopped.
    ''' </summary>
    Private Sub Button402_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button402.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub
        ChiudiPannelliTec()
        TastoSeloTec = 2
        SettaColoreTastiTec()
        Button1.Text = "Step " & nStepProcedura.ToString.Trim
        LoadStep()
        Panel301.Visible = True
        Panel301.Enabled = True
    End Sub

    ''' <summary>
    ''' Shows step nStepProcedura (1 to 6) of the acceptance test: title, its panel (Panel3 to Panel8),
    ''' the ticks of the steps done and, at step 6, the summary.
    ''' </summary>
    Private Sub LoadStep()
        ' nStepProcedura indexes these arrays directly, so it must stay between 1 and 6. The tick
        ' images run in reverse order: PictureBox13 marks step 1 and PictureBox9 marks step 5.
        Dim Titoli() As String = {"Stampa Documento Fiscale", "Stampa Documento Fiscale", "Chiusura Fiscale", "Lettura Memoria Fiscale", "Lettura Giornale Elettronico", "Esito Collaudo"}
        Dim Pannelli() As Panel = {Panel3, Panel4, Panel5, Panel6, Panel7, Panel8}
        Dim Spunte() As PictureBox = {PictureBox13, PictureBox12, PictureBox11, PictureBox10, PictureBox9}

        Label11.Text = "  Step " & nStepProcedura.ToString.Trim & " di 6"
        Label12.Text = "   " & Titoli(nStepProcedura - 1)
        ' For example, step 3 with aStepProcedura(2) = 1 shows "ESITO: ESEGUITO".
        Label13.Text = "ESITO: " & If(aStepProcedura(nStepProcedura - 1) = 1, "ESEGUITO", "DA ESEGUIRE")
        For i As Integer = 0 To 5
            ' Only the panel of the current step is shown and enabled; the other five are hidden.
            Pannelli(i).Visible = (i = nStepProcedura - 1)
            Pannelli(i).Enabled = (i = nStepProcedura - 1)
        Next
        For i As Integer = 0 To 4
            Spunte(i).Visible = (aStepProcedura(i) = 1)
        Next
        Panel12.Visible = False
        Panel13.Visible = False

        If nStepProcedura = 6 Then
            Label23.Text = Modello
            Label24.Text = Matricola
            Label25.Text = VersioneFW
            Label66.Text = VersioneFWfiscale
            Label26.Text = "DFGE numero " & EJnumero
            Label27.Text = "Spazio libero " & EJfreespace.ToString
            Label28.Text = "Scadenza " & EJDataScadenza & " (" & EJrestogiorni.ToString & " giorni)"
            Label29.Text = StatoStampanteMF_RT
            Label30.Text = "Chiusure rimanenti " & NumeroChiusureRimanenti.ToString
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If LockKey = True Then Exit Sub
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Redraws the current step without changing it.
        LoadStep()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If LockKey = True Then Exit Sub
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Returns to step 1 but keeps the done marks; Button8 is the key that clears them.
        nStepProcedura = 1
        Button1.Text = "Step 1"
        LoadStep()
    End Sub

    ''' <summary>
    ''' Sends the lines of one collaudo document; on "00" for all of them the step is marked done
    ''' and the next one shown, as Button6 does.
    ''' </summary>
    Private Sub EseguiStep(ByVal ParamArray Comandi() As String)
        ' Lines are sent in order and sending stops at the first failure; earlier lines already
        ' accepted by the printer are not undone. Codice "" marks a missing reply, as opposed to a
        ' printer error code.
        If LockKey = True Then Exit Sub
        DisabilitaTastiDisplay()
        LockKey = True
        Timer2.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        My.Application.DoEvents()

        Dim Codice As String = "00"
        For Each Comando As String In Comandi
            If InviaTec(Comando) = False Then
                Codice = ""
                Exit For
            End If
            Codice = RitornaCom.Substring(0, 2)
            If Codice <> "00" Then Exit For
        Next

        Me.Cursor = Cursors.Default
        If Codice = "00" Then
            ' Marking the step done and moving on happens only when every line answered "00".
            aStepProcedura(nStepProcedura - 1) = 1
            nStepProcedura = nStepProcedura + 1
            Button1.Text = "Step " & nStepProcedura.ToString.Trim
            LoadStep()
        Else
            aStepProcedura(nStepProcedura - 1) = 0
            If Codice = "" Then
                ' Without a reply there is no code to look up, so this text is placed in
                ' PostActionError for the message.
                PostActionError = "nessuna risposta dalla stampante"
            Else
                DammiPostaction(Codice)
            End If
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! " & Label12.Text.Trim & " non eseguita!  Errore in Risposta: " & PostActionError.ToLower & ". Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

        LockKey = False
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    Private Function ImportoCollaudo(ByVal Testo As String) As String
        ' A comma becomes a dot because Val reads only "." as the decimal point. For example,
        ' "12,50" returns "12.50", while "abc" gives 0 and returns "" after the warning; Val stops
        ' at the first character it cannot read, so "1.2x" counts as 1.2.
        Dim Importo As String = Testo.Trim.Replace(",", ".")
        If Val(Importo) <= 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Inserire l'importo in Euro del Documento Fiscale!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Return ""
        End If
        Return Importo
    End Function

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Dim Importo As String = ImportoCollaudo(TextBox1.Text)
        If Importo = "" Then Exit Sub
        ' The same amount is used for the item line and for the closing line, so the document
        ' totals match.
        EseguiStep("3/S/Prodotto//1/" & Importo & "/1////0/", "5/1/" & Importo & "////PC//")
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Dim Importo As String = ImportoCollaudo(TextBox2.Text)
        If Importo = "" Then Exit Sub
        ' The first choice in ComboBox1 closes the document with a different payment command; any
        ' other choice uses the one from step 1.
        If ComboBox1.SelectedIndex = 0 Then
            EseguiStep("3/S/Prodotto//1/" & Importo & "/1////0/", "5/2/" & Importo & "////NR/AL/")
        Else
            EseguiStep("3/S/Prodotto//1/" & Importo & "/1////0/", "5/1/" & Importo & "////PC//")
        End If
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' DefaultButton2 makes No the default answer for this irreversible command.
        Dim MsgR As MsgBoxResult = MsgBox("ATTENZIONE!! Si conferma l'invio alla stampante del comando di Chiusura giornaliera?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If MsgR = MsgBoxResult.No Then Exit Sub
        EseguiStep("x/7///")
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If LockKey = True Then Exit Sub
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        DisabilitaTastiDisplay()
        LockKey = True
        Timer2.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Label3.Text = "Lettura Giornale Elettronico"
        Panel13.Visible = True
        My.Application.DoEvents()

        ' Lettura ",/7/" del giornale elettronico, la stessa di Timer3
        Timer3_Tick(sender, e)

        Me.Cursor = Cursors.Default
        Panel13.Visible = False
        If EJletto = True Then
            aStepProcedura(4) = 1
            nStepProcedura = nStepProcedura + 1
            Button1.Text = "Step " & nStepProcedura.ToString.Trim
            LoadStep()
        Else
            aStepProcedura(4) = 0
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Lettura del Giornale Elettronico non riuscita! Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

        LockKey = False
        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Clears all six done marks and goes back to step 1, then closes the panels and deselects
        ' the key.
        For i As Integer = 0 To 5
            aStepProcedura(i) = 0
        Next
        nStepProcedura = 1
        Button1.Text = "Step 1"
        ChiudiPannelliTec()
        TastoSeloTec = 0
        SettaColoreTastiTec()
    End Sub

#End Region

#Region "Tastiera display"

    ''' <summary>
    ''' Digit keys: codes as UsoComeECR's Button41-47 (same codes as Button102 "7" and Button101 "8").
    ''' </summary>
    Private Sub InviaTastoTec(ByVal cHeliosEdoplus As String, ByVal cHydra As String, ByVal cAura As String)
        ' Picks the command for the model by matching parts of Modello in upper case; a model
        ' matching none sends an empty command. The link functions are called directly, so the
        ' busy reply resending in InviaTec does not apply to keys.
        If LockKey Then Exit Sub
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        LockKey = True
        Timer2.Enabled = False

        Dim cmd As String = ""
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            cmd = cHeliosEdoplus
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            cmd = cHydra
        ElseIf Modello.ToUpper.Contains("AURA") Then
            cmd = cAura
        End If

        Dim sRet As Boolean = False
        If CommType = 1 Then
            sRet = InviaUnoRS232(cmd)
        ElseIf CommType = 2 Then
            sRet = InviaUnoUDP(cmd)
        ElseIf CommType = 3 Then
            sRet = InviaUnoTCP(cmd)
        ElseIf CommType = 4 Then
            sRet = InviaUnoTCP_DCR(cmd)
        End If

        ' LockKey and Timer2 are restored whatever the send returned.
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    Private Sub Button100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button100.Click
        ' Arguments are the codes for the three model families, in the order of InviaTastoTec's
        ' parameters.
        InviaTastoTec(")/73/", ")/70/0/", ")/104/") '9
    End Sub

    Private Sub Button99_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button99.Click
        InviaTastoTec(")/104/", ")/37/0/", ")/74/") '4
    End Sub

    Private Sub Button98_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button98.Click
        InviaTastoTec(")/108/", ")/46/0/", ")/73/") '5
    End Sub

    Private Sub Button97_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button97.Click
        InviaTastoTec(")/105/", ")/54/0/", ")/72/") '6
    End Sub

    Private Sub Button96_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button96.Click
        InviaTastoTec(")/136/", ")/22/0/", ")/42/") '1
    End Sub

    Private Sub Button95_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button95.Click
        InviaTastoTec(")/140/", ")/30/0/", ")/41/") '2
    End Sub

#End Region

End Class
