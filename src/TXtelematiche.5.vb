' Sends commands to a telematic fiscal register over UDP or TCP, waits for a two-character status
' code, retries on busy or error codes, and then reads an XML reply up to the "<<ENDE>>" marker
' into the shared BufferXML and BufferCompleto fields. Both send functions report their outcome in
' two places: the Boolean return value and the form-level RispostaSingleCMD, which holds the
' reply, the failing code, or an empty string on timeout or transport error. When the register
' answers with cPaperEnd, cSpoOpen or cDispNok, the functions send the "?/" query until it answers
' "00", and then resend the saved original command. The UDP path expects RXUdpClient to exist
' already, while the TCP path opens its own connection through ApriTCPIP when TCPIPattivo is
' False. A separate button handler exports the rows of DataGridView1 to a semicolon-separated CSV
' file chosen by the user.
Imports System.Net.Sockets
Imports System.Net
Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Designer controls: the save dialog chooses the CSV target, DataGridView1 supplies the
    ''' exported rows, Panel23 with Label222 shows progress text during the export, and ListBox1 is
    ''' checked for emptiness before an export starts.
    ''' </summary>
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents DATA As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents STATO As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel23 As System.Windows.Forms.Panel
    Friend WithEvents Label222 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox

    ''' <summary>
    ''' UDP socket for the whole exchange; InviaLeggiXMLUDP connects it to IPprint and PortaUDP and
    ''' calls Send and Receive on it, but never creates it, so it must be constructed before the
    ''' first call.
    ''' </summary>
    Dim RXUdpClient As UdpClient
    ''' <summary>
    ''' Receives the sender address of each datagram through the ByRef argument of Receive.
    ''' </summary>
    Dim RemoteIpEndPoint As IPEndPoint
    ''' <summary>
    ''' Accumulates reply text across datagrams; it is cleared before every wait phase so bytes from
    ''' an earlier reply never mix into a new one.
    ''' </summary>
    Dim RXbufferUDP As String
    ''' <summary>
    ''' Loop flags for the UDP waits: WaitRispostaUDP clears when the handshake byte or an ACK/NAK
    ''' is seen, WaitRispostaComandoUDP clears when a complete framed reply or a NAK arrives.
    ''' </summary>
    Dim WaitRispostaUDP As Boolean
    Dim WaitRispostaComandoUDP As Boolean
    ''' <summary>
    ''' RispostaUDP holds "ACK", "NAK", "ERR" or "" for the latest handshake; RispostaComandoUDP
    ''' holds the body of the latest framed reply with its framing characters removed.
    ''' </summary>
    Dim RispostaUDP As String
    Dim RispostaComandoUDP As String
    ''' <summary>
    ''' Results of the XML read: BufferXML receives the whole accumulated text including the
    ''' "&lt;&lt;ENDE&gt;&gt;" marker and BufferCompleto is set True when the marker arrives; on an
    ''' XML timeout both are reset, while early failures leave them as they were.
    ''' </summary>
    Dim BufferXML As String
    Dim BufferCompleto As Boolean
    ''' <summary>
    ''' Runs four phases on the shared UDP socket: a one-byte handshake, the command send with its
    ''' framed status reply, an acknowledging byte, and finally the XML read. The function returns
    ''' True only through the "00" path, and the return value reflects the status reply alone: an
    ''' XML timeout still returns True but leaves BufferCompleto False.
    ''' </summary>
    Private Function InviaLeggiXMLUDP(ByVal cComando As String) As Boolean
        '**************************************************************************************
        '* Evento: Invio controllo stato al Registratore Telematico via UDP 
        '*         Lettura dello stato attuale del Registratore Telematico.
        '*
        '* Gestisce la ripetizione automatica invio per N volte in caso di risposta ERR o NAK
        '* Gestisce il reinvio del comando singolo per N volte in caso di risposta 1A
        '**************************************************************************************
        Dim OraX As DateTime
        Dim RXlength As Integer = 0
        ' LetturaForzata asks the next pass to send "?/" instead of the command; LetturaAutomatica
        ' marks that the current pass is that query, so a "00" reply resends ComandoSalvato
        ' instead of finishing.
        Dim LetturaForzata As Boolean = False
        Dim LetturaAutomatica As Boolean = False
        Dim TimeoutInvioSING As Boolean = False
        ' Retry counters are set once per call and are never reset by Continue Do, so every resend
        ' in one call draws on the same budget: ripetizioniinvio00 for the handshake,
        ' QuantiRipetSING for NAKs and for the retryable codes.
        Dim ripetizioniinvio00 As Integer = 0
        Dim ricercacarattere As Integer = 0
        Dim QuantiRipetSING As Integer = 0
        ' Single byte 5 sent before each command, to which the register must answer with exactly
        ' one byte; the single byte 6 is sent back after a framed reply has been accepted.
        Dim OutBufferCheckNext(0) As Byte
        Dim InBufferCheckNext(0) As Byte
        Dim Ripetizioniinviocmd00 As Integer = 0
        Dim DisMilliSecondsCMD As Long = 0
        Dim Ripetizioniinviocmdsingolo As Integer = 0
        Dim RXArray() As Byte
        Dim attesarispostaprecedente As Long
        Dim rit As Long
        Dim attesarispostacmdsucc As Long
        Dim LetturaXML As Boolean
        Dim ComandoSalvato As String
        '
        ComandoSalvato = cComando
        LetturaXML = False
        OutBufferCheckNext(0) = 5
        InBufferCheckNext(0) = 6
        ' The same 30000 ms limit serves as the handshake timeout (rit) and as the command and XML
        ' timeout (attesarispostacmdsucc).
        attesarispostaprecedente = 30000
        rit = attesarispostaprecedente
        attesarispostacmdsucc = attesarispostaprecedente
        ' With a limit of 10 and counters starting at 0, the give-up test fires when a counter
        ' reaches 10, so up to 10 resends follow the first attempt, 11 attempts in all.
        Ripetizioniinviocmdsingolo = 10
        Ripetizioniinviocmd00 = 10
        QuantiRipetSING = 0
        ripetizioniinvio00 = 0
        InviaLeggiXMLUDP = False
        ' The outer loop is re-entered only through Continue Do to send again; every other path
        ' leaves it through Exit Do or Exit Function.
        Do      ' loop che simula un goto
            If LetturaForzata Then
                LetturaForzata = False
                LetturaAutomatica = True
                cComando = "?/"
            Else
                LetturaAutomatica = False
            End If
            WaitRispostaUDP = False
            WaitRispostaComandoUDP = False
            ' An empty command returns False at once, without touching the socket or
            ' RispostaSingleCMD.
            If cComando.Length > 0 Then
                ' Appends the "/" terminator when missing, so "?" becomes "?/" before it is
                ' completed.
                If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                    cComando = cComando & "/"
                End If
                ' CompletaSF20 leaves its result in ComandoSF20, which replaces the command; the
                ' text is encoded with the system default encoding, the same one used below to
                ' decode replies.
                CompletaSF20(cComando)
                cComando = ComandoSF20
                Dim PrintBuffer() As Byte = System.Text.Encoding.Default.GetBytes(cComando)
                '
                Try
                    ' Connect fixes the default remote end, so the later Send calls need no
                    ' endpoint; an exception in any phase inside this Try lands in the Catch,
                    ' which returns False with an empty RispostaSingleCMD.
                    RXUdpClient.Connect(IPprint, PortaUDP)
                    '
                    Do
                        DisMilliSecondsCMD = 0
                        TimeoutInvioSING = False
                        WaitRispostaUDP = True
                        RXbufferUDP = ""
                        OraX = DateTime.Now
                        RXUdpClient.Send(OutBufferCheckNext, 1)
                        ' Polls Available in a tight loop with no sleep until a reply arrives or
                        ' the timeout below fires.
                        Do While WaitRispostaUDP
                            If RXUdpClient.Available > 0 Then
                                RXArray = RXUdpClient.Receive(RemoteIpEndPoint)
                                RXbufferUDP = System.Text.Encoding.Default.GetChars(RXArray)

                                ' Only a reply of exactly one character counts: byte 0x15 is NAK,
                                ' byte 6 is ACK, and any other single byte or any longer datagram
                                ' is ERR.
                                If RXbufferUDP.Length = 1 Then
                                    If RXbufferUDP = ChrW(&H15) Then
                                        RispostaUDP = "NAK"
                                        WaitRispostaUDP = False
                                    ElseIf RXbufferUDP = ChrW(&H6) Then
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
                            If rit > 0 Then    ' verifica timeout prefissato
                                Dim OraT As DateTime = DateTime.Now
                                Dim DiffT As TimeSpan = OraT.Subtract(OraX)
                                ' Elapsed milliseconds are built from the minutes, seconds and
                                ' milliseconds of the TimeSpan; for example 1 min 2.5 s gives
                                ' 60000 + 2000 + 500 = 62500, above the 30000 limit.
                                DisMilliSecondsCMD = (DiffT.Minutes * 60 * 1000) + (DiffT.Seconds * 1000) + (DiffT.Milliseconds)
                                If DisMilliSecondsCMD >= rit Then ' il ritardo è stato raggiunto
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    ' Clearing RispostaUDP makes the NAK/ERR test below false, so
                                    ' the loop exits and the timeout check after it returns False.
                                    RispostaUDP = ""
                                    TimeoutInvioSING = True
                                End If
                            End If
                        Loop ' attesa risposta ack/nak
                        ' verifica NAK/ERR
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then ' significa che si deve procedere al reinvio del comando (fino ad un max di tentativi se in errore)
                            ' On the 11th NAK or ERR the handshake gives up with False and an
                            ' empty RispostaSingleCMD.
                            If ripetizioniinvio00 = Ripetizioniinviocmd00 Then
                                InviaLeggiXMLUDP = False
                                RispostaSingleCMD = ""
                                Exit Function
                            Else
                                ripetizioniinvio00 = ripetizioniinvio00 + 1
                                Threading.Thread.Sleep(50)
                                ' attende un po prima dell'invio successivo 
                            End If
                        Else ' l'errore non è legato ad invio 00
                            Exit Do
                        End If
                    Loop '(ciclo che itera se si devono ripetere gli invii elementari)
                    ' verifica timeout per invio cmd singolo
                    If TimeoutInvioSING = True Then
                        ' A handshake timeout fails the call with no resend.
                        TimeoutInvioSING = False
                        InviaLeggiXMLUDP = False
                        RispostaSingleCMD = ""
                        Exit Function
                    End If
                    '
                    Do    '(si ripete ad ogni comando singolo in caso di risposta 1A e fino ad un max di tentativi)
                        ' Command phase: sends the full encoded command and waits for both the ACK
                        ' and the framed reply, resending after a NAK.
                        WaitRispostaUDP = True
                        WaitRispostaComandoUDP = True
                        RXbufferUDP = ""
                        OraX = DateTime.Now
                        RXUdpClient.Send(PrintBuffer, PrintBuffer.Length)
                        DisMilliSecondsCMD = 0
                        TimeoutInvioSING = False
                        ' The wait ends only when both flags are cleared, by a framed reply, a NAK
                        ' or the timeout; an ACK on its own clears only WaitRispostaUDP, and the
                        ' wait goes on for the frame.
                        Do While WaitRispostaUDP Or WaitRispostaComandoUDP
                            If RXUdpClient.Available > 0 Then
                                RXArray = RXUdpClient.Receive(RemoteIpEndPoint)
                                ' Datagrams are appended because one reply can arrive in several
                                ' pieces.
                                RXbufferUDP = RXbufferUDP & System.Text.Encoding.Default.GetChars(RXArray)
                                '
                                If RXbufferUDP.Substring(RXbufferUDP.Length - 1, 1) = ChrW(&H3) Then
                                    ' When the ACK came in the same buffer as the frame, it is
                                    ' stripped first so the trimming below sees the frame alone.
                                    If RXbufferUDP.Substring(0, 1) = ChrW(&H6) Then ' comando con fidelity fattorizzato, mancante dell'ACK iniziale da verificare
                                        RispostaUDP = "ACK"  ' commando ricevuto, da considerare completo poichè la stampante lo sputa fuori solo quando è arrivato al termine del comando
                                        WaitRispostaUDP = False
                                        RXbufferUDP = RXbufferUDP.Substring(1)
                                    End If
                                    ' Drops the first character and the last three; for example a
                                    ' 12-character frame keeps its characters at indexes 1 to 8,
                                    ' so RispostaComandoUDP starts with the two-character status
                                    ' code examined below.
                                    RispostaComandoUDP = RXbufferUDP
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(1)
                                    RispostaComandoUDP = RispostaComandoUDP.Substring(0, RispostaComandoUDP.Length - 3)
                                    RXbufferUDP = ""
                                    RispostaUDP = ""
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                Else ' intercettazione ACK o NAK singoli
                                    ' In an incomplete buffer, a leading byte 6 is the ACK: it is
                                    ' removed and the wait continues for the rest of the frame.
                                    If RXbufferUDP.Substring(0, 1) = ChrW(&H6) Then ' è arrivato un ACK
                                        RispostaUDP = "ACK"
                                        WaitRispostaUDP = False
                                        If RXbufferUDP.Length = 1 Then
                                            RXbufferUDP = ""
                                        Else
                                            RXbufferUDP = RXbufferUDP.Substring(1)
                                        End If
                                    ElseIf RXbufferUDP.Substring(0, 1) = ChrW(&H15) Then ' è arrivato un NAK
                                        ' A NAK ends both waits and discards the buffer, so the
                                        ' command is sent again below.
                                        RispostaUDP = "NAK"
                                        WaitRispostaUDP = False
                                        WaitRispostaComandoUDP = False
                                        RXbufferUDP = ""
                                    End If
                                End If
                            End If
                            ' OraX was reset just before the command was sent, so the 30000 ms
                            ' limit applies to the command reply alone.
                            If attesarispostacmdsucc > 0 Then    ' verifica timeout prefissato
                                Dim OraT As DateTime = DateTime.Now
                                Dim DiffT As TimeSpan = OraT.Subtract(OraX)
                                DisMilliSecondsCMD = (DiffT.Minutes * 60 * 1000) + (DiffT.Seconds * 1000) + (DiffT.Milliseconds)
                                If DisMilliSecondsCMD >= attesarispostacmdsucc Then ' il ritardo è stato raggiunto
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    TimeoutInvioSING = True
                                End If
                            End If
                        Loop ' attesa risposta ack/nak
                        ' verifica NAK/ERR
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then ' significa che si deve procedere al reinvio del comando (fino ad un max di tentativi se in errore)
                            ' Cleared so that a leftover "NAK" cannot trigger another resend on a
                            ' later pass.
                            RispostaUDP = ""
                            ' NAK resends use QuantiRipetSING, the same budget that the retryable
                            ' status codes use below.
                            If Ripetizioniinviocmdsingolo > 0 Then
                                If QuantiRipetSING = Ripetizioniinviocmdsingolo Then ' abbiamo già ripetuto l'invio N volte
                                    InviaLeggiXMLUDP = False
                                    RispostaSingleCMD = ""
                                    Exit Function
                                Else
                                    QuantiRipetSING = QuantiRipetSING + 1
                                End If
                            End If
                            ' Waits 50 ms before sending the command again.
                            Threading.Thread.Sleep(50)
                            ' attende un po prima dell'invio successivo
                        Else
                            Exit Do
                        End If
                    Loop ' ciclo che rimanda il singolo comando se la stampante invia 1A
                    '
                    ' verifica timeout per invio cmd singolo
                    If TimeoutInvioSING = True Then
                        ' A command timeout fails the call with an empty RispostaSingleCMD.
                        TimeoutInvioSING = False
                        RispostaUDP = ""
                        InviaLeggiXMLUDP = False
                        RispostaSingleCMD = ""
                        Exit Function
                    End If
                    '
                    RXUdpClient.Send(InBufferCheckNext, 1)
                    Dim RispostaComandoUDPCopy As String = RispostaComandoUDP

                    ' The first two characters of the trimmed reply choose the action; a reply
                    ' shorter than two characters raises an exception, which the Catch turns into
                    ' False.
                    Dim ComandoCode As String = RispostaComandoUDPCopy.Substring(0, 2)
                    Dim PencodeXML As String = ""
                    Dim XMLXML As String = ""
                    Select Case ComandoCode
                        ' A "00" answering the caller's command is the success path: the reply
                        ' goes to RispostaSingleCMD, True is returned and the XML read is enabled.
                        ' A "00" answering the automatic "?/" query means the register is ready
                        ' again, so the saved command is resent.
                        Case "00"
                            If Not LetturaAutomatica Then
                                RispostaSingleCMD = RispostaComandoUDPCopy
                                InviaLeggiXMLUDP = True
                                LetturaXML = True
                                Exit Do
                            Else
                                LetturaForzata = False
                                LetturaAutomatica = False
                                cComando = ComandoSalvato
                                Continue Do
                            End If
                        ' "1A" resends the saved command after 50 ms and counts against
                        ' QuantiRipetSING; when the budget is exhausted, RispostaSingleCMD is
                        ' "1A".
                        Case "1A" ' errore riprova dopo inter
                            '
                            If Ripetizioniinviocmdsingolo > 0 Then
                                If QuantiRipetSING = Ripetizioniinviocmdsingolo Then ' abbiamo già ripetuto l'invio N volte
                                    InviaLeggiXMLUDP = False
                                    RispostaSingleCMD = "1A"
                                    Exit Function
                                Else
                                    QuantiRipetSING = QuantiRipetSING + 1
                                End If
                            End If
                            Threading.Thread.Sleep(50)
                            '
                            LetturaForzata = False
                            LetturaAutomatica = False
                            cComando = ComandoSalvato
                            Continue Do
                        ' For cPaperEnd the command is not resent: LetturaForzata makes the next
                        ' pass send "?/", and that query is repeated until it answers "00", after
                        ' which the original command goes out again. Each repeat that returns one
                        ' of these codes costs one retry, and exhaustion returns the code in
                        ' RispostaSingleCMD.
                        Case cPaperEnd
                            If Ripetizioniinviocmdsingolo > 0 Then
                                If QuantiRipetSING = Ripetizioniinviocmdsingolo Then ' abbiamo già ripetuto l'invio N volte
                                    InviaLeggiXMLUDP = False
                                    RispostaSingleCMD = cPaperEnd
                                    Exit Function
                                Else
                                    QuantiRipetSING = QuantiRipetSING + 1
                                End If
                            End If
                            Threading.Thread.Sleep(50)
                            LetturaForzata = True
                            LetturaAutomatica = False
                            Continue Do
                        ' cSpoOpen follows the same poll-with-"?/" path as cPaperEnd and shares
                        ' its retry budget.
                        Case cSpoOpen
                            If Ripetizioniinviocmdsingolo > 0 Then
                                If QuantiRipetSING = Ripetizioniinviocmdsingolo Then ' abbiamo già ripetuto l'invio N volte
                                    InviaLeggiXMLUDP = False
                                    RispostaSingleCMD = cSpoOpen
                                    Exit Function
                                Else
                                    QuantiRipetSING = QuantiRipetSING + 1
                                End If
                            End If
                            Threading.Thread.Sleep(50)
                            LetturaForzata = True
                            LetturaAutomatica = False
                            Continue Do
                        ' cDispNok follows the same poll-with-"?/" path and shares the same retry
                        ' budget.
                        Case cDispNok
                            If Ripetizioniinviocmdsingolo > 0 Then
                                If QuantiRipetSING = Ripetizioniinviocmdsingolo Then ' abbiamo già ripetuto l'invio N volte
                                    InviaLeggiXMLUDP = False
                                    RispostaSingleCMD = cDispNok
                                    Exit Function
                                Else
                                    QuantiRipetSING = QuantiRipetSING + 1
                                End If
                            End If
                            Threading.Thread.Sleep(50)
                            LetturaForzata = True
                            LetturaAutomatica = False
                            Continue Do
                        ' Any other code is a failure returned in RispostaSingleCMD; control
                        ' reaches Exit Do with LetturaXML still False, so the XML read is skipped.
                        Case Else
                            InviaLeggiXMLUDP = False
                            RispostaSingleCMD = ComandoCode
                    End Select
                Catch ex As Exception
                    ' A socket or parsing exception in any phase ends here.
                    InviaLeggiXMLUDP = False ' problemi con la stampante o non pronta
                    RispostaSingleCMD = ""
                End Try
                ' One pass only, unless a Case above chose Continue Do.
                Exit Do
            Else
                ' Reached for an empty command; the function returns its default False.
                Exit Function
            End If
        Loop
        '
        ' lettura attende fino alla ricezione del terminatore dell'XML o allo scadere del timeout
        '
        DisMilliSecondsCMD = 0
        TimeoutInvioSING = False
        RXbufferUDP = ""

        Do While LetturaXML
            If RXUdpClient.Available > 0 Then
                RXArray = RXUdpClient.Receive(RemoteIpEndPoint)
                ' IndexOf searches the whole accumulated buffer each time, so a marker split
                ' across two datagrams is still found.
                RXbufferUDP = RXbufferUDP & System.Text.Encoding.Default.GetChars(RXArray)
                ricercacarattere = RXbufferUDP.IndexOf("<<ENDE>>")
                If ricercacarattere > -1 Then
                    ' BufferXML keeps all the received text, including the marker and anything
                    ' that followed it in the same datagram.
                    BufferXML = RXbufferUDP
                    BufferCompleto = True
                    LetturaXML = False
                End If
            End If
            If attesarispostacmdsucc > 0 Then    ' verifica timeout prefissato
                Dim OraT As DateTime = DateTime.Now
                Dim DiffT As TimeSpan = OraT.Subtract(OraX)
                DisMilliSecondsCMD = (DiffT.Minutes * 60 * 1000) + (DiffT.Seconds * 1000) + (DiffT.Milliseconds)
                ' On timeout the buffers are cleared, but the return value stays True from the
                ' status phase.
                If DisMilliSecondsCMD >= attesarispostacmdsucc Then ' il ritardo è stato raggiunto
                    LetturaXML = False
                    BufferCompleto = False
                    BufferXML = ""
                End If
            End If
        Loop
    End Function
    ''' <summary>
    ''' TCP counterpart of InviaLeggiXMLUDP, using the netstream and client1 connection opened by
    ''' ApriTCPIP. It has no handshake byte and no framing: the first accumulated reply of eight or
    ''' more characters is the status. A zero-byte read, a timeout or an exception closes the
    ''' connection and sets TCPIPattivo False, so the next call reconnects.
    ''' </summary>
    Private Function InviaLeggiXMLTCP(ByVal cComando As String) As Boolean
        '**********************************************************************************
        '* Evento: Invio controllo stato al Registratore Telematico via TCP.
        '*         Lettura dello stato attuale. 
        '*         Gestisce la ripetizione automatica invio per N volte in caso di risposta ERR o NAK
        '*         Gestisce il reinvio del comando singolo per N volte in caso di risposta 1A
        '**********************************************************************************
        Dim PrintStreamWriter As IO.BinaryWriter = Nothing
        Dim PrintStreamReader As IO.BinaryReader = Nothing
        Dim ComandoCode As String = ""
        Dim ConnErr As Boolean = False
        Dim LetturaAutomatica As Boolean = False
        Dim LetturaForzata As Boolean = False
        ' The array has an upper bound of 8192, so each Read can fill up to 8193 bytes.
        Dim bytes(8192) As Byte
        Dim bytesread As Long = 0
        Dim RXXbufferTCP As String = ""
        Dim PrimiOtto As String = ""
        Dim RXbufferTCP As String = ""
        Dim LetturaCompletata As Boolean = False
        Dim TimeoutRX As Boolean = False
        Dim DisMilliSeconds As Long = 0
        Dim TimeoutRXTCP As Long = 0
        Dim StringaCaratt As String = ""
        ' A single budget of 10 resends covers "1A", cPaperEnd, cSpoOpen and cDispNok for the
        ' whole call.
        Dim QuanteRipetizioniInvio As Integer = 10
        Dim Ripetizioniinvio As Integer = 0
        Dim ComandoSalvato As String
        Dim ricercacarattere As Integer
        '
        ComandoSalvato = cComando
        '
        ' codice obbligatorio per utilizzo con registratori fiscali/telematici
        If TCPIPattivo = False Then
            ' Opens the connection on demand; TCPIPattivo is tested again afterwards, and if it is
            ' still False the code jumps to finelet and returns False with an empty
            ' RispostaSingleCMD.
            ApriTCPIP()
        End If
        If TCPIPattivo = True Then
            ConnErr = False
            Try
                ' The readers wrap the shared netstream and are never disposed in this function;
                ' disposing a BinaryWriter or BinaryReader also closes the stream it wraps.
                PrintStreamWriter = New IO.BinaryWriter(netstream)
                PrintStreamReader = New IO.BinaryReader(netstream)
            Catch ex As Exception
                ' A failure here skips the exchange and falls through to gestionechiusura, which
                ' closes the connection.
                ConnErr = True
            End Try
            '
            If Not ConnErr Then
                Ripetizioniinvio = 0
                ' The loop is re-entered through Continue Do to resend; it otherwise runs once.
                Do
                    ' Same switch as in the UDP path: a pending LetturaForzata turns this pass
                    ' into the automatic "?/" query.
                    If LetturaForzata Then
                        LetturaForzata = False
                        LetturaAutomatica = True
                        cComando = "?/"
                    Else
                        LetturaAutomatica = False
                    End If
                    '
                    ' aggiunge carattere di termine comando se non presente
                    '
                    If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                        cComando = cComando & "/"
                    End If
                    '
                    ' invia comando
                    '
                    DisMilliSeconds = 30000
                    TimeoutRX = False
                    TimeoutRXTCP = 0
                    LetturaCompletata = False
                    PrimiOtto = ""
                    RXXbufferTCP = ""
                    Try
                        ' An unwritable stream sets ConnErr, which leads to the close path.
                        If netstream.CanWrite Then
                            Dim PrintBuffer() As Byte = System.Text.Encoding.Default.GetBytes(cComando)
                            PrintStreamWriter.Write(PrintBuffer, 0, PrintBuffer.Length)
                        Else
                            ' TCP errore invio comando
                            ConnErr = True
                        End If
                        '
                        If Not ConnErr Then
                            '
                            ' lettura della risposta al comando
                            '
                            If netstream.CanRead Then
                                ' Reads until at least eight characters have accumulated or the
                                ' limit is reached.
                                While Not TimeoutRX And Not LetturaCompletata
                                    If netstream.DataAvailable Then
                                        bytesread = PrintStreamReader.Read(bytes, 0, bytes.Length)
                                        ' A zero-byte read means the peer closed the connection,
                                        ' so it is closed here too.
                                        If bytesread = 0 Then
                                            GoTo gestionechiusura
                                        End If
                                        RXXbufferTCP = RXXbufferTCP & System.Text.Encoding.Default.GetString(bytes, 0, bytesread)
                                        ' PrimiOtto holds the whole accumulated text, which can be
                                        ' longer than eight characters when more arrived in one
                                        ' read.
                                        PrimiOtto = RXXbufferTCP
                                        Dim LunghezzaRisposta As Integer = PrimiOtto.Length
                                        If LunghezzaRisposta >= 8 Then
                                            LetturaCompletata = True
                                        End If
                                    End If
                                    Threading.Thread.Sleep(10)
                                    TimeoutRXTCP = TimeoutRXTCP + 10
                                    If TimeoutRXTCP >= DisMilliSeconds Then
                                        TimeoutRX = True
                                    End If
                                End While
                                '
                                ' gestione autoreporting errorecmd singoli
                                '
                                If TimeoutRX Then ' gestione stato stampante non avvenuto entro tempi previsti
                                    ' A missing status reply clears RispostaSingleCMD and takes
                                    ' the close path.
                                    TimeoutRX = False
                                    RispostaSingleCMD = ""
                                    InviaLeggiXMLTCP = False
                                    GoTo gestionechiusura
                                End If
                                '
                                ' gestione codici
                                '
                                ComandoCode = PrimiOtto.Substring(0, 2)
                                ' "00" for the caller's command jumps to the XML read with True;
                                ' "00" for the automatic query means the register is ready, so the
                                ' saved command is resent.
                                If ComandoCode = "00" Then
                                    'chiamata lettura automatica o completata
                                    If Not LetturaAutomatica Then
                                        RispostaSingleCMD = PrimiOtto
                                        InviaLeggiXMLTCP = True
                                        GoTo filelet2
                                    Else
                                        LetturaForzata = False
                                        LetturaAutomatica = False
                                        cComando = ComandoSalvato
                                        Continue Do
                                    End If
                                ElseIf ComandoCode = "1A" Then ' coda piena attende e riprova
                                    '
                                    If QuanteRipetizioniInvio > 0 Then
                                        ' When the shared budget is exhausted, the function
                                        ' returns False with "1A" and leaves the connection open.
                                        If Ripetizioniinvio = QuanteRipetizioniInvio Then ' abbiamo già ripetuto l'invio N volte
                                            InviaLeggiXMLTCP = False
                                            RispostaSingleCMD = "1A"
                                            Exit Function
                                        Else
                                            Ripetizioniinvio = Ripetizioniinvio + 1
                                        End If
                                    End If
                                    ' Waits 50 ms before resending the saved command.
                                    Threading.Thread.Sleep(50)
                                    '
                                    LetturaForzata = False
                                    LetturaAutomatica = False
                                    cComando = ComandoSalvato
                                    Continue Do
                                ElseIf ComandoCode = cPaperEnd Then
                                    '
                                    If QuanteRipetizioniInvio > 0 Then
                                        If Ripetizioniinvio = QuanteRipetizioniInvio Then ' abbiamo già ripetuto l'invio N volte
                                            InviaLeggiXMLTCP = False
                                            RispostaSingleCMD = cPaperEnd
                                            Exit Function
                                        Else
                                            Ripetizioniinvio = Ripetizioniinvio + 1
                                        End If
                                    End If
                                    ' After cPaperEnd the next pass sends "?/" and keeps polling
                                    ' until "00" before the original command is sent again.
                                    Threading.Thread.Sleep(50)
                                    '
                                    LetturaForzata = True
                                    LetturaAutomatica = False
                                    Continue Do
                                ElseIf ComandoCode = cSpoOpen Then
                                    '
                                    If QuanteRipetizioniInvio > 0 Then
                                        If Ripetizioniinvio = QuanteRipetizioniInvio Then ' abbiamo già ripetuto l'invio N volte
                                            InviaLeggiXMLTCP = False
                                            RispostaSingleCMD = cSpoOpen
                                            Exit Function
                                        Else
                                            Ripetizioniinvio = Ripetizioniinvio + 1
                                        End If
                                    End If
                                    ' cSpoOpen takes the same polling path as cPaperEnd, on the
                                    ' same budget.
                                    Threading.Thread.Sleep(50)
                                    '
                                    LetturaForzata = True
                                    LetturaAutomatica = False
                                    Continue Do
                                ElseIf ComandoCode = cDispNok Then
                                    '
                                    If QuanteRipetizioniInvio > 0 Then
                                        If Ripetizioniinvio = QuanteRipetizioniInvio Then ' abbiamo già ripetuto l'invio N volte
                                            InviaLeggiXMLTCP = False
                                            RispostaSingleCMD = cDispNok
                                            Exit Function
                                        Else
                                            Ripetizioniinvio = Ripetizioniinvio + 1
                                        End If
                                    End If
                                    ' cDispNok takes the same polling path, on the same budget.
                                    Threading.Thread.Sleep(50)
                                    '
                                    LetturaForzata = True
                                    LetturaAutomatica = False
                                    Continue Do
                                Else
                                    ' Any other code fails with the code in RispostaSingleCMD; the
                                    ' path continues through Exit Do to fineinvio and keeps the
                                    ' connection open.
                                    InviaLeggiXMLTCP = False
                                    RispostaSingleCMD = ComandoCode
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' Any exception during the send or read takes the close path.
                        ConnErr = True
                    End Try
                    Exit Do
                Loop
                '
                ' gestione protezione errore
                '
                If ConnErr Then
                    ' Transport errors close the connection and then fall through to finelet,
                    ' which returns False.
                    GoTo gestionechiusura
                End If
                ' Reached after an unlisted code; fineinvio keeps the False result and the code
                ' already set.
                GoTo fineinvio
                '
                ' lettura attende fino alla ricezione del terminatore dell'XML
                '
