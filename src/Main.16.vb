' Sends a loaded list of printer commands over the serial port, one ListBox3 item at a time. Each
' command first gets a CAN/ENQ link probe, is then framed by CompletaSF20 and sent, and its reply
' is split into a reply code, a device status and a fiscal status. The reply decides what happens
' next: riga_nr is moved back to repeat an item, AzioneAnnullo inserts a '?/' check, Step2Step
' walks through a '+/' receipt cancel, or a GoTo SteppaFine ends the pass. Printer conditions are
' copied into form-level flags, marker .LOG files, the monitor list, the TAG fields and t09X_buf.
' After the loop the method writes the semaphore, FMN and response files, may send a cancel or
' queue a reprint, closes the port and restarts the import worker and Timer_Check.
Imports System
Imports System.IO
Imports System.Threading
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Main
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Blocks its caller until the whole list has been handled; the window stays responsive only
    ''' through the DoEvents calls inside the wait loops. Results leave through shared state: the
    ''' TAG_ fields, the aTAG_Ecc arrays, TAG_esito, the status marker files, t09X_buf, and the port
    ''' and timer settings left at the end. The one Exit Sub, taken after repeated command timeouts,
    ''' skips everything done from SteppaFine onward: the semaphore, FMN and response files and the
    ''' import restart.
    ''' </summary>
    Private Sub InviaComandiRS232()

        ' TentativiInviati marks a stop caused by an error reply while AnnulloSuErrore is set.
        ' TimeoutAnnullo marks a stop on a command timeout while AnnulloRistampaSuTimeout is set.
        ' Either one makes the result ANNULLATO and causes a '+/' to be sent after the loop.
        Dim TentativiInviati, TimeoutAnnullo As Boolean
        ' LastComando is the text actually sent. CmdAnnulloComp is the same command without the
        ' PrimoCarattere prefix and is used to read the '5/' argument. CartellaTarget is the
        ' folder that holds every status marker file written or deleted below.
        Dim LastComando, CmdAnnulloComp, Risposta_data, NomeFileStato, CartellaTarget As String
        ' StartRisp and StopRisp time each wait. They are reset before every ENQ probe and every
        ' command send, so each timeout counts from its own write.
        Dim StopRisp, StartRisp As DateTime
        Dim TimeElapsedRisp As TimeSpan
        Dim Esiste As Boolean
        ' riga_nr is the For counter. Branches below decrement it, and the following Next then
        ' raises it again, so the same ListBox3 item is handled once more.
        Dim riga_nr As Integer = 0
        LastComando = ""
        ' Step2Step runs the cancel sequence after a paper end. At 0 it is idle. It becomes 1 when
        ' the paper-end fiscal status asks for it, 2 once the following '?/' check answers '00',
        ' and 3 after '+/' has been sent. A '00' reply while at 3 ends the pass.
        Dim ctr, Step2Step As Integer
        ' SoloA is True only while the current send is the inserted '?/' check, so failure
        ' branches do not move riga_nr back a second time. ScontrinoCorrottoPC starts True and is
        ' set to False by any recorded error or caught exception; that turns an OK result into NON
        ' OK.
        Dim SoloA, Timeout_on, ScontrinoCorrottoPC As Boolean
        Dim tmpRitardoRisp As Long
        ' Contrl counts the tries left for a command that times out. It starts at 3 and is reset
        ' to 3 by every reply that arrives in time.
        Dim aPnt, PuntoVirgola, Contrl As Integer
        Dim TimeoutENQ As Long
        ' When AzioneAnnullo is True, the next iteration sends the '?/' check instead of a list
        ' item. It is set by short replies and by printer conditions that call for a status check
        ' before going on.
        Dim AzioneAnnullo As Boolean = False
        SoloA = False
        Timeout_on = False
        Contrl = 3
        ScontrinoCorrottoPC = True
        ' tmpHex keeps the configured TimeoutRisposta so it can be restored after a command that
        ' used a longer limit.
        Dim tmpHex As Long
        Dim ScontrinoCMD As String = ""
        Esiste = False
        PuntoVirgola = 0
        ctr = 0
        Step2Step = 0
        NomeFileStato = ""
        Risposta_data = ""
        CartellaTarget = ""
        tmpRitardoRisp = 0
        TentativiInviati = False
        TimeoutAnnullo = False
        ' The ENQ wait limit is read once, here. The longer limit set for some '5/' commands below
        ' therefore affects only the command wait, not the link probe.
        TimeoutENQ = TimeoutRisposta

        Dim Risposta As String
        Dim comOK As Integer
        Dim msgerrore As String
        Dim ris As Boolean

        ' The marker files go to the log folder when one is set, otherwise to the search folder,
        ' otherwise to the application path.
        If CartellaLOG.Length > 0 Then
            CartellaTarget = CartellaLOG
        Else
            If CartellaRicerca.Length > 0 Then
                CartellaTarget = CartellaRicerca
            Else
                CartellaTarget = AppPath
            End If
        End If

        CmdAnnulloComp = ""
        aPnt = 0
        tmpHex = 0

        ' The record count logged here is the ListBox3 count, taken before any inserted '?/' or
        ' '+/' sends.
        If OrCompattoVerboso > 0 Then ScriviLog(1, "     Inizio elaborazione file caricato, numero record " & ListBox3.Items.Count.ToString.Trim, "", 2)

        ' VB evaluates the upper bound once and lets the body change riga_nr. A decrement followed
        ' by Next therefore revisits the same index, and an item can be sent any number of times
        ' within one pass.
        For riga_nr = 0 To ListBox3.Items.Count - 1
            ' At step 2 this iteration sends the '+/' cancel in place of a list item. The
            ' decrement holds the index where it is, and step 3 makes the next '00' reply jump to
            ' SteppaFine.
            If Step2Step = 2 Then
                riga_nr -= 1
                LastComando = PrimoCarattere & "+/"
                CmdAnnulloComp = "+/"
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/", "", 0)
                Step2Step = 3
            Else
                ' A normal iteration takes the current item, trimmed, prefixed with
                ' PrimoCarattere, and clears SoloA. Any later failure branch therefore treats it
                ' as a real command.
                If Not AzioneAnnullo Then
                    LastComando = PrimoCarattere & ListBox3.Items(riga_nr).ToString.Trim
                    CmdAnnulloComp = ListBox3.Items(riga_nr).ToString.Trim
                    SoloA = False
                    ' Item numbers in the log are riga_nr + 1, so they count from one.
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "Elaboro comando <" & LastComando & "> - Riga: " & (riga_nr + 1).ToString.Trim, "", 0)
                Else
                    ' The inserted '?/' check also decrements riga_nr. After it, the loop returns
                    ' to the index that was current when AzioneAnnullo was set. For example, item
                    ' 4 reports paper end: riga_nr goes to 3 and Next makes it 4; the check drops
                    ' it to 3, and after a '00' reply Next sends item 4 again.
                    riga_nr -= 1
                    AzioneAnnullo = False
                    SoloA = True
                    LastComando = PrimoCarattere & "?/"
                    CmdAnnulloComp = "?/"
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Check '?/", "", 0)
                End If
            End If
            ' Both wait flags are cleared before each send, so a flag left from the previous
            ' exchange cannot end or extend the next wait.
            WaitRispostaRS232 = False
            WaitRispostaComandoRS232 = False

            ' When LastComando is empty, nothing is sent and the loop simply moves on.
            If LastComando.Length > 0 Then
                ' Every command is sent with a trailing '/'. For example '3/1' becomes '3/1/',
                ' while '3/1/' is left unchanged.
                If Not LastComando.Substring(LastComando.Length - 1, 1) = "/" Then LastComando &= "/"

                ' ScontrinoCMD keeps the command with its prefix and slash but before SF20
                ' framing. All reply routing and the exception records below match on this text,
                ' not on the framed bytes.
                ScontrinoCMD = LastComando
                ' tmpHex is refreshed for every command, so the restore after the command wait
                ' always returns to the configured limit.
                tmpHex = TimeoutRisposta

                ' With ModelloNewFW set, a '5/' command has its first argument parsed as a
                ' one-based index into aPOS. For example, '5/3/...' becomes '3/...', the '/' is at
                ' position 1, aPnt becomes 3 and aPOS(2) is tested. When that entry is 1, the
                ' command wait becomes 130000 ms.
                If ModelloNewFW Then
                    If CmdAnnulloComp.Length > 1 Then
                        If CmdAnnulloComp.Substring(0, 2) = "5/" Then
                            CmdAnnulloComp = CmdAnnulloComp.Substring(2)
                            PuntoVirgola = CmdAnnulloComp.IndexOf("/")
                            ' With no further '/', the whole remainder is taken as the number, so
                            ' '5/7' gives aPnt 7.
                            If PuntoVirgola = -1 Then PuntoVirgola = CmdAnnulloComp.Length
                            aPnt = Convert.ToInt32(CmdAnnulloComp.Substring(0, PuntoVirgola))
                            If aPOS(aPnt - 1) = 1 Then
                                TimeoutRisposta = 130000
                            End If
                        End If
                    End If
                End If

                ' CompletaSF20 leaves the framed text in ComandoSF20, and that text replaces
                ' LastComando as the text to send.
                CompletaSF20(LastComando)
                LastComando = ComandoSF20

                ' The framed command is turned into bytes with the system's default encoding. The
                ' same buffer is written again on every NAK retry below.
                Dim cBuffer As Byte() = System.Text.Encoding.Default.GetBytes(LastComando)

                ' Any exception from here on, including a status field that is not hex, is
                ' logged by the Catch at the end, which marks the result NON OK. The pass then
                ' goes on to the next line with no retry.
                Try
                    ' ApriCOM is called only when the port is found closed. The closing steps at
                    ' the end of the method close the port again.
                    If SerialPort1.IsOpen = False Then ApriCOM()

                    ' The link probe repeats until an ENQ gets an answer other than NAK or ERR.
                    ' The loop has no other exit, so it keeps probing for as long as the printer
                    ' stays silent or refuses.
                    Do
                        tmpRitardoRisp = 0
                        Timeout_on = False
                        ' Three CAN bytes go out before every ENQ, including each repeat of this
                        ' probe loop.
                        SerialPort1.Write(bCAN, 0, 1)
                        SerialPort1.Write(bCAN, 0, 1)
                        SerialPort1.Write(bCAN, 0, 1)
                        ' AspettoACKNAK is True only during the probe and False during the command
                        ' wait. WaitRispostaRS232 is what this loop waits on.
                        WaitRispostaRS232 = True
                        AspettoACKNAK = True
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Test collegamento cassa", "", 0)
                        StartRisp = Date.Now
                        SerialPort1.Write(bENQ, 0, 1)
                        ' The wait ends either on the timeout below or when WaitRispostaRS232 is
                        ' cleared outside this method, which DoEvents gives the chance to happen.
                        ' With TimeoutENQ at zero or below, there is no limit at all.
                        Do While WaitRispostaRS232
                            My.Application.DoEvents()
                            If TimeoutENQ > 0 Then
                                StopRisp = Date.Now
                                TimeElapsedRisp = StopRisp.Subtract(StartRisp)
                                ' Elapsed time is rebuilt as milliseconds from minutes, seconds
                                ' and milliseconds. For example, 1 min 2 s 500 ms gives 60000 +
                                ' 2000 + 500 = 62500.
                                tmpRitardoRisp = ((TimeElapsedRisp.Minutes * 60) * 1000) + (TimeElapsedRisp.Seconds * 1000) + TimeElapsedRisp.Milliseconds

                                ' On timeout RispostaRS232 is blanked, so stale text from an
                                ' earlier exchange is not read as the answer to this ENQ.
                                If tmpRitardoRisp >= TimeoutENQ Then
                                    WaitRispostaRS232 = False
                                    WaitRispostaComandoRS232 = False
                                    RispostaRS232 = ""
                                    Timeout_on = True
                                End If
                            End If
                        Loop

                        ' A NAK or ERR answer only pauses 50 ms and starts the probe over,
                        ' beginning again with the three CAN bytes.
                        If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Risposta NAK su invio ENQ", "", 0)
                            Thread.Sleep(50) 'OK 20190218
                        ElseIf Timeout_on = True Then
                            Timeout_on = False
                            RispostaRS232 = ""
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout su invio ENQ", "", 0)
                            Thread.Sleep(50) 'FREEZE 20190218
                        Else
                            ' Any other answer, including an empty one, counts as a live link and
                            ' moves on to the command send.
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Cassa collegata OK, mando comando", "", 0)
                            Exit Do
                        End If
                    Loop

                    ' The command is resent with the same bytes for as long as the printer answers
                    ' NAK or ERR. The loop ends on any other answer or on a timeout.
                    Do
                        AspettoACKNAK = False
                        WaitRispostaRS232 = True
                        WaitRispostaComandoRS232 = True
                        StartRisp = Date.Now
                        ' StartRisp is set just before the write, so the command timeout includes
                        ' the time spent writing the buffer.
                        SerialPort1.Write(cBuffer, 0, cBuffer.Length)

                        tmpRitardoRisp = 0
                        Timeout_on = False

                        ' The command wait needs both flags cleared. This covers the
                        ' acknowledgement and the reply message that answer the command.
                        Do While WaitRispostaRS232 Or WaitRispostaComandoRS232
                            My.Application.DoEvents()
                            ' Unlike the ENQ wait, this limit is read again on every pass. The
                            ' 130000 ms set for some '5/' commands applies here, and a
                            ' TimeoutRisposta of zero or below waits with no limit.
                            If TimeoutRisposta > 0 Then
                                StopRisp = Date.Now
                                TimeElapsedRisp = StopRisp.Subtract(StartRisp)
                                tmpRitardoRisp = ((TimeElapsedRisp.Minutes * 60) * 1000) + (TimeElapsedRisp.Seconds * 1000) + TimeElapsedRisp.Milliseconds
                                If tmpRitardoRisp >= TimeoutRisposta Then
                                    WaitRispostaRS232 = False
                                    WaitRispostaComandoRS232 = False
                                    Timeout_on = True
                                End If
                            End If
                        Loop

                        ' The configured limit is restored right after each wait, so a longer '5/'
                        ' limit lasts for one command only, NAK resends included.
                        TimeoutRisposta = tmpHex

                        ' RispostaRS232 is blanked before the resend, so a NAK on a resend is seen
                        ' only if it is reported afresh.
                        If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                            RispostaRS232 = ""
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Risposta NAK su invio comando", "", 0)
                            Thread.Sleep(50) 'FREEZE 20190218
                        Else
                            Exit Do
                        End If
                    Loop

                    ' A command timeout has three outcomes: a cancel when AnnulloRistampaSuTimeout
                    ' is set, a retry while Contrl allows it, or giving up on the whole pass.
                    If Timeout_on = True Then
                        Timeout_on = False
                        ' With AnnulloRistampaSuTimeout set, the first command timeout ends the
                        ' pass at once. A '+/' is then sent after the loop, and the list is queued
                        ' for reprint if that cancel answers '00'.
                        If AnnulloRistampaSuTimeout Then
                            TimeoutAnnullo = True
                            GoTo SteppaFine
                        End If
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout su invio comando", "", 0)
                        ' Contrl counts consecutive command timeouts. Starting from 3, the first
                        ' timeout leaves 2 and the second leaves 1, and both retry. The third
                        ' finds 1, fails the test and gives up.
                        If Contrl > 1 Then
                            Contrl -= 1
                            Thread.Sleep(50) 'FREEZE 20190218
                            ' With AzioneTimeout at 0, the timed-out item is sent again. With any
                            ' other value, the jump to Next moves on to the following item without
                            ' it.
                            If AzioneTimeout = 0 Then riga_nr -= 1
                            GoTo NextRiga_InviaComandiRS232
                        Else
                            ' Giving up turns the printer off, closes the port and re-arms
                            ' Timer_Check. It then leaves the method without the semaphore,
                            ' response or FMN files and without restarting the import worker.
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout in ricezione risposta a invio Comando", "", 2)
                            StampanteOff()
                            RispostaRS232 = ""
                            COMattiva = False
                            Try
                                If SerialPort1.IsOpen = True Then SerialPort1.Close()
                            Catch ex As Exception
                            End Try
                            ' FileInStampa, DataOraImporta and Timer_Check are touched only
                            ' outside DemoTecnicoAttiva, the same rule as at the normal end of the
                            ' pass.
                            If Not DemoTecnicoAttiva Then
                                FileInStampa = False
                                DataOraImporta = Date.Now
                                Timer_Check.Interval = 3000
                                Timer_Check.Enabled = True
                            End If
                            Exit Sub
                        End If
                    Else

                        ' Any reply that arrives in time gives the next command three fresh
                        ' timeout tries.
                        Contrl = 3
                        ' ACK is written before the reply is parsed, so it goes out even for
                        ' replies handled as faults below.
                        SerialPort1.Write(bACK, 0, 1)

                        ' The reply message is read from RispostaComandoRS232, not from
                        ' RispostaRS232, which carried the NAK/ERR answer tested above.
                        Risposta = RispostaComandoRS232
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Ricevuto messaggio :" & Risposta, "", 0)
                        comOK = Risposta.Length
                        ' A reply shorter than eight characters queues a '?/' check without
                        ' decrementing riga_nr. As traced after the check, the loop then goes on
                        ' to the next item, and the short-replied item is not resent.
                        If comOK < 8 Then
                            AzioneAnnullo = True
                        Else
                            ' The reply is read by fixed positions. Characters 0 to 1 give the
                            ' reply code, 3 to 4 the device status and 6 to 7 the fiscal status,
                            ' and anything from position 9 on is the payload. A reply shorter than
                            ' eight characters would not fit these positions, which is why the
                            ' length test comes first.
                            Dim Reply As String = Risposta.Substring(0, 2)
                            Dim DeviceStatus As String = Risposta.Substring(3, 2)
                            Dim FiscalStatus As String = Risposta.Substring(6, 2)
                            msgerrore = ""
                            Dim Risposta_act As String = ""
                            Dim Risposta_dev As String = ""
                            ' The three status fields are kept in the TAG_ fields only when a
                            ' response file is wanted. They then hold the values of the last reply
                            ' that reached this point.
                            If FileResponse = 1 Then
                                TAG_reply = Reply
                                TAG_devicestatus = DeviceStatus
                                TAG_fiscalstatus = FiscalStatus
                            End If
                            ' A '00' reply clears every fault condition and lets the reply be
                            ' copied into the TAG data. It also drives the Step2Step cancel
                            ' sequence forward.
                            If Reply = "00" Then
                                AzioneAnnullo = False
                                Risposta_act = ""
                                ' A reply of exactly nine characters carries no payload and leaves
                                ' Risposta_act empty.
                                If comOK > 9 Then
                                    Risposta_act = Risposta.Substring(9)
                                End If
                                ' Risposta_dev is the full reply with its STX and ETX characters
                                ' removed. This form is what goes into t09X_buf.
                                Risposta_dev = Replace(Risposta, Chr(2), "")
                                Risposta_dev = Replace(Risposta_dev, Chr(3), "")
                                Dim TestoOK As String = "Stampante connessa via RS232"
                                Dim TestoNonOK As Boolean = False
                                ' The recovery text is built only when the previous reply had left
                                ' StatoNonOK set. It names each condition that has now cleared, so
                                ' the monitor reports a recovery once rather than on every good
                                ' reply.
                                If StatoNonOK Then
                                    TestoNonOK = True
                                    If FineCarta Then TestoOK &= " - Carta OK!"
                                    If SportelloAperto Then TestoOK &= " - Sportello OK!"
                                    If DisplayDisconnesso Then TestoOK &= " - Display OK!"
                                    If ErroGraveStampante Then TestoOK &= " - Risolto Errore!"
                                End If
                                ' Every fault flag and audio counter is reset on any '00'. The
                                ' next fault reply therefore starts from a clear state.
                                FineCarta = False
                                SportelloAperto = False
                                ErroreStampante = False
                                ErroGraveStampante = False
                                DisplayDisconnesso = False
                                StatoNonOK = False
                                AudioDisplay = 0
                                AudioErroreGrave = 0
                                AudioFineCarta = 0
                                AudioSportello = 0
                                ' Each marker file is removed only when its FileXxx setting is 1.
                                ' File errors are ignored, so a locked file does not stop the
                                ' pass.
                                Try
                                    If FileFineCarta = 1 Then
                                        NomeFileStato = CartellaTarget & "\Fine_Carta.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        If Esiste Then File.Delete(NomeFileStato)
                                    End If
                                    If FileSportello = 1 Then
                                        NomeFileStato = CartellaTarget & "\Sportello_Aperto.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        If Esiste Then File.Delete(NomeFileStato)
                                    End If
                                    If FileDisplay = 1 Then
                                        NomeFileStato = CartellaTarget & "\Display_Non_OK.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        If Esiste Then File.Delete(NomeFileStato)
                                    End If
                                    If FileErroGrave = 1 Then
                                        NomeFileStato = CartellaTarget & "\Errore_Grave.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        If Esiste Then File.Delete(NomeFileStato)
                                    End If
                                Catch ex As Exception

                                End Try

                                ' For RT30 models, the device status also drives a separate
                                ' near-end-of-paper marker file, kept only when FileFineCarta is
                                ' 1.
                                If Modello.ToUpper.Contains("RT30") Then
                                    If FileFineCarta = 1 Then
                                        Try
                                            ' Removing 128, 64, 32 and 16 leaves the low four
                                            ' bits, and the test below checks the bit worth 8. For
                                            ' example, '1C' = 28 leaves 12, so the file is
                                            ' created; '14' = 20 leaves 4, so the file is deleted.
                                            ' A status that is not hex is ignored by the empty
                                            ' Catch.
                                            Dim IntStat As Integer = Convert.ToInt32(DeviceStatus, 16)
                                            If IntStat >= 128 Then
                                                IntStat -= 128
                                            End If
                                            If IntStat >= 64 Then
                                                IntStat -= 64
                                            End If
                                            If IntStat >= 32 Then
                                                IntStat -= 32
                                            End If
                                            If IntStat >= 16 Then
                                                IntStat -= 16
                                            End If
                                            NomeFileStato = CartellaTarget & "\Quasi_Fine_Carta.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            ' The file is written only when it is missing, so its
                                            ' timestamp records when the condition was first seen.
                                            If IntStat >= 8 Then
                                                If Not Esiste Then
                                                    Risposta_data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                                                    Using fCarta0 As New StreamWriter(NomeFileStato)
                                                        fCarta0.WriteLine(Risposta_data & " - QUASI FINE CARTA")
                                                        fCarta0.Close()
                                                    End Using
                                                End If
                                            Else
                                                If Esiste Then File.Delete(NomeFileStato)
                                            End If

                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                                ' The recovery text reaches the monitor only when the CheckBox92
                                ' option is on and a fault was actually cleared by this reply.
                                If CheckBox92.Checked And TestoNonOK Then
                                    ScriviMonitor(TestoOK)
                                End If
                                ' Reply routing runs when a response file is wanted or when t09Xce
                                ' collects FMN output. Each command family writes its payload to
                                ' its own ScriviInTAG slot, and 't/', '0/', '9/' and 'X/' also
                                ' append a tagged copy to t09X_buf.
                                If FileResponse = 1 Or t09Xce Then

                                    If ScontrinoCMD.Substring(0, 2) = "t/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(1, Risposta_act)
                                        End If
                                        If t09Xce Then
                                            t09X_buf &= "<t>" & Risposta_dev & vbNewLine
                                        End If
                                    ElseIf ScontrinoCMD.Length = 4 And ScontrinoCMD = "0/1/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(2, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Length = 4 And ScontrinoCMD = "0/2/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(15, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Length = 7 AndAlso ScontrinoCMD.Substring(0, 4) = "0/2/" Then
                                        If ScontrinoCMD.Substring(0, 4) = "0/2/" Then
                                            If Not ModelloNewFW Then
                                                If FileResponse = 1 Then
                                                    ScriviInTAG(16, Risposta_act)
                                                End If
                                            Else
                                                If FileResponse = 1 Then
                                                    ScriviInTAG(15, Risposta_act)
                                                End If
                                            End If
                                        End If
                                    ElseIf ScontrinoCMD.Length = 4 And ScontrinoCMD = "0/3/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(17, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Length = 2 And ScontrinoCMD = "0/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(3, Risposta_act)
                                        End If
                                        If t09Xce Then
                                            t09X_buf &= "<0>" & Risposta_dev & vbNewLine
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "9/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(4, Risposta_act)
                                        End If
                                        If t09Xce Then
                                            t09X_buf &= "<9>" & Risposta_dev & vbNewLine
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "X/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(5, Risposta_act)
                                        End If
                                        If t09Xce Then
                                            t09X_buf &= "<X>" & Risposta_dev & vbNewLine
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "i/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(6, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = ",/" Then
                                        If FileResponse = 1 Then
                                            If ScontrinoCMD.Length >= 4 Then
                                                If ScontrinoCMD.Substring(2, 2) = "10" Then
                                                    ScriviInTAG(7, Risposta_act)
                                                ElseIf ScontrinoCMD.Substring(2, 2) = "18" Then
                                                    ScriviInTAG(18, Risposta_act)
                                                End If
                                            End If
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "e/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(19, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "a/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(8, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "v/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(9, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "d/" Then
                                        If FileResponse = 1 Then
                                            Dim tmp10 As String = ScontrinoCMD.Substring(2)
                                            PuntoVirgola = tmp10.IndexOf("/")
                                            If PuntoVirgola = -1 Then
                                                TAG_CMD_d_DPTnumero = ""
                                            Else
                                                TAG_CMD_d_DPTnumero = tmp10.Substring(0, PuntoVirgola).Trim
                                            End If
                                            ScriviInTAG(10, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = ":/" Then
                                        If FileResponse = 1 Then
                                            Dim tmp11 As String = ScontrinoCMD.Substring(2)
                                            PuntoVirgola = tmp11.IndexOf("/")
                                            If PuntoVirgola = -1 Then
                                                TAG_CMD_2PUNTI_DPTnumero = ""
                                            Else
                                                TAG_CMD_2PUNTI_DPTnumero = tmp11.Substring(0, PuntoVirgola).Trim
                                            End If
                                            ScriviInTAG(11, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "{/" Then
                                        If FileResponse = 1 Then
                                            Dim tmp12 As String = ScontrinoCMD.Substring(2)
                                            PuntoVirgola = tmp12.IndexOf("/")
                                            If PuntoVirgola = -1 Then
                                                TAG_CMD_GRAFFA_numero = ""
                                            Else
                                                TAG_CMD_GRAFFA_numero = tmp12.Substring(0, PuntoVirgola).Trim
                                            End If
                                            ScriviInTAG(12, Risposta_act)
                                        End If
                                    ElseIf ScontrinoCMD.Substring(0, 2) = "z/" Then
                                        If FileResponse = 1 Then
                                            Dim RepTpo As Integer = 0
                                            Dim tmp13 As String = ScontrinoCMD.Substring(2)
                                            PuntoVirgola = tmp13.IndexOf("/")
                                            If PuntoVirgola > -1 Then
                                                tmp13 = tmp13.Substring(PuntoVirgola + 1)
                                                PuntoVirgola = tmp13.IndexOf("/")
                                                If PuntoVirgola > -1 Then
                                                    tmp13 = tmp13.Substring(PuntoVirgola + 1)
                                                    PuntoVirgola = tmp13.IndexOf("/")
                                                    If PuntoVirgola > -1 Then
                                                        tmp13 = tmp13.Substring(0, PuntoVirgola).Trim
                                                        If tmp13 = "2" Then
                                                            RepTpo = 2
                                                        ElseIf tmp13 = "3" Then
                                                            RepTpo = 3
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            If RepTpo = 2 Then
                                                ScriviInTAG(13, Risposta_act)
                                            ElseIf RepTpo = 3 Then
                                                ScriviInTAG(14, Risposta_act)
                                            End If
                                        End If
                                    ElseIf ModelloNewFW AndAlso ScontrinoCMD.Length >= 4 AndAlso ScontrinoCMD.Substring(0, 4) = "0/4/" Then
                                        If FileResponse = 1 Then
                                            ScriviInTAG(20, Risposta_act)
                                        End If

                                    End If
                                End If

                                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : OK", "", 0)
                                If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                ' A '00' answer to the '?/' check while at step 1 advances to step
                                ' 2. The next iteration then sends '+/' instead of resuming the
                                ' list.
                                If SoloA And Step2Step = 1 Then
                                    Step2Step = 2
                                End If
                                ' A '00' answer to the '+/' cancel at step 3 ends the pass. The
                                ' result becomes ANNULLATO and BufferTemp is saved for reprint
                                ' after the loop.
                                If Step2Step = 3 Then
                                    GoTo SteppaFine
                                End If
                            Else
                                '********** verifica problemi stampante **************

                                DammiPostaction(Reply)

                                ' Every non-'00' reply has first been passed to DammiPostaction,
                                ' and the final branch reads PostAction and PostActionError after
                                ' that call. A busy reply clears the fault marker files, because
                                ' busy counts as no fault.
                                If Reply = "1A" Then 'Reply = 1A stampante busy
                                    Try
                                        If FileFineCarta = 1 Then
                                            NomeFileStato = CartellaTarget & "\Fine_Carta.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileSportello = 1 Then
                                            NomeFileStato = CartellaTarget & "\Sportello_Aperto.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileDisplay = 1 Then
                                            NomeFileStato = CartellaTarget & "\Display_Non_OK.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileErroGrave = 1 Then
                                            NomeFileStato = CartellaTarget & "\Errore_Grave.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : STAMPANTE BUSY", "", 0)
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: SI, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    Thread.Sleep(50)  'freeze 20190218
                                    ' A busy answer to the '?/' check sends the check again. A
                                    ' busy answer to a real item resends that item after 50 ms
                                    ' with no check in between.
                                    If SoloA Then
                                        AzioneAnnullo = True
                                    Else
                                        riga_nr -= 1
                                        AzioneAnnullo = False
                                    End If

                                ElseIf Reply = "78" Or Reply = "70" Or Reply = "A7" Then 'Reply = 78 stampante periodo inattivo
                                    'Agg. 20190218 aggiunta mgn perido inattività
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : PERIODO INATTIVO", "", 0)
                                    ' The inactive codes clear the fault flags but, unlike '00',
                                    ' leave the marker files and audio counters as they are.
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    FineCarta = False
                                    SportelloAperto = False
                                    ErroGraveStampante = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = False
                                    ' The monitor line is skipped when the ListBox4 entry at
                                    ' ListBox1's last index already holds this text. A repeated
                                    ' condition is therefore written once, not on every retry.
                                    If CheckBox92.Checked Then
                                        Dim tmpmonitor As Boolean = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - PERIODO INATTIVO!" Then
                                                tmpmonitor = True
                                            End If
                                        End If
                                        If Not tmpmonitor Then ScriviMonitor("Stampante connessa RS232 / VCOM - PERIODO INATTIVO!")
                                    End If
                                    ' After a 500 ms pause, a '?/' check is queued. A real item is
                                    ' also decremented, so it is resent once the check answers
                                    ' '00'.
                                    Thread.Sleep(500)
                                    AzioneAnnullo = True
                                    If Not SoloA Then riga_nr -= 1
                                ElseIf Reply = cPaperEnd Then 'Reply = 80 stampante fine carta
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : CARTA FINITA", "", 0)
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: SI, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    FineCarta = True
                                    SportelloAperto = False
                                    ErroGraveStampante = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = True
                                    If FileFineCarta = 1 Then
                                        NomeFileStato = CartellaTarget & "\Fine_Carta.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        ' The marker is written only when it is missing, so
                                        ' repeated paper-end replies keep the first timestamp.
                                        If Not Esiste Then
                                            Try
                                                Risposta_data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                                                Using fCarta0 As New StreamWriter(NomeFileStato)
                                                    fCarta0.WriteLine(Risposta_data & " - FINE CARTA")
                                                    fCarta0.Close()
                                                End Using
                                            Catch ex As Exception

                                            End Try
                                        End If
                                    End If
                                    Try
                                        If FileSportello = 1 Then
                                            NomeFileStato = CartellaTarget & "\Sportello_Aperto.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileDisplay = 1 Then
                                            NomeFileStato = CartellaTarget & "\Display_Non_OK.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileErroGrave = 1 Then
                                            NomeFileStato = CartellaTarget & "\Errore_Grave.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    If CheckBox92.Checked Then
                                        Dim tmpmonitor As Boolean = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Fine Carta!" Then
                                                tmpmonitor = True
                                            End If
                                        End If
                                        If Not tmpmonitor Then ScriviMonitor("Stampante connessa RS232 / VCOM - Fine Carta!")
                                    End If
                                    ' Step2Step is reset on every paper end and set to 1 only when
                                    ' FineCartaAnnullo is 1 and the fiscal status asks for it. A
                                    ' cancel sequence under way is therefore restarted by a new
                                    ' paper end.
                                    Step2Step = 0
                                    If FineCartaAnnullo = 1 Then
                                        Dim RifStat As Integer = 0
                                        ' Removing 128, 64, 32, 16 and 8 leaves the low three
                                        ' bits, and the test checks the bit worth 4. For example,
                                        ' '0C' = 12 leaves 4 and starts the cancel sequence, while
                                        ' '0B' = 11 leaves 3 and does not.
                                        RifStat = Convert.ToInt32(FiscalStatus, 16)
                                        If RifStat >= 128 Then
                                            RifStat -= 128
                                        End If
                                        If RifStat >= 64 Then
                                            RifStat -= 64
                                        End If
                                        If RifStat >= 32 Then
                                            RifStat -= 32
                                        End If
                                        If RifStat >= 16 Then
                                            RifStat -= 16
                                        End If
                                        If RifStat >= 8 Then
                                            RifStat -= 8
                                        End If
                                        If RifStat >= 4 Then
                                            Step2Step = 1
                                        End If
                                    End If
                                    Thread.Sleep(50) 'FREEZE 20190218
                                    ' After paper end, a '?/' check is repeated until the printer
                                    ' answers. A real item is decremented, so it is resent unless
                                    ' Step2Step turns the next '00' into a cancel.
                                    AzioneAnnullo = True
                                    If Not SoloA Then riga_nr -= 1
                                ElseIf Reply = cSpoOpen Then 'Reply = 81 stampante sportello aperto
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : SPORTELLO APERTO", "", 0)
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: APERTO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    SportelloAperto = True
                                    FineCarta = False
                                    ErroGraveStampante = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = True
                                    If FileSportello = 1 Then
                                        NomeFileStato = CartellaTarget & "\Sportello_Aperto.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        If Not Esiste Then
                                            Try
                                                Risposta_data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                                                Using fCarta1 As New StreamWriter(NomeFileStato)
                                                    fCarta1.WriteLine(Risposta_data & " - SPORTELLO APERTO")
                                                    fCarta1.Close()
                                                End Using
                                            Catch ex As Exception

                                            End Try
                                        End If
                                    End If
                                    Try
                                        If FileFineCarta = 1 Then
                                            NomeFileStato = CartellaTarget & "\Fine_Carta.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileDisplay = 1 Then
                                            NomeFileStato = CartellaTarget & "\Display_Non_OK.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileErroGrave = 1 Then
                                            NomeFileStato = CartellaTarget & "\Errore_Grave.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    If CheckBox92.Checked Then
                                        Dim tmpmonitor As Boolean = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Sportello Stampante aperto!" Then
                                                tmpmonitor = True
                                            End If
                                        End If
                                        If Not tmpmonitor Then ScriviMonitor("Stampante connessa RS232 / VCOM - Sportello Stampante aperto!")
                                    End If
                                    Thread.Sleep(50) 'FREEZE 20190218
                                    AzioneAnnullo = True
                                    If Not SoloA Then riga_nr -= 1
                                ElseIf Reply = cDispNok Then 'Reply 95 stampante display fault
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : DISPLAY NON CONNESSO", "", 0)
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: DISCONNESSO, Errore grave: NO", "", 0)
                                    DisplayDisconnesso = True
                                    FineCarta = False
                                    SportelloAperto = False
                                    ErroGraveStampante = False
                                    StatoNonOK = True
                                    If FileDisplay = 1 Then
                                        NomeFileStato = CartellaTarget & "\Display_Non_OK.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        If Not Esiste Then
                                            Try
                                                Risposta_data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                                                Using fCarta2 As New StreamWriter(NomeFileStato)
                                                    fCarta2.WriteLine(Risposta_data & " - DISPLAY DISCONNESSO")
                                                    fCarta2.Close()
                                                End Using
                                            Catch ex As Exception

                                            End Try
                                        End If
                                    End If
                                    Try
                                        If FileFineCarta = 1 Then
                                            NomeFileStato = CartellaTarget & "\Fine_Carta.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileSportello = 1 Then
                                            NomeFileStato = CartellaTarget & "\Sportello_Aperto.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileErroGrave = 1 Then
                                            NomeFileStato = CartellaTarget & "\Errore_Grave.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    If CheckBox92.Checked Then
                                        Dim tmpmonitor As Boolean = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Display disconnesso!" Then
                                                tmpmonitor = True
                                            End If
                                        End If
                                        If Not tmpmonitor Then ScriviMonitor("Stampante connessa RS232 / VCOM - Display disconnesso!")
                                    End If
                                    Thread.Sleep(50) 'FREEZE 20190218
                                    AzioneAnnullo = True
                                    If Not SoloA Then riga_nr -= 1
                                ElseIf Reply = "2A" Or Reply = "2B" Or Reply = "2D" Or Reply = "2E" Or Reply = "2F" Or Reply = "30" Or Reply = "31" Or Reply = "32" Or Reply = "3C" Or Reply = "57" Or Reply = "58" Or Reply = "59" Or Reply = "5A" Then 'Errore grave stampante
                                    ErroGraveStampante = True
                                    FineCarta = False
                                    SportelloAperto = False
                                    DisplayDisconnesso = False
                                    StatoNonOK = True
                                    If FileErroGrave = 1 Then
                                        ' The number in each message is the reply code read as
                                        ' hex, so '2A' gives 42 and '3C' gives 60. The message,
                                        ' the log lines and the marker file are produced only when
                                        ' FileErroGrave is 1.
                                        If Reply = "2A" Then
                                            msgerrore = "Codice Errore 42: Tastiera scollegata"
                                        ElseIf Reply = "2B" Then
                                            msgerrore = "Codice Errore 43: Problema Batteria Tampone"
                                        ElseIf Reply = "2D" Then
                                            msgerrore = "Codice Errore 45: Errore Taglierina"
                                        ElseIf Reply = "2E" Then
                                            msgerrore = "Codice Errore 46: Stampante scollegata"
                                        ElseIf Reply = "2F" Then
                                            msgerrore = "Codice Errore 47: Stampante surriscaldata"
                                        ElseIf Reply = "30" Then
                                            msgerrore = "Codice Errore 48: Memoria Fiscale scollegata"
                                        ElseIf Reply = "31" Then
                                            msgerrore = "Codice Errore 49: Errore Fatale"
                                        ElseIf Reply = "32" Then
                                            msgerrore = "Codice Errore 50: Jumper inseriti"
                                        ElseIf Reply = "3C" Then
                                            msgerrore = "Codice Errore 60: Memoria Fiscale esaurita"
                                        ElseIf Reply = "57" Then
                                            msgerrore = "Codice Errore 87: SD piena"
                                        ElseIf Reply = "58" Then
                                            msgerrore = "Codice Errore 88: SD vecchia"
                                        ElseIf Reply = "59" Then
                                            msgerrore = "Codice Errore 89: SD oltre i limiti"
                                        ElseIf Reply = "5A" Then
                                            msgerrore = "Codice Errore 90: Fiscal COMM problem"
                                        End If
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : " & msgerrore, "", 0)
                                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: SI", "", 0)
                                        ' The grave-error marker is written only when missing and
                                        ' holds the first message seen, not the latest one.
                                        NomeFileStato = CartellaTarget & "\Errore_Grave.LOG"
                                        Esiste = File.Exists(NomeFileStato)
                                        If Not Esiste Then
                                            Try
                                                Risposta_data = Date.Now.Day.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & "/" & Date.Now.Year.ToString.Trim & " " & Date.Now.Hour.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Minute.ToString.Trim.PadLeft(2, "0") & ":" & Date.Now.Second.ToString.Trim.PadLeft(2, "0")
                                                Using fCarta3 As New StreamWriter(NomeFileStato)
                                                    fCarta3.WriteLine(Risposta_data & " - " & msgerrore)
                                                    fCarta3.Close()
                                                End Using
                                            Catch ex As Exception

                                            End Try
                                        End If
                                    End If
                                    Try
                                        If FileFineCarta = 1 Then
                                            NomeFileStato = CartellaTarget & "\Fine_Carta.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileSportello = 1 Then
                                            NomeFileStato = CartellaTarget & "\Sportello_Aperto.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                        If FileDisplay = 1 Then
                                            NomeFileStato = CartellaTarget & "\Display_Non_OK.LOG"
                                            Esiste = File.Exists(NomeFileStato)
                                            If Esiste Then File.Delete(NomeFileStato)
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    If CheckBox92.Checked Then
                                        Dim tmpmonitor As Boolean = False
                                        If ListBox1.Items.Count > 0 Then
                                            If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - Errore grave, richiesto intervento tecnico." Then
                                                tmpmonitor = True
                                            End If
                                        End If
                                        If Not tmpmonitor Then ScriviMonitor("Stampante connessa RS232 / VCOM - Errore grave, richiesto intervento tecnico.")
                                    End If
                                    ' AzioneAnnullo is cleared so no check is pending when the
                                    ' loop is left.
                                    AzioneAnnullo = False
                                    ' An exception record fills one row of every aTAG_Ecc array at
                                    ' TAG_Ecc_pnt and then advances the pointer. The row holds the
                                    ' one-based item number, the command as sent, the three status
                                    ' fields and the PostAction data.
                                    If FileResponse = 1 Then
                                        ScontrinoCorrottoPC = False
                                        aTAG_Ecc(TAG_Ecc_pnt) = 1
                                        aTAG_Eccnumriga(TAG_Ecc_pnt) = (riga_nr + 1)
                                        aTAG_Ecccom(TAG_Ecc_pnt) = ScontrinoCMD
                                        aTAG_Eccreply(TAG_Ecc_pnt) = Reply
                                        aTAG_Eccdevstatus(TAG_Ecc_pnt) = DeviceStatus
                                        aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = FiscalStatus
                                        aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                        aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                        TAG_Ecc_pnt += 1
                                    End If
                                    GoTo SteppaFine
                                Else
                                    ' Any other reply is handled by the PostAction value. Each
                                    ' branch chooses among recording the command, resending it,
                                    ' queueing a check and stopping. A value outside 1 to 5 and 9
                                    ' does nothing, and the loop moves on to the next item.
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : " & PostActionError & " - Post Action: " & PostAction.ToString.Trim, "", 0)
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    ' PostAction 9 records the command and ends the pass without a
                                    ' cancel. The result is then NON OK, provided a response file
                                    ' is wanted.
                                    If PostAction = 9 Then
                                        AzioneAnnullo = False
                                        If FileResponse = 1 Then
                                            ScontrinoCorrottoPC = False
                                            aTAG_Ecc(TAG_Ecc_pnt) = 1
                                            aTAG_Eccnumriga(TAG_Ecc_pnt) = (riga_nr + 1)
                                            aTAG_Ecccom(TAG_Ecc_pnt) = ScontrinoCMD
                                            aTAG_Eccreply(TAG_Ecc_pnt) = Reply
                                            aTAG_Eccdevstatus(TAG_Ecc_pnt) = DeviceStatus
                                            aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = FiscalStatus
                                            aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                            aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                            TAG_Ecc_pnt += 1
                                        End If
                                        GoTo SteppaFine
                                    ElseIf PostAction = 1 Then
                                        riga_nr -= 1
                                        AzioneAnnullo = False
                                    ElseIf PostAction = 2 Then
                                        If FileResponse = 1 Then
                                            ScontrinoCorrottoPC = False
                                            aTAG_Ecc(TAG_Ecc_pnt) = 1
                                            aTAG_Eccnumriga(TAG_Ecc_pnt) = (riga_nr + 1)
                                            aTAG_Ecccom(TAG_Ecc_pnt) = ScontrinoCMD
                                            aTAG_Eccreply(TAG_Ecc_pnt) = Reply
                                            aTAG_Eccdevstatus(TAG_Ecc_pnt) = DeviceStatus
                                            aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = FiscalStatus
                                            aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                            aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                            TAG_Ecc_pnt += 1
                                        End If
                                        AzioneAnnullo = False
                                        If AnnulloSuErrore Then
                                            TentativiInviati = True
                                            GoTo SteppaFine
                                        End If
                                    ElseIf PostAction = 3 Then
                                        If FileResponse = 1 Then
                                            ScontrinoCorrottoPC = False
                                            aTAG_Ecc(TAG_Ecc_pnt) = 1
                                            aTAG_Eccnumriga(TAG_Ecc_pnt) = (riga_nr + 1)
                                            aTAG_Ecccom(TAG_Ecc_pnt) = ScontrinoCMD
                                            aTAG_Eccreply(TAG_Ecc_pnt) = Reply
                                            aTAG_Eccdevstatus(TAG_Ecc_pnt) = DeviceStatus
                                            aTAG_Eccfiscalstatus(TAG_Ecc_pnt) = FiscalStatus
                                            aTAG_Eccdescerr(TAG_Ecc_pnt) = PostActionError
                                            aTAG_Eccazione(TAG_Ecc_pnt) = PostAction.ToString.Trim
                                            TAG_Ecc_pnt += 1
                                        End If
                                        Thread.Sleep(50) 'FREEZE 20190218

                                        AzioneAnnullo = True
                                        If AnnulloSuErrore Then
                                            TentativiInviati = True
                                            GoTo SteppaFine
                                        End If
                                    ElseIf PostAction = 4 Then
                                        Thread.Sleep(50) 'FREEZE 20190218
                                        If Not SoloA Then riga_nr -= 1
                                        AzioneAnnullo = True
                                    ElseIf PostAction = 5 Then
                                        riga_nr -= 1
                                        AzioneAnnullo = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' The item number in this log is riga_nr + 1, so it counts from one.
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Errore su invio comando riga " & (riga_nr + 1).ToString.Trim & ": " & ex.Message, "", 2)
                    ScontrinoCorrottoPC = False
                End Try
            End If
' A command timeout with tries left jumps here, so Next still runs and any decrement made for the
' retry takes effect.
NextRiga_InviaComandiRS232:
        Next
' SteppaFine is reached when the loop runs out of items and by every early stop. Step2Step,
' TentativiInviati and TimeoutAnnullo tell the steps below which case this is.
SteppaFine:
        ' The semaphore file is written on every path that reaches SteppaFine, whatever the
        ' outcome, when FileSemaforo is 1.
        If FileSemaforo = 1 Then
            ScriviSemaforo()
        End If
        ' The FMN file is replaced, not appended, with the text collected in t09X_buf, and is
        ' written only when something was collected.
        If t09Xce And t09X_buf.Length > 0 Then
            ' The name is the serial number followed by the date as year, two-digit month and
            ' two-digit day, placed in CartellaLOG rather than CartellaTarget. For example, serial
            ' ABC on the 5th of March of some year Y gives ABCY0305.FMN.
            Dim NomeFMN As String = CartellaLOG & "\" & Matricola & Date.Now.Year.ToString.Trim & Date.Now.Month.ToString.Trim.PadLeft(2, "0") & Date.Now.Day.ToString.Trim.PadLeft(2, "0") & ".FMN"
            Try
                Using fLogFMN As New StreamWriter(NomeFMN, False)
                    fLogFMN.Write(t09X_buf)
                    fLogFMN.Flush()
                    fLogFMN.Close()
                End Using
            Catch ex As Exception

            End Try
        End If
        ' The outcome must be set before ScriviResponse. A finished cancel sequence, an error
        ' cancel or a timeout cancel gives ANNULLATO; otherwise the result is OK unless an
        ' exception was recorded or caught, which gives NON OK.
        If FileResponse = 1 Then
            If Step2Step = 3 Then
                TAG_esito = "ANNULLATO"
            ElseIf TentativiInviati Or TimeoutAnnullo Then
                TAG_esito = "ANNULLATO"
            Else
                TAG_esito = "OK"
                If Not ScontrinoCorrottoPC Then TAG_esito = "NON OK"
            End If
            ScriviResponse()
        End If

        ' After a completed '+/' sequence the cancel has already been sent inside the loop, so
        ' only BufferTemp is written to PathImportaAnnullato for the reprint.
        If Step2Step = 3 Then
            Try
                Using scrivifile As New StreamWriter(PathImportaAnnullato, False)
                    scrivifile.Write(BufferTemp)
                    scrivifile.Flush()
                    scrivifile.Close()
                End Using
            Catch ex As Exception
            End Try
        Else
            ' An error stop sends one '+/' through InviaUnoRS232. This happens before the port is
            ' closed below, and its result is not checked.
            If TentativiInviati Then
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Errore comando SF20", "", 0)
                ris = InviaUnoRS232("+/")
            ElseIf TimeoutAnnullo Then
                If OrCompattoVerboso > 0 Then ScriviLog(9, "     Invio Comando di Annullo Scontrino '+/' per Timeout su risposta a comando SF20", "", 0)
                ris = InviaUnoRS232("+/")
                If ris Then
                    Dim act_reply As String = RitornaCom.Substring(0, 2)
                    If act_reply = "00" Then
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Avvio ristampa dello scontrino dopo il Timeout su risposta a comando SF20", "", 0)
                        Try
                            Using scrivifile As New StreamWriter(PathImportaAnnullato, False)
                                scrivifile.Write(BufferTemp)
                                scrivifile.Flush()
                                scrivifile.Close()
                            End Using
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
        End If
        If OrCompattoVerboso > 0 Then ScriviLog(1, "Fine Elaborazione File " & NomeFileInStampa, "", 2)
        ' COMattiva is cleared even when closing the port throws, because the flag is set before
        ' the Close call.
        Try
            COMattiva = False
            If SerialPort1.IsOpen = True Then SerialPort1.Close()
        Catch ex As Exception
        End Try
        ' As on the timeout exit, FileInStampa, DataOraImporta and Timer_Check are handled only
        ' outside DemoTecnicoAttiva.
        If Not DemoTecnicoAttiva Then
            FileInStampa = False
            DataOraImporta = Date.Now
            ' The import worker is restarted only when StatoServer is 1 and it is not already
            ' flagged as running. ImportaAttivo is set before RunWorkerAsync, so a second pass
            ' ending meanwhile does not start it twice.
            If StatoServer = 1 And Not ImportaAttivo Then
                lChiudiImporta = False
                Importabusy = False
                ImportaAttivo = True
                Importa.WorkerReportsProgress = True
                Importa.WorkerSupportsCancellation = True
                Importa.RunWorkerAsync()
            End If
            ' Timer_Check is re-armed at 3000 ms on both exits, so the next check follows three
            ' seconds after the pass ends.
            Timer_Check.Interval = 3000
            Timer_Check.Enabled = True
        End If
    End Sub

End Class
