' Lists the lottery files that a fiscal printer keeps for a range of fiscal closures, exports that
' list to CSV, and downloads a chosen file's DCL10 XML to disk. On load, a one-shot timer asks the
' printer for its last closure, and that number becomes the upper bound for every search. Each
' exchange goes through one of three senders chosen by CommType: InviaSingleUDP for 2,
' InviaSingleTCP for 3, and InviaSingleTCP_DCR for 4. Each sender leaves the reply, or a
' two-character hex error code, in the shared field RispostaSingleCMD, and the caller reads it
' right after the call. The search fills DataGridView1 and ListBox1–6 in parallel, and the export
' and download handlers index those lists by grid row. DammiPostaction turns a hex error code into
' a decimal number and a message for display.
Imports System.Net.Sockets
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Threading

Public Class TXlotteria_G100
    ''' <summary>
    ''' Set True at the start of Load and False at its end, so it is True only while the form's
    ''' controls are being initialized.
    ''' </summary>
    Private linit As Boolean

    'Dichiarazioni RX UDP
    Private COMattiva As Boolean

    'Comunicazione UDP
    Private RXUdpClient As UdpClient
    Private RemoteIpEndPoint As New IPEndPoint(IPAddress.Any, 0)
    Private RXbufferUDP As String

    Private WaitRispostaUDP As Boolean
    Private WaitRispostaComandoUDP As Boolean
    Private RispostaUDP As String
    Private RispostaComandoUDP As String
    ''' <summary>
    ''' Reply to the last command. The TCP senders store the full text on success and a
    ''' two-character hex code on a device error. They store an empty string when the connection
    ''' could not be opened, failed or timed out. Each caller reads it right after its own send,
    ''' because the next send overwrites it.
    ''' </summary>
    Private RispostaSingleCMD As String
    Private AspettoACKNAK As Boolean
    ''' <summary>
    ''' Output of CompletaSF20. That Sub returns nothing, so InviaSingleTCP_DCR reads the framed
    ''' command from this field right after calling it.
    ''' </summary>
    Private ComandoSF20 As String
    ''' <summary>
    ''' Two-digit checksum text from the last CompletaSF20 call, also appended to ComandoSF20.
    ''' </summary>
    Private CKbyte As String

    'Variabili per interpretazione chiusure
    Private cPaperEnd As String
    ''' <summary>
    ''' cPaperEnd, cSpoOpen and cDispNok hold two-character hex reply codes, assigned in Load. The
    ''' TCP senders compare the first two characters of a reply with them. DammiPostaction decodes
    ''' them as 44 paper end, 51 paper door open and 97 display disconnected.
    ''' </summary>
    Private cSpoOpen As String
    Private cDispNok As String
    ''' <summary>
    ''' ASCII control characters ACK, NAK, ENQ and CAN, assigned in Load.
    ''' </summary>
    Private cACK As String
    Private cNAK As String
    Private cENQ As String
    Private cCAN As String


    ''' <summary>
    ''' Number of the last fiscal closure, read once by Timer1_Tick. It stays 0 until then, or when
    ''' that read fails. Button3_Click refuses any start or end closure above it.
    ''' </summary>
    Private ChiusuraMax As Integer
    ''' <summary>
    ''' Decimal code as text and its description, both written by DammiPostaction and shown in the
    ''' search error message.
    ''' </summary>
    Private MsgCodice As String
    Private MsgDescrizione As String

    ''' <summary>
    ''' Set True by a TCP sender when a "52" reply is accepted as success on firmware where
    ''' ModelloNewFW is False.
    ''' </summary>
    Private AltreChiusureInData As Boolean

    Private BufferXML As String
    Private BufferCompleto As Boolean

    'Socket TCP/IP
    Private client1 As TcpClient
    ''' <summary>
    ''' Stream of client1, obtained in ApriTCPIP and shared by both TCP senders. Each sender call
    ''' wraps it in a new BinaryReader and BinaryWriter.
    ''' </summary>
    Private netstream As NetworkStream
    ''' <summary>
    ''' True while the connection opened by ApriTCPIP is usable. A sender reopens the connection
    ''' when this is False. After an error, a zero-byte read or a timeout, the sender resets it to
    ''' False and closes the connection.
    ''' </summary>
    Private TCPIPattivo As Boolean

    Private NuovoFW As Boolean = False
    ''' <summary>
    ''' Which action button is drawn as pressed: 0 none, 1 Button1, 2 Button6. SettaColoreTastiTX
    ''' paints the buttons from this value.
    ''' </summary>
    Private TastoSeloTX As Integer

    ''' <summary>
    ''' Releases the connection for the current CommType, then hands control back to the Main form.
    ''' WaitTXLotteria and RestartComunicazione are set on every close, whatever happened to the
    ''' connection.
    ''' </summary>
    Private Sub TXlotteria_G100_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' CommType 2 closes the UDP client; 3 and 4 close the TCP stream and client. If a
            ' connection was never opened, the Close call throws, and the empty Catch swallows it
            ' so the form still finishes closing.
            If CommType = 2 Then
                RXUdpClient.Close()
            Else
                netstream.Close()
                client1.Close()
            End If
        Catch ex As Exception
        End Try
        WaitTXLotteria = False
        RestartComunicazione = True
        ' Main is shown here, so every way out of this form returns to it: Button10, PictureBox2
        ' and the window's own close box.
        Main.Show()

    End Sub


    Private Sub TXlotteria_G100_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Init Form delle Trasmissioni Lotteria
        linit = True
        ' Panel23, together with Label222, is the wait banner. Every long operation shows it
        ' before blocking and hides it on each of its exits.
        Panel23.Visible = False

        ' The timer stays off while the controls are set up and is enabled only as the last step.
        ' Its single Tick, about 300 ms later, therefore runs against a fully initialized form.
        Timer1.Enabled = False
        Timer1.Interval = 300

        Label5.Text = ""

        Me.Text = "telreRio versione " + AppVersion + " - Trasmissioni Lotteria"

        SetPanel1()

        TastoSeloTX = 0
        SettaColoreTastiTX()

        ' Both closure spinners start at 0, and Timer1_Tick replaces them with the last closure
        ' when the printer answers. RadioButton3, the "all files" filter, is the default.
        NumericUpDown1.Value = 0
        NumericUpDown4.Value = 0
        RadioButton3.Checked = True
        RadioButton4.Checked = False
        RadioButton5.Checked = False
        RadioButton6.Checked = False

        DataGridView1.Rows.Clear()

        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        ListBox3.Items.Clear()
        ListBox4.Items.Clear()
        ListBox5.Items.Clear()

        COMattiva = False

        ' Reply codes are two hex characters. These three are the device states that make the TCP
        ' senders ask for status with "?/" before resending the command.
        cPaperEnd = "2C"
        cSpoOpen = "33"
        cDispNok = "61"

        cACK = Chr(6)
        cNAK = Chr(21)
        cENQ = Chr(5)
        cCAN = Chr(24)

        ' Until Timer1_Tick reads the last closure, a ChiusuraMax of 0 makes Button3_Click reject
        ' every search. The start closure must be non-zero and also not above ChiusuraMax, which
        ' no value can satisfy.
        ChiusuraMax = 0
        SalvaChiusuraMax = 0
        TCPIPattivo = False

        ' Tab order follows the workflow: search button, start and end closure, the four filters,
        ' the grid, then the XML and CSV buttons.
        Button3.TabIndex = 0
        NumericUpDown4.TabIndex = 1
        NumericUpDown1.TabIndex = 2
        RadioButton3.TabIndex = 3
        RadioButton4.TabIndex = 4
        RadioButton5.TabIndex = 5
        RadioButton6.TabIndex = 6
        DataGridView1.TabIndex = 7
        Button1.TabIndex = 8
        Button6.TabIndex = 9

        Timer1.Enabled = True
        linit = False
    End Sub

    ''' <summary>
    ''' Copies the device labels held in the globals SalvaLabel1, SalvaLabel2 and SalvaLabel327 into
    ''' this form's header. The firmware line is filled only when VersioneFW is non-empty; otherwise
    ''' Label223 stays blank.
    ''' </summary>
    Private Sub SetPanel1()
        Label1.Text = SalvaLabel1
        Label2.Text = SalvaLabel2
        Label327.Text = SalvaLabel327
        Label223.Text = ""
        If VersioneFW.Length > 0 Then
            Label223.Text = "Versione FW: " & VersioneFW
        End If

    End Sub

    ''' <summary>
    ''' Resets both action buttons to the dark background with blue text, then marks the one chosen
    ''' by TastoSeloTX in light gray with black text. A value of 0, or any value other than 1 or 2,
    ''' leaves both unmarked. Callers set TastoSeloTX first and call this after every change.
    ''' </summary>
    Private Sub SettaColoreTastiTX()
        Button1.BackColor = Color.FromArgb(60, 60, 59)
        Button1.ForeColor = Color.FromArgb(54, 169, 225)
        Button6.BackColor = Color.FromArgb(60, 60, 59)
        Button6.ForeColor = Color.FromArgb(54, 169, 225)

        If TastoSeloTX = 1 Then
            Button1.BackColor = Color.LightGray
            Button1.ForeColor = Color.Black
        ElseIf TastoSeloTX = 2 Then
            Button6.BackColor = Color.LightGray
            Button6.ForeColor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' One-shot: the timer is disabled at once, so this runs a single time about 300 ms after Load.
    ''' It asks for the last fiscal closure with "i/" and uses it as the upper bound for searches.
    ''' Only CommType 2, 3 and 4 send anything. Any other type leaves ret False and the start
    ''' spinner at 0.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Dim ret As Boolean = False
        Dim RispSingleCMD As String = ""
        Dim ind As Integer = 0

        Me.Cursor = Cursors.WaitCursor
        ' DoEvents lets the banner text paint before the send below blocks the UI thread.
        Label222.Text = "Avvio richiesta Ultima Chiusura Fiscale..."
        My.Application.DoEvents()
        Panel23.Visible = True

        If CommType = 2 Then
            ' The open call comes before the first command. The TCP senders would also reopen on
            ' their own when TCPIPattivo is False.
            ApriUDP()
            ret = InviaSingleUDP("i/")
        ElseIf CommType = 3 Then
            ApriTCPIP()
            ret = InviaSingleTCP("i/")
        ElseIf CommType = 4 Then
            ApriTCPIP()
            ret = InviaSingleTCP_DCR("i/")
        End If
        ' On a failed send, only the start spinner is zeroed. ChiusuraMax keeps the 0 set in Load,
        ' so no search can be started until the form is reopened.
        If ret = False Then
            NumericUpDown4.Value = 0
        Else
            RispSingleCMD = RispostaSingleCMD
            ' A reply shorter than 10 characters has nothing after the 9-character prefix. The
            ' bound stays 0, the banner is cleared, and the Sub returns early.
            If RispSingleCMD.Length < 10 Then
                NumericUpDown4.Value = 0
                ChiusuraMax = 0
                SalvaChiusuraMax = 0
                Label222.Text = ""
                Panel23.Visible = False
                Me.Cursor = Cursors.Default
                Exit Sub
            Else
                ' The first 9 characters are dropped; the rest of the reply is slash-separated
                ' fields.
                RispSingleCMD = RispSingleCMD.Substring(9)

                Dim Espl As String = ""
                Dim DataLetta As String = ""
                Dim ChisuraLetta As String = ""
                ' Walks three slash-separated fields and keeps the third as the closure number.
                ' For "a/b/123/x", the first pass drops "a/", the second drops "b/", and the third
                ' takes "123". InStr is 1-based, so ind-1 is the length of the text before the
                ' slash and Substring(ind) starts right after it.
                For a = 0 To 2
                    ind = InStr(1, RispSingleCMD, "/", CompareMethod.Text)
                    If ind > 0 Then
                        If a = 2 Then
                            ChisuraLetta = RispSingleCMD.Substring(0, ind - 1).Trim()
                        End If
                        RispSingleCMD = RispSingleCMD.Substring(ind)
                    End If
                Next
                ' The same number becomes the upper bound, its global copy and both spinners, so a
                ' freshly opened form is set to search just the last closure.
                ChiusuraMax = Convert.ToInt32(ChisuraLetta)
                SalvaChiusuraMax = ChiusuraMax
                NumericUpDown4.Value = ChiusuraMax
                NumericUpDown1.Value = ChiusuraMax
                My.Application.DoEvents()
            End If
        End If

        Label222.Text = ""
        Panel23.Visible = False
        Me.Cursor = Cursors.Default
    End Sub


    ''' <summary>
    ''' Opens a TCP connection to IPprint and records the outcome in TCPIPattivo. The TcpClient
    ''' constructor connects before returning and throws if it cannot, which the Catch turns into
    ''' failure. The port is the PortaUDP value.
    ''' </summary>
    Private Sub ApriTCPIP()
        'Inizializzo connessione TCP-IP
        Dim eTCP As Boolean = False
        Try
            ' The 300 ms pause comes between connecting and the Connected check. A Connected value
            ' of False counts as failure, the same as an exception.
            client1 = New TcpClient(IPprint, PortaUDP)
            Thread.Sleep(300)
            If client1.Connected = False Then
                eTCP = True
            Else
                netstream = client1.GetStream
            End If
        Catch ex As Exception
            eTCP = True
        End Try
        ' TCPIPattivo is written on every call, so a failed open leaves it False even if an
        ' earlier connection had been active.
        TCPIPattivo = False
        If eTCP = False Then
            TCPIPattivo = True
        End If
    End Sub

    ''' <summary>
    ''' Sends one plain-text command over TCP and waits for the reply. It returns True only on a
    ''' "00" reply, or on "52" when ModelloNewFW is False; RispostaSingleCMD then holds the whole
    ''' reply. Device states are handled in a loop: busy resends the command, while paper end, paper
    ''' door open and display disconnected ask for status with "?/" first. Any other code ends the
    ''' call with False and the code alone in RispostaSingleCMD. A closed connection, a zero-byte
    ''' read, a 30-second timeout or an exception closes the link and returns False with an empty
    ''' reply.
    ''' </summary>
    Private Function InviaSingleTCP(ByVal cComando As String) As Boolean
        'Invia singolo comando al RT e aspetta la risposta
        '===========================================================================================================
        Dim writer As BinaryWriter = Nothing
        Dim reader As BinaryReader = Nothing
        ' New Byte(1024) has 1025 elements. A longer reply arrives over several reads, which are
        ' concatenated in BufferRX.
        Dim dataRX As Byte() = New Byte(1024) {}
        Dim BytesRead As Long = 0
        Dim BufferRX As String = ""
        Dim buffer As String = ""
        Dim comandoTCP As String = ""
        Dim espl As String = ""

        Dim err As Boolean = False
        Dim timeout As Boolean = False
        Dim Espera As Long = 0
        Dim Ricevuto As Boolean = False

        Dim timeoutNum As Long = 0
        Dim RispSingleCMD As String = ""

        Dim ArchiveFull As Boolean = False
        ' NumeroMaxRipetizioni caps the retries, and ncount counts them across all retrying codes
        ' together within one call. Ten retries are allowed; the eleventh busy, paper, door or
        ' display reply ends the call with that code.
        Dim NumeroMaxRipetizioni As Integer = 10
        Dim ncount As Integer = 0

        Dim ComandoSaveOriginale As String

        ' Keeps the caller's command so it can be sent again after a status check or a busy reply,
        ' because cComando is replaced by "?/" in between.
        ComandoSaveOriginale = cComando

        ' Reopens a closed connection once. If that also fails, the call jumps to Fine and returns
        ' False with an empty reply.
        If TCPIPattivo = False Then
            ApriTCPIP()
        End If

        If TCPIPattivo = False Then
            GoTo Fine
        End If

        err = False
        Try
            ' The reader and writer only wrap the shared stream and are left undisposed. Disposing
            ' a BinaryWriter would also close netstream, which the next call still needs.
            writer = New BinaryWriter(netstream)
            reader = New BinaryReader(netstream)
        Catch ex As Exception
            err = True
        End Try
        If err = True Then
            GoTo ChiudiTCP
        End If

        Dim esciOk As Boolean

        ncount = 0

        ' Each pass sends one command and reads one reply. If the previous pass set ArchiveFull, a
        ' device state was reported, so this pass sends "?/" with esciOk True. A "00" reply to
        ' that status request sends the next pass back to the saved original command.
        Do
            If ArchiveFull = False Then
                esciOk = False
            Else
                ArchiveFull = False
                esciOk = True
                cComando = "?/"
            End If

            ' Every command must end with "/", so "i" goes out as "i/".
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                cComando = cComando & "/"
            End If

            ' 30000 ms at 10 ms per poll allows about 3000 polls. The counter tracks only the
            ' sleeps, so time spent inside Read adds to the real wait.
            timeoutNum = 30000

            timeout = False
            Espera = 0
            Ricevuto = False

            buffer = ""
            BufferRX = ""
            Try
                ' Encoding.Default maps the command to bytes with the system ANSI code page, and
                ' the reply is decoded the same way.
                If netstream.CanWrite Then
                    Dim sendBytes As [Byte]() = Encoding.Default.GetBytes(cComando)
                    writer.Write(sendBytes, 0, sendBytes.Length)
                Else
                    err = True
                End If
                If err = False Then
                    If netstream.CanRead Then
                        ' Polls DataAvailable instead of blocking on Read, so each pass can count
                        ' toward the timeout.
                        Do While Not timeout And Not Ricevuto
                            ' Incoming message may be larger than the buffer size.
                            If netstream.DataAvailable = True Then
                                BytesRead = reader.Read(dataRX, 0, dataRX.Length)
                                ' A zero-byte read means the other side closed the connection, so
                                ' the link is dropped and the call fails.
                                If BytesRead = 0 Then
                                    GoTo ChiudiTCP
                                Else
                                    BufferRX += Encoding.Default.GetString(dataRX, 0, BytesRead)
                                    buffer = BufferRX
                                    Dim nc = buffer.Length
                                    ' A reply shorter than 8 characters so far waits for the rest.
                                    If nc >= 8 Then
                                        Ricevuto = True
                                    End If
                                End If
                            End If
                            Thread.Sleep(10)
                            Espera += 10
                            If Espera >= timeoutNum Then
                                timeout = True
                            End If
                        Loop
                        ' A timeout drops the connection, so the next command opens a new one.
                        If timeout = True Then
                            timeout = False
                            GoTo ChiudiTCP
                        End If

                        ' The reply code is the first two characters, compared as text. Codes are
                        ' hex: "1A" is 26, which DammiPostaction reads as printer busy.
                        espl = buffer.Substring(0, 2)

                        ' "00" is success. If esciOk is True, this was the reply to "?/": the
                        ' device status is clear, so the original command goes out again and its
                        ' own reply is awaited.
                        If espl = "00" Then
                            If esciOk = False Then
                                RispostaSingleCMD = buffer
                                InviaSingleTCP = True
                                Exit Do
                            Else
                                ArchiveFull = False
                                esciOk = False
                                cComando = ComandoSaveOriginale
                                Continue Do
                            End If
                        ElseIf espl = "52" Then
                            If ModelloNewFW = False Then
                                RispostaSingleCMD = buffer
                                InviaSingleTCP = True
                                AltreChiusureInData = True
                                Exit Do
                            Else
                                InviaSingleTCP = False
                                RispostaSingleCMD = "52"
                                Exit Do
                            End If
                        ElseIf espl = "1A" Then
                            'Stampante Busy - Ripete il comando
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = "1A"
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = False
                            esciOk = False
                            cComando = ComandoSaveOriginale
                            Continue Do

                        ElseIf espl = cPaperEnd Then
                            'Carta finita - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = cPaperEnd
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do

                        ElseIf espl = cSpoOpen Then
                            'Sportello rotolo carta aperto - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = cSpoOpen
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            ' Same status-check path as paper end, here for the paper door open
                            ' state 33 (decimal 51).
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do

                        ElseIf espl = cDispNok Then
                            'Display disconnesso - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP = False
                                    RispostaSingleCMD = cDispNok
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            ' Same status-check path as paper end, here for the display
                            ' disconnected state 61 (decimal 97).
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do

                        ElseIf espl = "53" Then
                            ' "53", "51", "59" and any other code end the call with only the code
                            ' in RispostaSingleCMD. Callers treat "51" as no lottery file and "59"
                            ' as a wrong search range.
                            InviaSingleTCP = False
                            RispostaSingleCMD = "53"
                            Exit Do

                        ElseIf espl = "51" Then
                            InviaSingleTCP = False
                            RispostaSingleCMD = "51"
                            Exit Do

                        ElseIf espl = "59" Then
                            InviaSingleTCP = False
                            RispostaSingleCMD = "59"
                            Exit Do

                        Else
                            InviaSingleTCP = False
                            RispostaSingleCMD = espl
                            Exit Do
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any I/O exception during the exchange sets err, which closes the connection
                ' below.
                err = True
            End Try
            ' Reached only when the stream cannot be written or read, or after an exception; every
            ' reply branch leaves earlier through Exit Do or Continue Do. If the stream cannot be
            ' read, err is still False, so the function returns its default False and
            ' RispostaSingleCMD keeps its earlier value.
            Exit Do
        Loop
        If err = True Then
            GoTo ChiudiTCP
        End If
        Exit Function

