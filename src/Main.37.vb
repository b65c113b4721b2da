' Pauses the print server and hands control to the receipt and lottery transmission windows, and
' handles a few smaller buttons: browser launch, extensions, documentation and XML folder
' selection. Shared flags coordinate the background workers. Both transmission handlers stop the
' Importa worker, close the printer link and hide the form. When the form becomes visible again
' with RestartComunicazione set, Main_VisibleChanged reopens the link and restarts Importa.
' CheckCodaServer runs as a watchdog in rounds of about 30 seconds. When it sees Importa stopped
' or stalled, its completion handler calls RiavviaServizio on the UI thread.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Net.Sockets
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the receipt transmission window. Every guard below can exit before any server state is
    ''' touched.
    ''' </summary>
    Private Sub Button210_Click(sender As Object, e As EventArgs) Handles Button210.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' A click during a data request or a print job is ignored without a message, after the
        ' click sound has already played.
        If RichiestaDatiInCorso = True Then Exit Sub
        If FileInStampa = True Then Exit Sub
        If StampanteConnessa = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        ' A CommType of 1 is refused here with the warning about USB or RS232 connections.
        If CommType = 1 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! La gestione delle trasmissioni dei corrispettivi non è utilizzabile per stampante connessa USB o RS232!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        ' Value 10 marks this button as selected for SettaColoreTasti. Answering No puts it back
        ' to 0 so no button stays highlighted.
        TastoSelo = 10
        SettaColoreTasti()
        ChiudiPannelliMain()
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' DefaultButton2 makes No the default, so pressing Enter cancels the pause.
        Dim mess As MsgBoxResult = MsgBox("ATTENZIONE!! Il server di stampa verrà pausato! Se si decide di proseguire, il server sarà riavviato alla chiusura della finestra Trasmissioni Corrispettivi. Si vuole proseguire?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If mess = MsgBoxResult.No Then
            TastoSelo = 0
            SettaColoreTasti()
            Exit Sub
        End If

        Label223.Text = "Avvio apertura finestra Trasmissioni Corrispettivi. Attendere..."
        Panel24.Visible = True
        ' Timer_Check stays off during the handover. Main_VisibleChanged or RiavviaServizio turn
        ' it back on at 1000 ms.
        Timer_Check.Enabled = False

        ' CodaPausata makes CheckCodaServer_DoWork keep refreshing DataOraImporta, so the
        ' deliberate stop is not taken for a stall and restarted.
        If ImportaAttivo = True Then
            CodaPausata = True
            ImportaAttivo = False
            lChiudiImporta = True
            If Importa.IsBusy = True Then
                ' IsBusy clears only after the worker's completion has been processed on the UI
                ' thread, and DoEvents lets that happen inside this loop. The cancel flag and
                ' CancelAsync are reissued every 20 ms pass.
                Do While Importa.IsBusy = True
                    My.Application.DoEvents()
                    lChiudiImporta = True
                    Importa.CancelAsync()
                    Thread.Sleep(20)
                Loop
            End If
            FileInStampa = False
            ' Restarting the elapsed-time reference keeps the watchdog's 60-second check from
            ' counting time spent before the pause.
            DataOraImporta = Date.Now
        End If

        ' Label texts are kept in shared fields before the form hides.
        SalvaLabel1 = Label1.Text
        SalvaLabel2 = Label2.Text
        SalvaLabel327 = Label327.Text

        ' The printer link is closed according to CommType. Exceptions are swallowed so an already
        ' closed or null link does not block the handover.
        If CommType = 1 Then
            Try
                If SerialPort1.IsOpen = True Then SerialPort1.Close()
            Catch ex As Exception
            End Try
        ElseIf CommType = 2 Then
            ' The UDP listener worker is stopped with the same DoEvents and CancelAsync loop used
            ' for Importa, before its client is closed.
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
            ' Stream and client share one Try, so an exception closing the stream skips closing
            ' the client.
            ServizioTCPattivo = False
            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception
            End Try
        End If

        ' Cleared before Hide because hiding raises VisibleChanged, and Main_VisibleChanged
        ' reopens links only while this flag is True.
        RestartComunicazione = False
        TXtelematiche.Show()
        Me.Hide()

        Panel24.Visible = False
    End Sub

    ''' <summary>
    ''' Writes a one-line batch file that posts output.xml with curl and appends the response to
    ''' input.xml. The file is created only when missing, so an existing batch file is never
    ''' rewritten, even if TestAE.txt appears or disappears later.
    ''' </summary>
    Private Sub CreaTXcurlbat()
        Dim x As Integer

        Try
            Dim Comando As String = ""

            x = 0
            ' The presence of TestAE.txt in AppPath selects the first of the two endpoint commands
            ' below.
            If File.Exists(AppPath + "\TestAE.txt") = True Then x = 1
            If File.Exists(AppPath + "\TXcurl.bat") = False Then
                If x = 1 Then
                    Comando = "curl -v -X POST --header Content-Type:application/xml ""https://v-apid-ivaservizi.agenziaentrate.gov.it/v1/dispositivi/corrispettivi/""  --data-binary @output.xml >> input.xml"
                Else
                    Comando = "curl -v -X POST --header Content-Type:application/xml ""https://apid-ivaservizi.agenziaentrate.gov.it/v1/dispositivi/corrispettivi/""  --data-binary @output.xml >> input.xml"
                End If
                Using objWriter As New System.IO.StreamWriter(AppPath + "\TXcurl.bat", False)
                    objWriter.WriteLine(Comando)
                    objWriter.Close()
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens the lottery transmission window. It applies the same guards, pause and link shutdown
    ''' as Button210_Click, plus a firmware check when ModelloNewFW is False.
    ''' </summary>
    Private Sub Button211_Click(sender As Object, e As EventArgs) Handles Button211.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        If RichiestaDatiInCorso = True Then Exit Sub
        If FileInStampa = True Then Exit Sub
        If StampanteConnessa = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        If CommType = 1 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! La gestione delle trasmissioni dei file XML DCL10 Lotteria non è utilizzabile per stampante connessa USB o RS232!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        If ModelloNewFW = False Then
            Dim NewFW As Boolean = False
            Dim FW_Driver As String
            Dim custom As Integer = 0
            Dim FW As Integer = 0

            ' The version text after the marker letter loses its dots and one leading zero, then
            ' is padded right to four digits. For example, "F06.62" gives "0662", then "662", then
            ' 6620, which passes the limit of 6615. Convert.ToInt32 expects the remaining text to
            ' be digits only.
            FW_Driver = VersioneFW
            If Modello.ToUpper.Contains("HYDRA") Then
                custom = FW_Driver.IndexOf("F")
                If custom > -1 Then
                    FW_Driver = FW_Driver.Substring(custom + 1)
                    FW_Driver = FW_Driver.Replace(".", "")
                    If FW_Driver.Substring(0, 1) = "0" Then FW_Driver = FW_Driver.Substring(1)
                    FW_Driver = FW_Driver.PadRight(4, "0"c)
                    FW = Convert.ToInt32(FW_Driver)
                    If FW > 6615 Then NewFW = True
                End If
            Else
                If Modello.ToUpper.Contains("AURA") Then
                    If FW_Driver.IndexOf("T") > -1 Then FW_Driver = FW_Driver.Substring(FW_Driver.IndexOf("T") + 1)
                    ' Without this rewrite, "12.9" would become "129" and then 1290, which is
                    ' above the 1209 limit. With it, it becomes 1209 and does not pass. The "T"
                    ' prepended next lets the shared parsing below find the version.
                    If FW_Driver = "12.9" Then FW_Driver = "12.09"
                    If FW_Driver = "12.8" Then FW_Driver = "12.08"
                    FW_Driver = "T" & FW_Driver
                End If
                ' Other models use the text after the first "T", normalised the same way. For
                ' example, "T5.44" becomes "544", then "5440", which passes the HELIOS limit of
                ' 5430. With no "T", FW stays 0 and the check fails (AURA gets the "T" above).
                custom = FW_Driver.IndexOf("T")
                If custom > -1 Then
                    FW_Driver = FW_Driver.Substring(custom + 1)
                    FW_Driver = FW_Driver.Replace(".", "")
                    If FW_Driver.Substring(0, 1) = "0" Then FW_Driver = FW_Driver.Substring(1)
                    FW_Driver = FW_Driver.PadRight(4, "0"c)
                    FW = Convert.ToInt32(FW_Driver)
                End If
                ' Each model has its own strict lower limit. A model name matching none of the
                ' three leaves NewFW False and is refused.
                If Modello.ToUpper.Contains("HELIOS") Then
                    If FW > 5430 Then NewFW = True
                ElseIf Modello.ToUpper.Contains("EDOPLUS") Then
                    If FW > 8230 Then NewFW = True
                ElseIf Modello.ToUpper.Contains("AURA") Then
                    If FW > 1209 Then NewFW = True
                End If
            End If
            If NewFW = False Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Funzione non utilizzabile per la versione FW al momento installata sulla stampante!", MsgBoxStyle.Critical, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Exit Sub
            End If
        End If

        ' Value 11 marks the lottery button as selected. It goes back to 0 when the user cancels.
        TastoSelo = 11
        SettaColoreTasti()
        ChiudiPannelliMain()

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim mess As MsgBoxResult = MsgBox("ATTENZIONE!! Il server di stampa verrà pausato! Se si decide di proseguire, il server sarà riavviato alla chiusura della finestra Trasmissioni Lotteria. Si vuole proseguire?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If mess = MsgBoxResult.No Then
            TastoSelo = 0
            SettaColoreTasti()
            Exit Sub
        End If

        Label223.Text = "Avvio apertura finestra Trasmissioni Lotteria. Attendere..."
        Panel24.Visible = True
        Timer_Check.Enabled = False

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
            DataOraImporta = Date.Now
        End If

        SalvaLabel1 = Label1.Text
        SalvaLabel2 = Label2.Text
        SalvaLabel327 = Label327.Text

        If CommType = 1 Then
            Try
                If SerialPort1.IsOpen = True Then SerialPort1.Close()
            Catch ex As Exception
            End Try
        ElseIf CommType = 2 Then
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
            ServizioTCPattivo = False
            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception
            End Try
        End If

        ' Cleared before Hide for the same reason as in Button210_Click: the hide must not trigger
        ' a reconnect in Main_VisibleChanged.
        RestartComunicazione = False
        If ModelloNewFW = False Then
            TXlotteria_G100.Show()
        Else
            TXlotteria_G100.Show()
        End If
        Me.Hide()

        Panel24.Visible = False
    End Sub
    ''' <summary>
    ''' Lottery counterpart of CreaTXcurlbat. It posts output1.xml and appends to input1.xml, so its
    ''' files are separate from the receipt batch files. It is likewise written only when missing,
    ''' and errors are swallowed.
    ''' </summary>
    Private Sub CreaTXcurl_lotteriabat()
        Dim x As Integer

        Try
            Dim Comando As String = ""

            x = 0
            If File.Exists(AppPath + "\TestAE.txt") = True Then x = 1
            If File.Exists(AppPath + "\TXcurl_lotteria.bat") = False Then
                If x = 1 Then
                    Comando = "curl -v -X POST --header Content-Type:application/xml ""https://v-apid-ivaservizi.agenziaentrate.gov.it/v1/dispositivi/lotteria/corrispettivi/""  --data-binary @output1.xml >> input1.xml"
                Else
                    Comando = "curl -v -X POST --header Content-Type:application/xml ""https://apid-ivaservizi.agenziaentrate.gov.it/v1/dispositivi/lotteria/corrispettivi/""  --data-binary @output1.xml >> input1.xml"
                End If
                Using objWriter As New System.IO.StreamWriter(AppPath + "\TXcurl_lotteria.bat", False)
                    objWriter.WriteLine(Comando)
                    objWriter.Close()
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens the printer address IPprint in a browser. A second browser executable is tried when
    ''' the first fails to start. The warning appears only when both Process.Start calls throw.
    ''' </summary>
    Private Sub AvviaWEB()
        Dim errore As Boolean = False

        Try
            Process.Start("chrome.exe", IPprint)
        Catch ex As Exception
            errore = True
        End Try
        If errore = True Then
            errore = False
            Try
                Process.Start("iexplore.exe", IPprint)
            Catch ex As Exception
                errore = True
            End Try
        End If
        If errore = True Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Impossibile raggiungere il servizio WEB della stampante RT!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Clears the button selection and closes the main panels without any other state change.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        TastoSelo = 0
        SettaColoreTasti()
        ChiudiPannelliMain()
    End Sub

    ''' <summary>
    ''' Shows Estensioni, hides this form and spins on DoEvents until WaitEstensioni is set False
    ''' elsewhere. LoadEstensioni runs only when ModiEstensioni reports a change. The loop has no
    ''' sleep, so it keeps one core busy while waiting.
    ''' </summary>
    Private Sub Button113_Click(sender As Object, e As EventArgs) Handles Button113.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        ModiEstensioni = False
        WaitEstensioni = True
        SalvaLabel1 = Label1.Text
        SalvaLabel2 = Label2.Text
        SalvaLabel327 = Label327.Text

        Estensioni.Show()
        Me.Hide()

        Do While WaitEstensioni = True
            My.Application.DoEvents()
        Loop
        If ModiEstensioni = True Then
            LoadEstensioni()
        End If
    End Sub

    Private Sub PictureBox4_Click(sender As Object, e As EventArgs) Handles PictureBox4.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        SalvaLabel1 = Label1.Text
        SalvaLabel2 = Label2.Text
        SalvaLabel327 = Label327.Text
        ' Both selectors are set before Show so Documentazione opens on the first document.
        DocuSele = 1
        SeleDocumento = 1
        Documentazione.Show()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. CheckCodaServerbusy stops a second overlapping round. When
    ''' StatoServer is nonzero, a paused queue, a print in progress or a disconnected printer
    ''' refreshes DataOraImporta, so time spent in those states never counts as a stall. Otherwise,
    ''' an inactive Importa or more than 60 seconds since DataOraImporta sets RiavviaImporta and
    ''' ends the round early.
    ''' </summary>
    Private Sub CheckCodaServer_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles CheckCodaServer.DoWork
        Dim secondi As Integer
        Dim fineimporta As Date
        Dim diff As TimeSpan
        Dim sommaoraria As Integer

        If CheckCodaServerbusy = True Then Exit Sub
        CheckCodaServerbusy = True

        If StatoServer <> 0 Then
            If CodaPausata = True Then
                DataOraImporta = Date.Now
            ElseIf FileInStampa = True Then
                DataOraImporta = Date.Now
            ElseIf StampanteConnessa = False Then
                DataOraImporta = Date.Now
            Else
                If ImportaAttivo = False Then
                    RiavviaImporta = True
                    Exit Sub
                End If

                fineimporta = Date.Now
                diff = fineimporta.Subtract(DataOraImporta)
                ' Only the Minutes, Seconds and Milliseconds components are summed. For example, 1
                ' min 2.5 s gives 60000 + 2000 + 500 = 62500, which is over 60000 and triggers a
                ' restart, while 45 s gives 45000 and does not.
                sommaoraria = (diff.Minutes * 60 * 1000) + (diff.Seconds * 1000) + (diff.Milliseconds)
                If sommaoraria > 60000 Then
                    RiavviaImporta = True
                    Exit Sub
                End If
            End If
        End If

        ' secondi counts 1 to 30 with a 1000 ms sleep per pass, so a round lasts about 30 seconds.
        ' Cancellation is checked before each sleep, so a cancel takes effect within about a
        ' second.
        secondi = 1
        Do
            If CheckCodaServer.CancellationPending Then
                e.Result = True
                Exit Do
            End If

            Thread.Sleep(1000)
            If secondi >= 30 Then Exit Do
            secondi = secondi + 1

        Loop

    End Sub

    ''' <summary>
    ''' Raised on the UI thread after each DoWork. An explicit close request wins over a restart
    ''' request, and each request is reset as it is handled. With neither request set, the next
    ''' round is queued at once, which keeps the watchdog looping.
    ''' </summary>
    Private Sub CheckCodaServer_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CheckCodaServer.RunWorkerCompleted
        CheckCodaServerbusy = False
        If lChiudiCheckCodaServer = True Then
            lChiudiCheckCodaServer = False
            CheckCodaServerAttivo = False
            RiavviaImporta = False
            Exit Sub
        End If

        If RiavviaImporta = True Then
            CheckCodaServerAttivo = False
            RiavviaImporta = False
            ' Me.Invoke runs RiavviaServizio synchronously on the form's thread through the
            ' RiavviaServ delegate.
            Me.Invoke(New RiavviaServ(AddressOf RiavviaServizio))
            Exit Sub
        End If

        CheckCodaServer.RunWorkerAsync()
        CheckCodaServerAttivo = True
    End Sub
    ''' <summary>
    ''' Repeats the server's stop-then-start sequence for Importa, but only when StatoServer is 1.
    ''' It then restarts the watchdog if its last round ended, and turns Timer_Check back on at 1000
    ''' ms.
    ''' </summary>
    Private Sub RiavviaServizio()
        Timer_Check.Enabled = False

        If StatoServer = 1 Then                                        'ricopio codice bottone STOP SERVER
            Try
                ImportaAttivo = False
                lChiudiImporta = True
                ' Waiting until IsBusy is False is required because RunWorkerAsync below throws on
                ' a worker that is still running.
                If Importa.IsBusy = True Then
                    Do While Importa.IsBusy = True
                        My.Application.DoEvents()
                        lChiudiImporta = True
                        Importa.CancelAsync()
                        Thread.Sleep(20)
                    Loop
                End If
                FileInStampa = False
            Catch ex As Exception
            End Try

            Try
                ' lChiudiImporta must be cleared before RunWorkerAsync, or the new run would see
                ' the old close request.
                lChiudiImporta = False                                    'riprendo da start
                Importabusy = False
                ImportaAttivo = True
                FileInStampa = False
                Importa.WorkerReportsProgress = True
                Importa.WorkerSupportsCancellation = True
                Importa.RunWorkerAsync()
            Catch ex As Exception
            End Try
        End If

        ' This runs only after CheckCodaServer_RunWorkerCompleted has set CheckCodaServerAttivo
        ' False, so the worker is free to start again.
        If CheckCodaServerAttivo = False Then
            lChiudiCheckCodaServer = False
            CheckCodaServer.RunWorkerAsync()
            CheckCodaServerAttivo = True
        End If

        Timer_Check.Interval = 1000
        Timer_Check.Enabled = True

    End Sub

    ''' <summary>
    ''' VisibleChanged fires on both Hide and Show. Work is done only when RestartComunicazione is
    ''' True, and the flag is cleared first so the reconnect happens once.
    ''' </summary>
    Private Sub Main_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If RestartComunicazione = True Then
            RestartComunicazione = False
            Panel24.Visible = False
            If AttivazioniCambiate = True Then AttivaTasti()

            If CommType = 1 Then
                ApriCOM()
            ElseIf CommType = 2 Then
                If ServizioUDPattivo = False Then ApriUDP()
            ElseIf CommType = 3 Or CommType = 4 Then
                If ServizioTCPattivo = False Then
                    ' The TCP reopen is delayed by 500 ms. The UDP and TCP links are reopened only
                    ' when their service flag shows them inactive.
                    Thread.Sleep(500)
                    ApriTCPIP()
                End If
            End If
            ' Resetting the reference time stops the watchdog from counting the time the form was
            ' hidden as an import stall.
            DataOraImporta = Date.Now
            ' Importa restarts only if StatoServer is 1 and it is not already active. Clearing
            ' CodaPausata afterwards re-enables the watchdog's stall check.
            If StatoServer = 1 And ImportaAttivo = False Then           'ricopio codice bottone START importa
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
        End If
    End Sub

    ''' <summary>
    ''' The timer switches itself off first, so StartDaiFumetto runs once per enable.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        StartDaiFumetto()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        AvviaWEB()
    End Sub

    ''' <summary>
    ''' Lets the user pick an XML folder, starting from the path in Label43 if one is set.
    ''' Cancelling leaves the list and saved folders unchanged.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Dim myFolderDialog As New FolderBrowserDialog
        If Label43.Text.Trim.Length > 0 Then myFolderDialog.SelectedPath = Label43.Text.Trim
        If myFolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Label43.Text = myFolderDialog.SelectedPath
        Else
            Exit Sub
        End If

        ListBox2.Items.Clear()

        Dim StrFolderPath As String = Label43.Text
        Dim objDir As New DirectoryInfo(StrFolderPath)
        ' SeleTX 1 lists AzzeramentoE_*.xml files and remembers the folder for receipts. Any other
        ' value lists Lotteria_DCL10*.xml files whose names contain "_E_" in any letter case, and
        ' remembers the folder for lottery files.
        If SeleTX = 1 Then
            SalvaCartellaXMLcorr = Label43.Text
            For Each objFile As FileInfo In objDir.GetFiles("AzzeramentoE_*.xml")
                ListBox2.Items.Add(objFile.Name)
            Next
        Else
            SalvaCartellaXMLlott = Label43.Text
            For Each objFile As FileInfo In objDir.GetFiles("Lotteria_DCL10*.xml")
                If objFile.Name.ToUpper.Contains("_E_") Then ListBox2.Items.Add(objFile.Name)
            Next
        End If
    End Sub

End Class
