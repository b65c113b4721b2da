' Sends one command to a device over UDP or over a persistent TCP connection and reads back a
' status reply; ApriCOM separately opens SerialPort1 with fixed settings. Each send routine puts
' PrimoCarattere in front of the command and makes sure it ends with "/". The UDP routine and the
' DCR variant also pass the text through CompletaSF20 before writing it. The first two characters
' of the reply decide the outcome: "00" returns True with the reply in RispostaSingleCMD, while
' "1A" and the codes held in cPaperEnd, cSpoOpen and cDispNok lead to bounded retries, the last
' three through a "?/" query first. The TCP routines share client1, netstream and TCPIPattivo:
' they call ApriTCPIP when the flag is false, and they close the connection after a timeout or an
' exception.
Imports System.Net
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.Threading

Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reply codes compared with the first two characters of a device reply in every send routine.
    ''' A match makes the routine send "?/" next, and then resend the original command once that
    ''' query answers "00".
    ''' </summary>
    Dim cPaperEnd As String
    Dim cSpoOpen As String
    Dim cDispNok As String
    ''' <summary>
    ''' Read right after each CompletaSF20 call and used as the frame that is actually sent.
    ''' </summary>
    Dim ComandoSF20 As String
    ''' <summary>
    ''' Connected to IPprint and PortaUDP at the start of every UDP send. Receive overwrites
    ''' RemoteIpEndPoint with the address of whoever sent each datagram.
    ''' </summary>
    Dim RXUdpClient As UdpClient
    Dim RemoteIpEndPoint As IPEndPoint
    ''' <summary>
    ''' UDP receive state shared between the wait loops. RXbufferUDP collects datagram text, and the
    ''' two Wait flags keep the loops spinning until a handshake byte or a full reply arrives.
    ''' RispostaUDP holds "ACK", "NAK", "ERR" or "", and RispostaComandoUDP holds the reply body
    ''' with its framing removed.
    ''' </summary>
    Dim RXbufferUDP As String
    Dim WaitRispostaUDP As Boolean
    Dim WaitRispostaComandoUDP As Boolean
    Dim RispostaUDP As String
    Dim RispostaComandoUDP As String
    ''' <summary>
    ''' Persistent TCP connection reused across calls while TCPIPattivo is True. The seguerrore path
    ''' in both TCP routines closes netstream and client1.
    ''' </summary>
    Dim client1 As TcpClient
    Dim netstream As NetworkStream
    ''' <summary>
    ''' Reopens SerialPort1 at 8 data bits, no parity, one stop bit and no handshake. COMattiva is
    ''' True only when Open succeeds. Any failure, such as a non-numeric PortaSpeed or a port that
    ''' does not exist, is swallowed and leaves COMattiva False.
    ''' </summary>
    Private Sub ApriCOM()
        ' Cleared first, so a failed reopen never leaves the flag set from an earlier successful
        ' open.
        COMattiva = False
        With Me.SerialPort1
            Try
                Me.Cursor = Cursors.WaitCursor
                ' Closing first lets the port name and speed change on an already open port,
                ' because these settings are applied before Open.
                If .IsOpen() Then
                    .Close()
                End If
                ' For example, PortaCOM 3 gives the port name "COM3".
                .PortName = "COM" & PortaCOM.ToString.Trim
                ' CType throws for text that is not an integer; the Catch below handles it and
                ' leaves COMattiva False.
                .BaudRate = CType(PortaSpeed.ToString.Trim, Integer)
                .Parity = Parity.None
                .DataBits = 8
                .StopBits = StopBits.One
                Me.SerialPort1.Handshake = Handshake.None
                Me.SerialPort1.ReadTimeout = 500
                Me.SerialPort1.WriteTimeout = 500
                ' With a threshold of 1, the DataReceived event of SerialPort1 can fire as soon as
                ' a single byte is buffered.
                .ReceivedBytesThreshold = 1
                .Open()
                Me.Cursor = Cursors.Default
                COMattiva = True
            Catch ex As Exception
                ' The cursor is restored here as well, so the wait cursor never stays on after a
                ' failed open.
                Me.Cursor = Cursors.Default
                COMattiva = False
            End Try
        End With    'chiudo with
    End Sub

    ''' <summary>
    ''' Two-phase UDP exchange. First it sends a single byte 5 and waits for a one-byte 6 (ACK) or
    ''' 21 (NAK). Then it sends the command frame and collects the reply up to a trailing character
    ''' 3. After acknowledging the reply with byte 6, it branches on the two-character code. It
    ''' returns True only for "00" to the original command. The reply or code is left in
    ''' RispostaSingleCMD, which is cleared on a timeout, an exception or exhausted handshake
    ''' retries.
    ''' </summary>
    Private Function InviaSingleUDP(ByVal cComando As String) As Boolean
        Dim blnNUM As Integer = 0
        Dim blnIN As Boolean = False
        Dim blnGiaD As Boolean = False
        Dim blnOUT As Boolean = False
        Dim intCTR As Integer = 0
        Dim intRICH As Integer = 0
        Dim intCTR2 As Integer = 0
        Dim byMessage() As Byte
        Dim byAccetto() As Byte
        Dim cCMDORG As String
        Dim dtI As DateTime
        Dim dtF As DateTime
        Dim tSpan As TimeSpan
        Dim lngDBLEN As Long
        Dim lngTimeOutTotal As Long
        Dim lngTimeOutSeq As Long
        Dim lngTimeOutTX As Long
        Dim intMAXTX As Integer
        Dim intMAXRX As Integer
        'Verifico host
        ' proverò a scrivere semplicemente sulle socket
        'lo stato effettivo lo desumo o dalla risposta
        'oppure dalla presenza di segnali raster
        Dim dataACKTX(0 To 0) As Byte
        Dim dataACKRX(0 To 0) As Byte
        intMAXTX = 0
        lngDBLEN = 0
        intMAXRX = 0
        ' The original command is kept here so that it can be resent after a "?/" status query has
        ' answered "00".
        cCMDORG = cComando
        dataACKTX(0) = 5
        dataACKRX(0) = 6
        ' Every single wait, for the handshake byte and for the reply alike, gets 45000 ms (45 s)
        ' measured from the moment its send was made.
        lngTimeOutTotal = 45000
        lngTimeOutSeq = lngTimeOutTotal
        lngTimeOutTX = lngTimeOutTotal
        'SBLOCCO COMANDO SUCCESSIVO X AVERE UN TIMEOUT NON BLOCCANTE
        intMAXRX = 10
        intMAXTX = 10
        intCTR = 0
        intCTR2 = 0
        InviaSingleUDP = False
        Do
            ' blnIN, set by a status-code branch, turns this pass into a "?/" query. blnGiaD
            ' remembers that a query is in flight, so a later "00" means "resend the original"
            ' rather than success.
            If blnIN = False Then
                blnGiaD = False
            Else
                blnIN = False
                blnGiaD = True
                cComando = "?/"
            End If

            WaitRispostaUDP = False
            WaitRispostaComandoUDP = False
            ' With an empty command nothing is sent, the loop ends at Exit Do, and False is
            ' returned without touching RispostaSingleCMD.
            If cComando.Length > 0 Then
                ' Guarantees the terminator: "AB" becomes "AB/", while "AB/" is left as it is.
                If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                    cComando &= "/"
                End If
                cComando = PrimoCarattere & cComando
                CompletaSF20(cComando)
                cComando = ComandoSF20
                byMessage = Encoding.Default.GetBytes(cComando)
                Try
                    ' Connect fixes the default remote host, so the Send calls below need no
                    ' address.
                    RXUdpClient.Connect(IPprint, PortaUDP)
                    While True
                        lngDBLEN = 0
                        blnOUT = False
                        WaitRispostaUDP = True
                        RXbufferUDP = ""
                        dtI = Date.Now
                        ' Handshake phase: the single byte 5 is sent and the loop below spins
                        ' until one reply datagram is classified or the timeout passes.
                        RXUdpClient.Send(dataACKTX, 1)
                        While WaitRispostaUDP
                            If RXUdpClient.Available > 0 Then
                                byAccetto = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP = New String(Encoding.Default.GetChars(byAccetto))
                                ' Only a one-byte datagram can count as ACK or NAK. Any other
                                ' byte, or any longer datagram, is classed as "ERR", which is
                                ' retried the same way as NAK.
                                If RXbufferUDP.Length = 1 Then
                                    If RXbufferUDP = Chr(21) Then
                                        RispostaUDP = "NAK"
                                        WaitRispostaUDP = False
                                    ElseIf RXbufferUDP = Chr(6) Then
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
                            If lngTimeOutSeq > 0 Then
                                dtF = Date.Now
                                tSpan = dtF.Subtract(dtI)
                                ' Elapsed ms built from the minute, second and millisecond parts.
                                ' For example, 0:00:45.120 gives 0*60000 + 45*1000 + 120 = 45120,
                                ' which reaches the 45000 limit.
                                lngDBLEN = CType((tSpan.Minutes * 60 * 1000) + (tSpan.Seconds * 1000) + (tSpan.Milliseconds), Long)
                                If lngDBLEN >= lngTimeOutSeq Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    ' Clearing RispostaUDP makes the NAK/ERR test below fail, so a
                                    ' timeout leaves the retry loop through Exit While and is then
                                    ' reported through blnOUT.
                                    RispostaUDP = ""
                                    blnOUT = True
                                End If
                            End If
                        End While
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            ' intCTR2 starts at 0 and fails once it equals 10, so at most eleven
                            ' NAK/ERR handshake replies are sent 50 ms apart before the call gives
                            ' up with an empty RispostaSingleCMD.
                            If intCTR2 = intMAXTX Then
                                InviaSingleUDP = False
                                RispostaSingleCMD = ""
                                Exit Function
                            Else
                                intCTR2 += 1
                                Thread.Sleep(50)
                            End If
                        Else
                            Exit While
                        End If
                    End While
                    If blnOUT Then
                        blnOUT = False
                        InviaSingleUDP = False
                        RispostaSingleCMD = ""
                        Exit Do
                    End If
                    'Invio messaggio
                    'attendo risposta
                    'se trovo -ACK -NAK leggio se timeout ok  riparto
                    Do
                        WaitRispostaUDP = True
                        WaitRispostaComandoUDP = True
                        RXbufferUDP = ""
                        dtI = Date.Now
                        ' Command phase: both flags stay set until an ACK and a complete reply
                        ' arrive, a NAK arrives, or 45 s pass. Datagrams are appended to
                        ' RXbufferUDP, so one reply may span several packets.
                        RXUdpClient.Send(byMessage, byMessage.Length)
                        lngDBLEN = 0
                        blnOUT = False
                        While WaitRispostaUDP Or WaitRispostaComandoUDP
                            If RXUdpClient.Available > 0 Then
                                byAccetto = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP &= New String(Encoding.Default.GetChars(byAccetto))
                                ' A buffer ending in character 3 is complete. A leading 6 is
                                ' dropped, then the first remaining character and the last three
                                ' are cut. For example, [6]X00OKYZ[3] becomes X00OKYZ[3], then
                                ' 00OKYZ[3], then 00OK.
                                If RXbufferUDP.Substring(RXbufferUDP.Length - 1, 1) = Chr(3) Then
                                    If RXbufferUDP.Substring(0, 1) = Chr(6) Then
                                        RispostaUDP = "ACK"
                                        WaitRispostaUDP = False
                                        RXbufferUDP = RXbufferUDP.Substring(1)
                                    End If
                                    RispostaComandoUDP = RXbufferUDP
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(1)
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(0, RispostaComandoUDP.Length - 3)
                                    RXbufferUDP = ""
                                    RispostaUDP = ""
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                Else
                                    ' Incomplete buffer: a leading ACK is stripped and the loop
                                    ' keeps waiting for the rest, while a leading NAK stops both
                                    ' waits so the command is sent again.
                                    If RXbufferUDP.Substring(0, 1) = Chr(6) Then
                                        RispostaUDP = "ACK"
                                        WaitRispostaUDP = False
                                        If RXbufferUDP.Length = 1 Then
                                            RXbufferUDP = ""
                                        Else
                                            RXbufferUDP = RXbufferUDP.Substring(1)
                                        End If
                                    ElseIf RXbufferUDP.Substring(0, 1) = Chr(21) Then
                                        RispostaUDP = "NAK"
                                        WaitRispostaUDP = False
                                        WaitRispostaComandoUDP = False
                                        RXbufferUDP = ""
                                    End If
                                End If
                            End If
                            If lngTimeOutTX > 0 Then
                                dtF = Date.Now
                                tSpan = dtF.Subtract(dtI)
                                lngDBLEN = CType((tSpan.Minutes * 60 * 1000) + (tSpan.Seconds * 1000) + (tSpan.Milliseconds), Long)
                                If lngDBLEN >= lngTimeOutTX Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    blnOUT = True
                                End If

                            End If
                        End While
                        ' Only a NAK triggers a resend here. Each NAK adds to intCTR, which is
                        ' shared with the status-code branches below, and the call fails once
                        ' intCTR reaches 10.
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            RispostaUDP = ""
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = ""
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                        Else
                            Exit Do
                        End If
                    Loop
                    ' After a reply timeout, the function returns False with RispostaSingleCMD
                    ' cleared. No ACK byte is sent in that case.
                    If blnOUT Then
                        blnOUT = False
                        RispostaUDP = ""
                        InviaSingleUDP = False
                        RispostaSingleCMD = ""
                        Exit Do
                    End If
                    ' Byte 6 acknowledges the received reply before it is interpreted.
                    RXUdpClient.Send(dataACKRX, 1)
                    Dim cRisposta As String
                    Dim cCodice As String
                    Dim cCodice2 As String
                    Dim cCodice3 As String
                    cRisposta = RispostaComandoUDP
                    ' A reply body shorter than two characters makes Substring throw; the Catch
                    ' below turns that into False with an empty RispostaSingleCMD.
                    cCodice = cRisposta.Substring(0, 2)
                    cCodice2 = ""
                    cCodice3 = ""
                    ' Case branches are tested in order, so if a code field held "00" or "1A", its
                    ' own branch would never be reached.
                    Select Case cCodice
                        Case "00"
                            ' "00" is success only for the caller's command. If it answers the
                            ' "?/" query, the original command is restored and the whole exchange,
                            ' handshake included, runs again.
                            If blnGiaD = False Then
                                RispostaSingleCMD = cRisposta
                                InviaSingleUDP = True
                                Exit Function
                            Else
                                blnIN = False
                                blnGiaD = False
                                cComando = cCMDORG
                                Continue Do
                            End If
                        ' "1A" resends the original command after 50 ms, failing with
                        ' RispostaSingleCMD "1A" once intCTR reaches 10.
                        Case "1A"
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = "1A"
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            blnIN = False
                            blnGiaD = False
                            cComando = cCMDORG
                            Continue Do
                        ' These status codes set blnIN, so the next pass sends "?/" instead of the
                        ' command. cComando is not restored here because the query replaces it at
                        ' the top of the loop.
                        Case cPaperEnd
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = cPaperEnd
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            blnIN = True
                            blnGiaD = False
                            Continue Do
                        Case cSpoOpen
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = cSpoOpen
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            blnIN = True
                            blnGiaD = False
                            Continue Do
                        Case cDispNok
                            If intMAXRX > 0 Then
                                If intCTR = intMAXRX Then
                                    InviaSingleUDP = False
                                    RispostaSingleCMD = cDispNok
                                    Exit Function
                                Else
                                    intCTR = intCTR + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            blnIN = True
                            blnGiaD = False
                            Continue Do
                        ' "52", "53" and any unknown code end the call at once with False and the
                        ' code itself in RispostaSingleCMD, with no retry.
                        Case "52"
                            InviaSingleUDP = False
                            RispostaSingleCMD = "52"
                            Exit Function
                        Case "53"
                            InviaSingleUDP = False
                            RispostaSingleCMD = "53"
                            Exit Function
                        Case Else
                            InviaSingleUDP = False
                            RispostaSingleCMD = cCodice
                            Exit Function
                    End Select
                Catch ex As Exception
                    InviaSingleUDP = False
                    RispostaSingleCMD = ""
                    Exit Function
                End Try
            End If
            ' Reached only when cComando is empty, since every path inside the Try either returns
            ' or continues the loop.
            Exit Do
        Loop
    End Function
    ''' <summary>
    ''' Sends the command over the shared TCP connection without calling CompletaSF20, and reads
    ''' until the buffer holds at least 8 characters. It branches on the first two characters the
    ''' same way as the UDP routine. RispostaSingleCMD carries the full reply on success, or the
    ''' code on failure. Timeouts and exceptions close the connection and clear TCPIPattivo so that
    ''' the next call reconnects.
    ''' </summary>
    Private Function InviaSingleTCP(ByVal cComando As String) As Boolean
        Dim myBinaryW As BinaryWriter
        Dim myBinaryR As BinaryReader
        Dim byMessage() As Byte
        Dim byAccetto(1280) As Byte
        Dim risposta As String = ""
        Dim cCMDORG As String
        Dim buff As String
        Dim buffChar As String
        Dim cRisposta As String
        Dim blnErr As Boolean = False
        Dim blnWait As Boolean
        Dim lngTimeOutTotal As Long
        Dim lngTempRead As Long
        Dim cCodice As String
        Dim blnIN As Boolean = False
        Dim blnOUT As Boolean = False
        Dim lngXdBr As Long
        Dim blnStop As Boolean
        ' Limit for status-code retries: intNum starts at 0 and the call fails once it equals 10,
        ' so ten resends are allowed.
        Dim intRichiami As Integer = 10
        Dim intNum As Integer = 0
        cCMDORG = cComando
        myBinaryW = Nothing
        myBinaryR = Nothing
        lngXdBr = 0
        cRisposta = ""
        buff = ""
        buffChar = ""
        blnStop = False
        lngTempRead = 0
        cCodice = ""
        blnWait = False
        lngTimeOutTotal = 0
        'Verifico host
        ' proverò a scrivere semplicemente sulle socket
        'lo stato effettivo lo desumo o dalla risposta
        'oppure dalla presenza di segnali raster
        'verifico connessione persistente
        If Not TCPIPattivo Then ApriTCPIP()
        If Not TCPIPattivo Then
            GoTo uscita
        End If
        blnErr = False
        Try
            ' New reader and writer objects wrap the same netstream on every call; only the stream
            ' and the client are kept between calls.
            myBinaryW = New BinaryWriter(netstream)
            myBinaryR = New BinaryReader(netstream)
        Catch ex As Exception
            blnErr = True
        End Try
        If blnErr Then GoTo uscita
        intNum = 0
        While True
            If blnIN = False Then
                blnOUT = False
            Else
                blnIN = False
                blnOUT = True
                cComando = "?/"
            End If
            ' Callers must pass a non-empty command: with an empty one this Substring throws, and
            ' because it sits outside the Try, the exception reaches the caller.
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                cComando &= "/"
            End If
            cComando = PrimoCarattere & cComando
            ' Timeout and buffers are reset on every pass, so each resend or "?/" query gets its
            ' own 45000 limit and starts with an empty buffer.
            lngTimeOutTotal = 45000
            blnWait = False
            lngTempRead = 0
            blnStop = False
            risposta = ""
            buff = ""
            Try
                If netstream.CanWrite Then
                    byMessage = Encoding.Default.GetBytes(cComando)
                    myBinaryW.Write(byMessage, 0, byMessage.Length)
                Else
                    blnErr = True
                End If
                If Not blnErr Then
                    If netstream.CanRead Then
                        While Not blnWait And Not blnStop
                            If netstream.DataAvailable Then
                                ' A zero-byte read after DataAvailable goes to uscita: False and
                                ' an empty RispostaSingleCMD, while the connection stays marked
                                ' active.
                                lngXdBr = myBinaryR.Read(byAccetto, 0, byAccetto.Length)
                                If lngXdBr = 0 Then
                                    GoTo uscita
                                End If

                                buff &= Encoding.Default.GetString(byAccetto, 0, CInt(lngXdBr))
                                risposta = buff
                                ' The reply counts as complete after the read that brings the
                                ' buffer to 8 characters or more; a shorter one waits for more.
                                If risposta.Length >= 8 Then
                                    blnStop = True
                                End If
                            End If
                            ' lngTempRead adds 10 per pass whether or not data came, so 4500
                            ' passes reach the 45000 limit. Time spent inside Read is not added.
                            Thread.Sleep(10)
                            lngTempRead = lngTempRead + 10
                            If lngTempRead >= lngTimeOutTotal Then
                                blnWait = True
                            End If
                        End While
                        ' A timeout goes through seguerrore, which closes the connection so that
                        ' the next call reconnects.
                        If blnWait Then
                            blnWait = False
                            GoTo seguerrore
                        End If
                        ' Takes the code from the raw buffer; a reply here has at least 8
                        ' characters, so the Substring cannot throw.
                        cCodice = risposta.Substring(0, 2)
                        Select Case cCodice
                            ' Same rule as UDP: "00" returns the whole reply only for the original
                            ' command, and after a "?/" query the original is resent.
                            Case "00"
                                If blnOUT = False Then
                                    RispostaSingleCMD = risposta
                                    InviaSingleTCP = True
                                    Exit Function
                                Else
                                    blnIN = False
                                    blnOUT = False
                                    cComando = cCMDORG
                                    Continue While
                                End If
                            Case "1A"
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP = False
                                        RispostaSingleCMD = "1A"
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = False
                                blnOUT = False
                                cComando = cCMDORG
                                Continue While
                            ' Each status code counts toward intNum, waits 50 ms, and makes the
                            ' next pass send "?/"; the failure result carries the matching code.
                            Case cPaperEnd
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP = False
                                        RispostaSingleCMD = cPaperEnd
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = True
                                blnOUT = False
                                Continue While
                            Case cSpoOpen
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP = False
                                        RispostaSingleCMD = cSpoOpen
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = True
                                blnOUT = False
                                Continue While
                            Case cDispNok
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP = False
                                        RispostaSingleCMD = cDispNok
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = True
                                blnOUT = False
                                Continue While
                            ' No retry for these: the call returns False with the code in
                            ' RispostaSingleCMD.
                            Case "52"
                                InviaSingleTCP = False
                                RispostaSingleCMD = "52"
                                Exit Function
                            Case "53"
                                InviaSingleTCP = False
                                RispostaSingleCMD = "53"
                                Exit Function
                            Case Else
                                InviaSingleTCP = False
                                RispostaSingleCMD = cCodice
                                Exit Function
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Exceptions from writing, reading or decoding all close the connection through
                ' seguerrore.
                GoTo seguerrore
            End Try
            Exit While
        End While
        ' blnErr is set only when the stream cannot be written, and that path clears
        ' RispostaSingleCMD. An exception caught above closes the connection through seguerrore
        ' and also clears RispostaSingleCMD.
        If blnErr Then GoTo uscita
        Exit Function
