' Handles two RT settings from the technician screen: reading and flipping the Cloud SYNC flag,
' and switching the endpoint that receives COR10 XML files between the Agenzia Entrate and
' sanita.finanze hosts. Each exchange builds a slash-separated command and sends it through
' InviaUnoRS232, InviaUnoUDP, InviaUnoTCP or InviaUnoTCP_DCR, chosen by CommType 1–4. The reply is
' then read from RitornaCom, whose first two characters are a status code where "00" means
' success. The Cloud SYNC toggle relies on Label32 holding the state read by Button23. The
' endpoint write relies on SeleEndpoint and RTtest, which LeggiEndpointRT fills when Button416
' opens the panel.
Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Endpoint panel; Button416 shows it only after the firmware check passes and LeggiEndpointRT
    ''' has tried to read the current endpoint.
    ''' </summary>
    Friend WithEvents Panel314 As System.Windows.Forms.Panel

    ''' <summary>
    ''' Endpoint the RT is known to use: 2 when its host contains SANITA.FINANZE (RadioButton4), 1
    ''' otherwise (RadioButton3). LeggiEndpointRT sets it, and Button25_Click updates it after a
    ''' successful write. Comparing it with the radio buttons tells Button25_Click whether a change
    ''' is requested.
    ''' </summary>
    Dim SeleEndpoint As Integer
    ''' <summary>
    ''' True when the RT's principal host starts with "v-", so that Button25_Click sends the "v-"
    ''' host names on new firmware. LeggiEndpointRT clears it before every read, so a failed read
    ''' leaves it False.
    ''' </summary>
    Dim RTtest As Boolean


    ''' <summary>
    ''' Opens the Cloud SYNC panel. Label32 is cleared so that Button24 refuses to toggle until
    ''' Button23 has read the state again.
    ''' </summary>
    Private Sub Button415_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button415.Click
        If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\click.wav"))
        Call ChiudiPannelliTec()
        TastoSeloTec = 14
        Call SettaColoreTastiTec
        Label32.Text = ""
        Panel308.Enabled = True
        Panel308.Visible = True
        Button24.Focus()
    End Sub


    ''' <summary>
    ''' Closes Panel307 and restores the idle screen: the highlight is reset through TastoSeloTec 0,
    ''' the keys are unlocked and Timer2 restarts at 200 ms. This is the same restore sequence the
    ''' RT exchanges run at FineLettura.
    ''' </summary>
    Private Sub Button22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\click.wav"))
        Panel307.Enabled = False
        Panel307.Visible = False
        Call ChiudiPannelliTec()
        TastoSeloTec = 0
        Call SettaColoreTastiTec()
        LockKey = False
        Call AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub


    ''' <summary>
    ''' Reads the Cloud SYNC flag from the RT into Label32. The display keys, Timer2 and LockKey are
    ''' suspended for the exchange, and every outcome ends at FineLettura.
    ''' </summary>
    Private Sub Button23_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button23.Click
        Dim Lista As String
        Dim z As String
        Dim Trovato As Boolean

        Call DisabilitaTastiDisplay()
        Timer2.Enabled = False
        LockKey = True
        Me.Cursor = Cursors.WaitCursor

        Dim StringaDiInvio As String
        ' A leading comma makes this the read form of command 24; Button24 sends the same number
        ' with a leading backslash to write it.
        StringaDiInvio = ",/24/" 'sostituito dal NRT 13/9/17

        ' Only AURA models without the new firmware use command 32 instead of 24.
        If ModelloNewFW = False Then
            If Modello.ToUpper.Contains("AURA") = True Then
                StringaDiInvio = ",/32/"
            End If
        End If

        'tx richiesta
        Trovato = False
        ' CommType picks the transport; a value outside 1–4 leaves Trovato False and is reported
        ' as a failed read.
        If CommType = 1 Then
            Trovato = InviaUnoRS232(StringaDiInvio)
        ElseIf CommType = 2 Then
            Trovato = InviaUnoUDP(StringaDiInvio)
        ElseIf CommType = 3 Then
            Trovato = InviaUnoTCP(StringaDiInvio)
        ElseIf CommType = 4 Then
            Trovato = InviaUnoTCP_DCR(StringaDiInvio)
        End If
        If Trovato = False Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Acquisizione stato del Cloud SYNC da RT non riuscito! Si prega di riprovare...", vbCritical + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            GoTo FineLettura
        End If


        'rx risposta 
        Lista = RitornaCom
        ' An empty reply means nothing came back even though the send reported success.
        If Lista.Length = 0 Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Acquisizione stato del Cloud SYNC da RT non riuscito! Si prega di riprovare...", vbCritical + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            GoTo FineLettura
        End If

        ' Any status other than "00" is looked up by DammiPostaction, which fills MsgCodice and
        ' MsgDescrizione for the message.
        z = Lista.Substring(0, 2)
        If z <> "00" Then
            DammiPostaction(z)
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Acquisizione stato del Cloud SYNC da RT non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            GoTo FineLettura
        End If

        ' The value starts 9 characters in and runs to the next '/', trimmed. For example, "00"
        ' plus 7 more characters and then "1/" gives "1", shown as active; anything other than "1"
        ' is shown as inactive.
        Lista = Lista.Substring(9) ' sulla rete 9
        Dim z2 As String
        Dim z1 As Integer
        z1 = Lista.IndexOf("/")
        z2 = Lista.Substring(0, z1).Trim
        If z2 = "1" Then
            Label32.Text = "Stato del Cloud SYNC su RT: ATTIVO (valore 1)"
        Else
            Label32.Text = "Stato del Cloud SYNC su RT: DISATTIVO (valore 0)"
        End If

        Me.Cursor = Cursors.Default

