Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Partial Public Class TXlotteria_G100

    ''' <summary>
    ''' Binds a UDP socket to the local port numbered PortaUDP and clears the receive buffer; any
    ''' failure is swallowed, leaving RXUdpClient with its earlier value.
    ''' </summary>
    Private Sub ApriUDP()
        Try
            RXUdpClient = New System.Net.Sockets.UdpClient(PortaUDP)
            RXbufferUDP = ""
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends one command to the printer over UDP and waits for the reply. It returns True only on
    ''' status 00, or on 52 when ModelloNewFW is False, and leaves the reply or the failing code in
    ''' RispostaSingleCMD. Each attempt has two phases: a one-byte probe that must be answered with
    ''' ACK, then the framed command, whose reply frame ends in Chr(3) and is acknowledged with a
    ''' byte 6. Codes matching cPaperEnd, cSpoOpen or cDispNok switch to polling with ?/ until the
    ''' printer reports 00; after that the original command is sent again.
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
        'lo stato effettivo lo desumo o dalla risposta
        'oppure dalla presenza di segnali raster
        Dim dataACKTX(0 To 0) As Byte
        Dim dataACKRX(0 To 0) As Byte
        intMAXTX = 0
        lngDBLEN = 0
        intMAXRX = 0
        cCMDORG = cComando
        dataACKTX(0) = 5
        dataACKRX(0) = 6
        ' A 45 s limit, applied separately to the probe wait and to each command wait; elapsed
        ' time is rebuilt from the minutes, seconds and milliseconds of the span.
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
            ' blnIN asks for a status poll on this pass: the command becomes ?/, and blnGiaD
            ' records that a 00 reply must trigger a resend of the saved original rather than a
            ' return.
            If blnIN = False Then
                blnGiaD = False
            Else
                blnIN = False
                blnGiaD = True
                cComando = "?/"
            End If
            WaitRispostaUDP = False
            WaitRispostaComandoUDP = False
            ' An empty command skips all I/O and ends the loop with False, leaving
            ' RispostaSingleCMD untouched.
            If cComando.Length > 0 Then
                If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                    cComando &= "/"
                End If
                ' The completed frame is read back from ComandoSF20, so CompletaSF20 must run
                ' after the prefix and trailing slash are added.
                cComando = PrimoCarattere & cComando
                CompletaSF20(cComando)
                cComando = ComandoSF20
                byMessage = Encoding.Default.GetBytes(cComando)
                Try
                    ' Connect fixes the default remote endpoint, so the Send overloads without an
                    ' address reach the printer; an exception here, as with a socket that was
                    ' never created, lands in the Catch and returns False.
                    RXUdpClient.Connect(IPprint, PortaUDP)
                    ' Probe loop: any single-byte reply other than ACK, or a reply longer than one
                    ' byte, is ERR and is retried like a NAK after 50 ms, counted by intCTR2.
                    While True
                        lngDBLEN = 0
                        blnOUT = False
                        WaitRispostaUDP = True
                        RXbufferUDP = ""
                        dtI = Date.Now
                        RXUdpClient.Send(dataACKTX, 1)
                        While WaitRispostaUDP
                            If RXUdpClient.Available > 0 Then
                                byAccetto = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP = New String(Encoding.Default.GetChars(byAccetto))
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
                                lngDBLEN = CType((tSpan.Minutes * 60 * 1000) + (tSpan.Seconds * 1000) + (tSpan.Milliseconds), Long)
                                ' On timeout blnOUT stays set and RispostaUDP is cleared, so the
                                ' retry check below falls through to Exit While, and the blnOUT
                                ' test then ends the call with False.
                                If lngDBLEN >= lngTimeOutSeq Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    RispostaUDP = ""
                                    blnOUT = True
                                End If
                            End If
                        End While
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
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
                        RXUdpClient.Send(byMessage, byMessage.Length)
                        lngDBLEN = 0
                        blnOUT = False
                        While WaitRispostaUDP Or WaitRispostaComandoUDP
                            If RXUdpClient.Available > 0 Then
                                byAccetto = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP &= New String(Encoding.Default.GetChars(byAccetto))
                                ' Full frame: after any leading ACK is removed, the stored reply
                                ' drops one more leading character and the last three, which
                                ' include the Chr(3). RispostaUDP is cleared, so the NAK/ERR check
                                ' below exits the loop.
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
                        ' intCTR is shared with the status-code retries below, so NAKs and busy or
                        ' paper replies draw on the same 10-retry allowance.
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
                    If blnOUT Then
                        blnOUT = False
                        RispostaUDP = ""
                        InviaSingleUDP = False
                        RispostaSingleCMD = ""
                        Exit Do
                    End If
                    ' Acknowledges the reply frame before it is interpreted.
                    RXUdpClient.Send(dataACKRX, 1)
                    Dim cRisposta As String
                    Dim cCodice As String
                    Dim cCodice2 As String
                    Dim cCodice3 As String
                    cRisposta = RispostaComandoUDP
                    ' The first two characters are the printer status code. A reply starting with
                    ' 1A causes a 50 ms pause and a resend of the original command, while a code
                    ' equal to cPaperEnd, cSpoOpen or cDispNok sets blnIN, so the next pass polls
                    ' with ?/.
                    cCodice = cRisposta.Substring(0, 2)
                    cCodice2 = ""
                    cCodice3 = ""
                    Select Case cCodice
                        Case "00"
                            ' A 00 that answers a ?/ poll only means the condition has cleared;
                            ' the saved original command is restored and sent again.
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
                        ' While ModelloNewFW is False, 52 is returned as success with the full
                        ' reply, and AltreChiusureInData is raised for the caller.
                        Case "52"
                            If ModelloNewFW = False Then
                                RispostaSingleCMD = cRisposta
                                InviaSingleUDP = True
                                AltreChiusureInData = True
                                Exit Function
                            End If
                            InviaSingleUDP = False
                            RispostaSingleCMD = "52"
                            Exit Function
                        ' 53 and any unlisted code end with False and the code itself in
                        ' RispostaSingleCMD.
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
            ' Reached only when the command was empty; every other path leaves by Exit Function,
            ' Exit Do or Continue Do.
            Exit Do
        Loop
    End Function

End Class
