' Adds four technician buttons to the Tecnico form, and each one talks to the fiscal printer over
' the channel that CommType selects (1 InviaUnoRS232, 2 InviaUnoUDP, 3 InviaUnoTCP, 4
' InviaUnoTCP_DCR). The result code is taken from the first two characters of RitornaCom. Around
' each exchange LockKey is set, the display keys are disabled and Timer2 is stopped; every exit
' then clears the lock and restarts Timer2 at 200 ms, except when Button403_Click opens Panel307,
' which leaves them held. TastoSeloTec records the active button (3 to 6), and SettaColoreTastiTec
' follows every change to it. Button403_Click prepares the configuration-send panel from a chosen
' folder, Button404 and Button405 send single commands, and Button406 loads VAT rates, departments
' and payments into shared arrays before it opens the receipt simulator.
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enabled and shown at the end of Button406_Click, after the simulator counter has been reset.
    ''' </summary>
    Friend WithEvents Panel302 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Filtered to files named exactly Configurazione.txt, so picking that file is how the user
    ''' chooses the configuration folder.
    ''' </summary>
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    ''' <summary>
    ''' Set to 2 when Button403_Click prepares Panel307 and captions Button18 "INVIA
    ''' CONFIGURAZIONE".
    ''' </summary>
    Dim Button18sele As Integer

    ''' <summary>
    ''' Reset to False each time Button406_Click starts and set to True only when a printer query
    ''' fails, so a load that was skipped because it had already been done keeps it False.
    ''' </summary>
    Dim VediSoloScontrini As Boolean
    ''' <summary>
    ''' Forced to False for ModelloNewFW models and otherwise set by CheckFTPpresente. When it is
    ''' True on a serial link or a HELIOS model, the logo/grid option is switched off.
    ''' </summary>
    Dim FTPpresente As Boolean

    ''' <summary>
    ''' Lets the technician pick a saved configuration. An RT XML 6 file leads only to keyboard and
    ''' Ethernet restore prompts; any other file leads to the send panel, with options that depend
    ''' on which files sit beside it.
    ''' </summary>
    Private Sub Button403_Click(sender As Object, e As EventArgs) Handles Button403.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ChiudiPannelliTec()
        TastoSeloTec = 3
        SettaColoreTastiTec()

        ' The printer check comes before the LockKey test, so a disconnected printer is reported
        ' even while another operation holds the lock.
        If StampanteConnessa = False Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampante non connessa!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTec = 0
            SettaColoreTastiTec()
            Exit Sub
        End If

        If LockKey = True Then
            TastoSeloTec = 0
            SettaColoreTastiTec()
            Exit Sub
        End If
        ' From here LockKey stays True. Every exit below must clear it, re-enable the display keys
        ' and restart Timer2, as the cancel and RT XML 6 branches do.
        DisabilitaTastiDisplay()
        LockKey = True
        Timer2.Enabled = False

        Dim PathFileConfig As String = ""

        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "File configurazione (Configurazione.txt)|Configurazione.txt"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            PathFileConfig = OpenFileDialog1.FileName
        End If

        ' A cancelled dialog leaves PathFileConfig empty, so everything locked above is undone
        ' before returning.
        If PathFileConfig.Length = 0 Then
            LockKey = False
            TastoSeloTec = 0
            SettaColoreTastiTec()
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
        End If

        Dim FileVisual As String = ""

        Dim rd As System.IO.StreamReader
        Dim e2 As Exception

        Dim ColI As Integer = 0

        ' ReadToEnd consumes the whole stream, so the loop body runs at most once. Any read error
        ' is swallowed and FileVisual stays empty, which sends the flow straight to the send
        ' panel.
        Try
            rd = New System.IO.StreamReader(PathFileConfig)
            Do Until rd.EndOfStream = True
                FileVisual = rd.ReadToEnd
            Loop
            rd.Close()
        Catch e2
        Finally
            ' rd is Nothing here only when the StreamReader constructor threw.
            If rd Is Nothing = False Then
                rd.Dispose()
            End If
        End Try

        Dim PathDirectory As String = System.IO.Path.GetDirectoryName(PathFileConfig)
        ' Set before the branch so that the restore routines and the send panel both work on the
        ' folder of the chosen file.
        PathSalvaFileConfigurazioni = PathDirectory

        ' Files of 14 characters or fewer, including one that could not be read, skip this test
        ' and go on to the send panel. A longer file without "TELRERIO", in any letter case, is
        ' handled as an RT XML 6 configuration.
        If FileVisual.Length > 14 Then
            ' The search is on the upper-cased text, so content holding "TelReRio" gives an index
            ' of 0 or more and continues to the send panel; only -1 takes the RT XML 6 branch.
            ColI = FileVisual.ToUpper.IndexOf("TELRERIO")
            If ColI = -1 Then
                'RIPRISTINA TASTIERA E PARAETHERNET

                Dim ModelloDaRipristinare As Boolean = False
                Dim PathDirectoryTMP As String = System.IO.Path.GetDirectoryName(PathFileConfig)
                ' The keyboard restore is offered only when Configurazione_Tastiera.TXT sits next
                ' to the chosen file. The Ethernet restore is offered in both cases, and each sits
                ' behind its own Yes/No prompt that defaults to No.
                If System.IO.File.Exists(PathDirectoryTMP & "\Configurazione_Tastiera.TXT") = True Then

                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
                    Dim MsgR As MsgBoxResult = MsgBox("ATTENZIONE!! Il file di configurazione selezionato è riferito ad una stampante RT XML 6! E' possibile solo avviare il ripristino della configurazione della TASTIERA e dei parametri Ethernet. Si vuole ripristinare la configurazione della TASTIERA?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Richiesta di Conferma")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    ' Answering No here skips only the keyboard restore; the Ethernet question is
                    ' still asked.
                    If MsgR = MsgBoxResult.Yes Then
                        PathSalvaFileConfigurazioni = PathDirectoryTMP
                        RipristinaTastieraDaXML6()
                    End If

                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
                    MsgR = MsgBox("ATTENZIONE!! Si ricorda il ripristino dei parametri Ethernet può causare la perdita di connessione con l'app telreRio! Si vuole ripristinare i parametri Ethernet?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Richiesta di Conferma")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    If MsgR = MsgBoxResult.Yes Then
                        PathSalvaFileConfigurazioni = PathDirectory
                        RipristinaParaEthernet()
                    End If
                Else

                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
                    Dim MsgR As MsgBoxResult = MsgBox("ATTENZIONE!! Il file di configurazione selezionato è riferito ad una stampante RT XML 6! E' possibile solo avviare il ripristino dei parametri Ethernet. Si ricorda il ripristino dei parametri Ethernet può causare la perdita di connessione con l'app telreRio. Si vuole ripristinare la configurazione dei parametri Ethernet?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Richiesta di Conferma")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    If MsgR = MsgBoxResult.Yes Then
                        PathSalvaFileConfigurazioni = PathDirectory
                        RipristinaParaEthernet()
                    End If

                End If

                ' Both RT XML 6 branches end here and release the lock without ever opening the
                ' send panel.
                TastoSeloTec = 0
                SettaColoreTastiTec()
                LockKey = False
                AbilitaTastiDisplay()
                Timer2.Interval = 200
                Timer2.Enabled = True
                Exit Sub
            End If
        End If

        ' Presence flags taken from files in the same folder as Configurazione.txt decide which of
        ' the three send options can be ticked.
        Dim TasturaPresente As Boolean = False
        Dim VenditaPresente As Boolean = False

        If System.IO.File.Exists(PathDirectory & "\Configurazione_Vendita.TXT") = True Then
            VenditaPresente = True
        End If

        If System.IO.File.Exists(PathDirectory & "\Configurazione_Tastiera.TXT") = True Then
            TasturaPresente = True
        End If


        ' Any one of BMP01 to BMP09 is enough; for example, a folder holding only BMP05.BMP sets
        ' the flag.
        Dim GriglieLoghiPresente As Boolean = False
        If System.IO.File.Exists(PathDirectory & "\BMP01.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP02.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP03.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP04.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP05.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP06.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP07.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP08.BMP") = True Then
            GriglieLoghiPresente = True
        End If
        If System.IO.File.Exists(PathDirectory & "\BMP09.BMP") = True Then
            GriglieLoghiPresente = True
        End If


        Label64.Text = "Invio Configurazione a Stampante"
        Button18.Text = "INVIA CONFIGURAZIONE"
        If ModelloNewFW = True Then
            FTPpresente = False
        Else
            CheckFTPpresente()
        End If

        ' Each option starts checked and enabled, then is unchecked and disabled when its source
        ' file is missing. CheckBox13 is also disabled when FTPpresente is True and either
        ' CommType is 1 or the model name contains HELIOS in any letter case.
        CheckBox13.Checked = True
        CheckBox13.Enabled = True
        If GriglieLoghiPresente = False Then
            CheckBox13.Checked = False
            CheckBox13.Enabled = False
        Else
            If FTPpresente = True Then
                If CommType = 1 Or Modello.ToUpper.Contains("HELIOS") = True Then
                    CheckBox13.Checked = False
                    CheckBox13.Enabled = False
                End If
            End If
        End If
        CheckBox14.Checked = True
        CheckBox14.Enabled = True
        If TasturaPresente = False Then
            CheckBox14.Checked = False
            CheckBox14.Enabled = False
        End If
        CheckBox15.Checked = True
        CheckBox15.Enabled = True
        If VenditaPresente = False Then
            CheckBox15.Checked = False
            CheckBox15.Enabled = False
        End If

        ' Reassigned with the same folder that was computed right after the file was read.
        PathSalvaFileConfigurazioni = PathDirectory

        ' This path returns without clearing LockKey or restarting Timer2, so both stay held while
        ' Panel307 is shown.
        Button18sele = 2

        Panel307.Visible = True
        Panel307.Enabled = True
    End Sub

    ''' <summary>
    ''' After confirmation, sends the daily-closure command "x/7///" and reports the outcome
    ''' according to the reply code.
    ''' </summary>
    Private Sub Button404_Click(sender As Object, e As EventArgs) Handles Button404.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' LockKey is tested before any panel or colour change, so a press while locked only plays
        ' the click.
        If LockKey = True Then Exit Sub

        ChiudiPannelliTec()
        TastoSeloTec = 4
        SettaColoreTastiTec()

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim MsgR As MsgBoxResult = MsgBox("ATTENZIONE!! Si conferma l'invio alla stampante del comando di Chiusura giornaliera?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        ' The box offers only Yes and No, so anything other than No goes ahead with the command.
        If MsgR = MsgBoxResult.No Then
            TastoSeloTec = 0
            SettaColoreTastiTec()
            Exit Sub
        End If

        DisabilitaTastiDisplay()
        ' DoEvents lets the disabled keys repaint before the blocking send starts.
        My.Application.DoEvents()
        LockKey = True
        Timer2.Enabled = False

        ' A CommType outside 1 to 4 leaves Con False, which lands in the failure branch below.
        Dim Con As Boolean = False
        If CommType = 1 Then
            Con = InviaUnoRS232("x/7///")
        ElseIf CommType = 2 Then
            Con = InviaUnoUDP("x/7///")
        ElseIf CommType = 3 Then
            Con = InviaUnoTCP("x/7///")
        ElseIf CommType = 4 Then
            Con = InviaUnoTCP_DCR("x/7///")
        End If

        ' At least two characters are needed because the code is the first two. For example, a
        ' reply starting "00" is success and one starting "14" means a fiscal document is still
        ' open.
        If Con = False OrElse RitornaCom.Length < 2 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Scrittura nuovo numero Fattura non riuscita!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            ChiudiPannelliTec()
            TastoSeloTec = 0
            SettaColoreTastiTec()
            LockKey = False
            AbilitaTastiDisplay()
            Timer2.Interval = 200
            Timer2.Enabled = True
            Exit Sub
        End If

        Dim Codice As String = RitornaCom.Substring(0, 2)
        If Codice = "00" Then  'tutto OK
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Invio Chiusura giornaliera eseguito con successo!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        ElseIf Codice = "14" Then

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Chiusura giornaliera non eseguita! Documento fiscale aperto ! Chiudere prima il documento fiscale.", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

        Else

            ' For any other code, DammiPostaction is called with that code, and the message then
            ' shows MsgCodice and MsgDescrizione as they stand after the call.
            DammiPostaction(Codice) 'Vedo cosa c'è nel campo dati

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Chiusura giornaliera non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione, MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

        End If

        ' Unlike the failure branch, this path keeps TastoSeloTec at 4, so the closure button
        ' stays selected after the result box.
        LockKey = False

        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' After confirmation, sends "x/1///" to print the sold totals. Every reply other than code 00,
    ''' including a send failure, gives the same message with no code detail.
    ''' </summary>
    Private Sub Button405_Click(sender As Object, e As EventArgs) Handles Button405.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub

        ChiudiPannelliTec()
        TastoSeloTec = 5
        SettaColoreTastiTec()

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim MsgR As MsgBoxResult = MsgBox("ATTENZIONE!! Si conferma l'invio alla stampante del comando di Stampa dei Totali Venduto?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If MsgR = MsgBoxResult.No Then
            TastoSeloTec = 0
            SettaColoreTastiTec()
            Exit Sub
        End If

        DisabilitaTastiDisplay()
        My.Application.DoEvents()
        LockKey = True
        Timer2.Enabled = False

        Dim Con As Boolean = False
        If CommType = 1 Then
            Con = InviaUnoRS232("x/1///")
        ElseIf CommType = 2 Then
            Con = InviaUnoUDP("x/1///")
        ElseIf CommType = 3 Then
            Con = InviaUnoTCP("x/1///")
        ElseIf CommType = 4 Then
            Con = InviaUnoTCP_DCR("x/1///")
        End If

        ' OrElse evaluates left to right, so the length is checked before Substring and a short
        ' reply cannot throw.
        If Con = False OrElse RitornaCom.Length < 2 OrElse RitornaCom.Substring(0, 2) <> "00" Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Stampa dei Totali Venduto non riuscita!", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

        LockKey = False

        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True

    End Sub


    ''' <summary>
    ''' Loads the VAT, department and payment tables from the printer when
    ''' RicaricaIVARepartiPagamenti is set, then opens the receipt simulator. Success clears the
    ''' flag so that later presses skip the queries; failure leaves it set, so the next press tries
    ''' again.
    ''' </summary>
    Private Sub Button406_Click(sender As Object, e As EventArgs) Handles Button406.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub

        ChiudiPannelliTec()
        TastoSeloTec = 6
        SettaColoreTastiTec()

        DisabilitaTastiDisplay()
        Timer2.Enabled = False
        VediSoloScontrini = False

        LockKey = True
        ' When the flag is already False, control jumps straight to FineCarica with
        ' VediSoloScontrini False.
        If RicaricaIVARepartiPagamenti = True Then

            Me.Cursor = Cursors.WaitCursor
            Label242.Text = "Aggiornamento Aliquote IVA, Reparti, Pagamenti per test scontrini..."
            Panel28.Visible = True
            My.Application.DoEvents()

            Dim Con As Boolean = False
            Dim RispostaCom As String = ""
            Dim CodiceCom As String = ""
            Dim NRitentiCom As Integer = 10

            Dim i As Integer = 0

            Dim Tipopgt As String = ""
            Dim TipopgtDet As String = ""

            Dim RitornoValueAliqIVA As Integer = 0
            Dim RitornoValueReparto As Integer = 0

            Dim Pagat As String = ""

            Dim Dati5() As String
            Dim Dati15() As String
            Dim Dati5B() As String

            ' Older firmware uses 5 rates in aAliqIVA; newer firmware uses 12 rates in aAliIVA and
            ' 12 natures in aIVAnat. Both sets are zeroed first so that no values from an earlier
            ' load survive.
            For i = 0 To 4
                aAliqIVA(i) = 0
            Next

            For i = 0 To 11
                aAliIVA(i) = 0
                aIVAnat(i) = 0
            Next

            ' All three queries use the same retry pattern: reply code 1A is resent after 50 ms.
            ' NRitentiCom starts at 10 and is tested before each decrement, so there are up to 11
            ' sends, and an 11th consecutive 1A goes to HaErrore. A send failure or an empty reply
            ' fails at once; any other code ends the loop and must be 00.
            Do
                Con = False
                If CommType = 1 Then
                    Con = InviaUnoRS232("e/")
                ElseIf CommType = 2 Then
                    Con = InviaUnoUDP("e/")
                ElseIf CommType = 3 Then
                    Con = InviaUnoTCP("e/")
                ElseIf CommType = 4 Then
                    Con = InviaUnoTCP_DCR("e/")
                End If
                If Con = False Then GoTo HaErrore
                RispostaCom = RitornaCom
                If RispostaCom.Length = 0 Then GoTo HaErrore
                CodiceCom = RispostaCom.Substring(0, 2)
                If CodiceCom <> "1A" Then Exit Do
                If NRitentiCom = 0 Then GoTo HaErrore
                NRitentiCom -= 1
                Threading.Thread.Sleep(50)
            Loop
            If CodiceCom <> "00" Then
                GoTo HaErrore
            End If

            ' The data fields begin after the first nine characters of the reply and are separated
            ' by "/".
            RispostaCom = RispostaCom.Substring(9)

            If ModelloNewFW = False Then
                ReDim Dati5(4)

                For i = 0 To 4
                    Dati5(i) = ""
                Next

                ' Split replaces the pre-sized array, so the reply itself must supply at least
                ' five fields.
                Dati5 = RispostaCom.Split("/")

                If Dati5(0).Trim.Length = 0 Then Dati5(0) = "0"
                If Dati5(1).Trim.Length = 0 Then Dati5(1) = "0"
                If Dati5(2).Trim.Length = 0 Then Dati5(2) = "0"
                If Dati5(3).Trim.Length = 0 Then Dati5(3) = "0"
                If Dati5(4).Trim.Length = 0 Then Dati5(4) = "0"
                ' ".00" is stripped so the text converts as an integer, for example "22.00"
                ' becomes "22" and then 22. A blank field was already set to "0".
                Dati5(0) = Dati5(0).Replace(".00", "")
                Dati5(1) = Dati5(1).Replace(".00", "")
                Dati5(2) = Dati5(2).Replace(".00", "")
                Dati5(3) = Dati5(3).Replace(".00", "")
                Dati5(4) = Dati5(4).Replace(".00", "")

                aAliqIVA(0) = Convert.ToInt32(Dati5(0))
                aAliqIVA(1) = Convert.ToInt32(Dati5(1))
                aAliqIVA(2) = Convert.ToInt32(Dati5(2))
                aAliqIVA(3) = Convert.ToInt32(Dati5(3))
                aAliqIVA(4) = Convert.ToInt32(Dati5(4))
            Else
                Dim AliqIVA As String = ""
                Dim Natura As String = ""
                ' In this reply, fields 0 to 11 hold the rates and fields 12 to 23 the natures of
                ' the same slots, so Tutte(3) and Tutte(15) both describe slot 3.
                Dim Tutte() As String = RispostaCom.Split("/")
                For i = 0 To 11
                    AliqIVA = Tutte(i).Trim
                    AliqIVA = AliqIVA.Replace(".00", "")
                    aAliIVA(i) = Convert.ToInt32(AliqIVA)
                    Natura = Tutte(i + 12).Trim
                    aIVAnat(i) = Natura
                Next
            End If

            ReDim Dati15(8)

            For i = 0 To 8
                Dati15(i) = ""
            Next

            ' Each of the 20 payments is queried with "{/n/", where n is 1-based, so i = 0 sends
            ' "{/1/". Field 0 is the description, field 4 the type code and field 8 the detail
            ' code.
            For i = 0 To 19
                NRitentiCom = 10
                aPagamTipo(i) = ""
                aPagamTipoDett(i) = ""
                aPagamDesc(i) = ""
                Do
                    Con = False
                    If CommType = 1 Then
                        Con = InviaUnoRS232("{" & "/" & (i + 1).ToString.Trim & "/")
                    ElseIf CommType = 2 Then
                        Con = InviaUnoUDP("{" & "/" & (i + 1).ToString.Trim & "/")
                    ElseIf CommType = 3 Then
                        Con = InviaUnoTCP("{" & "/" & (i + 1).ToString.Trim & "/")
                    ElseIf CommType = 4 Then
                        Con = InviaUnoTCP_DCR("{" & "/" & (i + 1).ToString.Trim & "/")
                    End If
                    If Con = False Then GoTo HaErrore
                    RispostaCom = RitornaCom
                    If RispostaCom.Length = 0 Then GoTo HaErrore
                    CodiceCom = RispostaCom.Substring(0, 2)
                    If CodiceCom <> "1A" Then Exit Do
                    If NRitentiCom = 0 Then GoTo HaErrore
                    NRitentiCom -= 1
                    Threading.Thread.Sleep(50)
                Loop
                If CodiceCom <> "00" Then
                    GoTo HaErrore
                End If
                RispostaCom = RispostaCom.Substring(9)
                Dati15 = RispostaCom.Split("/")
                Pagat = Dati15(0).Trim
                Tipopgt = Dati15(4).Trim
                ' Type 1 maps to PE, 2 to NR and 3 to SP; anything else, including a blank field,
                ' maps to PC.
                If Tipopgt = "1" Then
                    Tipopgt = "PE"
                ElseIf Tipopgt = "2" Then
                    Tipopgt = "NR"
                ElseIf Tipopgt = "3" Then
                    Tipopgt = "SP"
                Else
                    Tipopgt = "PC"
                End If

                TipopgtDet = Dati15(8).Trim
                If TipopgtDet = "0" Then
                    TipopgtDet = "SE"
                ElseIf TipopgtDet = "1" Then
                    ' Detail 1 is split by description: exactly "BUONO CELIACHIA", in any letter
                    ' case, gives TKC, and anything else gives TKT. Unknown detail codes give an
                    ' empty string.
                    If Pagat.ToUpper = "BUONO CELIACHIA" Then
                        TipopgtDet = "TKC"
                    Else
                        TipopgtDet = "TKT"
                    End If
                ElseIf TipopgtDet = "2" Then
                    TipopgtDet = "SF"
                ElseIf TipopgtDet = "3" Then
                    TipopgtDet = "SS"
                ElseIf TipopgtDet = "4" Then
                    TipopgtDet = "AL"
                Else
                    TipopgtDet = ""
                End If

                aPagamTipo(i) = Tipopgt
                aPagamTipoDett(i) = TipopgtDet
                aPagamDesc(i) = Pagat
                ' The loop runs upward, so when several payments match NR with SE (or NR with SF),
                ' the highest number is kept as text. With no match, the previous value is left as
                ' it was.
                If Tipopgt = "NR" And TipopgtDet = "SE" Then PagamentoNRservizi = (i + 1).ToString.Trim
                If Tipopgt = "NR" And TipopgtDet = "SF" Then PagamentoNRfatture = (i + 1).ToString.Trim
            Next

            ReDim Dati5B(13)

            For i = 0 To 13
                Dati5B(i) = ""
            Next

            ' Each of the 20 departments is queried with ":/n/". Field 1 is a 1-based slot into
            ' the rate table, so "2" reads index 1.
            For i = 0 To 19
                NRitentiCom = 10
                aRepIVA(i) = 0
                aRepNat(i) = 0
                aRepTip(i) = 0
                Do
                    Con = False
                    If CommType = 1 Then
                        Con = InviaUnoRS232(":" & "/" & (i + 1).ToString.Trim & "/")
                    ElseIf CommType = 2 Then
                        Con = InviaUnoUDP(":" & "/" & (i + 1).ToString.Trim & "/")
                    ElseIf CommType = 3 Then
                        Con = InviaUnoTCP(":" & "/" & (i + 1).ToString.Trim & "/")
                    ElseIf CommType = 4 Then
                        Con = InviaUnoTCP_DCR(":" & "/" & (i + 1).ToString.Trim & "/")
                    End If
                    If Con = False Then GoTo HaErrore
                    RispostaCom = RitornaCom
                    If RispostaCom.Length = 0 Then GoTo HaErrore
                    CodiceCom = RispostaCom.Substring(0, 2)
                    If CodiceCom <> "1A" Then Exit Do
                    If NRitentiCom = 0 Then GoTo HaErrore
                    NRitentiCom -= 1
                    Threading.Thread.Sleep(50)
                Loop
                If CodiceCom <> "00" Then
                    GoTo HaErrore
                End If
                RispostaCom = RispostaCom.Substring(9)
                Dati5B = RispostaCom.Split("/")

                If ModelloNewFW = False Then
                    RitornoValueReparto = Convert.ToInt16(Dati5B(1)) 'Numero reparto
                    ' For older firmware the rate comes from aAliqIVA and the nature straight from
                    ' field 11.
                    RitornoValueReparto = aAliqIVA(RitornoValueReparto - 1)
                    aRepIVA(i) = RitornoValueReparto
                    RitornoValueAliqIVA = Convert.ToInt16(Dati5B(11))
                    aRepNat(i) = RitornoValueAliqIVA
                    Dim StrOP As String = Dati5B(6)
                    aRepTip(i) = 0
                    ' The type code is the eighth character of field 6 when that field is exactly
                    ' 8 long, for example "00000003" gives 3. Any other length leaves 0.
                    If StrOP.Length = 8 Then
                        aRepTip(i) = Convert.ToInt16(StrOP.Substring(7, 1))
                    End If      '0=Vendita, 1=Sconto, 2=Storno, 3=Contanti, 4=Importi con contanti, 5=Vuoto
                Else
                    RitornoValueReparto = Convert.ToInt16(Dati5B(1)) 'Numero reparto
                    ' For newer firmware the nature is the aIVAnat entry for the slot plus one,
                    ' and the rate comes from aAliIVA. The type is read from the same eighth
                    ' character, but field 6 must be 9 long.
                    RitornoValueAliqIVA = aIVAnat(RitornoValueReparto - 1) + 1
                    aRepNat(i) = RitornoValueAliqIVA
                    RitornoValueReparto = aAliIVA(RitornoValueReparto - 1)
                    aRepIVA(i) = RitornoValueReparto

                    Dim StrOP As String = Dati5B(6)
                    aRepTip(i) = 0
                    If StrOP.Length = 9 Then
                        aRepTip(i) = Convert.ToInt16(StrOP.Substring(7, 1))
                    End If      '0=Vendita, 1=Sconto, 2=Storno, 3=Contanti, 4=Importi con contanti, 5=Vuoto
                End If
            Next

            'FINE
            RicaricaIVARepartiPagamenti = False

            ' This point is reached only when every query returned 00, which is why the reload
            ' flag was cleared just above.
            Label242.Text = ""
            Panel28.Visible = False
            Me.Cursor = Cursors.Default

        End If
        ' Skips the HaErrore block on both the success path and the no-reload path.
        GoTo FineCarica


' Reached by any send failure, empty reply or non-00 code, possibly with the tables only partly
' filled. VediSoloScontrini = True limits the simulator to sample receipts and their print
' commands, and RicaricaIVARepartiPagamenti stays True.
HaErrore:

        VediSoloScontrini = True

        Label242.Text = ""
        Panel28.Visible = False
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Errore nella richiesta Aliquote IVA, Reparti, Pagamenti! Sarà possibile solo visualizzare gli esempi di Scontrino e i relativi comandi per la stampa.", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()

' Both paths end here: the lock is released, Timer2 restarts, the receipt counter is reset to 1
' before SettaObjScontrino runs, and Panel302 is shown.
FineCarica:

        LockKey = False

        AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True

        'Carica Progressivo azzerato per Simulatore Scontrini
        ItemScontrino = 1
        SettaObjScontrino()

        Panel302.Enabled = True
        Panel302.Visible = True

    End Sub

End Class