filelet2:
                ' XML read: the buffer and the timeout counter are reset, so the XML gets its own
                ' 30000 ms. Bytes beyond the first eight that arrived with the status stay in
                ' RispostaSingleCMD and are not part of BufferXML.
                ricercacarattere = 0
                TimeoutRXTCP = 0
                TimeoutRX = False
                RXXbufferTCP = ""
                LetturaCompletata = False
                '
                ' Lettura completa XML per analisi
                '
                If netstream.CanRead Then
                    While Not TimeoutRX And Not LetturaCompletata
                        If netstream.DataAvailable Then
                            bytesread = PrintStreamReader.Read(bytes, 0, bytes.Length)
                            If bytesread = 0 Then
                                GoTo gestionechiusura
                            End If
                            RXXbufferTCP = RXXbufferTCP & System.Text.Encoding.Default.GetString(bytes, 0, bytesread)
                            ' Searches the whole accumulated text, so a marker split across reads
                            ' is still found.
                            ricercacarattere = RXXbufferTCP.IndexOf("<<ENDE>>")
                            If ricercacarattere > -1 Then
                                BufferXML = RXXbufferTCP
                                BufferCompleto = True
                                LetturaCompletata = True
                            End If
                        End If
                        Threading.Thread.Sleep(10)
                        TimeoutRXTCP = TimeoutRXTCP + 10
                        If TimeoutRXTCP >= DisMilliSeconds Then
                            TimeoutRX = True
                        End If
                    End While
                    '
                    ' gestione lettura dati non completata entro i tempi previsti
                    '
                    If TimeoutRX Then
                        ' An XML timeout clears the results and takes the close path, so unlike
                        ' the UDP path this call returns False.
                        BufferCompleto = False
                        BufferXML = ""
                        GoTo gestionechiusura
                    End If
                End If
                ' Success leaves True and the filled BufferXML; if CanRead was False, True is
                ' still returned with BufferXML unchanged.
                GoTo fineinvio
            End If
