' Turns a hexadecimal reply code, whose messages concern receipts, fiscal memory, paper, operators
' and customers, into a decimal code string and an Italian description. DammiPostaction is the
' only method: it parses the hex text, picks a message and a numeric class through one Select
' Case, and leaves its result in the two fields MsgCodice and MsgDescrizione instead of returning
' it. For codes 103 to 120 the message also depends on the Modello text, so the same number can
' mean different things on different device families. Each call overwrites both fields, so they
' always hold the outcome of the latest call.
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms

Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form

#Region "Variabili"

    ''' <summary>
    ''' Decimal form of the last parsed code, e.g. "26" after the hex input "1A"; written only at
    ''' the end of DammiPostaction, so a call that throws while parsing leaves the previous value in
    ''' place.
    ''' </summary>
    Private MsgCodice As String
    ''' <summary>
    ''' Description chosen for the last parsed code; it is set in the same step as MsgCodice, so the
    ''' two fields always describe the same code after a call that completes.
    ''' </summary>
    Private MsgDescrizione As String

#End Region

#Region "Funzioni ed Eventi"

    ''' <summary>
    ''' Looks up cNum, a base-16 string, and stores its decimal value and message in MsgCodice and
    ''' MsgDescrizione. Text that is not valid hex makes Convert throw before either field is
    ''' touched. More than eight hex digits overflow Int32 and throw as well.
    ''' </summary>
    Private Sub DammiPostaction(ByVal cNum As String)

        ' Holds the parsed code. It is declared Long but filled from Int32, so its range is that
        ' of Int32, including negative values.
        Dim nCod As Long
        ' Numeric class of the code, set by every branch. Code 0 alone gets 0 and the busy reply
        ' 26 alone gets 1. Code 96 alone gets 3. Paper, door, menu and similar waiting states get
        ' 4, hardware, memory and certificate faults get 9, and everything else, including unknown
        ' codes, gets 2.
        Dim retCod As Integer = 0
        ' Starts empty but every branch of the Select, Case Else included, assigns it, so
        ' MsgDescrizione is never left empty by a completed call.
        Dim retMsg As String = ""

        ' Base-16 parse: "1A" gives 26 and "96" gives 150, not 96, so the case labels below are
        ' decimal values of hex input. Eight digits with the top bit set, such as "FFFFFFFF", come
        ' out negative as two's complement (-1) and fall to Case Else.
        nCod = Convert.ToInt32(cNum, 16)

        ' Cases are decimal and checked by value. 0 to 102 map the same on every model, 103 to 120
        ' branch on Modello, and 121 to 128 and 150 to 176 are fixed again. Numbers 129 to 149,
        ' above 176 or negative reach Case Else.
        Select Case nCod

            ' Zero is the only code that reports success and the only one whose class is 0.
            Case 0
                retMsg = "Comando Elaborato correttamente"
                retCod = 0
            Case 1
                retMsg = "Campi del comando insufficienti"
                retCod = 2
            Case 2
                retMsg = "Presente campo comando in eccesso o troppo lungo"
                retCod = 2
            Case 3
                retMsg = "Campo del comando troppo corto"
                retCod = 2
            Case 4
                retMsg = "Controllare i campi del comando"
                retCod = 2
            Case 5
                retMsg = "Controllare i campi del comando"
                retCod = 2
            Case 6
                retMsg = "Comando non supportato"
                retCod = 2
            ' Codes 4 and 5 give the same text. Messages here are not unique per code, so the
            ' description alone cannot tell codes apart; MsgCodice can.
            Case 7
                retMsg = "Il PLU non esiste"
                retCod = 2
            Case 8
                retMsg = "Il reparto non esiste"
                retCod = 2
            Case 9
                retMsg = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                retCod = 2
            Case 10
                retMsg = "Numero operatore inesistente"
                retCod = 2
            Case 11
                retMsg = "Password operatore errata"
                retCod = 2
            Case 12
                retMsg = "Pagamento inesistente"
                retCod = 2
            Case 13
                retMsg = "Il record fiscale richiesto non esiste"
                retCod = 2
            Case 14
                retMsg = "Il tipo di record fiscale richiesto non esiste"
                retCod = 2
            Case 15
                retMsg = "Tipo di stampa errata"
                retCod = 2
            Case 16
                retMsg = "Giornata aperta, effettuare azzeramento Z1"
                retCod = 2
            Case 17
                retMsg = "Rimuovere prima i jumper"
                retCod = 2
            Case 18
                retMsg = "Data-Ora errata"
                retCod = 2
            Case 19
                retMsg = "CAN NOT PERFORM SALES"
                retCod = 2
            Case 20
                retMsg = "Documento fiscale aperto, chiudere documento."
                retCod = 2
            Case 21
                retMsg = "Pagamento non valido"
                retCod = 2
            Case 22
                retMsg = "Entrate - Prelievi in corso"
                retCod = 2
            Case 23
                retMsg = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                retCod = 2
            Case 24
                retMsg = "Errore prezzo"
                retCod = 2
            Case 25
                retMsg = "Protocollo ONLINE attivo"
                retCod = 2
            Case 26
                retMsg = "Stampante Busy, reinviare il comando"
                retCod = 1
            ' 26 (hex "1A") is the only code with class 1, marking a busy device for which the
            ' message says to resend the same command.
            Case 27
                retMsg = "Operazione di vendita non valida"
                retCod = 9
            ' 27 is an invalid sale, yet it sits in class 9 with the hardware faults, not class 2
            ' with the other command errors.
            Case 28
                retMsg = "Sconto - Aumento non valido"
                retCod = 2
            Case 29
                retMsg = "Raggiunto limite massimo Programmazione Intestazioni documento"
                retCod = 9
            Case 30
                retMsg = "Un report utente risulta aperto"
                retCod = 2
            Case 31
                retMsg = "Un report utente risulta aperto"
                retCod = 2
            Case 32
                retMsg = "La memoria fiscale non ha transazioni"
                retCod = 2
            Case 33
                retMsg = "Numero Sconto-Aumento non valido"
                retCod = 2
            Case 34
                retMsg = "Raggiunto limite massimo PLU registrabili"
                retCod = 2
            Case 35
                retMsg = "Errore nell'invio dei dati BMP"
                retCod = 2
            Case 36
                retMsg = "Il numero di indice del BMP non esiste"
                retCod = 2
            Case 37
                retMsg = "Numero categoria inesistente"
                retCod = 2
            Case 38
                retMsg = "Indice ID della stampante errato"
                retCod = 2
            Case 39
                retMsg = "Tipo di stampa errato"
                retCod = 2
            Case 40
                retMsg = "Indice ID unita errato"
                retCod = 2
            Case 41
                retMsg = "Impossibile effettuare ulteriori vendite"
                retCod = 2
            Case 42
                retMsg = "Errore tastiera - Tastiera scollegata"
                retCod = 9
            Case 43
                retMsg = "Problema batteria tampone"
                retCod = 9
            Case 44
                retMsg = "Carta finita"
                retCod = 4
            ' Paper out is class 4, grouped with other conditions the operator clears at the
            ' device, such as the open paper door (51) and the menu state (54).
            Case 45
                retMsg = "Errore taglierina"
                retCod = 9
            Case 46
                retMsg = "Stampante scollegata"
                retCod = 9
            Case 47
                retMsg = "Stampante surriscaldata"
                retCod = 9
            Case 48
                retMsg = "Memoria fiscale scollegata"
                retCod = 9
            Case 49
                retMsg = "Fatal error"
                retCod = 9
            Case 50
                retMsg = "Jumper ancora inseriti. Rimuovere jumper"
                retCod = 9
            Case 51
                retMsg = "Sportello rotolo carta aperto"
                retCod = 4
            Case 52
                retMsg = "Raggiunto limite massimo aliquote IVA programmabili"
                retCod = 9
            Case 53
                retMsg = "Nessun altra linea"
                retCod = 2
            Case 54
                retMsg = "RT nel menu - premere CL su tastiera"
                retCod = 4
            Case 55
                retMsg = "Nessun Ticket di sconto"
                retCod = 2
            Case 56
                retMsg = "Non supportato"
                retCod = 2
            Case 57
                retMsg = "Accesso non consentito per attuale operatore"
                retCod = 2
            Case 58
                retMsg = "Baud Rate errato"
                retCod = 2
            Case 59
                retMsg = "PLU non attivo"
                retCod = 2
            Case 60
                retMsg = "Memoria Fiscale esaurita"
                retCod = 9
            Case 61
                retMsg = "Valore troppo grande"
                retCod = 2
            Case 62
                retMsg = "Parametro di somma o eliminazione non valido"
                retCod = 2
            Case 63
                retMsg = "Dipartimento non attivo"
                retCod = 2
            Case 64
                retMsg = "Impossibile aprire il cassetto"
                retCod = 2
            Case 65
                retMsg = "Nessuna ricevuta aperta"
                retCod = 2
            Case 66
                retMsg = "Errore nei report SD"
                retCod = 2
            Case 67
                retMsg = "Limite di sconto o markup superato."
                retCod = 2
            Case 68
                retMsg = "Zero sconto o markup"
                retCod = 2
            Case 69
                retMsg = "Descrizione vuota"
                retCod = 2
            Case 70
                retMsg = "Codice chiave errato"
                retCod = 2
            Case 71
                retMsg = "Errore in indice del Cliente"
                retCod = 2
            Case 72
                retMsg = "Codice Cliente errato"
                retCod = 2
            Case 73
                retMsg = "Bonus fuori limite"
                retCod = 2
            Case 74
                retMsg = "Indice di link promozione errata"
                retCod = 2
            Case 75
                retMsg = "PAROLA NON AMMESSA (TOTALE)"
                retCod = 2
            Case 76
                retMsg = "Errore nei dati del codice a barre"
                retCod = 2
            Case 77
                retMsg = "Modifica non consentita per il tipo di pagamento"
                retCod = 2
            Case 78
                retMsg = "Inserire importo del pagamento"
                retCod = 2
            Case 79
                retMsg = "Stesse righe di intestazione"
                retCod = 2
            Case 80
                ' Text and class stay as given here; changing a string changes what the user sees
                ' for that exact code.
                retMsg = "Nel messaggio di errore"
                retCod = 4
            Case 81
                retMsg = "Dati SD non trovati"
                retCod = 2
            Case 82
                retMsg = "Non ci sono altri dati da leggere da SD"
                retCod = 2
            Case 83
                retMsg = "Impostare il limite per leggere i dati SD"
                retCod = 2
            Case 84
                retMsg = "Totale scontrino negativo"
                retCod = 2
            Case 85
                retMsg = "Importo di vendita della ricevuta superato"
                retCod = 2
            Case 86
                retMsg = "Importo delle vendite giornaliere superato"
                retCod = 2
            Case 87
                retMsg = "SD piena"
                retCod = 9
            Case 88
                retMsg = "SD vecchia"
                retCod = 9
            Case 89
                retMsg = "Fuori limite SD"
                retCod = 9
            Case 90
                retMsg = "Problema su Comm. fiscale"
                retCod = 9
            Case 91
                retMsg = "Al momento impossibile inviare e-mail"
                retCod = 4
            Case 92
                retMsg = "Un report EJ gia in esecuzione"
                retCod = 4
            Case 93
                retMsg = "Un report di Memoria Fiscale gia in esecuzione"
                retCod = 4
            Case 94
                retMsg = "Scontrino gia aperto da tastiera"
                retCod = 4
            Case 95
                retMsg = "In trasferimento Electronic Journal"
                retCod = 4
            Case 96
                retMsg = "Non è possibile trasferire pagamento"
                retCod = 3
            ' 96 is the only code placed in class 3.
            Case 97
                retMsg = "Display Disconnesso"
                retCod = 4
            Case 98
                retMsg = "Disconnessione DGFE"
                retCod = 4
            Case 99
                retMsg = "Errore Batteria"
                retCod = 4
            Case 100
                retMsg = "Totale documento a zero"
                retCod = 4
            Case 101
                retMsg = "In esecuzione comando FTP"
                retCod = 4
            Case 102
                retMsg = "Tipo di pagamento del credito"
                retCod = 2
            ' From 103 to 120 the meaning depends on the model. For a Modello containing HYDRA
            ' each code equals the fixed code 47 higher: 103 matches 150, and 120 matches 167.
            ' Other models use a different layout worked out case by case below.
            Case 103
                ' Modello is upper-cased before Contains, so "Hydra" or "hydra" match too. Since
                ' its ToUpper is called, Modello must hold a string whenever a code from 103 to
                ' 120 can arrive.
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Errore Numero di Indice del Bonus"
                    retCod = 2
                Else
                    ' Outside HYDRA, codes 103 to 112 reuse the texts of the fixed codes 156 to
                    ' 167, but not in steady steps. 103 and 104 match 156 and 157, while 105
                    ' matches 160, skipping 158 and 159.
                    retMsg = "Numero di Fattura non valido"
                    retCod = 2
                End If
            Case 104
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Nessun altro Cliente"
                    retCod = 2
                Else
                    retMsg = "Numero massimo Fattura"
                    retCod = 2
                End If
            Case 105
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Cliente in black list"
                    retCod = 2
                Else
                    retMsg = "Testo Fattura errato"
                    retCod = 2
                End If
            Case 106
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Selezionare prima il Cliente"
                    retCod = 2
                Else
                    retMsg = "Ethernet disattivo"
                    retCod = 2
                End If
            Case 107
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Credito non consentito per il Cliente selezionato"
                    retCod = 2
                Else
                    retMsg = "ECR in modalita trasferimento"
                    retCod = 2
                End If
            Case 108
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Limite di credito del cliente superato"
                    retCod = 2
                Else
                    retMsg = "Impossibile aprire Annullamento"
                    retCod = 2
                End If
            Case 109
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Numero di Fattura non valido"
                    retCod = 2
                Else
                    retMsg = "Impossibile aprire Reso Merce"
                    retCod = 2
                End If
            Case 110
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Numero massimo Fattura"
                    retCod = 2
                Else
                    ' Here ECR disattivato is class 2, while the same text on HYDRA 118 and on
                    ' code 165 is class 9; the class follows the code and model, not the text.
                    retMsg = "ECR disattivato"
                    retCod = 2
                End If
            Case 111
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "In batch procedura aggiornamento cliente"
                    retCod = 2
                Else
                    ' On models other than HYDRA the expired device certificate arrives as 111 and
                    ' is class 9, like its fixed counterpart 166.
                    retMsg = "CERTIFICATO DISPOSITIVO scaduto"
                    retCod = 9
                End If
            Case 112
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Massimo totale giornaliero"
                    retCod = 2
                Else
                    retMsg = "Risposta stato RT PERIODO INATTIVO"
                    retCod = 4
                End If
            Case 113
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Testo Fattura errato"
                    retCod = 2
                Else
                    ' From 113 on, AURA is tested as a second step only after HYDRA failed, so a
                    ' model string holding both words is handled as HYDRA. AURA runs one text
                    ' ahead of the other non-HYDRA models: AURA 113 is Serial Number errato, the
                    ' text others get at 114.
                    If Modello.ToUpper.Contains("AURA") Then
                        retMsg = "Serial Number errato"
                        retCod = 4
                    Else
                        ' For models that are neither HYDRA nor AURA, 113 to 120 match fixed codes
                        ' 121 to 128, eight higher. For example, 113 here equals 121, and 120
                        ' equals 128.
                        retMsg = "Codice errato per abilitare la funzionalita RT"
                        retCod = 4
                    End If
                End If
            Case 114
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Ethernet disattivo"
                    retCod = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        ' For AURA, 114 to 119 match fixed codes 123 to 128, nine higher. For
                        ' example, 114 equals 123.
                        retMsg = "Scontrino gia in Reso Merce o gia Annullato"
                        retCod = 2
                    Else
                        retMsg = "Serial Number errato"
                        retCod = 4
                    End If
                End If
            Case 115
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "ECR in modalita trasferimento"
                    retCod = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        retMsg = "Scontrino non presente per Reso Merce o Annullo"
                        retCod = 2
                    Else
                        retMsg = "Scontrino gia in Reso Merce o gia Annullato"
                        retCod = 2
                    End If
                End If
            Case 116
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Impossibile aprire Annullamento"
                    retCod = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        retMsg = "Il totale Reso Merce supera il max consentito"
                        retCod = 2
                    Else
                        retMsg = "Scontrino non presente per Reso Merce o Annullo"
                        retCod = 2
                    End If
                End If
            Case 117
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Impossibile aprire Reso Merce"
                    retCod = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        retMsg = "Reso Merce o Annullo importo errato"
                        retCod = 2
                    Else
                        retMsg = "Il totale Reso Merce supera il max consentito"
                        retCod = 2
                    End If
                End If
            Case 118
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "ECR disattivato"
                    retCod = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        retMsg = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        retCod = 2
                    Else
                        retMsg = "Reso Merce o Annullo importo errato"
                        retCod = 2
                    End If
                End If
            Case 119
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "CERTIFICATO DISPOSITIVO scaduto"
                    retCod = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        retMsg = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        retCod = 2
                    Else
                        retMsg = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        retCod = 2
                    End If
                End If
            Case 120
                If Modello.ToUpper.Contains("HYDRA") Then
                    retMsg = "Risposta stato RT PERIODO INATTIVO"
                    retCod = 4
                Else
                    ' AURA has no text for 120, so it gets the same description as unknown codes,
                    ' class 2, as Case Else would give.
                    If Modello.ToUpper.Contains("AURA") Then
                        retMsg = "Codice non riconosciuto"
                        retCod = 2
                    Else
                        retMsg = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        retCod = 2
                    End If
                End If
            ' From here to 128 the mapping is fixed again and repeats the texts and classes of 168
            ' to 175 in the same order. For example, 121 and 168 both ask for the correct RT
            ' enabling code with class 4.
            Case 121
                retMsg = "Codice errato per abilitare la funzionalita RT"
                retCod = 4
            Case 122
                retMsg = "Serial Number errato"
                retCod = 4
            Case 123
                retMsg = "Scontrino gia in Reso Merce o gia Annullato"
                retCod = 2
            Case 124
                retMsg = "Scontrino non presente per Reso Merce o Annullo"
                retCod = 2
            Case 125
                retMsg = "Il totale Reso Merce supera il max consentito"
                retCod = 2
            Case 126
                retMsg = "Reso Merce o Annullo importo errato"
                retCod = 2
            Case 127
                retMsg = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                retCod = 2
            Case 128
                retMsg = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                retCod = 2
            ' Nothing is mapped between 129 and 149. Input "96" lands here as 150, the start of
            ' the customer, invoice and return-of-goods block that HYDRA also reports at 103
            ' onward.
            Case 150
                retMsg = "Errore Numero di Indice del Bonus"
                retCod = 2
            Case 151
                retMsg = "Nessun altro Cliente"
                retCod = 2
            Case 152
                retMsg = "Cliente in black list"
                retCod = 2
            Case 153
                retMsg = "Selezionare prima il Cliente"
                retCod = 2
            Case 154
                retMsg = "Credito non consentito per il Cliente selezionato"
                retCod = 2
            Case 155
                retMsg = "Limite di credito del cliente superato"
                retCod = 2
            Case 156
                retMsg = "Numero di Fattura non valido"
                retCod = 2
            Case 157
                retMsg = "Numero massimo Fattura"
                retCod = 2
            Case 158
                retMsg = "In batch procedura aggiornamento cliente"
                retCod = 2
            Case 159
                retMsg = "Massimo totale giornaliero"
                retCod = 2
            Case 160
                retMsg = "Testo Fattura errato"
                retCod = 2
            Case 161
                retMsg = "Ethernet disattivo"
                retCod = 2
            Case 162
                retMsg = "ECR in modalita trasferimento"
                retCod = 2
            Case 163
                retMsg = "Impossibile aprire Annullamento"
                retCod = 2
            Case 164
                retMsg = "Impossibile aprire Reso Merce"
                retCod = 2
            Case 165
                retMsg = "ECR disattivato"
                ' 165 and 166 are the only codes in this block with class 9. The rest of 150 to
                ' 176 are class 2, except 167 to 169, which are class 4.
                retCod = 9
            Case 166
                retMsg = "CERTIFICATO DISPOSITIVO scaduto"
                retCod = 9
            Case 167
                retMsg = "Risposta stato RT PERIODO INATTIVO"
                retCod = 4
            Case 168
                retMsg = "Codice errato per abilitare la funzionalita RT"
                retCod = 4
            Case 169
                retMsg = "Serial Number errato"
                retCod = 4
            Case 170
                retMsg = "Scontrino gia in Reso Merce o gia Annullato"
                retCod = 2
            Case 171
                retMsg = "Scontrino non presente per Reso Merce o Annullo"
                retCod = 2
            Case 172
                retMsg = "Il totale Reso Merce supera il max consentito"
                retCod = 2
            Case 173
                retMsg = "Reso Merce o Annullo importo errato"
                retCod = 2
            Case 174
                retMsg = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                retCod = 2
            Case 175
                retMsg = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                retCod = 2
            ' 176, hex "B0", is the highest code with its own text; anything larger goes to Case
            ' Else.
            Case 176
                retMsg = "Indice POS inesistente"
                retCod = 2
            ' Catches every value without a Case, including negative results of the parse, so no
            ' numeric input leaves the fields unset. Its text and class match AURA's 120.
            Case Else
                retMsg = "Codice non riconosciuto"
                retCod = 2
        End Select

        ' nCod is stored in decimal, not as the hex text received. For example, "6A" is stored as
        ' "106", so anything comparing MsgCodice against cNum must convert first.
        MsgCodice = nCod.ToString.Trim
        ' Written only after the Select has finished. If the parse throws, both fields keep their
        ' earlier values together, so they never describe two different codes.
        MsgDescrizione = retMsg

    End Sub

#End Region

End Class
