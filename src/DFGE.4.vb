' Reads the data of one daily fiscal closure from the printer's electronic journal over the link
' that CommType selects. It offers two variants that share the same request sequence. Each variant
' sends a "z" query for the closure number in NumericUpDown4, checks the journal number in the
' reply against DFGEinUso, and asks for confirmation when the closure holds no documents. It then
' sends an "@" request and keeps polling with "*" commands until the printer answers 51 or 52 or
' reports an error. After every send the reply is read from RispostaSingleCMD, collected lines
' accumulate in Bufferdati, and lErrore is cleared at the start and set True on each failure or
' refusal so callers can test it afterwards. RicercaPerChiusura reads one line per request and
' saves to LetturaDFGE.txt, while RicercaPerChiusuraNew reads lines in batches and leaves them in
' Bufferdati only.
Imports System
Imports System.IO
Imports System.Globalization.CultureInfo
Imports System.Math

Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Neither method assigns these two fields; both read them right after calling DammiPostaction
    ''' on a two-character reply, to put the printer code and its text into the error message.
    ''' </summary>
    Dim MsgCodice As String
    Dim MsgDescrizione As String

    ''' <summary>
    ''' The journal number that the reply to the "z" query must match; a closure stored in any other
    ''' journal is refused with a warning naming that journal, and lErrore is set.
    ''' </summary>
    Dim DFGEinUso As Integer

    ''' <summary>
    ''' Single-line variant. Control moves by GoTo: Richiestaok2 builds and sends the "@" request,
    ''' Chiusura saves and resets the form, and Chiuso reports a failed request and sets lErrore.
    ''' </summary>
    Private Sub RicercaPerChiusura()
        Dim ComandoSingolo As String
        Dim ks As Integer, kl As Integer
        Dim ks2 As Long, ks3 As Long
        Dim NumPrimaRicevuta As Long
        Dim Rispostabuffer As String
        Dim esito As Boolean, esitoa As Boolean, richiestaOK As Boolean

        ' Cleared first so that only the failure and refusal paths below leave it True; the save
        ' path at Chiusura never sets it, even when writing the file fails.
        lErrore = False

        Dim NumChiusura As Integer
        ' The closure number goes into every command below; for closure 7 the query is "z/7//2/".
        NumChiusura = CInt(NumericUpDown4.Value)
        Me.Cursor = Cursors.WaitCursor
        Label222.Text = "Richiesta Chiusura Fiscale numero " & NumChiusura.ToString.Trim & " in corso..."
        Panel23.Visible = True
        ' DoEvents lets the form paint the wait cursor, status text and panel before the send
        ' starts.
        My.Application.DoEvents()

        ComandoSingolo = "z/" & NumChiusura.ToString.Trim & "//2/"
        esito = False

        Rispostabuffer = ""
        '------------------------------------------------
        If CommType = 1 Then
            esito = InviaSingleRS232(ComandoSingolo)
        ElseIf CommType = 2 Then
            esito = InviaSingleUDP(ComandoSingolo)
        ElseIf CommType = 3 Then
            esito = InviaSingleTCP(ComandoSingolo)
        ElseIf CommType = 4 Then
            esito = InviaSingleTCP_DCR(ComandoSingolo)
        End If

        richiestaOK = False
        If esito = False Then
            Rispostabuffer = RispostaSingleCMD
            ' A failed query whose reply starts with "31" still goes on. richiestaOK stays False,
            ' the journal and empty-closure checks are skipped, and the "@" request is sent
            ' without a receipt range. Any other failure goes to Chiuso.
            If Rispostabuffer.StartsWith("31") Then GoTo richiestaok2
            GoTo Chiuso
        Else
            richiestaOK = True
            Rispostabuffer = RispostaSingleCMD
            ' Every reply in this file has a 9-character prefix that is dropped, so a successful
            ' reply needs at least one character beyond it; anything shorter is reported as a
            ' failed request at Chiuso.
            If Rispostabuffer.Length < 10 Then GoTo Chiuso

            Rispostabuffer = Rispostabuffer.Substring(9)

            Dim tkamount As String = ""
            Dim NumFatt As String = ""
            Dim NumFatt2 As String = ""
            Dim PosiSlash As Integer
            Dim strNumDFGE As String = ""
            Dim numDFGE As Integer
            Dim NumUltimaRicevuta As Long
            Dim NumPrimaFatturaGiorno As Long

            numDFGE = 0
            strNumDFGE = ""
            NumPrimaRicevuta = 0
            NumUltimaRicevuta = 0
            NumPrimaFatturaGiorno = 0
            Dim indice As Integer = 0
            ' Takes up to four slash-terminated fields: journal number, first receipt, last
            ' receipt and first invoice of the day. InStr is 1-based, so Substring(0, PosiSlash -
            ' 1) is the text before the slash and Substring(PosiSlash) is what follows it. For
            ' "3/125/140/12/" the fields are 3, 125, 140 and 12. Once no slash is found the buffer
            ' stops changing, so the remaining fields keep their zero defaults; empty fields also
            ' stay 0.
            For kl = 0 To 3
                PosiSlash = InStr(1, Rispostabuffer, "/", CompareMethod.Text)
                If PosiSlash > 0 Then
                    If indice = 0 Then
                        strNumDFGE = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                    ElseIf indice = 1 Then
                        tkamount = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                        If tkamount.Length > 0 Then NumPrimaRicevuta = Convert.ToInt32(tkamount)
                    ElseIf indice = 2 Then
                        NumFatt = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                        If NumFatt.Length > 0 Then NumUltimaRicevuta = Convert.ToInt32(NumFatt)
                    ElseIf indice = 3 Then
                        NumFatt2 = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                        If NumFatt2.Length > 0 Then NumPrimaFatturaGiorno = Convert.ToInt32(NumFatt2)
                    End If
                    Rispostabuffer = Rispostabuffer.Substring(PosiSlash)
                End If
                indice += 1
            Next
            ' The journal number is converted with no emptiness check, so the first field must be
            ' present and numeric.
            numDFGE = Convert.ToInt32(strNumDFGE)
            If numDFGE <> DFGEinUso Then
                Label222.Text = ""
                Panel23.Visible = False
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! La Chiusura Giornaliera richiesta non è nel DFGE attuamente presente nella stampante! La Chiusura è presente nel DFGE numero " & (numDFGE.ToString.Trim) & ".", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                lErrore = True
                Exit Sub
            End If
            ' All three counters at zero means the closure has no receipts, invoices or credit
            ' notes; the user may still choose to read it.
            If NumPrimaRicevuta = 0 And NumUltimaRicevuta = 0 And NumPrimaFatturaGiorno = 0 Then
                Label222.Text = ""
                Panel23.Visible = False
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
                Dim Risposta As MsgBoxResult
                ' DefaultButton2 makes No the default answer. No sets lErrore and returns without
                ' sending anything more.
                Risposta = MsgBox("ATTENZIONE!! Nessuno Scontrino o Fattura o Nota di Credito è presente nel giornale elettronico per la chiusura fiscale numero " & NumChiusura.ToString.Trim & "! Si vuole comunque leggere dal DFGE i dati della Chiusura?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                If Risposta = MsgBoxResult.No Then
                    lErrore = True
                    Exit Sub
                End If
                ' On Yes, the busy state that was cleared for the dialog is restored before the
                ' next request.
                Me.Cursor = Cursors.WaitCursor
                Label222.Text = "Richiesta Chiusura Fiscale numero " & NumChiusura.ToString.Trim & " in corso..."
                Panel23.Visible = True
                My.Application.DoEvents()
            End If
        End If

Richiestaok2:
        If richiestaOK = True Then
            ' With a receipt range known, the request carries a literal 1 and NumPrimaRicevuta +
            ' 1. For closure 7, first receipt 125 and TipoDFGE 2 it is "@/2/7/7/1/126///2/".
            ComandoSingolo = "@/2/" & NumChiusura.ToString.Trim & "/" & NumChiusura.ToString.Trim & "/1/" & (NumPrimaRicevuta + 1).ToString.Trim & "///" & TipoDFGE.ToString.Trim & "/"
        Else
            ' Taken after a "31" reply; these positions are left empty, e.g. "@/2/7/7/////2/".
            ComandoSingolo = "@/2/" & NumChiusura.ToString.Trim & "/" & NumChiusura.ToString.Trim & "/////" & TipoDFGE.ToString.Trim & "/"
        End If

        Label222.Text = "Aquisizione dati Chiusura Fiscale " & NumChiusura.ToString.Trim & " e dettaglio scontrini..."
        My.Application.DoEvents()
        '------------------------------------------------
        If CommType = 1 Then
            esito = InviaSingleRS232(ComandoSingolo)
        ElseIf CommType = 2 Then
            esito = InviaSingleUDP(ComandoSingolo)
        ElseIf CommType = 3 Then
            esito = InviaSingleTCP(ComandoSingolo)
        ElseIf CommType = 4 Then
            esito = InviaSingleTCP_DCR(ComandoSingolo)
        End If

        ' Only the success of this send is checked; its reply is not parsed, and a failure ends at
        ' Chiuso.
        If esito = False Then
            GoTo Chiuso
        End If

        ' The same one-line request is repeated until the printer stops accepting it.
        ComandoSingolo = "*/"
        ks = 1
        esitoa = True
        ' Emptied on each run, so it holds only this closure's lines.
        Bufferdati = ""

        ' esitoa is never changed, so the loop ends only through the 51/52 jump to Chiusura or the
        ' error exit below.
        While esitoa = True
            Label222.Text = "Lettura dati Chiusura Fiscale " & NumChiusura.ToString.Trim & " - Riga: " & ks.ToString.Trim & "..."
            My.Application.DoEvents()

            '------------------------------------------------
            If CommType = 1 Then
                esito = InviaSingleRS232(ComandoSingolo)
            ElseIf CommType = 2 Then
                esito = InviaSingleUDP(ComandoSingolo)
            ElseIf CommType = 3 Then
                esito = InviaSingleTCP(ComandoSingolo)
            ElseIf CommType = 4 Then
                esito = InviaSingleTCP_DCR(ComandoSingolo)
            End If

            If esito = False Then
                Rispostabuffer = RispostaSingleCMD
                ' 52 and 51 are taken as the end of the data and lead to the save, not to an
                ' error.
                If Rispostabuffer = "52" Or Rispostabuffer = "51" Then GoTo chiusura
                ' Any other two-character reply is shown as a printer code with its description.
                ' Longer or shorter replies get the generic read-error message. Both paths set
                ' lErrore and return without saving the lines already read.
                If Rispostabuffer.Length = 2 Then
                    DammiPostaction(Rispostabuffer)
                    Label222.Text = ""
                    Panel23.Visible = False
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Richiesta Chiusura Fiscale non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                Else
                    Label222.Text = ""
                    Panel23.Visible = False
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Errore durante la lettura dei dati della Chiusura Fiscale dal giornale elettronico! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                End If
                lErrore = True
                Exit Sub
            End If

            Rispostabuffer = RispostaSingleCMD
            ' Each line loses its 9-character prefix and its last character before being appended
            ' with CRLF; for "123456789RIGA/" the stored line is "RIGA".
            Rispostabuffer = Rispostabuffer.Substring(9)
            Rispostabuffer = Rispostabuffer.Substring(0, Rispostabuffer.Length - 1)
            Bufferdati = Bufferdati & Rispostabuffer & vbCrLf
            ' ks only counts lines for the progress label.
            ks = ks + 1
        End While
' Reached only after a 52 or 51 reply. The file is overwritten on every run. If the write fails,
' the error is shown; the data read stays on screen.
Chiusura:
        Dim percorso As String
        percorso = AppPath & "\LetturaDFGE.txt"
        Try
            Using outputFile As New StreamWriter(percorso)
                ' WriteLine adds one more line break after the CRLF that already ends Bufferdati,
                ' so the file ends with an empty line.
                outputFile.WriteLine(Bufferdati)
                outputFile.Close()
            End Using
        Catch ex As Exception
            MsgBox("ATTENZIONE!! Errore durante il salvataggio dei dati della Chiusura Fiscale! " & ex.Message, MsgBoxStyle.Critical, "Avviso")
        End Try
        Label222.Text = ""
        Panel23.Visible = False
        Me.Cursor = Cursors.Default
        Exit Sub
' Reached when the "z" reply is unusable or the "@" request fails. A two-character reply is shown
' as a printer code with its description; any other reply gets the generic message, and lErrore is
' set either way.
Chiuso:
        Me.Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False
        If RispostaSingleCMD.Length <> 2 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta Chiusura Fiscale non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        Else
            DammiPostaction(RispostaSingleCMD)
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta Chiusura Fiscale non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If
        lErrore = True
    End Sub

    Private Sub RicercaPerChiusuraNew()
        Dim ComandoSingolo As String
        Dim ks As Integer, kl As Integer
        Dim ks2 As Long, ks3 As Long
        Dim PosiSlash As Integer
        Dim Rispostabuffer As String
        Dim esito As Boolean, esitoa As Boolean, richiestaOK As Boolean

        lErrore = False

        Dim NumChiusura As Integer
        NumChiusura = CInt(NumericUpDown4.Value)
        Me.Cursor = Cursors.WaitCursor
        Label222.Text = "Richiesta Chiusura Fiscale numero " & NumChiusura.ToString.Trim & " in corso..."
        Panel23.Visible = True
        My.Application.DoEvents()

        ComandoSingolo = "z/" & NumChiusura.ToString.Trim & "//2/"
        esito = False

        Rispostabuffer = ""
        '------------------------------------------------
        If CommType = 1 Then
            esito = InviaSingleRS232(ComandoSingolo)
        ElseIf CommType = 2 Then
            esito = InviaSingleUDP(ComandoSingolo)
        ElseIf CommType = 3 Then
            esito = InviaSingleTCP(ComandoSingolo)
        ElseIf CommType = 4 Then
            esito = InviaSingleTCP_DCR(ComandoSingolo)
        End If

        richiestaOK = False
        If esito = False Then
            Rispostabuffer = RispostaSingleCMD
            ' The same "31" handling as in RicercaPerChiusura applies. Here the receipt counters
            ' are local to the Else block, and the request built at Richiestaok2 does not use
            ' them.
            If Rispostabuffer.StartsWith("31") Then GoTo richiestaok2
            GoTo Chiuso
        Else
            richiestaOK = True
            Rispostabuffer = RispostaSingleCMD
            If Rispostabuffer.Length < 10 Then GoTo Chiuso

            Rispostabuffer = Rispostabuffer.Substring(9)

            Dim tkamount As String = ""
            Dim NumFatt As String = ""
            Dim NumFatt2 As String = ""
            Dim strNumDFGE As String = ""
            Dim numDFGE As Integer
            Dim NumPrimaRicevuta As Long
            Dim NumUltimaRicevuta As Long
            Dim NumPrimaFatturaGiorno As Long

            PosiSlash = 0
            numDFGE = 0
            strNumDFGE = ""
            NumPrimaRicevuta = 0
            NumUltimaRicevuta = 0
            NumPrimaFatturaGiorno = 0
            Dim indice As Integer = 0
            For kl = 0 To 3
                PosiSlash = InStr(1, Rispostabuffer, "/", CompareMethod.Text)
                If PosiSlash > 0 Then
                    If indice = 0 Then
                        strNumDFGE = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                    ElseIf indice = 1 Then
                        tkamount = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                        If tkamount.Length > 0 Then NumPrimaRicevuta = Convert.ToInt32(tkamount)
                    ElseIf indice = 2 Then
                        NumFatt = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                        If NumFatt.Length > 0 Then NumUltimaRicevuta = Convert.ToInt32(NumFatt)
                    ElseIf indice = 3 Then
                        NumFatt2 = Rispostabuffer.Substring(0, PosiSlash - 1).Trim
                        If NumFatt2.Length > 0 Then NumPrimaFatturaGiorno = Convert.ToInt32(NumFatt2)
                    End If
                    Rispostabuffer = Rispostabuffer.Substring(PosiSlash)
                End If
                indice += 1
            Next
            numDFGE = Convert.ToInt32(strNumDFGE)
            If numDFGE <> DFGEinUso Then
                Label222.Text = ""
                Panel23.Visible = False
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! La Chiusura Giornaliera richiesta non è nel DFGE attuamente presente nella stampante! La Chiusura è presente nel DFGE numero " & (numDFGE.ToString.Trim) & ".", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                lErrore = True
                Exit Sub
            End If
            If NumPrimaRicevuta = 0 And NumUltimaRicevuta = 0 And NumPrimaFatturaGiorno = 0 Then
                Label222.Text = ""
                Panel23.Visible = False
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
                Dim Risposta As MsgBoxResult
                Risposta = MsgBox("ATTENZIONE!! Nessuno Scontrino o Fattura o Nota di Credito è presente nel giornale elettronico per la chiusura fiscale numero " & NumChiusura.ToString.Trim & "! Si vuole comunque leggere dal DFGE i dati della Chiusura?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                If Risposta = MsgBoxResult.No Then
                    lErrore = True
                    Exit Sub
                End If
                Me.Cursor = Cursors.WaitCursor
                Label222.Text = "Richiesta Chiusura Fiscale numero " & NumChiusura.ToString.Trim & " in corso..."
                Panel23.Visible = True
                My.Application.DoEvents()
            End If
        End If

Richiestaok2:
        ' Both branches build the same request, with no receipt range; for closure 7 and TipoDFGE
        ' 2 it is "@/2/7/7/////2/".
        If richiestaOK = True Then
            ComandoSingolo = "@/2/" & NumChiusura.ToString.Trim & "/" & NumChiusura.ToString.Trim & "/////" & TipoDFGE.ToString.Trim & "/"
        Else
            ComandoSingolo = "@/2/" & NumChiusura.ToString.Trim & "/" & NumChiusura.ToString.Trim & "/////" & TipoDFGE.ToString.Trim & "/"
        End If

        Label222.Text = "Aquisizione dati Chiusura Fiscale " & NumChiusura.ToString.Trim & " e dettaglio scontrini..."
        My.Application.DoEvents()
        '------------------------------------------------
        If CommType = 1 Then
            esito = InviaSingleRS232(ComandoSingolo)
        ElseIf CommType = 2 Then
            esito = InviaSingleUDP(ComandoSingolo)
        ElseIf CommType = 3 Then
            esito = InviaSingleTCP(ComandoSingolo)
        ElseIf CommType = 4 Then
            esito = InviaSingleTCP_DCR(ComandoSingolo)
        End If

        If esito = False Then
            GoTo Chiuso
        End If

        ' The 10 in this command matches the starting value of chunk, which the progress label
        ' shows as the end of the current batch of lines.
        ComandoSingolo = "*//10/"
        ks = 1
        ' Used only for the label. It starts at 10 and becomes ks + 9 after each reply, so after
        ' ten lines ks is 11 and the label reads "Righe: 11 - 20".
        Dim chunk As Integer = 10
        Dim trame As String = ""
        Dim consumaTrameEsito1 As Boolean = True
        Dim consumaTrameEsito2 As Boolean = True
        Bufferdati = ""

        ' consumaTrameEsito1 is never set False, so the loop ends only at the 51/52 jump or the
        ' error exit.
        While consumaTrameEsito1 = True
            Label222.Text = "Lettura dati Chiusura Fiscale " & NumChiusura.ToString.Trim & " - Righe: " & ks.ToString.Trim & " - " & chunk & "..."
            My.Application.DoEvents()

            '------------------------------------------------
            If CommType = 1 Then
                esito = InviaSingleRS232(ComandoSingolo)
            ElseIf CommType = 2 Then
                esito = InviaSingleUDP(ComandoSingolo)
            ElseIf CommType = 3 Then
                esito = InviaSingleTCP(ComandoSingolo)
            ElseIf CommType = 4 Then
                esito = InviaSingleTCP_DCR(ComandoSingolo)
            End If

            If esito = False Then
                Rispostabuffer = RispostaSingleCMD
                If Rispostabuffer = "52" Or Rispostabuffer = "51" Then GoTo chiusura
                If Rispostabuffer.Length = 2 Then
                    DammiPostaction(Rispostabuffer)
                    Label222.Text = ""
                    Panel23.Visible = False
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Richiesta Chiusura Fiscale non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                Else
                    Label222.Text = ""
                    Panel23.Visible = False
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Errore durante la lettura dei dati della Chiusura Fiscale dal giornale elettronico! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                End If
                lErrore = True
                Exit Sub
            End If

            Rispostabuffer = RispostaSingleCMD
            Rispostabuffer = Rispostabuffer.Substring(9)
            ' The text after the prefix is cut at its last slash and given a closing "||", so
            ' every line in the batch ends with "||". For "A||B||C/" this yields "A||B||C||" and
            ' the lines A, B and C. When there is no slash, the text is split as it is.
            PosiSlash = Rispostabuffer.LastIndexOf("/")
            If PosiSlash > -1 Then
                Rispostabuffer = Rispostabuffer.Substring(0, PosiSlash) & "||"
            End If
            consumaTrameEsito2 = True
            While consumaTrameEsito2 = True
                If Rispostabuffer.Length = 0 Then
                    consumaTrameEsito2 = False
                Else
                    PosiSlash = Rispostabuffer.IndexOf("||")
                    If PosiSlash > -1 Then
                        trame = Rispostabuffer.Substring(0, PosiSlash)
                        Rispostabuffer = Rispostabuffer.Substring(PosiSlash + 2)
                        Bufferdati = Bufferdati & trame & vbCrLf
                        ks = ks + 1
                    Else
                        ' Any text after the last "||" is dropped here, which also ends the inner
                        ' loop.
                        Rispostabuffer = ""
                    End If
                End If
            End While
            chunk = ks + 9
        End While
' End of data: only the form is reset. Bufferdati keeps the lines in memory and lErrore stays
' False.
chiusura:
        Label222.Text = ""
        Panel23.Visible = False
        Me.Cursor = Cursors.Default
        Exit Sub
' Reports failures exactly as Chiuso does in RicercaPerChiusura.
Chiuso:
        Me.Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False
        If RispostaSingleCMD.Length <> 2 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta Chiusura Fiscale non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        Else
            DammiPostaction(RispostaSingleCMD)
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta Chiusura Fiscale non riuscita! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If
        lErrore = True
    End Sub
End Class
