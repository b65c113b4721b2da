' Queries the printer over an open or newly opened TCP stream for its identity, firmware, VAT
' rates, department rates, fiscal status and payment types, one command per pass of a 44-step
' loop, and stores each parsed reply in form-level fields. Each command is sent and its reply
' polled until an end byte arrives or the timeout passes. The reply's two-character status then
' decides whether to parse it, resend, close the application or give up on that step. Later steps
' read state left by earlier ones: the model code from step 0 shapes the serial number in step 23,
' and the firmware flag from step 1 picks the rate layout and whether payment steps run at all.
' Afterwards the results go to labels and an INI file, and the queue worker and status timer are
' started, while the connection-failure and reply-mismatch exits close the socket instead.
Imports System.Threading
Imports System.IO

Partial Public Class Main
    Inherits Form

    ''' <summary>
    ''' Runs on the caller's thread, sleeping between polls and pumping messages only through
    ''' DoEvents, so the form stays busy until every step ends. RichiestaDatiInCorso is cleared on
    ''' the normal end and on the mismatch exit, but not on the connection-error exit or when a
    ''' blocking status closes the form.
    ''' </summary>
    Private Sub InviaRichiestaTCP_DCR()

        Dim reader As BinaryReader
        Dim writer As BinaryWriter
        Dim receiveBuffer(512) As Byte
        Dim cmd As String = ""
        Dim Comando, riga, Prompt As String
        Dim TestoApp As String = ""
        Dim index, nbcar, Km As Integer
        Dim indice As Integer = 0
        Dim strCount As Integer = 3
        Dim TentativiRisposta As Integer = 0
        Dim errNet, lSpento, lRispostaFin As Boolean
        Dim TimeoutRx As Boolean = False
        Dim lRispostaDDP As Boolean = True
        Dim lTimeoutScaduto As Boolean
        Dim tn As Long
        Dim byte_count As Long
        ' TimeoutLetto is compared with tn, which grows by 10 per 10 ms sleep, so it counts
        ' milliseconds of sleep only; with 3000 the poll loop gives up after 300 sleeps, and time
        ' spent reading is not counted.
        Dim TimeoutLetto As Long = TimeoutRisposta
        Dim TestoCompleto, strCampo, strNum As String
        Dim StatoRT As String = ""

        ' The connection is opened only when no TCP service is marked active; if the open leaves
        ' ServizioTCPattivo False, nothing is sent and the method goes to the error exit.
        Dim lIdOKBlocking As Boolean = Not ServizioTCPattivo
        If lIdOKBlocking Then
            ApriTCPIP()
        End If
        If Not ServizioTCPattivo Then GoTo ErroreTCPIP

        errNet = False
        ' Both wrappers share netstream; if building them throws, for example when netstream is
        ' Nothing, the method takes the same error exit.
        Try
            writer = New BinaryWriter(netstream)
            reader = New BinaryReader(netstream)
        Catch ex As Exception
            errNet = True
        End Try
        If errNet Then GoTo ErroreTCPIP

        If OrCompattoVerboso > 0 Then
            ScriviLog(1, "telreRio ver. " & AppVersion & " - TCPIP - Avvio richiesta Dati Iniziali alla stampante DCR", "", 3)
        End If

        Label223.Text = "Avvio richiesta Dati iniziali alla stampante..."
        Panel24.Visible = True
        ' This is one budget for unknown status codes across all 44 steps and is not reset per
        ' command, so after five resends any further unknown reply abandons its step at once.
        TentativiRisposta = 5

        ' All identity fields and rate tables are cleared first so values from an earlier run
        ' cannot survive a step that fails; the loops cover indexes 0–4, 0–19, 0–11 and 0–19 of
        ' the arrays they clear.
        Modello = "" : Matricola = "" : cNumIni = "" : VersioneFW = "" : VersioneFWfiscale = ""
        MaxColScontrinoHydra = 0
        index = 0
        Do While index <= 4
            aVAT(index) = 0
            index = index + 1
        Loop
        index = 0
        Do While index <= 19
            AlIVA(index) = 0
            index = index + 1
        Loop
        index = 0
        Do While index <= 11
            aNewVAT(index) = 0
            aNewNat(index) = ""
            index = index + 1
        Loop
        index = 0
        Do While index <= 19
            aPOS(index) = 0
            index = index + 1
        Loop
        '
        indice = 0
        ' Steps are 0 identity, 1 firmware, 2 VAT rates, 3–22 VAT code of departments 1–20, 23
        ' fiscal status and 24–43 payments 1–20. A retry decrements indice before the increment at
        ' the loop end, so the same step runs again.
        Do While indice <= 43
            If indice = 0 Then
                cmd = "a/" : Comando = "Elaboro comando <a/> - richiesta Matricola, ECR Numero, Modello"
                Label223.Text = "Avvio richiesta Matricola, ECR Numero, Modello..."
            Else
                If indice = 1 Then
                    cmd = "v/" : Comando = "Elaboro comando <v/> - richiesta Versione Firmware"
                    Label223.Text = "Avvio richiesta Versione Firmware ECR..."
                Else
                    If indice = 2 Then
                        cmd = "e/" : Comando = "Elaboro comando <e/> - richiesta Aliquote IVA"
                        Label223.Text = "Avvio richiesta Aliquote IVA..."
                    Else
                        If indice > 2 And indice < 23 Then
                            ' The department number is indice minus 2, so indice 3 sends ":/1/"
                            ' and indice 22 sends ":/20/".
                            cmd = ":/" & (indice - 2).ToString.Trim & "/" : Comando = "Elaboro comando <:/> - richiesto Codice IVA per Reparto " & (indice - 2).ToString.Trim
                            Label223.Text = "Avvio richiesta Codice IVA per Reparto " & (indice - 2).ToString.Trim & "..."
                        Else
                            If indice = 23 Then
                                cmd = ",/10/" : Comando = "Elaboro comando <,/10/> - richiesta lettura MF/RT stato"
                                Label223.Text = "Avvio richiesta lettura MF/RT stato..."
                            Else
                                If indice > 23 And indice < 44 Then
                                    ' The payment number is indice minus 23, so indice 24 sends
                                    ' "{/1/" and indice 43 sends "{/20/".
                                    cmd = "{/" & (indice - 23).ToString.Trim & "/" : Comando = "Elaboro comando <{/> - richiesto Pagamento numero " & (indice - 23).ToString.Trim & "..."
                                    Label223.Text = "Avvio richiesta lettura Pagamento numero " & (indice - 23).ToString.Trim & "..."
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' PrimoCarattere is prefixed before CompletaSF20, and the text actually sent is
            ' whatever that call leaves in ComandoSF20.
            cmd = PrimoCarattere & cmd
            CompletaSF20(cmd)
            cmd = ComandoSF20

            ' Lets the label text set above repaint before the blocking send and poll loop.
            My.Application.DoEvents()

            If OrCompattoVerboso > 0 Then
                ScriviLog(9, Comando, "", 0)
            End If

            ' Per-command state; restarting tn at 0 gives each send, including each resend, the
            ' full TimeoutLetto.
            TimeoutRx = False
            tn = 0
            lSpento = False
            lRispostaFin = False
            riga = ""
            Prompt = ""

            ' Any exception in this block marks the request incomplete, and the loop goes on with
            ' the next indice. That includes a short reply, a missing "/" or a non-numeric field.
            ' Values already stored from that reply stay.
            Try
                ' When the stream cannot write, lSpento skips the read and the step ends with no
                ' error flag and no change to lRispostaDDP; the same holds when it cannot read.
                If netstream.CanWrite Then
                    Dim sendBytes As [Byte]() = System.Text.Encoding.Default.GetBytes(cmd)
                    writer.Write(sendBytes, 0, sendBytes.Length)
                Else
                    lSpento = True
                End If

                If Not lSpento Then
                    If netstream.CanRead Then

                        ' Each chunk is appended to riga until Chr(3) appears anywhere in the text
                        ' received, so a reply split over several reads is joined before parsing.
                        Do While Not (TimeoutRx Or lRispostaFin)

                            If netstream.DataAvailable Then
                                byte_count = reader.Read(receiveBuffer, 0, receiveBuffer.Length)
                                ' A zero-byte read after DataAvailable is taken as the peer
                                ' closing; the jump leaves the Try and goes straight to the
                                ' connection-error exit.
                                If byte_count = 0 Then GoTo ErroreTCPIP
                                riga = riga & System.Text.Encoding.Default.GetString(receiveBuffer, 0, byte_count)
                                Prompt = riga
                                If Prompt.Contains(Chr(3)) Then
                                    'stringa finita, devo velocemente uscire
                                    Dim vv As Integer = Prompt.IndexOf(Chr(2))
                                    If vv > -1 Then Prompt = Prompt.Substring(vv + 1)
                                    Prompt = Prompt.Substring(0, Prompt.Length - 3)
                                    lRispostaFin = True
                                End If
                            End If

                            Thread.Sleep(10)
                            tn = tn + 10
                            If tn >= TimeoutLetto Then

                                TimeoutRx = True
                            End If
                        Loop

                        If TimeoutRx Then
                            ' strCount is reset to 3 once a command is answered, so a command is
                            ' resent up to three times after a timeout; after a give-up the next
                            ' timeout gives up at once, as in the UDP request.
                            If strCount > 0 Then
                                strCount = strCount - 1
                                Thread.Sleep(50)
                                indice = indice - 1
                                GoTo ReadTimeoutReached
                            Else
                                If OrCompattoVerboso > 0 Then
                                    ScriviLog(9, "     Timeout Risposta a comando! Elaboro comando successivo", "", 0)
                                End If
                                lRispostaDDP = False

                            End If

                        Else
                            If OrCompattoVerboso > 0 Then
                                ScriviLog(9, "     Ricevuto messaggio :" & Prompt, "", 0)
                            End If
                            ' Any reply that ends with the end byte restores the three timeout
                            ' resends for the next command, whatever its status code.
                            strCount = 3

                            ' A Prompt shorter than two characters throws here and is handled by
                            ' the Catch as an incomplete step.
                            Select Case Prompt.Substring(0, 2)
                                Case "00"
                                    'stampante DCR accesa e disponibile. Elaboro la risposta
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante DCR: OK", "", 0)
                                    End If
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    End If
                                    ' The first two characters hold the status code and the first
                                    ' nine are header. A reply of nine characters or fewer leaves
                                    ' TestoApp empty.
                                    TestoApp = ""
                                    If Prompt.Length > 9 Then
                                        TestoApp = Prompt.Substring(9)
                                    End If
                                    If indice = 0 Then
                                        ' The step-0 reply must contain "/V"; without it the reply
                                        ' is taken as out of step and the method leaves through
                                        ' Cicla, closing the connection.
                                        index = TestoApp.IndexOf("/V")
                                        If index = -1 Then GoTo Cicla
                                        StatoRT = ""
                                        RTstatoMFoRT = ""
                                        ' InStr is 1-based, so index - 1 is the field length and
                                        ' Substring(index) drops the field and its slash. For
                                        ' "12345/0001/TN/x/V/" this yields Matricola "12345",
                                        ' cNumIni "0001" and model code "TN"; the fourth and fifth
                                        ' fields are not stored, but a fifth slash is what
                                        ' triggers the model suffix and serial rewrite.
                                        For Km = 0 To 4
                                            index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                            If index > 0 Then
                                                If Km = 0 Then
                                                    Matricola = TestoApp.Substring(0, index - 1).Trim
                                                Else
                                                    If Km = 1 Then
                                                        cNumIni = TestoApp.Substring(0, index - 1).Trim
                                                    Else
                                                        If Km = 2 Then
                                                            '2021.04.19 
                                                            strCampo = TestoApp.Substring(0, index - 1).Trim.ToUpper
                                                            Modello = ""
                                                            If strCampo = "TN" Then
                                                                Modello = "Hydra"
                                                            ElseIf strCampo = "PD" Then
                                                                Modello = "Helios"
                                                            ElseIf strCampo = "CA" Then
                                                                Modello = "EdoPlus"
                                                            ElseIf strCampo = "VR" Then
                                                                Modello = "Aura RT"
                                                            ElseIf strCampo = "GE" Then
                                                                Modello = "RT30"
                                                            ElseIf strCampo = "AO" Then
                                                                Modello = "DCR"
                                                            ElseIf strCampo = "TS" Then
                                                                Modello = "RTW800"
                                                            End If

                                                            cCampoIni = strCampo
                                                        Else
                                                            If Km = 4 Then
                                                                '2020.02.20 
                                                                '2021.04.19
                                                                If Modello <> "RT30" Then Modello = Modello & " RT"
                                                                ' A serial starting with "91" has those two
                                                                ' characters replaced by "8A", so "91123" becomes
                                                                ' "8A123"; a serial shorter than two characters
                                                                ' throws and the step counts as incomplete.
                                                                If Matricola.Substring(0, 2) = "91" Then
                                                                    Matricola = "8A" & Matricola.Substring(2)
                                                                End If

                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                TestoApp = TestoApp.Substring(index)
                                            End If
                                        Next
                                    ElseIf indice = 1 Then
                                        ' ModelloNewFW is cleared on each firmware reply and set
                                        ' only by the version markers below; if this step never
                                        ' gets a "00" reply, it keeps whatever value it had before
                                        ' this run.
                                        ModelloNewFW = False

                                        For Km = 0 To 13
                                            index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                            If index > 0 Then
                                                ' Fourteen fields are walked; only for the two model
                                                ' names tested here is field 11 read as the receipt
                                                ' column count, and a demo version renames the first
                                                ' of them outright instead of appending " DEMO".
                                                If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Then
                                                    If Km = 0 Then
                                                        VersioneFW = TestoApp.Substring(0, index - 1).Trim
                                                        ' A version containing "G" or "Z" selects the new
                                                        ' firmware layout; one containing "D100" selects it
                                                        ' too and tags the model as a demo unit.
                                                        If VersioneFW.ToUpper.Contains("G") Or VersioneFW.ToUpper.Contains("Z") Then
                                                            ModelloNewFW = True
                                                        ElseIf VersioneFW.ToUpper.Contains("D100") Then
                                                            ModelloNewFW = True
                                                            If Modello.ToUpper.Contains("HYDRA") Then
                                                                Modello = "Hydra II RT DEMO"
                                                            Else
                                                                Modello = Modello & " DEMO"
                                                            End If
                                                        End If
                                                    ElseIf Km = 11 Then
                                                        Dim Scrap As String = TestoApp.Substring(0, index - 1).Trim
                                                        If Scrap.Length > 0 Then
                                                            ' An empty field gives 0; a non-numeric one throws
                                                            ' and leaves the rest of this reply unparsed.
                                                            MaxColScontrinoHydra = Convert.ToInt16(Scrap)
                                                        Else
                                                            MaxColScontrinoHydra = 0
                                                        End If

                                                    ElseIf Km = 13 Then
                                                        VersioneFWfiscale = TestoApp.Substring(0, index - 1).Trim
                                                    End If
                                                Else
                                                    If Km = 0 Then
                                                        VersioneFW = TestoApp.Substring(0, index - 1).Trim
                                                        If VersioneFW.ToUpper.Contains("G") Or VersioneFW.ToUpper.Contains("Z") Then
                                                            ModelloNewFW = True
                                                        ElseIf VersioneFW.ToUpper.Contains("D100") Then
                                                            ModelloNewFW = True
                                                            Modello = Modello & " DEMO"
                                                        End If
                                                    ElseIf Km = 13 Then
                                                        VersioneFWfiscale = TestoApp.Substring(0, index - 1).Trim
                                                    End If
                                                End If
                                                TestoApp = TestoApp.Substring(index)
                                            End If
                                        Next
                                    ElseIf indice = 2 Then
                                        ' In the old layout the text from ".00" on is cut from
                                        ' each of five rates, so "22.00" stores 22; a value with
                                        ' other decimals cannot be converted and ends the step
                                        ' through the Catch.
                                        If Not ModelloNewFW Then
                                            For Km = 0 To 4
                                                index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                                If index > 0 Then
                                                    TestoCompleto = TestoApp.Substring(0, index - 1)
                                                    nbcar = InStr(1, TestoCompleto, ".00", CompareMethod.Text)
                                                    If nbcar > 0 Then
                                                        TestoCompleto = TestoCompleto.Substring(0, nbcar - 1).Trim
                                                    End If

                                                    aVAT(Km) = Convert.ToInt32(TestoCompleto)
                                                    TestoApp = TestoApp.Substring(index)
                                                End If
                                            Next

                                        Else

                                            ' In the new layout there are 24 fields: the first 12
                                            ' are rates for aNewVAT, and the next 12 are nature
                                            ' codes stored in aNewNat at Km - 12.
                                            For Km = 0 To 23
                                                index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                                If index > 0 Then
                                                    TestoCompleto = TestoApp.Substring(0, index - 1)
                                                    If Km < 12 Then
                                                        TestoCompleto = TestoCompleto.Replace(".00", "")

                                                        aNewVAT(Km) = Convert.ToInt32(TestoCompleto)
                                                    ElseIf TestoCompleto.Length > 0 Then
                                                        ' Nature code "6" maps to "VI"; any other number n
                                                        ' becomes "N" followed by n + 1, so "0" gives "N1"
                                                        ' and "2" gives "N3", while an empty field keeps the
                                                        ' empty string set at the start.
                                                        If TestoCompleto = "6" Then
                                                            '2021.04.19 
                                                            aNewNat(Km - 12) = "VI"
                                                        Else
                                                            aNewNat(Km - 12) = "N" & (Convert.ToInt16(TestoCompleto) + 1).ToString.Trim
                                                        End If

                                                    End If
                                                    TestoApp = TestoApp.Substring(index)
                                                End If
                                            Next
                                        End If

                                    ElseIf indice > 2 And indice < 23 Then
                                        ' The first field is skipped and the second read as the
                                        ' rate slot; department 1 (indice 3) lands in AlIVA(0).
                                        index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                        If index > 0 Then
                                            TestoApp = TestoApp.Substring(index)
                                            index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                            If index > 0 Then
                                                ' The second field is a 1-based slot in the rates, so
                                                ' "3" reads aVAT(2), or aNewVAT(2) on new firmware.
                                                AlIVA(indice - 3) = If(ModelloNewFW, aNewVAT, aVAT)(Convert.ToInt16(TestoApp.Substring(0, index - 1)) - 1)
                                            End If

                                        End If
                                    ElseIf indice = 23 Then
                                        ' The status defaults to in service; only codes 2 and 3
                                        ' change it, and code 0 also fills the activation date.
                                        StatoStampanteMF_RT = "IN SERVIZIO"
                                        DataAttivazioneMF_RT = ""
                                        ' If the reply has no slash, InStr returns 0 and
                                        ' Substring(0, -1) throws, so the step ends after the
                                        ' defaults above were set but before StatoRT is touched.
                                        index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                        strNum = TestoApp.Substring(0, index - 1).Trim
                                        TestoApp = TestoApp.Substring(index)
                                        If strNum = "0" Then
                                            StatoRT = "Mod. Fiscale messa in servizio RT: "
                                            index = InStr(1, TestoApp, "/", CompareMethod.Text)
                                            If index > 0 Then
                                                ' The date text gets "/" after its second and fourth
                                                ' characters and keeps everything from the fifth on,
                                                ' so "12345678/" becomes "12/34/5678/"; fewer than
                                                ' eight characters leave only the heading text.
                                                If TestoApp.Length >= 8 Then
                                                    StatoRT = StatoRT & TestoApp.Substring(0, 2) & "/" & TestoApp.Substring(2, 2) & "/" & TestoApp.Substring(4)
                                                    'data attivazione rt
                                                    DataAttivazioneMF_RT = TestoApp.Substring(0, 2) & "/" & TestoApp.Substring(2, 2) & "/" & TestoApp.Substring(4)
                                                End If
                                            End If
                                        ElseIf strNum = "1" Then
                                            StatoRT = "Mod. Telematica"
                                        ElseIf strNum = "2" Then
                                            StatoRT = "RT Ceduto"
                                            StatoStampanteMF_RT = "RT CEDUTO"
                                        ElseIf strNum = "3" Then
                                            StatoRT = "RT Dismesso"
                                            StatoStampanteMF_RT = "RT DIMESSO"
                                        End If


                                        '2020.02.20 Modif. serie matricole per modelli
                                        If strCampo = "TN" Then
                                            Matricola = Matricola.Substring(0, 2) & "MTN" & Matricola.Substring(2)
                                        ElseIf strCampo = "CA" Then
                                            Matricola = Matricola.Substring(0, 2) & "MCA" & Matricola.Substring(2)
                                        ElseIf strCampo = "PD" Then
                                            Matricola = Matricola.Substring(0, 2) & "MPD" & Matricola.Substring(2)
                                        ElseIf strCampo = "VR" Then
                                            Matricola = Matricola.Substring(0, 2) & "EVR" & Matricola.Substring(2)
                                        ElseIf strCampo = "GE" Then
                                            Matricola = Matricola.Substring(0, 2) & "IGE" & Matricola.Substring(2)
                                        ElseIf strCampo = "AO" Then
                                            Matricola = Matricola.Substring(0, 2) & "IAO" & Matricola.Substring(2)
                                        ElseIf strCampo = "TS" Then
                                            Matricola = Matricola.Substring(0, 2) & "ITS" & Matricola.Substring(2)
                                        End If

                                        RTstatoMFoRT = StatoRT
                                        ' On old firmware the loop ends here, so payment steps
                                        ' 24–43 run only when ModelloNewFW is True.
                                        If Not ModelloNewFW Then Exit Do
                                    ElseIf indice > 23 And indice < 44 Then
                                        Dim Brossola(9) As String
                                        Km = 0
                                        Do While Km <= 9
                                            Brossola(Km) = ""
                                            Km = Km + 1
                                        Loop
                                        ' Split replaces the array, so its length is the reply's
                                        ' field count; fewer than ten fields throw on the indexes
                                        ' below and end the step.
                                        Brossola = TestoApp.Split("/"c)
                                        ' cerco Forma di Pagamento = 1 ("elettronica") e PagamentoBuono>0
                                        If CDbl(Brossola(4)) = 1 And System.Convert.ToInt16(Brossola(9)) > 0 Then
                                            aPOS(indice - 24) = 1
                                        End If
                                        ' Form-2 payments are sorted by field 8, where 0 stores
                                        ' the payment number in PagamentoNRservizi and 2 stores it
                                        ' in PagamentoNRfatture; a later match overwrites an
                                        ' earlier one.
                                        If Brossola(4).Trim = "2" And Brossola(8).Trim = "0" Then PagamentoNRservizi = (indice - 23).ToString.Trim
                                        If Brossola(4).Trim = "2" And Brossola(8).Trim = "2" Then PagamentoNRfatture = (indice - 23).ToString.Trim

                                    End If
                                ' On a busy printer the command is resent after 50 ms with no
                                ' limit, since neither strCount nor TentativiRisposta is spent.
                                Case "1A"
                                    'stampante DCR presa da altro dispositivo
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "     Condizione stampante : STAMPANTE BUSY", "", 0)
                                    End If
                                    If OrCompattoVerboso > 0 Then
                                        ScriviLog(9, "            Busy: SI, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                                    End If
                                    Thread.Sleep(50)
                                    indice = indice - 1
                                ' Paper end blocks on a modal box until OK, then resends the same
                                ' command, again with no limit.
                                Case cPaperEnd
                                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                                    MsgBox("ATTENZIONE!! Fine Carta. Inserire la carta e premere OK.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Avviso")
                                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                                    indice = indice - 1
                                ' These codes stop the application: the form closes and the method
                                ' returns before labels, the INI file, the worker or the timer are
                                ' touched.
                                Case "50", "5E", "36"
                                    'stampante DCR bloccata con documento
                                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                                    If Prompt.Substring(0, 2) = "5E" Then
                                        MsgBox("ATTENZIONE!! Documento aperto da tastiera. Verificare lo stato della stampante DCR. Chiudere o annullare il documento per ripristinare la stampante disponibile in linea. Riavviare poi l'applicazione telreRio che verrà ora chiusa.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Avviso")
                                    Else
                                        MsgBox("ATTENZIONE!! Verificare lo stato della stampante DCR. Premere CL sulla tastiera per ripristinarla disponibile in linea. Riavviare poi l'applicazione telreRio che verrà ora chiusa.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Avviso")
                                    End If
                                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                                    Me.Close() : Exit Sub
                                Case Else
                                    ' For an unknown status the same command is resent while the
                                    ' shared TentativiRisposta budget lasts. Once that is spent,
                                    ' the step is abandoned and the data marked incomplete, and a
                                    ' monitor line is written if CheckBox92 is on.
                                    If TentativiRisposta > 0 Then
                                        TentativiRisposta = TentativiRisposta - 1
                                        Thread.Sleep(50)
                                        indice = indice - 1
                                        GoTo ReadTimeoutReached
                                    Else
                                        lRispostaDDP = False
                                        If CheckBox92.Checked Then ScriviMonitor("Stampante connessa TCPIP - Acquisizione Dati iniziali incompleta.")
                                    End If
                            End Select
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Fields already stored from this reply keep their values, and the loop moves on
                ' to the next step.
                lRispostaDDP = False
            End Try

ReadTimeoutReached:
            ' Every path through the loop body reaches this single increment, which is why retries
            ' subtract 1 before jumping here.
            indice = indice + 1
        Loop

        ' linit is True only while the labels are set and ImpostaParaStampante runs, and
        ' ImpostaParaStampante is called only when a model was read.
        linit = True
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

        If StatoRT.Length > 0 Then
            Label327.Text = StatoRT
        End If
        linit = False

        '2020.02.13
        Try
            ' Everything before the first "[Current]" (matched without case) is kept, and that
            ' section and all text after it are replaced by Fpid from cVersione plus SN, Campo and
            ' Num. If the file or marker is missing nothing is written, and any I/O error is
            ' ignored.
            Dim NomeFileIni As String = AppPath & "\bravoRix.ini"
            'legge il file e ricostruisce la sezione [Current]
            Dim textFileIni As String = ""
            Dim FileExists = File.Exists(NomeFileIni)
            If FileExists Then
                Using reader2 As New StreamReader(NomeFileIni)
                    ' ReadToEnd consumes the whole file on the first pass, so this loop body runs
                    ' once.
                    Do While Not reader2.EndOfStream
                        textFileIni = reader2.ReadToEnd
                    Loop
                    reader2.Close()
                End Using
                index = InStr(1, textFileIni, "[Current]", CompareMethod.Text)
                If index > 0 Then
                    textFileIni = textFileIni.Substring(0, index - 1)
                    textFileIni = textFileIni & "[Current]" & vbCrLf & vbLf
                    textFileIni = textFileIni & "Fpid=" & cVersione & vbCrLf
                    ' When step 23 succeeded, Matricola already carries the model tag inserted
                    ' there.
                    textFileIni = textFileIni & "SN=" & Matricola & vbCrLf
                    textFileIni = textFileIni & "Campo=" & strCampo & vbCrLf
                    textFileIni = textFileIni & "Num=" & cNumIni
                    Using writer2 As New StreamWriter(NomeFileIni, False)
                        writer2.Write(textFileIni & vbCrLf)
                        writer2.Close()
                    End Using
                End If
            End If
        Catch ex As Exception

        End Try


        ' lRispostaDDP is cleared when Case Else has used up TentativiRisposta, or a command timed
        ' out or threw.
        If lRispostaDDP Then
            If OrCompattoVerboso > 0 Then
                ScriviLog(1, "Richiesta Dati Iniziali eseguita con successo!", "", 2)
            End If
        Else
            If OrCompattoVerboso > 0 Then
                ScriviLog(9, "Richiesta Dati Iniziali incompleta!", "", 2)
            End If

        End If
        If Not TastiMainAttivi Then
            AttivaTasti()
        End If

        RichiestaDatiIniziali = True
        lChiudiCheckCodaServer = False
        CheckCodaServerbusy = False
        RiavviaImporta = False
        CheckCodaServer.WorkerReportsProgress = True
        CheckCodaServer.WorkerSupportsCancellation = True
        ' RunWorkerAsync throws if CheckCodaServer is still busy, so it is started only when it
        ' is stopped.
        If CheckCodaServerAttivo = False Then CheckCodaServer.RunWorkerAsync()
        ' The flag records that the worker was started, so a later call does not start it again.
        CheckCodaServerAttivo = True
        Label223.Text = "" : Panel24.Visible = False
        RichiestaDatiInCorso = False
        ' In server mode 3 the import worker is cancelled and waited for before switching to ECR
        ' use; this branch returns before the serial and model check and does not start
        ' Timer_Check.
        If ModoServer = 3 Then
            If ImportaAttivo Then
                ImportaAttivo = False
                lChiudiImporta = True
                If Importa.IsBusy Then
                    ' CancelAsync only requests cancellation, so the loop keeps requesting it and
                    ' yielding to the UI until the worker reports it is no longer busy.
                    Do While Importa.IsBusy
                        My.Application.DoEvents()
                        lChiudiImporta = True
                        Importa.CancelAsync()
                        Thread.Sleep(20)
                    Loop
                End If
                FileInStampa = False
            End If
            VaiUsocomeECR()
            Exit Sub
        End If
        'posso attivare qui il timer di check stato ecr
        '2022.11.15
        If Matricola.Trim.Length = 0 Or Modello.Trim.Length = 0 Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Impossibile acquisire dalla stampante Modello o Matricola! L'applicazione verrà chiusa. Si prega di riprovare...", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            'errore critico
            Me.Close()
            Exit Sub
        End If
        ' From here Timer_Check fires every 5000 ms.
        Timer_Check.Interval = 5000
        Timer_Check.Enabled = True


        Exit Sub
' The TCP service is marked inactive and both the stream and the client are closed, ignoring close
' errors, while Panel24 and RichiestaDatiInCorso keep their values.
ErroreTCPIP:
        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception

        End Try
        ' The monitor message is written only if the ListBox4 entry at the index of ListBox1's
        ' last item is not already that text, so repeated failures do not stack identical lines.
        If CheckBox92.Checked Then
            lTimeoutScaduto = False
            If ListBox1.Items.Count > 0 Then
                If ListBox4.Items(ListBox1.Items.Count - 1).ToString.Trim = "Errore connessione stampante DCR via TCPIP. Richiesta abbandonata." Then
                    lTimeoutScaduto = True
                End If
            End If
            If lTimeoutScaduto = False Then
                ScriviMonitor("Errore connessione stampante DCR via TCPIP. Richiesta abbandonata.")
            End If
        End If
        Exit Sub
Cicla:
        ' The step-0 mismatch exit clears RichiestaDatiIniziali, closes the connection, clears the
        ' busy state and re-arms Timer_Check at 5000 ms, as the normal end does.
        RichiestaDatiIniziali = False
        If OrCompattoVerboso > 0 Then
            ScriviLog(9, "Richiesta Dati Iniziali incompleta per disallineamento risposte! Chiusura e riapertura TCPIP e successivo tentativo", "", 2)
        End If
        Label223.Text = "" : Panel24.Visible = False
        '2017.12.17 
        ServizioTCPattivo = False
        Try
            netstream.Close()
            client1.Close()
        Catch ex As Exception

        End Try
        RichiestaDatiInCorso = False
        Timer_Check.Interval = 5000
        Timer_Check.Enabled = True

    End Sub


End Class
