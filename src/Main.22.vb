' Sends the command that closes the fiscal printer's inactive period, turns the printer's
' hexadecimal status codes into a description and an action number, and writes connection messages
' to two on-screen lists. ChiudiPeriodoInattivo sends the command over the transport chosen by
' CommType and reads the reply from RitornaCom. It resends while the reply starts with the busy
' status, then either starts Timer_FinePI or shows a failure warning. Timer_FinePI_Tick then
' restores the UI, logs the connection type through ScriviMonitor and hands over to Timer_Check.
' DammiPostaction writes its result only into the shared fields PostAction, PostActionError,
' MsgCodice and MsgDescrizione, so callers read those fields after calling it.
Imports System
Imports System.IO
Imports Microsoft.Win32
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Net.Sockets


Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs entirely on the UI thread and blocks it while it retries. On success it returns early
    ''' and leaves the wait cursor and Panel24 showing; Timer_FinePI_Tick clears them when the wait
    ''' ends. On failure it clears them itself and warns the user. Nothing in this method turns the
    ''' main buttons back on.
    ''' </summary>
    Private Sub ChiudiPeriodoInattivo()
        Dim cCommand As String
        Dim cRes As String
        Dim res_bool As Boolean
        ' Busy-retry budget; the loop sleeps 100 ms for each busy reply it accepts.
        Dim cntAttesa As Integer

        ' The wait cursor, label text and visible panel stay up until this method's failure path
        ' or Timer_FinePI_Tick takes them down.
        Me.Cursor = Cursors.WaitCursor
        Label223.Text = "Invio comando chiusura PERIODO INATTIVO..."
        Panel24.Visible = True

        ' Main buttons are turned off before sending, so the user cannot start another printer
        ' command while this one is pending.
        If TastiMainAttivi Then DisattivaTastiMain()
        ' Lets the label and panel repaint before the send loop blocks the UI thread with sends
        ' and Thread.Sleep calls.
        My.Application.DoEvents()

        ' The command string is sent unchanged on every pass and for every transport; the log line
        ' below names it as the inactive-period close.
        cCommand = ",/11/"
        cRes = ""
        res_bool = False

        ' The busy check runs before the decrement, so the method accepts 100 busy replies with a
        ' 100 ms sleep after each, and the 101st busy reply ends the loop. At most 101 sends are
        ' made, with about 10 seconds of sleeping plus the send times.
        cntAttesa = 100

        If OrCompattoVerboso > 0 Then
            ScriviLog(1, "     Invio comando ,/11/ per chiusura PERIODO INATTIVO!", "", 1)
        End If

        Do

            ' Reset on every pass. If CommType is not 1 to 4, no send runs, res_bool stays False,
            ' and the next check leaves the loop, which leads to the failure path.
            res_bool = False

            If CommType = 1 Then
                res_bool = InviaUnoRS232(cCommand)
            ElseIf CommType = 2 Then
                res_bool = InviaUnoUDP(cCommand)
            ElseIf CommType = 3 Then
                res_bool = InviaUnoTCP(cCommand)
            ElseIf CommType = 4 Then
                res_bool = InviaUnoTCP_DCR(cCommand)
            End If

            ' A failed send leaves cRes at "" on the first pass, or at "1A" from an earlier busy
            ' pass. Neither equals "00", so the method always takes the failure path after a send
            ' error.
            If Not res_bool Then Exit Do

            ' Only the first two characters of the reply are compared, so RitornaCom must hold at
            ' least two characters after a successful send. The full reply is still logged below.
            cRes = RitornaCom.Substring(0, 2)

            ' "00" is the only status that counts as success. The loop stops at once without
            ' waiting further.
            If cRes = "00" Then
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     Risposta RT: " & RitornaCom, "", 2)
                End If
                Exit Do
            ElseIf cRes = "1A" Then

                ' Checked before the decrement, so a busy reply that arrives when the counter is
                ' already 0 ends the loop with cRes still "1A", and the method reports failure.
                If cntAttesa <= 0 Then Exit Do
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     RT BUSY - Risposta RT: " & RitornaCom, "", 2)
                End If

                cntAttesa -= 1
                Threading.Thread.Sleep(100)
            Else
                Exit Do
            End If
        Loop
        ' Reached only when the last reply started with "00". Send failures, running out of busy
        ' retries, and other statuses all fall through to the failure path below.
        If cRes = "00" Then

            ' APP NUOVA GESTIONE PERIODO INATTIVO CHIUSURA - SICURA
            Label223.Text = "Attesa Chiusura Fiscale e Invio Telematico..."
            ' Repaints the new label text before the method returns and the timer takes over.
            My.Application.DoEvents()

            ' Both request flags are cleared only on this success path, before the wait timer
            ' starts.
            RichiestaDatiIniziali = False
            RichiestaDatiInCorso = False

            ' The wait uses TimeWaitPI unless a non-empty model name is paired with ModelloNewFW,
            ' in which case it is fixed at 10000 ms (10 seconds). Because the operator is And,
            ' Modello.Length is evaluated even when ModelloNewFW is False, so Modello must not be
            ' Nothing here.
            Timer_FinePI.Interval = TimeWaitPI
            If Modello.Length > 0 And ModelloNewFW Then
                Timer_FinePI.Interval = 10000
            End If

            ' Timer_FinePI_Tick turns the timer off on its first tick, so this produces a single
            ' delayed callback and not a repeating one.
            Timer_FinePI.Enabled = True

            ' Leaving here keeps the wait cursor and Panel24 visible until the timer tick. This is
            ' why the cleanup below runs only on failure.
            Exit Sub

        End If

        ' The log records whatever RitornaCom last held. After a failed send, that is whatever the
        ' transport routine left in it.
        If OrCompattoVerboso > 0 Then
            ScriviLog(1, "     Chiusura Periodo Inattivo non riuscita - Risposta RT: " & RitornaCom, "", 2)
        End If

        ' The UI is restored before the message box appears, so the box does not show over the
        ' busy panel.
        Panel24.Visible = False
        Me.Cursor = Cursors.Default

        ' My.Computer.Audio.Play plays in the background by default, so the sound overlaps the
        ' modal MsgBox. Stop runs only after the user closes the box. BloccaAudio turns off both
        ' the play and the stop calls.
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Invio del comando di chiusura PERIODO INATTIVO non riuscito! Chiudere il Periodo Inattivo sulla RT e riprovare chiudendo e riaprendo l'applicazione.", MsgBoxStyle.Exclamation, "Avviso")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

    End Sub

    ''' <summary>
    ''' This is a Windows Forms timer Tick handler, so it runs on the UI thread and can touch the
    ''' controls directly. It finishes the success path of ChiudiPeriodoInattivo.
    ''' </summary>
    Private Sub Timer_FinePI_Tick(sender As Object, e As EventArgs) Handles Timer_FinePI.Tick
        ' The timer is turned off first, so the handler runs once per start and the later steps
        ' cannot be run again by another tick.
        Timer_FinePI.Enabled = False
        Me.Cursor = Cursors.Default
        Label223.Text = ""
        Panel24.Visible = False
        ' Clears the busy panel on screen before the monitor line is written and Timer_Check
        ' starts.
        My.Application.DoEvents()

        ' Writes one connection line matching the CommType used for the send. For any other value,
        ' nothing is written to the monitor.
        If CommType = 1 Then
            ScriviMonitor("Stampante connessa via RS232 / VCOM")
        ElseIf CommType = 2 Then
            ScriviMonitor("Stampante connessa via UDP")
        ElseIf CommType = 3 Then
            ScriviMonitor("Stampante connessa via TCPIP")
        ElseIf CommType = 4 Then
            ScriviMonitor("Stampante DCR connessa via TCPIP")
        End If

        ' Control passes to Timer_Check with a one-second interval. This handler does not set or
        ' read anything else that Timer_Check uses.
        Timer_Check.Interval = 1000
        Timer_Check.Enabled = True
    End Sub

    ''' <summary>
    ''' Takes the printer's status code as a hexadecimal string and sets four shared fields.
    ''' PostAction gets the action number, PostActionError and MsgDescrizione get the same
    ''' description text, and MsgCodice gets the decimal code. The action numbers used are 0, 1, 2,
    ''' 3, 4 and 9.
    ''' </summary>
    Private Sub DammiPostaction(cNum As String)
        Dim nNum As Long
        Dim nAction As Integer
        Dim cErrDescription As String

        ' The string is read as base-16, so "1A" gives 26 and "71" gives 113. A string with
        ' non-hexadecimal characters makes Convert.ToInt32 throw a FormatException before any
        ' field is set. The Int32 result is widened into a Long.
        nNum = Convert.ToInt32(cNum, 16)

        nAction = 0
        cErrDescription = ""

        ' Codes 0 to 128 and 150 to 176 have their own cases. Codes 129 to 149, and anything above
        ' 176, fall to Case Else. Some codes share the same text: 4 and 5, 9 and 23, and 30 and
        ' 31.
        Select Case nNum
            ' Code 0 is the only case that sets action 0.
            Case 0
                cErrDescription = "Comando Elaborato correttamente"
                nAction = 0
            Case 1
                cErrDescription = "Campi del comando insufficienti"
                nAction = 2
            Case 2
                cErrDescription = "Presente campo comando in eccesso o troppo lungo"
                nAction = 2
            Case 3
                cErrDescription = "Campo del comando troppo corto"
                nAction = 2
            Case 4
                cErrDescription = "Controllare i campi del comando"
                nAction = 2
            Case 5
                cErrDescription = "Controllare i campi del comando"
                nAction = 2
            Case 6
                cErrDescription = "Comando non supportato"
                nAction = 2
            Case 7
                ' Indice PLU non valido
                cErrDescription = "Il PLU non esiste"
                nAction = 2
            Case 8
                ' Indice Reparto non valido
                cErrDescription = "Il reparto non esiste"
                nAction = 2
            Case 9
                ' Indice Aliquota IVA non valido
                cErrDescription = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                nAction = 2
            Case 10
                ' Indice Operatore non valido
                cErrDescription = "Numero operatore inesistente"
                nAction = 2
            Case 11
                ' Password Operatore non valido
                cErrDescription = "Password operatore errata"
                nAction = 2
            Case 12
                ' Indice Pagamento non valido
                cErrDescription = "Pagamento inesistente"
                nAction = 2

            Case 13
                ' Record fiscale non esistente
                cErrDescription = "Il record fiscale richiesto non esiste"
                nAction = 2
            Case 14
                ' Tipo Record fiscale non esistente
                cErrDescription = "Il tipo di record fiscale richiesto non esiste"
                nAction = 2
            Case 15
                cErrDescription = "Tipo di stampa errata"
                nAction = 2

            Case 16
                ' Giornata aperta effettuare azzeramento 1
                cErrDescription = "Giornata aperta, effettuare azzeramento Z1"
                nAction = 2
            Case 17
                cErrDescription = "Rimuovere prima i jumper"
                nAction = 2

            Case 18
                ' Data antecedente a Data comando impostadata
                cErrDescription = "Data-Ora errata"
                nAction = 2

            Case 19
                ' CAN NOT PERFORM SALES
                cErrDescription = "CAN NOT PERFORM SALES"
                nAction = 2

            Case 20
                cErrDescription = "Documento fiscale aperto, chiudere documento."
                nAction = 2

            Case 21
                ' Il pagamento non è valido
                cErrDescription = "Pagamento non valido"
                nAction = 2

            Case 22
                cErrDescription = "Entrate - Prelievi in corso"
                nAction = 2

            Case 23
                ' Indice Aliquota IVA non valido
                cErrDescription = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                nAction = 2

            Case 24
                ' Errore prezzo
                cErrDescription = "Errore prezzo"
                nAction = 2

            Case 25
                cErrDescription = "Protocollo ONLINE attivo"
                nAction = 2

            ' Code 26 is the busy reply, hexadecimal "1A", which ChiudiPeriodoInattivo retries on
            ' its own.
            Case 26
                cErrDescription = "Stampante Busy, reinviare il comando"
                nAction = 1

            ' The first code that sets action 9. Most hardware, memory and fatal conditions below
            ' also use 9, while paper and door states use 4.
            Case 27
                cErrDescription = "Operazione di vendita non valida"
                nAction = 9

            Case 28
                cErrDescription = "Sconto - Aumento non valido"
                nAction = 2

            Case 29
                cErrDescription = "Raggiunto limite massimo Programmazione Intestazioni documento"
                nAction = 9

            Case 30
                cErrDescription = "Un report utente risulta aperto"
                nAction = 2

            Case 31
                cErrDescription = "Un report utente risulta aperto"
                nAction = 2

            Case 32
                cErrDescription = "La memoria fiscale non ha transazioni"
                nAction = 2


            Case 33
                cErrDescription = "Numero Sconto-Aumento non valido"
                nAction = 2

            Case 34
                cErrDescription = "Raggiunto limite massimo PLU registrabili"
                nAction = 2

            Case 35
                cErrDescription = "Errore nell'invio dei dati BMP"
                nAction = 2

            Case 36
                cErrDescription = "Il numero di indice del BMP non esiste"
                nAction = 2

            Case 37
                cErrDescription = "Numero categoria inesistente"
                nAction = 2

            Case 38
                cErrDescription = "Indice ID della stampante errato"
                nAction = 2

            Case 39
                cErrDescription = "Tipo di stampa errato"
                nAction = 2

            Case 40
                cErrDescription = "Indice ID unita errato"
                nAction = 2

            Case 41
                cErrDescription = "Impossibile effettuare ulteriori vendite"
                nAction = 2

            Case 42
                cErrDescription = "Errore tastiera - Tastiera scollegata"
                nAction = 9

            Case 43
                cErrDescription = "Problema batteria tampone"
                nAction = 9

            ' Paper-out (44) and an open paper door (51) both set action 4, not 2.
            Case 44
                cErrDescription = "Carta finita"
                nAction = 4

            Case 45
                cErrDescription = "Errore taglierina"
                nAction = 9

            Case 46
                cErrDescription = "Stampante scollegata"
                nAction = 9

            Case 47
                cErrDescription = "Stampante surriscaldata"
                nAction = 9

            Case 48
                cErrDescription = "Memoria fiscale scollegata"
                nAction = 9

            Case 49
                cErrDescription = "Fatal error"
                nAction = 9

            Case 50
                cErrDescription = "Jumper ancora inseriti. Rimuovere jumper"
                nAction = 9

            Case 51
                cErrDescription = "Sportello rotolo carta aperto"
                nAction = 4

            Case 52
                cErrDescription = "Raggiunto limite massimo aliquote IVA programmabili"
                nAction = 9

            Case 53
                cErrDescription = "Nessun altra linea"
                nAction = 2

            Case 54
                cErrDescription = "RT nel menu - premere CL su tastiera"
                nAction = 4

            Case 55
                cErrDescription = "Nessun Ticket di sconto"
                nAction = 2

            Case 56
                cErrDescription = "Non supportato"
                nAction = 2

            Case 57
                cErrDescription = "Accesso non consentito per attuale operatore"
                nAction = 2

            Case 58
                cErrDescription = "Baud Rate errato"
                nAction = 2

            Case 59
                cErrDescription = "PLU non attivo"
                nAction = 2

            Case 60
                cErrDescription = "Memoria Fiscale esaurita"
                nAction = 9

            Case 61
                cErrDescription = "Valore troppo grande"
                nAction = 2

            Case 62
                cErrDescription = "Parametro di somma o eliminazione non valido"
                nAction = 2

            Case 63
                cErrDescription = "Dipartimento non attivo"
                nAction = 2

            Case 64
                cErrDescription = "Impossibile aprire il cassetto"
                nAction = 2

            Case 65
                cErrDescription = "Nessuna ricevuta aperta"
                nAction = 2

            Case 66
                cErrDescription = "Errore nei report SD"
                nAction = 2

            Case 67
                cErrDescription = "Limite di sconto o markup superato."
                nAction = 2

            Case 68
                cErrDescription = "Zero sconto o markup"
                nAction = 2

            Case 69
                cErrDescription = "Descrizione vuota"
                nAction = 2

            Case 70
                cErrDescription = "Codice chiave errato"
                nAction = 2

            Case 71
                cErrDescription = "Errore in indice del Cliente"
                nAction = 2

            Case 72
                cErrDescription = "Codice Cliente errato"
                nAction = 2

            Case 73
                cErrDescription = "Bonus fuori limite"
                nAction = 2

            Case 74
                cErrDescription = "Indice di link promozione errata"
                nAction = 2

            Case 75
                cErrDescription = "PAROLA NON AMMESSA (TOTALE)"
                nAction = 2

            Case 76
                cErrDescription = "Errore nei dati del codice a barre"
                nAction = 2

            Case 77
                cErrDescription = "Modifica non consentita per il tipo di pagamento"
                nAction = 2

            Case 78
                cErrDescription = "Inserire importo del pagamento"
                nAction = 2

            Case 79
                cErrDescription = "Stesse righe di intestazione"
                nAction = 2

            Case 80
                cErrDescription = "Nel messaggio di errore"
                nAction = 4

            Case 81
                cErrDescription = "Dati SD non trovati"
                nAction = 2

            Case 82
                cErrDescription = "Non ci sono altri dati da leggere da SD"
                nAction = 2

            Case 83
                cErrDescription = "Impostare il limite per leggere i dati SD"
                nAction = 2

            Case 84
                cErrDescription = "Totale scontrino negativo"
                nAction = 2

            Case 85
                cErrDescription = "Importo di vendita della ricevuta superato"
                nAction = 2

            Case 86
                cErrDescription = "Importo delle vendite giornaliere superato"
                nAction = 2

            Case 87
                cErrDescription = "SD piena"
                nAction = 9

            Case 88
                cErrDescription = "SD vecchia"
                nAction = 9

            Case 89
                cErrDescription = "Fuori limite SD"
                nAction = 9

            Case 90
                cErrDescription = "Problema su Comm. fiscale"
                nAction = 9

            Case 91
                cErrDescription = "Al momento impossibile inviare e-mail"
                nAction = 4

            Case 92
                cErrDescription = "Un report EJ gia in esecuzione"
                nAction = 4

            Case 93
                cErrDescription = "Un report di Memoria Fiscale gia in esecuzione"
                nAction = 4

            Case 94
                cErrDescription = "Scontrino gia aperto da tastiera"
                nAction = 4

            Case 95
                cErrDescription = "In trasferimento Electronic Journal"
                nAction = 4

            ' Code 96 is the only case that sets action 3.
            Case 96
                cErrDescription = "Non è possibile trasferire pagamento"
                nAction = 3

            Case 97
                cErrDescription = "Display Disconnesso"
                nAction = 4

            Case 98
                cErrDescription = "Disconnessione DGFE"
                nAction = 4

            Case 99
                cErrDescription = "Errore Batteria"
                nAction = 4

            Case 100
                cErrDescription = "Totale documento a zero"
                nAction = 4

            Case 101
                cErrDescription = "In esecuzione comando FTP"
                nAction = 4

            Case 102
                cErrDescription = "Tipo di pagamento del credito"
                nAction = 2

            ' For codes 103 to 120, the text depends on the model name. Models whose upper-cased
            ' name contains HYDRA, RT30, DCR or RTW800 are checked first, and their texts equal
            ' those of codes 150 to 167 (the code plus 47). Other models get the texts of codes
            ' 156 to 175, starting at the code plus 53. For example, "67" (103) gives "Errore
            ' Numero di Indice del Bonus" on an RT30 model, and "Numero di Fattura non valido"
            ' otherwise.
            Case 103
                ' The match is a case-insensitive substring test. The Or operators evaluate every
                ' Contains call, so Modello must not be Nothing. A name that contains both DCR and
                ' AURA takes this first branch.
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Errore Numero di Indice del Bonus"
                    nAction = 2
                Else
                    cErrDescription = "Numero di Fattura non valido"
                    nAction = 2
                End If

            Case 104
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Nessun altro Cliente"
                    nAction = 2
                Else
                    cErrDescription = "Numero massimo Fattura"
                    nAction = 2
                End If

            Case 105
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Cliente in black list"
                    nAction = 2
                Else
                    cErrDescription = "Testo Fattura errato"
                    nAction = 2
                End If

            Case 106
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Selezionare prima il Cliente"
                    nAction = 2
                Else
                    cErrDescription = "Ethernet disattivo"
                    nAction = 2
                End If

            Case 107
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Credito non consentito per il Cliente selezionato"
                    nAction = 2
                Else
                    cErrDescription = "ECR in modalita trasferimento"
                    nAction = 2
                End If

            Case 108
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Limite di credito del cliente superato"
                    nAction = 2
                Else
                    cErrDescription = "Impossibile aprire Annullamento"
                    nAction = 2
                End If

            Case 109
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Numero di Fattura non valido"
                    nAction = 2
                Else
                    cErrDescription = "Impossibile aprire Reso Merce"
                    nAction = 2
                End If

            Case 110
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Numero massimo Fattura"
                    nAction = 2
                Else
                    cErrDescription = "ECR disattivato"
                    nAction = 2
                End If

            Case 111
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "In batch procedura aggiornamento cliente"
                    nAction = 2
                Else
                    cErrDescription = "CERTIFICATO DISPOSITIVO scaduto"
                    nAction = 9
                End If

            Case 112
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Massimo totale giornaliero"
                    nAction = 2
                Else
                    cErrDescription = "Risposta stato RT PERIODO INATTIVO"
                    nAction = 4
                End If

            ' From 113 onward, an AURA model is tested inside the non-family branch. It gets the
            ' texts of codes 122 to 128 (the code plus 9). For example, "71" (113) gives "Testo
            ' Fattura errato" on a HYDRA model, "Serial Number errato" with action 4 on an AURA
            ' model, and "Codice errato per abilitare la funzionalita RT" with action 4 on any
            ' other model.
            Case 113
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Testo Fattura errato"
                    nAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "Serial Number errato"
                        nAction = 4
                    Else
                        cErrDescription = "Codice errato per abilitare la funzionalita RT"
                        nAction = 4
                    End If
                End If

            Case 114
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Ethernet disattivo"
                    nAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "Scontrino gia in Reso Merce o gia Annullato"
                        nAction = 2
                    Else
                        cErrDescription = "Serial Number errato"
                        nAction = 4
                    End If
                End If

            Case 115
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "ECR in modalita trasferimento"
                    nAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "Scontrino non presente per Reso Merce o Annullo"
                        nAction = 2
                    Else
                        cErrDescription = "Scontrino gia in Reso Merce o gia Annullato"
                        nAction = 2
                    End If
                End If

            Case 116
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Impossibile aprire Annullamento"
                    nAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "Il totale Reso Merce supera il max consentito"
                        nAction = 2
                    Else
                        cErrDescription = "Scontrino non presente per Reso Merce o Annullo"
                        nAction = 2
                    End If
                End If

            Case 117
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Impossibile aprire Reso Merce"
                    nAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "Reso Merce o Annullo importo errato"
                        nAction = 2
                    Else
                        cErrDescription = "Il totale Reso Merce supera il max consentito"
                        nAction = 2
                    End If
                End If

            Case 118
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "ECR disattivato"
                    nAction = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        nAction = 2
                    Else
                        cErrDescription = "Reso Merce o Annullo importo errato"
                        nAction = 2
                    End If
                End If

            Case 119
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "CERTIFICATO DISPOSITIVO scaduto"
                    nAction = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        nAction = 2
                    Else
                        cErrDescription = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        nAction = 2
                    End If
                End If

            ' Code 120 on an AURA model gives the same text as Case Else. Callers cannot tell it
            ' apart from an unknown code by PostActionError alone, only by MsgCodice.
            Case 120
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    cErrDescription = "Risposta stato RT PERIODO INATTIVO"
                    nAction = 4
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cErrDescription = "Codice non riconosciuto"
                        nAction = 2
                    Else
                        cErrDescription = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        nAction = 2
                    End If
                End If

            ' Codes 121 to 128 do not depend on the model. Their texts repeat those of codes 168
            ' to 175.
            Case 121
                cErrDescription = "Codice errato per abilitare la funzionalita RT"
                nAction = 4

            Case 122
                cErrDescription = "Serial Number errato"
                nAction = 4

            Case 123
                cErrDescription = "Scontrino gia in Reso Merce o gia Annullato"
                nAction = 2

            Case 124
                cErrDescription = "Scontrino non presente per Reso Merce o Annullo"
                nAction = 2

            Case 125
                cErrDescription = "Il totale Reso Merce supera il max consentito"
                nAction = 2

            Case 126
                cErrDescription = "Reso Merce o Annullo importo errato"
                nAction = 2

            Case 127
                cErrDescription = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                nAction = 2

            Case 128
                cErrDescription = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                nAction = 2

            ' Codes 150 to 176 do not depend on the model. Codes 150 to 167 match the texts that
            ' the model family above shows for codes 103 to 120.
            Case 150
                cErrDescription = "Errore Numero di Indice del Bonus"
                nAction = 2


            Case 151
                cErrDescription = "Nessun altro Cliente"
                nAction = 2

            Case 152
                cErrDescription = "Cliente in black list"
                nAction = 2

            Case 153
                cErrDescription = "Selezionare prima il Cliente"
                nAction = 2

            Case 154
                cErrDescription = "Credito non consentito per il Cliente selezionato"
                nAction = 2


            Case 155
                cErrDescription = "Limite di credito del cliente superato"
                nAction = 2

            Case 156
                cErrDescription = "Numero di Fattura non valido"
                nAction = 2

            Case 157
                cErrDescription = "Numero massimo Fattura"
                nAction = 2

            Case 158
                cErrDescription = "In batch procedura aggiornamento cliente"
                nAction = 2

            Case 159
                cErrDescription = "Massimo totale giornaliero"
                nAction = 2

            Case 160
                cErrDescription = "Testo Fattura errato"
                nAction = 2

            Case 161
                cErrDescription = "Ethernet disattivo"
                nAction = 2

            Case 162
                cErrDescription = "ECR in modalita trasferimento"
                nAction = 2

            Case 163
                cErrDescription = "Impossibile aprire Annullamento"
                nAction = 2

            Case 164
                cErrDescription = "Impossibile aprire Reso Merce"
                nAction = 2

            Case 165
                cErrDescription = "ECR disattivato"
                nAction = 9

            Case 166
                cErrDescription = "CERTIFICATO DISPOSITIVO scaduto"
                nAction = 9

            Case 167
                cErrDescription = "Risposta stato RT PERIODO INATTIVO"
                nAction = 4

            Case 168
                cErrDescription = "Codice errato per abilitare la funzionalita RT"
                nAction = 4

            Case 169
                cErrDescription = "Serial Number errato"
                nAction = 4

            Case 170
                cErrDescription = "Scontrino gia in Reso Merce o gia Annullato"
                nAction = 2

            Case 171
                cErrDescription = "Scontrino non presente per Reso Merce o Annullo"
                nAction = 2

            Case 172
                cErrDescription = "Il totale Reso Merce supera il max consentito"
                nAction = 2

            Case 173
                cErrDescription = "Reso Merce o Annullo importo errato"
                nAction = 2

            Case 174
                cErrDescription = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                nAction = 2

            Case 175
                cErrDescription = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                nAction = 2

            Case 176
                cErrDescription = "Indice POS inesistente"
                nAction = 2

            ' Any code without a case, including 129 to 149, gets action 2 and a generic
            ' description. MsgCodice still shows the actual number received.
            Case Else
                ' Ritorna errore
                cErrDescription = "Codice non riconosciuto"
                nAction = 2

        End Select

        ' These fields are the method's only output. They are overwritten on every call, so a
        ' caller must read them before the next status is decoded.
        PostAction = nAction
        PostActionError = cErrDescription

        ' MsgCodice holds the decimal form of the code, not the hexadecimal string received. For
        ' example, the input "1A" stores "26".
        MsgCodice = nNum.ToString.Trim
        MsgDescrizione = cErrDescription

    End Sub

    ''' <summary>
    ''' Adds one line to two lists. ListBox1 gets a timestamp in the form day/month/year
    ''' hour:minute:second.milliseconds, and ListBox4 gets only the text.
    ''' </summary>
    Private Sub ScriviMonitor(cDato As String)
        Dim cLog As String

        ' DateTime.Now is read once, so every part of the timestamp comes from the same instant
        ' and cannot cross a second or minute boundary partway through.
        Dim dNow As DateTime = DateTime.Now
        ' Each part is padded by hand. Day 5 becomes "05", and 45 milliseconds becomes "045". The
        ' year is not padded, so every line uses the same fixed-width layout.
        cLog = dNow.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & dNow.Month.ToString.Trim.PadLeft(2, "0"c) & "/" &
                dNow.Year.ToString.Trim & " " & dNow.Hour.ToString.Trim.PadLeft(2, "0"c) & ":" &
                dNow.Minute.ToString.Trim.PadLeft(2, "0"c) & ":" & dNow.Second.ToString.Trim.PadLeft(2, "0"c) & "." & dNow.Millisecond.ToString.Trim.PadLeft(3, "0"c)

        ' The two lists get the same message, with and without the timestamp, and nothing here
        ' removes old items from either list.
        ListBox1.Items.Add(cLog & "  " & cDato)
        ListBox4.Items.Add(cDato)

    End Sub

End Class