' Error exit: marks the link inactive and closes it, ignoring exceptions from Close. It then falls
' through to Fine, so the result is False with an empty reply. Callers can tell that empty reply
' apart from a two-character device code.
ChiudiTCP:
        TCPIPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try
Fine:
        InviaSingleTCP = False
        RispostaSingleCMD = ""

    End Function

    ''' <summary>
    ''' Same exchange and reply handling as InviaSingleTCP, but every command, including the "?/"
    ''' status request, is framed by CompletaSF20 as STX, text, two-digit checksum, ETX. A reply
    ''' counts only once an ETX has arrived. The frame is stripped before the code is read, so
    ''' callers see the same plain reply text as from InviaSingleTCP. Unlike InviaSingleTCP, a
    ''' complete frame with fewer than 8 characters of content closes the connection and fails the
    ''' call.
    ''' </summary>
    Private Function InviaSingleTCP_DCR(ByVal cComando As String) As Boolean
        'Invia singolo comando al RT con protocollo STX/ETX e aspetta la risposta
        '===========================================================================================================
        Dim writer As BinaryWriter = Nothing
        Dim reader As BinaryReader = Nothing
        ' New Byte(512) has 513 elements. A longer frame arrives over several reads, which are
        ' joined until the ETX shows up.
        Dim dataRX As Byte() = New Byte(512) {}
        Dim BytesRead As Long = 0
        Dim BufferRX As String = ""
        Dim buffer As String = ""
        Dim comandoTCP As String = ""
        Dim espl As String = ""

        Dim err As Boolean = False
        Dim timeout As Boolean = False
        Dim Espera As Long = 0
        Dim Ricevuto As Boolean = False

        Dim timeoutNum As Long = 0
        Dim RispSingleCMD As String = ""
        Dim indNull As Integer = 0
        Dim ArchiveFull As Boolean = False
        Dim NumeroMaxRipetizioni As Integer = 10
        Dim ncount As Integer = 0

        Dim ComandoSaveOriginale As String

        ComandoSaveOriginale = cComando

        If TCPIPattivo = False Then
            ApriTCPIP()
        End If

        If TCPIPattivo = False Then
            GoTo Fine
        End If

        err = False
        Try
            writer = New BinaryWriter(netstream)
            reader = New BinaryReader(netstream)
        Catch ex As Exception
            err = True
        End Try
        If err = True Then
            GoTo ChiudiTCP
        End If

        Dim esciOk As Boolean

        ncount = 0

        Do
            If ArchiveFull = False Then
                esciOk = False
            Else
                ArchiveFull = False
                esciOk = True
                cComando = "?/"
            End If

            ' The slash is added before framing, so it is included in the checksum.
            If cComando.Substring(cComando.Length - 1, 1) <> "/" Then
                cComando = cComando & "/"
            End If
            ' Framing is redone on every pass. Framed text is never framed twice, because each
            ' retry path first resets cComando to "?/" or to the unframed saved original.
            Call CompletaSF20(cComando)
            cComando = ComandoSF20

            timeoutNum = 30000

            timeout = False
            Espera = 0
            Ricevuto = False

            buffer = ""
            BufferRX = ""
            Try
                If netstream.CanWrite Then
                    Dim sendBytes As [Byte]() = Encoding.Default.GetBytes(cComando)
                    writer.Write(sendBytes, 0, sendBytes.Length)
                Else
                    err = True
                End If
                If err = False Then
                    If netstream.CanRead Then
                        Do While Not timeout And Not Ricevuto
                            ' Incoming message may be larger than the buffer size.
                            If netstream.DataAvailable = True Then
                                BytesRead = reader.Read(dataRX, 0, dataRX.Length)
                                If BytesRead = 0 Then
                                    GoTo ChiudiTCP
                                Else
                                    BufferRX += Encoding.Default.GetString(dataRX, 0, BytesRead)
                                    buffer = BufferRX
                                    ' Chr(3) is ETX, and nothing is parsed before it arrives. Text
                                    ' up to and including the first STX (Chr(2)) is dropped, then
                                    ' the last three characters, the two checksum digits and the
                                    ' ETX, are cut. For STX "00abcdefg/1" "52" ETX, the code sees
                                    ' "00abcdefg/1".
                                    If buffer.Contains(Chr(3)) Then
                                        'Risposta completa
                                        indNull = buffer.IndexOf(Chr(2))
                                        If indNull > -1 Then
                                            buffer = buffer.Substring(indNull + 1)
                                        End If
                                        buffer = buffer.Substring(0, buffer.Length - 3)
                                        Dim nc = buffer.Length
                                        ' Fewer than 8 characters of content is treated as a
                                        ' broken reply: the connection is closed and the call
                                        ' fails with an empty reply.
                                        If nc < 8 Then
                                            GoTo ChiudiTCP
                                        Else
                                            Ricevuto = True
                                        End If
                                    End If
                                End If
                            End If
                            Thread.Sleep(10)
                            Espera += 10
                            If Espera >= timeoutNum Then
                                timeout = True
                            End If
                        Loop
                        If timeout = True Then
                            timeout = False
                            GoTo ChiudiTCP
                        End If

                        ' From here, code handling and retries match InviaSingleTCP. Codes without
                        ' their own branch, such as "51" and "59", come back as the bare code
                        ' through the final Else.
                        espl = buffer.Substring(0, 2)

                        If espl = "00" Then
                            If esciOk = False Then
                                RispostaSingleCMD = buffer
                                InviaSingleTCP_DCR = True
                                Exit Do
                            Else
                                ArchiveFull = False
                                esciOk = False
                                cComando = ComandoSaveOriginale
                                Continue Do
                            End If
                        ElseIf espl = "52" Then
                            If ModelloNewFW = False Then
                                RispostaSingleCMD = buffer
                                InviaSingleTCP_DCR = True
                                AltreChiusureInData = True
                                Exit Do
                            Else
                                InviaSingleTCP_DCR = False
                                RispostaSingleCMD = "52"
                                Exit Do
                            End If
                        ElseIf espl = "1A" Then
                            'Stampante Busy - Ripete il comando
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP_DCR = False
                                    RispostaSingleCMD = "1A"
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = False
                            esciOk = False
                            cComando = ComandoSaveOriginale
                            Continue Do

                        ElseIf espl = cPaperEnd Then
                            'Carta finita - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP_DCR = False
                                    RispostaSingleCMD = cPaperEnd
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do

                        ElseIf espl = cSpoOpen Then
                            'Sportello rotolo carta aperto - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP_DCR = False
                                    RispostaSingleCMD = cSpoOpen
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do

                        ElseIf espl = cDispNok Then
                            'Display disconnesso - Attende risposta
                            If NumeroMaxRipetizioni > 0 Then
                                If ncount = NumeroMaxRipetizioni Then
                                    InviaSingleTCP_DCR = False
                                    RispostaSingleCMD = cDispNok
                                    Exit Do
                                Else
                                    ncount += 1
                                End If
                            End If
                            Thread.Sleep(50)
                            ArchiveFull = True
                            esciOk = False
                            Continue Do

                        ElseIf espl = "53" Then
                            InviaSingleTCP_DCR = False
                            RispostaSingleCMD = "53"
                            Exit Do

                        Else
                            InviaSingleTCP_DCR = False
                            RispostaSingleCMD = espl
                            Exit Do
                        End If
                    End If
                End If
            Catch ex As Exception
                err = True
            End Try
            Exit Do
        Loop
        If err = True Then
            GoTo ChiudiTCP
        End If
        Exit Function

