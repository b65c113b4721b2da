' Reads the initial configuration of a fiscal printer over a serial or virtual COM port and stores
' it in form-level fields, labels and an ini file. InviaRichiestaRS232 runs 44 numbered steps, and
' each step sends one command: identity, firmware, VAT rates, the VAT code of each of 20
' departments, the MF/RT status, then 20 payment types. Every step does a CAN/ENQ handshake, sends
' the framed command and waits on WaitRispostaRS232 and WaitRispostaComandoRS232, which only a
' timeout or other code can clear while DoEvents pumps messages. Step order matters: step 0 sets
' cSigla and Matricola for step 23, and step 1 sets ModelloNewFW, which picks how step 2 is parsed
' and which rate array the department steps index.
Imports System.IO.Ports
Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Drawing.Printing
Imports System.Threading

Partial Public Class Main
    Inherits System.Windows.Forms.Form


#Region "RICHIESTA DATI INIZIALI STAMPANTE RS232 / VCOM"

    ''' <summary>
    ''' Has no return value; success is tracked in r, which any failed step sets to False, and the
    ''' outcome is only logged at the end. Two retry counters are kept: iTentativi counts timeouts
    ''' and a counts replies with an unrecognised status code.
    ''' </summary>
    Private Sub InviaRichiestaRS232()
        Dim Comando, cRisposta, cRispComando, cValore As String
        Dim cCoda, DescComando As String
        Dim cSigla, cCampo, cStato, cColonne As String
        Dim iElab, j, p, k, a, iTentativi As Integer
        Dim Timeout, rr As Long
        Dim bFine, bOK, r As Boolean
        Dim tt As TimeSpan
        Dim d1, d2 As Date
        Dim bComando As Byte()

        iElab = 0
        Comando = ""
        a = 0
        bOK = False
        ' This timeout budget covers both the ENQ phase and the command phase of one step. It is
        ' refilled to 3 only after a command gets an answer.
        iTentativi = 3
        r = True
        cRispComando = ""
        DescComando = ""
        j = 0
        cValore = ""
        p = 0
        cSigla = ""
        cCampo = ""
        k = 0
        cStato = ""
        Timeout = 0
        ' rr is the ENQ-phase timeout in milliseconds. A value of zero or less skips the timeout
        ' check, so the wait then ends only when other code clears the flag.
        rr = TimeoutRisposta

        If OrCompattoVerboso > 0 Then ScriviLog(1, "telreRio ver. " & AppVersion & " RS232/VCOM - Avvio richiesta Dati Iniziali alla stampante", "", 3)
        Label223.Text = "Avvio richiesta Dati iniziali alla stampante..."
        Panel24.Visible = True

        ' Budget of repeats for unrecognised status codes. It is refilled to 5 on every "00"
        ' reply, so it limits consecutive bad replies rather than the total.
        a = 5
        ' The previous results are cleared first, so a step that fails leaves its fields empty or
        ' zero. The Matricola/Modello check at the end relies on this.
        Modello = ""
        Matricola = ""
        cNumIni = ""
        VersioneFW = ""
        VersioneFWfiscale = ""
        MaxColScontrinoHydra = 0
        '
        For p = 0 To 4
            aVAT(p) = 0
        Next
        For p = 0 To 19
            AlIVA(p) = 0
        Next
        '
        For p = 0 To 11
            aNewVAT(p) = 0
            aNewNat(p) = ""
        Next
        For p = 0 To 19
            aPOS(p) = 0
        Next
        '
        For iElab = 0 To 43

            ' Step numbers map to commands: 0 a/, 1 v/, 2 e/, 3..22 :/n/ with n = iElab-2, 23
            ' ,/10/, and 24..43 {/n/ with n = iElab-23. For example, iElab 5 sends ":/3/" and
            ' iElab 24 sends "{/1/".
            If iElab = 0 Then
                Comando = "a/"
                DescComando = "Elaboro comando <a/> - richiesta Matricola, ECR Numero, Modello"
                Label223.Text = "Avvio richiesta Matricola, ECR Numero, Modello..."

            ElseIf iElab = 1 Then
                Comando = "v/"
                DescComando = "Elaboro comando <v/> - richiesta Versione Firmware"
                Label223.Text = "Avvio richiesta Versione Firmware ECR..."

            ElseIf iElab = 2 Then
                Comando = "e/"
                DescComando = "Elaboro comando <e/> - richiesta Aliquote IVA"
                Label223.Text = "Avvio richiesta Aliquote IVA..."

            ElseIf iElab > 2 And iElab < 23 Then
                Comando = ":/" & (iElab - 2).ToString.Trim & "/"
                DescComando = "Elaboro comando <:/> - richiesto Codice IVA per Reparto " & (iElab - 2).ToString.Trim
                Label223.Text = "Avvio richiesta Codice IVA per Reparto " & (iElab - 2).ToString.Trim & "..."

            ElseIf iElab = 23 Then
                Comando = ",/10/"
                DescComando = "Elaboro comando <,/10/> - richiesta lettura MF/RT stato"
                Label223.Text = "Avvio richiesta lettura MF/RT stato..."

            ElseIf iElab > 23 And iElab < 44 Then
                Comando = "{/" & (iElab - 23).ToString.Trim & "/"
                DescComando = "Elaboro comando <{/> - richiesto Pagamento numero " & (iElab - 23).ToString.Trim & "..."
                Label223.Text = "Avvio richiesta lettura Pagamento numero " & (iElab - 23).ToString.Trim & "..."

            End If

            If OrCompattoVerboso > 0 Then ScriviLog(9, DescComando, "", 0)

            ' Both wait flags are lowered before each step, so a flag left raised by the previous
            ' step cannot end this step's wait early.
            WaitRispostaRS232 = False
            WaitRispostaComandoRS232 = False

            If Comando.Length > 0 Then

                ' Every command built above already ends in "/", so this only matters if a new
                ' command is added without one.
                If Comando.Substring(Comando.Length - 1, 1) <> "/" Then
                    Comando &= "/"
                End If
                Comando = PrimoCarattere & Comando

                ' CompletaSF20 leaves its result in ComandoSF20, which the next line reads, so the
                ' two lines must stay in this order.
                CompletaSF20(Comando)

                Comando = ComandoSF20
                ' Encoding.Default is the system ANSI code page. The bytes are built once and
                ' resent unchanged on every retry below.
                bComando = System.Text.Encoding.Default.GetBytes(Comando)

                Try
                    ' The timeout paths below close the port when they give up, so the next step
                    ' reopens it here through ApriCOM.
                    If SerialPort1.IsOpen = False Then
                        ApriCOM()
                    End If

                    Do
                        Timeout = 0
                        bOK = False

                        ' Three CAN bytes go out before every ENQ. This loop ends when the
                        ' printer answers the ENQ with something other than NAK or ERR, or when
                        ' the timeout budget is used up. After NAK or ERR it waits 50 ms, and
                        ' after a timeout within the budget it resends straight away.
                        SerialPort1.Write(bCAN, 0, 1)
                        SerialPort1.Write(bCAN, 0, 1)
                        SerialPort1.Write(bCAN, 0, 1)

                        WaitRispostaRS232 = True
                        ' AspettoACKNAK is True only during the ENQ wait and is cleared before the
                        ' command goes out, which lets the two kinds of reply be told apart.
                        AspettoACKNAK = True

                        d1 = Date.Now
                        SerialPort1.Write(bENQ, 0, 1)

                        While WaitRispostaRS232
                            My.Application.DoEvents()

                            If rr > 0 Then
                                d2 = Date.Now
                                tt = d2.Subtract(d1)

                                ' Hours are not counted. For example, 1 min 2 s 500 ms gives 60000
                                ' + 2000 + 500 = 62500 ms.
                                Timeout = tt.Minutes * 60 * 1000 + tt.Seconds * 1000 + tt.Milliseconds
                                If Timeout >= rr Then
                                    WaitRispostaRS232 = False
                                    WaitRispostaComandoRS232 = False
                                    ' Clearing RispostaRS232 on timeout keeps a reply left from an
                                    ' earlier exchange from being read as NAK or ERR below.
                                    RispostaRS232 = ""
                                    bOK = True
                                End If
                            End If
                        End While

                        ' A NAK or ERR reply does not use the iTentativi budget. The Do loop
                        ' simply repeats the CAN/ENQ handshake.
                        If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                            System.Threading.Thread.Sleep(50)

                        Else
                            If bOK Then
                                bOK = False
                                RispostaRS232 = ""
                                ' Starting from 3, the first two timeouts lower the budget to 2
                                ' and then 1 and retry. The third timeout abandons the step, so a
                                ' step gets three ENQ attempts in all.
                                If iTentativi > 1 Then
                                    iTentativi -= 1
                                Else
                                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout Risposta a ENQ! Elaboro comando successivo", "", 0)
                                    COMattiva = False
                                    Try
                                        If SerialPort1.IsOpen Then SerialPort1.Close()
                                    Catch ex As Exception

                                    End Try
                                    r = False
                                    ' Jumps to the Next, leaving this step's fields at their
                                    ' cleared values. The port stays closed until the next step
                                    ' reopens it.
                                    GoTo proxElab
                                End If
                            Else
                                Exit Do
                            End If

                        End If
                    Loop

                    ' Command phase: the framed command is sent and a NAK or ERR reply resends it
                    ' at once, with no delay and no use of the retry budget.
                    Do
                        AspettoACKNAK = False
                        WaitRispostaRS232 = True
                        WaitRispostaComandoRS232 = True
                        d1 = Date.Now

                        SerialPort1.Write(bComando, 0, bComando.Length)
                        Timeout = 0
                        bOK = False

                        ' The loop waits until both the acknowledgement flag and the reply flag
                        ' are cleared, or until the timeout sets bOK.
                        While WaitRispostaRS232 Or WaitRispostaComandoRS232
                            My.Application.DoEvents()

                            If TimeoutRisposta > 0 Then
                                d2 = Date.Now
                                tt = d2.Subtract(d1)

                                Timeout = tt.Minutes * 60 * 1000 + tt.Seconds * 1000 + tt.Milliseconds
                                If Timeout >= TimeoutRisposta Then
                                    WaitRispostaRS232 = False
                                    WaitRispostaComandoRS232 = False
                                    bOK = True
                                End If
                            End If
                        End While

                        If RispostaRS232 = "NAK" Or RispostaRS232 = "ERR" Then
                            RispostaRS232 = ""
                        Else
                            Exit Do
                        End If
                    Loop

                    ' After a timeout within the budget iElab is lowered before GoTo proxElab, so
                    ' Next raises it again and this step's command is repeated.
                    If bOK Then
                        bOK = False
                        ' The budget is shared with the ENQ phase, so timeouts in both phases of
                        ' the same step add up until a reply refills it.
                        If iTentativi > 1 Then
                            iTentativi -= 1
                            System.Threading.Thread.Sleep(50)
                            iElab -= 1
                            GoTo proxElab
                        Else
                            If OrCompattoVerboso > 0 Then ScriviLog(9, "     Timeout Risposta a comando! Elaboro comando successivo", "", 0)
                            RispostaRS232 = ""
                            COMattiva = False

                            Try
                                If SerialPort1.IsOpen Then SerialPort1.Close()
                            Catch ex As Exception

                            End Try
                            r = False

                            GoTo proxElab

                        End If
                    End If

                    ' A reply arrived, so the next step starts with a full timeout budget.
                    iTentativi = 3

                    ' The printer gets an ACK for every reply before its content is checked,
                    ' including busy and error replies.
                    SerialPort1.Write(bACK, 0, 1)

                    cRisposta = RispostaComandoRS232
                    If OrCompattoVerboso > 0 Then ScriviLog(9, "     Ricevuto messaggio :" & cRisposta, "", 0)

                    ' The first two characters are the status code. A reply shorter than two
                    ' characters makes Substring throw, and the Catch marks the run failed.
                    cCoda = cRisposta.Substring(0, 2)

                    If cCoda = "00" Then
                        a = 5
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : OK", "", 0)
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: NO, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                        cValore = ""
                        ' The data fields start at index 9. A shorter reply leaves cValore empty,
                        ' so the field loops below find no "/" and change nothing.
                        If cRisposta.Length > 9 Then
                            cValore = cRisposta.Substring(9)
                        End If
                        If iElab = 0 Then
                            '
                            '     a/ richiede Matricola, ECR Numero, Modello
                            '     esempio di risposta: OA0534/C2W7VI96R019BF/G0/N80200H5/           A0534C2W7VI96R019BF / G0 / N80200H5
                            '
                            '     può rispondere con Matricola vuota se inviato su linea non inizializzata. I flag RTstatoMFoRT e DataAttivazioneMF_RT li valorizza nel comando succ.
                            '
                            '     caratteristica di alcune stampanti (IGEA):
                            '     rispondono al comando a/ dando il valore del Modello nella seconda informazione ed il valore del Giornale/Head corrente nella terza informazione
                            '     (le stampanti normali rispondono qui nella seconda informazione con il valore del GIornale/Head corrente)
                            '
                            cRispComando = "" : RTstatoMFoRT = ""

                            ' Each pass takes the text before the next "/" and then drops
                            ' everything up to and including it. InStr is 1-based, so for "AB/CD/"
                            ' j is 3, the field is "AB" and "CD/" remains. Field 3 is read past
                            ' but not stored.
                            For p = 0 To 4 'richiede Matricola, ECR Numero, Modello

                                j = InStr(1, cValore, "/", vbTextCompare)

                                If j > 0 Then
                                    If p = 0 Then
                                        Matricola = cValore.Substring(0, j - 1).Trim
                                    ElseIf p = 1 Then
                                        cNumIni = cValore.Substring(0, j - 1).Trim
                                    ElseIf p = 2 Then
                                        cSigla = cValore.Substring(0, j - 1).Trim.ToUpper

                                        Modello = ""

                                        ' Unrecognised codes leave Modello empty at this point.
                                        ' cSigla itself is kept for the serial-number tag in step
                                        ' 23 and for the Campo= line of the ini file.
                                        If cSigla = "TN" Then
                                            Modello = "Hydra"
                                        ElseIf cSigla = "PD" Then
                                            Modello = "Helios"
                                        ElseIf cSigla = "CA" Then
                                            Modello = "EdoPlus"
                                        ElseIf cSigla = "VR" Then
                                            Modello = "Aura RT"
                                        ElseIf cSigla = "GE" Then
                                            Modello = "RT30"
                                        ElseIf cSigla = "GO" Then
                                            Modello = "RT21"
                                        ElseIf cSigla = "CN" Then
                                            Modello = "RT22"
                                        ElseIf cSigla = "FE" Then
                                            Modello = "RT40"
                                        ElseIf cSigla = "TS" Then
                                            Modello = "RTW800"
                                        End If

                                        cCampoIni = cSigla

                                    ElseIf p = 4 Then
                                        '     per i modelli XXRT inserisce nel campo Modello un RT
                                        If Not (Modello = "RT30" Or Modello = "RT21" Or Modello = "RT22" Or Modello = "RT40") Then Modello &= " RT"

                                        ' This runs only when a fifth field is present. A
                                        ' Matricola shorter than two characters makes Substring
                                        ' throw, and the Catch marks the run failed.
                                        If Matricola.Substring(0, 2) = "91" Then Matricola = "8A" & Matricola.Substring(2)
                                    End If
                                    cValore = cValore.Substring(j)
                                End If
                            Next

                        ElseIf iElab = 1 Then
                            '
                            '     v/ richiede Versione Firmware
                            '     esempio di risposta: OV01.11G   , 27.1.2012, 11:39:41, S01.03, 01.11.07.11, 057, 01.01, 29.09.15, 2.0, 1, 2
                            '                         OV01.19D , 02.10.2017, 11:40:40, S01.01, , 015, 01.01, 13.10.2017, 2.0, 1, 2                          Hydra
                            '                         OV01.10Z    , 31.07.2014, 21:07:16, S2.01, 01.09, 069, 01.01, 23.01.15, 2.0, 1, 2                         demo
                            '    indici:                                                  0      1                                11          12 13
                            '
                            ModelloNewFW = False
                            ' Only fields 0, 11 and 13 are stored. ModelloNewFW set here decides
                            ' how step 2 is parsed, which rate array steps 3..22 read, and whether
                            ' the payment steps run at all.
                            For p = 0 To 13
                                j = InStr(1, cValore, "/", vbTextCompare)
                                If j > 0 Then
                                    If p = 0 Then
                                        VersioneFW = cValore.Substring(0, j - 1).Trim
                                        ' "G" or "Z" is tested before "D100", so a version string
                                        ' containing both takes the first branch and gets no "
                                        ' DEMO" suffix.
                                        If VersioneFW.ToUpper.Contains("G") Or VersioneFW.ToUpper.Contains("Z") Then
                                            ModelloNewFW = True
                                            If Modello.ToUpper.Contains("HYDRA") Then Modello = "Hydra II RT"
                                        ElseIf VersioneFW.ToUpper.Contains("D100") Then
                                            ModelloNewFW = True
                                            If Modello.ToUpper.Contains("HYDRA") Then Modello = "Hydra II RT DEMO" Else Modello &= " DEMO"
                                        End If
                                    ElseIf p = 11 Then
                                        ' The column count is read only for the models matched
                                        ' here, otherwise MaxColScontrinoHydra keeps the 0 set at
                                        ' the start. A non-numeric field makes Convert.ToInt16
                                        ' throw, and the Catch marks the run failed.
                                        If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("RT30") Then
                                            cColonne = cValore.Substring(0, j - 1).Trim
                                            If cColonne.Length > 0 Then
                                                MaxColScontrinoHydra = Convert.ToInt16(cColonne)
                                            Else
                                                MaxColScontrinoHydra = 0
                                            End If
                                        End If
                                    ElseIf p = 13 Then
                                        VersioneFWfiscale = cValore.Substring(0, j - 1).Trim
                                    End If
                                    cValore = cValore.Substring(j)
                                End If
                            Next

                        ElseIf iElab = 2 Then
                            '
                            ' e/ richiede Aliquote IVA
                            ' 
                            '     esempio di risposta: RE750.00  , 400.00  , 0.00    , 0.00    , 0.00    /
                            '     indici:               0          1          2        3          4
                            '     gli indici corrispondono ai codici IVA dei reparti: se sono tutti e 5 a 0.00 significa modello a Libera nominazione o modello con descrizione

                            ' e/ richiede Aliquote IVA220917
                            '     esempio di risposta: RE0/               1/               2/               3/               4/5/6/7/8/9/10/11/a/1/4/0/25464P/0/ 1/5/5/5/5/HMDVKD933340008301322/    E 29.09.15
                            '     indici:               0                 1                2                3                4      5 6 7 8 9 10 11 12 13 14 15      16            17                        18                 19  
                            '                                                                                      gli indici corrispondono ai codici IVA dei reparti: se sono tutti e 5 a 0 significa modello a Libera nominazione o modello con descrizione
                            '                                                                                      indici appresso: imposta IVA
                            '                                                                                      Note1: se il campo è vuoto sostituisce con 12, in quanto nei modelli a libera nomimazione l'IVA è fissa al 22%
                            '                                                                                      Note2: 3  sono i decimali che C2W7 gestisce
                            If Not ModelloNewFW Then

                                ' Older firmware sends five rates. Text from ".00" onward is cut
                                ' off, so "22.00 " gives k = 3, the field becomes "22" and the
                                ' value is 22.
                                For p = 0 To 4
                                    j = InStr(1, cValore, "/", vbTextCompare)
                                    If j > 0 Then
                                        cCampo = cValore.Substring(0, j - 1)
                                        k = InStr(1, cCampo, ".00", vbTextCompare)
                                        If k > 0 Then cCampo = cCampo.Substring(0, k - 1).Trim
                                        aVAT(p) = Convert.ToInt32(cCampo)
                                        cValore = cValore.Substring(j)
                                    End If
                                Next

                            Else
                                ' Newer firmware sends 24 fields: 0..11 are rates for aNewVAT and
                                ' 12..23 are codes for aNewNat(p-12). An empty rate field makes
                                ' Convert.ToInt32 throw, which skips the remaining fields and
                                ' marks the run failed.
                                For p = 0 To 23
                                    j = InStr(1, cValore, "/", vbTextCompare)
                                    If j > 0 Then
                                        cCampo = cValore.Substring(0, j - 1)
                                        If p < 12 Then
                                            cCampo = cCampo.Replace(".00", "")
                                            aNewVAT(p) = Convert.ToInt32(cCampo)
                                        Else
                                            If cCampo.Length > 0 Then
                                                ' Code "6" becomes "VI", and any other number n
                                                ' becomes "N" followed by n+1, so "0" gives "N1" and
                                                ' "3" gives "N4". An empty field keeps the "" set at
                                                ' the start.
                                                If cCampo = "6" Then
                                                    aNewNat(p - 12) = "VI"
                                                Else
                                                    aNewNat(p - 12) = "N" & (Convert.ToInt16(cCampo) + 1).ToString.Trim
                                                End If
                                            End If
                                        End If
                                        cValore = cValore.Substring(j)
                                    End If
                                Next

                            End If

                        ElseIf iElab > 2 And iElab < 23 Then
                            '
                            ' :/1/ richiede codice IVA per reparto 1
                            'identikit: riceve OK///5/ , quindi c'è un valore
                            j = InStr(1, cValore, "/", vbTextCompare)
                            ' The first field is skipped and the second holds the VAT code. For
                            ' example, cValore "x/5/" leaves "5/" and code 5, and a code of 0
                            ' gives index -1 and throws into the Catch.
                            If j > 0 Then
                                cValore = cValore.Substring(j)              'primo char dopo '/' terminatore
                                j = InStr(1, cValore, "/", vbTextCompare)
                                If j > 0 Then

                                    ' The code is 1-based, e.g. code 2 reads aVAT(1), or aNewVAT(1) on
                                    ' the new firmware. Department 1 goes to AlIVA(0).
                                    AlIVA(iElab - 3) = If(ModelloNewFW, aNewVAT, aVAT)(Convert.ToInt16(cValore.Substring(0, j - 1)) - 1)

                                End If
                            End If

                        ElseIf iElab = 23 Then
                            '
                            '     ,/10/ richiede lettura MF/RT stato
                            '
                            '     esempio di risposta: O
                            'W,0/23/04/09/
                            '     esempio di risposta:
                            'O,A/23/04/06/ RT Telematico
                            'O,D/23/04/06/ RT dismesso
                            '
                            StatoStampanteMF_RT = "IN SERVIZIO"
                            DataAttivazioneMF_RT = ""
                            ' The status is the text before the first "/". With no "/" present, j
                            ' is 0 and Substring(0, -1) throws, so the step fails through the
                            ' Catch.
                            j = InStr(1, cValore, "/", vbTextCompare)
                            cStato = cValore.Substring(0, j - 1).Trim
                            cValore = cValore.Substring(j)
                            If cStato = "0" Then
                                '
                                'è Mod. Fiscale
                                '
                                cRispComando = "Mod. Fiscale messa in servizio RT: "
                                j = InStr(1, cValore, "/", vbTextCompare)
                                If j > 0 Then
                                    ' The date is rebuilt from two, two and then the remaining
                                    ' characters of the field. For example, "abcdef/" gives
                                    ' "ab/cd/ef/", since the rest still holds the trailing slash.
                                    If cValore.Length >= 8 Then
                                        cRispComando &= cValore.Substring(0, 2) & "/" & cValore.Substring(2, 2) & "/" & cValore.Substring(4)
                                        DataAttivazioneMF_RT = cValore.Substring(0, 2) & "/" & cValore.Substring(2, 2) & "/" & cValore.Substring(4)
                                    End If
                                End If
                            ElseIf cStato = "1" Then
                                '
                                'RT Telematico
                                '
                                cRispComando = "Mod. Telematica"

                            ElseIf cStato = "2" Then
                                '
                                'RT Ceduto
                                '
                                cRispComando = "RT Ceduto"
                                StatoStampanteMF_RT = "RT CEDUTO"

                            ElseIf cStato = "3" Then
                                '
                                'RT Dismesso
                                '
                                cRispComando = "RT Dismesso"
                                StatoStampanteMF_RT = "RT DIMESSO"

                            End If
                            ' A three-letter tag is inserted after the first two characters of
                            ' Matricola. For example, cSigla "TN" and Matricola "ABCDEF" give
                            ' "ABMTNCDEF". This relies on cSigla from step 0, and other codes
                            ' leave Matricola unchanged.
                            If cSigla = "TN" Then
                                Matricola = Matricola.Substring(0, 2) & "MTN" & Matricola.Substring(2)
                            ElseIf cSigla = "CA" Then
                                Matricola = Matricola.Substring(0, 2) & "MCA" & Matricola.Substring(2)
                            ElseIf cSigla = "PD" Then
                                Matricola = Matricola.Substring(0, 2) & "MPD" & Matricola.Substring(2)
                            ElseIf cSigla = "VR" Then
                                Matricola = Matricola.Substring(0, 2) & "EVR" & Matricola.Substring(2)
                            ElseIf cSigla = "GE" Then
                                Matricola = Matricola.Substring(0, 2) & "IGE" & Matricola.Substring(2)
                            ElseIf cSigla = "GO" Then
                                Matricola = Matricola.Substring(0, 2) & "IGO" & Matricola.Substring(2)
                            ElseIf cSigla = "CN" Then
                                Matricola = Matricola.Substring(0, 2) & "ICN" & Matricola.Substring(2)
                            ElseIf cSigla = "TS" Then
                                Matricola = Matricola.Substring(0, 2) & "ITS" & Matricola.Substring(2)
                            End If
                            RTstatoMFoRT = cRispComando
                            ' With older firmware the loop ends here, so steps 24..43 run only
                            ' when ModelloNewFW is set.
                            If Not ModelloNewFW Then Exit For
                        ElseIf iElab > 23 And iElab < 44 Then
                            '
                            '     {/1/ richiede stato pagamento 1
                            '
                            ' il relativo codice è in pagamento per NewFW = 0
                            '
                            '     esempio di risposta: OPAGAMENTO CONTANTI/1/1/3,05/0/0/0/1/ impostato? (4)  importo   (9)
                            '                          OPAGAMENTO ASSEGNI /2/1/15,00/0/0/0/0/                       0
                            '                      0         1          2   3    4   5  6  7 8 9 
                            Dim RispRow(9) As String
                            '
                            For p = 0 To 9
                                RispRow(p) = ""
                            Next
                            ' Split replaces the array, so the empty strings set above are
                            ' overwritten. A reply with fewer than ten fields throws, the Catch
                            ' below marks the run as failed, and the step is skipped.
                            RispRow = cValore.Split("/"c)
                            ' Field 4 equal to 1 with a positive field 9 marks the payment in
                            ' aPOS. Step 24 writes aPOS(0) for payment 1. Non-numeric fields make
                            ' CDbl or ToInt16 throw into the Catch.
                            If CDbl(RispRow(4)) = 1 And Convert.ToInt16(RispRow(9)) > 0 Then
                                aPOS(iElab - 24) = 1
                            End If
                            ' These compare trimmed text, unlike the numeric test above. When
                            ' several payments match, the highest-numbered one is kept, because
                            ' later steps overwrite the value.
                            If RispRow(4).Trim = "2" And RispRow(8).Trim = "0" Then PagamentoNRservizi = (iElab - 23).ToString.Trim
                            If RispRow(4).Trim = "2" And RispRow(8).Trim = "2" Then PagamentoNRfatture = (iElab - 23).ToString.Trim
                        End If

                    ElseIf cCoda = "1A" Then
                        '
                        'stampante busy

                        If OrCompattoVerboso > 0 Then ScriviLog(9, "     Condizione stampante : STAMPANTE BUSY", "", 0)
                        If OrCompattoVerboso > 0 Then ScriviLog(9, "            Busy: SI, Fine Carta: NO, Sportello: CHIUSO, Display: CONNESSO, Errore grave: NO", "", 0)
                        ' Busy: after 50 ms the same step is repeated through iElab -= 1, and
                        ' neither retry counter is used.
                        System.Threading.Thread.Sleep(50)
                        iElab -= 1
                        GoTo proxElab

                    ElseIf cCoda = cPaperEnd Then
                        'fine carta

                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        ' The message box is modal, so the loop pauses until OK is pressed. The
                        ' step is then sent again.
                        MsgBox("ATTENZIONE!! Fine Carta. Inserire la carta e premere OK.", vbExclamation, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        iElab -= 1
                        GoTo proxElab

                    ElseIf cCoda = "50" Or cCoda = "5E" Or cCoda = "36" Then
                        'errore

                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                        ' These codes close the form and return at once, so none of the cleanup,
                        ' label, ini or worker code after the loop runs.
                        If cCoda = "5E" Then
                            MsgBox("ATTENZIONE!! Documento aperto da tastiera. Verificare lo stato della stampante. Chiudere o annullare il documento per ripristinare la stampante disponibile in linea. Riavviare poi l'applicazione telreRio che verrà ora chiusa.", vbExclamation, "Avviso")

                        Else
                            MsgBox("ATTENZIONE!! Verificare lo stato della stampante. Premere CL sulla tastiera per ripristinarla disponibile in linea. Riavviare poi l'applicazione telreRio che verrà ora chiusa.", vbExclamation, "Avviso")

                        End If

                        If Not BloccaAudio Then My.Computer.Audio.Stop()

                        Close()
                        Exit Sub

                    Else
                        '
                        ' Comando errato

                        If a > 0 Then
                            ' Any other status repeats the step while a is above zero. Once it
                            ' runs out, the step is abandoned and the run is marked failed.
                            a -= 1
                            System.Threading.Thread.Sleep(50)

                            iElab -= 1
                            GoTo proxElab
                        Else

                            r = False

                            If CheckBox92.Checked Then ScriviMonitor("Stampante connessa RS232 / VCOM - Acquisizione Dati iniziali non riuscita.")
                        End If
                    End If
                Catch ex As Exception
                    ' Any exception while talking to the port or parsing a reply marks the run
                    ' failed and moves on to the next step.
                    r = False
                End Try
            End If

' Next adds one to iElab, so a branch that lowered iElab before jumping here repeats the same
' command.
proxElab:
        Next iElab

        ' After the last step the port is always closed and COMattiva is cleared, even when every
        ' step succeeded.
        RispostaRS232 = ""
        COMattiva = False

        Try
            If SerialPort1.IsOpen Then SerialPort1.Close()
        Catch ex As Exception

        End Try

        ' linit is True only while the labels are filled in and ImpostaParaStampante runs.
        linit = True

        If Modello.Length > 0 Then
            Label1.Text = "Modello stampante: " & Modello
            ' ImpostaParaStampante is called only when a model was read.
            ImpostaParaStampante()
        End If

        If Matricola.Length > 0 Then
            Label2.Text = "SN: " & Matricola
        End If

        If VersioneFW.Length > 0 Then
            Label38.Text = "Versione FW: " & VersioneFW
        End If

        If cRispComando.Length > 0 Then
            Label327.Text = cRispComando
        End If

        linit = False

        '
        'inserisce nella [Current] dell'bravoRix.ini i dati letti in stampante
        '
        Try
            ' Everything from [Current] onward is replaced with four keys, and the text before it
            ' is kept. A file without that section, or no file at all, is left as it is, and any
            ' I/O error is ignored.
            cCoda = AppPath & "\bravoRix.ini"
            cRisposta = ""
            bFine = False

            If File.Exists(cCoda) Then
                Using reader As New StreamReader(cCoda)
                    ' ReadToEnd takes the whole file on the first pass, so this loop body runs at
                    ' most once.
                    Do While Not reader.EndOfStream
                        cRisposta = reader.ReadToEnd
                    Loop
                    reader.Close()
                End Using

                j = InStr(1, cRisposta, "[Current]", vbTextCompare)

                If j > 0 Then
                    cRisposta = cRisposta.Substring(0, j - 1)
                    cRisposta &= "[Current]" & vbCrLf & vbLf
                    ' cVersione is not set in this method, so Fpid takes whatever value it already
                    ' holds.
                    cRisposta &= "Fpid=" & cVersione & vbCrLf
                    cRisposta &= "SN=" & Matricola & vbCrLf
                    cRisposta &= "Campo=" & cSigla & vbCrLf
                    cRisposta &= "Num=" & cNumIni

                    ' False overwrites the file. The final vbCrLf closes Num=.
                    Using writer As New StreamWriter(cCoda, False)
                        writer.Write(cRisposta & vbCrLf)
                        writer.Close()
                    End Using
                End If
            End If
        Catch ex As Exception

        End Try

        ' Only the log tells success from failure. Startup goes on either way, and the final check
        ' below looks only at Matricola and Modello.
        If r Then
            If OrCompattoVerboso > 0 Then ScriviLog(1, "Richiesta Dati Iniziali eseguita con successo!", "", 2)
        Else
            If OrCompattoVerboso > 0 Then ScriviLog(9, "Richiesta Dati Iniziali non riuscita!", "", 2)
        End If

        If Not TastiMainAttivi Then
            AttivaTasti()
        End If

        RichiestaDatiIniziali = True

        lChiudiCheckCodaServer = False
        CheckCodaServerbusy = False

        RiavviaImporta = False

        ' The worker is set up to report progress and accept cancellation before it is started.
        CheckCodaServer.WorkerReportsProgress = True
        CheckCodaServer.WorkerSupportsCancellation = True
        ' BackgroundWorker.RunWorkerAsync throws InvalidOperationException if CheckCodaServer is
        ' still running, so it is started only when it is stopped.
        If CheckCodaServerAttivo = False Then CheckCodaServer.RunWorkerAsync()

        ' The flag is set whether or not the worker was started here, so the next run will not
        ' start it again.
        CheckCodaServerAttivo = True

        Label223.Text = ""
        Panel24.Visible = False
        RichiestaDatiInCorso = False

        ' In ModoServer 3 any running Importa worker is stopped first. Cancellation is requested
        ' repeatedly while messages are pumped, until IsBusy turns False, and then VaiUsocomeECR
        ' is called.
        If ModoServer = 3 Then
            If ImportaAttivo Then
                ImportaAttivo = False
                lChiudiImporta = True

                If Importa.IsBusy Then
                    While Importa.IsBusy
                        My.Application.DoEvents()
                        lChiudiImporta = True
                        Importa.CancelAsync()
                        System.Threading.Thread.Sleep(20)
                    End While
                End If
                FileInStampa = False
            End If
            VaiUsocomeECR()

        Else
            ' Outside ModoServer 3 both a serial number and a model are required. Otherwise the
            ' user is told and the form closes, and on success Timer_Check starts with a 5-second
            ' interval.
            If Matricola.Trim.Length = 0 Or Modello.Trim.Length = 0 Then

                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile acquisire dalla stampante Modello o Matricola! L'applicazione verrà chiusa. Si prega di riprovare...", vbExclamation, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Me.Close()
                Exit Sub
            Else
                Timer_Check.Interval = 5000
                Timer_Check.Enabled = True

            End If
        End If
        '
    End Sub
#End Region

End Class
