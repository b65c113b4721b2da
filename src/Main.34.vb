' Saves the printer configuration from one settings tab, stops the running communication workers,
' and then closes the form so the new settings take effect on restart. The selected tab is
' validated first. Any failure shows a warning and exits before anything is stopped or written. If
' validation passes, the import worker, the UDP worker, the serial port and the TCP stream are
' shut down in that order. The tab's controls are then copied into the shared fields, and the
' whole bravoRix.ini is rebuilt from those fields. Tab 3 and tab 5 also write or delete small side
' files, and every path ends at the ChiusuraApplicazione label, which resets the worker flags and
' closes the form.
Imports System.IO
Imports System.Drawing.Text
Imports System.IO.Ports
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Timers
Imports System.Net
Imports System.Net.Sockets
Imports System.Drawing.Printing
Imports Microsoft.Win32


Partial Public Class Main
    Inherits Form

    ''' <summary>
    ''' Validates and reads only the tab chosen by nselo (1 run mode, 2 connection, 3 watch folder,
    ''' 4 log files, 5 printing options). Every other setting is written back from its current
    ''' field, so bravoRix.ini is always rewritten in full.
    ''' </summary>
    Private Sub SalvaParametriConfigurazione(nselo As Integer)
        Dim sval As String = ""
        Dim npos As Integer = 0
        Dim finecarta_si_no, Sportello_si_no, dispaly_si_no, errograve_si_no, Erro_si_no, response_si_no, semaforo_si_no, modo_ver, verbose_ini, set_iva_auto, format_si_no, finecarta_annullo As String
        Dim sLOGmod, sLOGsi_no, sLOGfile As String
        ' Panel24 and Label223 act as a progress overlay for the save. Every validation failure
        ' below hides the panel before showing its message, so the overlay is never left visible
        ' when the method exits early.
        Label223.Text = "Verifica correttezza nuove impostazioni..."
        Panel24.Visible = True
        If nselo = 1 Then
            ' Tab 1 needs one of the four run-mode buttons to be checked. Those four buttons map
            ' to ModoServer values 0 to 3 further down.
            If RadioButton101.Checked = False And RadioButton102.Checked = False And RadioButton103.Checked = False And RadioButton104.Checked = False Then
                Panel24.Visible = False
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! Indicare la modalità di esecuzione di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                RadioButton101.Focus()
                Exit Sub
            End If
        End If
        If nselo = 2 Then
            ' RadioButton11 is the serial link, judging by its messages. COM port 0 is rejected,
            ' and a speed must be picked in ComboBox50, whose index is translated to a baud rate
            ' later.
            If RadioButton11.Checked = True Then
                If NumericUpDown9.Value = 0 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare la Porta COM per la connessione RS232 / VCOM di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    NumericUpDown9.Focus()
                    Exit Sub
                End If
                If ComboBox50.SelectedIndex = -1 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare la velocità della Porta COM per la connessione RS232 / VCOM di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    ComboBox50.Focus()
                    Exit Sub
                End If
            End If
            If RadioButton12.Checked = True Then
                If NumericUpDown6.Value = 0 And NumericUpDown7.Value = 0 And NumericUpDown8.Value = 0 And NumericUpDown10.Value = 0 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare l'indirizzo IP della stampante per la connessione UDP di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    NumericUpDown6.Focus()
                    Exit Sub
                End If
                ' Port 0 is rejected. The same NumericUpDown11 value is stored as the port for
                ' both UDP and TCP.
                If NumericUpDown11.Value = 0 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare la Porta di comunicazione per la connessione UDP di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    NumericUpDown11.Focus()
                    Exit Sub
                End If
            End If
            ' RadioButton13 and RadioButton1 both count as TCP/IP and go through the same address
            ' and port checks. They are told apart later only by CommType, which is 3 for one and
            ' 4 for the other.
            If RadioButton13.Checked = True Or RadioButton1.Checked = True Then
                If NumericUpDown6.Value = 0 And NumericUpDown7.Value = 0 And NumericUpDown8.Value = 0 And NumericUpDown10.Value = 0 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare l'indirizzo IP della stampante per la connessione TCPIP di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    NumericUpDown6.Focus()
                    Exit Sub
                End If
                If NumericUpDown11.Value = 0 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare la Porta di comunicazione per la connessione TCPIP di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    NumericUpDown11.Focus()
                    Exit Sub
                End If
            End If
        End If
        If nselo = 3 Then
            ' The folder checks run only when CheckBox91 (watch folder enabled) is checked. If it
            ' is unchecked, the folder, name and extension are not validated at all.
            If CheckBox91.Checked Then
                If TextBox91.Text.Trim.Length = 0 Then
                    ' An empty name is replaced by "*", so FileRicerca becomes, for example,
                    ' "*.txt" and matches any name.
                    TextBox91.Text = "*"
                Else
                    If TextBox91.Text.Trim.Length > 1 Then
                        sval = TextBox91.Text.Trim
                        ' InStr is 1-based, so a star is allowed only when npos equals the length.
                        ' For example, "ABC*" has npos 4 and length 4, so it is accepted. "A*B"
                        ' has npos 2, which is less than 3, so it is rejected. A one-character
                        ' name such as "*" skips this test.
                        npos = InStr(1, sval, "*", CompareMethod.Text)
                        If npos > 0 Then
                            If npos < sval.Length Then
                                Panel24.Visible = False
                                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                                MsgBox("ATTENZIONE!! Il Nome del File può contenere il carattere * ma solo in ultima posizione per avviare una ricerca del nome parziale.", MsgBoxStyle.Exclamation, "Avviso")
                                If BloccaAudio = False Then My.Computer.Audio.Stop()
                                TextBox91.Focus()
                                Exit Sub
                            End If
                        End If
                    End If
                End If
                ' When the folder is missing, focus goes to Button15 rather than to TextBox90.
                If TextBox90.Text.Trim.Length = 0 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare la Cartella di Ricerca automatica dei file per l'utilizzo di telreRio.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    Button15.Focus()
                    Exit Sub
                End If
                If TextBox92.Text.Trim.Length = 0 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare l'estensione da utilizzare per la Ricerca dei File nella Cartella di Ricerca automatica di telreRio o inserire * nel campo Estensione per accettare qualsiasi tipo di estensione escluso LOG e XML e le estensioni presenti nell'elenco non utilizzabile.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    TextBox92.Focus()
                    Exit Sub
                End If
                sval = TextBox92.Text.Trim
                npos = InStr(1, sval, "*", CompareMethod.Text)
                ' The extension must be exactly "*" or contain no star at all. For example, "*" is
                ' accepted, but "*TXT" and "T*" are rejected.
                If npos > 0 And sval.Length > 1 Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Indicare o solo * per accettare qualsiasi tipo di estensione escluso LOG e XML o indicare una estensione senza presenza di *.", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    TextBox92.Focus()
                    Exit Sub
                End If
                ' The extension is upper-cased here, and each ListBox5 entry is trimmed and
                ' upper-cased, so both the LOG/XML test and the excluded-list test ignore case.
                sval = TextBox92.Text.Trim.ToUpper
                If sval = "LOG" Or sval = "XML" Then
                    Panel24.Visible = False
                    If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                    MsgBox("ATTENZIONE!! Le estensioni LOG o XML non possono essere usate perchè utilizzate dall'applicazione per la gestione delle risposte e dei file di informazione!", MsgBoxStyle.Exclamation, "Avviso")
                    If BloccaAudio = False Then My.Computer.Audio.Stop()
                    TextBox92.Focus()
                    Exit Sub
                End If
                If ListBox5.Items.Count > 0 Then
                    Dim c As Integer = 0
                    Dim st As Boolean = False
                    Dim stext As String = ""
                    ' This is a linear scan that stops at the first match. An empty list skips the
                    ' scan entirely because of the Count test.
                    For c = 0 To ListBox5.Items.Count - 1
                        stext = ListBox5.Items.Item(c).ToString.Trim.ToUpper
                        If sval = stext Then
                            st = True
                            Exit For
                        End If
                    Next
                    If st = True Then
                        Panel24.Visible = False
                        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                        MsgBox("ATTENZIONE!! L'estensione indicata è presente nella Lista delle estensioni non utilizzabili. Modificare l'estensione o rimuovere l'estensione indicata dalla Lista tramite il tasto ESTENSIONI NON UTILIZZABILI!", MsgBoxStyle.Exclamation, "Avviso")
                        If BloccaAudio = False Then My.Computer.Audio.Stop()
                        TextBox92.Focus()
                        Exit Sub
                    End If
                End If
            End If
        End If
        'Chiudo Spooler e Server UDP se attivi
        Label223.Text = "Chiusura attività di comunicazione in corso..."
        ' Disabled before the workers are stopped. This method never re-enables it, because the
        ' application closes at the end. The paused queue keeps CheckCodaServer from restarting
        ' the workers while the closing messages stay open.
        Timer_Check.Enabled = False
        CodaPausata = True
        If ImportaAttivo Then
            ' lChiudiImporta is the stop request checked by the import worker. It is set again on
            ' every loop pass along with CancelAsync.
            lChiudiImporta = True
            If Importa.IsBusy Then
                Cursor = Cursors.WaitCursor
                ' DoEvents keeps the UI message loop running while waiting. A BackgroundWorker
                ' only clears IsBusy when its completion is processed on the UI thread, so a plain
                ' sleep loop here would never end. The 20 ms sleep stops the loop from spinning
                ' the CPU.
                Do While Importa.IsBusy
                    My.Application.DoEvents()
                    lChiudiImporta = True
                    Importa.CancelAsync()
                    System.Threading.Thread.Sleep(20)
                Loop
                ' ImportaAttivo is cleared here only when the worker was actually busy. Otherwise
                ' it stays set until the reset at the end of the method.
                ImportaAttivo = False
                Cursor = Cursors.Default
            End If
            FileInStampa = False
        End If
        If ServizioUDPattivo Then
            ' The UDP worker is stopped the same way as the import worker, using ChiudiServizioUDP
            ' as its stop flag. The receiving UdpClient is closed afterwards, and any exception is
            ' swallowed so that saving continues.
            If ServerUDP.IsBusy Then
                Cursor = Cursors.WaitCursor
                Do While ServerUDP.IsBusy
                    My.Application.DoEvents()
                    ChiudiServizioUDP = True
                    ServerUDP.CancelAsync()
                    System.Threading.Thread.Sleep(20)
                Loop
                Cursor = Cursors.Default
            End If
            ServizioUDPattivo = False
            Try
                RXUdpClient.Close()
            Catch ex As Exception
            End Try
        End If
        Try
            ' The serial port is closed whenever it is open, whatever CommType is configured.
            If SerialPort1.IsOpen Then SerialPort1.Close()
        Catch ex As Exception
        End Try
        If ServizioTCPattivo Then
            ServizioTCPattivo = False
            Try
                ' The network stream is closed before the TcpClient. Both sit in one Try, so if
                ' the first Close throws, the second one is skipped.
                netstream.Close()
                client1.Close()
            Catch ex As Exception
            End Try
        End If
        'Crea parametri iniziali
        Label223.Text = "Salvataggio parametri configurazione in corso..."
        ' ModoServer is changed only when tab 1 is saved, and it defaults to 0 when RadioButton101
        ' is the checked button. On other tabs it keeps its current value but is still written as
        ' ServerModalita.
        If nselo = 1 Then
            ModoServer = 0
            If RadioButton102.Checked = True Then
                ModoServer = 1
            ElseIf RadioButton103.Checked = True Then
                ModoServer = 2
            ElseIf RadioButton104.Checked = True Then
                ModoServer = 3
            End If
        End If
        ' Any ModoServer value other than 1, 2 or 3 is written as "Normal".
        modo_ver = "Normal"
        If ModoServer = 1 Then
            modo_ver = "Minimized"
        ElseIf ModoServer = 2 Then
            modo_ver = "Iconized"
        ElseIf ModoServer = 3 Then
            modo_ver = "VirtualECR"
        End If
        If nselo = 2 Then
            PortaCOM = Convert.ToInt32(NumericUpDown9.Value)
            ' ComboBox index 0 gives 9600, 1 gives 19200, 2 gives 38400, 3 gives 57600 and 5 gives
            ' 230400. Index 4, or any other index, falls through to 115200.
            If ComboBox50.SelectedIndex = 0 Then
                PortaSpeed = 9600
            ElseIf ComboBox50.SelectedIndex = 1 Then
                PortaSpeed = 19200
            ElseIf ComboBox50.SelectedIndex = 2 Then
                PortaSpeed = 38400
            ElseIf ComboBox50.SelectedIndex = 3 Then
                PortaSpeed = 57600
            ElseIf ComboBox50.SelectedIndex = 5 Then
                PortaSpeed = 230400
            Else
                PortaSpeed = 115200
            End If
            ' CommType 1 is the default, which covers RadioButton11 or no choice at all. The other
            ' values are 2 for UDP, 3 for RadioButton13 and 4 for RadioButton1.
            CommType = 1
            If RadioButton12.Checked = True Then
                CommType = 2
            ElseIf RadioButton13.Checked = True Then
                CommType = 3
            ElseIf RadioButton1.Checked = True Then
                CommType = 4
            End If
            IPprint = NumericUpDown6.Value.ToString.Trim + "." + NumericUpDown7.Value.ToString.Trim + "." + NumericUpDown8.Value.ToString.Trim + "." + NumericUpDown10.Value.ToString.Trim
            PortaUDP = Convert.ToInt32(NumericUpDown11.Value)
            TimeoutRisposta = Convert.ToInt64(NumericUpDownTimeout.Value)
        End If
        If nselo = 3 Then
            StatoServer = 0
            If CheckBox91.Checked Then StatoServer = 1
            CartellaRicerca = TextBox90.Text.Trim
            ' FileRicerca combines the name and the extension with a dot. For example, the name
            ' "ORD" and the extension "txt" give "ORD.txt".
            FileRicerca = TextBox91.Text.Trim + "." + TextBox92.Text.Trim
            Dim serverR As String = "0"
            Dim sserverL As String = "0"
            Dim siniTextS As String = ""
            If CheckBox1.Checked Then serverR = "1"
            If CheckBox2.Checked Then sserverL = "1"
            ' bravoRix_SE.ini holds the two checkbox flags as "R;L;". For example, CheckBox1
            ' checked and CheckBox2 unchecked give "1;0;". The file is deleted and recreated, and
            ' any IO error is swallowed without a message.
            siniTextS = serverR + ";" + sserverL + ";"
            Dim servers As String = AppPath + "\bravoRix_SE.ini"
            Try
                Dim esisteServer As Boolean
                esisteServer = File.Exists(servers)
                If esisteServer Then
                    File.Delete(servers)
                End If
                Using sw As New StreamWriter(servers)
                    sw.WriteLine(siniTextS)
                    sw.Close()
                End Using
            Catch ex As Exception
            End Try
        End If
        sLOGmod = "Off"
        ' ServerStato reflects StatoServer, which is the watch-folder switch from tab 3, not a log
        ' setting.
        If StatoServer = 1 Then sLOGmod = "On"
        If nselo = 4 Then
            CartellaLOG = TextBox136.Text.Trim
            ' An empty log folder falls back to the current CartellaRicerca, which is the value
            ' last saved from tab 3 or loaded at start.
            If CartellaLOG.Length = 0 Then CartellaLOG = CartellaRicerca
            ServerLOG = 0
            If CheckBox93.Checked Then ServerLOG = 1
            ' Saving tab 4 always clears ServerLOGfile and ServerLOGMaxDim. ServerLogMaxDim is
            ' written from sLOGfile, which is always empty.
            ServerLOGfile = ""
            ServerLOGMaxDim = 0
            LOGverbose = 0
            If CheckBox94.Checked Then LOGverbose = 1
            FileSemaforo = 0
            If CheckBox96.Checked Then FileSemaforo = 1
            FileResponse = 0
            If CheckBox95.Checked Then FileResponse = 1
            FileErrore = 0
            If CheckBox97.Checked Then FileErrore = 1
            FileErroGrave = 0
            If CheckBox101.Checked Then FileErroGrave = 1
            FileFineCarta = 0
            If CheckBox98.Checked Then FileFineCarta = 1
            FileDisplay = 0
            If CheckBox100.Checked Then FileDisplay = 1
            FileSportello = 0
            If CheckBox99.Checked Then FileSportello = 1
        End If
        ' Each numeric flag becomes "On" only when it equals 1. Any other value is written as
        ' "Off".
        sLOGsi_no = "Off"
        If ServerLOG = 1 Then sLOGsi_no = "On"
        sLOGfile = ""
        verbose_ini = "Off"
        If LOGverbose = 1 Then verbose_ini = "On"
        semaforo_si_no = "Off"
        If FileSemaforo = 1 Then semaforo_si_no = "On"
        response_si_no = "Off"
        If FileResponse = 1 Then response_si_no = "On"
        Erro_si_no = "Off"
        If FileErrore = 1 Then Erro_si_no = "On"
        errograve_si_no = "Off"
        If FileErroGrave = 1 Then errograve_si_no = "On"
        finecarta_si_no = "Off"
        If FileFineCarta = 1 Then finecarta_si_no = "On"
        dispaly_si_no = "Off"
        If FileDisplay = 1 Then dispaly_si_no = "On"
        Sportello_si_no = "Off"
        If FileSportello = 1 Then Sportello_si_no = "On"
        If nselo = 5 Then
            WrapDescription = 0
            If CheckBox102.Checked Then WrapDescription = 1
            AlIVAauto = 0
            If CheckBox103.Checked Then AlIVAauto = 1
            ' CheckFormato is set to 0 with no control read, so saving tab 5 always writes
            ' Check_Formato=Off.
            CheckFormato = 0
            FineCartaAnnullo = 0
            If CheckBox105.Checked Then FineCartaAnnullo = 1
        End If
        Dim WrapDescription_si_no As String = "Off"
        If WrapDescription = 1 Then WrapDescription_si_no = "On"
        set_iva_auto = "Off"
        If AlIVAauto = 1 Then set_iva_auto = "On"
        format_si_no = "Off"
        If CheckFormato = 1 Then format_si_no = "On"
        finecarta_annullo = "Off"
        If FineCartaAnnullo = 1 Then finecarta_annullo = "On"
        ' InviaCAN uses the opposite default to the other flags: only 0 gives "Off", and any other
        ' value gives "On".
        Dim InviaCAN_si_no As String = "On"
        If InviaCAN = 0 Then InviaCAN_si_no = "Off"
        Dim sNomeStampante As String = "Vela SKy"
        Dim Iniparg As String = ""
        Dim datiini As String = ""
        ' The ini text is built in memory and written in one go. This code requires aRep to have
        ' at least 8 items, aTastoF 6, aMess 10, aHead 12 and aFoot 6, because an out-of-range
        ' index would throw before the Try that protects the write.
        datiini = AppPath + "\bravoRix.ini"
        Iniparg = "[Parametri]" + vbCrLf
        Iniparg += "Porta=" + PortaCOM.ToString.Trim + vbCrLf
        Iniparg += "Velocita=" + PortaSpeed.ToString.Trim + vbCrLf
        Iniparg += "Modello=" + sNomeStampante + vbCrLf
        Iniparg += "ServerStato=" + sLOGmod + vbCrLf
        Iniparg += "ServerModalita=" + modo_ver + vbCrLf
        Iniparg += "ServerDir=" + CartellaRicerca + vbCrLf
        Iniparg += "ServerFile=" + FileRicerca + vbCrLf
        Iniparg += "ServerLog=" + sLOGsi_no + vbCrLf
        Iniparg += "ServerLogFIle=" + ServerLOGfile + vbCrLf
        Iniparg += "ServerLogMaxDim=" + sLOGfile + vbCrLf
        Iniparg += "WrapDescription=" + WrapDescription_si_no + vbCrLf
        Iniparg += "AlIVAauto=" + set_iva_auto + vbCrLf
        Iniparg += "ServerLogVerbose=" + verbose_ini + vbCrLf
        Iniparg += "CommType=" + CommType.ToString.Trim + vbCrLf
        Iniparg += "IPAddress=" + IPprint + vbCrLf
        Iniparg += "IPPort=" + PortaUDP.ToString.Trim + vbCrLf
        Iniparg += "FileSemaforo=" + semaforo_si_no + vbCrLf
        Iniparg += "ServerEmulazione=None" + vbCrLf
        Iniparg += "FileResponse=" + response_si_no + vbCrLf
        Iniparg += "FileErrore=" + Erro_si_no + vbCrLf
        Iniparg += "FileFineCarta=" + finecarta_si_no + vbCrLf
        Iniparg += "FileSportello=" + Sportello_si_no + vbCrLf
        Iniparg += "FileDisplay=" + dispaly_si_no + vbCrLf
        Iniparg += "FileErroGrave=" + errograve_si_no + vbCrLf
        Iniparg += "TimeoutRisposta=" + TimeoutRisposta.ToString.Trim + vbCrLf
        Iniparg += "InviaCAN=" + InviaCAN_si_no + vbCrLf
        Iniparg += "OrdinaFileIn=" + OrdinaFileIn.ToString.Trim + vbCrLf
        Iniparg += "Check_Formato=" + format_si_no + vbCrLf
        Iniparg += "FineCarta_Annullo=" + finecarta_annullo + vbCrLf
        Iniparg += "AzioneTimeoutRisposta=" + AzioneTimeout.ToString.Trim + vbCrLf
        Iniparg += "CartellaLOG=" + CartellaLOG + vbCrLf
        ' This adds an extra blank line before the [Tasti] section. It does not change any key.
        Iniparg += vbCrLf & vbLf
        Iniparg += "[Tasti]" + vbCrLf
        ' Lines that start with an apostrophe are written into the file as literal comment text.
        ' They are not Visual Basic comments.
        Iniparg += "'Eventualmente si puo' fare una programmazione specifica per tasto" + vbCrLf
        Iniparg += "REP1=" + aRep(0) + vbCrLf
        Iniparg += "REP2=" + aRep(1) + vbCrLf
        Iniparg += "REP3=" + aRep(2) + vbCrLf
        Iniparg += "REP4=" + aRep(3) + vbCrLf
        Iniparg += "REP5=" + aRep(4) + vbCrLf
        Iniparg += "REP6=" + aRep(5) + vbCrLf
        Iniparg += "REP7=" + aRep(6) + vbCrLf
        Iniparg += "REP8=" + aRep(7) + vbCrLf
        Iniparg += vbCrLf
        Iniparg += "[Funzioni]" + vbCrLf
        Iniparg += "'programmabili" + vbCrLf
        Iniparg += "TASTO_F1=" + aTastoF(0) + vbCrLf
        Iniparg += "TASTO_F2=" + aTastoF(1) + vbCrLf
        Iniparg += "TASTO_F3=" + aTastoF(2) + vbCrLf
        Iniparg += "TASTO_F4=" + aTastoF(3) + vbCrLf
        Iniparg += "TASTO_F5=" + aTastoF(4) + vbCrLf
        Iniparg += "TASTO_F6=" + aTastoF(5) + vbCrLf
        Iniparg += vbCrLf
        Iniparg += "[Messaggi]" + vbCrLf
        Iniparg += "Msg1=" + aMess(0) + vbCrLf
        Iniparg += "Msg2=" + aMess(1) + vbCrLf
        Iniparg += "Msg3=" + aMess(2) + vbCrLf
        Iniparg += "Msg4=" + aMess(3) + vbCrLf
        Iniparg += "Msg5=" + aMess(4) + vbCrLf
        Iniparg += "Msg6=" + aMess(5) + vbCrLf
        Iniparg += "Msg7=" + aMess(6) + vbCrLf
        Iniparg += "Msg8=" + aMess(7) + vbCrLf
        Iniparg += "Msg9=" + aMess(8) + vbCrLf
        Iniparg += "Msg10=" + aMess(9) + vbCrLf
        Iniparg += vbCrLf
        Iniparg += "[Intestazioni]" + vbCrLf
        Iniparg += "Head1=" + aHead(0) + vbCrLf
        Iniparg += "Head2=" + aHead(1) + vbCrLf
        Iniparg += "Head3=" + aHead(2) + vbCrLf
        Iniparg += "Head4=" + aHead(3) + vbCrLf
        Iniparg += "Head5=" + aHead(4) + vbCrLf
        Iniparg += "Head6=" + aHead(5) + vbCrLf
        Iniparg += "Head7=" + aHead(6) + vbCrLf
        Iniparg += "Head8=" + aHead(7) + vbCrLf
        Iniparg += "Head9=" + aHead(8) + vbCrLf
        Iniparg += "Head10=" + aHead(9) + vbCrLf
        Iniparg += "Head11=" + aHead(10) + vbCrLf
        Iniparg += "Head12=" + aHead(11) + vbCrLf
        Iniparg += "Foot1=" + aFoot(0) + vbCrLf
        Iniparg += "Foot2=" + aFoot(1) + vbCrLf
        Iniparg += "Foot3=" + aFoot(2) + vbCrLf
        Iniparg += "Foot4=" + aFoot(3) + vbCrLf
        Iniparg += "Foot5=" + aFoot(4) + vbCrLf
        Iniparg += "Foot6=" + aFoot(5) + vbCrLf
        Iniparg += vbCrLf
        ' The [Current] section stores the fields cVersione, Matricola, cCampoIni and cNumIni
        ' unchanged, with a blank line after the header.
        Iniparg += "[Current]" + vbCrLf
        Iniparg += vbCrLf
        Iniparg += "FPid=" + cVersione + vbCrLf
        Iniparg += "SN=" + Matricola + vbCrLf
        Iniparg += "Campo=" + cCampoIni + vbCrLf
        Iniparg += "Num=" + cNumIni + vbCrLf
        Try
            ' Passing False overwrites the existing file. WriteLine adds one more line break after
            ' the final key.
            Using sw As New StreamWriter(datiini, False)
                sw.WriteLine(Iniparg)
                sw.Close()
            End Using
        Catch ex As Exception
            Label223.Text = ""
            Panel24.Visible = False
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Salvataggio parametri di configurazione di telreRio non riuscita! Si prega di riprovare....", MsgBoxStyle.Critical, "Errore")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            ' If the write fails, the side files and the success message are skipped, but the form
            ' still closes. bravoRix_SE.ini may already have been rewritten by tab 3 at this
            ' point.
            GoTo ChiusuraApplicazione
        End Try
        'Invio Comandi PI e Avvio PI in INI
        If nselo = 5 Then
            ' For each of the two PI settings, the file's presence is the saved value. The file is
            ' created only if it is missing, and deleted when the box is unchecked. Its text is
            ' never re-read here, and IO errors are swallowed.
            Dim spathI As String = AppPath + "\bravoRix_PI.ini"
            Try
                If CheckBox256.Checked Then
                    If Not File.Exists(spathI) Then
                        Iniparg = "PERIODO INATTIVO"
                        Using sw As New StreamWriter(spathI, False)
                            sw.WriteLine(Iniparg)
                            sw.Close()
                        End Using
                    End If
                    ' InvioComandoPeriodoI mirrors the file's presence. If an IO error occurs
                    ' before this line, the flag keeps its old value.
                    InvioComandoPeriodoI = True
                Else
                    If File.Exists(spathI) Then
                        File.Delete(spathI)
                    End If
                    InvioComandoPeriodoI = False
                End If
            Catch ex As Exception

            End Try
            spathI = AppPath + "\bravoRix_PI_avvio.ini"
            Try
                If CheckBox257.Checked Then
                    If Not File.Exists(spathI) Then
                        Iniparg = "PERIODO INATTIVO"
                        Using sw As New StreamWriter(spathI, False)
                            sw.WriteLine(Iniparg)
                            sw.Close()
                        End Using
                    End If
                    ' ChiudiPIinAvvio follows the same rule, based on bravoRix_PI_avvio.ini and
                    ' CheckBox257.
                    ChiudiPIinAvvio = True
                Else
                    If File.Exists(spathI) Then
                        File.Delete(spathI)
                    End If
                    ChiudiPIinAvvio = False
                End If
            Catch ex As Exception

            End Try
        End If
        'Fine
        Label223.Text = ""
        Panel24.Visible = False
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Salvataggio parametri di configurazione di telreRio eseguito con successo.", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        'Chiusura Applicazione
ChiusuraApplicazione:
        ' This point is reached on both success and write failure. Every worker flag is reset
        ' here, including ServerUDPbusy and Importabusy, which are not touched while the workers
        ' are being stopped above.
        ServerUDPbusy = False
        ServizioUDPattivo = False
        ChiudiServizioUDP = False
        ServizioTCPattivo = False
        Importabusy = False
        ImportaAttivo = False
        lChiudiImporta = False
        ' ListBox3 is emptied before the restart notice appears.
        ListBox3.Items.Clear()
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
        MsgBox("ATTENZIONE!! Sono stati modificati i parametri di configurazione della stampante! L'applicazione sarà chiusa. Riavviare telreRio per ripartire con le nuove impostazioni di configurazione.", MsgBoxStyle.Exclamation, "Avviso")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        ' The form is closed directly after the notice, and the notice tells the user the
        ' application will close and must be restarted for the new settings to apply.
        Me.Close()
    End Sub
End Class