' Marks the connection inactive before closing. Close errors are ignored, so the flag is cleared
' even if the stream is already gone.
seguerrore:
        TCPIPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try
        GoTo uscita
' Common failure exit: every path that lands here returns False with RispostaSingleCMD cleared.
uscita:
        InviaSingleTCP = False
        RispostaSingleCMD = ""
    End Function
    ''' <summary>
    ''' Shared result and state fields. COMattiva is set by ApriCOM. RispostaSingleCMD holds the
    ''' last reply or code from any send routine. TCPIPattivo tells the TCP routines whether client1
    ''' and netstream can be reused.
    ''' </summary>
    Dim COMattiva As Boolean
    Dim RispostaSingleCMD As String
    Dim TCPIPattivo As Boolean
    ''' <summary>
    ''' Same flow as InviaSingleTCP, with two differences. The command is passed through
    ''' CompletaSF20 and sent as ComandoSF20, and a reply counts as complete only once it contains
    ''' character 3. It is then cut to the text after the first character 2 and before its last
    ''' three characters, and it must keep at least 8 characters to be accepted.
    ''' </summary>
    Private Function InviaSingleTCP_DCR(ByVal cComando As String) As Boolean
        Dim myBinaryW As BinaryWriter
        Dim myBinaryR As BinaryReader
        Dim byMessage() As Byte
        Dim byAccetto(1280) As Byte
        Dim risposta As String = ""
        Dim cCMDORG As String
        Dim buff As String
        Dim buffChar As String
        Dim cRisposta As String
        Dim blnErr As Boolean = False
        Dim blnWait As Boolean
        Dim lngTimeOutTotal As Long
        Dim lngTempRead As Long
        Dim cCodice As String
        Dim blnIN As Boolean = False
        Dim blnOUT As Boolean = False
        Dim lngXdBr As Long
        Dim blnStop As Boolean
        Dim intRichiami As Integer = 10
        Dim intNum As Integer = 0
        ' Position of character 2 in the buffer, or -1 when it is absent; in that case the buffer
        ' is used from its start.
        Dim intBeg As Integer = 0
        cCMDORG = cComando
        myBinaryW = Nothing
        myBinaryR = Nothing
        lngXdBr = 0
        cRisposta = ""
        buff = ""
        buffChar = ""
        blnStop = False
        lngTempRead = 0
        cCodice = ""
        blnWait = False
        lngTimeOutTotal = 0
        'Verifico host
        ' proverò a scrivere semplicemente sulle socket
        'lo stato effettivo lo desumo o dalla risposta
        'oppure dalla presenza di segnali raster
        'verifico connessione persistente
        If Not TCPIPattivo Then ApriTCPIP()
        If Not TCPIPattivo Then
            GoTo uscita
        End If
        blnErr = False
        Try
            myBinaryW = New BinaryWriter(netstream)
            myBinaryR = New BinaryReader(netstream)
        Catch ex As Exception
            blnErr = True
        End Try
        If blnErr Then GoTo uscita
        intNum = 0
        While True
            If blnIN = False Then
                blnOUT = False
            Else
                blnIN = False
                blnOUT = True
                cComando = "?/"
            End If
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                cComando &= "/"
            End If
            cComando = PrimoCarattere & cComando
            ' Runs on every pass, so the "?/" query is sent through CompletaSF20 as well.
            CompletaSF20(cComando)
            cComando = ComandoSF20
            lngTimeOutTotal = 45000
            blnWait = False
            lngTempRead = 0
            blnStop = False
            risposta = ""
            buff = ""
            Try
                If netstream.CanWrite Then
                    byMessage = Encoding.Default.GetBytes(cComando)
                    myBinaryW.Write(byMessage, 0, byMessage.Length)
                Else
                    blnErr = True
                End If
                If Not blnErr Then
                    If netstream.CanRead Then
                        While Not blnWait And Not blnStop
                            If netstream.DataAvailable Then
                                lngXdBr = myBinaryR.Read(byAccetto, 0, byAccetto.Length)
                                If lngXdBr = 0 Then
                                    GoTo uscita
                                End If

                                buff &= Encoding.Default.GetString(byAccetto, 0, CInt(lngXdBr))
                                risposta = buff
                                ' Framed reply example: [2]00ABCDEF12[3] becomes 00ABCDEF12[3]
                                ' after the cut at character 2, then 00ABCDEF once the last three
                                ' characters are dropped, which has 8 characters and ends the
                                ' wait.
                                If risposta.Contains(Chr(3)) Then
                                    intBeg = risposta.IndexOf(Chr(2))
                                    If intBeg > -1 Then
                                        risposta = risposta.Substring(intBeg + 1)
                                    End If

                                    ' A framed reply with fewer than three characters after the
                                    ' cut makes this Substring throw, and the Catch sends it to
                                    ' seguerrore.
                                    risposta = risposta.Substring(0, risposta.Length - 3)
                                    If risposta.Length >= 8 Then
                                        blnStop = True
                                    Else
                                        ' A complete frame whose body has fewer than 8 characters
                                        ' ends the call with False and an empty RispostaSingleCMD.
                                        ' The connection is not closed.
                                        GoTo uscita
                                    End If
                                End If

                            End If
                            Thread.Sleep(10)
                            lngTempRead = lngTempRead + 10
                            If lngTempRead >= lngTimeOutTotal Then
                                blnWait = True
                            End If
                        End While
                        ' As in InviaSingleTCP, a 45000 timeout closes the connection and returns
                        ' False.
                        If blnWait Then
                            blnWait = False
                            GoTo seguerrore
                        End If
                        ' The code comes from the stripped reply body, so characters 2 and 3 never
                        ' reach the Select Case.
                        cCodice = risposta.Substring(0, 2)
                        Select Case cCodice
                            ' On success RispostaSingleCMD holds the stripped body rather than the
                            ' raw frame.
                            Case "00"
                                If blnOUT = False Then
                                    RispostaSingleCMD = risposta
                                    InviaSingleTCP_DCR = True
                                    Exit Function
                                Else
                                    blnIN = False
                                    blnOUT = False
                                    cComando = cCMDORG
                                    Continue While
                                End If
                            Case "1A"
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = "1A"
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = False
                                blnOUT = False
                                cComando = cCMDORG
                                Continue While
                            Case cPaperEnd
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = cPaperEnd
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = True
                                blnOUT = False
                                Continue While
                            Case cSpoOpen
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = cSpoOpen
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = True
                                blnOUT = False
                                Continue While
                            Case cDispNok
                                If intRichiami > 0 Then
                                    If intNum = intRichiami Then
                                        InviaSingleTCP_DCR = False
                                        RispostaSingleCMD = cDispNok
                                        Exit Function
                                    Else
                                        intNum = intNum + 1
                                    End If
                                End If
                                Thread.Sleep(50)
                                blnIN = True
                                blnOUT = False
                                Continue While
                            Case "52"
                                InviaSingleTCP_DCR = False
                                RispostaSingleCMD = "52"
                                Exit Function
                            Case "53"
                                InviaSingleTCP_DCR = False
                                RispostaSingleCMD = "53"
                                Exit Function
                            Case Else
                                InviaSingleTCP_DCR = False
                                RispostaSingleCMD = cCodice
                                Exit Function
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Exceptions, including a Substring on a short frame, close the connection and
                ' clear TCPIPattivo.
                GoTo seguerrore
            End Try
            Exit While
        End While
        If blnErr Then GoTo uscita
        Exit Function
' The same close sequence as in InviaSingleTCP: the flag is cleared before Close, so a failing
' Close still forces a reconnect.
seguerrore:
        TCPIPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try
        GoTo uscita
' Shared failure exit: False with RispostaSingleCMD cleared.
uscita:
        InviaSingleTCP_DCR = False
        RispostaSingleCMD = ""
    End Function
End Class
