Imports System.Threading
Imports System.IO.Ports
Imports System.Data.Odbc

Partial Public Class UsoComeECR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Assigns the void function to the PLU price key. Reads setting 29 and writes 48 only if the
    ''' current value differs.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        ' Every sound in this handler is gated by BloccaAudio; when it is True the flow is the
        ' same but silent. My.Computer.Audio.Play with no play mode plays in the background, so
        ' the handler carries on at once.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' The click sound plays before this check, so a click during a running exchange is still
        ' heard but does nothing else.
        If LockKey = True Then Exit Sub
        ' The confirmation sound starts just before the modal dialog opens, so it can still be
        ' playing while the user reads the question.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        ' DefaultButton2 makes No the default, so pressing Enter does not reprogram the key.
        Dim risposta = MsgBox("ATTENZIONE!! Si conferma la programmazione della funzione di ANNULLO sul tasto PREZZO PLU?", (MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2), "Richiesta di Conferma")
        ' Stops the confirmation sound as soon as the dialog closes, whichever button was chosen.
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        ' The dialog offers only Yes and No, so any answer other than No goes on to program the
        ' key. Declining exits before LockKey, Timer2 or the cursor are touched, so nothing needs
        ' restoring.
        If risposta = MsgBoxResult.No Then Exit Sub
        ' From here every exit goes through either the success block or ERR000, and both set
        ' LockKey back to False. A new exit added below must do the same, or the buttons that
        ' check LockKey stay blocked.
        LockKey = True
        ' Timer2 stays stopped for the whole exchange and is restarted at 200 ms on both exits, so
        ' no Timer2 tick falls between a command and the read of its reply.
        Timer2.Enabled = False
        ' The wait cursor is set back to Default on both exits.
        Me.Cursor = Cursors.WaitCursor

        ' res holds the Boolean result of the latest send. A False result counts as failure
        ' without RitornaCom being looked at.
        Dim res As Boolean = False
        ' fstr holds the reply text and is cut shorter as each field is parsed.
        Dim fstr As String = ""
        Dim comando As String = ""
        Dim percent As String = ""
        Dim quantita_clienti As String = ""
        ' ind holds the 1-based position that InStr returns, or 0 when there is no slash.
        Dim ind As Integer = 0
        ' Read command for setting 29. Button8_Click uses the same B/number/0/ shape for setting
        ' 4.
        Dim Stringa As String = "B/29/0/"

        ' CommType 1 sends over RS232, 2 over UDP, and any other value over TCP.
        If CommType = 1 Then
            ' The same command string goes out through whichever transport CommType selects. The
            ' reply handling below is the same for all three.
            res = InviaUnoRS232(Stringa)
        ElseIf CommType = 2 Then
            res = InviaUnoUDP(Stringa)
        Else
            res = InviaUnoTCP(Stringa)
        End If

        ' A send failure and a reply not starting with "00" both jump to ERR000. ERR000 shows the
        ' failure message and restores the cursor, LockKey and Timer2.
        If res = False Then
            GoTo ERR000
        End If

        ' The reply is taken from RitornaCom right after the send, before any further command is
        ' issued.
        fstr = RitornaCom
        ' The reply must be at least two characters long. Its first two characters are the status
        ' code.
        comando = fstr.Substring(0, 2)
        ' Only the exact status "00" counts as success. Any other code, such as "01", takes the
        ' failure path.
        If comando <> "00" Then
            GoTo ERR000
        End If

        ' Skips the first nine characters. The rest is slash-separated fields, and the second
        ' field is the current value. Example: rest "1/48/" gives ind 2 and first field "1"; then
        ' "48/" gives ind 3 and value "48".
        fstr = fstr.Substring(9)

        ' InStr is 1-based and returns 0 when no slash is found. So ind - 1 is the field length,
        ' and Substring(ind) starts just after the slash.
        ind = InStr(1, fstr, "/", CompareMethod.Text)
        ' Without this check, a missing slash would give Substring a length of -1.
        If ind = 0 Then
            GoTo ERR000
        End If
        ' Example: from "123/48/", ind is 4 and this takes the three characters "123". Only the
        ' second field decides whether a write is sent.
        percent = fstr.Substring(0, ind - 1).Trim

        ' Drops the first field and its slash, so "123/48/" becomes "48/".
        fstr = fstr.Substring(ind)
        ' The second field must also end with a slash. A reply ending in "48" with no slash goes
        ' to ERR000 even though the value is present.
        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If

        ' Trim removes surrounding spaces, so a padded field such as " 48 " still equals "48"
        ' below. The comparison is on text, so "048" would not match and would cause a write.
        quantita_clienti = fstr.Substring(0, ind - 1).Trim
        ' Writes only when the value differs. If it already equals 48, no command is sent and
        ' success is still reported.
        If quantita_clienti <> "48" Then
            ' Write command: the setting number, then the fields 1 and 0, then the new value 48.
            Stringa = "G/29/1/0/48/"
            If CommType = 1 Then
                res = InviaUnoRS232(Stringa)
            ElseIf CommType = 2 Then
                res = InviaUnoUDP(Stringa)
            Else
                res = InviaUnoTCP(Stringa)
            End If
            If res = False Then
                GoTo ERR000
            End If
            fstr = RitornaCom
            ' The write reply is checked only for its "00" status; its body is not parsed.
            comando = fstr.Substring(0, 2)
            If comando <> "00" Then
                GoTo ERR000
            End If
        End If

        ' Reached after a good read followed either by a good write or by a value that already
        ' matched.
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Programmazione tasto eseguita con successo!", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        ' Timer2 restarts at 200 ms, whatever interval it had before this handler stopped it.
        Timer2.Interval = 200
        Timer2.Enabled = True
        Me.Cursor = Cursors.Default
        ' Exit Sub keeps the success path from falling through into ERR000.
        Exit Sub
' Reached only by GoTo, after a failed send, a status other than "00", or a field with no closing
' slash.
ERR000:
        ' Does the same restoring as the success path: cursor, LockKey and Timer2 at 200 ms, with
        ' the AVVISO sound before the message.
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Programmazione ANNULLO su tasto PREZZO PLU non riuscita! Si prega di riprovare...", (MsgBoxStyle.Critical), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Assigns the goods-return function to the invoice key. Reads setting 4 and writes 45 only if
    ''' the current value differs. Parsing and exits follow Button9_Click.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ' Follows the same sequence as Button9_Click. Only the setting number, the target value
        ' and the messages differ.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim risposta = MsgBox("ATTENZIONE!! Si conferma la programmazione della funzione di RESO MERCE sul tasto FATTURA?", (MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2), "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If risposta = MsgBoxResult.No Then Exit Sub
        LockKey = True
        Timer2.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Dim res As Boolean = False
        Dim fstr As String = ""
        Dim comando As String = ""
        Dim percent As String = ""
        Dim quantita_clienti As String = ""
        Dim ind As Integer = 0
        ' Read command for setting 4, in the same B/number/0/ shape as Button9_Click.
        Dim Stringa As String = "B/4/0/"

        If CommType = 1 Then
            res = InviaUnoRS232(Stringa)
        ElseIf CommType = 2 Then
            res = InviaUnoUDP(Stringa)
        Else
            res = InviaUnoTCP(Stringa)
        End If

        If res = False Then
            GoTo ERR000
        End If

        fstr = RitornaCom
        comando = fstr.Substring(0, 2)
        If comando <> "00" Then
            GoTo ERR000
        End If

        ' Uses the same nine-character skip and two-field parse as Button9_Click, so the reply to
        ' "B/4/0/" must have the same layout.
        fstr = fstr.Substring(9)

        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If
        percent = fstr.Substring(0, ind - 1).Trim

        fstr = fstr.Substring(ind)
        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If

        ' Example: a reply body "1/47/" leaves "47" here. That differs from "45", so the write
        ' below is sent.
        quantita_clienti = fstr.Substring(0, ind - 1).Trim
        ' If the value is already 45, nothing is written and success is still reported.
        If quantita_clienti <> "45" Then
            ' Writes 45 to setting 4, in the same G/number/1/0/value/ shape as the other writes.
            Stringa = "G/4/1/0/45/"
            If CommType = 1 Then
                res = InviaUnoRS232(Stringa)
            ElseIf CommType = 2 Then
                res = InviaUnoUDP(Stringa)
            Else
                res = InviaUnoTCP(Stringa)
            End If
            If res = False Then
                GoTo ERR000
            End If
            fstr = RitornaCom
            comando = fstr.Substring(0, 2)
            If comando <> "00" Then
                GoTo ERR000
            End If
        End If

        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Programmazione tasto eseguita con successo!", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Me.Cursor = Cursors.Default
        Exit Sub