' Close path: reached by GoTo or by falling through after a failed reader setup, and it continues
' into finelet.
gestionechiusura:
            '
            ' gestione errore TCP/IP
            '
            TCPIPattivo = False
            ' chiusura connessione errore per evitare sessione appesa
            Try
                ' Errors while closing are ignored, so the function still reaches finelet.
                netstream.Close()
                client1.Close()
            Catch ex As Exception

            End Try
        End If
' Every path arriving here, from the close path or from a connection that could not be opened,
' ends with False and an empty RispostaSingleCMD.
finelet:
        '
        ' se arriva qui, bisogna dichiarare fallito l'invio
        '
        InviaLeggiXMLTCP = False
        RispostaSingleCMD = ""
' Returns whatever result was set before the jump: True after a "00" reply, or False with the code
' for an unlisted reply.
fineinvio:
    End Function
    ''' <summary>
    ''' Button-state value set before each SettaColoreTastiTX call in the export handler: 6 when the
    ''' export starts, and 0 again only on the empty-list exit.
    ''' </summary>
    Dim TastoSeloTX As Integer
    ''' <summary>
    ''' Writes every row of DataGridView1 to a user-chosen CSV file, after a header line, with a
    ''' semicolon after each of the five fields. Progress is shown in Panel23, and any exception
    ''' during the build or the write is reported as a failed save.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Button4.Click
        '****************************************************************************************
        '* Evento: Export Azzeramenti Fiscali in formato CSV dal registro
        ' Eseguo il salvataggio degli Azzeramenti Fiscali su file .csv.
        '****************************************************************************************
        Dim NUMERO_AZZERAMENTO As String
        Dim DATA_AZZERAMENTO As String
        Dim STATO_AZZERAMENTO As String
        Dim DATA_TRASMISSIONE As String
        Dim ID_TRASMISSIONE As String

        Dim AArecordSelezionato As Integer
        Dim AArecordCorrente As Integer

        Dim MIOPATH As String
        Dim Filegruppo As String
        Dim Filedatigruppi() As String
        Dim SalvataggioConErrori As Boolean

        '
        ' emette feedback sonoro
        '
        If Not BloccaAudio Then
            ' Sounds are played only when BloccaAudio is False, here and before each message box
            ' below.
            My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        End If
        TastoSeloTX = 6
        SettaColoreTastiTX()
        '
        If ListBox1.Items.Count = 0 Then
            If Not BloccaAudio Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Nessuna Chiusura Fiscale è presente nell'Elenco delle Chiusure Fiscali!", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then
                My.Computer.Audio.Stop()
            End If
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Return
        End If

        ' An empty InitialDirectory lets the save dialog open in its default folder.
        MIOPATH = ""

        SaveFileDialog1.InitialDirectory = MIOPATH
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "File CSV|*.csv"
        ' Cancelling the dialog leaves the handler with nothing written.
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            MIOPATH = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If
        If MIOPATH = "" Then
            Exit Sub
        End If
        ' The wait cursor and the progress panel stay on until the export finishes, and they are
        ' restored on both the success and the error path.
        Me.Cursor = Cursors.WaitCursor
        '
        Label222.Text = "Esportazione Elenco su file CSV..."
        Panel23.Visible = True
        '
        AArecordSelezionato = 0
        NUMERO_AZZERAMENTO = ""
        DATA_AZZERAMENTO = ""
        STATO_AZZERAMENTO = ""
        DATA_TRASMISSIONE = ""
        ID_TRASMISSIONE = ""
        ' The flag becomes True only in the Catch and selects which message is shown at the end.
        SalvataggioConErrori = False
        '
        ' Costruzione file CSV dall'intestazione prevista
        '
        Filegruppo = "AZZERAMENTO;DATA AZZERAMENTO;STATO AZZERAMENTO;DATA TRASMISSIONE;ID TRASMISSIONE;" & vbCrLf

        '
        Try
            ' Each grid row adds one line, and every field, including the last, is followed by ";"
            ' so the line shapes match the header.
            For AArecordSelezionato = 0 To DataGridView1.Rows.Count - 1
                NUMERO_AZZERAMENTO = DataGridView1.Item(0, AArecordSelezionato).Value.ToString.Trim
                If NUMERO_AZZERAMENTO.Length > 0 Then
                    ' Converting the number to Int32 and back drops spaces and leading zeros, so
                    ' "0012" becomes "12"; a non-numeric value throws, and the Catch reports the
                    ' save as failed with no file written.
                    AArecordCorrente = System.Convert.ToInt32(NUMERO_AZZERAMENTO)
                    NUMERO_AZZERAMENTO = AArecordCorrente.ToString.Trim
                End If
                ' Calling ToString on a cell whose Value is Nothing raises an exception, which
                ' ends in the same failed-save path.
                DATA_AZZERAMENTO = DataGridView1.Item(1, AArecordSelezionato).Value.ToString.Trim
                STATO_AZZERAMENTO = DataGridView1.Item(2, AArecordSelezionato).Value.ToString.Trim
                DATA_TRASMISSIONE = DataGridView1.Item(3, AArecordSelezionato).Value.ToString.Trim
                ID_TRASMISSIONE = DataGridView1.Item(4, AArecordSelezionato).Value.ToString.Trim
                ' The row's fields and separators are appended to the accumulated text with one
                ' Concat.
                Filedatigruppi = New String() {Filegruppo, NUMERO_AZZERAMENTO, ";", DATA_AZZERAMENTO, ";", STATO_AZZERAMENTO, ";", DATA_TRASMISSIONE, ";", ID_TRASMISSIONE, ";" & vbCrLf}
                Filegruppo = String.Concat(Filedatigruppi)
            Next
            ' riscrive file
            If Filegruppo.Length > 0 Then
                ' Filegruppo always contains at least the header, so the file is created or
                ' overwritten even when the grid has no rows.
                Using FileOUT As New System.IO.StreamWriter(MIOPATH, False)
                    FileOUT.Write(Filegruppo)
                    FileOUT.Close()
                End Using

            End If
        Catch ex As Exception
            ' Any failure while reading the grid or writing the file ends here, and the user sees
            ' the error message.
            SalvataggioConErrori = True
        End Try
        Me.Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False
        ' The success message is shown only when no exception occurred.
        If SalvataggioConErrori = False Then
            If Not BloccaAudio Then
                My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            End If
            MsgBox("ATTENZIONE!! Elenco Azzeramenti Fiscali salvato con successo in file CSV.", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then
                My.Computer.Audio.Stop()
            End If
        Else
            If Not BloccaAudio Then
                My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            End If
            MsgBox("ATTENZIONE!! Errore nel salvataggio su file CSV dell'elenco degli Azzeramenti Fiscali!", MsgBoxStyle.Critical, "Errore")
            If Not BloccaAudio Then
                My.Computer.Audio.Stop()
            End If
        End If

    End Sub
End Class
