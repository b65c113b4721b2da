' Implements two printer actions of the Main form. One reads the device's identity, status and
' fiscal-memory data over the active link (serial, UDP or TCP) and shows them in labels. The other
' pauses the print server, closes the link and opens the DFGE window. Both handlers first stop the
' Importa background worker and Timer_Check so that nothing else talks to the printer. The status
' handler then sends one or two commands, parses the slash-separated replies and fills a
' FiscalInfo array that is copied into labels. Its two exit paths restart the worker and the timer
' afterwards.
Imports System.Threading

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    '--Gestione comunicazione UDP--

    '--Gestione comunicazione TCP--

    Private Sub Button202_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button202.Click
        ' FiscalInfo has 17 slots (0 to 16), and each slot is copied to one fixed label near the
        ' end: 0-2 identity, 3-6 hardware status, 7-10 fiscal closure data, 11-14 fiscal memory,
        ' 15-16 application and OS.
        Dim FiscalInfo(16) As String
        Dim ListDato, stato As String
        Dim pCR, i As Integer
        Dim tOk As Boolean
        Dim HW_sec As String

        ' Audio is played only when BloccaAudio is False, and every warning sound is stopped once
        ' its message box closes.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        'se il modulo stampante è spento
        If StampanteConnessa = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        ' Returns silently while another data request or a print job is running, so the printer is
        ' never driven by two operations at once.
        If RichiestaDatiInCorso = True Then Exit Sub
        If FileInStampa = True Then Exit Sub

        'setto il tasto di colore verde
        TastoSelo = 2
        SettaColoreTasti()
        'chiusi i pannelli delle funzioni chiamate
        ChiudiPannelliMain()

        Me.Cursor = Cursors.WaitCursor

        Label223.Text = "Richiesta info stato dispositivo in corso..."
        Panel24.Visible = True
        ' DoEvents lets the "in progress" panel paint before the blocking serial or network
        ' exchange starts.
        My.Application.DoEvents()

        ' The periodic check timer stays off for the whole exchange; both exit paths turn it back
        ' on with a 1000 ms interval.
        Timer_Check.Enabled = False

        ' Stops the import worker and marks the queue as paused. CancelAsync and the close flag
        ' are repeated on each pass. DoEvents lets the UI thread process the worker's completion;
        ' IsBusy does not turn False without it, so the loop would never end.
        If ImportaAttivo = True Then
            CodaPausata = True
            ImportaAttivo = False
            lChiudiImporta = True
            If Importa.IsBusy = True Then
                Do While Importa.IsBusy = True
                    My.Application.DoEvents()
                    lChiudiImporta = True
                    Importa.CancelAsync()
                    Thread.Sleep(20)
                Loop
            End If
            FileInStampa = False
            DataOraImporta = DateTime.Now
        End If

        Label4.Text = ""
        Label5.Text = ""
        Label6.Text = ""
        Label10.Text = ""
        Label11.Text = ""
        Label12.Text = ""
        Label14.Text = ""

        Label22.Text = ""
        Label21.Text = ""
        Label20.Text = ""
        Label18.Text = ""

        Label30.Text = ""
        Label29.Text = ""
        Label28.Text = ""
        Label26.Text = ""

        Label35.Text = ""
        Label36.Text = ""

        ' The hidden labels leave gaps, so the labels below them move up to the Top positions of
        ' the hidden ones.
        Label33.Visible = False
        Label30.Visible = False
        Label32.Visible = False
        Label29.Visible = False

        Label31.Top = Label33.Top
        Label28.Top = Label30.Top
        Label27.Top = Label32.Top
        Label26.Top = Label29.Top


        Label40.Text = ""


        Panel210.Enabled = True
        Panel210.Visible = True


        Panel216.Enabled = True
        Panel216.Visible = True

        'svuota la tabella del retval
        For i = 0 To 16
            FiscalInfo(i) = ""
        Next

        ' The first three slots come from values already held in memory, with no printer query.
        FiscalInfo(0) = Modello
        FiscalInfo(1) = Matricola
        FiscalInfo(2) = VersioneFW

        tOk = False
        pCR = 0

        'chiede lo stato della stampante
        ListDato = ""
        stato = ""
        ' The fiscal-closure query is sent only for the listed model families. Any other model
        ' leaves the loop at once, and slots 7-10 are blanked below.
        Do
            'chiede le altre info sulla fiscalizzazione se il modello le prevede
            If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Or
                Modello.ToUpper.Contains("AURA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or
                Modello.ToUpper.Contains("RT21") Or Modello.ToUpper.Contains("RT22") Or Modello.ToUpper.Contains("RT40") Or
                Modello.ToUpper.Contains("RTW800") Then
                ' CommType picks the transport: 1 serial, 2 UDP, 3 TCP, 4 the DCR variant of TCP.
                ' The reply is read afterwards from RitornaCom.
                If CommType = 1 Then
                    tOk = InviaUnoRS232(",/7/")
                ElseIf CommType = 2 Then
                    tOk = InviaUnoUDP(",/7/")
                ElseIf CommType = 3 Then
                    tOk = InviaUnoTCP(",/7/")
                ElseIf CommType = 4 Then
                    tOk = InviaUnoTCP_DCR(",/7/")
                End If

                If tOk = False Then
                    Me.Cursor = Cursors.Default
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                    MsgBox("ATTENZIONE!! Errore nella richiesta di info dello stato dispositivo! Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    ' A failed send skips all parsing and goes to the shared tail, which restarts
                    ' the worker and timer and resets the button colour.
                    GoTo IgnoraStato
                End If


                ListDato = RitornaCom
                ' The first two characters of the reply are the status code. "00" moves on to
                ' parsing, and "1A" waits 50 ms and sends again. Paper-out, open-door and
                ' disconnected-display codes show a message and then retry after the user closes
                ' it. Any other code is turned into a text by DammiPostaction and shown through
                ' PostActionError, and the request is abandoned.
                stato = ListDato.Substring(0, 2)

                If stato = "00" Then
                    GoTo EseguiListaDati
                ElseIf stato = "1A" Then
                    Thread.Sleep(50)
                ElseIf stato = cPaperEnd Then            'carta finita
                    Me.Cursor = Cursors.Default
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo sospesa per mancanza CARTA! Inserire la carta e chiudere il messaggio per riprovare.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    Panel24.Visible = True
                    Me.Cursor = Cursors.WaitCursor
                ElseIf stato = cSpoOpen Then
                    Me.Cursor = Cursors.Default
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo sospesa per SPORTELLO APERTO! Chiudere lo sportello e chiudere poi il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    Panel24.Visible = True
                    Me.Cursor = Cursors.WaitCursor
                ElseIf stato = cDispNok Then
                    Me.Cursor = Cursors.Default
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo sospesa per DISPLAY DISCONNESSO! Connettere il display e chiudere il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    Panel24.Visible = True
                    Me.Cursor = Cursors.WaitCursor
                Else
                    DammiPostaction(stato)
                    Me.Cursor = Cursors.Default
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo non eseguita! " & " Errore in Risposta: " & PostActionError.ToLower & ". " & "L'operazione è abbandonata!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    GoTo IgnoraStato
                End If
            Else
                Exit Do
            End If
        Loop

EseguiListaDati:
        Dim NDF As String
        Dim LVDF, LMDF As String
        Dim AZperc, AZ As String
        Dim dDF As String
        Dim dz As String
        Dim ATot As String
        Dim nAZint As Long
        Dim perc As Double

        NDF = ""
        LVDF = ""
        LMDF = ""
        AZ = ""
        dDF = ""
        dz = ""
        ATot = ""
        nAZint = 0

        'se è prevista la richiesta delle info FISCALI per il modello
        If Modello.ToUpper.Contains("HYDRA") Or Modello.ToUpper.Contains("HELIOS") Or Modello.ToUpper.Contains("EDOPLUS") Or
            Modello.ToUpper.Contains("AURA") Or Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("DCR") Or
            Modello.ToUpper.Contains("RT21") Or Modello.ToUpper.Contains("RT22") Or Modello.ToUpper.Contains("RT40") Or
            Modello.ToUpper.Contains("RTW800") Then
            ' Skips a fixed 9-character header and then consumes one slash-terminated field at a
            ' time. InStr is 1-based, so pCR - 1 is the field length and Substring(pCR) drops the
            ' slash. For "12/34/", pCR is 3, the field is "12" and the rest is "34/".
            ListDato = ListDato.Substring(9)
            'NMDF
            pCR = InStr(1, ListDato, "/")
            NDF = ListDato.Substring(0, pCR - 1).Trim
            ListDato = ListDato.Substring(pCR)
            'LMDF
            pCR = InStr(1, ListDato, "/")
            LMDF = ListDato.Substring(0, pCR - 1).Trim
            ListDato = ListDato.Substring(pCR)
            'LVDF
            pCR = InStr(1, ListDato, "/")
            LVDF = ListDato.Substring(0, pCR - 1).Trim
            ListDato = ListDato.Substring(pCR)
            'AZnPerc
            pCR = InStr(1, ListDato, "/")
            AZ = ListDato.Substring(0, pCR - 1).Trim
            nAZint = 0
            ' An empty field leaves the count at 0 instead of failing the conversion.
            If AZ.Length > 0 Then nAZint = Convert.ToInt64(AZ)
            ListDato = ListDato.Substring(pCR)
            ' ATot
            pCR = InStr(1, ListDato, "/")
            ATot = ListDato.Substring(0, pCR - 1).Trim
            ListDato = ListDato.Substring(pCR)
            ' DZ
            pCR = InStr(1, ListDato, "/")
            dz = ListDato.Substring(0, pCR - 1).Trim

            ' SETTAGGIO PER VISUALIZZAZIONE =
            dDF = dz.Substring(0, 2) & "/" & (dz.Substring(2, 2) & "/20" & dz.Substring(4, 2))

            '--Calcolo dei gg mancanti
            Dim DataOgg As Date
            Dim DataZ As Date
            Dim GGmancanti As Long
            DataOgg = Date.Now
            DataZ = dDF
            ' Whole days from now to that date; the value goes negative once the date has passed.
            GGmancanti = DateDiff(DateInterval.Day, DataOgg, DataZ)

            FiscalInfo(7) = NDF
            FiscalInfo(8) = dDF
            FiscalInfo(9) = GGmancanti.ToString.Trim()

            Dim denominatore As Double
            denominatore = Convert.ToDouble(LMDF)
            ' Percentage of AZ against LMDF. For example, AZ 150 and LMDF 400 give 37.5.
            perc = (nAZint * 100) / denominatore                    'calcolo la %

            AZperc = perc.ToString.Trim

            ' The decimal separator depends on culture, so a dot is first turned into a comma.
            ' Everything from the comma on is then cut off, which truncates rather than rounds:
            ' 37.5 becomes "37" and is shown as "37%".
            AZperc = Replace(AZperc, ".", ",")
            pCR = InStr(1, AZperc, ",")
            If pCR > 0 Then
                AZperc = AZperc.Substring(0, pCR - 1).Trim
            End If

            FiscalInfo(10) = AZperc + "%"

        Else
            FiscalInfo(7) = ""
            FiscalInfo(8) = ""
            FiscalInfo(9) = ""
            FiscalInfo(10) = ""
        End If

        'chiede lo stato della stampante
        Do
            ' Second query, sent to every model. It has the same retry handling as the first loop,
            ' except that an unknown status leaves the loop instead of aborting.
            If CommType = 1 Then
                tOk = InviaUnoRS232("i/")
            ElseIf CommType = 2 Then
                tOk = InviaUnoUDP("i/")
            ElseIf CommType = 3 Then
                tOk = InviaUnoTCP("i/")
            ElseIf CommType = 4 Then
                tOk = InviaUnoTCP_DCR("i/")
            End If

            If tOk = False Then
                Me.Cursor = Cursors.Default
                Panel24.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                MsgBox("ATTENZIONE!! Errore nella richiesta di info dello stato dispositivo! Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                GoTo FineFunzione
            End If


            ListDato = RitornaCom
            stato = ListDato.Substring(0, 2)
            ' Characters 3-4 of the reply hold the hardware status byte as two hex digits. It is
            ' decoded at CompilaRiga, which the "30" branch also reaches.
            HW_sec = ListDato.Substring(3, 2)

            If stato = "00" Then
                GoTo EseguiListaDati3
            ElseIf stato = "1A" Then
                Thread.Sleep(50)
            ElseIf stato = cPaperEnd Then            'carta finita
                Me.Cursor = Cursors.Default
                Panel24.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo sospesa per mancanza CARTA! Inserire la carta e chiudere il messaggio per riprovare.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Panel24.Visible = True
                Me.Cursor = Cursors.WaitCursor
            ElseIf stato = cSpoOpen Then
                Me.Cursor = Cursors.Default
                Panel24.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo sospesa per SPORTELLO APERTO! Chiudere lo sportello e chiudere poi il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Panel24.Visible = True
                Me.Cursor = Cursors.WaitCursor
            ElseIf stato = cDispNok Then
                Me.Cursor = Cursors.Default
                Panel24.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo sospesa per DISPLAY DISCONNESSO! Connettere il display e chiudere il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Panel24.Visible = True
                Me.Cursor = Cursors.WaitCursor
            Else
                Exit Do
            End If
        Loop

EseguiListaDati2:
        ' After Exit Do, status "30" still fills the screen, marking the fiscal memory as not
        ' connected with slots 12-14 blank. Any other status is reported through DammiPostaction,
        ' and the function ends.
        If stato = "30" Then     'Fisc.Dev. is disconnected.  (memoria fiscale non collegata)
            FiscalInfo(11) = "MEMORIA FISCALE NON COLLEGATA"
            FiscalInfo(12) = ""
            FiscalInfo(13) = ""
            FiscalInfo(14) = ""
            GoTo CompilaRiga
        Else
            DammiPostaction(stato)
            Me.Cursor = Cursors.Default
            Panel24.Visible = False
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta info dello stato del dispositivo non eseguita! " & " Errore in Risposta: " & PostActionError.ToLower & ". " & "L'operazione è abbandonata!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            GoTo FineFunzione
        End If

EseguiListaDati3:
        Dim ListDatoX As Integer
        Dim numeroDoc As String

        ' numero de documentos fiscales
        numeroDoc = ""
        ' After the 9-character header, two fields are skipped, and the third field is the count
        ' of documents stored in fiscal memory.
        ListDato = ListDato.Substring(9)
        pCR = InStr(1, ListDato, "/")
        ListDato = ListDato.Substring(pCR)
        pCR = InStr(1, ListDato, "/")
        ListDato = ListDato.Substring(pCR)
        pCR = InStr(1, ListDato, "/")
        numeroDoc = ListDato.Substring(0, pCR - 1).Trim

        ListDatoX = Convert.ToInt32(numeroDoc)

        Dim BFree As Long
        BFree = 0

        'elaboro stato memoria fiscale
        If ListDatoX = 0 Then

            ' Capacity is 2600 documents for RT30, RTW800 and RT40 and 2200 for all other models.
            ' A count of 0 means the device is not fiscalised, and the whole capacity remains.
            If Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("RTW800") Or Modello.ToUpper.Contains("RT40") Then      'da verificare per i modelli rt21 ed rt22
                BFree = 2600        'numero di documenti presenti in memoria fiscale
            Else
                BFree = 2200
            End If

            FiscalInfo(11) = "MEMORIA FISCALE COLLEGATA"
            FiscalInfo(12) = "NON FISCALIZZATA"
        Else
            If Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("RTW800") Or Modello.ToUpper.Contains("RT40") Then
                ' Remaining documents equal capacity minus the count; for example, 100 on an RT30
                ' gives 2500, shown as "100 DI 2600".
                BFree = (2600 - ListDatoX)                      'calcolo documenti rimanenti
            Else
                BFree = (2200 - ListDatoX)                      'calcolo documenti rimanenti
            End If

            FiscalInfo(11) = "MEMORIA FISCALE COLLEGATA"
            FiscalInfo(12) = "FISCALIZZATA"

        End If

        If Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("RTW800") Or Modello.ToUpper.Contains("RT40") Then
            FiscalInfo(13) = ListDatoX.ToString.Trim + " DI 2600"
        Else
            FiscalInfo(13) = ListDatoX.ToString.Trim + " DI 2200"
        End If
        FiscalInfo(14) = BFree.ToString.Trim()

        '.....11 = STATO MEMORIA FISCALE
        '.....12 = NOTE
        '.....13 = NUMERO ELEMENTI PRESENTI IN FISCALE
        '.....14 = DOCUMENTI RIMANENTI PRIMA DEL CAMBIO MEMORIA
CompilaRiga:
        'Conversione hex to Int
        Dim statusByte As Integer = 0
        ' Decodes the status byte bit by bit from the top. Bit 128 means a cutter error, bits 64
        ' to 8 are cleared and ignored, bit 4 means paper out and bit 2 means a fatal error. For
        ' "84" (132), the cutter error is set, 4 remains so paper is out, and then 0 remains so
        ' there is no fatal error.
        statusByte = Convert.ToInt32(HW_sec, 16)

        If statusByte >= 128 Then FiscalInfo(5) = "ERRORE TAGLIERINA" Else FiscalInfo(5) = "OK"
        If statusByte >= 128 Then statusByte = (statusByte - 128)
        If statusByte >= 64 Then statusByte = (statusByte - 64)
        If statusByte >= 32 Then statusByte = (statusByte - 32)
        If statusByte >= 16 Then statusByte = (statusByte - 16)
        If statusByte >= 8 Then statusByte = (statusByte - 8)
        ' The door slot is set to "CHIUSO" in both branches.
        If statusByte >= 4 Then FiscalInfo(3) = "CARTA ESAURITA" : FiscalInfo(4) = "CHIUSO" Else FiscalInfo(3) = "OK" : FiscalInfo(4) = "CHIUSO"
        If statusByte >= 4 Then statusByte = (statusByte - 4)
        If statusByte >= 2 Then FiscalInfo(6) = "ERRORE FATALE" Else FiscalInfo(6) = "NESSUNO"

        FiscalInfo(15) = AppVersion

        Dim Arch, Syst As String
        Arch = ""
        Syst = ""
        ' An "x86" CPU identifier in the registry is shown as 32 bit, and any other identifier as
        ' 64 bit.
        If My.Computer.Registry.LocalMachine.OpenSubKey("Hardware\Description\System\CentralProcessor\0").GetValue("Identifier").ToString().Contains("x86") Then
            Arch = " 32 bit"
        Else
            Arch = " 64 bit"
        End If
        Syst = My.Computer.Info.OSFullName.ToString().Trim() & Arch
        FiscalInfo(16) = Syst

        ' Copies the array into the labels by the fixed index-to-label map described at the top of
        ' the handler.
        Label4.Text = FiscalInfo(0)
        Label5.Text = FiscalInfo(1)
        Label6.Text = FiscalInfo(2)

        Label12.Text = FiscalInfo(3)
        Label11.Text = FiscalInfo(4)
        Label10.Text = FiscalInfo(5)
        Label14.Text = FiscalInfo(6)

        Label22.Text = FiscalInfo(7)
        Label21.Text = FiscalInfo(8)
        Label20.Text = FiscalInfo(9)
        Label18.Text = FiscalInfo(10)

        Label30.Text = FiscalInfo(11)
        Label29.Text = FiscalInfo(12)
        Label28.Text = FiscalInfo(13)
        Label26.Text = FiscalInfo(14)

        Label36.Text = FiscalInfo(15)
        Label35.Text = FiscalInfo(16)

        Label40.Text = VersioneFWfiscale

        ' For RT30 and RT40 the closure date, days-left and percentage labels are hidden, although
        ' they were filled above.
        If Modello.ToUpper.Contains("RT30") Or Modello.ToUpper.Contains("RT40") Then
            Label24.Visible = False
            Label21.Visible = False
            Label23.Visible = False
            Label20.Visible = False
            Label19.Visible = False
            Label18.Visible = False
        End If

        Panel24.Visible = False
        Me.Cursor = Cursors.Default

        DataOraImporta = DateTime.Now
        ' Success path: the import worker is restarted only if the server state is 1 and the
        ' worker is not already active. The highlighted button stays selected so the result panel
        ' remains open.
        If StatoServer = 1 And ImportaAttivo = False Then
            lChiudiImporta = False
            Importabusy = False
            ImportaAttivo = True
            FileInStampa = False
            Importa.WorkerReportsProgress = True
            Importa.WorkerSupportsCancellation = True
            Importa.RunWorkerAsync()
        End If
        If Timer_Check.Enabled = False Then
            Timer_Check.Interval = 1000
            Timer_Check.Enabled = True
        End If
        Exit Sub

' Both failure labels share this tail, which restarts the worker and timer, clears the
' paused-queue flag and resets the button colour and panels.
FineFunzione:
IgnoraStato:
        DataOraImporta = DateTime.Now
        If StatoServer = 1 And ImportaAttivo = False Then
            lChiudiImporta = False
            Importabusy = False
            ImportaAttivo = True
            FileInStampa = False
            Importa.WorkerReportsProgress = True
            Importa.WorkerSupportsCancellation = True
            Importa.RunWorkerAsync()
            CodaPausata = False
        End If
        If Timer_Check.Enabled = False Then
            Timer_Check.Interval = 1000
            Timer_Check.Enabled = True
        End If
        TastoSelo = 0
        SettaColoreTasti()
        ChiudiPannelliMain()
    End Sub

    ''' <summary>
    ''' Opens the DFGE reading window after the user confirms. The import worker is stopped and the
    ''' active printer link is closed before Main hides itself and shows DFGE.
    ''' </summary>
    Private Sub Button209_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button209.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        ' The busy checks come before the printer check here, in the reverse order of Button202.
        If RichiestaDatiInCorso = True Then Exit Sub
        If FileInStampa = True Then Exit Sub

        'se il modulo stampante è spento
        If StampanteConnessa = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        'setto il tasto di colore verde
        TastoSelo = 9
        SettaColoreTasti()
        'chiusi i pannelli delle funzioni chiamate
        ChiudiPannelliMain()

        Dim risposta As MsgBoxResult

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' No is the default button, so pressing Enter cancels, and the button highlight is reset
        ' without touching the server.
        risposta = MsgBox("ATTENZIONE!! Il server di stampa verrà pausato! Se si decide di proseguire, " & _
                "il server sarà riavviato alla chiusura della finestra Lettura DFGE. Si vuole proseguire?", vbQuestion + vbDefaultButton2 + vbYesNo + vbCritical, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If risposta = vbNo Then
            TastoSelo = 0
            SettaColoreTasti()
            Exit Sub
        End If

        Label223.Text = "Avvio apertura finestra Lettura DFGE. Attendere..."
        Panel24.Visible = True

        'Aspetto qua .... corsa critica qua
        Timer_Check.Enabled = False
        ' Same worker shutdown as in the status handler: CancelAsync is repeated with DoEvents
        ' until the worker is no longer busy.
        If ImportaAttivo = True Then
            CodaPausata = True
            ImportaAttivo = False
            lChiudiImporta = True
            If Importa.IsBusy = True Then
                Do While Importa.IsBusy = True
                    My.Application.DoEvents()
                    lChiudiImporta = True
                    Importa.CancelAsync()
                    Thread.Sleep(20)
                Loop
            End If
            FileInStampa = False
            DataOraImporta = DateTime.Now
        End If

        ' Main's header label texts are copied into fields before the form is hidden.
        SalvaLabel1 = Label1.Text
        SalvaLabel2 = Label2.Text
        SalvaLabel327 = Label327.Text

        'FERMO  RIMUOVENDO QUI  IL GESTORE COMUNICAZIONE
        If CommType = 1 Then      'RS232
            ' Serial link: the port is closed if open, and any exception from Close is ignored.
            Try
                If SerialPort1.IsOpen = True Then
                    SerialPort1.Close()
                End If
            Catch ex As Exception
            End Try
        ElseIf CommType = 2 Then            'UDP
            ' UDP link: the listener worker is cancelled in a DoEvents loop like the import
            ' worker, and then the receiving client is closed with errors ignored.
            If ServizioUDPattivo = True Then
                If ServerUDP.IsBusy = True Then
                    Do While ServerUDP.IsBusy = True
                        My.Application.DoEvents()
                        ChiudiServizioUDP = True
                        ServerUDP.CancelAsync()
                        Thread.Sleep(20)
                    Loop
                    Me.Cursor = Cursors.Default
                End If
                ServizioUDPattivo = False
            End If
            Try
                RXUdpClient.Close()
            Catch ex As Exception
            End Try
        ElseIf CommType = 3 Or CommType = 4 Then
            ' TCP links, plain or DCR: the service flag is cleared first, and then the stream and
            ' the client are closed, with errors ignored.
            ServizioTCPattivo = False
            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception
            End Try
        End If

        Dim VersioneFWcorrente As String
        Dim pcr, i As Integer
        VersioneFWcorrente = VersioneFW

        pcr = 0
        i = 0

        ' TipoDFGE and RestartComunicazione are left in shared fields for the DFGE window to read.
        TipoDFGE = 2
        RestartComunicazione = False

        ' Main is hidden rather than closed, so its state and fields stay available while DFGE is
        ' open.
        DFGE.Show()
        Me.Hide()

        Panel24.Visible = False
    End Sub

End Class
