' Sends a command to a device over UDP or TCP and checks the two-character status code at the
' start of the reply. If the code is "00", it keeps reading until the text "<<ENDE>>" arrives,
' leaving the XML in BufferXML and setting BufferCompleto. All three functions follow one scheme.
' The command gets a trailing "/" and PrimoCarattere in front. Codes "1A", cPaperEnd, cSpoOpen and
' cDispNok are retried against a shared limit of 10. The last three codes make the next pass send
' the query "?/" and resend the original command only once that query answers "00". Results reach
' the caller through form fields as well as the return value: RispostaLeggiXML holds the status
' reply or the failing code. The UDP path adds a one-byte handshake before each command; the TCP
' paths use the stream in netstream, opened through ApriTCPIP when needed.
Imports System.IO
Imports System.Threading

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Declare"

    '------------------------ Variabili TCP/IP ----------------

#End Region

    ''' <summary>
    ''' Sends cComando to IPprint:PortaUDP in two steps per attempt. First the single byte 5 must be
    ''' answered by a one-byte ACK. Then the command itself must be answered by a reply ending in
    ''' character 3. On code "00" it returns True, copies the reply to RispostaLeggiXML and then
    ''' collects the XML into BufferXML. On any failure it returns False, with RispostaLeggiXML
    ''' empty or set to the failing code.
    ''' </summary>
    Private Function InviaLeggiXMLUDP(ByVal cComando As String) As Boolean
        Dim Cz As Integer = 0
        Dim blnOK As Boolean
        Dim PrimoComandoOK As Boolean = False
        Dim CicloLettura As Integer
        Dim entra As Boolean
        Dim TimeWaitRisposta As Boolean
        Dim espressione As String
        Dim RicercaNodo As String
        Dim t1 As DateTime
        Dim d As TimeSpan
        Dim Timeout As Long
        Dim TimeWaitRispostaBusy As Long
        Dim contaproveRispostaComando As Integer = 0
        Dim contaproveRispostaBusy As Integer = 0
        Dim contaErrRispostaBusy As Integer = 0
        Dim i As Integer
        Dim j As Long = 0
        Dim mustbol() As Byte
        Dim mustack() As Byte
        Dim NewComando As String
        Dim TimeWaitRispostaComando As Long
        ' NewComando keeps the caller's command so it can be resent after the "?/" query or a "1A"
        ' reply replaces cComando.
        NewComando = cComando
        Dim DDocSpooling As Boolean
        ' Set only when the real command, not the query, is answered "00"; it gates the XML
        ' collection loop after the main loop.
        DDocSpooling = False
        '----------------------------------------------------
        ReDim mustack(0)
        ReDim mustbol(0)
        Const CarCom As String = "?"
        '----------------------------------------------------
        mustack(0) = 5
        mustbol(0) = 6
        ' 240000 ms (4 minutes) limits the handshake wait, each command-reply wait and the XML
        ' collection. The value 10 is the retry limit for both handshake failures and busy or
        ' error codes.
        TimeWaitRispostaBusy = 240000
        Timeout = TimeWaitRispostaBusy
        TimeWaitRispostaComando = Timeout
        contaproveRispostaBusy = 10
        contaproveRispostaComando = contaproveRispostaBusy

        ' Both counters are set once, before the loop, so their retry budgets are shared by every
        ' pass, including passes that only send the "?/" query.
        CicloLettura = 0
        contaErrRispostaBusy = 0
        blnOK = False

        ' The loop repeats only through Continue Do in the Select Case below; every other path
        ' reaches the Exit Do at the bottom or returns.
        Do
            Dim mustboluni() As Byte
            Dim RespNodo As String
            Dim ChkRispostaHex As String
            ' entra is set by the cPaperEnd, cSpoOpen and cDispNok cases, so the next pass sends
            ' "?/" instead of the real command. PrimoComandoOK marks that pass, so a "00" answer
            ' resends NewComando instead of finishing.
            If entra Then
                entra = False
                PrimoComandoOK = True
                cComando = CarCom & "/"
            Else
                PrimoComandoOK = False
            End If
            WaitRispostaUDP = False
            WaitRispostaComandoUDP = False
            ' An empty command returns at once without sending anything; on the first pass that
            ' result is False.
            If cComando.Length > 0 Then
                ' Adds a trailing "/" when absent, e.g. "ABC" becomes "ABC/" while "ABC/" stays as
                ' is. PrimoCarattere is then put in front, and CompletaSF20 builds the final text
                ' in ComandoSF20.
                If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                    cComando = cComando & "/"
                End If

                cComando = PrimoCarattere & cComando

                CompletaSF20(cComando)
                cComando = ComandoSF20

                ' Replies are decoded with the same Encoding.Default, so sending and receiving use
                ' one code page.
                mustboluni = System.Text.Encoding.Default.GetBytes(cComando)
                Try
                    ' Connect fixes the default remote host, so the Send calls below pass no
                    ' address.
                    RXUdpClient.Connect(IPprint, PortaUDP)
                    Do
                        ' Handshake loop: sends byte 5 and waits for one reply datagram. A NAK, or
                        ' anything other than a single ACK, counts against contaErrRispostaBusy,
                        ' and byte 5 is sent again after 50 ms.
                        j = 0
                        TimeWaitRisposta = False

                        WaitRispostaUDP = True
                        'Spedisco il il carattere di selezione della  periferica 05
                        RXbufferUDP = ""
                        'timerT1
                        t1 = System.DateTime.Now
                        'Invio udp della richiesta stato periferica
                        RXUdpClient.Send(mustack, 1)

                        ' Polls Available instead of blocking in Receive, so the timeout check
                        ' runs on every pass even when no datagram arrives.
                        Do While WaitRispostaUDP = True
                            'Controllo risposta in un ciclo che si ripete fino al ricevimento
                            'della risposta o al superamento di un Timeout
                            'aspetto carattere di avvenuta elezione 06 altrimenti timeout
                            If RXUdpClient.Available > 0 Then
                                Dim RecBuffer() As Byte
                                RecBuffer = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP = System.Text.Encoding.Default.GetChars(RecBuffer)
                                ' Only a one-character datagram can be an ACK or a NAK; a longer
                                ' datagram is labelled "ERR" and retried like a NAK.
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
                            ' Elapsed time is rebuilt from Minutes, Seconds and Milliseconds. For
                            ' example, 3 min 59.5 s gives 180000 + 59000 + 500 = 239500 ms, still
                            ' below the 240000 limit, so the wait goes on.
                            If Timeout > 0 Then
                                d = System.DateTime.Now.Subtract(t1)
                                j = (d.Minutes * 60 * 1000) + (d.Seconds * 1000) + d.Milliseconds
                                ' On timeout RispostaUDP is cleared, so the retry test below sees
                                ' neither NAK nor ERR and leaves the loop; TimeWaitRisposta then
                                ' makes the function return False.
                                If j >= Timeout Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    RispostaUDP = ""
                                    TimeWaitRisposta = True
                                End If
                            End If
                        Loop

                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            ' contaErrRispostaBusy starts at 0 and is never reset: ten failures
                            ' raise it to 10, and the eleventh failure returns False.
                            If contaproveRispostaBusy = contaErrRispostaBusy Then
                                blnOK = False
                                RispostaLeggiXML = ""
                                Return blnOK
                            Else
                                contaErrRispostaBusy = contaErrRispostaBusy + 1
                            End If
                            Thread.Sleep(50)
                        Else
                            Exit Do
                        End If
                    Loop

                    ' Only a handshake timeout arrives here with TimeWaitRisposta set; an ACK
                    ' leaves it False and moves on to sending the command.
                    If TimeWaitRisposta Then
                        TimeWaitRisposta = False
                        blnOK = False
                        RispostaLeggiXML = ""
                        Return blnOK
                    End If

                    ' Command loop: sends the encoded command and gathers datagrams into
                    ' RXbufferUDP until a reply ending in character 3 or a NAK arrives. A NAK
                    ' resends only the command, not byte 5, and counts against CicloLettura.
                    Do

                        WaitRispostaUDP = True
                        WaitRispostaComandoUDP = True
                        RXbufferUDP = ""
                        'timerT1
                        t1 = System.DateTime.Now
                        'invio comando senza 5
                        RXUdpClient.Send(mustboluni, mustboluni.Length)

                        j = 0
                        TimeWaitRisposta = False

                        ' Both flags must drop before the wait ends: WaitRispostaUDP clears on the
                        ' ACK, while WaitRispostaComandoUDP waits for the complete reply.
                        Do While WaitRispostaUDP Or WaitRispostaComandoUDP
                            'Controllo risposta in un ciclo che si ripete fino al ricevimento
                            'della risposta o al superamento di un Timeout
                            'aspetto carattere di avvenuta elezione06 altrimenti timeout

                            If RXUdpClient.Available > 0 Then
                                Dim RecBuffer() As Byte
                                RecBuffer = RXUdpClient.Receive(RemoteIpEndPoint)
                                ' Datagrams are appended, so a reply split over several datagrams
                                ' is joined before its last character is tested.
                                RXbufferUDP = RXbufferUDP & System.Text.Encoding.Default.GetChars(RecBuffer)

                                ' Only the last character received is checked, so the reply counts
                                ' as complete when the latest datagram ends with character 3.
                                ChkRispostaHex = RXbufferUDP.Substring(RXbufferUDP.Length - 1, 1)

                                If ChkRispostaHex = Chr(3) Then

                                    ' A leading ACK in the same text as the reply is removed
                                    ' first. Example: Chr(6) & "*00ABCde" & Chr(3) loses the ACK.
                                    ' Substring(1) then drops "*". Dropping the last three
                                    ' characters, "de" and Chr(3), leaves "00ABC" in
                                    ' RispostaComandoUDP.
                                    If RXbufferUDP.Substring(0, 1) = Chr(6) Then
                                        RispostaUDP = "ACK"
                                        WaitRispostaUDP = False
                                        RXbufferUDP = RXbufferUDP.Substring(1)
                                    End If

                                    RispostaComandoUDP = RXbufferUDP
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(1)
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(0, RispostaComandoUDP.Length - 3)

                                    RXbufferUDP = ""
                                    ' RispostaUDP is cleared on a complete reply, so the NAK/ERR
                                    ' test after the loop falls through to Exit Do.
                                    RispostaUDP = ""

                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False

                                ElseIf RXbufferUDP.Substring(0, 1) = Chr(6) Then
                                    ' An ACK arriving before the reply is stripped so the reply
                                    ' starts at the buffer's first character; the wait continues
                                    ' because WaitRispostaComandoUDP is still True.
                                    RispostaUDP = "ACK"
                                    WaitRispostaUDP = False

                                    If RXbufferUDP.Length = 1 Then
                                        RXbufferUDP = ""
                                    Else
                                        RXbufferUDP = RXbufferUDP.Substring(1)
                                    End If
                                ElseIf RXbufferUDP.Substring(0, 1) = Chr(21) Then
                                    ' A NAK discards any buffered text and ends the wait; the
                                    ' retry logic after the loop decides whether to resend.
                                    RispostaUDP = "NAK"
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    RXbufferUDP = ""
                                End If
                            End If
                            ' t1 is reset on each command send, so every retry gets a fresh 240000
                            ' ms.
                            If TimeWaitRispostaComando > 0 Then
                                d = System.DateTime.Now.Subtract(t1)
                                j = (d.Minutes * 60 * 1000) + (d.Seconds * 1000) + d.Milliseconds
                                If j >= TimeWaitRispostaComando Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    TimeWaitRisposta = True
                                End If
                            End If
                        Loop

                        ' After a NAK the command is resent after 50 ms; CicloLettura is shared
                        ' with the code cases below, so NAKs and busy codes together allow ten
                        ' retries.
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            RispostaUDP = ""
                            If contaproveRispostaComando > 0 Then
                                If CicloLettura = contaproveRispostaComando Then
                                    blnOK = False
                                    RispostaLeggiXML = ""
                                    Return blnOK
                                Else
                                    CicloLettura = CicloLettura + 1
                                End If
                            End If

                            Thread.Sleep(50)
                        Else
                            Exit Do
                        End If

                    Loop

                    ' A command timeout returns False even when an ACK for that command had
                    ' already been seen.
                    If TimeWaitRisposta Then
                        TimeWaitRisposta = False
                        RispostaUDP = ""
                        blnOK = False
                        RispostaLeggiXML = ""
                        Return blnOK
                    End If
                    ' Byte 6 goes back to the device once a complete reply has been parsed, before
                    ' its code is examined, so failing codes are acknowledged too.
                    RXUdpClient.Send(mustbol, 1)
                    ' The first two characters of the stripped reply choose the action. A reply
                    ' shorter than two characters makes Substring throw, and the Catch below turns
                    ' that into False.
                    RespNodo = RispostaComandoUDP.Substring(0, 2)
                    espressione = ""
                    RicercaNodo = ""
                    Select Case RespNodo
                        ' "00" on the real command ends with success and enables XML collection.
                        ' "00" on the "?/" query lets the loop resend NewComando without the
                        ' query.
                        Case "00"
                            If Not PrimoComandoOK Then
                                RispostaLeggiXML = RispostaComandoUDP
                                blnOK = True
                                DDocSpooling = True
                                Exit Do
                            Else
                                entra = False
                                PrimoComandoOK = False
                                cComando = NewComando
                                Continue Do
                            End If

                        ' "1A" resends the original command directly after 50 ms, without the
                        ' query.
                        Case "1A"
                            If contaproveRispostaComando > 0 Then
                                If CicloLettura = contaproveRispostaComando Then
                                    blnOK = False
                                    RispostaLeggiXML = "1A"
                                    Return blnOK
                                Else
                                    CicloLettura = CicloLettura + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            entra = False
                            PrimoComandoOK = False
                            cComando = NewComando
                            Continue Do
                        ' cPaperEnd, cSpoOpen and cDispNok share one pattern. Each charges the
                        ' retry budget, waits 50 ms and sets entra. The next passes then send "?/"
                        ' until it answers "00", and the original command follows.
                        Case cPaperEnd
                            If contaproveRispostaComando > 0 Then
                                If CicloLettura = contaproveRispostaComando Then
                                    blnOK = False
                                    RispostaLeggiXML = cPaperEnd
                                    Return blnOK
                                Else
                                    CicloLettura = CicloLettura + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            entra = True
                            PrimoComandoOK = False
                            Continue Do
                        Case cSpoOpen
                            If contaproveRispostaComando > 0 Then
                                If CicloLettura = contaproveRispostaComando Then
                                    blnOK = False
                                    RispostaLeggiXML = cSpoOpen
                                    Return blnOK
                                Else
                                    CicloLettura = CicloLettura + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            entra = True
                            PrimoComandoOK = False
                            Continue Do
                        Case cDispNok
                            If contaproveRispostaComando > 0 Then
                                If CicloLettura = contaproveRispostaComando Then
                                    blnOK = False
                                    RispostaLeggiXML = cDispNok
                                    Return blnOK
                                Else
                                    CicloLettura = CicloLettura + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            entra = True
                            PrimoComandoOK = False
                            Continue Do

                        ' Any other code ends the call with False and leaves that two-character
                        ' code in RispostaLeggiXML. DDocSpooling stays False, so no XML is read.
                        Case Else
                            blnOK = False
                            RispostaLeggiXML = RespNodo
                            Exit Do
                    End Select

                Catch ex As Exception
                    ' Socket and parsing errors end here; control falls to the final Exit Do, and
                    ' the XML loop is skipped because DDocSpooling is still False.
                    blnOK = False
                    RispostaLeggiXML = ""

                End Try
            Else
                Return blnOK
            End If

            Exit Do
        Loop

        ' t1 is not reset, so the XML wait counts from the last command send: time already spent
        ' waiting for the reply comes out of the same 240000 ms.
        j = 0
        TimeWaitRisposta = False
        RXbufferUDP = ""
        Do While DDocSpooling
            If RXUdpClient.Available > 0 Then
                Dim RecBuffer() As Byte
                RecBuffer = RXUdpClient.Receive(RemoteIpEndPoint)
                RXbufferUDP = RXbufferUDP & System.Text.Encoding.Default.GetChars(RecBuffer)
                ' BufferXML receives the whole accumulated text, including "<<ENDE>>" and anything
                ' after it in the same datagrams.
                i = RXbufferUDP.IndexOf("<<ENDE>>")
                If i > -1 Then
                    BufferXML = RXbufferUDP
                    BufferCompleto = True
                    DDocSpooling = False
                End If
            End If
            If TimeWaitRispostaComando > 0 Then
                d = System.DateTime.Now.Subtract(t1)
                j = (d.Minutes * 60 * 1000) + (d.Seconds * 1000) + d.Milliseconds
                ' On timeout BufferXML is emptied and BufferCompleto cleared, but blnOK stays
                ' True, so callers must check BufferCompleto to know whether the XML arrived.
                If j >= TimeWaitRispostaComando Then
                    DDocSpooling = False
                    BufferCompleto = False
                    BufferXML = ""
                End If
            End If
        Loop
        Return blnOK
    End Function

#Region "GESTIONE PROTOCOLLO TCP/IP"

    ''' <summary>
    ''' Sends cComando over netstream without a handshake and without CompletaSF20. The status reply
    ''' counts as complete once 8 characters have arrived, and its first two characters decide
    ''' success, retry or failure. On "00" the raw reply goes to RispostaLeggiXML and the XML is
    ''' then read into BufferXML. Assigning the function name sets the result without leaving, so
    ''' paths that never assign it return False.
    ''' </summary>
    Private Function InviaLeggiXMLTCP(ByVal cComando As String) As Boolean
        Dim fin As Boolean
        Dim lenRX As Long
        Dim writerTcp As BinaryWriter = Nothing
        Dim readerTcp As BinaryReader = Nothing
        Dim messaggio As Byte()
        Dim bufferRX(8192) As Byte
        Dim RispLetta As String = ""
        Dim termina As Boolean
        Dim errcoll As Boolean = False
        Dim timeout As Boolean
        Dim i As Long
        Dim si As String
        Dim bb As String
        Dim risposta As String = ""
        Dim coper As String
        Dim TimeWaitRispostaComando As Long
        Dim entra As Boolean = False
        Dim r As Boolean = False
        Dim contaproveRispostaBusy As Integer
        Dim cz As Integer = 0
        Dim x As Integer
        Const CarCom As String = "?"
        ' fin marks every outcome that must skip the XML read; only the "00" success path leaves
        ' it False.
        fin = False
        ' An inactive service is reopened once through ApriTCPIP; if ServizioTCPattivo is still
        ' False, the call fails without sending anything.
        If Not ServizioTCPattivo Then
            ApriTCPIP()
        End If

        If Not ServizioTCPattivo Then
            InviaLeggiXMLTCP = False
            RispostaLeggiXML = ""
            Exit Function
        End If

        errcoll = False
        Try
            ' Writer and reader wrap the shared netstream, so all traffic of this call goes over
            ' that one connection.
            writerTcp = New BinaryWriter(netstream)
            readerTcp = New BinaryReader(netstream)
        Catch ex As Exception
            errcoll = True

        End Try
        If errcoll Then
            InviaLeggiXMLTCP = False
            RispostaLeggiXML = ""
            Exit Function
        End If
        r = False
        ' cz counts "1A", cPaperEnd, cSpoOpen and cDispNok replies together; with a limit of 10,
        ' the eleventh such reply ends the call.
        contaproveRispostaBusy = 10
        cz = 0
        ' bb keeps the caller's command for resending after the "?/" query or a "1A" reply.
        bb = cComando
        Do
            ' After cPaperEnd, cSpoOpen or cDispNok, this pass sends "?/" and r marks it as the
            ' query, so a "00" answer resends bb instead of returning.
            If entra Then
                entra = False
                r = True
                cComando = CarCom & "/"
            Else
                r = False
            End If
            ' cComando must not be empty here, because this Substring runs outside the Try.
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                cComando = cComando & "/"
            End If

            cComando = PrimoCarattere & cComando

            ' i counts only the 10 ms sleeps, so 240000 means 24000 polls; time spent inside Read
            ' is not added.
            TimeWaitRispostaComando = 240000
            i = 0
            timeout = False
            termina = False
            si = ""
            risposta = ""
            Try
                ' A stream that cannot be written fails the call with RispostaLeggiXML empty.
                If netstream.CanWrite Then
                    messaggio = System.Text.Encoding.Default.GetBytes(cComando)
                    writerTcp.Write(messaggio, 0, messaggio.Length)
                Else
                    errcoll = True
                End If
                If errcoll Then
                    InviaLeggiXMLTCP = False
                    RispostaLeggiXML = ""
                    Exit Function
                End If
                If netstream.CanRead Then
                    Do While Not timeout And Not termina
                        If netstream.DataAvailable Then
                            lenRX = readerTcp.Read(bufferRX, 0, bufferRX.Length)
                            ' A Read of zero bytes means the peer closed the connection;
                            ' terminatcp2 returns False with RispostaLeggiXML empty.
                            If lenRX = 0 Then GoTo terminatcp2
                            risposta = risposta & System.Text.Encoding.Default.GetString(bufferRX, 0, CInt(lenRX))
                            si = risposta
                            ' lenRX is reused as the character count of everything received so
                            ' far, not of the last chunk.
                            lenRX = si.Length
                            ' Fewer than 8 characters so far waits for the rest of the reply.
                            If lenRX >= 8 Then termina = True
                        End If
                        Thread.Sleep(10)
                        i = i + 10
                        If i >= TimeWaitRispostaComando Then
                            timeout = True
                        End If
                    Loop

                    If timeout Then
                        timeout = False
                        RispostaLeggiXML = ""
                        InviaLeggiXMLTCP = False
                        Exit Function
                    End If
                    ' The code is taken from all text read so far, which can exceed 8 characters
                    ' if the device sent more in one chunk.
                    coper = si.Substring(0, 2)
                    Select Case coper
                        ' For the real command, Exit Do leaves fin False, so the XML read below
                        ' runs with the result already True.
                        Case "00"
                            If Not r Then
                                RispostaLeggiXML = si
                                InviaLeggiXMLTCP = True
                                Exit Do
                            Else
                                r = False
                                entra = False
                                cComando = bb
                                Continue Do
                            End If

                        ' "1A" resends bb after 50 ms without the query.
                        Case "1A"
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP = False
                                    RispostaLeggiXML = "1A"
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = False
                            cComando = bb
                            Continue Do

                        ' These three codes set entra, so the next pass polls with "?/" and bb is
                        ' resent only after a "00" answer.
                        Case cPaperEnd
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP = False
                                    RispostaLeggiXML = cPaperEnd
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = True
                            Continue Do

                        Case cSpoOpen
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP = False
                                    RispostaLeggiXML = cSpoOpen
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = True
                            Continue Do
                        Case cDispNok
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP = False
                                    RispostaLeggiXML = cDispNok
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = True
                            Continue Do
                        ' Any other code: result False, the code stored in RispostaLeggiXML, and
                        ' fin set to skip the XML read.
                        Case Else
                            InviaLeggiXMLTCP = False
                            RispostaLeggiXML = coper
                            fin = True
                            Exit Do
                    End Select
                End If
            Catch ex As Exception
                errcoll = True
            End Try
            If errcoll Then
                InviaLeggiXMLTCP = False
                RispostaLeggiXML = ""
                Exit Function
            End If
            ' Reached only when netstream could not be read. The Select Case is skipped, fin ends
            ' the call and the result stays False.
            fin = True
            Exit Do
        Loop


        If fin Then
            Exit Function
        End If
        ' The XML wait gets its own 240000 ms from here. Text read together with the status reply
        ' is not carried into RispLetta.
        i = 0
        timeout = False
        x = 0

        RispLetta = ""
        termina = False
        If netstream.CanRead Then
            Do While Not timeout And Not termina
                If netstream.DataAvailable Then
                    lenRX = readerTcp.Read(bufferRX, 0, bufferRX.Length)
                    ' A zero-byte Read here replaces the earlier True with False and clears
                    ' RispostaLeggiXML.
                    If lenRX = 0 Then GoTo terminatcp2
                    RispLetta = RispLetta & System.Text.Encoding.Default.GetString(bufferRX, 0, CInt(lenRX))
                    ' BufferXML receives everything read, including "<<ENDE>>" and any text after
                    ' it in the same chunk.
                    x = RispLetta.IndexOf("<<ENDE>>")
                    If x > -1 Then
                        BufferXML = RispLetta
                        BufferCompleto = True
                        termina = True
                    End If
                End If
                Thread.Sleep(10)
                i = i + 10

                If i >= TimeWaitRispostaComando Then
                    timeout = True
                End If
            Loop
        End If


        ' A timeout clears BufferXML and BufferCompleto but keeps the True result.
        If timeout Then
            BufferCompleto = False
            BufferXML = ""
        End If
        Exit Function

