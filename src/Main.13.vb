' Reads the printer's identity, firmware, VAT rates, per-department VAT codes and fiscal status
' over UDP at start-up, then records them in shared fields and on-screen labels. Each of 24 steps
' sends one command, first doing a CAN/ENQ handshake and then waiting for the reply, which
' receiving code outside this method reports through the shared RispostaUDP, RispostaComandoUDP
' and WaitRisposta flags. Later steps depend on earlier ones: step 1 sets ModelloNewFW, which
' picks the rate layout in step 2 and the rate array in the department steps, and step 23 rewrites
' the serial using the model code from step 0. Afterwards it rewrites the [Current] section of an
' INI file, starts the queue-check worker and either switches to ECR mode or arms a check timer.
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    Private Sub InviaRichiestaUDP()
        ' ****************************************************************************************************
        ' ROUTINE DI Richiesta valore ad inizio programma
        ' ****************************************************************************************************
        Dim ComandoString As String
        Dim ContaP As Integer
        Dim ContaC As Integer
        Dim Comando As String
        Dim time1 As Date
        Dim time2 As Date
        Dim diff As TimeSpan
        Dim ComandoElaborato As Boolean
        Dim nTentativi As Integer
        Dim ContaTentativi As Integer
        Dim ContinuaInit As Boolean
        Dim cStringa As String
        Dim cRisposta As String
        Dim cColonne As String
        Dim cAliquota As String
        Dim cCampoDato As String
        Dim cCampo As String
        Dim cMod As String
        Dim nPOS As Integer
        Dim iPosIniz As Integer
        Dim iStatoMFRT As String
        Dim Delay As Long
        Dim nTimeout As Long

        ' Every collected value is reset first, so a step that fails leaves its outputs empty or
        ' zero, and the checks after the loop treat those as not acquired.
        ContaP = 0
        Comando = ""
        ComandoElaborato = False
        nTentativi = 3
        ContinuaInit = True
        cStringa = ""
        ComandoString = ""
        iPosIniz = 0
        cCampoDato = ""
        ContaC = 0
        cCampo = ""
        cAliquota = ""
        nPOS = 0
        iStatoMFRT = ""
        Delay = 0
        ' This timeout is captured once and used only by the ENQ wait; the command wait below
        ' reads TimeoutRisposta directly.
        nTimeout = TimeoutRisposta

        If OrCompattoVerboso > 0 Then ScriviLog(1, "telreRio ver. " & AppVersion & " - UDP - Avvio richiesta Dati Iniziali alla stampante", "", 3)

        Label223.Text = "Avvio richiesta Dati iniziali alla stampante..."
        Panel24.Visible = True

        ' ContaTentativi is the retry budget for reply codes not handled below. It is shared by
        ' all 24 steps and refilled to 5 on each "00" reply.
        ContaTentativi = 5

        Modello = ""
        Matricola = ""
        cNumIni = ""

        VersioneFW = ""
        VersioneFWfiscale = ""
        MaxColScontrinoHydra = 0

        ' The arrays are cleared up to fixed bounds: 5 legacy rates, 20 department rates and 12
        ' new-format rates with their nature codes.
        For ContaC = 0 To 4
            aVAT(ContaC) = 0
        Next
        For ContaC = 0 To 19
            AlIVA(ContaC) = 0
        Next

        For ContaC = 0 To 11
            aNewVAT(ContaC) = 0
            aNewNat(ContaC) = ""
        Next

        For ContaC = 0 To 19
            aPOS(ContaC) = 0
        Next

        ' The step number picks the command: 0, 1 and 2 fetch identity, firmware and rates, 3 to
        ' 22 ask for the VAT code of departments 1 to 20, and 23 reads the fiscal status.
        For ContaP = 0 To 23
            If ContaP = 0 Then
                Comando = "a/"
                ComandoString = "Elaboro comando <a/> - richiesta Matricola, ECR Numero, Modello"
                Label223.Text = "Avvio richiesta Matricola, ECR Numero, Modello..."
            ElseIf ContaP = 1 Then
                Comando = "v/"
                ComandoString = "Elaboro comando <v/> - richiesta Versione Firmware"
                Label223.Text = "Avvio richiesta Versione Firmware ECR..."
            ElseIf ContaP = 2 Then
                Comando = "e/"
                ComandoString = "Elaboro comando <e/> - richiesta Aliquote IVA"
                Label223.Text = "Avvio richiesta Aliquote IVA..."
            ElseIf ContaP = 23 Then
                Comando = ",/10/"
                ComandoString = "Elaboro comando <,/10/> - richiesta lettura MF/RT stato"
                Label223.Text = "Avvio richiesta lettura MF/RT stato..."
            Else
                ' The department number is ContaP - 2, so ContaP = 5 sends ":/3/".
                Comando = ":/" & (ContaP - 2).ToString.Trim & "/"
                ComandoString = "Elaboro comando <:/> - richiesto Codice IVA per Reparto " & (ContaP - 2).ToString.Trim
                Label223.Text = "Avvio richiesta Codice IVA per Reparto " & (ContaP - 2).ToString.Trim & "..."
            End If

            If OrCompattoVerboso > 0 Then ScriviLog(9, ComandoString, "", 0)

            ' Both wait flags start cleared so a reply left over from an earlier step cannot end
            ' the new waits early.
            WaitRispostaUDP = False
            WaitRispostaComandoUDP = False

            If Comando.Length > 0 Then
                ' Every command must end with "/" before PrimoCarattere is put in front of it and
                ' CompletaSF20 builds the framed text.
                If Comando.Substring(Comando.Length - 1, 1) <> "/" Then Comando = Comando & "/"

                Comando = PrimoCarattere & Comando

                CompletaSF20(Comando)

                ' CompletaSF20 returns nothing here; its result is read back from the shared
                ' ComandoSF20.
                Comando = ComandoSF20

                ' Encoding.Default is the system ANSI code page, so the bytes sent depend on the
                ' machine's locale.
                Dim sdBuf() As Byte = System.Text.Encoding.Default.GetBytes(Comando)

                ' Any exception ends the step with no retry and clears ContinuaInit, e.g.
                ' Convert failing on a field. The values that step would set keep their reset
                ' values.
                Try
                    ' Connect fixes the default remote end point, which lets the Send calls that
                    ' follow omit the address.
                    RXUdpClient.Connect(IPprint, PortaUDP)

                    ' This handshake repeats CAN/ENQ after NAK or ERR, and after a timeout while
                    ' nTentativi allows, and leaves when another reply arrives in time.
                    Do
                        Delay = 0
                        ComandoElaborato = False

                        ' A CAN byte goes before ENQ only when InviaCAN is 1.
                        If InviaCAN = 1 Then
                            RXUdpClient.Send(bCAN, 1)
                        End If
                        WaitRispostaUDP = True
                        ' AspettoACKNAK marks that the expected reply is an ACK or NAK to ENQ
                        ' rather than a command answer.
                        AspettoACKNAK = True

                        time1 = Date.Now
                        RXUdpClient.Send(bENQ, 1)

                        ' DoEvents keeps the form's message loop running. If the timeout is 0 this
                        ' wait ends only when other code clears WaitRispostaUDP.
                        Do While WaitRispostaUDP
                            Application.DoEvents()

                            If nTimeout > 0 Then
                                time2 = Date.Now
                                diff = time2.Subtract(time1)
                                ' Elapsed milliseconds ignore hours: 1 minute 2.5 seconds gives
                                ' 60000 + 2000 + 500 = 62500.
                                Delay = diff.Minutes * 60 * 1000 + diff.Seconds * 1000 + diff.Milliseconds
                                If Delay >= nTimeout Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    RispostaUDP = ""
                                    ' On a timeout the reply is blanked and ComandoElaborato marks
                                    ' it, which sends control to the timeout branch below.
                                    ComandoElaborato = True
                                End If
                            End If
                        Loop

                        ' A NAK or ERR resends CAN/ENQ after 50 ms and does not use up nTentativi.
                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     NAK in Risposta a ENQ! Riprovo a inviare CAN e ENQ", "", 0)
                            Thread.Sleep(50)
                        ElseIf ComandoElaborato Then
                            ComandoElaborato = False
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout Risposta a ENQ! Riprovo a inviare CAN e ENQ", "", 0)
                            RispostaUDP = ""
                            ' nTentativi is shared with the command timeout below. With 3 it
                            ' allows two ENQ retries; the third timeout abandons this step.
                            If nTentativi > 1 Then
                                nTentativi -= 1
                            Else
                                ContinuaInit = False
                                Continue For
                            End If
                        Else
                            Exit Do
                        End If

                    Loop

                    ' Once ENQ is acknowledged, the command is sent and resent on NAK or ERR,
                    ' again without using up nTentativi.
                    Do
                        AspettoACKNAK = False
                        WaitRispostaUDP = True
                        WaitRispostaComandoUDP = True

                        time1 = Date.Now
                        RXUdpClient.Send(sdBuf, sdBuf.Length)

                        Delay = 0
                        ComandoElaborato = False

                        ' The wait lasts until both the acknowledgement flag and the answer flag
                        ' are cleared, or until the timeout.
                        Do While (WaitRispostaUDP Or WaitRispostaComandoUDP)
                            Application.DoEvents()

                            If TimeoutRisposta > 0 Then
                                time2 = Date.Now
                                diff = time2.Subtract(time1)
                                Delay = diff.Minutes * 60 * 1000 + diff.Seconds * 1000 + diff.Milliseconds
                                If Delay >= TimeoutRisposta Then
                                    WaitRispostaUDP = False
                                    WaitRispostaComandoUDP = False
                                    ComandoElaborato = True
                                End If
                            End If
                        Loop

                        If RispostaUDP = "NAK" Or RispostaUDP = "ERR" Then
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     NAK in Risposta a Comando! Riprovo a inviare Comando", "", 0)
                            RispostaUDP = ""
                        Else
                            Exit Do
                        End If

                    Loop

                    ' On a command timeout the same step is retried by decrementing ContaP,
                    ' because Next adds it back, while nTentativi lasts.
                    If ComandoElaborato Then
                        ComandoElaborato = False
                        If nTentativi > 1 Then
                            nTentativi -= 1
                            Thread.Sleep(50)
                            ContaP -= 1
                            Continue For
                        Else
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout Risposta a comando! Elaboro comando successivo", "", 0)
                            RispostaUDP = ""
                            ContinuaInit = False
                            Continue For
                        End If
                    End If

                    ' A reply arrived, so the retry budget is refilled for the next step.
                    nTentativi = 3

                    ' The answer is acknowledged with ACK before it is parsed.
                    RXUdpClient.Send(bACK, 1)

                    cRisposta = RispostaComandoUDP

                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Ricevuto messaggio :" & cRisposta, "", 0)

                    ' The first two characters of the reply are a status code that decides between
                    ' parsing, waiting or stopping.
                    cMod = cRisposta.Substring(0, 2)

                    If cMod = "00" Then
                        ContaTentativi = 5

                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : OK", "", 0)
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)

                        ' Data fields start at index 9. On a reply of 9 characters or fewer,
                        ' cCampoDato is left empty.
                        If cRisposta.Length > 9 Then
                            cCampoDato = cRisposta.Substring(9)
                        Else
                            cCampoDato = ""
                        End If

                        ' Fields are separated by "/". InStr is 1-based, so Substring(0, iPosIniz
                        ' - 1) takes the text before the slash and Substring(iPosIniz) drops it;
                        ' fields with no slash left are not read.
                        If ContaP = 0 Then
                            cStringa = ""
                            RTstatoMFoRT = ""

                            For ContaC = 0 To 4
                                iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                                If iPosIniz > 0 Then

                                    If ContaC = 0 Then    ' matricola
                                        Matricola = cCampoDato.Substring(0, iPosIniz - 1).Trim
                                    ElseIf ContaC = 1 Then    ' numero ECR
                                        cNumIni = cCampoDato.Substring(0, iPosIniz - 1).Trim
                                    ElseIf ContaC = 2 Then    ' modello
                                        ' The two-letter model code is kept in cCampo and
                                        ' cCampoIni. Step 23 and the INI writer read cCampo later,
                                        ' and no later step changes it.
                                        cCampo = cCampoDato.Substring(0, iPosIniz - 1).Trim.ToUpper
                                        Modello = ""
                                        If cCampo = "TN" Then
                                            Modello = "Hydra"
                                        ElseIf cCampo = "PD" Then
                                            Modello = "Helios"
                                        ElseIf cCampo = "CA" Then
                                            Modello = "EdoPlus"
                                        ElseIf cCampo = "VR" Then
                                            Modello = "Aura RT"
                                        ElseIf cCampo = "GE" Then
                                            Modello = "RT30"
                                        ElseIf cCampo = "TS" Then
                                            Modello = "RTW800"
                                        End If
                                        cCampoIni = cCampo
                                    ElseIf ContaC = 4 Then
                                        If Modello <> "RT30" Then
                                            Modello &= " RT"
                                        End If

                                        ' A serial starting "91" has those two characters replaced
                                        ' by "8A", e.g. "91123456" becomes "8A123456".
                                        If Matricola.Substring(0, 2) = "91" Then
                                            Matricola = "8A" & Matricola.Substring(2)
                                        End If
                                    End If

                                    cCampoDato = cCampoDato.Substring(iPosIniz)
                                End If
                            Next

                        ElseIf ContaP = 1 Then    ' Versione Firmware
                            ' Field 0 is the firmware version; a "G" or "Z" in it sets
                            ' ModelloNewFW, which chooses the 24-field rate layout in step 2.
                            ModelloNewFW = False
                            For ContaC = 0 To 13
                                iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                                If iPosIniz > 0 Then
                                    If ContaC = 0 Then
                                        VersioneFW = cCampoDato.Substring(0, iPosIniz - 1).Trim
                                        If VersioneFW.ToUpper.Contains("G") Or VersioneFW.ToUpper.Contains("Z") Then
                                            ModelloNewFW = True
                                        End If
                                    ElseIf ContaC = 11 Then
                                        ' The receipt column count in field 11 is kept only when
                                        ' the model name contains one of two names; otherwise
                                        ' MaxColScontrinoHydra stays 0.
                                        If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Then
                                            cColonne = cCampoDato.Substring(0, iPosIniz - 1).Trim
                                            If cColonne.Length > 0 Then
                                                MaxColScontrinoHydra = Convert.ToInt16(cColonne)
                                            Else
                                                MaxColScontrinoHydra = 0
                                            End If
                                        End If
                                    ElseIf ContaC = 13 Then
                                        VersioneFWfiscale = cCampoDato.Substring(0, iPosIniz - 1).Trim
                                    End If
                                    cCampoDato = cCampoDato.Substring(iPosIniz)
                                End If
                            Next

                        ElseIf ContaP = 2 Then    ' aliquote IVA
                            ' Legacy layout: five rates, each cut at ".00", so "22.00" becomes
                            ' "22" and is stored as 22.
                            If Not ModelloNewFW Then
                                For ContaC = 0 To 4
                                    iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                                    If iPosIniz > 0 Then
                                        cAliquota = cCampoDato.Substring(0, iPosIniz - 1)
                                        nPOS = InStr(1, cAliquota, ".00", CompareMethod.Text)
                                        If nPOS > 0 Then
                                            cAliquota = cAliquota.Substring(0, nPOS - 1).Trim
                                        End If
                                        aVAT(ContaC) = Convert.ToInt32(cAliquota)

                                        cCampoDato = cCampoDato.Substring(iPosIniz)
                                    End If
                                Next
                            Else
                                ' New layout: fields 0 to 11 are rates with ".00" removed, and
                                ' fields 12 to 23 are nature codes for the same 12 slots.
                                For ContaC = 0 To 23
                                    iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                                    If iPosIniz > 0 Then
                                        cAliquota = cCampoDato.Substring(0, iPosIniz - 1)
                                        If ContaC < 12 Then
                                            cAliquota = cAliquota.Replace(".00", "")
                                            aNewVAT(ContaC) = Convert.ToInt32(cAliquota)
                                        Else
                                            If cAliquota.Length > 0 Then
                                                ' A code of "6" becomes "VI"; any other code n
                                                ' becomes "N" followed by n + 1, so "2" gives "N3".
                                                ' An empty field leaves the slot empty.
                                                If cAliquota = "6" Then
                                                    aNewNat(ContaC - 12) = "VI"
                                                Else
                                                    aNewNat(ContaC - 12) = "N" & (Convert.ToInt16(cAliquota) + 1).ToString.Trim
                                                End If
                                            End If
                                        End If
                                        cCampoDato = cCampoDato.Substring(iPosIniz)
                                    End If
                                Next
                            End If

                        ElseIf ContaP = 23 Then    ' Lettura MF/RT stato
                            ' The status is reset to the in-service defaults first, and only codes
                            ' 2 and 3 change StatoStampanteMF_RT.
                            StatoStampanteMF_RT = "IN SERVIZIO"
                            DataAttivazioneMF_RT = ""
                            iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                            ' The first field is the state code; what follows it is data that
                            ' applies only to that state.
                            iStatoMFRT = cCampoDato.Substring(0, iPosIniz - 1).Trim
                            cCampoDato = cCampoDato.Substring(iPosIniz)
                            If iStatoMFRT = "0" Then
                                cStringa = "Mod. Fiscale messa in servizio RT: "
                                iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                                If iPosIniz > 0 Then
                                    ' For state 0 the text is shown as the first two characters,
                                    ' "/", the next two, "/", and then everything from index 4,
                                    ' including any trailing slashes.
                                    If cCampoDato.Length >= 8 Then
                                        cStringa = cStringa & cCampoDato.Substring(0, 2) & "/" & cCampoDato.Substring(2, 2) & "/" & cCampoDato.Substring(4)
                                        DataAttivazioneMF_RT = cCampoDato.Substring(0, 2) & "/" & cCampoDato.Substring(2, 2) & "/" & cCampoDato.Substring(4)
                                    End If
                                End If
                            ElseIf iStatoMFRT = "1" Then
                                cStringa = "Mod. Telematica"
                            ElseIf iStatoMFRT = "2" Then
                                cStringa = "RT Ceduto"
                                StatoStampanteMF_RT = "RT CEDUTO"
                            ElseIf iStatoMFRT = "3" Then
                                cStringa = "RT Dismesso"
                                StatoStampanteMF_RT = "RT DIMESSO"
                            End If

                            ' The serial gets a three-letter code after its first two characters,
                            ' chosen by the model code from step 0; e.g. "8A123456" with "TN"
                            ' becomes "8AMTN123456".
                            If cCampo = "TN" Then
                                Matricola = Matricola.Substring(0, 2) & "MTN" & Matricola.Substring(2)
                            ElseIf cCampo = "CA" Then
                                Matricola = Matricola.Substring(0, 2) & "MCA" & Matricola.Substring(2)
                            ElseIf cCampo = "PD" Then
                                Matricola = Matricola.Substring(0, 2) & "MPD" & Matricola.Substring(2)
                            ElseIf cCampo = "VR" Then
                                Matricola = Matricola.Substring(0, 2) & "EVR" & Matricola.Substring(2)
                            ElseIf cCampo = "GE" Then
                                Matricola = Matricola.Substring(0, 2) & "IGE" & Matricola.Substring(2)
                            ElseIf cCampo = "TS" Then
                                Matricola = Matricola.Substring(0, 2) & "ITS" & Matricola.Substring(2)
                            End If
                            ' This status text is also shown on Label327 after the loop and left
                            ' empty when the step fails.
                            RTstatoMFoRT = cStringa

                        Else    ' Lettura Aliquote IVA per Reparto
                            ' ContaP 3 to 22 is department 1 to 20, stored at AlIVA(ContaP - 3).
                            ' The first field is skipped, and the second is a 1-based index into
                            ' the rates, e.g. "2" gives aVAT(1), or aNewVAT(1) with ModelloNewFW.
                            iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                            If iPosIniz > 0 Then
                                cCampoDato = cCampoDato.Substring(iPosIniz)
                                iPosIniz = InStr(1, cCampoDato, "/", CompareMethod.Text)
                                If iPosIniz > 0 Then
                                    AlIVA(ContaP - 3) = If(ModelloNewFW, aNewVAT, aVAT)(Convert.ToInt16(cCampoDato.Substring(0, iPosIniz - 1)) - 1)
                                End If
                            End If
                        End If

                    ElseIf cMod = "1A" Then
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : STAMPANTE BUSY", "", 0)
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: SI, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                        ' Code "1A" is logged as busy, and the same step is retried after 50 ms,
                        ' without using up any retry budget.
                        Thread.Sleep(50)
                        ContaP -= 1
                        Continue For

                    ElseIf cMod = cPaperEnd Then
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Fine Carta. Inserire la carta e premere OK.", MsgBoxStyle.Exclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        ContaP -= 1
                        Continue For

                    ElseIf cMod = "50" Or cMod = "5E" Or cMod = "36" Then
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        ' For these three codes the form is closed and the method returns at once,
                        ' so nothing after the loop runs, including the INI update and the worker
                        ' start.
                        If cMod = "5E" Then
                            MsgBox("ATTENZIONE!! Documento aperto da tastiera. Verificare lo stato della stampante. Chiudere o annullare il documento per ripristinare la stampante disponibile in linea. Riavviare poi l'applicazione telreRio che verrà ora chiusa.", MsgBoxStyle.Exclamation, "Avviso")
                        Else
                            MsgBox("ATTENZIONE!! Verificare lo stato della stampante. Premere CL sulla tastiera per ripristinarla disponibile in linea. Riavviare poi l'applicazione telreRio che verrà ora chiusa.", MsgBoxStyle.Exclamation, "Avviso")
                        End If
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        Me.Close()
                        Exit Sub

                    ElseIf ContaTentativi > 0 Then
                        ' Any other code retries the same step while ContaTentativi lasts; after
                        ' that the step is left unparsed and the loop goes on to the next one.
                        ContaTentativi -= 1
                        Thread.Sleep(50)
                        ContaP -= 1
                        Continue For
                    Else
                        ContinuaInit = False
                        If CheckBox92.Checked Then ScriviMonitor("Stampante connessa UDP - Acquisizione Dati iniziali incompleta.")
                    End If

                Catch ex As Exception
                    ContinuaInit = False
                End Try
            End If
        Next

        ' linit stays True while the labels are set and ImpostaParaStampante runs, and is cleared
        ' right after.
        linit = True

        ' Each label is updated only for values that were acquired, so a failed step leaves the
        ' label's old text.
        If Modello.Length > 0 Then
            Label1.Text = "Modello stampante: " & Modello
            ImpostaParaStampante()
        End If
        If Matricola.Length > 0 Then
            Label2.Text = "SN: " & Matricola
        End If
        If VersioneFW.Length > 0 Then
            Label38.Text = "Versione FW: " & VersioneFW
        End If
        If cStringa.Length > 0 Then
            Label327.Text = cStringa
        End If

        linit = False

        ' aggiorno bravoRix.ini
        Dim CurrentFileINI As String
        Dim cINIcontent As String
        Dim lTrovatoRi As Boolean
        Dim liniExist As Boolean

        Try
            ' The INI file is changed only if it exists and has a [Current] section; any error in
            ' reading or writing is ignored.
            CurrentFileINI = AppPath & "\bravoRix.ini"
            cINIcontent = ""
            lTrovatoRi = False
            liniExist = File.Exists(CurrentFileINI)
            If liniExist Then
                ' ReadToEnd takes the whole file on the first pass, so the loop body runs at most
                ' once.
                Using sr As StreamReader = New StreamReader(CurrentFileINI)
                    Do While Not sr.EndOfStream
                        cINIcontent = sr.ReadToEnd()
                    Loop
                    sr.Close()
                End Using
                iPosIniz = InStr(1, cINIcontent, "[Current]", CompareMethod.Text)
                If iPosIniz > 0 Then
                    ' Everything from "[Current]" to the end of the file is dropped and rebuilt,
                    ' so any keys after that header are lost and only the four keys below are
                    ' written.
                    cINIcontent = cINIcontent.Substring(0, iPosIniz - 1)
                    ' vbCrLf followed by vbLf leaves an empty line after the header.
                    cINIcontent = cINIcontent & "[Current]" & vbCrLf & vbLf
                    ' Fpid is written from cVersione, not from the firmware version read in step
                    ' 1; SN gets the serial after the step 23 rewrite.
                    cINIcontent = cINIcontent & "Fpid=" & cVersione & vbCrLf
                    cINIcontent = cINIcontent & "SN=" & Matricola & vbCrLf
                    cINIcontent = cINIcontent & "Campo=" & cCampo & vbCrLf
                    cINIcontent = cINIcontent & "Num=" & cNumIni
                    ' Passing False overwrites the file, and the final vbCrLf closes Num=.
                    Using sw As New StreamWriter(CurrentFileINI, False)
                        sw.Write(cINIcontent & vbCrLf)
                        sw.Close()
                    End Using
                End If
            End If
        Catch ex As Exception
        End Try

        ' ContinuaInit is False if any step ran out of retries or threw, even if later steps
        ' succeeded.
        If ContinuaInit Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "Richiesta Dati Iniziali eseguita con successo!", "", 2)
        Else
            If OrCompattoVerboso > 0 Then ScriviLog(9, "Richiesta Dati Iniziali incompleta!", "", 2)
        End If

        If Not TastiMainAttivi Then AttivaTasti()

        ' The completion flags are set even when acquisition was incomplete.
        RichiestaDatiIniziali = True

        ' The worker's stop, busy and restart flags are cleared before it can be started.
        lChiudiCheckCodaServer = False
        CheckCodaServerbusy = False
        RiavviaImporta = False

        CheckCodaServer.WorkerReportsProgress = True
        CheckCodaServer.WorkerSupportsCancellation = True
        ' RunWorkerAsync throws InvalidOperationException if CheckCodaServer is still busy, so it
        ' is started only when it is stopped. The flags above are cleared first so the worker
        ' starts from them.
        If CheckCodaServerAttivo = False Then CheckCodaServer.RunWorkerAsync()

        ' CheckCodaServerAttivo is set whether the worker was started now or was already running.
        CheckCodaServerAttivo = True

        Label223.Text = ""
        Panel24.Visible = False
        RichiestaDatiInCorso = False

        ' In mode 3 any running import is cancelled first, then control passes to VaiUsocomeECR
        ' without the serial and model check below.
        If ModoServer = 3 Then
            If ImportaAttivo Then
                ImportaAttivo = False
                lChiudiImporta = True
                If Importa.IsBusy Then
                    ' CancelAsync is sent again every 20 ms, with DoEvents pumping messages, until
                    ' the worker reports not busy; this call blocks until then.
                    Do While Importa.IsBusy
                        Application.DoEvents()
                        lChiudiImporta = True
                        Importa.CancelAsync()
                        Thread.Sleep(20)
                    Loop
                End If
                FileInStampa = False
            End If
            VaiUsocomeECR()

        Else
            ' In the other modes a missing serial or model closes the application; otherwise
            ' Timer_Check is started with a 5000 ms interval.
            If Matricola.Trim.Length = 0 Or Modello.Trim.Length = 0 Then
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile acquisire dalla stampante Modello o Matricola! L'applicazione verrà chiusa. Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Me.Close()
            Else
                Timer_Check.Interval = 5000
                Timer_Check.Enabled = True
            End If
        End If

    End Sub


End Class
