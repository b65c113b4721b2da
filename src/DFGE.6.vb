Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports itextsharp.text
Imports itextsharp.text.pdf


Partial Public Class DFGE
    Inherits System.Windows.Forms.Form

    Private Sub RicercaDailyNew()
        ' lErrore starts False and stays False only if the method reaches its normal end, so
        ' callers can test it after return.
        lErrore = False
        Me.Cursor = Cursors.WaitCursor
        Me.Label222.Text = "Richiesta Documenti giornata aperta in corso..."
        Me.Panel23.Visible = True
        ' DoEvents lets the wait cursor, label and panel repaint before the blocking send.
        My.Application.DoEvents()

        Dim SendCMD As String
        Dim r As String = ""
        Dim CasValue As String
        Dim NumCapoazienda As String
        Dim NumReparto As String
        Dim NumDoc As String
        Dim NumReso As Long
        Dim NumTotReparto As Long
        Dim NumTotDoc As Long
        Dim NumRiga As Integer
        Dim NumRowToRead As Integer
        Dim posrt As Integer
        Dim p1 As Integer
        Dim CasTipoDocumento As String

        Dim ris As Boolean = False
        SendCMD = "X/"
        ' A CommType outside 1–4 calls no sender, so ris stays False and the error path runs.
        If CommType = 1 Then
            ris = InviaSingleRS232(SendCMD)
        ElseIf CommType = 2 Then
            ris = InviaSingleUDP(SendCMD)
        ElseIf CommType = 3 Then
            ris = InviaSingleTCP(SendCMD)
        ElseIf CommType = 4 Then
            ris = InviaSingleTCP_DCR(SendCMD)
        End If
        If ris = False Then GoTo ErroreRichiesta

        r = Me.RispostaSingleCMD
        ' The reply needs at least ten characters: the first nine are skipped and the fields
        ' follow.
        If r.Length < 10 Then GoTo ErroreRichiesta
        r = r.Substring(9)
        NumCapoazienda = ""
        NumReparto = ""
        NumDoc = ""
        p1 = 0
        CasValue = ""
        CasTipoDocumento = ""
        NumReso = 0
        NumTotReparto = 0
        NumTotDoc = 0
        ' This reads up to five slash-terminated fields: open flag, reso count, document type,
        ' department count and document count. For example, "0/3/F/5/12/" gives CasValue "0",
        ' NumReso 3, NumTotReparto 5 and NumTotDoc 12.
        For posrt = 0 To 4
            ' InStr is 1-based, so Substring(0, p1 - 1) is the text before the slash. If no slash
            ' is found, r is unchanged and every remaining field keeps its empty or zero value.
            p1 = InStr(1, r, "/", CompareMethod.Text)
            If p1 > 0 Then
                If posrt = 0 Then
                    CasValue = r.Substring(0, p1 - 1).Trim
                ElseIf posrt = 1 Then
                    'numero capoazienda
                    NumCapoazienda = r.Substring(0, p1 - 1).Trim
                    If NumCapoazienda.Length > 0 Then
                        ' A non-numeric field makes Convert.ToInt32 throw here, and this method
                        ' does not catch it.
                        NumReso = Convert.ToInt32(NumCapoazienda)
                    End If
                ElseIf posrt = 2 Then
                    CasTipoDocumento = r.Substring(0, p1 - 1).Trim
                ElseIf posrt = 3 Then
                    'numero reparto
                    NumReparto = r.Substring(0, p1 - 1).Trim
                    If NumReparto.Length > 0 Then
                        NumTotReparto = Convert.ToInt32(NumReparto)
                    End If
                ElseIf posrt = 4 Then
                    'numero documento
                    NumDoc = r.Substring(0, p1 - 1).Trim
                    If NumDoc.Length > 0 Then
                        NumTotDoc = Convert.ToInt32(NumDoc)
                    End If
                End If
                r = r.Substring(p1)
            End If
        Next

        'Attueu la gestione documenti -------------------------------------------
        If CasValue = "1" Then
            'E' aperto un documneto
            Me.Label222.Text = ""
            Me.Panel23.Visible = False
            Me.Cursor = Cursors.Default
            ' Play runs in the background while the modal MsgBox waits, and Stop ends the sound
            ' once the user dismisses the box.
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! E' presente un documento aperto! Si prega di chiudere il documento e riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            ' A flag of "1" means a document is still open, and the download is refused until it
            ' is closed.
            Me.lErrore = True
            Exit Sub
        End If
        'NON esistono documenti ------------------------------------------------
        If NumReso = 0 And NumTotReparto = 0 And NumTotDoc = 0 Then
            'NON esistono documenti
            Me.Label222.Text = ""
            Me.Panel23.Visible = False
            Me.Cursor = Cursors.Default
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessuno Scontrino o Fattura o Nota di Credito è al momento presente nella giornata aperta!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            ' The download is skipped only when all three counts are zero; the document-type field
            ' plays no part in this test.
            Me.lErrore = True
            Exit Sub
        End If

        'Faccio la richiesta dei docuemnti presenti in memoria ------------------
        SendCMD = "@/1/0//////" + TipoDFGE.ToString.Trim + "/"
        Me.Label222.Text = "Aquisizione documenti della giornata aperta..."
        My.Application.DoEvents()
        If CommType = 1 Then
            ris = InviaSingleRS232(SendCMD)
        ElseIf CommType = 2 Then
            ris = InviaSingleUDP(SendCMD)
        ElseIf CommType = 3 Then
            ris = InviaSingleTCP(SendCMD)
        ElseIf CommType = 4 Then
            ris = InviaSingleTCP_DCR(SendCMD)
        End If
        If ris = False Then GoTo ErroreRichiesta

        'analizzo  i docuemnti della giornata aperta --------------------------------
        SendCMD = "*//10/"

        ' NumRiga counts the records received, starting from 1, and is shown in the progress
        ' label.
        NumRiga = 1
        NumRowToRead = 10
        Dim chkfinerighe As Boolean
        Dim chkRxEOT As Boolean
        Dim stmp1 As String

        stmp1 = ""
        chkfinerighe = True
        chkRxEOT = True
        ' Bufferdati is cleared so it holds only the records from this run.
        Bufferdati = ""
        ' chkfinerighe is never set False, so the loop ends only through Exit Do on reply 51 or
        ' 52, or through one of the error exits.
        Do While chkfinerighe

            'Visualizzo il numero della riga corrente che sto leggendo in memoria
            Me.Label222.Text = "Lettura dati documenti della giornata aperta - Riga: " + NumRiga.ToString.Trim + "..."
            My.Application.DoEvents()


            'Leggo la riga corrente 
            If CommType = 1 Then
                ris = InviaSingleRS232(SendCMD)
            ElseIf CommType = 2 Then
                ris = InviaSingleUDP(SendCMD)
            ElseIf CommType = 3 Then
                ris = InviaSingleTCP(SendCMD)
            ElseIf CommType = 4 Then
                ris = InviaSingleTCP_DCR(SendCMD)
            End If
            If ris = False Then
                r = Me.RispostaSingleCMD
                ' Replies 51 and 52 from a failed read are treated as the end of the data, so the
                ' method finishes normally with what was collected.
                If r = "52" Or r = "51" Then
                    Exit Do
                End If
                ' A two-character reply is taken as a device code. DammiPostaction is called
                ' before MsgCodice and MsgDescrizione are shown.
                If r.Length = 2 Then
                    DammiPostaction(r)
                    Me.Label222.Text = ""
                    Me.Panel23.Visible = False
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Richiesta documenti della giornata aperta non riuscita! Codice: " + MsgCodice + " - " + MsgDescrizione + ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                Else
                    'Errore di comunicazione
                    Me.Label222.Text = ""
                    Me.Panel23.Visible = False
                    Me.Cursor = Cursors.Default
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Errore durante la lettura dei dati dei documenti della giornata aperta! Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                End If
                Me.lErrore = True
                Exit Sub
            End If

            'Scompongo i dati ricevuti
            r = Me.RispostaSingleCMD
            ' A reply of exactly nine characters becomes empty after the cut and adds no records.
            If r.Length < 9 Then GoTo ErroreRichiesta
            r = r.Substring(9)
            ' Everything from the last slash onward is dropped and "||" is appended so that the
            ' final record is also terminated. For example, "A||B||C/" becomes "A||B||C||".
            p1 = r.LastIndexOf("/")

            If p1 > -1 Then
                r = r.Substring(0, p1) + "||"
            End If

            'Scompongo la riposta e isolo le informazioni che mi interssano
            chkRxEOT = True
            Do While chkRxEOT
                If r.Length = 0 Then
                    chkRxEOT = False
                Else
                    ' Each "||"-terminated piece becomes one line of Bufferdati. Text left over
                    ' without a terminator is discarded.
                    p1 = r.IndexOf("||")
                    If p1 > -1 Then
                        stmp1 = r.Substring(0, p1)
                        r = r.Substring(p1 + 2)
                        Bufferdati = Bufferdati + stmp1 + vbCrLf
                        NumRiga = NumRiga + 1
                    Else
                        r = ""
                    End If
                End If
            Loop

            'leggo le prossime 10 righe
            NumRowToRead = NumRiga + 9

        Loop

        ' On the normal end the UI is reset and lErrore keeps its initial False.
        Me.Label222.Text = ""
        Me.Panel23.Visible = False
        Me.Cursor = Cursors.Default
        Exit Sub

ErroreRichiesta:
        Me.Cursor = Cursors.Default
        Me.Label222.Text = ""
        Me.Panel23.Visible = False
        ' As in the read loop, a two-character reply is shown as a device code with its
        ' description, and any other reply gets a generic message.
        If RispostaSingleCMD.Length <> 2 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta dati dei documenti della giornata aperta non riuscita! Si prega di riprovare...", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        Else
            DammiPostaction(RispostaSingleCMD)
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Richiesta dati dei documentidella giornata aperta non riuscita! Codice: " + MsgCodice + " - " + MsgDescrizione + ". Si prega di riprovare...", MsgBoxStyle.Critical, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If
        Me.lErrore = True
    End Sub

End Class