ChiudiTCP:
        TCPIPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception
        End Try
Fine:
        InviaSingleTCP_DCR = False
        RispostaSingleCMD = ""

    End Function

    ''' <summary>
    ''' Builds the framed command in ComandoSF20: STX, the command, a two-digit checksum, then ETX.
    ''' The checksum text is also kept in CKbyte. The checksum is the sum of the character codes
    ''' modulo 256, then modulo 100, padded to two digits. For "i/": 105 + 47 = 152, 152 mod 256 is
    ''' 152, 152 mod 100 is 52, giving STX "i/52" ETX.
    ''' </summary>
    Private Sub CompletaSF20(cCom As String)
        Dim tq As Integer = 0
        Dim tcar As Integer = 0
        ComandoSF20 = Chr(2) & cCom
        tq = 0
        tcar = 0
        ' ni only counts iterations, while tcar indexes the characters from 0. Taking mod 256 at
        ' every step gives the same result as a single mod at the end.
        For ni = 0 To cCom.Length - 1
            tq += Asc(cCom.Substring(tcar, 1))
            tq = tq Mod 256
            tcar += 1
        Next
        ' The mod 100 keeps the checksum to two decimal digits, 00 to 99. PadLeft turns a value
        ' such as 7 into "07".
        tq = tq Mod 100 ' chksum
        CKbyte = tq.ToString.Trim.PadLeft(2, "0")
        ComandoSF20 = ComandoSF20 & CKbyte & Chr(3)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        Dim Richiesta As String = ""
        Dim AttDati As String = ""
        Dim elencoLot1() As String
        Dim StepsDateInterv As Boolean
        Dim NumCH, ActionZ, ChiusuraDaAdE, DataPost, idTrasm, NumLinee, RispLotZ, line, StatoTX As String
        Dim NumChiusura, NumTxLot As Integer
        Dim TentaInvioXML, timeout, Trovato, NessunFile As Boolean
        Dim ChiusuraDa As Integer = 0
        Dim ChiusuraA As Integer = 0
        Dim NumProgrLot As Integer = 0
        Dim PosilistLot, ttry, NumLineeResp As Integer

        ' Checks run in order: a start of 0 is refused, then a start or end above the last
        ' closure. An end below the start only raises a warning, and the end is raised to the
        ' start further down.
        If NumericUpDown4.Value = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Selezionare  almeno la Chiusura Fiscale iniziale (Dal numero...)!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            NumericUpDown4.Focus()
            Exit Sub
        End If

        If NumericUpDown4.Value > ChiusuraMax Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! L'ultima Chiusura Fiscale è la " & ChiusuraMax.ToString.Trim & "! Nella Chiusura iniziale indicare una Chiusura Fiscale minore o uguale all'ultima Chiusura Fiscale.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            NumericUpDown4.Focus()
            Exit Sub

        ElseIf NumericUpDown1.Value > ChiusuraMax Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! L'ultima Chiusura Fiscale è la " & ChiusuraMax.ToString.Trim & "! Nella Chiusura finale indicare una Chiusura Fiscale minore o uguale all'ultima Chiusura Fiscale.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            NumericUpDown1.Focus()
            Exit Sub

        ElseIf NumericUpDown1.Value < NumericUpDown4.Value Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! La Chiusura Fiscale finale indicata è inferiore alla Chiusura Fiscale iniziale! Sarà utilizzata per la ricerca la sola Chiusura Fiscale iniziale.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

        ChiusuraDa = Convert.ToInt32(NumericUpDown4.Value)
        ChiusuraA = Convert.ToInt32(NumericUpDown1.Value)

        ' An end below the start was only warned about above. Here the range collapses to the
        ' start closure alone.
        If ChiusuraA < ChiusuraDa Then ChiusuraA = ChiusuraDa

        ' At most 31 closures are searched. A start of 10 allows an end of 40 (difference 30),
        ' while an end of 41 is refused.
        If ChiusuraA - ChiusuraDa > 30 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! E' consentita la ricerca di massimo 30 Chiusure Fiscali!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            NumericUpDown1.Focus()
            Exit Sub
        End If

        Richiesta = "ATTENZIONE!! Si conferma la ricerca per Chiusura Fiscale?"
        AttDati = "Ricerca Chiusure Fiscali per Chiusura in corso..."


        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' 48 + 4 is an exclamation icon with Yes and No buttons. Only an explicit No cancels the
        ' search.
        Dim ris = MsgBox(Richiesta, CType(48 + 4, MsgBoxStyle), "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If ris = vbNo Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Label222.Text = AttDati
        Panel23.Visible = True
        My.Application.DoEvents()

        ' Earlier results are discarded before the search starts, even if the search then fails.
        DataGridView1.Rows.Clear()

        ' ListBox1–6 are kept in step with the grid: every row shown appends one item to each
        ' list, so a grid row index is also an index into each list. Button1_Click and
        ' Button6_Click rely on this. ListBox6 holds the file's position within its closure.
        ListBox1.Items.Clear()
        ListBox2.Items.Clear()
        ListBox3.Items.Clear()
        ListBox4.Items.Clear()
        ListBox5.Items.Clear()
        ListBox6.Items.Clear()

        Label5.Text = ""
        ' NumProgrLot is the next grid row to fill and equals the number of rows added so far.
        ' ttry is the retry budget, refilled to 5 after each parsed reply.
        NumProgrLot = 0
        ttry = 5
        TentaInvioXML = False
        Trovato = False
        PosilistLot = 0
        ActionZ = ""
        timeout = False
        line = ""
        elencoLot1 = New String(5) {}
        NumCH = ""
        ChiusuraDaAdE = ""
        StatoTX = ""
        DataPost = ""
        idTrasm = ""
        StepsDateInterv = False
        NumLineeResp = 0
        NumLinee = ""
        NumChiusura = 0
        NumTxLot = 0
        RispLotZ = ""
        NessunFile = False

        Try
            ' The loop counter is stepped back by one inside the body to repeat a closure after a
            ' failed send. The guard keeps it from going below 0.
            For NumChiusura = ChiusuraDa To ChiusuraA
                StepsDateInterv = False
                TentaInvioXML = False
                Trovato = False
                NessunFile = False

                NumCH = NumChiusura.ToString.Trim
                ' The middle 0 asks for the first file line of the closure. Later lines use 1 to
                ' N-1 further down.
                ActionZ = "z/" & NumCH & "/0/4/"
                If CommType = 2 Then
                    ' timeout receives the sender's result: True means the command succeeded, and
                    ' False means a failure whose code is examined next.
                    timeout = InviaSingleUDP(ActionZ)
                ElseIf CommType = 3 Then
                    timeout = InviaSingleTCP(ActionZ)
                ElseIf CommType = 4 Then
                    timeout = InviaSingleTCP_DCR(ActionZ)
                End If
                If timeout = False Then
                    ' The code is the first two characters of the reply. An empty reply from a
                    ' dropped connection makes Substring throw, and the Catch sends that to
                    ' ErroreRicerca.
                    RispLotZ = RispostaSingleCMD.Substring(0, 2)

                    ' "51" means no file for this closure: the closure adds no row and is not
                    ' retried. Any other failure is marked for a retry.
                    If RispLotZ = "51" Then
                        NessunFile = True
                    Else
                        TentaInvioXML = True
                    End If

                End If
                ' Retry: stepping the counter back makes Next send the same closure again. After
                ' five retries without a parsed reply, the search stops and reports the last
                ' reply's code.
                If TentaInvioXML = True Then
                    If ttry > 0 Then
                        If NumChiusura > 0 Then
                            NumChiusura -= 1
                        End If
                        ttry -= 1
                    Else
                        GoTo ErroreRicerca
                    End If

                ElseIf NessunFile = False Then
                    ' A successful reply refills the retry budget, and its line is parsed.
                    ttry = 5
                    line = RispostaSingleCMD
                    If line.Length < 10 Then
                        GoTo ErroreRicerca
                    End If

                    ' After the 9-character prefix, the slash-separated fields are: 0 closure
                    ' number, 1 file date as ddmmyy, 2 state, 3 transmission date as ddmmyy or
                    ' blank, 4 transmission id or blank, 5 number of file lines.
                    line = line.Substring(9)
                    elencoLot1 = line.Split("/"c)
                    NumCH = elencoLot1(0)
                    ' A closure number of "0" marks a record with no file. It is flagged through
                    ' Trovato, which keeps it out of the grid even under the "all" filter.
                    If NumCH <> "0" Then
                        ' ddmmyy is shown as dd/mm/20yy: the first two digits, a slash, the next
                        ' two, a slash, then "20" plus the rest.
                        ChiusuraDaAdE = elencoLot1(1).Substring(0, 2) & "/" & elencoLot1(1).Substring(2, 2) & "/20" & elencoLot1(1).Substring(4)
                        StatoTX = "Trasmissione OK"
                        ' State "1" is shown as not transmitted, "2" as exported, and any other
                        ' value as transmitted. The raw value also goes to ListBox3 for
                        ' Button1_Click.
                        If elencoLot1(2) = "1" Then
                            StatoTX = "Non trasmesso"
                        ElseIf elencoLot1(2) = "2" Then
                            StatoTX = "Esportato"
                        End If

                        DataPost = ""
                        If elencoLot1(3).Trim.Length > 0 Then DataPost = elencoLot1(3).Substring(0, 2) & "/" & elencoLot1(3).Substring(2, 2) & "/20" & elencoLot1(3).Substring(4)
                        idTrasm = ""
                        If elencoLot1(4).Trim.Length > 0 Then idTrasm = elencoLot1(4)

                        NumLineeResp = 1
                        If elencoLot1(5).Trim.Length > 0 Then NumLinee = elencoLot1(5)
                        ' A line count above 1 means the closure holds several files, which the
                        ' inner loop below fetches.
                        NumLineeResp = Convert.ToInt32(NumLinee)

                        If NumLineeResp > 1 Then StepsDateInterv = True
                    Else
                        ChiusuraDaAdE = ""
                        DataPost = ""
                        idTrasm = ""
                        StatoTX = ""
                        Trovato = True
                        NumLinee = ""
                        NumLineeResp = 0
                    End If

                    ' DoEvents keeps the form repainting between the blocking sends.
                    My.Application.DoEvents()

                    ' Each filter appends the same row and list items and differs only in its
                    ' test. The tests compare the displayed state text, so they must stay
                    ' identical to the strings set above.
                    If RadioButton3.Checked = True Then
                        'Solo Tutti
                        If Trovato = False Then
                            ListBox1.Items.Add(NumCH)
                            ListBox2.Items.Add(elencoLot1(1))
                            ListBox3.Items.Add(elencoLot1(2))
                            ListBox4.Items.Add(elencoLot1(3))
                            ListBox5.Items.Add(elencoLot1(4))
                            DataGridView1.Rows.Add()
                            DataGridView1.Item(0, NumProgrLot).Value = NumCH
                            DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                            DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                            DataGridView1.Item(3, NumProgrLot).Value = DataPost
                            DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                            NumProgrLot += 1
                        End If

                    ElseIf RadioButton4.Checked = True Then
                        'Solo Trasmessi
                        If StatoTX = "Trasmissione OK" Then
                            ListBox1.Items.Add(NumCH)
                            ListBox2.Items.Add(elencoLot1(1))
                            ListBox3.Items.Add(elencoLot1(2))
                            ListBox4.Items.Add(elencoLot1(3))
                            ListBox5.Items.Add(elencoLot1(4))
                            DataGridView1.Rows.Add()
                            DataGridView1.Item(0, NumProgrLot).Value = NumCH
                            DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                            DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                            DataGridView1.Item(3, NumProgrLot).Value = DataPost
                            DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                            NumProgrLot += 1
                        End If

                    ElseIf RadioButton5.Checked = True Then
                        'Solo non trasmessi
                        If StatoTX = "Non trasmesso" Then
                            ListBox1.Items.Add(NumCH)
                            ListBox2.Items.Add(elencoLot1(1))
                            ListBox3.Items.Add(elencoLot1(2))
                            ListBox4.Items.Add(elencoLot1(3))
                            ListBox5.Items.Add(elencoLot1(4))
                            DataGridView1.Rows.Add()
                            DataGridView1.Item(0, NumProgrLot).Value = NumCH
                            DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                            DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                            DataGridView1.Item(3, NumProgrLot).Value = DataPost
                            DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                            NumProgrLot += 1
                        End If

                    ElseIf RadioButton6.Checked = True Then
                        'Solo Esportati
                        If StatoTX = "Esportato" Then
                            ListBox1.Items.Add(NumCH)
                            ListBox2.Items.Add(elencoLot1(1))
                            ListBox3.Items.Add(elencoLot1(2))
                            ListBox4.Items.Add(elencoLot1(3))
                            ListBox5.Items.Add(elencoLot1(4))
                            DataGridView1.Rows.Add()
                            DataGridView1.Item(0, NumProgrLot).Value = NumCH
                            DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                            DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                            DataGridView1.Item(3, NumProgrLot).Value = DataPost
                            DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                            NumProgrLot += 1
                        End If

                    End If
                    ' ListBox6 gets the file's 1-based position only when a row was just added,
                    ' which keeps it the same length as ListBox1. Position 1 is the first line of
                    ' the closure.
                    If ListBox6.Items.Count < ListBox1.Items.Count Then ListBox6.Items.Add(1)
                End If

                ' Extra lines are fetched only after a parsed first line with a count above 1.
                ' NumCH now holds the closure number taken from the reply.
                If NessunFile = False And StepsDateInterv = True Then
                    ttry = 5
                    ' Inner loop over the remaining lines. It uses the same retry and step-back
                    ' scheme as the outer loop, with a freshly refilled budget.
                    For NumTxLot = 1 To NumLineeResp - 1
                        TentaInvioXML = False
                        Trovato = False

                        ' For a closure with 3 lines, this sends index 1 and then index 2, after
                        ' index 0 was sent above.
                        ActionZ = "z/" & NumCH & "/" & NumTxLot.ToString.Trim & "/4/"

                        If CommType = 2 Then
                            timeout = InviaSingleUDP(ActionZ)
                        ElseIf CommType = 3 Then
                            timeout = InviaSingleTCP(ActionZ)
                        ElseIf CommType = 4 Then
                            timeout = InviaSingleTCP_DCR(ActionZ)
                        End If
                        If timeout = False Then
                            RispLotZ = RispostaSingleCMD.Substring(0, 2)

                            If RispLotZ = "51" Then
                                ' Setting the counter to the line count makes Next step past the
                                ' end, so a "51" stops reading further lines and its reply is not
                                ' parsed.
                                NumTxLot = NumLineeResp
                            Else
                                TentaInvioXML = True
                            End If

                        End If
                        If TentaInvioXML = True Then
                            If ttry > 0 Then
                                ' Stepping NumTxLot back makes Next resend the same line.
                                If NumTxLot > 0 Then
                                    NumTxLot -= 1
                                End If
                                ttry -= 1
                            Else
                                GoTo ErroreRicerca
                            End If

                        ElseIf NumTxLot < NumLineeResp Then
                            ' Later lines reuse the closure number and line count from the first
                            ' line. Only fields 1 to 4 are read from each of them.
                            ttry = 5
                            line = RispostaSingleCMD
                            If line.Length < 10 Then
                                GoTo ErroreRicerca
                            End If
                            line = line.Substring(9)
                            elencoLot1 = line.Split("/"c)

                            ChiusuraDaAdE = elencoLot1(1).Substring(0, 2) & "/" & elencoLot1(1).Substring(2, 2) & "/20" & elencoLot1(1).Substring(4)
                            StatoTX = "Trasmissione OK"
                            If elencoLot1(2) = "1" Then
                                StatoTX = "Non trasmesso"
                            ElseIf elencoLot1(2) = "2" Then
                                StatoTX = "Esportato"
                            End If

                            DataPost = ""
                            If elencoLot1(3).Trim.Length > 0 Then DataPost = elencoLot1(3).Substring(0, 2) & "/" & elencoLot1(3).Substring(2, 2) & "/20" & elencoLot1(3).Substring(4)
                            idTrasm = ""
                            If elencoLot1(4).Trim.Length > 0 Then idTrasm = elencoLot1(4)


                            My.Application.DoEvents()

                            If RadioButton3.Checked = True Then
                                'Solo Tutti
                                If Trovato = False Then
                                    ListBox1.Items.Add(NumCH)
                                    ListBox2.Items.Add(elencoLot1(1))
                                    ListBox3.Items.Add(elencoLot1(2))
                                    ListBox4.Items.Add(elencoLot1(3))
                                    ListBox5.Items.Add(elencoLot1(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1.Item(0, NumProgrLot).Value = NumCH
                                    DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                                    DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                                    DataGridView1.Item(3, NumProgrLot).Value = DataPost
                                    DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                                    NumProgrLot += 1
                                End If

                            ElseIf RadioButton4.Checked = True Then
                                'Solo Trasmessi
                                If StatoTX = "Trasmissione OK" Then
                                    ListBox1.Items.Add(NumCH)
                                    ListBox2.Items.Add(elencoLot1(1))
                                    ListBox3.Items.Add(elencoLot1(2))
                                    ListBox4.Items.Add(elencoLot1(3))
                                    ListBox5.Items.Add(elencoLot1(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1.Item(0, NumProgrLot).Value = NumCH
                                    DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                                    DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                                    DataGridView1.Item(3, NumProgrLot).Value = DataPost
                                    DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                                    NumProgrLot += 1
                                End If

                            ElseIf RadioButton5.Checked = True Then
                                'Solo non trasmessi
                                If StatoTX = "Non trasmesso" Then
                                    ListBox1.Items.Add(NumCH)
                                    ListBox2.Items.Add(elencoLot1(1))
                                    ListBox3.Items.Add(elencoLot1(2))
                                    ListBox4.Items.Add(elencoLot1(3))
                                    ListBox5.Items.Add(elencoLot1(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1.Item(0, NumProgrLot).Value = NumCH
                                    DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                                    DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                                    DataGridView1.Item(3, NumProgrLot).Value = DataPost
                                    DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                                    NumProgrLot += 1
                                End If

                            ElseIf RadioButton6.Checked = True Then
                                'Solo Esportati
                                If StatoTX = "Esportato" Then
                                    ListBox1.Items.Add(NumCH)
                                    ListBox2.Items.Add(elencoLot1(1))
                                    ListBox3.Items.Add(elencoLot1(2))
                                    ListBox4.Items.Add(elencoLot1(3))
                                    ListBox5.Items.Add(elencoLot1(4))
                                    DataGridView1.Rows.Add()
                                    DataGridView1.Item(0, NumProgrLot).Value = NumCH
                                    DataGridView1.Item(1, NumProgrLot).Value = ChiusuraDaAdE
                                    DataGridView1.Item(2, NumProgrLot).Value = StatoTX
                                    DataGridView1.Item(3, NumProgrLot).Value = DataPost
                                    DataGridView1.Item(4, NumProgrLot).Value = idTrasm
                                    NumProgrLot += 1
                                End If

                            End If
                            ' Line index k (0-based) is stored as position k + 1, matching the 1
                            ' stored for the first line.
                            If ListBox6.Items.Count < ListBox1.Items.Count Then ListBox6.Items.Add(NumTxLot + 1)
                        End If

                    Next

                End If

            Next
        Catch ex As Exception
            ' Any exception while parsing or filling, such as a reply with too few fields, ends
            ' the search at ErroreRicerca. Rows already added stay in the grid and lists.
            GoTo ErroreRicerca
        End Try

        ' Label5 shows how many files were listed.
        Label5.Text = ListBox1.Items.Count.ToString.Trim

        Me.Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False
        ' The success message appears even when nothing was found; only its text depends on
        ' whether ListBox1 has items.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        If ListBox1.Items.Count > 0 Then
            MsgBox("ATTENZIONE!! Ricerca file Lotteria per Azzeramento eseguita con successo. I file Lotteria trovati sono state inseriti nell'elenco.", MsgBoxStyle.Exclamation, "Avviso")
        Else
            MsgBox("ATTENZIONE!! Ricerca file Lotteria per Azzeramento eseguita con successo. Nessuna file Lotteria trovato per la selezione inserita.", MsgBoxStyle.Exclamation, "Avviso")
        End If

        If BloccaAudio = False Then My.Computer.Audio.Stop()
        Exit Sub

' A reply of exactly two characters is a device code from a sender and is decoded for the message.
' An empty or longer reply gets the generic message.
ErroreRicerca:
        Me.Cursor = Cursors.Default
        Label5.Text = ""
        Label222.Text = ""
        Panel23.Visible = False
        If RispostaSingleCMD.Length <> 2 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta file Lotteria per Azzeramento non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        Else
            ' DammiPostaction fills MsgCodice and MsgDescrizione; a "59" reply is shown as code
            ' 89.
            DammiPostaction(RispostaSingleCMD)
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta file Lotteria per Azzeramento non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

    End Sub

    ''' <summary>
    ''' Decodes a hex reply code into MsgCodice, its decimal value as text, and MsgDescrizione. "2C"
    ''' becomes 44, paper end, and "1A" becomes 26, printer busy. For codes 103 to 120, the text
    ''' depends on whether Modello contains HYDRA and, for 113 to 120, AURA. A code with no case,
    ''' such as 129 to 149 or anything above 176, gives "Codice non riconosciuto". cNum must be
    ''' valid hex, or Convert throws.
    ''' </summary>
    Private Sub DammiPostaction(cNum As String)
        ' Parsed in base 16: "51" is 81, "52" is 82, "53" is 83 and "59" is 89.
        Dim Codice As Long = Convert.ToInt32(cNum, 16)
        Dim Descrizione As String = ""
        Dim tipoerr As Integer = 0
        Select Case Codice
            Case 0
                Descrizione = "Comando Elaborato correttamente"
                tipoerr = 0
            Case 1
                Descrizione = "Campi del comando insufficienti"
                tipoerr = 2
            Case 2
                Descrizione = "Presente campo comando in eccesso o troppo lungo"
                tipoerr = 2
            Case 3
                Descrizione = "Campo del comando troppo corto"
                tipoerr = 2
            Case 4
                Descrizione = "Controllare i campi del comando"
                tipoerr = 2
            Case 5
                Descrizione = "Controllare i campi del comando"
                tipoerr = 2
            Case 6
                Descrizione = "Comando non supportato"
                tipoerr = 2
            Case 7
                Descrizione = "Il PLU non esiste"
                tipoerr = 2
            Case 8
                Descrizione = "Il reparto non esiste"
                tipoerr = 2
            Case 9
                Descrizione = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                tipoerr = 2
            Case 10
                Descrizione = "Numero operatore inesistente"
                tipoerr = 2
            Case 11
                Descrizione = "Password operatore errata"
                tipoerr = 2
            Case 12
                Descrizione = "Pagamento inesistente"
                tipoerr = 2
            Case 13
                Descrizione = "Il record fiscale richiesto non esiste"
                tipoerr = 2
            Case 14
                Descrizione = "Il tipo di record fiscale richiesto non esiste"
                tipoerr = 2
            Case 15
                Descrizione = "Tipo di stampa errata"
                tipoerr = 2
            Case 16
                Descrizione = "Giornata aperta, effettuare azzeramento Z1"
                tipoerr = 2
            Case 17
                Descrizione = "Rimuovere prima i jumper"
                tipoerr = 2
            Case 18
                Descrizione = "Data-Ora errata"
                tipoerr = 2
            Case 19
                Descrizione = "CAN NOT PERFORM SALES"
                tipoerr = 2
            Case 20
                Descrizione = "Documento fiscale aperto, chiudere documento."
                tipoerr = 2
            Case 21
                Descrizione = "Pagamento non valido"
                tipoerr = 2
            Case 22
                Descrizione = "Entrate - Prelievi in corso"
                tipoerr = 2
            Case 23
                Descrizione = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                tipoerr = 2
            Case 24
                Descrizione = "Errore prezzo"
                tipoerr = 2
            Case 25
                Descrizione = "Protocollo ONLINE attivo"
                tipoerr = 2
            Case 26
                Descrizione = "Stampante Busy, reinviare il comando"
                tipoerr = 1
            Case 27
                Descrizione = "Operazione di vendita non valida"
                tipoerr = 9
            Case 28
                Descrizione = "Sconto - Aumento non valido"
                tipoerr = 2
            Case 29
                Descrizione = "Raggiunto limite massimo Programmazione Intestazioni documento"
                tipoerr = 9
            Case 30
                Descrizione = "Un report utente risulta aperto"
                tipoerr = 2
            Case 31
                Descrizione = "Un report utente risulta aperto"
                tipoerr = 2
            Case 32
                Descrizione = "La memoria fiscale non ha transazioni"
                tipoerr = 2
            Case 33
                Descrizione = "Numero Sconto-Aumento non valido"
                tipoerr = 2
            Case 34
                Descrizione = "Raggiunto limite massimo PLU registrabili"
                tipoerr = 2
            Case 35
                Descrizione = "Errore nell'invio dei dati BMP"
                tipoerr = 2
            Case 36
                Descrizione = "Il numero di indice del BMP non esiste"
                tipoerr = 2
            Case 37
                Descrizione = "Numero categoria inesistente"
                tipoerr = 2
            Case 38
                Descrizione = "Indice ID della stampante errato"
                tipoerr = 2
            Case 39
                Descrizione = "Tipo di stampa errato"
                tipoerr = 2
            Case 40
                Descrizione = "Indice ID unita errato"
                tipoerr = 2
            Case 41
                Descrizione = "Impossibile effettuare ulteriori vendite"
                tipoerr = 2
            Case 42
                Descrizione = "Errore tastiera - Tastiera scollegata"
                tipoerr = 9
            Case 43
                Descrizione = "Problema batteria tampone"
                tipoerr = 9
            Case 44
                Descrizione = "Carta finita"
                tipoerr = 4
            Case 45
                Descrizione = "Errore taglierina"
                tipoerr = 9
            Case 46
                Descrizione = "Stampante scollegata"
                tipoerr = 9
            Case 47
                Descrizione = "Stampante surriscaldata"
                tipoerr = 9
            Case 48
                Descrizione = "Memoria fiscale scollegata"
                tipoerr = 9
            Case 49
                Descrizione = "Fatal error"
                tipoerr = 9
            Case 50
                Descrizione = "Jumper ancora inseriti. Rimuovere jumper"
                tipoerr = 9
            Case 51
                Descrizione = "Sportello rotolo carta aperto"
                tipoerr = 4
            Case 52
                Descrizione = "Raggiunto limite massimo aliquote IVA programmabili"
                tipoerr = 9
            Case 53
                Descrizione = "Nessun altra linea"
                tipoerr = 2
            Case 54
                Descrizione = "RT nel menu - premere CL su tastiera"
                tipoerr = 4
            Case 55
                Descrizione = "Nessun Ticket di sconto"
                tipoerr = 2
            Case 56
                Descrizione = "Non supportato"
                tipoerr = 2
            Case 57
                Descrizione = "Accesso non consentito per attuale operatore"
                tipoerr = 2
            Case 58
                Descrizione = "Baud Rate errato"
                tipoerr = 2
            Case 59
                Descrizione = "PLU non attivo"
                tipoerr = 2
            Case 60
                Descrizione = "Memoria Fiscale esaurita"
                tipoerr = 9
            Case 61
                Descrizione = "Valore troppo grande"
                tipoerr = 2
            Case 62
                Descrizione = "Parametro di somma o eliminazione non valido"
                tipoerr = 2
            Case 63
                Descrizione = "Dipartimento non attivo"
                tipoerr = 2
            Case 64
                Descrizione = "Impossibile aprire il cassetto"
                tipoerr = 2
            Case 65
                Descrizione = "Nessuna ricevuta aperta"
                tipoerr = 2
            Case 66
                Descrizione = "Errore nei report SD"
                tipoerr = 2
            Case 67
                Descrizione = "Limite di sconto o markup superato."
                tipoerr = 2
            Case 68
                Descrizione = "Zero sconto o markup"
                tipoerr = 2
            Case 69
                Descrizione = "Descrizione vuota"
                tipoerr = 2
            Case 70
                Descrizione = "Codice chiave errato"
                tipoerr = 2
            Case 71
                Descrizione = "Errore in indice del Cliente"
                tipoerr = 2
            Case 72
                Descrizione = "Codice Cliente errato"
                tipoerr = 2
            Case 73
                Descrizione = "Bonus fuori limite"
                tipoerr = 2
            Case 74
                Descrizione = "Indice di link promozione errata"
                tipoerr = 2
            Case 75
                Descrizione = "PAROLA NON AMMESSA (TOTALE)"
                tipoerr = 2
            Case 76
                Descrizione = "Errore nei dati del codice a barre"
                tipoerr = 2
            Case 77
                Descrizione = "Modifica non consentita per il tipo di pagamento"
                tipoerr = 2
            Case 78
                Descrizione = "Inserire importo del pagamento"
                tipoerr = 2
            Case 79
                Descrizione = "Stesse righe di intestazione"
                tipoerr = 2
            Case 80
                Descrizione = "Nel messaggio di errore"
                tipoerr = 4
            Case 81
                Descrizione = "Dati SD non trovati"
                tipoerr = 2
            Case 82
                Descrizione = "Non ci sono altri dati da leggere da SD"
                tipoerr = 2
            Case 83
                Descrizione = "Impostare il limite per leggere i dati SD"
                tipoerr = 2
            Case 84
                Descrizione = "Totale scontrino negativo"
                tipoerr = 2
            Case 85
                Descrizione = "Importo di vendita della ricevuta superato"
                tipoerr = 2
            Case 86
                Descrizione = "Importo delle vendite giornaliere superato"
                tipoerr = 2
            Case 87
                Descrizione = "SD piena"
                tipoerr = 9
            Case 88
                Descrizione = "SD vecchia"
                tipoerr = 9
            Case 89
                Descrizione = "Fuori limite SD"
                tipoerr = 9
            Case 90
                Descrizione = "Problema su Comm. fiscale"
                tipoerr = 9
            Case 91
                Descrizione = "Al momento impossibile inviare e-mail"
                tipoerr = 4
            Case 92
                Descrizione = "Un report EJ gia in esecuzione"
                tipoerr = 4
            Case 93
                Descrizione = "Un report di Memoria Fiscale gia in esecuzione"
                tipoerr = 4
            Case 94
                Descrizione = "Scontrino gia aperto da tastiera"
                tipoerr = 4
            Case 95
                Descrizione = "In trasferimento Electronic Journal"
                tipoerr = 4
            Case 96
                Descrizione = "Non è possibile trasferire pagamento"
                tipoerr = 3
            Case 97
                Descrizione = "Display Disconnesso"
                tipoerr = 4
            Case 98
                Descrizione = "Disconnessione DGFE"
                tipoerr = 4
            Case 99
                Descrizione = "Errore Batteria"
                tipoerr = 4
            Case 100
                Descrizione = "Totale documento a zero"
                tipoerr = 4
            Case 101
                Descrizione = "In esecuzione comando FTP"
                tipoerr = 4
            Case 102
                Descrizione = "Tipo di pagamento del credito"
                tipoerr = 2
            Case 103
                ' ToUpper makes the model match case-insensitive, so "Hydra" and "HYDRA" both take
                ' this branch.
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Errore Numero di Indice del Bonus"
                    tipoerr = 2
                Else
                    Descrizione = "Numero di Fattura non valido"
                    tipoerr = 2
                End If
            Case 104
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Nessun altro Cliente"
                    tipoerr = 2
                Else
                    Descrizione = "Numero massimo Fattura"
                    tipoerr = 2
                End If
            Case 105
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Cliente in black list"
                    tipoerr = 2
                Else
                    Descrizione = "Testo Fattura errato"
                    tipoerr = 2
                End If
            Case 106
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Selezionare prima il Cliente"
                    tipoerr = 2
                Else
                    Descrizione = "Ethernet disattivo"
                    tipoerr = 2
                End If
            Case 107
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Credito non consentito per il Cliente selezionato"
                    tipoerr = 2
                Else
                    Descrizione = "ECR in modalita trasferimento"
                    tipoerr = 2
                End If
            Case 108
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Limite di credito del cliente superato"
                    tipoerr = 2
                Else
                    Descrizione = "Impossibile aprire Annullamento"
                    tipoerr = 2
                End If
            Case 109
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Numero di Fattura non valido"
                    tipoerr = 2
                Else
                    Descrizione = "Impossibile aprire Reso Merce"
                    tipoerr = 2
                End If
            Case 110
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Numero massimo Fattura"
                    tipoerr = 2
                Else
                    Descrizione = "ECR disattivato"
                    tipoerr = 2
                End If
            Case 111
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "In batch procedura aggiornamento cliente"
                    tipoerr = 2
                Else
                    Descrizione = "CERTIFICATO DISPOSITIVO scaduto"
                    tipoerr = 9
                End If
            Case 112
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Massimo totale giornaliero"
                    tipoerr = 2
                Else
                    Descrizione = "Risposta stato RT PERIODO INATTIVO"
                    tipoerr = 4
                End If
            Case 113
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Testo Fattura errato"
                    tipoerr = 2
                Else
                    ' For 113 to 120, a model that is neither HYDRA nor AURA gets the text AURA
                    ' uses for the code one lower. For example, 114 here reads like 113 on AURA.
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Serial Number errato"
                        tipoerr = 4
                    Else
                        Descrizione = "Codice errato per abilitare la funzionalita RT"
                        tipoerr = 4
                    End If
                End If
            Case 114
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Ethernet disattivo"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                        tipoerr = 2
                    Else
                        Descrizione = "Serial Number errato"
                        tipoerr = 4
                    End If
                End If
            Case 115
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "ECR in modalita trasferimento"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                        tipoerr = 2
                    Else
                        Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                        tipoerr = 2
                    End If
                End If
            Case 116
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Impossibile aprire Annullamento"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Il totale Reso Merce supera il max consentito"
                        tipoerr = 2
                    Else
                        Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                        tipoerr = 2
                    End If
                End If
            Case 117
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Impossibile aprire Reso Merce"
                    tipoerr = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Reso Merce o Annullo importo errato"
                        tipoerr = 2
                    Else
                        Descrizione = "Il totale Reso Merce supera il max consentito"
                        tipoerr = 2
                    End If
                End If
            Case 118
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "ECR disattivato"
                    tipoerr = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        tipoerr = 2
                    Else
                        Descrizione = "Reso Merce o Annullo importo errato"
                        tipoerr = 2
                    End If
                End If
            Case 119
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "CERTIFICATO DISPOSITIVO scaduto"
                    tipoerr = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        tipoerr = 2
                    Else
                        Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        tipoerr = 2
                    End If
                End If
            Case 120
                If Modello.ToUpper.Contains("HYDRA") Then
                    Descrizione = "Risposta stato RT PERIODO INATTIVO"
                    tipoerr = 4
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Descrizione = "Codice non riconosciuto"
                        tipoerr = 2
                    Else
                        Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        tipoerr = 2
                    End If
                End If
            ' Codes 121 to 128 and 150 to 176 mean the same thing for every model.
            Case 121
                Descrizione = "Codice errato per abilitare la funzionalita RT"
                tipoerr = 4
            Case 122
                Descrizione = "Serial Number errato"
                tipoerr = 4
            Case 123
                Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                tipoerr = 2
            Case 124
                Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                tipoerr = 2
            Case 125
                Descrizione = "Il totale Reso Merce supera il max consentito"
                tipoerr = 2
            Case 126
                Descrizione = "Reso Merce o Annullo importo errato"
                tipoerr = 2
            Case 127
                Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                tipoerr = 2
            Case 128
                Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                tipoerr = 2

            Case 150
                Descrizione = "Errore Numero di Indice del Bonus"
                tipoerr = 2
            Case 151
                Descrizione = "Nessun altro Cliente"
                tipoerr = 2
            Case 152
                Descrizione = "Cliente in black list"
                tipoerr = 2
            Case 153
                Descrizione = "Selezionare prima il Cliente"
                tipoerr = 2
            Case 154
                Descrizione = "Credito non consentito per il Cliente selezionato"
                tipoerr = 2
            Case 155
                Descrizione = "Limite di credito del cliente superato"
                tipoerr = 2
            Case 156
                Descrizione = "Numero di Fattura non valido"
                tipoerr = 2
            Case 157
                Descrizione = "Numero massimo Fattura"
                tipoerr = 2
            Case 158
                Descrizione = "In batch procedura aggiornamento cliente"
                tipoerr = 2
            Case 159
                Descrizione = "Massimo totale giornaliero"
                tipoerr = 2
            Case 160
                Descrizione = "Testo Fattura errato"
                tipoerr = 2
            Case 161
                Descrizione = "Ethernet disattivo"
                tipoerr = 2
            Case 162
                Descrizione = "ECR in modalita trasferimento"
                tipoerr = 2
            Case 163
                Descrizione = "Impossibile aprire Annullamento"
                tipoerr = 2
            Case 164
                Descrizione = "Impossibile aprire Reso Merce"
                tipoerr = 2
            Case 165
                Descrizione = "ECR disattivato"
                tipoerr = 9
            Case 166
                Descrizione = "CERTIFICATO DISPOSITIVO scaduto"
                tipoerr = 9
            Case 167
                Descrizione = "Risposta stato RT PERIODO INATTIVO"
                tipoerr = 4
            Case 168
                Descrizione = "Codice errato per abilitare la funzionalita RT"
                tipoerr = 4
            Case 169
                Descrizione = "Serial Number errato"
                tipoerr = 4
            Case 170
                Descrizione = "Scontrino gia in Reso Merce o gia Annullato"
                tipoerr = 2
            Case 171
                Descrizione = "Scontrino non presente per Reso Merce o Annullo"
                tipoerr = 2
            Case 172
                Descrizione = "Il totale Reso Merce supera il max consentito"
                tipoerr = 2
            Case 173
                Descrizione = "Reso Merce o Annullo importo errato"
                tipoerr = 2
            Case 174
                Descrizione = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                tipoerr = 2
            Case 175
                Descrizione = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                tipoerr = 2
            Case 176
                Descrizione = "Indice POS inesistente"
                tipoerr = 2

            Case Else
                Descrizione = "Codice non riconosciuto"
                tipoerr = 2
        End Select
        ' MsgCodice is decimal, so the search error message shows 89, not "59".
        MsgCodice = Codice.ToString.Trim
        MsgDescrizione = Descrizione
    End Sub

    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Close raises FormClosing, which releases the connection and shows Main again.
        Close()
    End Sub

    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    Private Sub PictureBox4_Click(sender As Object, e As EventArgs) Handles PictureBox4.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Opens the documentation form with DocuSele 9 and SeleDocumento 1 and hides this one.
        ' Hide does not raise FormClosing, so the connection stays open.
        DocuSele = 9
        SeleDocumento = 1
        Documentazione.Show()
        Hide()
    End Sub

    ''' <summary>
    ''' Writes the grid, as currently filtered, to a semicolon-separated CSV with a header row,
    ''' after the user picks a file. Button6 stays highlighted from the click onward. Only an empty
    ''' list resets the highlight before stopping.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        TastoSeloTX = 2

        SettaColoreTastiTX()

        If ListBox1.Items.Count = 0 Then

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessun file Lotteria è presente nell'Elenco delle file Lotteria per Azzeramento!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If


        Dim Path As String
        Path = ""
        ' An empty InitialDirectory leaves the dialog in its default folder; cancelling the dialog
        ' ends the Sub without writing.
        SaveFileDialog1.InitialDirectory = Path
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "File CSV|*.csv"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            Path = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If

        If Path = "" Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        Label222.Text = "Esportazione Elenco su file CSV..."
        Panel23.Visible = True
        Dim Elemento As Integer = 0
        Dim Did As String = ""
        Dim Aa As String = ""
        Dim Mm As String = ""
        Dim Gg As String = ""
        Dim Zz As String = ""
        Dim ChiusuraRX As Integer
        Dim Errore As Boolean = False
        ' The header and every row end with ";" followed by CRLF. Rows follow the grid order, one
        ' per grid row.
        Dim fileLista As String = "AZZERAMENTO;DATA FILE LOTTERIA;STATO TRASMISSIONE;DATA TRASMISSIONE;ID TRASMISSIONE;" & Chr(13) & Chr(10)
        Try
            ' Column 0 goes through Int32 so leading zeros are dropped: "0012" is written as 12. A
            ' cell without a value throws, and the whole export is then reported as failed.
            For Elemento = 0 To DataGridView1.Rows.Count - 1
                Did = DataGridView1.Item(0, Elemento).Value.ToString.Trim
                If Did.Length > 0 Then
                    ChiusuraRX = Convert.ToInt32(Did)
                    Did = ChiusuraRX.ToString.Trim
                End If
                Aa = DataGridView1.Item(1, Elemento).Value.ToString.Trim
                Mm = DataGridView1.Item(2, Elemento).Value.ToString.Trim
                Gg = DataGridView1.Item(3, Elemento).Value.ToString.Trim
                Zz = DataGridView1.Item(4, Elemento).Value.ToString.Trim
                fileLista += Did & ";" & Aa & ";" & Mm & ";" & Gg & ";" & Zz & ";" & Chr(13) & Chr(10)
            Next
            If fileLista.Length > 0 Then
                ' Append False overwrites an existing file. The StreamWriter writes UTF-8 by
                ' default.
                Using writer As New StreamWriter(Path, False)
                    writer.Write(fileLista)
                    writer.Close()
                End Using
            End If
        Catch ex As Exception
            Errore = True
        End Try

        Me.Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False
        If Errore = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Elenco File Lotteria salvato con successo in file CSV.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        Else
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Errore nel salvataggio su file CSV dell'elenco dei File Lotteria!", MsgBoxStyle.Critical, "Errore")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        TastoSeloTX = 1
        SettaColoreTastiTX()


        If ListBox1.Items.Count = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessun File Lotteria è presente nell'Elenco dei File Lotteria per Azzeramento!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        Else
            ' This row index is used directly into ListBox1–6, which were filled in the same order
            ' as the grid rows.
            Dim el As Integer = DataGridView1.CurrentRow.Index
            If el < 0 Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Selezionare il file Lotteria nell'elemco per l'acquisizione dell'XML DCL10!", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                TastoSeloTX = 0
                SettaColoreTastiTX()
                DataGridView1.Focus()
                Exit Sub
            End If
            ' The closure number is taken from ListBox1 at the grid row index and normalized
            ' through Int32, so the command and file names carry no leading zeros.
            Dim chiusuraRX As String = ListBox1.Items(el).ToString.Trim
            If chiusuraRX.Length > 0 Then
                Dim ChRX As Integer = Convert.ToInt32(chiusuraRX)
                chiusuraRX = ChRX.ToString.Trim
            End If

            Dim DataLotteria As String = DataGridView1.Item(1, el).Value.ToString.Trim
            Dim ChisFiscale As String = ""
            ' The grid holds the date as dd/mm/yyyy: "15/01/2024" gives "2024-01-15".
            If DataLotteria.Length = 10 Then

                ChisFiscale = DataLotteria.Substring(6, 4) & "-" & DataLotteria.Substring(3, 2) & "-" & DataLotteria.Substring(0, 2)
            End If

            Dim segno As String = ListBox3.Items(el).ToString.Trim
            ' Column 3 holds the transmission date as dd/mm/yyyy or blank. A blank date leaves
            ' DataFiscale empty, and it then appears empty in the response file name.
            Dim DataTx As String = DataGridView1.Item(3, el).Value.ToString.Trim
            Dim DataFiscale As String = ""
            If DataTx.Length = 10 Then
                DataFiscale = DataTx.Substring(6, 4) & "-" & DataTx.Substring(3, 2) & "-" & DataTx.Substring(0, 2)
            End If

            Dim IdTx As String = ""

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
            ' 4 + 48 + 256 gives Yes and No buttons, an exclamation icon, and No as the default
            ' button.
            Dim ris = MsgBox("ATTENZIONE!! E' richiesta la lettura e il salvataggio del file XML DCL10 del file Lotteria selezionato per l'Azzeramento " & chiusuraRX & ". Si conferma la richiesta?", CType(4 + 48 + 256, MsgBoxStyle), "Richiesta di Conferma")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            If ris = MsgBoxResult.No Then
                TastoSeloTX = 0
                SettaColoreTastiTX()
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            Label222.Text = "Lettura file Lotteria XML DCL10 in corso. Attendere..."
            Panel23.Visible = True
            My.Application.DoEvents()


            ' Folder creation errors are ignored. A later write into a missing folder fails and is
            ' reported through ErrSalva.
            If Not System.IO.Directory.Exists(AppPath & "\XML_Lotteria\" & Matricola) Then
                Try
                    System.IO.Directory.CreateDirectory(AppPath & "\XML_Lotteria\" & Matricola)
                Catch ex As Exception

                End Try
            End If


            ' FileBase64 and ListaFile run in parallel: slot i holds the base64 text and the type
            ' tag of the i-th distinct file name received. Slots 0 to 19 are cleared and searched.
            Dim FileBase64(20) As String
            Dim index As Integer = 0
            Dim ListaFile(20) As String
            For index = 0 To 19
                FileBase64(index) = ""
                ListaFile(index) = ""
            Next
            ' NumLottR is the file's position among all files of its closure, whatever the filter.
            Dim NumLottR As Integer = ListBox6.Items(el)
            Dim TipoAzzeramento As String = ""

            ' The tag is a state letter plus the two-digit position: state "0" with position 2
            ' gives "S02", "1" gives a P tag, and "2" an X tag. It must match the tags built while
            ' receiving below, or no slot is found.
            If segno = "0" Then
                TipoAzzeramento = "S" & NumLottR.ToString.Trim.PadLeft(2, "0")
            ElseIf segno = "1" Then
                TipoAzzeramento = "P" & NumLottR.ToString.Trim.PadLeft(2, "0")
            ElseIf segno = "2" Then
                TipoAzzeramento = "X" & NumLottR.ToString.Trim.PadLeft(2, "0")
            End If

            Dim Messaggio As String = ""
            Dim indSep As Integer = 0
            Dim NumFileStr As String = ""
            Dim esito As Boolean = False
            ' The closure number is sent twice, as both ends of the range.
            Dim Comando As String = ",/101/0/1/" & chiusuraRX & "/" & chiusuraRX & "/"
            Dim NumFile As Integer = 0
            Dim CodiceRisp As String = ""
            Dim Dati As String = ""
            Dim BufferRX As String = ""

            If CommType = 2 Then
                esito = InviaSingleUDP(Comando)
            ElseIf CommType = 3 Then
                esito = InviaSingleTCP(Comando)
            ElseIf CommType = 4 Then
                esito = InviaSingleTCP_DCR(Comando)
            End If
            CodiceRisp = RispostaSingleCMD
            ' Only the first two characters are kept for the checks below, whether the reply is a
            ' full text or a bare code.
            If CodiceRisp.Length > 2 Then CodiceRisp = CodiceRisp.Substring(0, 2)

            If esito = False Then
                Me.Cursor = Cursors.Default
                Label222.Text = ""
                Panel23.Visible = False
                ' "51" means no lottery file for the closure and "59" a wrong search range.
                ' Anything else gets a generic retry message.
                If CodiceRisp = "51" Then
                    Messaggio = "Attenzione!! Nessun file Lotteria per l'Azzeramento " & chiusuraRX & "!"
                ElseIf CodiceRisp = "59" Then
                    Messaggio = "Attenzione!! Errore di impostazione del range di ricerca!"
                Else
                    Messaggio = "Attenzione!! Richiesta del file XML DCL10 non riuscita! Si prega di riprovare..."
                End If
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                MsgBox(Messaggio, MsgBoxStyle.Exclamation, "Errore")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Exit Sub
            End If

            ' The first field after the 9-character prefix is the file count. A blank field counts
            ' as 1. A reply with no slash leaves the count at 0, which is reported as no file.
            If CodiceRisp = "00" Then
                Dati = RispostaSingleCMD.Substring(9)
                indSep = Dati.IndexOf("/")
                If indSep > -1 Then
                    NumFileStr = Dati.Substring(0, indSep).Trim
                    NumFile = 1
                    If NumFileStr.Length > 0 Then NumFile = Convert.ToInt32(NumFileStr)
                End If
            End If

            If NumFile = 0 Then
                Me.Cursor = Cursors.Default
                Label222.Text = ""
                Panel23.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                MsgBox("Attenzione!! Nessun file Lotteria per l'Azzeramento " & chiusuraRX & "!", MsgBoxStyle.Exclamation, "Errore")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Exit Sub
            End If

            'Lettura delle parti dei file XML in Base64
            Comando = "*/"
            ' Continua is cleared only on "52". Every error leaves the Sub directly from inside
            ' the loop.
            Dim Continua As Boolean = True
            Dim Base64 As String = ""
            Dim Resto As Integer = 0
            Dim NomeFileRX As String = ""
            Dim ParteNum As String = ""
            Dim NomeFilePrec As String = ""
            Dim IndFile As Integer = 0
            Dim IndTX As Integer = 0
            ' -1 means no response file has been matched; it gates the second write below.
            Dim IndEsito As Integer = -1
            Dim TipoEsito As String = ""
            Dim IndLista As Integer = 0
            Dim NomeFileEsito As String = ""
            Dim NomeFileXML As String = ""
            ' ProgrFile numbers S, P and X files together in arrival order, while ProgrEsito
            ' numbers R files separately. Both start at 1, matching the positions stored in
            ' ListBox6.
            Dim ProgrFile As Integer = 1
            Dim ProgrEsito As Integer = 1
            Dim BytesFile() As Byte
            Dim FilePathXML, FilePathEsito As String
            Dim ErrSalva, ErrSalvaEsito As Boolean

            Do While Continua
                If CommType = 2 Then
                    esito = InviaSingleUDP(Comando)
                ElseIf CommType = 3 Then
                    esito = InviaSingleTCP(Comando)
                ElseIf CommType = 4 Then
                    esito = InviaSingleTCP_DCR(Comando)
                End If
                CodiceRisp = RispostaSingleCMD
                If CodiceRisp.Length > 2 Then CodiceRisp = CodiceRisp.Substring(0, 2)

                If esito = False Or CodiceRisp = "52" Then
                    ' "52" is how the stream ends: a failed call when ModelloNewFW is True, a
                    ' successful one on older firmware.
                    If CodiceRisp = "52" Then
                        'Fine dati: salvataggio dei file
                        For index = 0 To 19
                            ' Finds the slot tagged like the selected row. If no tag matches,
                            ' IndTX keeps its initial 0.
                            If ListaFile(index) = TipoAzzeramento Then
                                IndTX = index
                                Exit For
                            End If
                        Next
                        ' Only a transmitted file (S) has a response: its tag with S replaced by
                        ' R. So "S02" looks for "R02", the second response file received.
                        If TipoAzzeramento.Contains("S") Then
                            TipoEsito = TipoAzzeramento.Replace("S", "R")
                            For index = 0 To 19
                                If ListaFile(index) = TipoEsito Then
                                    IndEsito = index
                                    Exit For
                                End If
                            Next
                        End If

                        Base64 = FileBase64(IndTX)
                        If Base64.Length > 0 Then
                            ' The chunks use the URL-safe base64 alphabet. "-" and "_" are mapped
                            ' back to "+" and "/", then "=" padding brings the length to a
                            ' multiple of 4. A length of 10 leaves remainder 2 and gets "==".
                            ' FromBase64String needs both steps.
                            Base64 = Base64.Replace("-", "+")
                            Base64 = Base64.Replace("_", "/")
                            Resto = Base64.Length Mod 4
                            If Resto = 1 Then
                                Base64 &= "==="
                            ElseIf Resto = 2 Then
                                Base64 &= "=="
                            ElseIf Resto = 3 Then
                                Base64 &= "="
                            End If
                            BytesFile = Convert.FromBase64String(Base64)
                            ' The file name holds the closure, the two-digit position, a state
                            ' marker (_TX_ for S, _NOTX_ for P, none for X) and the file date as
                            ' yyyy-mm-dd. Closure 12 with tag S02 gives
                            ' lotteria_DCL10_12_02_TX_<yyyy-mm-dd>.xml.
                            If TipoAzzeramento.Contains("S") Then
                                NomeFileXML = "lotteria_DCL10_" & chiusuraRX & "_" & TipoAzzeramento.Substring(1) & "_TX_" & ChisFiscale & ".xml"
                            ElseIf TipoAzzeramento.Contains("P") Then
                                NomeFileXML = "lotteria_DCL10_" & chiusuraRX & "_" & TipoAzzeramento.Substring(1) & "_NOTX_" & ChisFiscale & ".xml"
                            ElseIf TipoAzzeramento.Contains("X") Then
                                NomeFileXML = "lotteria_DCL10_" & chiusuraRX & "_" & TipoAzzeramento.Substring(1) & "_" & ChisFiscale & ".xml"
                            End If
                            FilePathXML = Path.Combine(AppPath & "\XML_Lotteria\" & Matricola, NomeFileXML)
                            ErrSalva = False
                            Try
                                ' WriteAllBytes overwrites a file of the same name. A failure only
                                ' sets ErrSalva, which selects the final message.
                                File.WriteAllBytes(FilePathXML, BytesFile)
                            Catch ex As Exception
                                ErrSalva = True
                            End Try
                        End If

                        If TipoAzzeramento.Contains("S") And IndEsito > -1 Then
                            Base64 = FileBase64(IndEsito)
                            If Base64.Length > 0 Then
                                Base64 = Base64.Replace("-", "+")
                                Base64 = Base64.Replace("_", "/")
                                Resto = Base64.Length Mod 4
                                If Resto = 1 Then
                                    Base64 &= "==="
                                ElseIf Resto = 2 Then
                                    Base64 &= "=="
                                ElseIf Resto = 3 Then
                                    Base64 &= "="
                                End If
                                BytesFile = Convert.FromBase64String(Base64)
                                ' The response file carries the transmission date from DataFiscale
                                ' instead of the file date.
                                NomeFileEsito = "lotteria_DCL10_" & chiusuraRX & "_" & TipoEsito.Substring(1) & "_Esito_" & DataFiscale & ".xml"
                                FilePathEsito = Path.Combine(AppPath & "\XML_Lotteria\" & Matricola, NomeFileEsito)
                                ErrSalvaEsito = False
                                Try
                                    File.WriteAllBytes(FilePathEsito, BytesFile)
                                Catch ex As Exception
                                    ErrSalvaEsito = True
                                End Try
                            End If
                        End If
                        Continua = False
                    Else
                        ' A failed call with any code other than "52" aborts, and the chunks
                        ' already received are discarded.
                        Me.Cursor = Cursors.Default
                        Label222.Text = ""
                        Panel23.Visible = False
                        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                        MsgBox("Attenzione!! Richiesta del file XML DCL10 non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Errore")
                        If BloccaAudio = False Then My.Computer.Audio.Stop()
                        Exit Sub
                    End If
                Else
                    If CodiceRisp = "00" Then
                        ' Each "00" reply carries, after the prefix, the file name, a part number
                        ' and a base64 chunk, separated by slashes. The chunk is taken up to the
                        ' next slash, or to the end when none follows.
                        Dati = RispostaSingleCMD.Substring(9)
                        indSep = Dati.IndexOf("/")
                        If indSep > -1 Then
                            NomeFileRX = Dati.Substring(0, indSep).Trim
                            Dati = Dati.Substring(indSep + 1)
                            indSep = Dati.IndexOf("/")
                            ParteNum = Dati.Substring(0, indSep).Trim
                            Dati = Dati.Substring(indSep + 1)
                            indSep = Dati.IndexOf("/")
                            If indSep > -1 Then
                                Base64 = Dati.Substring(0, indSep).Trim
                            Else
                                Base64 = Dati
                            End If

                            ' The first chunk fills slot 0. Its type comes from the name: "_S.",
                            ' "_P." or "_X." before the extension.
                            If NomeFilePrec = "" Then
                                FileBase64(IndFile) = Base64
                                NomeFilePrec = NomeFileRX
                                If NomeFileRX.Contains("_S.") Then
                                    ListaFile(IndLista) = "S" & ProgrFile.ToString.Trim.PadLeft(2, "0")
                                ElseIf NomeFileRX.Contains("_P.") Then
                                    ListaFile(IndLista) = "P" & ProgrFile.ToString.Trim.PadLeft(2, "0")
                                ElseIf NomeFileRX.Contains("_X.") Then
                                    ListaFile(IndLista) = "X" & ProgrFile.ToString.Trim.PadLeft(2, "0")
                                End If
                                ProgrFile += 1
                                IndLista += 1
                            Else
                                ' A new name moves to the next slot and tags it. ListaFile and
                                ' FileBase64 advance together, so the slots stay aligned even when
                                ' a name has no known type. Example: the names a_S., a_S., b_R.,
                                ' c_P. give slots S01 with two chunks, R01 and P02.
                                If NomeFilePrec <> NomeFileRX Then
                                    If NomeFileRX.Contains("_S.") Then
                                        ListaFile(IndLista) = "S" & ProgrFile.ToString.Trim.PadLeft(2, "0")
                                        ProgrFile += 1
                                    ElseIf NomeFileRX.Contains("_P.") Then
                                        ListaFile(IndLista) = "P" & ProgrFile.ToString.Trim.PadLeft(2, "0")
                                        ProgrFile += 1
                                    ElseIf NomeFileRX.Contains("_X.") Then
                                        ListaFile(IndLista) = "X" & ProgrFile.ToString.Trim.PadLeft(2, "0")
                                        ProgrFile += 1
                                    ElseIf NomeFileRX.Contains("_R.") Then
                                        ListaFile(IndLista) = "R" & ProgrEsito.ToString.Trim.PadLeft(2, "0")
                                        ProgrEsito += 1
                                    End If
                                    IndLista += 1
                                    NomeFilePrec = NomeFileRX
                                    IndFile += 1
                                End If
                                ' Chunks of the same file are appended in arrival order, so the
                                ' base64 text is rebuilt whole before decoding.
                                FileBase64(IndFile) = FileBase64(IndFile) & Base64
                            End If
                        End If
                    End If
                End If
            Loop

            ' Message precedence: a failed XML write comes first, then a non-S file reporting just
            ' the XML name, then an S file whose response write failed, and otherwise both names.
            If ErrSalva Then
                Messaggio = "Attenzione!! Errore durante il salvataggio del file XML DCL10 Lotteria dell'Azzeramento " & chiusuraRX & "! Si prega di riprovare..."
            ElseIf Not TipoAzzeramento.Contains("S") Then
                Messaggio = "Attenzione!! Lettura e salvataggio del file XML DCL10 Lotteria dell'Azzeramento " & chiusuraRX & " eseguito con successo. Il file XML è stato salvato nella cartella XML\" & Matricola & " con il nome " & NomeFileXML
            ElseIf ErrSalvaEsito Then
                Messaggio = "Attenzione!! Il file XML DCL10 Lotteria dell'Azzeramento " & chiusuraRX & " è stato salvato nella cartella XML\" & Matricola & " con il nome " & NomeFileXML & ", ma si è verificato un errore durante il salvataggio della risposta dell'A.d.E! Si prega di riprovare..."
            Else
                Messaggio = "Attenzione!! Lettura e salvataggio del file XML DCL10 Lotteria dell'Azzeramento " & chiusuraRX & " eseguito con successo. Il file XML trasmesso è stato salvato nella cartella XML\" & Matricola & " con il nome " & NomeFileXML & " e la risposta dell'A.d.E con il nome " & NomeFileEsito
            End If

            Me.Cursor = Cursors.Default
            Label222.Text = ""
            Panel23.Visible = False
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox(Messaggio, MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

    End Sub
End Class