' Shared exit: unlocks the keys, re-enables the display keys and restarts Timer2 at 200 ms,
' whichever path arrived here.
FineLettura:
        LockKey = False
        Call AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True

    End Sub


    ''' <summary>
    ''' Flips the Cloud SYNC flag by sending the opposite of the state shown in Label32. On a "00"
    ''' reply the label is set to the sent value without reading the RT again.
    ''' </summary>
    Private Sub Button24_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button24.Click
        Dim Lista As String
        Dim z As String
        Dim Trovato As Boolean
        Dim StatoCloudSync As String

        ' An empty Label32 means the state has not been read since Button415 opened the panel, so
        ' there is nothing to invert.
        If Label32.Text = "" Then
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Acquisire prima lo stato del Cloud SYNC dalla RT tramite il tasto LEGGI STATO CLOUD SYNC!", vbCritical + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            Button23.Focus()
            Exit Sub
        End If

        StatoCloudSync = "0"
        ' Tests for "DISATTIVO" rather than "ATTIVO" because "ATTIVO" is a substring of both label
        ' texts. A label shown inactive sends "1"; one shown active sends "0".
        If Label32.Text.Trim.Contains("DISATTIVO") Then
            StatoCloudSync = "1"
        End If

        Call DisabilitaTastiDisplay()
        Timer2.Enabled = False
        LockKey = True
        Me.Cursor = Cursors.WaitCursor

        Dim StringaDiInvio As String
        ' Write form of command 24: the new value is the first field, followed by a run of empty
        ' slash-separated fields, e.g. "\/24/1" then the slashes.
        StringaDiInvio = "\/24/"

        If ModelloNewFW = False Then
            If Modello.ToUpper.Contains("AURA") = True Then
                StringaDiInvio = "\/32/"
            End If
        End If

        'tx richiesta
        Trovato = False


        If CommType = 1 Then
            Trovato = InviaUnoRS232(StringaDiInvio & StatoCloudSync & "/////////////////////")
        ElseIf CommType = 2 Then
            Trovato = InviaUnoUDP(StringaDiInvio & StatoCloudSync & "/////////////////////")
        ElseIf CommType = 3 Then
            Trovato = InviaUnoTCP(StringaDiInvio & StatoCloudSync & "/////////////////////")
        ElseIf CommType = 4 Then
            Trovato = InviaUnoTCP_DCR(StringaDiInvio & StatoCloudSync & "/////////////////////")
        End If

        If Trovato = False Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Modifica dello stato del Cloud SYNC su RT non riuscito! Si prega di riprovare...", vbCritical + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            GoTo FineLettura
        End If


        'rx risposta 
        Lista = RitornaCom
        If Lista.Length = 0 Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Modifica dello stato del Cloud SYNC su RT non riuscito! Si prega di riprovare...", vbCritical + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            GoTo FineLettura
        End If

        z = Lista.Substring(0, 2)
        If z <> "00" Then
            DammiPostaction(z)
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Modifica dello stato del Cloud SYNC su RT non riuscito! Codice: " & MsgCodice & " - " & MsgDescrizione & ". Si prega di riprovare...", vbCritical + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            GoTo FineLettura
        End If


        ' The label mirrors the value just sent, so it matches the RT only because this point is
        ' reached solely after a "00" reply.
        If StatoCloudSync = "0" Then
            Label32.Text = "Stato del Cloud SYNC su RT: DISATTIVO (valore 0)"
        Else
            Label32.Text = "Stato del Cloud SYNC su RT: ATTIVO (valore 1)"
        End If

        Me.Cursor = Cursors.Default

