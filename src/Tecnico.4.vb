' Drives one step of a fiscal printer test procedure. On a button press it confirms with the
' operator and asks the printer for its counters. It extracts the number of the last fiscal
' closure, then requests a printed read of the fiscal memory over one of four transports chosen by
' CommType. Each reply is taken from RitornaCom, whose first two characters are a status code
' where "00" means success. The result goes into the shared aStepProcedura flags: success advances
' nStepProcedura and calls LoadStep, while a rejected printout clears flags 0 to 3.
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' Panel12 with Label10 serves as the progress indicator shown while the printer exchanges run.
    ''' </summary>
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button

    ''' <summary>
    ''' Holds the printer's reply text; the handler reads it right after each send, so it must hold
    ''' the reply to the command just sent.
    ''' </summary>
    Dim RitornaCom As String
    ''' <summary>
    ''' Number of the last fiscal closure, parsed from the reply to the "i/" command.
    ''' </summary>
    Dim UltimaChiusura As Integer
    ''' <summary>
    ''' Set to 2200 minus the closure count, e.g. 2075 when 125 closures exist, and left at zero
    ''' when the count is zero.
    ''' </summary>
    Dim NumeroChiusureRimanenti As Integer

    ''' <summary>
    ''' Does nothing unless the operator answers Yes; every failure path below restores the cursor
    ''' and sets aStepProcedura(3) to 0, so the step stays open for a retry.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Each sound plays only when BloccaAudio is False; Audio.Play returns at once, so the Stop
        ' call after the dialog cuts the sound when the dialog closes.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' DefaultButton2 makes No the default, so pressing Enter does not start the read by
        ' accident.
        Dim Scelta1 As MsgBoxResult = MsgBox("ATTENZIONE!! Si conferma la richiesta di Lettura della Memoria Fiscale?", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle), "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If Scelta1 = MsgBoxResult.No Then
        Else
            Me.Cursor = Cursors.WaitCursor
            Label10.Text = "Lettura Ultima Chiusura"
            Panel12.Visible = True
            ' Lets the form repaint the wait cursor and the progress panel before the blocking
            ' send.
            My.Application.DoEvents()

            Dim ritorno As Boolean = False

            ' CommType picks the transport: 1 serial, 2 UDP, 3 TCP, 4 InviaUnoTCP_DCR; any other
            ' value leaves ritorno False and falls into the error branch.
            If CommType = 1 Then
                ritorno = InviaUnoRS232("i/")
            ElseIf CommType = 2 Then
                ritorno = InviaUnoUDP("i/")
            ElseIf CommType = 3 Then
                ritorno = InviaUnoTCP("i/")
            ElseIf CommType = 4 Then
                ritorno = InviaUnoTCP_DCR("i/")
            End If

            If ritorno = False Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                MsgBox("ATTENZIONE!! Lettura del numero dell'ultima Chiusura Fiscale non riuscita! Si prega di riprovare...", CType(MsgBoxStyle.Critical, MsgBoxStyle), "Errore")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Panel12.Visible = False
                Exit Sub
            End If

            Dim risposta As String = RitornaCom
            ' The first two characters of the reply are a status code; only "00" lets the parsing
            ' continue.
            Dim ColoreTesto As String = risposta.Substring(0, 2)

            If Not ColoreTesto = "00" Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                MsgBox("ATTENZIONE!! Lettura del numero dell'ultima Chiusura Fiscale non riuscita! Si prega di riprovare...", CType(MsgBoxStyle.Critical, MsgBoxStyle), "Errore")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Panel12.Visible = False
                Exit Sub
            End If
            '00/INxxxxxxxxxxxxx/sAxxxxxxxxx/sGxxxxxxxxx/FMxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxMxxxxxxxxxxxxxxxxxxxxxxxxxFCxxxxxxxxxxxxxxxxxxxxxxxxxFSxxxxxxxxxxxxxxxxxxxxxxxxxITxxxxxxxxxxxxxxxxxxxxxxxxxIRxxxxxxxxxxxxxxxxxxxxxxxxxIFxxxxxxxxxxxxxxxxxxxxxxxxxONxxxxxxxxxxxxxxxxxxxxxxxxxOFxxxxxxxxxxxxxxxxxxxxxxxxxOIxxxxxxxxxxxxxxxxxxxxxxxxxOTxxxxxxxxxxxxxxxxxxxxxxxxxDPxxxxxxxxxxxxxxxxxxxxxxxxxRTxxxxxxxxxxxxxxxxxxxxxxxxxRPxxxxxxxxxxxxxxxxxxxxxxxxxSPxxxxxxxxxxxxxxxxxxxxxxxxxST
            Dim InizioNumero As Integer = 0
            Dim numchiusure As String = ""
            Dim NumeroReale As Integer
            ' Drops the first nine characters, skips two slash-terminated fields, then takes the
            ' trimmed text before the next slash as the closure count; InStr is 1-based, so
            ' Substring(position) starts just after the slash found.
            risposta = risposta.Substring(9)
            InizioNumero = InStr(1, risposta, "/")
            risposta = risposta.Substring(InizioNumero)
            InizioNumero = InStr(1, risposta, "/")
            risposta = risposta.Substring(InizioNumero)
            InizioNumero = InStr(1, risposta, "/")
            numchiusure = risposta.Substring(0, InizioNumero - 1).Trim
            NumeroReale = Convert.ToInt32(numchiusure)
            UltimaChiusura = NumeroReale
            NumeroChiusureRimanenti = 0

            ' A count of zero means no closure exists, so there is no fiscal memory to read and
            ' the step ends here.
            If NumeroReale = 0 Then
                Me.Cursor = Cursors.Default
                Panel12.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Nessuna Chiusura Fiscale è presente nella stampante! La PROCEDURA DI COLLAUDO è utilizzabile solo su stampanti fiscalizzate.", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Exit Sub
            Else
                NumeroChiusureRimanenti = 2200 - NumeroReale
            End If

            ' First closure of the range to print; it stays 1 when fewer than ten closures exist.
            Dim primazeta As Integer = 1

            ' RadioButton1 requests the last ten closures: with 125 closures primazeta becomes
            ' 116, giving 116 to 125; with 7 closures it stays 1 and the range is 1 to 7.
            If RadioButton1.Checked = True Then
                If NumeroReale < 10 Then
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Sono presenti solo " & numchiusure & " Chiusure Fiscali! La lettura della Memoria Fiscale sarà limitata a queste chiusure.", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    Label10.Text = "Lettura Chiusure da 1 a " & numchiusure
                Else
                    primazeta = NumeroReale - 9
                    Label10.Text = "Lettura Chiusure da " & primazeta.ToString.Trim & " a " & numchiusure
                End If
            Else
                ' Otherwise only the last closure is read, so the first and last numbers of the
                ' range are equal.
                primazeta = NumeroReale
                Label10.Text = "Lettura ultima Chiusura " & primazeta.ToString.Trim
            End If

            Me.Cursor = Cursors.WaitCursor

            ' Builds "z/<first>/<last>/1/", e.g. "z/116/125/1/" for ten closures ending at 125,
            ' and sends it over the same transport as the first command.
            If CommType = 1 Then
                ritorno = InviaUnoRS232("z/" & primazeta.ToString.Trim & "/" & NumeroReale.ToString.Trim & "/1/")
            ElseIf CommType = 2 Then
                ritorno = InviaUnoUDP("z/" & primazeta.ToString.Trim & "/" & NumeroReale.ToString.Trim & "/1/")
            ElseIf CommType = 3 Then
                ritorno = InviaUnoTCP("z/" & primazeta.ToString.Trim & "/" & NumeroReale.ToString.Trim & "/1/")
            ElseIf CommType = 4 Then
                ritorno = InviaUnoTCP_DCR("z/" & primazeta.ToString.Trim & "/" & NumeroReale.ToString.Trim & "/1/")
            End If

            If ritorno = False Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
                MsgBox("ATTENZIONE!! Lettura della Memoria Fiscale non riuscita! Si prega di riprovare...", CType(MsgBoxStyle.Critical, MsgBoxStyle), "Errore")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Panel12.Visible = False
                Exit Sub
            End If

            risposta = RitornaCom
            ColoreTesto = risposta.Substring(0, 2)

            ' A status other than "00" jumps to altrilab, which turns the known printer conditions
            ' into specific messages.
            If Not ColoreTesto = "00" Then
                GoTo altrilab
            End If


            Me.Cursor = Cursors.Default

            Panel12.Visible = False

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
            ' The code cannot check the printout itself, so the operator's answer alone decides
            ' whether the step passes.
            Scelta1 = MsgBox("ATTENZIONE!! Lettura della Memoria Fiscale eseguita! La stampa della lettura Memoria Fiscale è avvenuta correttamente? L'ultimo azzeramento stampato è coerente con la Chiusura fiscale emessa nello Step 3?", CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, MsgBoxStyle), "Richiesta di Conferma")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

            ' A No clears the flags of steps 0 to 3, so the whole procedure must be repeated from
            ' the first step.
            If Scelta1 = MsgBoxResult.No Then
                aStepProcedura(0) = 0
                aStepProcedura(1) = 0
                aStepProcedura(2) = 0
                aStepProcedura(3) = 0

                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! I dati della Lettura Fiscale non sono coerenti con i documenti emessi negli Step 1, 2 e 3 o le stampe non sono corrette! Effettuare le verifiche sulla stampante e riprovare dallo Step 1", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Exit Sub
            Else
                ' Marks this step as passed, shows the new step number on Button1 and lets
                ' LoadStep prepare the next step.
                aStepProcedura(3) = 1
                nStepProcedura = nStepProcedura + 1
                Button1.Text = "Step " & nStepProcedura.ToString.Trim
                LoadStep()
            End If

            ' Keeps the success path from running into the error handling under the label.
            Exit Sub
altrilab:
            Panel12.Visible = False
            ' Codes 1A, 2C, 33 and 61 get their own messages (busy, no paper, cover open, display
            ' disconnected), after which the operator can fix the condition and retry.
            If ColoreTesto = "1A" Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Lettura della Memoria Fiscale non eseguita per STAMPANTE BUSY! Si prega di riprovare...", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Exit Sub
            ElseIf ColoreTesto = "2C" Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Lettura della Memoria Fiscale non eseguita per mancanza CARTA! Inserire la carta e riprovare...", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Exit Sub
            ElseIf ColoreTesto = "33" Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Lettura della Memoria Fiscale non eseguita per SPORTELLO APERTO! Chiudere lo sportello e riprovare...", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Exit Sub
            ElseIf ColoreTesto = "61" Then
                Me.Cursor = Cursors.Default
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Lettura della Memoria Fiscale non eseguita per DISPLAY DISCONNESSO! Connettere il display e riprovare...", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Exit Sub
            Else
                ' Any other code is passed to DammiPostaction, and the message then shows
                ' PostActionError in lower case.
                DammiPostaction(ColoreTesto)
                Me.Cursor = Cursors.Default
                Panel12.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Lettura della Memoria Fiscale non eseguita!  Errore in Risposta: " & PostActionError.ToLower & ".", CType(MsgBoxStyle.Exclamation, MsgBoxStyle), "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                aStepProcedura(3) = 0
                Exit Sub

            End If

        End If

    End Sub

End Class
