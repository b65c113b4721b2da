' Handles the buttons of a form listing fiscal resets (Azzeramenti), whose per-row data sit in
' hidden list boxes aligned by index with the rows of DataGridView1. The main handler checks the
' selected reset, asks twice for confirmation and sends one command to the printer over UDP or
' TCP, depending on CommType. It then reads the shared reply in RispostaSingleCMD and reports the
' result. TastoSeloTX with SettaColoreTastiTX tracks which button is highlighted, and BloccaAudio
' decides whether each sound cue plays.
Imports telreRio.Module1
Imports System.IO.Ports
Imports System.Drawing.Printing

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.xml
Imports iTextSharp.text.html

Imports System.Net.Sockets
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class TXtelematiche
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ListBox3 holds each row's state and ListBox2 its six-character date; both are read with the
    ''' grid's current row index, so they must stay in step with ListBox1 and DataGridView1.
    ''' </summary>
    Friend WithEvents ListBox3 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox

#Region "Dichiarazione Variabili"

#End Region

    ''' <summary>
    ''' Plays the click sound unless audio is muted, then closes the form.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub
    ''' <summary>
    ''' Moves the selected reset from NON TRASMESSO to ESPORTATO. Checks run in order: list not
    ''' empty, valid row, state, number, then date. Two confirmations follow before one command goes
    ''' out, and the printer reply decides the message shown.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Value 3 highlights this button while it works; every validation or refusal exit sets it
        ' back to 0 and repaints.
        TastoSeloTX = 3
        SettaColoreTastiTX()
        ' ListBox1 holds the reset numbers, so an empty list means there is nothing to change.
        If ListBox1.Items.Count = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessun Azzeramento Fiscale è presente nell'Elenco degli Azzeramenti Fiscali!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If
        Dim selRow As Integer
        Dim NumeroSingolo As String = ""
        Dim DataSingola As String = ""
        Dim StatoSingolo As String = ""
        Dim Risp As MsgBoxResult
        ' The grid's row index is also used as the index into all three list boxes.
        selRow = DataGridView1.CurrentRow.Index
        If selRow < 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Selezionare nell'elenco l'Azzeramento Fiscale in stato NON TRASMESSO da portare a stato ESPORTATO!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If

        ' Only the states "0" and "1" count as NON TRASMESSO; any other value stops the operation.
        StatoSingolo = ListBox3.Items.Item(selRow).ToString.Trim
        If StatoSingolo <> "1" And StatoSingolo <> "0" Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! L'Azzeramento selezionato in elenco non è nello stato NON TRASMESSO!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If

        NumeroSingolo = ListBox1.Items.Item(selRow).ToString.Trim
        ' Rewrites the number through an integer so leading zeros drop, for example "0042" becomes
        ' "42"; it must be numeric text, since Convert.ToInt32 raises otherwise, and an empty
        ' string is left as is.
        If NumeroSingolo.Length > 0 Then
            Dim MyInt As Integer = Convert.ToInt32(NumeroSingolo)
            NumeroSingolo = MyInt.ToString.Trim
        End If

        DataSingola = ListBox2.Items.Item(selRow).ToString.Trim
        ' The date must be exactly six characters because it is placed twice, unchanged, into the
        ' command string.
        If DataSingola.Length <> 6 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Operazione non possibile! Impossibile acquisire la Data di creazione dell'Azzeramento selezionato.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TastoSeloTX = 0
            SettaColoreTastiTX()
            DataGridView1.Focus()
            Exit Sub
        End If

        ' Both prompts use DefaultButton2, so pressing Enter answers No and leaves the reset
        ' unchanged.
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Risp = MsgBox("ATTENZIONE!! E' richiesto il cambio di stato da NON TRASMESSO a ESPORTATO per l'Azzeramento Fiscale " & NumeroSingolo & ". Si ricorda che, nel caso l'Azzeramento rientri nei giorni di trasmissione previsti dalla stampante fiscale, con il cambio di stato in ESPORTATO la stampante fiscale non trasmetterà più questo Azzeramento. Si conferma il cambio di stato?", MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If Risp = MsgBoxResult.No Then
            TastoSeloTX = 0
            SettaColoreTastiTX()
            Exit Sub
        End If

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Risp = MsgBox("ATTENZIONE!! Per il cambio di stato in ESPORTATO dell'Azzeramento selezionato è necessaria una seconda conferma. Si confema il cambio di stato?", MsgBoxStyle.Question + MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If Risp = MsgBoxResult.No Then
            TastoSeloTX = 0
            SettaColoreTastiTX()
            Exit Sub
        End If

        Dim OkRx As Boolean = False
        ' Both transports take the same command string, return whether a reply arrived and leave
        ' that reply in RispostaSingleCMD.
        If CommType = 2 Then
            OkRx = InviaLeggiXMLUDP("1/98/4/" & DataSingola & "/" & DataSingola & "/1/")
        Else
            OkRx = InviaLeggiXMLTCP("1/98/4/" & DataSingola & "/" & DataSingola & "/1/")
        End If

        If OkRx = False Then
        Else
            ' A reply starting with "00" counts as success; the busy cursor, label and panel are
            ' cleared before the message, and TastoSeloTX is not reset on this path.
            If RispostaSingleCMD.Substring(0, 2) = "00" Then
                Cursor = Cursors.Default
                Label222.Text = ""
                Panel23.Visible = False

                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Cambio stato in ESPORTATO eseguito con successo! Verificare nell'elenco dopo aver avviato una nuova ricerca con il tasto AVVIA RICERCA.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Exit Sub
            End If
        End If

        ' Reached when no reply arrived or the reply did not start with "00".
        Cursor = Cursors.Default
        Label222.Text = ""
        Panel23.Visible = False

        ' Generic text, replaced when the reply equals "1A" or one of the printer status constants
        ' cPaperEnd, cSpoOpen or cDispNok.
        Dim StrMsg As String = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Si prega di riprovare..."
        If RispostaSingleCMD = "1A" Then
            StrMsg = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Stampante BUSY! Si prega di riprovare..."
        ElseIf RispostaSingleCMD = cPaperEnd Then
            StrMsg = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Stampante in FINE CARTA! Si prega di riprovare..."
        ElseIf RispostaSingleCMD = cSpoOpen Then
            StrMsg = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Stampante in SPORTELLO APERTO! Si prega di riprovare..."
        ElseIf RispostaSingleCMD = cSpoOpen Then
            StrMsg = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Stampante in SPORTELLO APERTO! Si prega di riprovare..."
        ElseIf RispostaSingleCMD = cDispNok Then
            StrMsg = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Stampante in DISPLAY DISCONNESSO! Si prega di riprovare..."
        Else
            Try
                ' DammiPostaction is expected to fill MsgCodice and MsgDescrizione for the reply
                ' code; any exception falls back to the generic text.
                DammiPostaction(RispostaSingleCMD)
                StrMsg = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare..."
            Catch ex As Exception
                StrMsg = "ATTENZIONE!! Cambio stato Azzeramento in ESPORTATO non riuscito! Si prega di riprovare..."
            End Try
        End If

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
        MsgBox(StrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Errore")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
    End Sub
    ''' <summary>
    ''' Same behaviour as PictureBox2: click sound, then close.
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub
    Private Sub PictureBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' DocuSele and SeleDocumento are set before Documentazione is shown, and this form is only
        ' hidden, not closed, so its state remains.
        DocuSele = 8
        SeleDocumento = 1
        Documentazione.Show()
        Me.Hide()
    End Sub

End Class