FineLettura:
        LockKey = False
        Call AbilitaTastiDisplay()
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub


    ''' <summary>
    ''' Opens the endpoint panel only if the RT firmware is recent enough. A firmware number is
    ''' extracted from VersioneFW and compared with a per-model threshold; Fl_Block True means the
    ''' function is available.
    ''' </summary>
    Private Sub Button416_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button416.Click
        If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\click.wav"))
        Call ChiudiPannelliTec()
        TastoSeloTec = 15
        Call SettaColoreTastiTec()

        'Controllo FW
        Dim fw As String = VersioneFW
        Dim StartPos As Integer = 0
        Dim fwNum As Integer = 0
        Dim Fl_Block As Boolean = False
        Dim fw2 As String
        Dim RangeValido As String
        Dim p As Integer
        Dim fwPulitoNum As Integer
        Dim c As Integer

        ' New firmware: the text after "G100." is parsed directly, e.g. "G100.107" gives 107,
        ' which is above 106 and enables the panel. Without "G100." fwNum stays 0 and the function
        ' is refused.
        If ModelloNewFW = True Then
            fw = VersioneFW
            StartPos = fw.IndexOf("G100.")

            If StartPos > -1 Then
                fw = fw.Substring(StartPos + 5)
                fwNum = Convert.ToInt32(fw)
                If fwNum > 106 Then
                    Fl_Block = True
                End If
            End If
        Else
            '+Aura+HeliosG2+Hydra4+EdoPlus
            p = 0
            ' Older models keep the text after the first "F" (HYDRA) or "T" (EDOPLUS, HELIOS,
            ' AURA). If the letter is absent, or the model matches none of these, the whole string
            ' is used.
            If Modello.ToUpper.Contains("HYDRA") = True Then
                StartPos = fw.IndexOf("F")
                If StartPos > -1 Then fw = fw.Substring(StartPos + 1)

            ElseIf Modello.ToUpper.Contains("EDOPLUS") = True Or Modello.ToUpper.Contains("HELIOS") = True Then
                StartPos = fw.IndexOf("T")
                If StartPos > -1 Then fw = fw.Substring(StartPos + 1)
            ElseIf Modello.ToUpper.Contains("AURA") = True Then
                StartPos = fw.IndexOf("T")
                If StartPos > -1 Then fw = fw.Substring(StartPos + 1)
            End If

            c = 0
            fw2 = ""
            RangeValido = "0123456789"
            ' Keeps only the digits, dropping dots and every other character.
            For i = c To fw.Length - 1
                p = RangeValido.IndexOf(fw.Substring(i, 1))
                If p > -1 Then
                    fw2 = fw2 & fw.Substring(i, 1)
                End If
            Next

            ' Normalises to four digits: leading zeros are stripped through an integer round trip,
            ' two digits get "00" appended, and three digits get a "0" inserted before the last
            ' one. For example, "05.12" becomes "0512", then "512", then "5102", which is below
            ' HELIOS's 5812; "69" becomes "6900". Four or more digits are used as they are, and no
            ' digits leaves fwNum at 0.
            If fw2.Length > 0 Then
                If fw2.Substring(0, 1) = "0" Then
                    fwPulitoNum = Convert.ToInt32(fw2)
                    fw2 = fwPulitoNum.ToString.Trim
                End If
                If fw2.Length = 2 Then fw2 = fw2 & "00"
                If fw2.Length = 3 Then fw2 = fw2.Substring(0, 2) & "0" & fw2.Substring(2, 1)
                fwNum = Convert.ToInt32(fw2)
            End If

            ' EDOPLUS is tested before HELIOS, as in the extraction above; a model matching none
            ' of the names leaves Fl_Block False.
            If Modello.ToUpper.Contains("HYDRA") = True Then
                If fwNum > 6924 Then
                    Fl_Block = True
                End If
            ElseIf Modello.ToUpper.Contains("EDOPLUS") = True Then
                If fwNum > 8610 Then
                    Fl_Block = True
                End If
            ElseIf Modello.ToUpper.Contains("HELIOS") = True Then
                If fwNum > 5812 Then
                    Fl_Block = True
                End If
            ElseIf Modello.ToUpper.Contains("AURA") = True Then
                If fwNum > 1911 Then
                    Fl_Block = True
                End If
            End If
        End If

        ' Function refused: the highlight is reset through TastoSeloTec 0 and Panel314 stays
        ' hidden.
        If Fl_Block = False Then
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Funzione non disponibile. Per utilizzare questa funzione è necessario aggiornare il Firmware della RT.", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            TastoSeloTec = 0
            Call SettaColoreTastiTec()
        Else
            ' linit is held True while the radio buttons are set from code and reset afterwards.
            ' RadioButton3 with SeleEndpoint 1 is the default kept if LeggiEndpointRT cannot read
            ' the RT.
            linit = True
            RadioButton3.Checked = True
            RadioButton4.Checked = False
            linit = False
            SeleEndpoint = 1

            Call LeggiEndpointRT()

            Panel314.Enabled = True
            Panel314.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Queries the endpoint configuration with command 80 and sets RTtest, SeleEndpoint and the
    ''' radio buttons from the reply. A failed send, an empty reply or a status other than "00"
    ''' exits silently, keeping the caller's values and RTtest False.
    ''' </summary>
    Private Sub LeggiEndpointRT()
        Dim Lista As String
        Dim Trovato As Boolean
        Dim nepPrincipale As String
        Dim NepApidServiziAgeEnt As String
        Dim NepApidServiziSanitaFin As String
        Dim nepTipoEndPoint As String
        Dim nepTrovato As String
        Dim k As Integer


        RTtest = False


        'tx richiesta
        Dim StringaDiInvio As String
        StringaDiInvio = ",/80/"
        Trovato = False
        If CommType = 1 Then
            Trovato = InviaUnoRS232(StringaDiInvio)
        ElseIf CommType = 2 Then
            Trovato = InviaUnoUDP(StringaDiInvio)
        ElseIf CommType = 3 Then
            Trovato = InviaUnoTCP(StringaDiInvio)
        ElseIf CommType = 4 Then
            Trovato = InviaUnoTCP_DCR(StringaDiInvio)
        End If

        If Trovato = False Then
            GoTo FineLettura
        End If


        'rx risposta 
        Dim OutStr As String
        Dim Num1 As String
        OutStr = RitornaCom
        If OutStr.Length = 0 Then GoTo FineLettura
        Num1 = OutStr.Substring(0, 2)
        If Num1 <> "00" Then
            GoTo FineLettura
        End If


        'RISPOSTA OK
        Lista = OutStr.Substring(9)


        nepPrincipale = ""
        NepApidServiziAgeEnt = ""
        NepApidServiziSanitaFin = ""
        nepTipoEndPoint = ""
        k = 0
        nepTrovato = ""


        ' Old firmware returns four fields after the 9-character prefix: principal host, Agenzia
        ' Entrate host, sanita.finanze host, and the index of the one in use. Each field is cut at
        ' the next '/' and trimmed; a missing field stays empty.
        If ModelloNewFW = False Then

            'nepPrincipale
            k = Lista.IndexOf("/")
            If k > -1 Then
                nepPrincipale = Lista.Substring(0, k).Trim
                Lista = Lista.Substring(k + 1)
                ' A principal host beginning with "v-" is recorded in RTtest so the later write
                ' uses the "v-" host names.
                If nepPrincipale.Substring(0, 2) = "v-" Then
                    RTtest = True
                End If
            End If

            'NepApidServiziAgeEnt
            k = Lista.IndexOf("/")
            If k > -1 Then
                NepApidServiziAgeEnt = Lista.Substring(0, k).Trim
                Lista = Lista.Substring(k + 1)
            End If

            'NepApidServiziSanitaFin
            k = Lista.IndexOf("/")
            If k > -1 Then
                NepApidServiziSanitaFin = Lista.Substring(0, k).Trim
                Lista = Lista.Substring(k + 1)
            End If

            'nepUtilizzato (0 Principale, 1 Agenzia Entrate, 2 SanitaFinanze)
            k = Lista.IndexOf("/")
            If k > -1 Then
                nepTipoEndPoint = Lista.Substring(0, k).Trim
                ' An index other than 0, 1 or 2 leaves nepTrovato empty, which falls into the
                ' RadioButton3 / SeleEndpoint 1 case below.
                If nepTipoEndPoint = "0" Then
                    'usato principale
                    nepTrovato = nepPrincipale
                ElseIf nepTipoEndPoint = "1" Then
                    'usato Agenzia Entrate
                    nepTrovato = NepApidServiziAgeEnt
                ElseIf nepTipoEndPoint = "2" Then
                    'usato SanitaFinanze
                    nepTrovato = NepApidServiziSanitaFin
                End If

                ' The choice is made on the host name, ignoring case. A host containing
                ' SANITA.FINANZE selects RadioButton4 with SeleEndpoint 2; anything else selects
                ' RadioButton3 with SeleEndpoint 1.
                If nepTrovato.ToUpper.Contains("SANITA.FINANZE") Then
                    linit = True
                    RadioButton3.Checked = False
                    RadioButton4.Checked = True
                    SeleEndpoint = 2
                    linit = False
                Else
                    linit = True
                    RadioButton3.Checked = True
                    RadioButton4.Checked = False
                    SeleEndpoint = 1
                    linit = False
                End If
            End If

        Else
            'ModelloNewFW = True (G100.)

            'nepPrincipale
            k = Lista.IndexOf("/")
            ' New firmware: only the first field is read, and the same "v-" and SANITA.FINANZE
            ' tests are applied to it directly.
            If k > -1 Then
                nepPrincipale = Lista.Substring(0, k).Trim
                If nepPrincipale.Substring(0, 2) = "v-" Then
                    RTtest = True
                End If

                If nepPrincipale.ToUpper.Contains("SANITA.FINANZE") Then
                    linit = True
                    RadioButton3.Checked = False
                    RadioButton4.Checked = True
                    SeleEndpoint = 2
                    linit = False
                Else
                    linit = True
                    RadioButton3.Checked = True
                    RadioButton4.Checked = False
                    SeleEndpoint = 1
                    linit = False
                End If
            End If

        End If


