' Drives fiscal printer actions from technician-form buttons: sending two fixed lines to the
' printer display, setting the printer clock to the PC time, and reading the last invoice number
' into an entry panel whose fields take digits only. Each printer action runs in the same order.
' It asks for confirmation where needed, then sets LockKey, disables the display buttons and stops
' Timer2. It then sends a command through the routine picked by CommType and reads RitornaCom,
' whose first two characters are a status code where "00" means accepted. Every exit path clears
' LockKey, re-enables the buttons and restarts Timer2 at 200 ms. linit and lRitorno carry state
' between the entry panel and the digit check.
Imports System.Convert
Imports System.Math
Imports Microsoft.VisualBasic
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entry panel filled by Button409_Click: Label54 and Label55 show the parsed values, and Enter
    ''' moves focus through TextBox161, TextBox162, TextBox163 and then Button134.
    ''' </summary>
    Friend WithEvents Panel303 As System.Windows.Forms.Panel
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents TextBox163 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox162 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox161 As System.Windows.Forms.TextBox
    Friend WithEvents Button134 As System.Windows.Forms.Button

    ''' <summary>
    ''' True only while Button409_Click clears the entry boxes, so TextBox162_TextChanged skips the
    ''' digit check and its error box for those programmatic changes.
    ''' </summary>
    Dim linit As Boolean
    ''' <summary>
    ''' Result of CheckNum: True when a non-digit was found; callers read it right after the call.
    ''' </summary>
    Dim lRitorno As Boolean
    ''' <summary>
    ''' These three two-character codes are compared with the reply prefix in Button408_Click; a
    ''' match pauses with a message and then resends the same step.
    ''' </summary>
    Dim cPaperEnd As String
    Dim cSpoOpen As String
    Dim cDispNok As String

    ''' <summary>
    ''' Reset to 0 before each parse and left at 0 when the number field of the "X/" reply is empty.
    ''' </summary>
    Dim NumeroFatturaUltimo As Long

    Private Sub Button407_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button407.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\click.wav")

        ' The click sound plays before this check, so a click during a running exchange is heard
        ' but does nothing.
        If LockKey Then Exit Sub

        ChiudiPannelliTec()
        TastoSeloTec = 7
        SettaColoreTastiTec()

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\RICHIESTA CONFERMA.wav")
        ' DefaultButton2 makes No the default, so pressing Enter on the dialog does not send.
        Dim Stringa As MsgBoxResult = MsgBox("ATTENZIONE!! Si conferma l'invio al display della stampante delle 2 righe di avviso?", vbYesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        If Stringa = vbNo Then
            TastoSeloTec = 0
            Call SettaColoreTastiTec()
            Exit Sub
        End If

        ' DoEvents lets the disabled buttons repaint before LockKey is set and Timer2 is stopped
        ' for the exchange.
        DisabilitaTastiDisplay()

        My.Application.DoEvents()

        LockKey = True

        Timer2.Enabled = False

        Dim Puntatore As Integer = 0
        Dim Stringh(1) As String
        Dim DatoRic As String
        Dim DatoRitorno As Boolean
        Dim sTmp As String


        DatoRitorno = False
        ' Both commands are "/"-separated and differ only in the third field (1 or 2) and the
        ' text.
        Stringh(0) = "7/0/1/MESSAGGIO RIGA 1/"
        Stringh(1) = "7/0/2/MESSAGGIO RIGA 2/"

        For Puntatore = 0 To 1
            DatoRic = Stringh(Puntatore)
            ' A CommType outside 1 to 4 leaves DatoRitorno False, so it is handled like a failed
            ' send.
            If CommType = 1 Then
                DatoRitorno = InviaUnoRS232(DatoRic)
            ElseIf CommType = 2 Then
                DatoRitorno = InviaUnoUDP(DatoRic)
            ElseIf CommType = 3 Then
                DatoRitorno = InviaUnoTCP(DatoRic)
            ElseIf CommType = 4 Then
                DatoRitorno = InviaUnoTCP_DCR(DatoRic)
            End If
            Dim Buffer As String

            ' Three ways to fail, each showing a message and leaving the loop: the send returned
            ' False, the reply is empty, or the status code is not "00".
            If Not DatoRitorno Then
                Me.Cursor = Cursors.Default
                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Invio avviso a display non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()
                Exit For
            Else
                Buffer = RitornaCom

                If Buffer.Length = 0 Then
                    Me.Cursor = Cursors.Default
                    If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Invio avviso a display non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If Not BloccaAudio Then My.Computer.Audio.Stop()
                    Exit For
                Else

                    ' The first two characters of the reply are the status code; "00" means the
                    ' line was accepted.
                    sTmp = Buffer.Substring(0, 2)

                    If Not sTmp = "00" Then

                        ' Called first because the message below shows MsgCodice and
                        ' MsgDescrizione.
                        DammiPostaction(sTmp)

                        Me.Cursor = Cursors.Default
                        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! Invio avviso a display non riuscito! Codice: " + MsgCodice + " - " + MsgDescrizione + ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                        If Not BloccaAudio Then My.Computer.Audio.Stop()
                        Exit For

                    End If

                End If

            End If

        Next

        ' Reached both after both lines are sent and after an Exit For, so the form is always
        ' unlocked.
        LockKey = False

        AbilitaTastiDisplay()

        Timer2.Interval = 200
        Timer2.Enabled = True

    End Sub

    ''' <summary>
    ''' Resets the selected key and unlocks without checking LockKey, and restarts Timer2 at 200 ms.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\click.wav")

        ChiudiPannelliTec()
        TastoSeloTec = 0
        Call SettaColoreTastiTec()

        LockKey = False

        AbilitaTastiDisplay()

        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs in two steps. First "t/" is sent and its reply is parsed for Ris. Then "T/Ris/hhmmss/"
    ''' is sent. In both steps "1A" retries after 50 ms, the paper, door and display codes show a
    ''' message and retry, and any other non-"00" code abandons the operation.
    ''' </summary>
    Private Sub Button408_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button408.Click

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\click.wav")

        If LockKey Then Exit Sub

        ChiudiPannelliTec()
        TastoSeloTec = 8
        SettaColoreTastiTec()


        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\RICHIESTA CONFERMA.wav")
        Dim Stringa As MsgBoxResult = MsgBox("ATTENZIONE!! E' richiesto l'allineamento dell'orario della stampante all'attuale ora del PC! Si conferma l'allineamento dell'orario?", vbYesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        If Stringa = vbNo Then
            TastoSeloTec = 0
            Call SettaColoreTastiTec()
            Exit Sub
        End If

        DisabilitaTastiDisplay()

        LockKey = True

        Timer2.Enabled = False

        Dim DatoRitorno As Boolean

        ' Panel28 with Label242 is the progress overlay. It is hidden before each message box and
        ' shown again before each retry.
        Me.Cursor = Cursors.WaitCursor()
        Label242.Text = "Allineamento orario in corso..."
        Panel28.Visible = True

        DatoRitorno = False


' First-step loop: it repeats until a code other than "1A" or one of the three pause codes
' arrives.
richiesta2:

        If CommType = 1 Then
            DatoRitorno = InviaUnoRS232("t/")
        ElseIf CommType = 2 Then
            DatoRitorno = InviaUnoUDP("t/")
        ElseIf CommType = 3 Then
            DatoRitorno = InviaUnoTCP("t/")
        ElseIf CommType = 4 Then
            DatoRitorno = InviaUnoTCP_DCR("t/")
        End If

        Dim Buffer As String
        Dim sTmp As String

        ' OrElse skips the length test when the send failed. The length test ensures Substring(0,
        ' 2) below has two characters to read.
        If Not DatoRitorno OrElse RitornaCom.Length < 2 Then
            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Errore nell'allineamento orario della stampante fiscale! Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            TastoSeloTec = 0
            Call SettaColoreTastiTec()

            LockKey = False

            AbilitaTastiDisplay()

            Timer2.Interval = 200
            Timer2.Enabled = True

            Exit Sub
        Else
            Buffer = RitornaCom

        End If

        sTmp = Buffer.Substring(0, 2)

        ' "00" jumps to the parsing of Ris; other codes are tested in the order below.
        If sTmp = "00" Then GoTo yesconferma2

        If sTmp = "1A" Then  'sta sollecitando oppure azzerando

            System.Threading.Thread.Sleep(50)

            GoTo richiesta2
        End If

        ' The message box blocks until the operator closes it, and the same "t/" request is then
        ' resent. The door and display cases below work the same way.
        If sTmp = cPaperEnd Then
            'sta facendo il paper end per il tentativo di chiusura appena fatto
            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            ' come sopra..
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante sospesa per mancanza CARTA! Inserire la carta e chiudere il messaggio per riprovare.", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            Panel28.Visible = True
            Me.Cursor = Cursors.WaitCursor()

            GoTo richiesta2

        End If


        If sTmp = cSpoOpen Then
            'sta facendo lo sportello aperto

            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            'come sopra
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante sospesa per SPORTELLO APERTO! Chiudere lo sportello e chiudere poi il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            Panel28.Visible = True
            Me.Cursor = Cursors.WaitCursor()

            GoTo richiesta2
        End If


        If sTmp = cDispNok Then
            ' sta facendo il display disconnesso per il tentativo di chiusura appena fatto

            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            ' come sopra..
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante sospesa per DISPLAY DISCONNESSO! Connettere il display e chiudere il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            Panel28.Visible = True
            Me.Cursor = Cursors.WaitCursor()

            GoTo richiesta2

        End If

        ' Any unlisted code ends the operation with PostActionError, lowercased, in the message;
        ' it is read right after DammiPostaction(sTmp).
        DammiPostaction(sTmp)

        Me.Cursor = Cursors.Default
        Panel28.Visible = False

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante non eseguita!  Errore in Risposta: " + PostActionError.ToLower + ". L'operazione è abbandonata!", MsgBoxStyle.Exclamation, "Avviso")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        TastoSeloTec = 0
        Call SettaColoreTastiTec()

        LockKey = False

        AbilitaTastiDisplay()

        Timer2.Interval = 200
        Timer2.Enabled = True

        Exit Sub

' Skips the first nine characters of the reply, then takes the first "/"-delimited field as Ris
' and the second as Tokens. For example, "ABC/12/..." gives InStr 4, Ris "ABC", the rest "12/...",
' and then Tokens "12".
yesconferma2:

        Dim Ris, Tokens As String
        Dim Pointer As Integer

        Ris = ""
        Tokens = ""

        Dim sbuff, cData, cOra As String

        ' InStr is 1-based, so Pointer - 1 is the field length and Substring(Pointer) starts just
        ' past the slash.
        Buffer = Buffer.Substring(9)

        Pointer = InStr(1, Buffer, "/")
        Ris = Buffer.Substring(0, Pointer - 1).Trim
        Buffer = Buffer.Substring(Pointer)

        Pointer = InStr(1, Buffer, "/")
        Tokens = Buffer.Substring(0, Pointer - 1).Trim

        Dim okSetOrario As Boolean
        ' A single DateTime.Now reading keeps the hour, minute and second from the same instant.
        Dim adesso As DateTime


' Every retry from here resends the same Ris with sbuff rebuilt from the PC clock; the reply is read again.
richiesta:

        ' This builds hhmmss from one reading of the PC clock, with each part zero-padded to two
        ' digits. For example, 9:05:07 gives "090507". cData holds the minutes here.
        adesso = DateTime.Now
        cOra = adesso.Hour.ToString.Trim.PadLeft(2, "0")
        cData = adesso.Minute.ToString.PadLeft(2, "0")
        sbuff = cOra + cData + adesso.Second.ToString.Trim.PadLeft(2, "0")

        ' For example, Ris "ABC" at 14:03:09 sends "T/ABC/140309/".
        If CommType = 1 Then
            okSetOrario = InviaUnoRS232("T/" + Ris + "/" + sbuff + "/")
        ElseIf CommType = 2 Then
            okSetOrario = InviaUnoUDP("T/" + Ris + "/" + sbuff + "/")
        ElseIf CommType = 3 Then
            okSetOrario = InviaUnoTCP("T/" + Ris + "/" + sbuff + "/")
        ElseIf CommType = 4 Then
            okSetOrario = InviaUnoTCP_DCR("T/" + Ris + "/" + sbuff + "/")
        End If

        If Not okSetOrario OrElse RitornaCom.Length < 2 Then
            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Errore nell'allineamento orario della stampante fiscale! Si prega di riprovare...", MsgBoxStyle.Critical, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            TastoSeloTec = 0
            Call SettaColoreTastiTec()

            LockKey = False

            AbilitaTastiDisplay()

            Timer2.Interval = 200
            Timer2.Enabled = True

            Exit Sub

        Else
            Buffer = RitornaCom

        End If

        sTmp = Buffer.Substring(0, 2)

        ' "00" here means the printer accepted the new time.
        If sTmp = "00" Then GoTo yesallinea


        ' The retry jumps back to richiesta, not richiesta2, so the first step is not repeated.
        If sTmp = "1A" Then  'sta sollecitando oppure azzerando

            System.Threading.Thread.Sleep(50)

            GoTo richiesta
        End If

        If sTmp = cPaperEnd Then
            'sta facendo il paper end per il tentativo di allineamento appena fatto
            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            ' come sopra..
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante sospesa per mancanza CARTA! Inserire la carta e chiudere il messaggio per riprovare.", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            Panel28.Visible = True
            Me.Cursor = Cursors.WaitCursor()

            GoTo richiesta

        End If


        If sTmp = cSpoOpen Then
            'sta facendo lo sportello aperto

            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            'come sopra
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante sospesa per SPORTELLO APERTO! Chiudere lo sportello e chiudere poi il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            Panel28.Visible = True
            Me.Cursor = Cursors.WaitCursor()

            GoTo richiesta
        End If


        If sTmp = cDispNok Then
            ' sta facendo il display disconnesso per il tentativo di chiusura appena fatto

            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            ' come sopra..
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante sospesa per DISPLAY DISCONNESSO! Connettere il display e chiudere il messaggio per riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            Panel28.Visible = True
            Me.Cursor = Cursors.WaitCursor()

            GoTo richiesta

        End If

        ' Code "10" is checked only in this step. It ends the operation without calling
        ' DammiPostaction, and the message asks for the fiscal closure first.
        If sTmp = "10" Then

            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante non eseguita. E' necessario prima eseguire la Chiusura Fiscale!", MsgBoxStyle.Exclamation, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

            TastoSeloTec = 0
            Call SettaColoreTastiTec()
            LockKey = False

            AbilitaTastiDisplay()

            Timer2.Interval = 200
            Timer2.Enabled = True

            Exit Sub

        End If

        DammiPostaction(sTmp)

        Me.Cursor = Cursors.Default
        Panel28.Visible = False

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante non eseguita!  Errore in Risposta: " + PostActionError.ToLower + ". L'operazione è abbandonata!", MsgBoxStyle.Exclamation, "Avviso")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        TastoSeloTec = 0
        Call SettaColoreTastiTec()

        LockKey = False

        AbilitaTastiDisplay()

        Timer2.Interval = 200
        Timer2.Enabled = True

        Exit Sub

' Success path: TastoSeloTec is not reset here, so it stays at 8, unlike the failure paths.
yesallinea:
        Me.Cursor = Cursors.Default
        Panel28.Visible = False

        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Richiesta allineamento orario della stampante eseguita con successo!", MsgBoxStyle.Exclamation, "Avviso")
        If Not BloccaAudio Then My.Computer.Audio.Stop()

        LockKey = False

        AbilitaTastiDisplay()

        Timer2.Interval = 200
        Timer2.Enabled = True

    End Sub

    ''' <summary>
    ''' Reads the last invoice number with a single "X/" request, with no retry loop. It shows the
    ''' number and a second field in Panel303 and then leaves the entry boxes ready.
    ''' </summary>
    Private Sub Button409_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button409.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\click.wav")

        ' Checked before LockKey, so this firmware type is refused even while another exchange
        ' runs.
        If ModelloNewFW Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Funzione gestisci Numero di Fattura per il momento non disponibile per la tipologia di FW della RT (serie GXXX)!", MsgBoxStyle.Critical, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        If LockKey Then Exit Sub

        ChiudiPannelliTec()
        TastoSeloTec = 9
        SettaColoreTastiTec()

        DisabilitaTastiDisplay()

        LockKey = True

        Timer2.Enabled = False

        Dim DatoRitorno As Boolean

        Me.Cursor = Cursors.WaitCursor()
        Label242.Text = "Lettura ultimo numero fattura dalla stampante..."
        Panel28.Visible = True

        Dim Buffer As String
        Dim sTmp As String


        ' linit wraps only the TextBox clears, because TextBox162 has a TextChanged handler that
        ' would otherwise run CheckNum.
        Panel303.Enabled = True
        Label53.Text = ""
        Label54.Text = ""
        Label55.Text = ""
        linit = True
        TextBox161.Text = ""
        TextBox162.Text = ""
        TextBox163.Text = ""
        linit = False

        Panel303.Visible = True

        DatoRitorno = False

        If CommType = 1 Then
            DatoRitorno = InviaUnoRS232("X/")
        ElseIf CommType = 2 Then
            DatoRitorno = InviaUnoUDP("X/")
        ElseIf CommType = 3 Then
            DatoRitorno = InviaUnoTCP("X/")
        ElseIf CommType = 4 Then
            DatoRitorno = InviaUnoTCP_DCR("X/")
        End If


        If Not DatoRitorno Then
            Me.Cursor = Cursors.Default
            Panel28.Visible = False

            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Lettura numero ultima Fattura da stampante non riuscita! Si prega riprovare...", MsgBoxStyle.Critical, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()

        Else
            Buffer = RitornaCom

            ' PadRight(2) gives a short or empty reply two characters, so an empty reply becomes "
            ' " and is reported as a failure instead of throwing.
            sTmp = Buffer.PadRight(2).Substring(0, 2)

            If Not sTmp = "00" Then

                Me.Cursor = Cursors.Default
                Panel28.Visible = False

                If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Lettura numero ultima Fattura da stampante non riuscita! Si prega riprovare...", MsgBoxStyle.Critical, "Avviso")
                If Not BloccaAudio Then My.Computer.Audio.Stop()

            Else

                Dim Stringa, sAp, sOrario As String
                Dim Pointer As Integer

                ' Skips nine characters, then drops three "/" fields. The fourth field is the
                ' number, the fifth is skipped and the sixth is sOrario. For example,
                ' "a/b/c/123/d/0930/" gives sAp "123" and sOrario "0930".
                Stringa = RitornaCom.Substring(9)
                Pointer = InStr(1, Stringa, "/")
                Stringa = Stringa.Substring(Pointer)

                Pointer = InStr(1, Stringa, "/")
                Stringa = Stringa.Substring(Pointer)

                Pointer = InStr(1, Stringa, "/")
                Stringa = Stringa.Substring(Pointer)

                Pointer = InStr(1, Stringa, "/")

                sAp = Stringa.Substring(0, Pointer - 1)

                NumeroFatturaUltimo = 0

                ' The empty check keeps Convert.ToInt64 from being called on "". Leading zeros are
                ' dropped, so "00123" shows as 123 in Label54.
                If sAp.Length > 0 Then NumeroFatturaUltimo = Convert.ToInt64(sAp)

                Stringa = Stringa.Substring(Pointer)
                Pointer = InStr(1, Stringa, "/")
                Stringa = Stringa.Substring(Pointer)
                Pointer = InStr(1, Stringa, "/")
                sOrario = Stringa.Substring(0, Pointer - 1)


                ' On success the panel stays visible, focus goes to TextBox161, the form is
                ' unlocked and TastoSeloTec stays at 9.
                Label53.Text = ""
                Label54.Text = NumeroFatturaUltimo.ToString.Trim
                Label55.Text = sOrario

                Me.Cursor = Cursors.Default
                Panel28.Visible = False

                TextBox161.Focus()

                LockKey = False

                AbilitaTastiDisplay()

                Timer2.Interval = 200
                Timer2.Enabled = True

                Exit Sub

            End If

        End If

        ' Both failure branches end here: the panels are closed, the key selection is reset and
        ' the form is unlocked.
        ChiudiPannelliTec()
        TastoSeloTec = 0
        Call SettaColoreTastiTec()

        LockKey = False

        AbilitaTastiDisplay()

        Timer2.Interval = 200
        Timer2.Enabled = True


    End Sub

    ''' <summary>
    ''' Every edit is checked unless linit is set. On a bad character the whole text is cleared, not
    ''' just that character. The clear fires this handler again with "", which CheckNum accepts, so
    ''' there is no loop.
    ''' </summary>
    Private Sub TextBox162_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox162.TextChanged
        If linit Then Exit Sub
        Dim dato As String

        dato = TextBox162.Text.Trim

        CheckNum(dato)
        If lRitorno Then
            TextBox162.Text = ""
            TextBox162.Focus()
        End If
    End Sub

    Private Sub TextBox161_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox161.KeyPress
        'VERIFICA SE NEL TEXT BOX E' STATO PREMUTO INVIO/ENTER
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            'ESEGUE IL FOCUS IN UN ALTRO TEXT BOX
            TextBox162.Focus()
        End If
    End Sub

    Private Sub TextBox162_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox162.KeyPress
        'VERIFICA SE NEL TEXT BOX E' STATO PREMUTO INVIO/ENTER
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            'ESEGUE IL FOCUS IN UN ALTRO TEXT BOX
            TextBox163.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Last link of the Enter chain that starts at TextBox161.
    ''' </summary>
    Private Sub TextBox163_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox163.KeyPress
        'VERIFICA SE NEL TEXT BOX E' STATO PREMUTO INVIO/ENTER
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then
            'ESEGUE IL FOCUS IN UN ALTRO TEXT BOX
            Button134.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Every character is tested, against ASCII 48 to 57 ("0" to "9"), so pasted or inserted
    ''' text is checked too. An empty string is accepted.
    ''' </summary>
    Private Sub CheckNum(ByVal dato As String)
        'Selezione carattere con codice ascii menore di quello dello zero e maggiore di 9

        dato = dato.Trim

        ' Reset on each call so a previous error does not carry over.
        lRitorno = False

        If dato.Length > 0 Then

            ' The loop does not stop at the first bad character, but the result is the same. For
            ' example, "12a4" fails on "a" (97 > 57), and "-5" fails on "-" (45 < 48).
            For i As Integer = 0 To dato.Length - 1
                If Asc(dato.Substring(i, 1)) < 48 Then
                    lRitorno = True
                Else
                    If Asc(dato.Substring(i, 1)) > 57 Then
                        lRitorno = True
                    End If
                End If
            Next

        End If

        ' The error box appears once per call, however many bad characters there are.
        If lRitorno Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE! I caratteri consentiti sono da 0 a 9!", MsgBoxStyle.Exclamation, "Errore")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Closes the panels, resets the selected key and re-enables the display buttons, but unlike
    ''' Button9_Click it leaves LockKey and Timer2 unchanged.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath + "\audio\click.wav")

        ChiudiPannelliTec()
        TastoSeloTec = 0
        Call SettaColoreTastiTec()

        AbilitaTastiDisplay()

    End Sub

End Class