' Restores LockKey, the cursor and Timer2 just as the success path does, so a failed attempt can
' be retried at once.
ERR000:
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Programmazione RESO MERCE su tasto FATTURA non riuscita! Si prega di riprovare...", (MsgBoxStyle.Critical), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Restores the invoice and PLU price keys by writing 58 to setting 29 and 47 to setting 4.
    ''' Only setting 29 is read; setting 4 is always written.
    ''' </summary>
    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        ' Restores two settings in a fixed order: setting 29 first, then setting 4.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim risposta = MsgBox("ATTENZIONE!! Si conferma il ripristino della programmazione dei tasti FATTURA e PREZZO PLU?", (MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2), "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If risposta = MsgBoxResult.No Then Exit Sub
        LockKey = True
        Timer2.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Dim res As Boolean = False
        Dim fstr As String = ""
        Dim comando As String = ""
        Dim percent As String = ""
        Dim quantita_clienti As String = ""
        Dim ind As Integer = 0
        ' Only setting 29 is read. Its current value decides whether the first write is sent.
        Dim Stringa As String = "B/29/0/"

        If CommType = 1 Then
            res = InviaUnoRS232(Stringa)
        ElseIf CommType = 2 Then
            res = InviaUnoUDP(Stringa)
        Else
            res = InviaUnoTCP(Stringa)
        End If

        If res = False Then
            GoTo ERR000
        End If

        fstr = RitornaCom
        comando = fstr.Substring(0, 2)
        If comando <> "00" Then
            GoTo ERR000
        End If

        fstr = fstr.Substring(9)

        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If
        percent = fstr.Substring(0, ind - 1).Trim

        fstr = fstr.Substring(ind)
        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If

        ' Example: if this reads "48", as Button9_Click leaves it, that differs from "58" and
        ' setting 29 is written back to 58.
        quantita_clienti = fstr.Substring(0, ind - 1).Trim
        ' If this write fails, ERR000 is reached before the setting 4 write, so setting 4 is left
        ' as it was.
        If quantita_clienti <> "58" Then
            ' Write command for setting 29 with value 58, in the G/number/1/0/value/ shape.
            Stringa = "G/29/1/0/58/"
            If CommType = 1 Then
                res = InviaUnoRS232(Stringa)
            ElseIf CommType = 2 Then
                res = InviaUnoUDP(Stringa)
            Else
                res = InviaUnoTCP(Stringa)
            End If
            If res = False Then
                GoTo ERR000
            End If
            fstr = RitornaCom
            comando = fstr.Substring(0, 2)
            If comando <> "00" Then
                GoTo ERR000
            End If
        End If
        ' Setting 4 is written whatever setting 29 reads, since setting 4 is never read here.
        Stringa = "G/4/1/0/47/"
        ' Reached once setting 29 already reads 58 or has just been written. Count of commands: a
        ' read value of "58" gives two exchanges (read, then the setting 4 write); any other value
        ' gives three.
        If CommType = 1 Then
            res = InviaUnoRS232(Stringa)
        ElseIf CommType = 2 Then
            res = InviaUnoUDP(Stringa)
        Else
            res = InviaUnoTCP(Stringa)
        End If
        If res = False Then
            GoTo ERR000
        End If
        ' The status of this last write alone decides between the success message and ERR000.
        fstr = RitornaCom
        comando = fstr.Substring(0, 2)
        If comando <> "00" Then
            GoTo ERR000
        End If

        ' Success means setting 29 reads or was written to 58, and the setting 4 write returned
        ' "00".
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Programmazione di ripristino tasti eseguita con successo!", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Me.Cursor = Cursors.Default
        Exit Sub
