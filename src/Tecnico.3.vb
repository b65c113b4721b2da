' Sends single commands to a fiscal printer and turns the printer's hexadecimal response codes
' into Italian messages. Each command button picks a command string by matching the shared Modello
' text. It then sends that string through the transport chosen by CommType, holding LockKey while
' Timer2 is paused, and re-arms the timer at 200 ms afterwards. DammiPostaction is the decoding
' side: from one hex code it fills PostAction, PostActionError, MsgCodice and MsgDescrizione
' together, so after a call all four fields describe the same code. Two other controls,
' PictureBox2 and Button414, only play the click sound and close the form.
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Action class of the last decoded code, written only by DammiPostaction. It is 0 only for
    ''' code 0, 1 only for the busy code 26 and 3 only for code 96; every other code gives 2, 4 or
    ''' 9.
    ''' </summary>
    Private PostAction As Integer
    ''' <summary>
    ''' Message text paired with PostAction for the same code; DammiPostaction always stores the
    ''' identical string in MsgDescrizione as well.
    ''' </summary>
    Private PostActionError As String
    ''' <summary>
    ''' Decimal text of the last decoded code, not the hex text that was passed in, so an input of
    ''' "1A" is stored here as "26".
    ''' </summary>
    Private MsgCodice As String
    Private MsgDescrizione As String
    ''' <summary>
    ''' Re-entry guard shared by the five command buttons. It is set for the duration of a send, so
    ''' a second click that arrives before the send returns exits at once without sound or command.
    ''' </summary>
    Private LockKey As Boolean
    ''' <summary>
    ''' Stopped by each command button before its send and restarted afterwards with a 200 ms
    ''' interval, so it is never left enabled while a command is being sent.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

