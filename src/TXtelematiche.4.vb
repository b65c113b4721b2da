Imports System.Xml
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel.Design
Imports BarcodeLib.Barcode
Imports BarcodeLib
Imports System.Drawing.Printing
Imports System.Text

Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each exit taken before the printer is contacted resets TastoSeloTX to 0 and calls
    ''' SettaColoreTastiTX again; the exits taken after the exchange starts leave TastoSeloTX at 1.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click

        ' Every sound in this handler plays only when BloccaAudio is False; each warning plays a
        ' clip, shows the modal MsgBox, then stops the clip so it does not outlast the dialog.
        If BloccaAudio = False Then

            My.Computer.Audio.Play(AppPath() & "\audio\click.wav")
        End If

        ' Set to 1 before SettaColoreTastiTX so the button shows as selected while the request
        ' runs.
        TastoSeloTX = 1

        SettaColoreTastiTX()

        'leggo se non c'è nessun Azzeramento in elenco

        If ListBox1.Items.Count = 0 Then

            If BloccaAudio = False Then

                My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            End If

            MsgBox("ATTENZIONE!! Nessun Azzeramento è presente nell'Elenco degli Azzeramenti Fiscali!", MsgBoxStyle.Exclamation, "Avviso")

            If BloccaAudio = False Then

                My.Computer.Audio.Stop()
            End If

            TastoSeloTX = 0

            SettaColoreTastiTX()

            DataGridView1.Focus()
            Exit Sub

        End If
        'verifico se esistono Azzeramenti con stati che vanno bene
        Dim ix As Integer = 0
        Dim StatoAZZ As String = ""

        Dim Contieni As Integer = 0
        Dim Azzeramento As String = ""
        Dim Progr_Azzeramento As String = ""
        Dim ProgrAzzSessione As String = ""

        ' Stops at the first row whose state is "0" or "1", so Contieni ends as 0 or 1. The bound
        ' comes from ListBox1 but the index reads ListBox3, so both lists must hold one entry per
        ' closing in the same order.
        For ix = 0 To ListBox1.Items.Count - 1

            StatoAZZ = ListBox3.Items(ix).ToString.Trim

            If StatoAZZ = "1" Or StatoAZZ = "0" Then

                Contieni += 1

                Exit For

            End If

        Next


        ' Reached when every listed closing has a state other than "0" or "1"; only those two
        ' states can be read by this handler.
        If Contieni = 0 Then

            If BloccaAudio = False Then

                My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            End If

            MsgBox("ATTENZIONE!! Nessun Azzeramento Fiscale con stato TRASMESSO e NON TRASMESSO è presente nell'Elenco degli Azzeramenti Fiscali!", MsgBoxStyle.Exclamation, "Avviso")

            If BloccaAudio = False Then

                My.Computer.Audio.Stop()
            End If

            TastoSeloTX = 0

            SettaColoreTastiTX()

            DataGridView1.Focus()

            Exit Sub

        End If

        ' vvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvvv
        ' verifico che non sia selezionata una riga errata che non è possibile trasmettere

        Dim r As Integer = DataGridView1.CurrentRow.Index

        ' The grid row index is used directly as an index into ListBox1, ListBox2 and ListBox3, so
        ' the grid rows and the three lists must stay aligned one to one.
        If r < 0 Then

            If BloccaAudio = False Then

                My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            End If

            MsgBox("ATTENZIONE!! Selezionare l'Azzeramento con stato TRASMESSO o NON TRASMESSO nell'Elenco degli Azzeramenti Fiscali!", MsgBoxStyle.Exclamation, "Avviso")

            If BloccaAudio = False Then

                My.Computer.Audio.Stop()
            End If

            TastoSeloTX = 0

            SettaColoreTastiTX()

            DataGridView1.Focus()

            Exit Sub

        End If


        ' Re-reads the state for the selected row, because the loop above only proved that some
        ' row qualifies, not that this one does.
        StatoAZZ = ListBox3.Items(r).ToString.Trim

        If StatoAZZ <> "0" And StatoAZZ <> "1" Then

            If BloccaAudio = False Then

                My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
            End If

            MsgBox("ATTENZIONE!! L'Azzeramento selezionato nell'Elenco deve essere con stato TRASMESSO o NON TRASMESSO!", MsgBoxStyle.Exclamation, "Avviso")

            If BloccaAudio = False Then

                My.Computer.Audio.Stop()
            End If

            TastoSeloTX = 0

            SettaColoreTastiTX()

            DataGridView1.Focus()

            Exit Sub

        End If

        ' ListBox1 holds the closing progressive. Parsing and re-formatting strips leading zeros,
        ' so "0012" becomes "12"; a non-numeric entry makes Convert.ToInt32 throw, and an empty
        ' entry is left empty.
        Progr_Azzeramento = ListBox1.Items(r).ToString.Trim

        If Progr_Azzeramento.Length > 0 Then

            Dim p_Az As Integer = Convert.ToInt32(Progr_Azzeramento)

            Progr_Azzeramento = p_Az.ToString.Trim

        End If

        ' ListBox2 holds the session progressive that addresses the closing in the old-firmware
        ' request.
        ProgrAzzSessione = ListBox2.Items(r).ToString.Trim

        'verifica della presenza della stringa ProgrAzzSessione
        'la controllo solo se il modello della stampante non è relativo al nuovo firmware
        If ModelloNewFW = False Then

            ' With the old firmware the session progressive must be exactly six characters; any
            ' other length aborts before the printer is contacted.
            If ProgrAzzSessione.Length <> 6 Then

                If BloccaAudio = False Then

                    My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                End If

                MsgBox("ATTENZIONE!! Operazione non possibile! Impossibile acquisire la Data di creazione dell'Azzeramento selezionato.", MsgBoxStyle.Exclamation, "Avviso")

                If BloccaAudio = False Then

                    My.Computer.Audio.Stop()
                End If

                TastoSeloTX = 0

                SettaColoreTastiTX()

                DataGridView1.Focus()

                Exit Sub

            End If

        End If

        Dim X_TX As String = ""

        Dim RESP_TX As String = ""

        Dim Progr_Azzeramento_S As String = ""

        'verifico che sia richiesta la trasmissione dell'Azzeramento attualmente selezionato e confermo la richiesta

        If BloccaAudio = False Then

            My.Computer.Audio.Play(AppPath() & "\audio\RICHIESTA CONFERMA.wav")
        End If

        ' DefaultButton2 makes No the default answer, so pressing Enter cancels the request.
        Dim Rispondi As MsgBoxResult = MsgBox("ATTENZIONE!! E' richiesta la lettura e il salvataggio del file XML dell'Azzeramento Fiscale " & Progr_Azzeramento & ". Si conferma la richiesta?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")

        If BloccaAudio = False Then

            My.Computer.Audio.Stop()
        End If


        ' Declining resets the button state without touching the printer or the folders.
        If Rispondi = MsgBoxResult.No Then

            TastoSeloTX = 0

            SettaColoreTastiTX()

            Exit Sub

        End If

        'se la directory non esiste la creo

        If Not Directory.Exists(AppPath() & "\Temp_RicAzz") Then

            ' Creation errors are swallowed; if the folder is still missing, the later write of
            ' TEMP.XML fails inside its own empty Catch.
            Try

                Directory.CreateDirectory(AppPath() & "\Temp_RicAzz")

            Catch ex As Exception

            End Try

        End If

        ' Per-device output folder named after Matricola, used by both save paths below; a failure
        ' to create it is ignored here and only shows when a save into it fails.
        If Not Directory.Exists(AppPath() & "\XML\" & Matricola) Then

            Try

                Directory.CreateDirectory(AppPath() & "\XML\" & Matricola)

            Catch ex As Exception

            End Try

        End If

        'blocco il mouse che non faccia danni e visualizzo l'avviso di scarico in corso nel Pannello a video

        Me.Cursor = Cursors.WaitCursor

        ' DoEvents lets the label and panel repaint before the blocking exchange starts.
        Label222.Text = "Lettura del file XML dell' Azzeramento " & Progr_Azzeramento & ". Attendere..."

        Panel23.Visible = True

        My.Application.DoEvents()

        ' These shared buffers are read after the request returns, so they are cleared first so
        ' that data from a previous transfer cannot be taken for this one.
        BufferCompleto = False

        RXbufferUDP = ""

        BufferXML = ""


        ' The new-firmware branch is empty, so execution goes on to the chunked command exchange
        ' after this If. Every path through the Else ends with Exit Sub, so that exchange runs
        ' only for the new firmware.
        If ModelloNewFW = True Then


        Else

            Dim SiRiceveFileXML As Boolean = False
            Dim PosizioneCarattere As Integer = 0
            Dim IniTrasmesso As Integer = 0
            Dim FineNonTrasmesso As String = ""
            Dim FineTrasmesso As Integer = 0
            Dim IniNonTrasmesso As String = ""
            Dim FineTX As String = ""
            Dim StopAzzeramento As Boolean = True
            Dim Esito_Elaborazione As Integer = 0
            Dim Esito_Param As String = ""

            SiRiceveFileXML = False

            If CommType = 2 Then

                ' The same session progressive is sent as both ends of the range, so exactly one
                ' record is requested. CommType 2 uses UDP, every other value TCP.
                SiRiceveFileXML = InviaLeggiXMLUDP("1/98/4/" & ProgrAzzSessione & "/" & ProgrAzzSessione & "/0/")

            Else

                SiRiceveFileXML = InviaLeggiXMLTCP("1/98/4/" & ProgrAzzSessione & "/" & ProgrAzzSessione & "/0/")


            End If


            ' On failure RispostaSingleCMD is matched against the printer status values to pick
            ' the message; any other non-empty code goes through DammiPostaction, whose results
            ' are read from MsgCodice and MsgDescrizione, and the generic text stays if that
            ' lookup throws.
            If SiRiceveFileXML = False Then

                Me.Cursor = Cursors.Default

                Label222.Text = ""

                Panel23.Visible = False

                Dim RispostaStampaDoc_TX As String = "ATTENZIONE!! Richiesta del file XML non riuscita! Si prega di riprovare..."

                If RispostaSingleCMD = "1A" Then

                    RispostaStampaDoc_TX = "ATTENZIONE!! Richiesta del file XML non riuscita! Stampante BUSY! Si prega di riprovare..."

                ElseIf RispostaSingleCMD = cPaperEnd Then

                    RispostaStampaDoc_TX = "ATTENZIONE!! Richiesta del file XML non riuscita! Stampante in FINE CARTA! Si prega di riprovare..."

                ElseIf RispostaSingleCMD = cSpoOpen Then

                    RispostaStampaDoc_TX = "ATTENZIONE!! Richiesta del file XML non riuscita! Stampante in SPORTELLO APERTO! Si prega di riprovare..."

                ElseIf RispostaSingleCMD = cSpoOpen Then

                    RispostaStampaDoc_TX = "ATTENZIONE!! Richiesta del file XML non riuscita! Stampante in SPORTELLO APERTO! Si prega di riprovare..."

                ElseIf RispostaSingleCMD = cDispNok Then

                    RispostaStampaDoc_TX = "ATTENZIONE!! Richiesta del file XML non riuscita! Stampante in DISPLAY DISCONNESSO! Si prega di riprovare..."

                ElseIf RispostaSingleCMD.Length > 0 Then

                    Try

                        DammiPostaction(RispostaSingleCMD)

                        RispostaStampaDoc_TX = "ATTENZIONE!! Richiesta del file XML non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare..."

                    Catch ex As Exception

                        RispostaStampaDoc_TX = "ATTENZIONE!! Richiesta del file XML non riuscita! Si prega di riprovare..."

                    End Try

                End If

                If BloccaAudio = False Then

                    My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                End If

                MsgBox(RispostaStampaDoc_TX, MsgBoxStyle.Exclamation, "Errore")

                If BloccaAudio = False Then

                    My.Computer.Audio.Stop()
                End If

                ' This exit leaves the TCP connection open, unlike the incomplete and empty cases
                ' below, which close it when CommType is 3.
                Exit Sub

            Else

                'se buffer non completo o vuoto, visualizzo messaggio di ATTENZIONE

                If BufferCompleto = False Then

                    Me.Cursor = Cursors.Default

                    Label222.Text = ""

                    Panel23.Visible = False

                    If BloccaAudio = False Then

                        My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                    End If

                    MsgBox("ATTENZIONE!! Ricezione non completa del file XML dell'Azzeramento richiesto alla stampante! Si prega riprovare...", MsgBoxStyle.Exclamation, "Errore")

                    If BloccaAudio = False Then

                        My.Computer.Audio.Stop()
                    End If

                    ' With CommType 3 the stream and client are closed and TCPIPattivo is cleared
                    ' after an incomplete read; close errors are ignored.
                    If CommType = 3 Then

                        TCPIPattivo = False

                        Try

                            netstream.Close()

                            client1.Close()

                        Catch ex As Exception

                        End Try

                    End If

                    Exit Sub

                End If

                ' A buffer holding only the <<ENDE>> marker is treated the same as an empty one.
                If BufferXML = "<<ENDE>>" Or BufferXML.Length = 0 Then

                    Me.Cursor = Cursors.Default

                    Label222.Text = ""

                    Panel23.Visible = False

                    If BloccaAudio = False Then

                        My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                    End If

                    MsgBox("ATTENZIONE!! Nessun dato ricevuto per l'azzeramento " & Progr_Azzeramento & "!", MsgBoxStyle.Exclamation, "Avviso")

                    If BloccaAudio = False Then

                        My.Computer.Audio.Stop()
                    End If

                    Me.Cursor = Cursors.Default

                    StopAzzeramento = False

                    If CommType = 3 Then

                        TCPIPattivo = False

                        Try

                            netstream.Close()

                            client1.Close()

                        Catch ex As Exception

                        End Try

                    End If

                    Exit Sub

                End If

                ' StopAzzeramento starts True and is set False only on a path that has already
                ' exited, so this block always runs here.
                If StopAzzeramento = True Then

                    'posso salvare il buffer in Temp_RicAzz

                    Try

                        ' The raw buffer is copied to Temp_RicAzz\TEMP.XML, replacing the previous
                        ' copy; a write error is ignored and does not change Esito_Elaborazione.
                        File.WriteAllText(AppPath() & "\Temp_RicAzz\TEMP.XML", BufferXML)

                    Catch ex As Exception

                    End Try

                    Label222.Text = "Preparazione del file XML dell' Azzeramento " & Progr_Azzeramento & "..."

                    My.Application.DoEvents()


                    'prelevo e salvo il file XML dell'Azzeramento

                    Dim X_X As String = ""

                    X_X = BufferXML

                    'isolo il file XML della chiusura

                    Do

                        ' Each pass cuts the text at the next closing tag; 22 is the length of
                        ' "</p:DatiCorrispettivi>", so the tag stays in X_X and FineTX keeps
                        ' everything after it for the next pass.
                        PosizioneCarattere = X_X.IndexOf("</p:DatiCorrispettivi>")

                        ' No closing tag left means the selected closing is not in the buffer;
                        ' this exit does not close the TCP connection.
                        If PosizioneCarattere < 0 Then

                            Me.Cursor = Cursors.Default

                            Label222.Text = ""

                            Panel23.Visible = False

                            MsgBox("ATTENZIONE!! Nessun dato ricevuto per l'azzeramento " & Progr_Azzeramento & "!", MsgBoxStyle.Exclamation, "Avviso")

                            Exit Sub

                        End If

                        FineTX = X_X.Substring(PosizioneCarattere + 22)

                        X_X = X_X.Substring(0, PosizioneCarattere + 22)

                        ' Drops any text before the XML declaration; an index of 0 means the piece
                        ' already starts with it, and -1 leaves the piece unchanged.
                        PosizioneCarattere = X_X.IndexOf("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>")

                        If PosizioneCarattere > 0 Then

                            X_X = X_X.Substring(PosizioneCarattere)

                        End If

                        'isolo il progressivo dell'Azzeramento contenuto nel file XML

                        PosizioneCarattere = X_X.IndexOf("<Progressivo>")

                        ' 13 is the length of "<Progressivo>"; the value runs up to the next "<"
                        ' and is trimmed.
                        If PosizioneCarattere > 0 Then

                            Progr_Azzeramento_S = X_X.Substring(PosizioneCarattere + 13)

                            PosizioneCarattere = Progr_Azzeramento_S.IndexOf("<")

                            Progr_Azzeramento_S = Progr_Azzeramento_S.Substring(0, PosizioneCarattere).Trim

                            ' The comparison is numeric, so a "0012" in the XML matches the
                            ' selected "12". The loop ends on a match; a piece with no
                            ' <Progressivo> means the selected closing was not received.
                            If Convert.ToInt32(Progr_Azzeramento) = Convert.ToInt32(Progr_Azzeramento_S) Then

                                Exit Do

                            Else

                                ' With closings 11 and 12 in the buffer and 12 selected, the first
                                ' pass reads 11 and moves on to FineTX, and the second pass stops
                                ' with X_X holding only closing 12.
                                X_X = FineTX

                            End If

                        Else

                            Me.Cursor = Cursors.Default

                            Label222.Text = ""

                            Panel23.Visible = False

                            MsgBox("ATTENZIONE!! Nessun dato ricevuto per l'azzeramento " & Progr_Azzeramento & "!", MsgBoxStyle.Exclamation, "Avviso")

                            Exit Sub

                        End If

                    Loop

                    Dim DataOraRilevazione As String = ""

                    Dim DriverX As String = X_X

                    ' 20 is the length of "<DataOraRilevazione>", so the ten characters taken are
                    ' the start of its value; if the tag is missing, the file name gets no date
                    ' suffix.
                    PosizioneCarattere = DriverX.IndexOf("<DataOraRilevazione>")

                    If PosizioneCarattere > -1 Then

                        DataOraRilevazione = DriverX.Substring(PosizioneCarattere + 20, 10)

                    End If

                    ' State "1" gives the AzzeramentoNoTX_ prefix and state "0" keeps
                    ' AzzeramentoTX_; closing 12 in state "1" with a date value becomes
                    ' AzzeramentoNoTX_12_ followed by those ten characters.
                    Dim Nome_File_S As String = "AzzeramentoTX_" & Progr_Azzeramento

                    If StatoAZZ = "1" Then

                        Nome_File_S = "AzzeramentoNoTX_" & Progr_Azzeramento

                    End If

                    If DataOraRilevazione.Length > 0 Then

                        Nome_File_S = Nome_File_S & "_" & DataOraRilevazione

                    End If

                    Label222.Text = "Salvataggio del file XML in XML\" & Matricola & "\Azzeramento_" & Progr_Azzeramento & ".xml..."

                    My.Application.DoEvents()

                    'salvo nella cartella XML\MXXXXXX con il nome Azzeramento_yyy_"DataOraRilevazione" sovrascrivendolo se esiste

                    Try


                        ' An existing file with the same name is deleted first; any error in the
                        ' delete or the write sets Esito_Elaborazione to 1, which selects the
                        ' error message below.
                        If File.Exists(AppPath() & "\XML\" & Matricola & "\" & Nome_File_S & ".xml") Then

                            File.Delete(AppPath() & "\XML\" & Matricola & "\" & Nome_File_S & ".xml")
                        End If

                        Using sw As New StreamWriter(AppPath() & "\XML\" & Matricola & "\" & Nome_File_S & ".xml", False)

                            ' WriteLine adds a line terminator after the XML.
                            sw.WriteLine(X_X)

                            sw.Close()

                        End Using

                    Catch ex As Exception

                        Esito_Elaborazione = 1

                    End Try


                    ' Only closings in state "0" have the A.d.E response saved, and it is searched
                    ' in the full BufferXML, not in the isolated piece.
                    If StatoAZZ = "0" Then

                        'isolo e salvo il file di risposta dell'A.d.E.


                        RESP_TX = BufferXML

                        ' The progressive is padded to four digits, so closing 12 gives
                        ' <<0012_RESP.XML>>; a progressive longer than four digits is not
                        ' shortened.
                        FineNonTrasmesso = "<<" & Progr_Azzeramento.Trim.PadLeft(4, "0"c) & "_RESP.XML>>" 'cioè  "<<XXXX_RESP.XML>>"

                        PosizioneCarattere = RESP_TX.IndexOf(FineNonTrasmesso)

                        ' The cut starts 19 characters after the marker's start, past the
                        ' 17-character marker of a four-digit progressive and the two characters
                        ' that follow it.
                        If PosizioneCarattere > -1 Then

                            'isolo il file di risposta dell'Agenzia delle Entrate

                            RESP_TX = RESP_TX.Substring(PosizioneCarattere + 19)

                            ' 22 is the length of "</ns3:EsitoOperazione>", so the closing tag
                            ' stays in the saved response.
                            PosizioneCarattere = RESP_TX.IndexOf("</ns3:EsitoOperazione>")

                            RESP_TX = RESP_TX.Substring(0, PosizioneCarattere + 22)

                            '============================ e lo salvo nel file XML con il nome: Esito_Azzeramento_+Progr_Azzeramento_"DataOraRilevazione"

                            Nome_File_S = "Esito_Azzeramento_" & Progr_Azzeramento

                            ' The date suffix is the one read from the closing's XML, so both
                            ' files of a closing share it.
                            If Not DataOraRilevazione.Length = 0 Then

                                Nome_File_S = Nome_File_S & "_" & DataOraRilevazione

                            End If

                            If File.Exists(AppPath() & "\XML\" & Matricola & "\" & Nome_File_S & ".xml") Then

                                File.Delete(AppPath() & "\XML\" & Matricola & "\" & Nome_File_S & ".xml")
                            End If

                            Using sw As New StreamWriter(AppPath() & "\XML\" & Matricola & "\" & Nome_File_S & ".xml", False)

                                sw.WriteLine(RESP_TX)

                                sw.Close()

                            End Using

                        End If

                    End If

                End If

                Me.Cursor = Cursors.Default

                Label222.Text = ""

                Panel23.Visible = False

                ' Esito_Elaborazione stays 0 unless the closing file could not be written.
                If Esito_Elaborazione = 0 Then

                    If BloccaAudio = False Then

                        My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                    End If

                    MsgBox("ATTENZIONE!! Lettura e salvataggio del file XML dell'Azzeramento " & Progr_Azzeramento & " eseguito con successo. Il file XML è stato salvato nella cartella XML\" & Matricola & " con il nome Azzeramento_XXX.xml.", MsgBoxStyle.Exclamation, "Avviso")

                    If BloccaAudio = False Then

                        My.Computer.Audio.Stop()
                    End If

                ElseIf Esito_Elaborazione = 1 Then

                    If BloccaAudio = False Then

                        My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                    End If

                    MsgBox("ATTENZIONE!! Errore durante la gestione della lettura e del salvataggio del file XML dell'Azzeramento " & Progr_Azzeramento & "! Riprovare...", MsgBoxStyle.Exclamation, "Errore")

                    If BloccaAudio = False Then

                        My.Computer.Audio.Stop()
                    End If


                End If

                ' Show and Focus bring the form back to the front after the modal messages before
                ' the handler returns.
                Me.Show()

                Me.Focus()

                Exit Sub

            End If

        End If

        ' ^^^^^^^  INVIO I COMANDI PER IL PRINT DEL FILE .XML in base al tipo di collegamento  ^^^^^^^

        Dim ComandoDoc As String = ""
        Dim DriverComandoDoc As String = ""
        Dim DriverEscludi As String = ""

        Dim InvioDoc As Boolean = False

        ' The normalized closing progressive is both ends of the range, so closing 12 gives
        ' ",/101/0/0/12/12/".
        ComandoDoc = ",/101/0/0/" & Progr_Azzeramento & "/" & Progr_Azzeramento & "/"

        Dim ErroreRestituito As String = ""
        Dim DriverSequenza As String = ""
        Dim NumSequenza As Integer = 0
        Dim NumSequenza_X As String = ""
        Dim RispostaStampaDoc As String = ""
        Dim PosizioneCar As Integer = 0

        InvioDoc = False

        ' CommType 2, 3 and 4 send here. Any other value leaves InvioDoc False, which reports a
        ' failed request.
        If CommType = 3 Then

            InvioDoc = InviaSingleTCP(ComandoDoc)

        ElseIf CommType = 2 Then

            InvioDoc = InviaSingleUDP(ComandoDoc)

        ElseIf CommType = 4 Then

            InvioDoc = InviaSingleTCP_DCR(ComandoDoc)

        End If

        ' Only the first two characters of the printer reply are treated as the result code.
        ErroreRestituito = RispostaSingleCMD

        If ErroreRestituito.Length > 2 Then

            ErroreRestituito = ErroreRestituito.Substring(0, 2)

        End If

        ' Codes 51 and 59 get specific messages and anything else the generic one; this branch
        ' then falls through to the end of the handler.
        If InvioDoc = False Then

            Me.Cursor = Cursors.Default

            Label222.Text = ""

            Panel23.Visible = False

            If ErroreRestituito = "51" Then

                RispostaStampaDoc = "Attenzione!! Nessun dato corrispettivi per la Chiusura " & Progr_Azzeramento & "!"

            ElseIf ErroreRestituito = "59" Then

                RispostaStampaDoc = "Attenzione!! Errore di impostazione del range di ricerca!"

            Else

                RispostaStampaDoc = "Attenzione!! Richiesta del file XML non riuscita! Si prega di riprovare..."

            End If


            If BloccaAudio = False Then

                My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
            End If

            MsgBox(RispostaStampaDoc, MsgBoxStyle.Exclamation, "Errore")

            If BloccaAudio = False Then

                My.Computer.Audio.Stop()
            End If

        Else

            ' For code 00 the text from the tenth character up to the next "/" is read as the
            ' sequence count. An empty field counts as 1, while a reply with no further "/" or any
            ' other code leaves the count at 0.
            If ErroreRestituito = "00" Then

                DriverSequenza = RispostaSingleCMD.Substring(9)

                PosizioneCar = DriverSequenza.IndexOf("/")

                If PosizioneCar > -1 Then

                    NumSequenza_X = DriverSequenza.Substring(0, PosizioneCar).Trim

                    NumSequenza = 1

                    If NumSequenza_X.Length > 0 Then

                        NumSequenza = Convert.ToInt32(NumSequenza_X)
                    End If

                End If

            End If

            ' A count of 0 is reported as no data for the closing.
            If NumSequenza = 0 Then

                Me.Cursor = Cursors.Default

                Label222.Text = ""

                Panel23.Visible = False

                '===================================================================

                If BloccaAudio = False Then

                    My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                End If

                MsgBox("Attenzione!! Nessun dato corrispettivi per la Chiusura " & Progr_Azzeramento & "!", MsgBoxStyle.Exclamation, "Errore")

                If BloccaAudio = False Then

                    My.Computer.Audio.Stop()
                End If

                Exit Sub

            Else

                Dim SequenzaDaInviare As String = "*/"

                Dim ValutaWhile As Boolean = True

                Dim NumCaratt As Integer = 0
                Dim Base64 As String = ""
                Dim CorrispTX_X As String = ""
                Dim Progr_X As String = ""

                Dim FileBase64 As String = ""
                Dim FileBase64RX As String = ""
                Dim FileBase64RX_esito As String = ""
                Dim NomeEsitoRX As String = ""
                Dim Nome_File_X As String = ""

                Dim Nome_File_RX As String = ""
                Dim Nome_File_RX_X As String = ""

                Dim SalvatDoc As Boolean = False
                Dim SalvatDocRESP As Boolean = False

                ' The loop ends only when a send reports failure: reply 52 ends it normally and
                ' decodes what was gathered, while any other failure code aborts with an error. A
                ' successful reply with a code other than 00 adds nothing, and the loop sends
                ' again.
                Do While ValutaWhile = True

                    'invio sequenza e ricevo  i documenti
                    'il comando da inviare per accedere al lavoro successivo va inviato senza lo SLASH iniziale

                    If CommType = 3 Then

                        InvioDoc = InviaSingleTCP(SequenzaDaInviare)

                    ElseIf CommType = 2 Then

                        InvioDoc = InviaSingleUDP(SequenzaDaInviare)

                    ElseIf CommType = 4 Then

                        InvioDoc = InviaSingleTCP_DCR(SequenzaDaInviare)

                    End If

                    RispostaStampaDoc = RispostaSingleCMD

                    If RispostaStampaDoc.Length > 2 Then

                        RispostaStampaDoc = RispostaStampaDoc.Substring(0, 2)

                    End If

                    If InvioDoc = False Then

                        If RispostaStampaDoc = "52" Then

                            ' esistono dati, li ricevo tramite Base64

                            If FileBase64.Length > 0 Then

                                ' Maps the URL-safe characters back to "+" and "/" and pads to a
                                ' multiple of four before decoding; a 10-character string has
                                ' remainder 2 and gets "==" to reach 12.
                                FileBase64 = FileBase64.Replace("-", "+")

                                FileBase64 = FileBase64.Replace("_", "/")

                                NumCaratt = FileBase64.Length Mod 4

                                If NumCaratt = 0 Then

                                    'tutto ok...

                                ElseIf NumCaratt = 1 Then

                                    FileBase64 = FileBase64 & "==="

                                ElseIf NumCaratt = 2 Then

                                    FileBase64 = FileBase64 & "=="

                                ElseIf NumCaratt = 3 Then

                                    FileBase64 = FileBase64 & "="

                                End If

                                Dim Doc As Byte() = System.Convert.FromBase64String(FileBase64)

                                Dim Corrisp_RX As String = ""

                                Corrisp_RX = "Azzeramento"

                                ' The received file name decides the prefix: "_S." gives
                                ' AzzeramentoTX_, "_P." gives AzzeramentoNoTX_, and neither leaves
                                ' plain Azzeramento with no progressive.
                                If FileBase64RX.Contains("_S.") Then

                                    Corrisp_RX = Corrisp_RX & "TX_" & Progr_Azzeramento

                                ElseIf FileBase64RX.Contains("_P.") Then

                                    Corrisp_RX = Corrisp_RX & "NoTX_" & Progr_Azzeramento

                                End If

                                ' Characters 13 to 18 of the received name are taken as two-digit
                                ' year, month and day, with "20" put in front of the year, giving
                                ' a name of the form AzzeramentoTX_12_20yy-mm-dd.XML.
                                Nome_File_X = Corrisp_RX & "_20" & FileBase64RX.Substring(13, 2) & "-" & FileBase64RX.Substring(15, 2) & "-" & FileBase64RX.Substring(17, 2) & ".XML"

                                Nome_File_RX = System.IO.Path.Combine(AppPath() & "\XML\" & Matricola, Nome_File_X)

                                ' SalvatDoc becomes True only when the write fails, and it selects
                                ' the error message after the loop.
                                SalvatDoc = False

                                Try

                                    File.WriteAllBytes(Nome_File_RX, Doc)

                                Catch ex As Exception

                                    ' Operation Failed. Handle exception.

                                    SalvatDoc = True

                                End Try

                            End If

                            ' Response chunks are decoded the same way as the closing; this block
                            ' is skipped when no chunk under a second name arrived.
                            If FileBase64RX_esito.Length > 0 Then

                                FileBase64RX_esito = FileBase64RX_esito.Replace("-", "+")

                                FileBase64RX_esito = FileBase64RX_esito.Replace("_", "/")

                                NumCaratt = FileBase64RX_esito.Length Mod 4

                                If NumCaratt = 0 Then

                                    'tutto ok...

                                ElseIf NumCaratt = 1 Then

                                    FileBase64RX_esito = FileBase64RX_esito & "==="

                                ElseIf NumCaratt = 2 Then

                                    FileBase64RX_esito = FileBase64RX_esito & "=="

                                ElseIf NumCaratt = 3 Then

                                    FileBase64RX_esito = FileBase64RX_esito & "="

                                End If

                                Dim DocRESP As Byte() = System.Convert.FromBase64String(FileBase64RX_esito)

                                Nome_File_RX_X = "Esito_Azzeramento_" & Progr_Azzeramento

                                ' The date here comes from NomeEsitoRX, the response's received
                                ' name, not from the closing's name.
                                Nome_File_RX_X = Nome_File_RX_X & "_20" & NomeEsitoRX.Substring(13, 2) & "-" & NomeEsitoRX.Substring(15, 2) & "-" & NomeEsitoRX.Substring(17, 2) & ".XML"

                                Nome_File_RX = System.IO.Path.Combine(AppPath() & "\XML\" & Matricola, Nome_File_RX_X)

                                ' SalvatDocRESP becomes True only when the write fails, and it
                                ' selects the partial-success message after the loop.
                                SalvatDocRESP = False

                                Try

                                    File.WriteAllBytes(Nome_File_RX, DocRESP)

                                Catch ex As Exception

                                    ' Operation Failed. Handle exception.

                                    SalvatDocRESP = True

                                End Try

                            End If

                            ValutaWhile = False

                        Else

                            'Termino con Errore!

                            Me.Cursor = Cursors.Default

                            Label222.Text = ""

                            Panel23.Visible = False

                            If BloccaAudio = False Then

                                My.Computer.Audio.Play(AppPath() & "\audio\ERRORE.wav")
                            End If

                            MsgBox("Attenzione!! Richiesta del file XML non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Errore")

                            If BloccaAudio = False Then

                                My.Computer.Audio.Stop()
                            End If

                            Exit Sub

                        End If

                    Else

                        ' A 00 reply is split on "/" after its first nine characters into a file
                        ' name, a progressive and the Base64 chunk; the chunk ends at the next "/"
                        ' or at the end of the text.
                        If RispostaStampaDoc = "00" Then

                            DriverSequenza = RispostaSingleCMD.Substring(9)

                            PosizioneCar = DriverSequenza.IndexOf("/")

                            If PosizioneCar > -1 Then

                                CorrispTX_X = DriverSequenza.Substring(0, PosizioneCar).Trim

                                DriverSequenza = DriverSequenza.Substring(PosizioneCar + 1)

                                PosizioneCar = DriverSequenza.IndexOf("/")

                                Progr_X = DriverSequenza.Substring(0, PosizioneCar).Trim

                                DriverSequenza = DriverSequenza.Substring(PosizioneCar + 1)

                                PosizioneCar = DriverSequenza.IndexOf("/")

                                If PosizioneCar > -1 Then

                                    Base64 = DriverSequenza.Substring(0, PosizioneCar).Trim

                                Else

                                    Base64 = DriverSequenza

                                End If

                                ' The first name seen becomes the closing file, and every chunk
                                ' under that name is appended to FileBase64; chunks under any
                                ' other name go to the response buffer, with NomeEsitoRX set to
                                ' the last such name. For chunks named A, A, B, B, the closing is
                                ' built from the two A chunks and the response from the two B
                                ' chunks.
                                If FileBase64RX = "" Or CorrispTX_X = FileBase64RX Then

                                    FileBase64RX = CorrispTX_X

                                    FileBase64 = FileBase64 & Base64

                                Else

                                    NomeEsitoRX = CorrispTX_X

                                    FileBase64RX_esito = FileBase64RX_esito & Base64

                                End If

                            End If

                        End If

                    End If

                Loop


                ' SalvatDoc is checked first; then a count of 1 reports just the closing file, and
                ' for larger counts a failed response save or the combined success message
                ' follows.
                If SalvatDoc = True Then

                    RispostaStampaDoc = "Attenzione!! Errore durante il salvataggio del file XML dell'Azzeramento " & Progr_Azzeramento & "! Si prega di riprovare..."

                ElseIf NumSequenza = 1 Then

                    RispostaStampaDoc = "Attenzione!! Lettura e salvataggio del file XML dell'Azzeramento " & Progr_Azzeramento & " eseguito con successo. Il file XML è stato salvato nella cartella XML\" & Matricola & " con il nome " & Nome_File_X

                ElseIf SalvatDocRESP = True Then

                    RispostaStampaDoc = "Attenzione!! Il file XML dell'Azzeramento " & Progr_Azzeramento & " è stato salvato nella cartella XML\" & Matricola & " con il nome " & Nome_File_X & ", ma si è verificato un errore durante il salvataggio della risposta dell'A.d.E! Si prega di riprovare..."

                Else

                    RispostaStampaDoc = "Attenzione!! Lettura e salvataggio del file XML dell'Azzeramento " & Progr_Azzeramento & " eseguito con successo. Il file XML trasmesso è stato salvato nella cartella XML\" & Matricola & " con il nome " & Nome_File_X & " e la risposta dell'A.d.E con il nome " & Nome_File_RX_X

                End If

                ' The progress panel is hidden before the final message, whichever message was
                ' chosen.
                Me.Cursor = Cursors.Default

                Label222.Text = ""

                Panel23.Visible = False

                If BloccaAudio = False Then

                    My.Computer.Audio.Play(AppPath() & "\audio\AVVISO.wav")
                End If

                MsgBox(RispostaStampaDoc, MsgBoxStyle.Exclamation, "Avviso")

                If BloccaAudio = False Then

                    My.Computer.Audio.Stop()
                End If

            End If

        End If

    End Sub

End Class
