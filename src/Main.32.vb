' Handles the main-form buttons that leave for the printer configuration, Uso come ECR and Tecnico
' windows, plus the password panel that guards Tecnico. Every confirmed path runs the same
' hand-over sequence: disable Timer_Check, stop the Importa job by polling IsBusy while repeating
' CancelAsync, save three label texts, close the channel chosen by CommType, clear
' RestartComunicazione, show the other form and hide this one. Main is hidden rather than closed,
' so its fields, including the SalvaLabel texts, stay alive. TastoSelo with SettaColoreTasti keeps
' one navigation button highlighted, and ChiudiPannelliMain hides the side panels before each
' switch.
Imports System.Threading
Imports System.Net.Sockets

Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Variabili"

#End Region

    ''' <summary>
    ''' Opens the printer configuration window. The order is: busy checks, then the connection
    ''' check, then the confirmation, and only then the shutdown. ModelloNewFW picks between
    ''' Configurazione and ConfigurazioneN.
    ''' </summary>
    Private Sub Button207_Click(sender As System.Object, e As System.EventArgs) Handles Button207.Click
        Dim mRisp As MsgBoxResult
        ' Every click and warning sound is skipped when BloccaAudio is True. The Audio.Stop calls
        ' after each MsgBox end the warning sound once the modal box has been dismissed.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        'controllo prima se c'e' in atto una richiesta dati verso la stampante o in stampa
        If RichiestaDatiInCorso = True Then

            ' A pending printer request or a print in progress makes the click do nothing. No
            ' message is shown and the highlight is not changed.
            Exit Sub
        Else
            If FileInStampa = True Then

                Exit Sub
            End If
        End If

        ' Here the connection is checked after the busy checks. Button208 checks in the opposite
        ' order.
        If StampanteConnessa = False Then 'scrivo un errore
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", vbCritical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        ' The button is highlighted before the confirmation so it shows while the question is
        ' open. Answering No resets TastoSelo to 0, which leaves no button highlighted.
        TastoSelo = 7
        SettaColoreTasti()

        ChiudiPannelliMain()

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' 4 + 256 + 48 gives Yes/No buttons with No as the default and an exclamation icon, so
        ' pressing Enter answers No. A result of 7 means No.
        mRisp = MsgBox("ATTENZIONE!! Il server di stampa verrà pausato! Se si decide di proseguire, il server sarà riavviato alla chiusura della finestra Configurazione Stampante. Si vuole proseguire?", 4 + 256 + 48, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If mRisp = 7 Then
            TastoSelo = 0
            SettaColoreTasti()
            Exit Sub
        End If

        ' Panel24 carries the wait message during the shutdown. ChiudiPannelliMain already ran
        ' above, because it would hide Panel24 again.
        Label223.Text = "Avvio apertura finestra di Configurazione. Attendere..."
        Panel24.Visible = True

        ' Timer_Check is disabled before anything else is torn down. Nothing in this file turns it
        ' back on.
        Timer_Check.Enabled = False

        ' CodaPausata marks the queue as paused and ImportaAttivo is cleared. The loop then
        ' repeats lChiudiImporta and CancelAsync every 20 ms while DoEvents keeps the UI pumping.
        ' The loop ends only when Importa.IsBusy turns False; if the job never stops, this click
        ' never returns.
        If ImportaAttivo = True Then
            CodaPausata = True
            ImportaAttivo = False
            lChiudiImporta = True
            While Importa.IsBusy = True
                My.Application.DoEvents()
                lChiudiImporta = True
                Importa.CancelAsync()
                Thread.Sleep(20)


            End While
            ' FileInStampa is forced False once the import has stopped, so the busy check at the
            ' top no longer blocks later clicks. DataOraImporta records when the stop happened.
            FileInStampa = False
            DataOraImporta = Date.Now

        End If

        ' The texts of Label1, Label2 and Label327 are copied before the form is hidden. Nothing
        ' in this file reads them back.
        SalvaLabel1 = Label1.Text
        SalvaLabel2 = Label2.Text
        SalvaLabel327 = Label327.Text


        ' CommType picks the channel to close: 1 is the serial port, 2 is UDP, and 3 or 4 is the
        ' TCP stream. Any other value closes nothing. Close errors are swallowed so the switch
        ' always goes on.
        If CommType = 1 Then
            Try
                If SerialPort1.IsOpen = True Then SerialPort1.Close()
            Catch ex As Exception

            End Try
        ElseIf CommType = 2 Then

            ' The UDP listener gets ChiudiServizioUDP and CancelAsync repeatedly until ServerUDP
            ' stops. The cursor is then reset and the receive client is closed.
            If ServizioUDPattivo = True Then
                If ServerUDP.IsBusy = True Then
                    While ServerUDP.IsBusy = True
                        My.Application.DoEvents()
                        ChiudiServizioUDP = True
                        ServerUDP.CancelAsync()
                        Thread.Sleep(20)
                    End While
                    Me.Cursor = Cursors.Default
                End If
                ServizioUDPattivo = False
            End If

            Try
                RXUdpClient.Close()
            Catch ex As Exception

            End Try
        ElseIf CommType = 3 Or CommType = 4 Then ' IP O RETE
            ' ServizioTCPattivo is cleared first. If netstream.Close throws, client1.Close is
            ' skipped, because both calls share one Try.
            ServizioTCPattivo = False
            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception

            End Try
        End If

        RestartComunicazione = False

        ' With ModelloNewFW False the Configurazione form opens; with True, ConfigurazioneN opens.
        If ModelloNewFW = False Then
            Configurazione.Show()
        Else
            ConfigurazioneN.Show()
        End If

        ' Main is hidden, not closed. Panel24 is cleared afterwards so the wait message is gone
        ' when Main is shown again.
        Me.Hide()

        Panel24.Visible = False
    End Sub

    ''' <summary>
    ''' Runs the same shutdown and opening of UsoComeECR as Button208's confirmed path. It has no
    ''' connection or busy check, no highlight and no confirmation, so any such checks are left to
    ''' the caller.
    ''' </summary>
    Private Sub VaiUsocomeECR()

        Label223.Text = "Avvio apertura finestra Uso come ECR. Attendere..."
        Panel24.Visible = True

        Timer_Check.Enabled = False

        If ImportaAttivo = True Then
            CodaPausata = True
            ImportaAttivo = False
            lChiudiImporta = True
            While Importa.IsBusy = True
                My.Application.DoEvents()
                lChiudiImporta = True
                Importa.CancelAsync()
                Thread.Sleep(20)


            End While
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
                    While ServerUDP.IsBusy = True
                        My.Application.DoEvents()
                        ChiudiServizioUDP = True
                        ServerUDP.CancelAsync()
                        Thread.Sleep(20)
                    End While
                    Me.Cursor = Cursors.Default
                End If
                ServizioUDPattivo = False
            End If

            Try
                RXUdpClient.Close()
            Catch ex As Exception

            End Try
        ElseIf CommType = 3 Or CommType = 4 Then ' IP O RETE
            ServizioTCPattivo = False
            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception

            End Try
        End If

        RestartComunicazione = False

        UsoComeECR.Show()

        Me.Hide()

        Panel24.Visible = False


    End Sub

    ''' <summary>
    ''' Button208 checks the connection before the busy flags. On new-firmware models it never
    ''' pauses anything. On other models it confirms and then opens UsoComeECR.
    ''' </summary>
    Private Sub Button208_Click(sender As System.Object, e As System.EventArgs) Handles Button208.Click
        Dim mRisp As MsgBoxResult
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        If StampanteConnessa = False Then 'scrivo un errore
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", vbCritical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        'controllo prima se c'e' in atto una richiesta dati verso la stampante o in stampa
        If RichiestaDatiInCorso = True Then

            Exit Sub
        Else
            If FileInStampa = True Then

                Exit Sub
            End If
        End If

        TastoSelo = 8
        SettaColoreTasti()

        ChiudiPannelliMain()

        ' With ModelloNewFW True this block always exits, so the confirmation and shutdown below
        ' run only for other models. This method closes no channel before calling AvviaWEB.
        If ModelloNewFW = True Then
            ' On new-firmware models, only a model name containing "DCR" (any case) gets this
            ' warning and nothing more.
            If Modello.ToUpper.Contains("DCR") = True Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Funzione non utilizzabile su DCR RT!", vbCritical, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Exit Sub
            Else
                AvviaWEB()
                Exit Sub
            End If
        End If


        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' Uses the same Yes/No dialog with No as the default; 7 means No. The message names the
        ' Uso come ECR window.
        mRisp = MsgBox("ATTENZIONE!! Il server di stampa verrà pausato! Se si decide di proseguire, il server sarà riavviato alla chiusura della finestra Uso come ECR. Si vuole proseguire?", 4 + 256 + 48, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If mRisp = 7 Then
            TastoSelo = 0
            SettaColoreTasti()
            Exit Sub
        End If

        Label223.Text = "Avvio apertura finestra Uso come ECR. Attendere..."
        Panel24.Visible = True

        ' From here on, the steps repeat the shutdown in Button207_Click: timer, import, saved
        ' labels, CommType channel, RestartComunicazione.
        Timer_Check.Enabled = False

        If ImportaAttivo = True Then
            CodaPausata = True
            ImportaAttivo = False
            lChiudiImporta = True
            While Importa.IsBusy = True
                My.Application.DoEvents()
                lChiudiImporta = True
                Importa.CancelAsync()
                Thread.Sleep(20)


            End While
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
                    While ServerUDP.IsBusy = True
                        My.Application.DoEvents()
                        ChiudiServizioUDP = True
                        ServerUDP.CancelAsync()
                        Thread.Sleep(20)
                    End While
                    Me.Cursor = Cursors.Default
                End If
                ServizioUDPattivo = False
            End If

            Try
                RXUdpClient.Close()
            Catch ex As Exception

            End Try
        ElseIf CommType = 3 Or CommType = 4 Then ' IP O RETE
            ServizioTCPattivo = False
            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception

            End Try
        End If

        RestartComunicazione = False

        ' UsoComeECR is shown before Main hides, and Panel24 is cleared last.
        UsoComeECR.Show()

        Me.Hide()

        Panel24.Visible = False

    End Sub

#Region "Sub Necessarie"

    ''' <summary>
    ''' Disables and hides Panel24, Panel211 to Panel217, Panel222 and Panel4. Panel210 is not
    ''' touched here. Button803 also calls this to dismiss the password panel.
    ''' </summary>
    Private Sub ChiudiPannelliMain()

        Panel24.Visible = False

        Panel211.Enabled = False
        Panel211.Visible = False


        Panel212.Enabled = False
        Panel212.Visible = False


        Panel213.Enabled = False
        Panel213.Visible = False

        Panel214.Enabled = False
        Panel214.Visible = False

        Panel215.Enabled = False
        Panel215.Visible = False

        Panel216.Enabled = False
        Panel216.Visible = False

        Panel217.Enabled = False
        Panel217.Visible = False

        Panel222.Enabled = False
        Panel222.Visible = False

        Panel4.Enabled = False
        Panel4.Visible = False

    End Sub

    ''' <summary>
    ''' Resets Button201 to Button212 and Button215 to the dark background with blue text. It then
    ''' highlights the button given by TastoSelo: 1 to 12 select Button201 to Button212 and 13
    ''' selects Button215. For example, TastoSelo = 7 turns Button207 light gray with black text.
    ''' Any other value, 0 included, leaves every button unhighlighted.
    ''' </summary>
    Private Sub SettaColoreTasti()

        Button201.BackColor = Color.FromArgb(60, 60, 59)
        Button201.ForeColor = Color.FromArgb(54, 169, 225)

        Button202.BackColor = Color.FromArgb(60, 60, 59)
        Button202.ForeColor = Color.FromArgb(54, 169, 225)

        Button203.BackColor = Color.FromArgb(60, 60, 59)
        Button203.ForeColor = Color.FromArgb(54, 169, 225)

        Button204.BackColor = Color.FromArgb(60, 60, 59)
        Button204.ForeColor = Color.FromArgb(54, 169, 225)

        Button205.BackColor = Color.FromArgb(60, 60, 59)
        Button205.ForeColor = Color.FromArgb(54, 169, 225)

        Button206.BackColor = Color.FromArgb(60, 60, 59)
        Button206.ForeColor = Color.FromArgb(54, 169, 225)

        Button207.BackColor = Color.FromArgb(60, 60, 59)
        Button207.ForeColor = Color.FromArgb(54, 169, 225)

        Button208.BackColor = Color.FromArgb(60, 60, 59)
        Button208.ForeColor = Color.FromArgb(54, 169, 225)

        Button209.BackColor = Color.FromArgb(60, 60, 59)
        Button209.ForeColor = Color.FromArgb(54, 169, 225)

        Button210.BackColor = Color.FromArgb(60, 60, 59)
        Button210.ForeColor = Color.FromArgb(54, 169, 225)

        Button211.BackColor = Color.FromArgb(60, 60, 59)
        Button211.ForeColor = Color.FromArgb(54, 169, 225)

        Button212.BackColor = Color.FromArgb(60, 60, 59)
        Button212.ForeColor = Color.FromArgb(54, 169, 225)

        Button215.BackColor = Color.FromArgb(60, 60, 59)
        Button215.ForeColor = Color.FromArgb(54, 169, 225)


        If TastoSelo = 1 Then
            Button201.BackColor = Color.LightGray
            Button201.ForeColor = Color.Black
        ElseIf TastoSelo = 2 Then
            Button202.BackColor = Color.LightGray
            Button202.ForeColor = Color.Black
        ElseIf TastoSelo = 3 Then
            Button203.BackColor = Color.LightGray
            Button203.ForeColor = Color.Black
        ElseIf TastoSelo = 4 Then
            Button204.BackColor = Color.LightGray
            Button204.ForeColor = Color.Black
        ElseIf TastoSelo = 5 Then
            Button205.BackColor = Color.LightGray
            Button205.ForeColor = Color.Black
        ElseIf TastoSelo = 6 Then
            Button206.BackColor = Color.LightGray
            Button206.ForeColor = Color.Black
        ElseIf TastoSelo = 7 Then
            Button207.BackColor = Color.LightGray
            Button207.ForeColor = Color.Black
        ElseIf TastoSelo = 8 Then
            Button208.BackColor = Color.LightGray
            Button208.ForeColor = Color.Black
        ElseIf TastoSelo = 9 Then
            Button209.BackColor = Color.LightGray
            Button209.ForeColor = Color.Black
        ElseIf TastoSelo = 10 Then
            Button210.BackColor = Color.LightGray
            Button210.ForeColor = Color.Black
        ElseIf TastoSelo = 11 Then
            Button211.BackColor = Color.LightGray
            Button211.ForeColor = Color.Black
        ElseIf TastoSelo = 12 Then
            Button212.BackColor = Color.LightGray
            Button212.ForeColor = Color.Black
        ElseIf TastoSelo = 13 Then
            Button215.BackColor = Color.LightGray
            Button215.ForeColor = Color.Black

        End If


    End Sub

#End Region


    ''' <summary>
    ''' Opens the Tecnico window. It checks for busy work but not for a connection. If no technician
    ''' is logged in, it shows the password panel instead.
    ''' </summary>
    Private Sub Button212_Click(sender As System.Object, e As System.EventArgs) Handles Button212.Click
        Dim mRisp As MsgBoxResult
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        'controllo prima se c'e' in atto una richiesta dati verso la stampante o in stampa
        If RichiestaDatiInCorso = True Then

            Exit Sub
        Else
            If FileInStampa = True Then


                Exit Sub
            End If
        End If


        TastoSelo = 12
        SettaColoreTasti()

        ChiudiPannelliMain()

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        mRisp = MsgBox("ATTENZIONE!! Il server di stampa verrà pausato! Se si decide di proseguire, il server sarà riavviato alla chiusura della finestra Pannello del Tecnico. Si vuole proseguire?", 4 + 256 + 48, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If mRisp = 7 Then
            TastoSelo = 0
            SettaColoreTasti()
            Exit Sub
        End If

        ' Without a login, only the password panel opens and nothing is paused yet. Button802 does
        ' the shutdown once the right password is entered. TastoSelo stays at 12 while the panel
        ' is open.
        If TecnicoLoggato = False Then
            TextBox801.Text = ""

            Panel210.Enabled = True
            Panel210.Visible = True

            Panel222.Enabled = True
            Panel222.Visible = True

            TextBox801.Focus()


        Else 'vado direttamente nel pannello del tecnico


            ' An already logged-in technician goes straight through the shared shutdown.
            Timer_Check.Enabled = False
            If ImportaAttivo = True Then
                CodaPausata = True
                ImportaAttivo = False
                lChiudiImporta = True
                While Importa.IsBusy = True
                    My.Application.DoEvents()
                    lChiudiImporta = True
                    Importa.CancelAsync()
                    Thread.Sleep(20)


                End While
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
                        While ServerUDP.IsBusy = True
                            My.Application.DoEvents()
                            ChiudiServizioUDP = True
                            ServerUDP.CancelAsync()
                            Thread.Sleep(20)
                        End While
                        Me.Cursor = Cursors.Default
                    End If
                    ServizioUDPattivo = False
                End If

                Try
                    RXUdpClient.Close()
                Catch ex As Exception

                End Try
            ElseIf CommType = 3 Or CommType = 4 Then ' IP O RETE
                ServizioTCPattivo = False
                Try
                    netstream.Close()
                    client1.Close()
                Catch ex As Exception

                End Try
            End If

            ' Beyond the shared steps, this path also clears AttivazioniCambiate and sets
            ' RicaricaIVARepartiPagamenti before Tecnico is shown.
            AttivazioniCambiate = False
            RestartComunicazione = False
            RicaricaIVARepartiPagamenti = True
            Tecnico.Show()

            Me.Hide()

        End If
    End Sub

    ''' <summary>
    ''' Cancels the password panel and clears TecnicoLoggato. It does not call SettaColoreTasti, so
    ''' Button212 stays highlighted.
    ''' </summary>
    Private Sub Button803_Click(sender As System.Object, e As System.EventArgs) Handles Button803.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        TecnicoLoggato = False
        ChiudiPannelliMain()

    End Sub

    ''' <summary>
    ''' Compares the typed password with PassTecnico after trimming both sides. For example, " abc "
    ''' matches "abc".
    ''' </summary>
    Private Sub Button802_Click(sender As System.Object, e As System.EventArgs) Handles Button802.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        If PassTecnico.Trim = TextBox801.Text.Trim Then
            ' TecnicoLoggato stays True, so later Button212 clicks skip the password until
            ' Button803 clears it.
            TecnicoLoggato = True


            Timer_Check.Enabled = False
            If ImportaAttivo = True Then
                CodaPausata = True
                ImportaAttivo = False
                lChiudiImporta = True
                While Importa.IsBusy = True
                    My.Application.DoEvents()
                    lChiudiImporta = True
                    Importa.CancelAsync()
                    Thread.Sleep(20)


                End While
                FileInStampa = False
                DataOraImporta = Date.Now

            End If
            ' The panels are closed after the import has stopped. This also hides Panel222, which
            ' holds the password entry.
            ChiudiPannelliMain()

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
                        While ServerUDP.IsBusy = True
                            My.Application.DoEvents()
                            ChiudiServizioUDP = True
                            ServerUDP.CancelAsync()
                            Thread.Sleep(20)
                        End While
                        Me.Cursor = Cursors.Default
                    End If
                    ServizioUDPattivo = False
                End If

                Try
                    RXUdpClient.Close()
                Catch ex As Exception

                End Try
            ElseIf CommType = 3 Or CommType = 4 Then ' IP O RETE
                ServizioTCPattivo = False
                Try
                    netstream.Close()
                    client1.Close()
                Catch ex As Exception

                End Try
            End If

            AttivazioniCambiate = False
            RestartComunicazione = False
            RicaricaIVARepartiPagamenti = True
            Tecnico.Show()

            Me.Hide()

        Else

            ' A wrong password leaves the panel open and TecnicoLoggato unchanged, and returns
            ' focus to the text box for another try.
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Password non corretta!", vbExclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox801.Focus()

        End If


    End Sub

    ''' <summary>
    ''' Only clears ListBox1 and ListBox4. Nothing is paused or closed.
    ''' </summary>
    Private Sub Button131_Click(sender As System.Object, e As System.EventArgs) Handles Button131.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        ListBox1.Items.Clear()
        ListBox4.Items.Clear()

    End Sub


End Class