' Also reached when the setting 4 write fails after setting 29 was already written. Setting 29
' then keeps 58, and a retry reads it and skips the first write.
ERR000:
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        ' Unlike the other failure paths, this message uses the Exclamation style rather than
        ' Critical.
        MsgBox("ATTENZIONE!! Programmazione di ripristino tasti non riuscita! Si prega di riprovare...", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Assigns the goods-return function to the goods-return key. Reads with "B/25/" and writes 45
    ''' to setting 25 only if the current value differs.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        ' Follows the same flow as Button9_Click, applied to setting 25 with target value 45.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim risposta = MsgBox("ATTENZIONE!! Si conferma la programmazione della funzione RESO MERCE sul tasto RESO MERCE?", (MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2), "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If risposta = MsgBoxResult.No Then Exit Sub
        LockKey = True
        Timer2.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Dim res As Boolean = False
        Dim fstr As String = ""
        Dim comando As String = ""
        Dim percent As String = ""
        Dim quantita_clienti As String = ""
        Dim ind As Integer = 0
        ' This read command ends after the setting number, without the "0/" field that
        ' Button9_Click and Button8_Click send.
        Dim Stringa As String = "B/25/"

        ' The shorter read command goes through the same CommType dispatch as the others.
        If CommType = 1 Then
            res = InviaUnoRS232(Stringa)
        ElseIf CommType = 2 Then
            res = InviaUnoUDP(Stringa)
        Else
            res = InviaUnoTCP(Stringa)
        End If

        If res = False Then
            GoTo ERR000
        End If

        fstr = RitornaCom
        comando = fstr.Substring(0, 2)
        If comando <> "00" Then
            GoTo ERR000
        End If

        ' The reply to "B/25/" gets the same nine-character skip and two-field parse as the
        ' replies to "B/29/0/", so it must have the same layout.
        fstr = fstr.Substring(9)

        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If
        percent = fstr.Substring(0, ind - 1).Trim

        fstr = fstr.Substring(ind)
        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If

        ' Example: a reply body "1/47/" leaves "47" here, so 45 is written below.
        quantita_clienti = fstr.Substring(0, ind - 1).Trim
        ' If the value is already 45, nothing is written and success is still reported.
        If quantita_clienti <> "45" Then
            ' The write keeps the 1/0/ fields even though this handler's read command has no 0/
            ' field.
            Stringa = "G/25/1/0/45/"
            If CommType = 1 Then
                res = InviaUnoRS232(Stringa)
            ElseIf CommType = 2 Then
                res = InviaUnoUDP(Stringa)
            Else
                res = InviaUnoTCP(Stringa)
            End If
            If res = False Then
                GoTo ERR000
            End If
            fstr = RitornaCom
            comando = fstr.Substring(0, 2)
            If comando <> "00" Then
                GoTo ERR000
            End If
        End If

        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Programmazione tasto eseguita con successo!", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Me.Cursor = Cursors.Default
        Exit Sub
ERR000:
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        ' Like the failure message in Button11_Click, this one uses the Exclamation style.
        MsgBox("ATTENZIONE!! Programmazione RESO MERCE su tasto RESO MERCE non riuscita! Si prega di riprovare...", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Assigns the void function to the void key. Reads with "B/17/" and writes 48 to setting 17
    ''' only if the current value differs.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        ' Follows the same flow as Button12_Click, applied to setting 17 with target value 48.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey = True Then Exit Sub
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim risposta = MsgBox("ATTENZIONE!! Si conferma la programmazione della funzione ANNULLO sul tasto ANNUL.?", (MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2), "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If risposta = MsgBoxResult.No Then Exit Sub
        LockKey = True
        Timer2.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Dim res As Boolean = False
        Dim fstr As String = ""
        Dim comando As String = ""
        Dim percent As String = ""
        Dim quantita_clienti As String = ""
        Dim ind As Integer = 0
        ' Like "B/25/", this read command has no trailing 0/ field.
        Dim Stringa As String = "B/17/"

        If CommType = 1 Then
            res = InviaUnoRS232(Stringa)
        ElseIf CommType = 2 Then
            res = InviaUnoUDP(Stringa)
        Else
            res = InviaUnoTCP(Stringa)
        End If

        If res = False Then
            GoTo ERR000
        End If

        fstr = RitornaCom
        comando = fstr.Substring(0, 2)
        If comando <> "00" Then
            GoTo ERR000
        End If

        fstr = fstr.Substring(9)

        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If
        percent = fstr.Substring(0, ind - 1).Trim

        fstr = fstr.Substring(ind)
        ind = InStr(1, fstr, "/", CompareMethod.Text)
        If ind = 0 Then
            GoTo ERR000
        End If

        ' Example: a reply body "1/50/" leaves "50", which differs from "48", so the write below
        ' is sent.
        quantita_clienti = fstr.Substring(0, ind - 1).Trim
        ' If the value is already 48, nothing is written and success is still reported.
        If quantita_clienti <> "48" Then
            ' Writes 48 to setting 17 in the full G/number/1/0/value/ shape.
            Stringa = "G/17/1/0/48/"
            If CommType = 1 Then
                res = InviaUnoRS232(Stringa)
            ElseIf CommType = 2 Then
                res = InviaUnoUDP(Stringa)
            Else
                res = InviaUnoTCP(Stringa)
            End If
            If res = False Then
                GoTo ERR000
            End If
            fstr = RitornaCom
            comando = fstr.Substring(0, 2)
            If comando <> "00" Then
                GoTo ERR000
            End If
        End If

        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Programmazione tasto eseguita con successo!", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Me.Cursor = Cursors.Default
        Exit Sub
ERR000:
        Me.Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
        ' Uses the Exclamation style, as Button11_Click and Button12_Click do.
        MsgBox("ATTENZIONE!! Programmazione ANNULLO su tasto ANNUL. non riuscita! Si prega di riprovare...", (MsgBoxStyle.Exclamation), "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Each keypad image sends one ")/" key code through InviaTasto, with no LockKey check, so
    ''' these clicks are not blocked during a programming exchange. Codes 10, 11, 15 and 7 are each
    ''' sent by two different images.
    ''' </summary>
    Private Sub PictureBox119_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox119.Click
        ' The keypad handlers send their code as soon as the image is clicked. They show no
        ' confirmation dialog, play no sound, and leave the cursor and Timer2 unchanged.
        InviaTasto(")/10/1/")
    End Sub
    Private Sub PictureBox120_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox120.Click
        ' In this block the codes fall into columns spaced 32 apart. For example, 9, 41, 73, 105
        ' and 137 come from PictureBox120, 113, 106, 99 and 92.
        InviaTasto(")/9/1/")
    End Sub
    Private Sub PictureBox121_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox121.Click
        InviaTasto(")/8/1/")
    End Sub
    Private Sub PictureBox112_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox112.Click
        ' Example of the column spacing: 42 is 10 plus 32, and 74 in PictureBox105 is 42 plus 32.
        InviaTasto(")/42/1/")
    End Sub
    Private Sub PictureBox113_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox113.Click
        InviaTasto(")/41/1/")
    End Sub
    Private Sub PictureBox114_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox114.Click
        InviaTasto(")/40/1/")
    End Sub
    Private Sub PictureBox105_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox105.Click
        InviaTasto(")/74/1/")
    End Sub
    Private Sub PictureBox106_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox106.Click
        InviaTasto(")/73/1/")
    End Sub
    Private Sub PictureBox107_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox107.Click
        InviaTasto(")/72/1/")
    End Sub
    Private Sub PictureBox98_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox98.Click
        ' 106 continues the column 10, 42, 74, and 138 in PictureBox91 ends it.
        InviaTasto(")/106/1/")
    End Sub
    Private Sub PictureBox99_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox99.Click
        InviaTasto(")/105/1/")
    End Sub
    Private Sub PictureBox100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox100.Click
        InviaTasto(")/104/1/")
    End Sub
    ''' <summary>
    ''' Same code as PictureBox33.
    ''' </summary>
    Private Sub PictureBox90_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox90.Click
        InviaTasto(")/15/1/")
    End Sub
    ''' <summary>
    ''' This code is sent as ")/138/" without the trailing "1/" that the other images carry.
    ''' </summary>
    Private Sub PictureBox91_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox91.Click
        InviaTasto(")/138/")
    End Sub
    Private Sub PictureBox92_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox92.Click
        InviaTasto(")/137/1/")
    End Sub
    Private Sub PictureBox93_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox93.Click
        InviaTasto(")/136/1/")
    End Sub
    Private Sub PictureBox95_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox95.Click
        InviaTasto(")/134/1/")
    End Sub
    Private Sub PictureBox96_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox96.Click
        InviaTasto(")/142/1/")
    End Sub
    Private Sub PictureBox97_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox97.Click
        ' 107, 75, 43 and 11, from PictureBox97, 104, 111 and 118, form another column spaced 32
        ' apart.
        InviaTasto(")/107/1/")
    End Sub
    Private Sub PictureBox104_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox104.Click
        InviaTasto(")/75/1/")
    End Sub
    Private Sub PictureBox111_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox111.Click
        InviaTasto(")/43/1/")
    End Sub
    ''' <summary>
    ''' Same code as PictureBox37.
    ''' </summary>
    Private Sub PictureBox118_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox118.Click
        InviaTasto(")/11/1/")
    End Sub
    Private Sub PictureBox102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox102.Click
        ' 102, 70, 38 and 6, from PictureBox102, 109, 116 and 123, form another column spaced 32
        ' apart.
        InviaTasto(")/102/1/")
    End Sub
    Private Sub PictureBox109_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox109.Click
        InviaTasto(")/70/1/")
    End Sub
    Private Sub PictureBox116_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox116.Click
        InviaTasto(")/38/1/")
    End Sub
    Private Sub PictureBox123_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox123.Click
        InviaTasto(")/6/1/")
    End Sub
    Private Sub PictureBox103_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox103.Click
        ' 110, 78 and 46, from PictureBox103, 110 and 117, step down by 32 in the same way.
        InviaTasto(")/110/1/")
    End Sub
    Private Sub PictureBox110_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox110.Click
        InviaTasto(")/78/1/")
    End Sub
    Private Sub PictureBox117_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox117.Click
        InviaTasto(")/46/1/")
    End Sub
    ''' <summary>
    ''' Same code as PictureBox21.
    ''' </summary>
    Private Sub PictureBox122_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox122.Click
        ' Code 7 is also sent by PictureBox22; PictureBox21 sends 23.
        InviaTasto(")/7/1/")
    End Sub
    Private Sub PictureBox115_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox115.Click
        ' 7, 39, 71, 103 and 135, from PictureBox122, 115, 108, 101 and 94, form one more column
        ' spaced 32 apart.
        InviaTasto(")/39/1/")
    End Sub
    Private Sub PictureBox108_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox108.Click
        InviaTasto(")/71/1/")
    End Sub
    Private Sub PictureBox101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox101.Click
        InviaTasto(")/103/1/")
    End Sub
    Private Sub PictureBox94_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox94.Click
        InviaTasto(")/135/1/")
    End Sub
    Private Sub PictureBox43_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox43.Click
        ' From PictureBox43 downward, this run of images sends codes between 1 and 29, mostly in
        ' ascending order, and every one includes the "1/" field.
        InviaTasto(")/1/1/")
    End Sub
    Private Sub PictureBox42_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox42.Click
        InviaTasto(")/2/1/")
    End Sub
    Private Sub PictureBox41_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox41.Click
        InviaTasto(")/3/1/")
    End Sub
    Private Sub PictureBox40_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox40.Click
        InviaTasto(")/4/1/")
    End Sub
    ''' <summary>
    ''' Same code as PictureBox119.
    ''' </summary>
    Private Sub PictureBox39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox39.Click
        ' Sits between codes 4 and 5 in this run of images.
        InviaTasto(")/10/1/")
    End Sub
    Private Sub PictureBox38_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox38.Click
        InviaTasto(")/5/1/")
    End Sub
    Private Sub PictureBox37_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox37.Click
        InviaTasto(")/11/1/")
    End Sub
    Private Sub PictureBox36_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox36.Click
        InviaTasto(")/12/1/")
    End Sub
    Private Sub PictureBox35_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox35.Click
        InviaTasto(")/13/1/")
    End Sub
    Private Sub PictureBox34_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox34.Click
        InviaTasto(")/14/1/")
    End Sub
    Private Sub PictureBox33_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox33.Click
        InviaTasto(")/15/1/")
    End Sub
    Private Sub PictureBox32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox32.Click
        ' 19 comes before 16, 17 and 18 in this run of images.
        InviaTasto(")/19/1/")
    End Sub
    Private Sub PictureBox31_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox31.Click
        InviaTasto(")/16/1/")
    End Sub
    Private Sub PictureBox14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox14.Click
        InviaTasto(")/17/1/")
    End Sub
    Private Sub PictureBox15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox15.Click
        InviaTasto(")/18/1/")
    End Sub
    Private Sub PictureBox16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox16.Click
        InviaTasto(")/24/1/")
    End Sub
    Private Sub PictureBox17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox17.Click
        ' 29 is sent between 24 and 20 in this run of images.
        InviaTasto(")/29/1/")
    End Sub
    Private Sub PictureBox18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox18.Click
        InviaTasto(")/20/1/")
    End Sub
    Private Sub PictureBox19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox19.Click
        InviaTasto(")/21/1/")
    End Sub
    Private Sub PictureBox20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox20.Click
        InviaTasto(")/22/1/")
    End Sub
    Private Sub PictureBox21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox21.Click
        InviaTasto(")/23/1/")
    End Sub
    Private Sub PictureBox22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox22.Click
        ' Code 7 is also sent by PictureBox122.
        InviaTasto(")/7/1/")
    End Sub
End Class