#Region "Funzioni Private"

    ''' <summary>
    ''' Decodes one printer response code, given as hexadecimal text, into a message and an action
    ''' class, and writes them to the form fields instead of returning them. Codes 0 to 102, 121 to
    ''' 128 and 150 to 176 map to fixed messages. Codes 103 to 120 depend on the model text. Any
    ''' other value, including 129 to 149, falls to the generic unrecognised message with action 2.
    ''' </summary>
    Private Sub DammiPostaction(ByVal cNum As String)

        ' The text is parsed in base 16, so "0A" gives 10, "1A" gives 26 and "67" gives 103; every
        ' Case below compares against that decimal value. Non-hex text makes Convert.ToInt32 throw
        ' before any field is written. "FFFFFFFF" parses as -1, which reaches Case Else. The Int32
        ' result is widened into an Int64.
        Dim i As Int64 = Convert.ToInt32(cNum, 16)
        Dim cPostActionError As String
        ' Every branch below, Case Else included, assigns both locals, so the fields written at
        ' the end never keep these starting values.
        Dim iPostAction As Integer = 0
        cPostActionError = ""

        ' The grouping of codes into action classes is fixed here and nowhere else, so changing
        ' one iPostAction changes how that code is classified everywhere PostAction is read.
        Select Case i

            ' Code 0 is the only code that yields action 0, so PostAction = 0 identifies an
            ' accepted command.
            Case 0
                cPostActionError = "Comando Elaborato correttamente"
                iPostAction = 0
            ' From here on, most command, field and data errors use action 2; the codes that use
            ' 1, 3, 4 or 9 instead are the exceptions.
            Case 1
                cPostActionError = "Campi del comando insufficienti"
                iPostAction = 2
            Case 2
                cPostActionError = "Presente campo comando in eccesso o troppo lungo"
                iPostAction = 2
            Case 3
                cPostActionError = "Campo del comando troppo corto"
                iPostAction = 2

            ' Codes 4 and 5 produce the same text and action, so the message alone cannot tell
            ' them apart; only MsgCodice keeps the difference.
            Case 4
                cPostActionError = "Controllare i campi del comando"
                iPostAction = 2
            Case 5
                cPostActionError = "Controllare i campi del comando"
                iPostAction = 2
            Case 6
                cPostActionError = "Comando non supportato"
                iPostAction = 2

            Case 7
                cPostActionError = "Il PLU non esiste"
                iPostAction = 2
            Case 8
                cPostActionError = "Il reparto non esiste"
                iPostAction = 2
            Case 9
                cPostActionError = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                iPostAction = 2

            Case 10
                cPostActionError = "Numero operatore inesistente"
                iPostAction = 2
            Case 11
                cPostActionError = "Password operatore errata"
                iPostAction = 2
            Case 12
                cPostActionError = "Pagamento inesistente"
                iPostAction = 2

            Case 13
                cPostActionError = "Il record fiscale richiesto non esiste"
                iPostAction = 2
            Case 14
                cPostActionError = "Il tipo di record fiscale richiesto non esiste"
                iPostAction = 2
            Case 15
                cPostActionError = "Tipo di stampa errata"
                iPostAction = 2

            Case 16
                cPostActionError = "Giornata aperta, effettuare azzeramento Z1"
                iPostAction = 2
            Case 17
                cPostActionError = "Rimuovere prima i jumper"
                iPostAction = 2
            Case 18
                cPostActionError = "Data-Ora errata"
                iPostAction = 2

            Case 19
                cPostActionError = "CAN NOT PERFORM SALES"
                iPostAction = 2
            Case 20
                cPostActionError = "Documento fiscale aperto, chiudere documento."
                iPostAction = 2
            Case 21
                cPostActionError = "Pagamento non valido"
                iPostAction = 2

            Case 22
                cPostActionError = "Entrate - Prelievi in corso"
                iPostAction = 2
            Case 23
                cPostActionError = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                iPostAction = 2
            Case 24
                cPostActionError = "Errore prezzo"
                iPostAction = 2

            Case 25
                cPostActionError = "Protocollo ONLINE attivo"
                iPostAction = 2
            ' Busy is the only code that yields action 1, which keeps it apart from real errors;
            ' its text asks for the command to be sent again.
            Case 26
                cPostActionError = "Stampante Busy, reinviare il comando"
                iPostAction = 1
            ' Action 9 groups codes whose texts point to device, memory or limit problems, such as
            ' 27, 29, 42, 43, 45 to 50, 52, 60 and 87 to 90.
            Case 27
                cPostActionError = "Operazione di vendita non valida"
                iPostAction = 9

            Case 28
                cPostActionError = "Sconto - Aumento non valido"
                iPostAction = 2
            Case 29
                cPostActionError = "Raggiunto limite massimo Programmazione Intestazioni documento"
                iPostAction = 9
            Case 30
                cPostActionError = "Un report utente risulta aperto"
                iPostAction = 2

            ' Codes 30 and 31 share one text and action, like 4 and 5 above.
            Case 31
                cPostActionError = "Un report utente risulta aperto"
                iPostAction = 2
            Case 32
                cPostActionError = "La memoria fiscale non ha transazioni"
                iPostAction = 2
            Case 33
                cPostActionError = "Numero Sconto-Aumento non valido"
                iPostAction = 2

            Case 34
                cPostActionError = "Raggiunto limite massimo PLU registrabili"
                iPostAction = 2
            Case 35
                cPostActionError = "Errore nell'invio dei dati BMP"
                iPostAction = 2
            Case 36
                cPostActionError = "Il numero di indice del BMP non esiste"
                iPostAction = 2

            Case 37
                cPostActionError = "Numero categoria inesistente"
                iPostAction = 2
            Case 38
                cPostActionError = "Indice ID della stampante errato"
                iPostAction = 2
            Case 39
                cPostActionError = "Tipo di stampa errato"
                iPostAction = 2

            Case 40
                cPostActionError = "Indice ID unita errato"
                iPostAction = 2
            Case 41
                cPostActionError = "Impossibile effettuare ulteriori vendite"
                iPostAction = 2
            Case 42
                cPostActionError = "Errore tastiera - Tastiera scollegata"
                iPostAction = 9

            Case 43
                cPostActionError = "Problema batteria tampone"
                iPostAction = 9
            ' Action 4 covers states such as paper out (44), an open paper cover (51) and the RT
            ' menu (54). Later it also covers 80, 91 to 95 and 97 to 101.
            Case 44
                cPostActionError = "Carta finita"
                iPostAction = 4
            Case 45
                cPostActionError = "Errore taglierina"
                iPostAction = 9

            Case 46
                cPostActionError = "Stampante scollegata"
                iPostAction = 9
            Case 47
                cPostActionError = "Stampante surriscaldata"
                iPostAction = 9
            Case 48
                cPostActionError = "Memoria fiscale scollegata"
                iPostAction = 9

            Case 49
                cPostActionError = "Fatal error"
                iPostAction = 9
            Case 50
                cPostActionError = "Jumper ancora inseriti. Rimuovere jumper"
                iPostAction = 9
            Case 51
                cPostActionError = "Sportello rotolo carta aperto"
                iPostAction = 4

            Case 52
                cPostActionError = "Raggiunto limite massimo aliquote IVA programmabili"
                iPostAction = 9
            Case 53
                cPostActionError = "Nessun altra linea"
                iPostAction = 2
            Case 54
                cPostActionError = "RT nel menu - premere CL su tastiera"
                iPostAction = 4

            Case 55
                cPostActionError = "Nessun Ticket di sconto"
                iPostAction = 2
            Case 56
                cPostActionError = "Non supportato"
                iPostAction = 2
            Case 57
                cPostActionError = "Accesso non consentito per attuale operatore"
                iPostAction = 2

            Case 58
                cPostActionError = "Baud Rate errato"
                iPostAction = 2
            Case 59
                cPostActionError = "PLU non attivo"
                iPostAction = 2
            Case 60
                cPostActionError = "Memoria Fiscale esaurita"
                iPostAction = 9

            Case 61
                cPostActionError = "Valore troppo grande"
                iPostAction = 2
            Case 62
                cPostActionError = "Parametro di somma o eliminazione non valido"
                iPostAction = 2
            Case 63
                cPostActionError = "Dipartimento non attivo"
                iPostAction = 2

            Case 64
                cPostActionError = "Impossibile aprire il cassetto"
                iPostAction = 2
            Case 65
                cPostActionError = "Nessuna ricevuta aperta"
                iPostAction = 2
            Case 66
                cPostActionError = "Errore nei report SD"
                iPostAction = 2

            Case 67
                cPostActionError = "Limite di sconto o markup superato."
                iPostAction = 2
            Case 68
                cPostActionError = "Zero sconto o markup"
                iPostAction = 2
            Case 69
                cPostActionError = "Descrizione vuota"
                iPostAction = 2

            Case 70
                cPostActionError = "Codice chiave errato"
                iPostAction = 2
            Case 71
                cPostActionError = "Errore in indice del Cliente"
                iPostAction = 2
            Case 72
                cPostActionError = "Codice Cliente errato"
                iPostAction = 2

            Case 73
                cPostActionError = "Bonus fuori limite"
                iPostAction = 2
            Case 74
                cPostActionError = "Indice di link promozione errata"
                iPostAction = 2
            Case 75
                cPostActionError = "PAROLA NON AMMESSA (TOTALE)"
                iPostAction = 2

            Case 76
                cPostActionError = "Errore nei dati del codice a barre"
                iPostAction = 2
            Case 77
                cPostActionError = "Modifica non consentita per il tipo di pagamento"
                iPostAction = 2
            Case 78
                cPostActionError = "Inserire importo del pagamento"
                iPostAction = 2

            Case 79
                cPostActionError = "Stesse righe di intestazione"
                iPostAction = 2
            Case 80
                cPostActionError = "Nel messaggio di errore"
                iPostAction = 4
            Case 81
                cPostActionError = "Dati SD non trovati"
                iPostAction = 2

            Case 82
                cPostActionError = "Non ci sono altri dati da leggere da SD"
                iPostAction = 2
            Case 83
                cPostActionError = "Impostare il limite per leggere i dati SD"
                iPostAction = 2
            Case 84
                cPostActionError = "Totale scontrino negativo"
                iPostAction = 2

            Case 85
                cPostActionError = "Importo di vendita della ricevuta superato"
                iPostAction = 2
            Case 86
                cPostActionError = "Importo delle vendite giornaliere superato"
                iPostAction = 2
            Case 87
                cPostActionError = "SD piena"
                iPostAction = 9

            Case 88
                cPostActionError = "SD vecchia"
                iPostAction = 9
            Case 89
                cPostActionError = "Fuori limite SD"
                iPostAction = 9
            Case 90
                cPostActionError = "Problema su Comm. fiscale"
                iPostAction = 9

            Case 91
                cPostActionError = "Al momento impossibile inviare e-mail"
                iPostAction = 4
            Case 92
                cPostActionError = "Un report EJ gia in esecuzione"
                iPostAction = 4
            Case 93
                cPostActionError = "Un report di Memoria Fiscale gia in esecuzione"
                iPostAction = 4

            Case 94
                cPostActionError = "Scontrino gia aperto da tastiera"
                iPostAction = 4
            Case 95
                cPostActionError = "In trasferimento Electronic Journal"
                iPostAction = 4
            ' Code 96 is the only code that yields action 3, between the action 4 codes on either
            ' side of it.
            Case 96
                cPostActionError = "Non è possibile trasferire pagamento"
                iPostAction = 3

            Case 97
                cPostActionError = "Display Disconnesso"
                iPostAction = 4
            Case 98
                cPostActionError = "Disconnessione DGFE"
                iPostAction = 4
            Case 99
                cPostActionError = "Errore Batteria"
                iPostAction = 4

            Case 100
                cPostActionError = "Totale documento a zero"
                iPostAction = 4
            Case 101
                cPostActionError = "In esecuzione comando FTP"
                iPostAction = 4
            Case 102
                cPostActionError = "Tipo di pagamento del credito"
                iPostAction = 2

            ' From 103 to 120 the same number means different things per model family. A model
            ' text containing HYDRA, RT30, DCR or RTW800 takes the first branch, and all other
            ' models take the second. The first family's texts and actions equal those of the
            ' fixed codes 47 higher: 103 matches 150, 111 matches 158 and 120 matches 167.
            Case 103
                ' Or does not short-circuit, so all four Contains calls always run. The trailing =
                ' True applies only to the last test and does not change the combined result.
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Errore Numero di Indice del Bonus"
                    iPostAction = 2
                Else
                    cPostActionError = "Numero di Fattura non valido"
                    iPostAction = 2
                End If

            ' The second family's texts run ahead of the first family's. For example, 104 reads
            ' Numero massimo Fattura here, while the first family reaches that text only at 110,
            ' and it is also the fixed meaning of 157.
            Case 104
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Nessun altro Cliente"
                    iPostAction = 2
                Else
                    cPostActionError = "Numero massimo Fattura"
                    iPostAction = 2
                End If

            Case 105
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Cliente in black list"
                    iPostAction = 2
                Else
                    cPostActionError = "Testo Fattura errato"
                    iPostAction = 2
                End If

            Case 106
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Selezionare prima il Cliente"
                    iPostAction = 2
                Else
                    cPostActionError = "Ethernet disattivo"
                    iPostAction = 2
                End If

            Case 107
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Credito non consentito per il Cliente selezionato"
                    iPostAction = 2
                Else
                    cPostActionError = "ECR in modalita trasferimento"
                    iPostAction = 2
                End If

            Case 108
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Limite di credito del cliente superato"
                    iPostAction = 2
                Else
                    cPostActionError = "Impossibile aprire Annullamento"
                    iPostAction = 2
                End If

            Case 109
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Numero di Fattura non valido"
                    iPostAction = 2
                Else
                    cPostActionError = "Impossibile aprire Reso Merce"
                    iPostAction = 2
                End If

            Case 110
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Numero massimo Fattura"
                    iPostAction = 2
                Else
                    cPostActionError = "ECR disattivato"
                    iPostAction = 2
                End If

            ' In the second family, 111 carries action 9 and 112 carries action 4, while the first
            ' family keeps action 2 for both numbers.
            Case 111
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "In batch procedura aggiornamento cliente"
                    iPostAction = 2
                Else
                    cPostActionError = "CERTIFICATO DISPOSITIVO scaduto"
                    iPostAction = 9
                End If

            Case 112
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Massimo totale giornaliero"
                    iPostAction = 2
                Else
                    cPostActionError = "Risposta stato RT PERIODO INATTIVO"
                    iPostAction = 4
                End If

            ' Inside the second family, models containing AURA get the next message along. At 113,
            ' AURA reads Serial Number errato, which other second-family models get only at 114.
            ' The AURA test runs only after the four-family test fails, so a text containing both
            ' HYDRA and AURA takes the first branch.
            Case 113
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Testo Fattura errato"
                    iPostAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "Serial Number errato"
                        iPostAction = 4
                    Else
                        cPostActionError = "Codice errato per abilitare la funzionalita RT"
                        iPostAction = 4
                    End If
                End If

            Case 114
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Ethernet disattivo"
                    iPostAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "Scontrino gia in Reso Merce o gia Annullato"
                        iPostAction = 2
                    Else
                        cPostActionError = "Serial Number errato"
                        iPostAction = 4
                    End If
                End If

            ' The same one-step shift holds here. AURA gets Scontrino non presente at 115, which
            ' other second-family models get at 116.
            Case 115
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "ECR in modalita trasferimento"
                    iPostAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "Scontrino non presente per Reso Merce o Annullo"
                        iPostAction = 2
                    Else
                        cPostActionError = "Scontrino gia in Reso Merce o gia Annullato"
                        iPostAction = 2
                    End If
                End If

            Case 116
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Impossibile aprire Annullamento"
                    iPostAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "Il totale Reso Merce supera il max consentito"
                        iPostAction = 2
                    Else
                        cPostActionError = "Scontrino non presente per Reso Merce o Annullo"
                        iPostAction = 2
                    End If
                End If

            Case 117
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Impossibile aprire Reso Merce"
                    iPostAction = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "Reso Merce o Annullo importo errato"
                        iPostAction = 2
                    Else
                        cPostActionError = "Il totale Reso Merce supera il max consentito"
                        iPostAction = 2
                    End If
                End If

            ' In the first family, 118 and 119 use action 9, matching the fixed codes 165 and 166,
            ' while the second family keeps action 2 for both numbers.
            Case 118
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "ECR disattivato"
                    iPostAction = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        iPostAction = 2
                    Else
                        cPostActionError = "Reso Merce o Annullo importo errato"
                        iPostAction = 2
                    End If
                End If

            Case 119
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "CERTIFICATO DISPOSITIVO scaduto"
                    iPostAction = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        iPostAction = 2
                    Else
                        cPostActionError = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        iPostAction = 2
                    End If
                End If

            ' For AURA, 120 gives the same text and action as Case Else, so an AURA 120 looks like
            ' an unknown code except in MsgCodice.
            Case 120
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") = True Then
                    cPostActionError = "Risposta stato RT PERIODO INATTIVO"
                    iPostAction = 4
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        cPostActionError = "Codice non riconosciuto"
                        iPostAction = 2
                    Else
                        cPostActionError = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        iPostAction = 2
                    End If
                End If


            ' Codes 121 to 128 repeat, without any model test, the texts and actions that non-AURA
            ' second-family models get at 113 to 120. For example, 121 equals their 113 and 128
            ' equals their 120.
            Case 121
                cPostActionError = "Codice errato per abilitare la funzionalita RT"
                iPostAction = 4
            Case 122
                cPostActionError = "Serial Number errato"
                iPostAction = 4
            Case 123
                cPostActionError = "Scontrino gia in Reso Merce o gia Annullato"
                iPostAction = 2

            Case 124
                cPostActionError = "Scontrino non presente per Reso Merce o Annullo"
                iPostAction = 2
            Case 125
                cPostActionError = "Il totale Reso Merce supera il max consentito"
                iPostAction = 2
            Case 126
                cPostActionError = "Reso Merce o Annullo importo errato"
                iPostAction = 2

            Case 127
                cPostActionError = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                iPostAction = 2
            Case 128
                cPostActionError = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                iPostAction = 2

            ' No Case exists between 128 and 150, so those values go to Case Else. Codes 150 to
            ' 167 carry the first family's meanings of 103 to 120 for every model.
            Case 150
                cPostActionError = "Errore Numero di Indice del Bonus"
                iPostAction = 2
            Case 151
                cPostActionError = "Nessun altro Cliente"
                iPostAction = 2
            Case 152
                cPostActionError = "Cliente in black list"
                iPostAction = 2

            Case 153
                cPostActionError = "Selezionare prima il Cliente"
                iPostAction = 2
            Case 154
                cPostActionError = "Credito non consentito per il Cliente selezionato"
                iPostAction = 2
            Case 155
                cPostActionError = "Limite di credito del cliente superato"
                iPostAction = 2

            Case 156
                cPostActionError = "Numero di Fattura non valido"
                iPostAction = 2
            Case 157
                cPostActionError = "Numero massimo Fattura"
                iPostAction = 2
            Case 158
                cPostActionError = "In batch procedura aggiornamento cliente"
                iPostAction = 2

            Case 159
                cPostActionError = "Massimo totale giornaliero"
                iPostAction = 2
            Case 160
                cPostActionError = "Testo Fattura errato"
                iPostAction = 2
            Case 161
                cPostActionError = "Ethernet disattivo"
                iPostAction = 2

            Case 162
                cPostActionError = "ECR in modalita trasferimento"
                iPostAction = 2
            Case 163
                cPostActionError = "Impossibile aprire Annullamento"
                iPostAction = 2
            Case 164
                cPostActionError = "Impossibile aprire Reso Merce"
                iPostAction = 2

            Case 165
                cPostActionError = "ECR disattivato"
                iPostAction = 9
            Case 166
                cPostActionError = "CERTIFICATO DISPOSITIVO scaduto"
                iPostAction = 9
            Case 167
                cPostActionError = "Risposta stato RT PERIODO INATTIVO"
                iPostAction = 4

            ' Codes 168 to 175 repeat the texts and actions of 121 to 128 one for one: actions 4
            ' for the first two, then 2.
            Case 168
                cPostActionError = "Codice errato per abilitare la funzionalita RT"
                iPostAction = 4
            Case 169
                cPostActionError = "Serial Number errato"
                iPostAction = 4
            Case 170
                cPostActionError = "Scontrino gia in Reso Merce o gia Annullato"
                iPostAction = 2

            Case 171
                cPostActionError = "Scontrino non presente per Reso Merce o Annullo"
                iPostAction = 2
            Case 172
                cPostActionError = "Il totale Reso Merce supera il max consentito"
                iPostAction = 2
            Case 173
                cPostActionError = "Reso Merce o Annullo importo errato"
                iPostAction = 2

            Case 174
                cPostActionError = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                iPostAction = 2
            Case 175
                cPostActionError = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                iPostAction = 2
            ' 176 is the highest listed code, and its text appears nowhere else in the table.
            Case 176
                cPostActionError = "Indice POS inesistente"
                iPostAction = 2

            ' Anything not listed, including negative results of the hex parse, 129 to 149 and
            ' every value above 176, is reported as unrecognised with action 2.
            Case Else
                cPostActionError = "Codice non riconosciuto"
                iPostAction = 2

        End Select

        ' The four fields are written together only at the end, so a failing parse leaves all of
        ' them at their previous values rather than half updated.
        PostAction = iPostAction
        PostActionError = cPostActionError

        ' The decimal form of the parsed value is stored, not the original text: "1A" becomes "26"
        ' and "7F" becomes "127".
        MsgCodice = i.ToString.Trim
        MsgDescrizione = cPostActionError
    End Sub

