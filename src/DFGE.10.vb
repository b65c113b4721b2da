' Turns printer reply codes into readable Italian messages and exports the shown document to a
' text file, as part of the DFGE form. DammiPostaction reads a hexadecimal reply code and picks a
' description. For codes 103 to 120 the choice also depends on the printer model held in Modello.
' It returns nothing and leaves the decimal code and the text in the form fields MsgCodice and
' MsgDescrizione. Button2_Click asks for confirmation and a .txt path, then writes every line of
' ListBox1 to that file and reports whether the write worked. Both rely on form state set
' elsewhere: Modello, and BloccaAudio with AppPath, which control the sound played around each
' dialog.
Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

#Region "Variabili"
#End Region

    ''' <summary>
    ''' Decodes cNum from hexadecimal, finds the matching message in the Select below and stores the
    ''' decimal code in MsgCodice and the text in MsgDescrizione. Example: "1A" is 26, so MsgCodice
    ''' becomes "26" and MsgDescrizione becomes "Stampante Busy, reinviare il comando". Text that is
    ''' not valid hexadecimal makes Convert.ToInt32 throw, and nothing in this method catches that
    ''' exception, so the caller receives it.
    ''' </summary>
    Private Sub DammiPostaction(ByVal cNum As String)

        ' Declared Int64, but it is filled from Convert.ToInt32, so its value always stays within
        ' the Int32 range.
        Dim i As Int64
        Dim s As String
        ' Level set next to each message. The inline comments link 1 to an unprinted primary
        ' status, 3 to PAGAMENTI, 4 to NUOVA and 9 to FISCALE. The two fields set at the end are
        ' built from i and s alone.
        Dim max As Integer = 0

        ' Base-16 parse, for example "0A" gives 10 and "67" gives 103. Eight digits with the top
        ' bit set give a negative number in two's complement, so "FFFFFFFF" gives -1 and lands in
        ' Case Else. A string too long for 32 bits throws instead.
        i = Convert.ToInt32(cNum, 16)
        s = ""

        ' Cases cover 0 to 128 and 150 to 176. Any value in the gap 129 to 149, above 176 or
        ' negative falls to Case Else.
        Select Case i
            ' Code 0 is the single success message and the only case with level 0. Every other
            ' case describes a refusal or a device condition.
            Case 0
                s = "Comando Elaborato correttamente"
                max = 0
            Case 1
                s = "Campi del comando insufficienti"
                max = 2
            Case 2
                s = "Presente campo comando in eccesso o troppo lungo"
                max = 2
            Case 3
                s = "Campo del comando troppo corto"
                max = 2
            ' Codes 4 and 5 have the same text, as do 9 and 23 and also 30 and 31. MsgDescrizione
            ' alone cannot tell these apart, but MsgCodice can.
            Case 4
                s = "Controllare i campi del comando"
                max = 2
            Case 5
                s = "Controllare i campi del comando"
                max = 2
            Case 6
                s = "Comando non supportato"
                max = 2
            Case 7
                s = "Il PLU non esiste"
                max = 2
            Case 8
                s = "Il reparto non esiste"
                max = 2
            Case 9
                s = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                max = 2
            Case 10
                s = "Numero operatore inesistente"
                max = 2
            Case 11
                s = "Password operatore errata"
                max = 2
            Case 12
                s = "Pagamento inesistente"
                max = 2
            Case 13
                s = "Il record fiscale richiesto non esiste"
                max = 2
            Case 14
                s = "Il tipo di record fiscale richiesto non esiste"
                max = 2
            Case 15
                s = "Tipo di stampa errata"
                max = 2
            Case 16
                s = "Giornata aperta, effettuare azzeramento Z1"
                max = 2
            Case 17
                s = "Rimuovere prima i jumper"
                max = 2
            Case 18
                s = "Data-Ora errata"
                max = 2
            Case 19
                s = "CAN NOT PERFORM SALES"
                max = 2
            Case 20
                s = "Documento fiscale aperto, chiudere documento."
                max = 2
            Case 21
                s = "Pagamento non valido"
                max = 2
            Case 22
                s = "Entrate - Prelievi in corso"
                max = 2
            Case 23
                s = "Aliquota IVA errata, controllare corrispondenza IVA-Reparto"
                max = 2
            Case 24
                s = "Errore prezzo"
                max = 2
            Case 25
                s = "Protocollo ONLINE attivo"
                max = 2
            ' Code 26 is the only case given level 1, and its text asks for the command to be sent
            ' again.
            Case 26
                s = "Stampante Busy, reinviare il comando"
                max = 1   'stato primario non stampato
            Case 27
                s = "Operazione di vendita non valida"
                max = 9
            Case 28
                s = "Sconto - Aumento non valido"
                max = 2
            Case 29
                s = "Raggiunto limite massimo Programmazione Intestazioni documento"
                max = 9
            Case 30
                s = "Un report utente risulta aperto"
                max = 2
            Case 31
                s = "Un report utente risulta aperto"
                max = 2
            Case 32
                s = "La memoria fiscale non ha transazioni"
                max = 2
            Case 33
                s = "Numero Sconto-Aumento non valido"
                max = 2
            Case 34
                s = "Raggiunto limite massimo PLU registrabili"
                max = 2
            Case 35
                s = "Errore nell'invio dei dati BMP"
                max = 2
            Case 36
                s = "Il numero di indice del BMP non esiste"
                max = 2
            Case 37
                s = "Numero categoria inesistente"
                max = 2
            Case 38
                s = "Indice ID della stampante errato"
                max = 2
            Case 39
                s = "Tipo di stampa errato"
                max = 2
            Case 40
                s = "Indice ID unita errato"
                max = 2
            Case 41
                s = "Impossibile effettuare ulteriori vendite"
                max = 2
            Case 42
                s = "Errore tastiera - Tastiera scollegata"
                max = 9   'stato primario FISCALE
            Case 43
                s = "Problema batteria tampone"
                max = 9   'stato primario FISCALE
            Case 44
                s = "Carta finita"
                max = 4   'stato primario NUOVA
            Case 45
                s = "Errore taglierina"
                max = 9   'stato primario FISCALE
            Case 46
                s = "Stampante scollegata"
                max = 9   'stato primario FISCALE
            Case 47
                s = "Stampante surriscaldata"
                max = 9   'stato primario FISCALE
            Case 48
                s = "Memoria fiscale scollegata"
                max = 9   'stato primario FISCALE
            Case 49
                s = "Fatal error"
                max = 9   'stato primario FISCALE
            Case 50
                s = "Jumper ancora inseriti. Rimuovere jumper"
                max = 9   'stato primario FISCALE
            Case 51
                s = "Sportello rotolo carta aperto"
                max = 4   'stato primario NUOVA
            Case 52
                s = "Raggiunto limite massimo aliquote IVA programmabili"
                max = 9   'stato primario FISCALE
            Case 53
                s = "Nessun altra linea"
                max = 2
            Case 54
                s = "RT nel menu - premere CL su tastiera"
                max = 4   'stato primario NUOVA
            Case 55
                s = "Nessun Ticket di sconto"
                max = 2
            Case 56
                s = "Non supportato"
                max = 2
            Case 57
                s = "Accesso non consentito per attuale operatore"
                max = 2
            Case 58
                s = "Baud Rate errato"
                max = 2
            Case 59
                s = "PLU non attivo"
                max = 2
            Case 60
                s = "Memoria Fiscale esaurita"
                max = 9   'stato primario FISCALE
            Case 61
                s = "Valore troppo grande"
                max = 2
            Case 62
                s = "Parametro di somma o eliminazione non valido"
                max = 2
            Case 63
                s = "Dipartimento non attivo"
                max = 2
            Case 64
                s = "Impossibile aprire il cassetto"
                max = 2
            Case 65
                s = "Nessuna ricevuta aperta"
                max = 2
            Case 66
                s = "Errore nei report SD"
                max = 2
            Case 67
                s = "Limite di sconto o markup superato."
                max = 2
            Case 68
                s = "Zero sconto o markup"
                max = 2
            Case 69
                s = "Descrizione vuota"
                max = 2
            Case 70
                s = "Codice chiave errato"
                max = 2
            Case 71
                s = "Errore in indice del Cliente"
                max = 2
            Case 72
                s = "Codice Cliente errato"
                max = 2
            Case 73
                s = "Bonus fuori limite"
                max = 2
            Case 74
                s = "Indice di link promozione errata"
                max = 2
            Case 75
                s = "PAROLA NON AMMESSA (TOTALE)"
                max = 2
            Case 76
                s = "Errore nei dati del codice a barre"
                max = 2
            Case 77
                s = "Modifica non consentita per il tipo di pagamento"
                max = 2
            Case 78
                s = "Inserire importo del pagamento"
                max = 2
            Case 79
                s = "Stesse righe di intestazione"
                max = 2
            Case 80
                s = "Nel messaggio di errore"
                max = 4   'stato primario NUOVA
            Case 81
                s = "Dati SD non trovati"
                max = 2
            Case 82
                s = "Non ci sono altri dati da leggere da SD"
                max = 2
            Case 83
                s = "Impostare il limite per leggere i dati SD"
                max = 2
            Case 84
                s = "Totale scontrino negativo"
                max = 2
            Case 85
                s = "Importo di vendita della ricevuta superato"
                max = 2
            Case 86
                s = "Importo delle vendite giornaliere superato"
                max = 2
            Case 87
                s = "SD piena"
                max = 9   'stato primario FISCALE
            Case 88
                s = "SD vecchia"
                max = 9   'stato primario FISCALE
            Case 89
                s = "Fuori limite SD"
                max = 9   'stato primario FISCALE
            Case 90
                s = "Problema su Comm. fiscale"
                max = 9   'stato primario FISCALE
            Case 91
                s = "Al momento impossibile inviare e-mail"
                max = 4   'stato primario NUOVA
            Case 92
                s = "Un report EJ gia in esecuzione"
                max = 4   'stato primario NUOVA
            Case 93
                s = "Un report di Memoria Fiscale gia in esecuzione"
                max = 4   'stato primario NUOVA
            Case 94
                s = "Scontrino gia aperto da tastiera"
                max = 4   'stato primario NUOVA
            Case 95
                s = "In trasferimento Electronic Journal"
                max = 4   'stato primario NUOVA
            ' Code 96 is the only case given level 3.
            Case 96
                s = "Non è possibile trasferire pagamento"
                max = 3   'stato primario PAGAMENTI
            Case 97
                s = "Display Disconnesso"
                max = 4   'stato primario NUOVA
            Case 98
                s = "Disconnessione DGFE"
                max = 4   'stato primario NUOVA
            Case 99
                s = "Errore Batteria"
                max = 4
            Case 100
                s = "Totale documento a zero"
                max = 4
            Case 101
                s = "In esecuzione comando FTP"
                max = 4
            Case 102
                s = "Tipo di pagamento del credito"
                max = 2
            Case 103
                ' Codes 103 to 120 mean different things for different printer families. A Modello
                ' containing HYDRA, RT30, DCR or RTW800 takes this first branch, and the match
                ' ignores case because Modello is upper-cased first. In this branch, code n gets
                ' the same text and level as fixed code n+47, so hex "67" (103) reads like code
                ' 150. Modello is used here without any check, so it must hold a value before any
                ' code from 103 to 120 arrives.
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Errore Numero di Indice del Bonus"
                    max = 2
                Else
                    s = "Numero di Fattura non valido"
                    max = 2
                End If
            Case 104
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Nessun altro Cliente"
                    max = 2
                Else
                    s = "Numero massimo Fattura"
                    max = 2
                End If
            Case 105
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Cliente in black list"
                    max = 2
                Else
                    s = "Testo Fattura errato"
                    max = 2
                End If
            Case 106
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Selezionare prima il Cliente"
                    max = 2
                Else
                    s = "Ethernet disattivo"
                    max = 2
                End If
            Case 107
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Credito non consentito per il Cliente selezionato"
                    max = 2
                Else
                    s = "ECR in modalita trasferimento"
                    max = 2
                End If
            Case 108
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Limite di credito del cliente superato"
                    max = 2
                Else
                    s = "Impossibile aprire Annullamento"
                    max = 2
                End If
            Case 109
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Numero di Fattura non valido"
                    max = 2
                Else
                    s = "Impossibile aprire Reso Merce"
                    max = 2
                End If
            Case 110
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Numero massimo Fattura"
                    max = 2
                Else
                    s = "ECR disattivato"
                    max = 2
                End If
            Case 111
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "In batch procedura aggiornamento cliente"
                    max = 2
                Else
                    s = "CERTIFICATO DISPOSITIVO scaduto"
                    ' The same code gets level 9 here but level 2 in the first branch. For any
                    ' code from 103 to 120, the level depends on the model as well as the text.
                    max = 9   'stato primario FISCALE
                End If
            Case 112
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Massimo totale giornaliero"
                    max = 2
                Else
                    s = "Risposta stato RT PERIODO INATTIVO"
                    max = 4   'stato primario NUOVA
                End If
            Case 113
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Testo Fattura errato"
                    max = 2
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    s = "Serial Number errato"
                    max = 4
                Else
                    s = "Codice errato per abilitare la funzionalita RT"
                    max = 4   'stato primario NUOVA
                End If
            Case 114
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Ethernet disattivo"
                    max = 2
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    s = "Scontrino gia in Reso Merce o gia Annullato"
                    max = 2
                Else
                    s = "Serial Number errato"
                    max = 4   'stato primario NUOVA
                End If
            Case 115
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "ECR in modalita trasferimento"
                    max = 2
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    s = "Scontrino non presente per Reso Merce o Annullo"
                    max = 2
                Else
                    s = "Scontrino gia in Reso Merce o gia Annullato"
                    max = 2
                End If
            Case 116
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Impossibile aprire Annullamento"
                    max = 2
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    s = "Il totale Reso Merce supera il max consentito"
                    max = 2
                Else
                    s = "Scontrino non presente per Reso Merce o Annullo"
                    max = 2
                End If
            Case 117
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Impossibile aprire Reso Merce"
                    max = 2
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    s = "Reso Merce o Annullo importo errato"
                    max = 2
                Else
                    s = "Il totale Reso Merce supera il max consentito"
                    max = 2
                End If
            Case 118
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    ' In the first branch, code 118 gets level 9, matching fixed code 165. The
                    ' other two branches give 118 level 2.
                    s = "ECR disattivato"
                    max = 9
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    s = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                    max = 2
                Else
                    s = "Reso Merce o Annullo importo errato"
                    max = 2
                End If
            Case 119
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "CERTIFICATO DISPOSITIVO scaduto"
                    max = 9
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    s = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                    max = 2
                Else
                    s = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                    max = 2
                End If
            Case 120
                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") _
                Or Modello.ToUpper.Contains("DCR") Or Modello.ToUpper.Contains("RTW800") Then
                    s = "Risposta stato RT PERIODO INATTIVO"
                    max = 4   'stato primario NUOVA
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    ' For an AURA model, code 120 gives the same text as an unknown code in Case
                    ' Else, but MsgCodice still holds 120.
                    s = "Codice non riconosciuto"
                    max = 2
                Else
                    s = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                    max = 2
                End If
            ' Codes 121 to 128 do not depend on the model. Their texts match the Else branch of
            ' codes 113 to 120 in order, so 121 has the same text as 113 for other models.
            Case 121
                s = "Codice errato per abilitare la funzionalita RT"
                max = 4   'stato primario NUOVA
            Case 122
                s = "Serial Number errato"
                max = 4   'stato primario NUOVA
            Case 123
                s = "Scontrino gia in Reso Merce o gia Annullato"
                max = 2
            Case 124
                s = "Scontrino non presente per Reso Merce o Annullo"
                max = 2
            Case 125
                s = "Il totale Reso Merce supera il max consentito"
                max = 2
            Case 126
                s = "Reso Merce o Annullo importo errato"
                max = 2
            Case 127
                s = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                max = 2
            Case 128
                s = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                max = 2
            ' Codes 150 to 175 do not depend on the model and repeat, in order, the first-branch
            ' texts of 103 to 120 and then the Else texts of 113 to 120. Code 176 appears nowhere
            ' else.
            Case 150
                s = "Errore Numero di Indice del Bonus"
                max = 2
            Case 151
                s = "Nessun altro Cliente"
                max = 2
            Case 152
                s = "Cliente in black list"
                max = 2
            Case 153
                s = "Selezionare prima il Cliente"
                max = 2
            Case 154
                s = "Credito non consentito per il Cliente selezionato"
                max = 2
            Case 155
                s = "Limite di credito del cliente superato"
                max = 2
            Case 156
                s = "Numero di Fattura non valido"
                max = 2
            Case 157
                s = "Numero massimo Fattura"
                max = 2
            Case 158
                s = "In batch procedura aggiornamento cliente"
                max = 2
            Case 159
                s = "Massimo totale giornaliero"
                max = 2
            Case 160
                s = "Testo Fattura errato"
                max = 2
            Case 161
                s = "Ethernet disattivo"
                max = 2
            Case 162
                s = "ECR in modalita trasferimento"
                max = 2
            Case 163
                s = "Impossibile aprire Annullamento"
                max = 2
            Case 164
                s = "Impossibile aprire Reso Merce"
                max = 2
            Case 165
                s = "ECR disattivato"
                max = 9
            Case 166
                s = "CERTIFICATO DISPOSITIVO scaduto"
                max = 9
            Case 167
                s = "Risposta stato RT PERIODO INATTIVO"
                max = 4   'stato primario NUOVA
            Case 168
                s = "Codice errato per abilitare la funzionalita RT"
                max = 4   'stato primario NUOVA
            Case 169
                s = "Serial Number errato"
                max = 4   'stato primario NUOVA
            Case 170
                s = "Scontrino gia in Reso Merce o gia Annullato"
                max = 2
            Case 171
                s = "Scontrino non presente per Reso Merce o Annullo"
                max = 2
            Case 172
                s = "Il totale Reso Merce supera il max consentito"
                max = 2
            Case 173
                s = "Reso Merce o Annullo importo errato"
                max = 2
            Case 174
                s = "File Indice DFGE non accessibile per Reso Merce o Annullo"
                max = 2
            Case 175
                s = "Data non valida scontrino richiesto (num. Z o num. scontrino o data)"
                max = 2
            Case 176
                s = "Indice POS inesistente"
                max = 2
            ' Catches 129 to 149, anything above 176 and negative values. Because of this branch,
            ' s always holds some text when the Select ends.
            Case Else
                s = "Codice non riconosciuto"
                max = 2
        End Select

        ' Stores the decimal form of the code, not the hexadecimal input, so "1A" ends up as "26".
        MsgCodice = i.ToString.Trim
        ' Both fields are overwritten on every call, so each call replaces the previous code's
        ' result.
        MsgDescrizione = s

    End Sub

    ''' <summary>
    ''' Writes every item of ListBox1 to a text file the user chooses, one line per item, after a
    ''' Yes/No confirmation. Each dialog is preceded by a sound from the audio folder under AppPath
    ''' unless BloccaAudio is True. The Audio.Stop after each dialog cuts that sound once the user
    ''' has answered.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        'esportazione su file txt.

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        ' With nothing listed there is nothing to export, so the user gets a warning and the
        ' method ends before any file dialog opens.
        If ListBox1.Items.Count = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessuno Documento visualizzato da esportare su file TXT!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        Else
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
            ' DefaultButton2 makes No the default button, so pressing Enter cancels the export.
            ' With YesNo, any answer other than No can only be Yes, so the method goes on.
            Dim result As MsgBoxResult = MsgBox("ATTENZIONE!! Si conferma l'esportazione su file TXT del documento visualizzato?", CType(MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, MsgBoxStyle), "Richiesta di Conferma")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            ' Refusing here ends the method before the save dialog appears.
            If result = MsgBoxResult.No Then Exit Sub
        End If

        '#############################################

        Dim percorso As String = ""
        SaveFileDialog1.InitialDirectory = percorso
        ' SaveFileDialog1 belongs to the form and keeps its FileName between uses, so it is
        ' cleared here to stop the previous export's name from being offered again.
        SaveFileDialog1.FileName = ""
        ' The filter uses the display text|pattern form and shows only .txt files. With the
        ' dialog's default AddExtension setting, a name typed without an extension is given .txt.
        SaveFileDialog1.Filter = "File testo TXT|*.txt"

        ' Cancel or closing the dialog ends the method without writing anything.
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            percorso = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If

        ' Guard so that an empty path never reaches StreamWriter.
        If percorso = "" Then Exit Sub

        Dim cStringa As String = ""
        Dim i As Integer = 0
        Dim bErrore As Boolean = False

        ' Builds the whole text in memory before opening the file. Each item's ToString is
        ' followed by CRLF, so three items give three lines and the file ends with a line break.
        For i = 0 To ListBox1.Items.Count - 1
            cStringa &= ListBox1.Items.Item(i).ToString & vbCrLf
        Next

        Try
            ' The False argument means overwrite: an existing file at that path is truncated, not
            ' appended to. With no encoding given, StreamWriter writes UTF-8 without a byte order
            ' mark. Using disposes the writer even if Write throws.
            Using SW As New IO.StreamWriter(percorso, False)
                SW.Write(cStringa)
                SW.Flush()
                SW.Close()
            End Using
        Catch ex As Exception
            ' Any failure, such as a denied path or a file locked by another program, only sets
            ' this flag. The exception's message is dropped, so the user sees only the generic
            ' error dialog below.
            bErrore = True
        End Try

        ' The success message is shown only when no exception reached the Catch, and each outcome
        ' plays its own sound before its dialog.
        If bErrore = True Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Esportazione Documento su file TXT non riuscita! Si prega riprovare...", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
        Else
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Esportazione Documento su file TXT eseguita con successo!", MsgBoxStyle.Exclamation, "Avviso")
        End If
        ' Stops the result sound after the dialog closes, as done after the earlier dialogs.
        If BloccaAudio = False Then My.Computer.Audio.Stop()

        '#############################################

    End Sub

End Class
