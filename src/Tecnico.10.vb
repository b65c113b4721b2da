' Implements technician screen actions on a Windows Forms form: it saves activity enable flags and
' the technician password to application settings, exports a list box of commands and replies to a
' text file, checks the printer firmware version before opening the firmware update form, and
' reads electronic journal data on a one-shot timer. Printer exchanges go through the InviaUno
' helpers chosen by CommType, and each reply is read from RitornaCom. For a firmware update,
' Timer2 and the UDP or TCP link are shut down, the form hides and waits on shared flags, and then
' the link and Timer2 are restarted.
Imports System.IO
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.FileIO
Imports System.Threading

Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True only after Timer3 gets a reply starting with "00", and reset to False if parsing
    ''' that reply throws.
    ''' </summary>
    Private EJletto As Boolean
    ''' <summary>
    ''' Whole days from now to EJDataScadenza, as DateDiff gives them, so it is negative once that
    ''' date has passed.
    ''' </summary>
    Private EJrestogiorni As Long
    ''' <summary>
    ''' Built from the first six characters of the last journal field as "xx/xx/20xx".
    ''' </summary>
    Private EJDataScadenza As String
    ''' <summary>
    ''' Parsed from the fourth slash-separated field of the journal reply, and 0 when that field is
    ''' empty.
    ''' </summary>
    Private EJfreespace As Long
    Private EJnumero As String
    ''' <summary>
    ''' Closed before a firmware update, and reopened afterwards through ApriUDP only if
    ''' ServizioUDPattivo is still False.
    ''' </summary>
    Private RXUdpClient As System.Net.Sockets.UdpClient
    Private ServizioUDPattivo As Boolean
    ''' <summary>
    ''' Closed together with netstream before a firmware update when CommType is 3 or 4, and
    ''' reopened through ApriTCPIP afterwards.
    ''' </summary>
    Private client1 As System.Net.Sockets.TcpClient
    Private netstream As NetworkStream
    Private ServizioTCPattivo As Boolean

    Friend WithEvents Label223 As System.Windows.Forms.Label
    Friend WithEvents Panel306 As System.Windows.Forms.Panel

    ''' <summary>
    ''' Asks for confirmation, then saves one character per check box as a 12-character flag string
    ''' in My.Settings.TecAtt.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Dim skys As String
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
        Dim myYesNo As MsgBoxResult = MsgBox("ATTENZIONE!! Si conferma il salvataggio delle abilitazioni attività?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        If myYesNo = vbNo Then Exit Sub

        ' Starts with every position at "1", and each checked box turns its own position to "0".
        ' With only CheckBox1 and CheckBox3 checked, the result is "010111111111".
        skys = "111111111111"
        If CheckBox1.Checked = True Then skys = "0" & skys.Substring(1)
        If CheckBox2.Checked = True Then skys = skys.Substring(0, 1) & "0" & skys.Substring(2)
        If CheckBox3.Checked = True Then skys = skys.Substring(0, 2) & "0" & skys.Substring(3)
        If CheckBox4.Checked = True Then skys = skys.Substring(0, 3) & "0" & skys.Substring(4)
        If CheckBox5.Checked = True Then skys = skys.Substring(0, 4) & "0" & skys.Substring(5)
        If CheckBox6.Checked = True Then skys = skys.Substring(0, 5) & "0" & skys.Substring(6)
        If CheckBox7.Checked = True Then skys = skys.Substring(0, 6) & "0" & skys.Substring(7)
        If CheckBox8.Checked = True Then skys = skys.Substring(0, 7) & "0" & skys.Substring(8)
        If CheckBox9.Checked = True Then skys = skys.Substring(0, 8) & "0" & skys.Substring(9)
        If CheckBox10.Checked = True Then skys = skys.Substring(0, 9) & "0" & skys.Substring(10)
        If CheckBox11.Checked = True Then skys = skys.Substring(0, 10) & "0" & skys.Substring(11)
        ' The last position has no tail to append, so only the first 11 characters are kept before
        ' the "0".
        If CheckBox12.Checked = True Then skys = skys.Substring(0, 11) & "0"

        ' Save and then Reload, so TecnicoAttiva gets the stored value, and AttivazioniCambiate
        ' tells other code that the flags changed.
        My.Settings.TecAtt = skys
        My.Settings.Save()
        My.Settings.Reload()
        TecnicoAttiva = My.Settings.TecAtt
        AttivazioniCambiate = True

        ' Closes the panels and sets TastoSeloTec to 0 so no button is shown as selected. Button14
        ' and a successful password save use the same three steps.
        ChiudiPannelliTec()
        TastoSeloTec = 0
        SettaColoreTastiTec()
    End Sub

    ''' <summary>
    ''' Opens the password change panel, marks button 13 as selected, and clears both password
    ''' boxes.
    ''' </summary>
    Private Sub Button413_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button413.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ChiudiPannelliTec()
        TastoSeloTec = 13
        SettaColoreTastiTec()

        ' linit is True only while the two boxes are cleared.
        linit = True
        TextBox3.Text = ""
        TextBox4.Text = ""
        linit = False
        Panel306.Enabled = True
        Panel306.Visible = True
        TextBox3.Focus()
    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox3.KeyPress
        ' Enter moves focus from the new password to the confirmation box, and TextBox4 then moves
        ' it on to Button15, so the user can fill the panel from the keyboard.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then TextBox4.Focus()
    End Sub

    Private Sub TextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox4.KeyPress
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Enter) Then Button15.Focus()
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ChiudiPannelliTec()
        TastoSeloTec = 0
        SettaColoreTastiTec()
    End Sub

    ''' <summary>
    ''' Saves the new password only when both trimmed entries match, and clears TecnicoLoggato after
    ''' saving. On a mismatch the panel stays open and focus goes back to the first box.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        If TextBox3.Text.Trim = TextBox4.Text.Trim Then
            My.Settings.TecPass = TextBox3.Text.Trim
            My.Settings.Save()
            My.Settings.Reload()
            PassTecnico = My.Settings.TecPass
            TecnicoLoggato = False
            ChiudiPannelliTec()
            TastoSeloTec = 0
            SettaColoreTastiTec()
        Else
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nuova Password e Conferma Password devono essere uguali!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox3.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Checks the connection type, printer info and firmware version, asks for confirmation, and
    ''' then runs the AggiornamentoFW form with the printer link closed.
    ''' </summary>
    Private Sub Button411_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button411.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        If CommType = 1 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! L'aggiornamento del Firmware della stampante è possibile solo per connessione Ethernet UDP o TCPIP!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        ' All three printer values must be non-empty, otherwise the procedure stops and asks for a
        ' restart.
        If Modello.Length = 0 Or Matricola.Length = 0 Or StatoStampanteMF_RT.Length = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Impossibile gestire l'aggiornamento del Firmware per mancanza delle info della stampante acquisite all'avvio dall'telreRio ovvero Modello, Matricola, Stato stampante! Chiudere e riavviare l'telreRio per acquisire le info.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        Dim ris As Boolean = False
        Dim i As Integer = 0
        Dim i0 As Integer = 0
        Dim NewVersioneFW As String = VersioneFW
        Dim vers As Integer = 0
        Dim stinp As String = ""
        ' Here the version must have exactly two dot-separated parts, and the second part is
        ' compared to 130. "G100.130" passes, while "G100.129", or a value without a dot, leaves
        ' vers below 130 and is refused.
        If ModelloNewFW = True Then
            If NewVersioneFW.Length > 0 Then
                Dim vvv() As String = NewVersioneFW.Split(".")
                If vvv.Count = 2 Then Int32.TryParse(vvv(1), vers)
            End If
            If vers < 130 Then stinp = "ATTENZIONE!! Aggiornamento online non disponibile per versioni FW della stampante inferiori alla versione G100.130!"
        Else
            ' The prefix up to the first "F" (HYDRA) or "T" (EDOPLUS, HELIOS, AURA) is cut off,
            ' and any other model is refused with the missing-info message.
            If Modello.ToUpper.Contains("HYDRA") = True Then
                i = NewVersioneFW.IndexOf("F")
                If i > -1 Then NewVersioneFW = NewVersioneFW.Substring(i + 1)
            ElseIf Modello.ToUpper.Contains("EDOPLUS") = True Or Modello.ToUpper.Contains("HELIOS") = True Then
                i = NewVersioneFW.IndexOf("T")
                If i > -1 Then NewVersioneFW = NewVersioneFW.Substring(i + 1)
            ElseIf Modello.ToUpper.Contains("AURA") = True Then
                i = NewVersioneFW.IndexOf("T")
                If i > -1 Then NewVersioneFW = NewVersioneFW.Substring(i + 1)
            Else
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Impossibile gestire l'aggiornamento del Firmware per mancanza delle info della stampante acquisite all'avvio dall'telreRio ovvero Modello, Matricola, Stato stampante! Chiudere e riavviare l'telreRio per acquisire le info.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                Exit Sub
            End If

            ' Keeps only the digits. A leading zero is dropped through the integer conversion, and
            ' a two-digit result gets a trailing "0". For example "F066" becomes "066", then "66",
            ' then 660, and "T82.3" becomes 823.
            i0 = 0
            Dim caratteriOK As String = "0123456789"
            For i0 = 0 To NewVersioneFW.Length - 1
                i = caratteriOK.IndexOf(NewVersioneFW.Substring(i0, 1))
                If i > -1 Then
                    stinp = stinp & NewVersioneFW.Substring(i0, 1)
                End If
            Next
            ' If no digit is left, vers keeps its initial 0, which is below every HYDRA, EDOPLUS
            ' and HELIOS threshold.
            If stinp.Length > 0 Then
                If stinp.Substring(0, 1) = "0" Then
                    Dim inu As Integer = Convert.ToInt32(stinp)
                    stinp = inu.ToString.Trim
                End If
                If stinp.Length = 2 Then stinp = stinp & "0"
                vers = Convert.ToInt32(stinp)
            End If

            ' stinp is cleared here so that from now on a non-empty value means a refusal message.
            stinp = ""
            If Modello.ToUpper.Contains("HYDRA") = True Then
                If vers < 660 Then stinp = "ATTENZIONE!! Aggiornamento online non disponibile per versioni FW della stampante Hydra inferiori alla versione F066!"
            ElseIf Modello.ToUpper.Contains("EDOPLUS") = True Then
                If vers < 823 Then stinp = "ATTENZIONE!! Aggiornamento online non disponibile per versioni FW della stampante Edoplus inferiori alla versione T82.3!"
            ElseIf Modello.ToUpper.Contains("HELIOS") = True Then
                If vers < 543 Then stinp = "ATTENZIONE!! Aggiornamento online non disponibile per versioni FW della stampante Helios inferiori alla versione T54.3!"
            ElseIf Modello.ToUpper.Contains("AURA") = True Then
                ' A three-digit AURA value gets a "0" inserted after the first two digits. "T16.3"
                ' gives 163, then "1603", which is major 16 and minor 3 and passes. "T16" gives
                ' 160, then "1600", which has minor 0 and is refused. A major above 16 always
                ' passes.
                stinp = vers.ToString.Trim
                If stinp.Length = 3 Then stinp = stinp.Substring(0, 2) & "0" & stinp.Substring(2, 1)
                Dim major As Integer = 0
                Dim minor As Integer = 0
                If stinp.Length >= 4 Then
                    major = Convert.ToInt32(stinp.Substring(0, 2))
                    minor = Convert.ToInt32(stinp.Substring(2))
                End If
                stinp = ""
                If major < 15 Then
                    stinp = "ATTENZIONE!! Aggiornamento online non disponibile per versioni FW della stampante AURA xml 6!"
                ElseIf major = 15 Then
                    stinp = "ATTENZIONE!! Aggiornamento online non disponibile per versioni FW della stampante AURA xml 6!"
                ElseIf major = 16 Then
                    If minor < 3 Then stinp = "ATTENZIONE!! Aggiornamento online non disponibile per versioni FW della stampante AURA xml 7 inferiori alla versione T16.3!"
                End If
            End If
        End If
        If stinp.Length > 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox(stinp, MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        ' Sends "?/" and reads two characters from position 6 of the reply. Whether the query
        ' succeeds or fails, the user can still go on after a confirmation, only the warning text
        ' differs.
        ris = False
        If CommType = 2 Then
            ris = InviaUnoUDP("?/")
        ElseIf CommType = 3 Then
            ris = InviaUnoTCP("?/")
        ElseIf CommType = 4 Then
            ris = InviaUnoTCP_DCR("?/")
        End If
        If ris = True Then
            Dim str4 As String = RitornaCom.Substring(6, 2)
            Dim attivazFPClosed As Boolean = False
            If str4 = "02" Or str4 = "03" Or str4 = "06" Or str4 = "07" Then attivazFPClosed = True

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
            Dim myYesNo As MsgBoxResult = MsgBox("ATTENZIONE!! Si ricorda che per accedere all'aggiornamento o alla migrazione del FW della RT è necessario aver prima eseguito una chiusura giornaliera! Si vuole proseguire?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            If myYesNo = vbNo Then Exit Sub
        Else
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")
            Dim myYesNo As MsgBoxResult = MsgBox("ATTENZIONE!! Impossibile verificare sulla stampante lo stato della giornata fiscale! Si ricorda che l'aggiornamento Firmware è disponibile solo se sulla stampante la giornata fiscale è stata chiusa da una chiusura fiscale. Si vuole proseguire?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            If myYesNo = vbNo Then Exit Sub
        End If

        ' Timer2 stays off for the whole update and is restarted at 200 ms at the end.
        Timer2.Enabled = False

        ' Errors while closing are swallowed, so a link that is already closed or was never opened
        ' does not stop the update.
        If CommType = 2 Then
            ServizioUDPattivo = False
            Try
                RXUdpClient.Close()
            Catch ex As Exception
            End Try
        ElseIf CommType = 3 Or CommType = 4 Then
            ServizioTCPattivo = False
            Try
                netstream.Close()
                client1.Close()
            Catch ex As Exception
            End Try
        End If

        ' AggiornamentoFW must set WaitAggiornamentoFW to False to end the DoEvents loop. If it
        ' also sets ModiAggiornamentoFW, the version label is refreshed from VersioneFW.
        WaitAggiornamentoFW = True
        ModiAggiornamentoFW = False
        AggiornamentoFW.Show()
        Me.Hide()
        Do While WaitAggiornamentoFW = True
            My.Application.DoEvents()
        Loop

        If ModiAggiornamentoFW = True Then
            Label223.Text = ""
            If VersioneFW.Length > 0 Then Label223.Text = "Versione FW: " & VersioneFW
        End If

        ' Reopens the link only if nothing during the update already set the service flag back to
        ' True.
        If CommType = 2 Then
            If ServizioUDPattivo = False Then Call ApriUDP()
        ElseIf CommType = 3 Or CommType = 4 Then
            If ServizioTCPattivo = False Then Call ApriTCPIP()
        End If

        LockKey = False
        Timer2.Interval = 200
        Timer2.Enabled = True
    End Sub

    ''' <summary>
    ''' Sets DocuSele to 3 and SeleDocumento to 1 before showing Documentazione and hiding this
    ''' form.
    ''' </summary>
    Private Sub PictureBox4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        DocuSele = 3
        SeleDocumento = 1
        Documentazione.Show()
        Me.Hide()
    End Sub

    '---------------------------------------CONFIGURAZIONE----FINE-----------------------------------------------

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        If ListBox6.Items.Count = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessun comando o risposta in elenco!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        Dim nomefileout As String = ""
        SaveFileDialog1.InitialDirectory = nomefileout
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "File testo TXT|*.txt"
        Dim mydg As DialogResult = DialogResult.Cancel
        mydg = SaveFileDialog1.ShowDialog
        If mydg = Windows.Forms.DialogResult.OK Then
            nomefileout = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If

        If nomefileout = "" Then Exit Sub

        Dim stinp As String = ""
        Dim indice As Integer = 0

        Dim EsisteFile As Boolean = System.IO.File.Exists(nomefileout)
        ' Any existing file with the chosen name is deleted first, so the file holds only this
        ' export.
        If EsisteFile = True Then System.IO.File.Delete(nomefileout)

        Using outputFile As New StreamWriter(nomefileout)

            For indice = 0 To ListBox6.Items.Count - 1
                My.Application.DoEvents()
                stinp = ListBox6.Items(indice).ToString.Trim
                outputFile.WriteLine(stinp)
            Next
            outputFile.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Runs once each time it is enabled, because it turns itself off first. It sends ",/7/" and
    ''' parses the slash-separated reply only when it starts with "00".
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        EJletto = False

        Dim star As String = ""
        Dim telstamp As String = ""
        Dim k As Integer = 0
        Dim scontrino As String = ""
        Dim registro As String = ""
        Dim freespace As String = ""
        Dim altroDato As String = ""
        Dim ris As Boolean = False
        Try
            If CommType = 1 Then
                ris = InviaUnoRS232(",/7/")
            ElseIf CommType = 2 Then
                ris = InviaUnoUDP(",/7/")
            ElseIf CommType = 3 Then
                ris = InviaUnoTCP(",/7/")
            ElseIf CommType = 4 Then
                ris = InviaUnoTCP_DCR(",/7/")
            End If
            If ris = True Then
                star = RitornaCom
                telstamp = star.Substring(0, 2)
                If telstamp = "00" Then
                    EJletto = True
                    ' The fields start at character 9 in this order: journal number, receipt,
                    ' register, free space, an unused value, and expiry. For example
                    ' "12/345/6/1024/X/311225/" gives EJnumero "12", EJfreespace 1024 and
                    ' EJDataScadenza "31/12/2025".
                    star = star.Substring(9)
                    ' InStr returns 0 when no "/" is left, and Substring(0, -1) then throws, so a
                    ' field with no closing slash ends in the Catch block.
                    k = InStr(1, star, "/", CompareMethod.Binary)
                    EJnumero = star.Substring(0, k - 1).Trim
                    star = star.Substring(k)
                    k = InStr(1, star, "/", CompareMethod.Binary)
                    scontrino = star.Substring(0, k - 1).Trim
                    star = star.Substring(k)
                    k = InStr(1, star, "/", CompareMethod.Binary)
                    registro = star.Substring(0, k - 1).Trim
                    star = star.Substring(k)
                    k = InStr(1, star, "/", CompareMethod.Binary)
                    freespace = star.Substring(0, k - 1).Trim
                    EJfreespace = 0
                    If freespace.Length > 0 Then EJfreespace = Convert.ToInt64(freespace)
                    star = star.Substring(k)
                    k = InStr(1, star, "/", CompareMethod.Binary)
                    altroDato = star.Substring(0, k - 1).Trim
                    star = star.Substring(k)
                    k = InStr(1, star, "/", CompareMethod.Binary)
                    freespace = star.Substring(0, k - 1).Trim
                    EJDataScadenza = freespace.Substring(0, 2) & "/" & freespace.Substring(2, 2) & "/20" & freespace.Substring(4, 2)
                    Dim dataoggi As Date = Date.Now
                    ' The string is converted to Date using the current culture's date order, and
                    ' a bad date also ends in the Catch block.
                    Dim datascadenza As Date = EJDataScadenza
                    EJrestogiorni = DateDiff(DateInterval.Day, dataoggi, datascadenza)
                End If
            End If
        Catch ex As Exception
            ' EJletto was set to True before parsing, so it is cleared here. Fields already
            ' assigned before the error, such as EJnumero or EJfreespace, keep their new values.
            EJletto = False
        End Try
    End Sub
End Class
