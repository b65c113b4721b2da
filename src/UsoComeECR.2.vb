' Handles the register-control form's device dialogue: one part turns a hexadecimal status code
' returned by the device into an Italian message and a numeric follow-up action, and the other
' part handles three buttons. The conversion writes its results into the shared fields PostAction,
' PostActionError, MsgCodice and MsgDescrizione. Button7 switches between two keyboard panels.
' Button4 and Button5 each ask for confirmation and then send a single command string over serial,
' UDP or TCP according to CommType. While a command is sent, LockKey makes repeated presses of
' those two buttons return early, and Timer2 is stopped and then restarted with a 200 ms interval.
Partial Public Class UsoComeECR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Follow-up action chosen by DammiPostaction. It is 0 only for code 0, 1 only for code 26, 3
    ''' only for code 96, and otherwise 2, 4 or 9 according to the table in that method.
    ''' </summary>
    Dim PostAction As Integer
    ''' <summary>
    ''' Receives the same text that DammiPostaction stores in MsgDescrizione, so the two fields
    ''' always match after a call.
    ''' </summary>
    Dim PostActionError As String
    ''' <summary>
    ''' Number of the button last chosen: 7, 4 or 5 from the handlers below, or 0 when a
    ''' confirmation is declined. Every change here is followed by a call to SettaColoreTastiECR.
    ''' </summary>
    Dim TastoSeloECR As Integer
    ''' <summary>
    ''' Decimal text of the parsed status code, not the hexadecimal input. For example, an input of
    ''' "2C" is stored as "44".
    ''' </summary>
    Dim MsgCodice As String
    Dim MsgDescrizione As String

    ''' <summary>
    ''' True only while Button4 or Button5 is sending its command. Both handlers leave early when it
    ''' is set, but only after the click sound has already played.
    ''' </summary>
    Dim LockKey As Boolean
    ''' <summary>
    ''' Starts False, so the first Button7 click shows Panel6 and the next one shows Panel3. Each
    ''' later click alternates between the two.
    ''' </summary>
    Dim Tastieragenerica As Boolean

    Friend WithEvents Button7 As System.Windows.Forms.Button 'tastiera scanner/hydra
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Disabled by Button4 and Button5 before they send a command, and re-enabled with a 200 ms
    ''' interval once the send call returns, whatever its result.
    ''' </summary>
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Panel6 As System.Windows.Forms.Panel

    ''' <summary>
    ''' Parses cNum as base 16 with Convert.ToInt32, picks a message and an action with a single
    ''' Select Case, and then stores them in the four shared fields. Text that is not valid
    ''' hexadecimal raises a FormatException, which this method does not catch, so no field changes
    ''' in that case. Example: "1A" parses to 26, which gives the busy message and PostAction 1,
    ''' while "2C" parses to 44, which gives "Carta finita" and PostAction 4.
    ''' </summary>
    Private Sub DammiPostaction(ByVal cNum As String)
        Dim nCodice As Long
        ' The parse result is an Int32 widened into a Long. With base 16, Convert.ToInt32 reads an
        ' eight-digit value as two's complement, so "FFFFFFFF" becomes -1 and falls through to
        ' Case Else.
        nCodice = Convert.ToInt32(cNum, 16)
        Dim Messaggio As String
        Dim PAct As Integer

        ' Every branch below, Case Else included, assigns both PAct and Messaggio, so these
        ' starting values are always replaced before they are stored.
        PAct = Nothing
        Messaggio = ""
        Select nCodice
            ' Code 0 is the only success result and the only one that yields PostAction 0.
            Case 0
                Messaggio = "Comando Elaborato correttamente"
                PAct = 0
            Case 1
                Messaggio = "Campi del comando insufficienti"
                PAct = 2
            Case 2
                Messaggio = "Presente campo comando in eccesso o troppo lungo"
                PAct = 2
            Case 3
                Messaggio = "Campo del comando troppo corto"
                PAct = 2
            Case 4
                Messaggio = "Controllare i campi del comando"
                PAct = 2
            Case 5
                Messaggio = "Controllare i campi del comando"
                PAct = 2
            Case 6
                Messaggio = "Comando non supportato"
                PAct = 2
            Case 7
                Messaggio = "Il PLU non esiste"
                PAct = 2
            Case 8
                Messaggio = "Il reparto non esiste"
                PAct = 2
            Case 9
                Messaggio = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                PAct = 2
            Case 10
                Messaggio = "Numero operatore inesistente"
                PAct = 2
            Case 11
                Messaggio = "Password operatore errata"
                PAct = 2
            Case 12
                Messaggio = "Pagamento inesistente"
                PAct = 2
            Case 13
                Messaggio = "Il record fiscale richiesto non esiste"
                PAct = 2
            Case 14
                Messaggio = "Il tipo di record fiscale richiesto non esiste"
                PAct = 2
            Case 15
                Messaggio = "Tipo di stampa errata"
                PAct = 2
            Case 16
                Messaggio = "Giornata aperta, effettuare azzeramento Z1"
                PAct = 2
            Case 17
                Messaggio = "Rimuovere prima i jumper"
                PAct = 2
            Case 18
                Messaggio = "Data-Ora errata"
                PAct = 2
            Case 19
                Messaggio = "CAN NOT PERFORM SALES"
                PAct = 2
            Case 20
                Messaggio = "Documento fiscale aperto, chiudere documento."
                PAct = 2
            Case 21
                Messaggio = "Pagamento non valido"
                PAct = 2
            Case 22
                Messaggio = "Entrate - Prelievi in corso"
                PAct = 2
            Case 23
                Messaggio = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                PAct = 2
            Case 24
                Messaggio = "Errore prezzo"
                PAct = 2
            Case 25
                Messaggio = "Protocollo ONLINE attivo"
                PAct = 2
            Case 26
                ' Code 26 is the only code that maps to action 1. Its message asks for the command
                ' to be sent again.
                Messaggio = "Stampante Busy, reinviare il comando"
                PAct = 1
            Case 27
                Messaggio = "Operazione di vendita non valida"
                PAct = 9
            Case 28
                Messaggio = "Sconto - Aumento non valido"
                PAct = 2
            Case 29
                Messaggio = "Raggiunto limite massimo Programmazione Intestazioni documento"
                PAct = 9
            Case 30
                Messaggio = "Un report utente risulta aperto"
                PAct = 2
            Case 31
                Messaggio = "Un report utente risulta aperto"
                PAct = 2
            Case 32
                Messaggio = "La memoria fiscale non ha transazioni"
                PAct = 2
            Case 33
                Messaggio = "Numero Sconto-Aumento non valido"
                PAct = 2
            Case 34
                Messaggio = "Raggiunto limite massimo PLU registrabili"
                PAct = 2
            Case 35
                Messaggio = "Errore nell'invio dei dati BMP"
                PAct = 2
            Case 36
                Messaggio = "Il numero di indice del BMP non esiste"
                PAct = 2
            Case 37
                Messaggio = "Numero categoria inesistente"
                PAct = 2
            Case 38
                Messaggio = "Indice ID della stampante errato"
                PAct = 2
            Case 39
                Messaggio = "Tipo di stampa errato"
                PAct = 2
            Case 40
                Messaggio = "Indice ID unita errato"
                PAct = 2
            Case 41
                Messaggio = "Impossibile effettuare ulteriori vendite"
                PAct = 2

            Case 42
                Messaggio = "Errore tastiera - Tastiera scollegata"
                PAct = 9
            Case 43
                Messaggio = "Problema batteria tampone"
                PAct = 9
            Case 44
                Messaggio = "Carta finita"
                ' Codes 44, 51, 54, 80 and 91 to 101 (except 96) use action 4, unlike the
                ' command-field errors above, which use 2.
                PAct = 4
            Case 45
                Messaggio = "Errore taglierina"
                PAct = 9
            Case 46
                Messaggio = "Stampante scollegata"
                PAct = 9
            Case 47
                Messaggio = "Stampante surriscaldata"
                PAct = 9
            Case 48
                Messaggio = "Memoria fiscale scollegata"
                PAct = 9
            Case 49
                ' Code 49, together with other hardware, memory and device-state codes such as 42
                ' to 48, 50, 52, 60 and 87 to 90, uses action 9.
                Messaggio = "Fatal error"
                PAct = 9
            Case 50
                Messaggio = "Jumper ancora inseriti. Rimuovere jumper"
                PAct = 9
            Case 51
                Messaggio = "Sportello rotolo carta aperto"
                PAct = 4
            Case 52
                Messaggio = "Raggiunto limite massimo aliquote IVA programmabili"
                PAct = 9
            Case 53
                Messaggio = "Nessun altra linea"
                PAct = 2
            Case 54
                Messaggio = "RT nel menu - premere CL su tastiera"
                PAct = 4
            Case 55
                Messaggio = "Nessun Ticket di sconto"
                PAct = 2
            Case 56
                Messaggio = "Non supportato"
                PAct = 2
            Case 57
                Messaggio = "Accesso non consentito per attuale operatore"
                PAct = 2
            Case 58
                Messaggio = "Baud Rate errato"
                PAct = 2
            Case 59
                Messaggio = "PLU non attivo"
                PAct = 2
            Case 60
                Messaggio = "Memoria Fiscale esaurita"
                PAct = 9
            Case 61
                Messaggio = "Valore troppo grande"
                PAct = 2
            Case 62
                Messaggio = "Parametro di somma o eliminazione non valido"
                PAct = 2
            Case 63
                Messaggio = "Dipartimento non attivo"
                PAct = 2
            Case 64
                Messaggio = "Impossibile aprire il cassetto"
                PAct = 2
            Case 65
                Messaggio = "Nessuna ricevuta aperta"
                PAct = 2
            Case 66
                Messaggio = "Errore nei report SD"
                PAct = 2
            Case 67
                Messaggio = "Limite di sconto o markup superato."
                PAct = 2
            Case 68
                Messaggio = "Zero sconto o markup"
                PAct = 2
            Case 69
                Messaggio = "Descrizione vuota"
                PAct = 2
            Case 70
                Messaggio = "Codice chiave errato"
                PAct = 2
            Case 71
                Messaggio = "Errore in indice del Cliente"
                PAct = 2
            Case 72
                Messaggio = "Codice Cliente errato"
                PAct = 2
            Case 73
                Messaggio = "Bonus fuori limite"
                PAct = 2
            Case 74
                Messaggio = "Indice di link promozione errata"
                PAct = 2
            Case 75 'hydra
                Messaggio = "PAROLA NON AMMESSA (TOTALE)"
                PAct = 2
            Case 76
                Messaggio = "Errore nei dati del codice a barre"
                PAct = 2
            Case 77
                Messaggio = "Modifica non consentita per il tipo di pagamento"
                PAct = 2
            Case 78
                Messaggio = "Inserire importo del pagamento"
                PAct = 2
            Case 79
                Messaggio = "Stesse righe di intestazione"
                PAct = 2
            Case 80
                Messaggio = "Nel messaggio di errore"
                PAct = 4
            Case 81
                Messaggio = "Dati SD non trovati"
                PAct = 2
            Case 82
                Messaggio = "Non ci sono altri dati da leggere da SD"
                PAct = 2
            Case 83
                Messaggio = "Impostare il limite per leggere i dati SD"
                PAct = 2
            Case 84
                Messaggio = "Totale scontrino negativo"
                PAct = 2
            Case 85
                Messaggio = "Importo di vendita della ricevuta superato"
                PAct = 2
            Case 86
                Messaggio = "Importo delle vendite giornaliere superato"
                PAct = 2
            Case 87
                Messaggio = "SD piena"
                PAct = 9
            Case 88
                Messaggio = "SD vecchia"
                PAct = 9
            Case 89
                Messaggio = "Fuori limite SD"
                PAct = 9
            Case 90
                Messaggio = "Problema su Comm. fiscale"
                PAct = 9
            Case 91
                Messaggio = "Al momento impossibile inviare e-mail"
                PAct = 4
            Case 92
                Messaggio = "Un report EJ gia in esecuzione"
                PAct = 4
            Case 93
                Messaggio = "Un report di Memoria Fiscale gia in esecuzione"
                PAct = 4
            Case 94
                Messaggio = "Scontrino gia aperto da tastiera"
                PAct = 4
            Case 95
                Messaggio = "In trasferimento Electronic Journal"
                PAct = 4
            Case 96
                Messaggio = "Non è possibile trasferire pagamento"
                ' Code 96 is the only code that maps to action 3.
                PAct = 3
            Case 97
                Messaggio = "Display Disconnesso"
                PAct = 4
            Case 98
                Messaggio = "Disconnessione DGFE"
                PAct = 4
            Case 99
                Messaggio = "Errore Batteria"
                PAct = 4
            Case 100
                Messaggio = "Totale documento a zero"
                PAct = 4
            Case 101
                Messaggio = "In esecuzione comando FTP"
                PAct = 4
            Case 102
                Messaggio = "Tipo di pagamento del credito"
                PAct = 2

            'pro_v7---------------------------------------------------------------------------------------
            Case 103
                ' For codes 103 to 120 the meaning depends on Modello, which must not be Nothing
                ' here because ToUpper is called on it. The upper-casing makes the "HYDRA" and
                ' "AURA" tests case-insensitive, and because HYDRA is tested first, a model name
                ' containing both words takes the HYDRA branch. On a HYDRA model each code n
                ' carries the text of code n+47. For example, 103 gives the same message as 150,
                ' and 120 gives the same message as 167.
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Errore Numero di Indice del Bonus"
                    PAct = 2
                Else
                    Messaggio = "Numero di Fattura non valido"
                    PAct = 2
                End If
            Case 104
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Nessun altro Cliente"
                    PAct = 2
                Else
                    Messaggio = "Numero massimo Fattura"
                    PAct = 2
                End If
            Case 105
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Cliente in black list"
                    PAct = 2
                Else
                    Messaggio = "Testo Fattura errato"
                    PAct = 2
                End If
            Case 106
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Selezionare prima il Cliente"
                    PAct = 2
                Else
                    Messaggio = "Ethernet disattivo"
                    PAct = 2
                End If
            Case 107
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Credito non consentito per il Cliente selezionato"
                    PAct = 2
                Else
                    Messaggio = "ECR in modalita trasferimento"
                    PAct = 2
                End If
            Case 108
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Limite di credito del cliente superato"
                    PAct = 2
                Else
                    Messaggio = "Impossibile aprire Annullamento"
                    PAct = 2
                End If
            Case 109
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Numero di Fattura non valido"
                    PAct = 2
                Else
                    Messaggio = "Impossibile aprire Reso Merce"
                    PAct = 2
                End If
            Case 110
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Numero massimo Fattura"
                    PAct = 2
                Else
                    Messaggio = "ECR disattivato"
                    PAct = 2
                End If
            Case 111
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "In batch procedura aggiornamento cliente"
                    PAct = 2
                Else
                    Messaggio = "CERTIFICATO DISPOSITIVO scaduto"
                    PAct = 9
                End If
            Case 112
                ' Code 112 differs by model in both text and action: 2 on a HYDRA model, and 4 on
                ' any other model.
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Massimo totale giornaliero"
                    PAct = 2
                Else
                    Messaggio = "Risposta stato RT PERIODO INATTIVO"
                    PAct = 4
                End If
            Case 113
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Testo Fattura errato"
                    PAct = 2
                Else
                    ' The extra AURA test exists only for codes 113 to 120. On an AURA model each
                    ' code n carries the text of code n+9, so 113 matches 122 and 119 matches 128.
                    ' Code 120 on an AURA model gets the same text and action 2 as Case Else.
                    ' Other non-HYDRA models use n+8 instead, so 113 matches 121.
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "Serial Number errato"
                        PAct = 4
                    Else
                        Messaggio = "Codice errato per abilitare la funzionalita RT"
                        PAct = 4
                    End If
                End If
            Case 114
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Ethernet disattivo"
                    PAct = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "Scontrino gia in Reso Merce o gia Annullato"
                        PAct = 2
                    Else
                        Messaggio = "Serial Number errato"
                        PAct = 4
                    End If
                End If
            Case 115
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "ECR in modalita trasferimento"
                    PAct = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "Scontrino non presente per Reso Merce o Annullo"
                        PAct = 2
                    Else
                        Messaggio = "Scontrino gia in Reso Merce o gia Annullato"
                        PAct = 2
                    End If
                End If
            Case 116
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Impossibile aprire Annullamento"
                    PAct = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "Il totale Reso Merce supera il max consentito"
                        PAct = 2
                    Else
                        Messaggio = "Scontrino non presente per Reso Merce o Annullo"
                        PAct = 2
                    End If
                End If
            Case 117
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Impossibile aprire Reso Merce"
                    PAct = 2
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "Reso Merce o Annullo importo errato"
                        PAct = 2
                    Else
                        Messaggio = "Il totale Reso Merce supera il max consentito"
                        PAct = 2
                    End If
                End If
            Case 118
                ' Code 118 has action 9 only on a HYDRA model, matching code 165. The other model
                ' branches use action 2.
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "ECR disattivato"
                    PAct = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        PAct = 2
                    Else
                        Messaggio = "Reso Merce o Annullo importo errato"
                        PAct = 2
                    End If
                End If
            Case 119
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "CERTIFICATO DISPOSITIVO scaduto"
                    PAct = 9
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        PAct = 2
                    Else
                        Messaggio = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                        PAct = 2
                    End If
                End If
            Case 120
                If Modello.ToUpper.Contains("HYDRA") Then
                    Messaggio = "Risposta stato RT PERIODO INATTIVO"
                    PAct = 4
                Else
                    If Modello.ToUpper.Contains("AURA") Then
                        Messaggio = "Codice non riconosciuto"
                        PAct = 2
                    Else
                        Messaggio = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                        PAct = 2
                    End If
                End If
            ' Codes 121 to 128 have the same text and action on every model, with no Modello test.
            Case 121
                Messaggio = "Codice errato per abilitare la funzionalita RT"
                PAct = 4
            Case 122
                Messaggio = "Serial Number errato"
                PAct = 4
            Case 123
                Messaggio = "Scontrino gia in Reso Merce o gia Annullato"
                PAct = 2
            Case 124
                Messaggio = "Scontrino non presente per Reso Merce o Annullo"
                PAct = 2
            Case 125
                Messaggio = "Il totale Reso Merce supera il max consentito"
                PAct = 2
            Case 126
                Messaggio = "Reso Merce o Annullo importo errato"
                PAct = 2
            Case 127
                Messaggio = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                PAct = 2
            Case 128
                Messaggio = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                PAct = 2
            '-----------------------------------------------------------------------------------

            Case 150 'hydra
                Messaggio = "Errore Numero di Indice del Bonus"
                PAct = 2
            Case 151 'hydra
                Messaggio = "Nessun altro Cliente"
                PAct = 2
            Case 152 'hydra
                Messaggio = "Cliente in black list"
                PAct = 2

            Case 153 'hydra
                Messaggio = "Selezionare prima il Cliente"
                PAct = 2
            Case 154 'hydra
                Messaggio = "Credito non consentito per il Cliente selezionato"
                PAct = 2

            Case 155 'hydra
                Messaggio = "Limite di credito del cliente superato"
                PAct = 2
            Case 156 'hydra
                Messaggio = "Numero di Fattura non valido"
                PAct = 2
            Case 157 'hydra
                Messaggio = "Numero massimo Fattura"
                PAct = 2
            Case 158 'hydra
                Messaggio = "In batch procedura aggiornamento cliente"
                PAct = 2
            Case 159 'hydra
                Messaggio = "Massimo totale giornaliero"
                PAct = 2
            Case 160 'hydra
                Messaggio = "Testo Fattura errato"
                PAct = 2

            Case 161 'hydra
                Messaggio = "Ethernet disattivo"
                PAct = 2
            Case 162 'hydra
                Messaggio = "ECR in modalita trasferimento"
                PAct = 2
            Case 163 'hydra
                Messaggio = "Impossibile aprire Annullamento"
                PAct = 2
            Case 164 'hydra
                Messaggio = "Impossibile aprire Reso Merce"
                PAct = 2

            Case 165 'hydra
                Messaggio = "ECR disattivato"
                PAct = 9
            Case 166 'hydra
                Messaggio = "CERTIFICATO DISPOSITIVO scaduto"
                PAct = 9

            Case 167 'hydra
                Messaggio = "Risposta stato RT PERIODO INATTIVO"
                PAct = 4

            Case 168 'hydra
                Messaggio = "Codice errato per abilitare la funzionalita RT"
                PAct = 4
            Case 169 'hydra
                Messaggio = "Serial Number errato"
                PAct = 4

            Case 170 'hydra
                Messaggio = "Scontrino gia in Reso Merce o gia Annullato"
                PAct = 2
            Case 171 'hydra
                Messaggio = "Scontrino non presente per Reso Merce o Annullo"
                PAct = 2

            Case 172 'hydra
                Messaggio = "Il totale Reso Merce supera il max consentito"
                PAct = 2
            Case 173 'hydra
                Messaggio = "Reso Merce o Annullo importo errato"
                PAct = 2

            Case 174 'hydra
                Messaggio = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                PAct = 2
            Case 175 'hydra
                Messaggio = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                PAct = 2
            '-------------------------------------------------------------------------
            Case 176 'v7
                ' Code 176 is the highest code handled explicitly.
                Messaggio = "Indice POS inesistente"
                PAct = 2
            Case Else
                ' Catches any code with no case above: negative values, 129 to 149, and anything
                ' above 176. These all get action 2.
                Messaggio = "Codice non riconosciuto"
                PAct = 2
        End Select
        ' The four fields are written only here, after the Select has finished, so a parse failure
        ' leaves their previous values in place. MsgCodice uses decimal digits; for example, input
        ' "B0" is stored as "176".
        PostAction = PAct
        PostActionError = Messaggio
        MsgCodice = nCodice.ToString.Trim
        MsgDescrizione = Messaggio
    End Sub

    ''' <summary>
    ''' Does not check LockKey, so it still runs while a command is being sent. It calls
    ''' ChiudiPannelliECR(0), marks button 7, and then alternates on Tastieragenerica. The False
    ''' state shows Panel6 and relabels the button "Tastiera Hydra". The True state shows Panel3 and
    ''' relabels it "Tastiera Generica Hydra". Each branch also flips the flag.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ChiudiPannelliECR(0)
        TastoSeloECR = 7
        SettaColoreTastiECR()
        If Not Tastieragenerica Then
            Button7.Text = "  Tastiera Hydra"
            Tastieragenerica = True
            Panel6.Enabled = True
            Panel6.Visible = True
        Else
            Button7.Text = "  Tastiera Generica Hydra"
            Tastieragenerica = False
            Panel3.Enabled = True
            Panel3.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Sends "x/7///", the command that the confirmation prompt describes as the daily closure,
    ''' once the user confirms. It first calls ChiudiPannelliECR(1) and marks button 4. Button5
    ''' follows the same flow but uses a different command and prompt.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Leaves early while another send is in progress. The panels and TastoSeloECR are then
        ' left unchanged.
        If LockKey = True Then
            Exit Sub
        End If
        ChiudiPannelliECR(1)
        TastoSeloECR = 4
        SettaColoreTastiECR()

        ' The confirmation sound plays until MsgBox returns and is stopped only then, when audio
        ' is enabled.
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim response As MsgBoxResult
        ' DefaultButton2 makes No the preselected answer, so pressing Enter declines. With the
        ' YesNo style, the only possible results are Yes and No.
        response = MsgBox("ATTENZIONE!! Si conferma l'invio alla stampante del comando di Chiusura giornaliera?", _
            MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
            "Richiesta di Conferma")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        ' On No, nothing is sent, and TastoSeloECR goes back to 0 so that no button stays marked.
        If response = MsgBoxResult.No Then
            TastoSeloECR = 0
            SettaColoreTastiECR()

        Else
            ' LockKey is set before the send and cleared right after it. The send call blocks this
            ' handler, so the flag covers its whole duration.
            LockKey = True
            Timer2.Enabled = False
            Timer2.Enabled = False
            Dim ris As Boolean
            ris = False
            ' CommType 1 selects the serial-port sender and 2 selects UDP. Any other value,
            ' including 0, falls to the TCP sender.
            If CommType = 1 Then
                ris = InviaUnoRS232("x/7///")
            ElseIf CommType = 2 Then
                ris = InviaUnoUDP("x/7///")
            Else
                ris = InviaUnoTCP("x/7///")
            End If
            LockKey = False
            ' Timer2 is restarted at 200 ms after every confirmed send, whether the call returned
            ' True or False.
            Timer2.Interval = 200
            Timer2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same flow as Button4_Click, but it marks button 5, shows the sales-totals prompt and sends
    ''' "x/1///". Timer2 is disabled once here before the send.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Leaves early while another send is in progress. The click sound has already played by
        ' this point.
        If LockKey = True Then
            Exit Sub
        End If
        ChiudiPannelliECR(1)
        TastoSeloECR = 5
        SettaColoreTastiECR()

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim response As MsgBoxResult
        response = MsgBox("ATTENZIONE!! Si conferma l'invio alla stampante del comando di Stampa dei Totali Venduto?", _
            MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
            "Richiesta di Conferma")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        ' On No, nothing is sent, and the selection is reset to 0 as in Button4_Click.
        If response = MsgBoxResult.No Then
            TastoSeloECR = 0
            SettaColoreTastiECR()

        Else
            ' LockKey is held only for the duration of the send call.
            LockKey = True
            Timer2.Enabled = False
            Dim ris As Boolean
            ris = False
            ' The transport choice uses the same rule as in Button4_Click: 1 for serial, 2 for
            ' UDP, and TCP for any other value.
            If CommType = 1 Then
                ris = InviaUnoRS232("x/1///") 'totali venduto
            ElseIf CommType = 2 Then
                ris = InviaUnoUDP("x/1///") 'totali venduto
            Else
                ris = InviaUnoTCP("x/1///") 'totali venduto
            End If
            LockKey = False
            ' Timer2 is restarted at 200 ms whatever the send returned.
            Timer2.Interval = 200
            Timer2.Enabled = True
        End If
    End Sub

End Class