' Shared exit for a closed connection in either reading phase.
terminatcp2:

        RispostaLeggiXML = ""
        InviaLeggiXMLTCP = False
    End Function

    ''' <summary>
    ''' Same exchange as InviaLeggiXMLTCP, with two differences. The command passes through
    ''' CompletaSF20, and the reply is framed. Reading goes on until character 3 appears; the text
    ''' after the first character 2, minus its last three characters, is then the reply whose first
    ''' two characters are the code.
    ''' </summary>
    Private Function InviaLeggiXMLTCP_DCR(ByVal cComando As String) As Boolean
        Dim fin As Boolean
        Dim lenRX As Long
        Dim writerTcp As BinaryWriter = Nothing
        Dim readerTcp As BinaryReader = Nothing
        Dim messaggio As Byte()
        Dim bufferRX(8192) As Byte
        Dim RispLetta As String = ""
        Dim termina As Boolean
        Dim errcoll As Boolean = False
        Dim timeout As Boolean
        Dim i As Long
        Dim si As String
        Dim bb As String
        Dim risposta As String = ""
        Dim coper As String
        Dim TimeWaitRispostaComando As Long
        Dim entra As Boolean = False
        Dim r As Boolean = False
        Dim contaproveRispostaBusy As Integer
        Dim conta3volte As Integer
        Dim cz As Integer
        Dim x As Integer
        Const CarCom As String = "?"
        fin = False
        If Not ServizioTCPattivo Then
            ApriTCPIP()
        End If

        If Not ServizioTCPattivo Then
            InviaLeggiXMLTCP_DCR = False
            RispostaLeggiXML = ""
            Exit Function
        End If

        errcoll = False
        Try
            writerTcp = New BinaryWriter(netstream)
            readerTcp = New BinaryReader(netstream)
        Catch ex As Exception
            errcoll = True

        End Try
        If errcoll Then
            InviaLeggiXMLTCP_DCR = False
            RispostaLeggiXML = ""
            Exit Function
        End If
        ' cz is one budget shared by "1A", cPaperEnd, cSpoOpen and cDispNok; the eleventh such
        ' reply ends the call.
        contaproveRispostaBusy = 10
        cz = 0
        conta3volte = 3
        x = 0
        bb = cComando
        Do
            If entra Then
                entra = False
                r = True
                cComando = CarCom & "/"
            Else
                r = False
            End If
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                cComando = cComando & "/"
            End If

            cComando = PrimoCarattere & cComando

            ' CompletaSF20 runs on every pass, including the "?/" query.
            CompletaSF20(cComando)
            cComando = ComandoSF20

            TimeWaitRispostaComando = 240000
            i = 0
            timeout = False
            termina = False
            si = ""
            risposta = ""
            Try
                If netstream.CanWrite Then
                    messaggio = System.Text.Encoding.Default.GetBytes(cComando)
                    writerTcp.Write(messaggio, 0, messaggio.Length)
                Else
                    errcoll = True
                End If
                If errcoll Then
                    InviaLeggiXMLTCP_DCR = False
                    RispostaLeggiXML = ""
                    Exit Function
                End If
                If netstream.CanRead Then
                    Do While Not timeout And Not termina
                        If netstream.DataAvailable Then
                            lenRX = readerTcp.Read(bufferRX, 0, bufferRX.Length)
                            If lenRX = 0 Then GoTo terminatcp2
                            ' si keeps the raw text; risposta is rebuilt from it after each read,
                            ' so the unwrapping always sees the whole reply.
                            si = si & System.Text.Encoding.Default.GetString(bufferRX, 0, CInt(lenRX))
                            risposta = si
                            ' Completion is tested with Contains, so character 3 anywhere in the
                            ' text ends the read. Example: Chr(2) & "00ABCde" & Chr(3) finds
                            ' character 2 at 0. Substring(1) leaves "00ABCde" & Chr(3); dropping
                            ' three characters leaves "00ABC", code "00".
                            If risposta.Contains(Chr(3)) Then
                                x = risposta.IndexOf(Chr(2))
                                ' Without a character 2 the whole text is kept. If fewer than
                                ' three characters remain, Substring throws and the Catch fails
                                ' the call.
                                If x > -1 Then
                                    risposta = risposta.Substring(x + 1)
                                End If
                                risposta = risposta.Substring(0, risposta.Length - 3)
                                termina = True
                            End If
                        End If
                        Thread.Sleep(10)
                        i = i + 10
                        If i >= TimeWaitRispostaComando Then
                            timeout = True
                        End If
                    Loop

                    If timeout Then
                        timeout = False
                        RispostaLeggiXML = ""
                        InviaLeggiXMLTCP_DCR = False
                        Exit Function
                    End If
                    coper = risposta.Substring(0, 2)
                    Select Case coper
                        Case "00"
                            If Not r Then
                                ' Unlike the plain TCP path, RispostaLeggiXML gets the unwrapped
                                ' reply, not the raw text.
                                RispostaLeggiXML = risposta
                                InviaLeggiXMLTCP_DCR = True
                                Exit Do
                            Else
                                r = False
                                entra = False
                                cComando = bb
                                Continue Do
                            End If

                        ' "1A" resends bb after 50 ms without the query.
                        Case "1A"
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP_DCR = False
                                    RispostaLeggiXML = "1A"
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = False
                            cComando = bb
                            Continue Do

                        ' These three codes set entra, so the next pass sends "?/" and bb follows
                        ' only after a "00" answer.
                        Case cPaperEnd
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP_DCR = False
                                    RispostaLeggiXML = cPaperEnd
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = True
                            Continue Do

                        Case cSpoOpen
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP_DCR = False
                                    RispostaLeggiXML = cSpoOpen
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = True
                            Continue Do
                        Case cDispNok
                            If contaproveRispostaBusy > 0 Then
                                If cz = contaproveRispostaBusy Then
                                    InviaLeggiXMLTCP_DCR = False
                                    RispostaLeggiXML = cDispNok
                                    fin = True
                                    Exit Do
                                Else
                                    cz = cz + 1
                                End If
                            End If
                            Thread.Sleep(50)
                            r = False
                            entra = True
                            Continue Do
                        ' Any other code: result False, the code in RispostaLeggiXML, and fin set
                        ' to skip the XML read.
                        Case Else
                            InviaLeggiXMLTCP_DCR = False
                            RispostaLeggiXML = coper
                            fin = True
                            Exit Do
                    End Select
                End If
            Catch ex As Exception
                errcoll = True
            End Try
            If errcoll Then
                InviaLeggiXMLTCP_DCR = False
                RispostaLeggiXML = ""
                Exit Function
            End If
            ' Reached only when netstream could not be read; the call ends with result False.
            fin = True
            Exit Do
        Loop


        If fin Then
            Exit Function
        End If
        ' The XML read restarts the 240000 ms count; text received with the status reply is not
        ' part of RispLetta.
        i = 0
        timeout = False

        RispLetta = ""
        termina = False
        If netstream.CanRead Then
            Do While Not timeout And Not termina
                If netstream.DataAvailable Then
                    lenRX = readerTcp.Read(bufferRX, 0, bufferRX.Length)
                    ' A zero-byte Read here replaces the earlier True with False.
                    If lenRX = 0 Then GoTo terminatcp2
                    RispLetta = RispLetta & System.Text.Encoding.Default.GetString(bufferRX, 0, CInt(lenRX))
                    x = RispLetta.IndexOf("<<ENDE>>")
                    If x > -1 Then
                        ' BufferXML holds all text read, including "<<ENDE>>" and anything after
                        ' it in the same chunk.
                        BufferXML = RispLetta
                        BufferCompleto = True
                        termina = True
                    End If
                End If
                Thread.Sleep(10)
                i = i + 10

                If i >= TimeWaitRispostaComando Then
                    timeout = True
                End If
            Loop
        End If


        ' A timeout clears the XML fields but leaves the True result, so callers must check
        ' BufferCompleto.
        If timeout Then
            BufferCompleto = False
            BufferXML = ""
        End If
        Exit Function

' Shared exit for a closed connection in either reading phase.
terminatcp2:

        RispostaLeggiXML = ""
        InviaLeggiXMLTCP_DCR = False
    End Function

#End Region

End Class