FineLettura:

    End Sub


    ''' <summary>
    ''' Writes the endpoint chosen with the radio buttons only when it differs from SeleEndpoint. It
    ''' asks for confirmation, sends command 80 in write form and reports the returned status.
    ''' </summary>
    Private Sub Button25_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button25.Click
        Dim ris2 As MsgBoxResult
        Dim msgSysLog As String
        Dim StringaDiInvio As String
        Dim Trovato As Boolean

        StringaDiInvio = ""
        msgSysLog = ""
        ' SeleEndpoint holds what the RT uses and the radio buttons hold what the user wants. For
        ' example, SeleEndpoint 1 with RadioButton4 checked means switching to sanita.finanze.
        ' Matching values fall through to the "nothing to change" message.
        If SeleEndpoint = 1 And RadioButton4.Checked = True Then
            'setta endpoint SanitaFinanze
            msgSysLog = "ATTENZIONE!! La procedura modificherà l’endpoint di trasmissione dei file XML corrispettivi COR10 come definito nell’ articolo 2, comma 6-quater del decreto legislativo n. 127 del 5 agosto 2015 e successive modificazioni. Si ricorda che tale modifica è da considerarsi ad uso esclusivo dei soggetti tenuti all'invio dei dati al Sistema tessera sanitaria. Si vuole procedere con la modifica?"

            ' New firmware takes the host names themselves in the command, using the "v-" variants
            ' when the last read set RTtest.
            If ModelloNewFW = True Then

                If RTtest = False Then
                    StringaDiInvio = "\/80////1234567890/////////apid.sanita.finanze.it/apid-ivaservizi.agenziaentrate.gov.it//////"
                Else
                    StringaDiInvio = "\/80////1234567890/////////v-apid.sanita.finanze.it/v-apid-ivaservizi.agenziaentrate.gov.it//////"
                End If

            Else

                'vecchio FW
                StringaDiInvio = "\/80////2////////////////"
            End If

        ElseIf SeleEndpoint = 2 And RadioButton3.Checked = True Then
            'setta endpoint Agenzia Entrate
            msgSysLog = "ATTENZIONE!! La procedura modificherà l’endpoint di trasmissione dei file XML corrispettivi COR10 ripristinando sulla RT l'endpoint di default associato all'Agenzia delle Entrate. Si vuole procedere con la modifica?"

            If ModelloNewFW = True Then

                If RTtest = False Then
                    StringaDiInvio = "\/80////1234567890/////////apid-ivaservizi.agenziaentrate.gov.it/apid-ivaservizi.agenziaentrate.gov.it//////"
                Else
                    StringaDiInvio = "\/80////1234567890/////////v-apid-ivaservizi.agenziaentrate.gov.it/v-apid-ivaservizi.agenziaentrate.gov.it//////"
                End If

            Else

                ' Old firmware takes only an index, using the same codes LeggiEndpointRT reads: 0
                ' principal, 1 Agenzia Entrate, 2 sanita.finanze. This branch sends 0 and the
                ' sanita.finanze branch above sends 2.
                StringaDiInvio = "\/80////0////////////////"
            End If

        Else
            'niente da modificare
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Nessuna modifica è richiesta! L'endpoint selezionato è già configurato nella RT.", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\RICHIESTA CONFERMA.wav"))
        ' The default button is No, so pressing Enter cancels the change.
        ris2 = MsgBox(msgSysLog, vbYesNo + vbExclamation + vbDefaultButton2, "Richiesta di Conferma")
        If Not (BloccaAudio) Then My.Computer.Audio.Stop()

        If ris2 = vbNo Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        'tx richiesta 
        Trovato = False
        If CommType = 1 Then
            Trovato = InviaUnoRS232(StringaDiInvio)
        ElseIf CommType = 2 Then
            Trovato = InviaUnoUDP(StringaDiInvio)
        ElseIf CommType = 3 Then
            Trovato = InviaUnoTCP(StringaDiInvio)
        ElseIf CommType = 4 Then
            Trovato = InviaUnoTCP_DCR(StringaDiInvio)
        End If
        If Trovato = False Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\ERRORE.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi non riuscita! Si prega di riprovare...", vbCritical + vbOKOnly, "Errore")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        'rx risposta 
        Dim Lista As String
        Dim z As String
        Lista = RitornaCom
        If Lista.Length = 0 Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\ERRORE.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi non riuscita! Si prega di riprovare...", vbCritical + vbOKOnly, "Errore")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
            Exit Sub
        End If
        ' On "00", SeleEndpoint follows the chosen radio button, so a second click reports nothing
        ' to change. Codes 1A, 2C, 33 and 61 get their own messages; any other code is described
        ' through DammiPostaction and PostActionError.
        z = Lista.Substring(0, 2)
        If z = "00" Then
            If RadioButton4.Checked = True Then SeleEndpoint = 2 Else SeleEndpoint = 1
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi eseguita con successo.", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
        ElseIf z = "1A" Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi non eseguita per STAMPANTE BUSY! Si prega di riprovare...", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
        ElseIf z = "2C" Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi non eseguita per mancanza CARTA! Inserire la carta e riprovare...", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
        ElseIf z = "33" Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi non eseguita per SPORTELLO APERTO! Chiudere lo sportello e riprovare...", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
        ElseIf z = "61" Then
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi non eseguita per DISPLAY DISCONNESSO! Connettere il display e riprovare...", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
        Else
            DammiPostaction(z)
            Me.Cursor = Cursors.Default
            If Not (BloccaAudio) Then My.Computer.Audio.Play((AppPath & "\audio\AVVISO.wav"))
            MsgBox("ATTENZIONE!! Richiesta di cambio endpoint per trasmissione corrispettivi non eseguita!  Errore in Risposta: " & PostActionError.ToLower & ".", vbExclamation + vbOKOnly, "Avviso")
            If Not (BloccaAudio) Then My.Computer.Audio.Stop()
        End If

    End Sub


End Class