#End Region


    ''' <summary>
    ''' Plays the click sound unless BloccaAudio is set, then closes the form. It does not check
    ''' LockKey, so it works even while a command button is sending.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    ''' <summary>
    ''' Same sound-then-close behaviour as the picture box, attached to a second control.
    ''' </summary>
    Private Sub Button414_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button414.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    ''' <summary>
    ''' Sends one fixed command chosen by model family under the LockKey guard. The four command
    ''' buttons below repeat these steps exactly, differing only in the command numbers.
    ''' </summary>
    Private Sub Button91_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button91.Click
        ' A click that arrives while LockKey is still set is dropped entirely, sound included.
        If LockKey Then Exit Sub
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        LockKey = True
        ' Timer2 stays stopped for the whole send and is restarted only after the transport call
        ' has returned.
        Timer2.Enabled = False

        Dim cmd As String = ""

        ' Models are tested in this order, so a text matching both HELIOS and HYDRA gets the
        ' HELIOS command. HELIOS and EDOPLUS share one command, and the HYDRA form carries an
        ' extra 0 field before the closing slash.
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            cmd = ")/9/"
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            cmd = ")/118/0/"
        ElseIf Modello.ToUpper.Contains("AURA") Then
            cmd = ")/11/"
        End If

        Dim sRet As Boolean = False
        ' CommType selects the sender: 1 calls InviaUnoRS232, 2 InviaUnoUDP, 3 InviaUnoTCP and 4
        ' InviaUnoTCP_DCR. With any other value nothing is sent, but the lock and timer are still
        ' reset below.
        If CommType = 1 Then
            sRet = InviaUnoRS232(cmd)
        ElseIf CommType = 2 Then
            sRet = InviaUnoUDP(cmd)
        ElseIf CommType = 3 Then
            sRet = InviaUnoTCP(cmd)
        ElseIf CommType = 4 Then
            sRet = InviaUnoTCP_DCR(cmd)
        End If

        ' The lock is cleared whether the sender returned True or False. Timer2 then restarts with
        ' a 200 ms interval.
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Same flow as Button91_Click. The command is 7 for HELIOS and EDOPLUS, 13 with a 0 field for
    ''' HYDRA and 15 for AURA.
    ''' </summary>
    Private Sub Button90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button90.Click
        If LockKey Then Exit Sub
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        LockKey = True
        Timer2.Enabled = False

        Dim cmd As String = ""

        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            cmd = ")/7/"
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            cmd = ")/13/0/"
        ElseIf Modello.ToUpper.Contains("AURA") Then
            cmd = ")/15/"
        End If

        Dim sRet As Boolean = False
        ' The transport is dispatched exactly as in Button91_Click, using the same four CommType
        ' values.
        If CommType = 1 Then
            sRet = InviaUnoRS232(cmd)
        ElseIf CommType = 2 Then
            sRet = InviaUnoUDP(cmd)
        ElseIf CommType = 3 Then
            sRet = InviaUnoTCP(cmd)
        ElseIf CommType = 4 Then
            sRet = InviaUnoTCP_DCR(cmd)
        End If

        ' Unlocks and re-arms Timer2 at 200 ms regardless of the send result, as in the other
        ' command buttons.
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Same flow as Button91_Click. The command is 39 for HELIOS and EDOPLUS, 90 with a 0 field for
    ''' HYDRA and 6 for AURA.
    ''' </summary>
    Private Sub Button112_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button112.Click
        If LockKey Then Exit Sub
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        LockKey = True
        Timer2.Enabled = False

        Dim cmd As String = ""

        ' HELIOS and EDOPLUS are tested before HYDRA and AURA here as well, so the same precedence
        ' applies to overlapping model texts.
        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            cmd = ")/39/"
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            cmd = ")/90/0/"
        ElseIf Modello.ToUpper.Contains("AURA") Then
            cmd = ")/6/"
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

        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Same flow as Button91_Click. The command is 72 for HELIOS and EDOPLUS, 61 with a 0 field for
    ''' HYDRA and 106 for AURA.
    ''' </summary>
    Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button102.Click
        If LockKey Then Exit Sub
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        LockKey = True
        Timer2.Enabled = False

        Dim cmd As String = ""

        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            cmd = ")/72/"
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            cmd = ")/61/0/"
        ElseIf Modello.ToUpper.Contains("AURA") Then
            cmd = ")/106/"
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

        ' The lock is released only after the sender call has returned, so a second click during
        ' the send is ignored.
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Same flow as Button91_Click. The command is 76 for HELIOS and EDOPLUS, 62 with a 0 field for
    ''' HYDRA and 105 for AURA.
    ''' </summary>
    Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button101.Click
        If LockKey Then Exit Sub
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        LockKey = True
        Timer2.Enabled = False

        Dim cmd As String = ""

        If Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Then
            cmd = ")/76/"
        ElseIf Modello.ToUpper.Contains("HYDRA") Then
            cmd = ")/62/0/"
        ElseIf Modello.ToUpper.Contains("AURA") Then
            cmd = ")/105/"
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

        ' Final reset: the lock is cleared and Timer2 restarts at 200 ms, as in every command
        ' button in this file.
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

End Class
