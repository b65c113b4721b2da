' Reads a queued command file into ListBox3, acts on it, and asks the fiscal printer whether it is
' in its inactive period. LeggiFile reads the file at PathImporta line by line and cleans and
' rewrites the lines. It hands REPRINT:, SAVEDOC: and READINFO: requests to their own handlers. It
' then deletes the work file and either starts sending the commands for the current CommType or
' resets the import state and restarts the Importa background worker. CheckRTperiodoinattivo sends
' a single "t/" probe and sets RTinPeriodoInattivo from the first two characters of RitornaCom.
' Both methods use Timer_Check as their gate: LeggiFile turns it off on entry, and the failure and
' no-work paths turn it back on.
Imports telreRio.Module1
Imports System.Xml
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Partial Public Class Main
    Inherits System.Windows.Forms.Form

#Region "Variabili Globali"

#End Region

    Private Sub LeggiFile()
        ' Stops the polling timer for the whole run. The error and empty-list paths re-enable it
        ' with a 3000 ms interval, but the send path does not re-enable it in this method.
        Timer_Check.Enabled = False
        ListBox3.Items.Clear()
        ' BufferTemp collects every non-empty cleaned line followed by CRLF, in file order, before
        ' any rewriting below.
        BufferTemp = ""
        ' Reset here, then set to True only when a line starting with t09X or t09x is found.
        t09Xce = False
        Dim rl As String = ""
        Dim EsistePath, EsisteFileErrore, ErroreFile, StampaOK As Boolean
        Dim PathErrore As String
        Dim CartellaErrore As String
        Dim MyLine As String
        Dim pos As Integer
        ErroreFile = False
        PathErrore = ""
        pos = 0
        ' The 11 slots match the field indexes 0..10 used when "3/" lines are rebuilt. Each Split
        ' call replaces this array with one that holds exactly as many fields as the line has.
        Dim cel(10) As String
        Dim nreci As Integer = 0
        Dim nr As Integer = 0
        ' An empty VecchioNomeFileInStampa means the file could not be renamed and was processed
        ' under its current name. The two log messages tell these cases apart.
        If VecchioNomeFileInStampa.Length = 0 Then
            If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "Inizio Elaborazione: rinomina File non riuscita! Uso " & NomeFileInStampa & " data creazione " & DataCreaFileInStampa, "", 1)
        Else
            If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "Inizio Elaborazione: rinominato File " & VecchioNomeFileInStampa & " data creazione " & DataCreaFileInStampa & " in: " & NomeFileInStampa, "", 1)
        End If
        ' elaborazione file senza struttura Firenze
        If Me.OrCompattoVerboso > 0 Then ScriviLog(9, "     Carico Lista da: " & PathImporta, "", 0)
        Try
            ' The file is read as UTF-8. Any exception while opening or reading, including one
            ' raised inside the REPRINT/SAVEDOC/READINFO handlers, goes to the outer Catch and
            ' sets ErroreFile.
            Using DaElaborare As StreamReader = New StreamReader(PathImporta, Encoding.UTF8)
                Do While Not DaElaborare.EndOfStream
                    ' Pumps the UI message queue between lines so the form stays responsive on
                    ' long files. Timer_Check is already disabled, so the timer cannot start
                    ' LeggiFile again during this.
                    My.Application.DoEvents()
                    rl = DaElaborare.ReadLine()
                    If rl.Length > 0 Then
                        ' NUL and form-feed characters are removed before any length test. A line
                        ' made only of these characters becomes empty and is then left out of both
                        ' BufferTemp and ListBox3.
                        rl = Replace(rl, Chr(0), "")
                    End If
                    If rl.Length > 0 Then
                        rl = Replace(rl, Chr(12), "")
                    End If

                    If rl.Length > 0 Then BufferTemp = BufferTemp & rl & vbCrLf
                    ' Lines of one to three characters skip every check below and are added
                    ' unchanged at the Else branch further down.
                    If rl.Length > 3 Then
                        If rl.Length > 7 Then
                            ' gestione REPRINT
                            If rl.Substring(0, 8).ToUpper = "REPRINT:" Then

                                ' The whole request line goes to the handler. Clearing the list
                                ' and using Exit Try means the rest of the file is ignored.
                                ' ErroreFile stays False and the list is empty, so control reaches
                                ' the empty-list branch, which deletes the file and restarts the
                                ' import cycle.
                                RistampaDocu(rl)
                                ListBox3.Items.Clear()
                                DaElaborare.Close()
                                Exit Try
                            ElseIf rl.Substring(0, 8).ToUpper = "SAVEDOC:" Then
                                ' gestione SAVEDOC
                                SalvaDocu(rl)
                                ListBox3.Items.Clear()
                                DaElaborare.Close()
                                Exit Try
                            End If
                            ' gestione READINFO
                            If rl.Length > 8 Then
                                ' READINFO: is nine characters long, so it is tested only after
                                ' the length > 8 guard. REPRINT: and SAVEDOC: are tested first,
                                ' and each also ends the read.
                                If rl.Substring(0, 9).ToUpper = "READINFO:" Then

                                    FornisciInfo(rl)
                                    ListBox3.Items.Clear()
                                    DaElaborare.Close()
                                    Exit Try
                                End If
                            End If
                        End If
                        ' Only the fourth character's case varies. The line itself is not added;
                        ' instead the four single-character commands t/, 0/, 9/ and X/ are queued,
                        ' so anything after t09X on that line is dropped.
                        If rl.Substring(0, 4) = "t09X" Or rl.Substring(0, 4) = "t09x" Then
                            t09X_buf = ""
                            t09Xce = True
                            ListBox3.Items.Add("t/")
                            ListBox3.Items.Add("0/")
                            ListBox3.Items.Add("9/")
                            ListBox3.Items.Add("X/")
                        Else
                            ' The description rewrite applies only to "3/" lines, and only when at
                            ' least one of the two options is on. Each option is applied
                            ' separately below, wrap first.
                            If AlIVAauto = 1 Or WrapDescription = 1 Then
                                ' nel caso di inserimento vendita con troncamento ad ALIVA automatico correggo eventuali descrizioni troppo lunghe che verrebbero ridotte senza completare l'intera descrizione
                                ' questo caso avviene in quanto il campo testo viene riempito in FireROUTER con la descrizione completa della merce se e solo se il significato di RefInt18 al campo è proprio "Descrizione"

                                If rl.Substring(0, 2) = "3/" Then
                                    ' Any index error here is swallowed by the empty Catch. For
                                    ' example, a line with fewer than three "/" has no cel(3), so
                                    ' Split leaves too few fields. rl then keeps whatever value it
                                    ' had when the error happened.
                                    Try
                                        If WrapDescription = 1 Then
                                            ' Field 2 is the description. For example, with MaxR1
                                            ' = 5 and MaxR2 = 8, fields "ABCDEFGH" and "XY" become
                                            ' "ABCDE" and "FGH XY". The overflow is placed before
                                            ' field 3, and field 3 is then cut to MaxR2
                                            ' characters.
                                            cel = rl.Split("/"c)
                                            If cel(2).Length > MaxR1 Then
                                                cel(3) = cel(2).Substring(MaxR1) & " " & cel(3)
                                                cel(2) = cel(2).Substring(0, MaxR1)
                                                If cel(3).Length > MaxR2 Then cel(3) = cel(3).Substring(0, MaxR2)
                                                ' Counts the "/" characters in the original line by
                                                ' repeatedly cutting the string after the next
                                                ' slash. For "3/a/b/" the count is 3. The count
                                                ' picks the rebuild pattern below.
                                                nr = 0
                                                EsistePath = True
                                                MyLine = rl
                                                Do While EsistePath = True
                                                    If MyLine = "" Then
                                                        EsistePath = False
                                                    Else
                                                        pos = MyLine.IndexOf("/")
                                                        If pos > -1 Then
                                                            nr = nr + 1
                                                            MyLine = MyLine.Substring(pos + 1)
                                                        Else
                                                            MyLine = ""
                                                        End If
                                                    End If
                                                Loop
                                                ' Every pattern below rebuilds the line with exactly
                                                ' 11 slashes. For example, when the count is 7,
                                                ' fields 1..6 are joined and "/////" pads the end. A
                                                ' count outside 7..11 leaves rl as it was, so the
                                                ' wrapped fields are discarded.
                                                If nr = 11 Then
                                                    rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "/" & cel(8) & "/" & cel(9) & "/" & cel(10) & "/"
                                                ElseIf nr = 10 Then
                                                    rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "/" & cel(8) & "/" & cel(9) & "//"
                                                ElseIf nr = 9 Then
                                                    rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "/" & cel(8) & "///"
                                                ElseIf nr = 8 Then
                                                    rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "////"
                                                ElseIf nr = 7 Then
                                                    rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/////"
                                                End If
                                            End If
                                        End If
                                        ' This step splits rl again, so it works on the line the
                                        ' wrap step may already have rebuilt. Field 7 is blanked.
                                        ' This needs at least seven slashes; with fewer, the
                                        ' access fails and the Catch skips the rest.
                                        If AlIVAauto = 1 Then
                                            cel = rl.Split("/"c)
                                            cel(7) = "" ' azzero eventuale reparto
                                            ' Same slash count and padding scheme as the wrap
                                            ' step. Lines with 7 to 11 slashes come out with field
                                            ' 7 empty and exactly 11 slashes.
                                            nreci = 0
                                            EsistePath = True
                                            MyLine = rl
                                            Do While EsistePath = True
                                                If MyLine = "" Then
                                                    EsistePath = False
                                                Else
                                                    pos = MyLine.IndexOf("/")
                                                    If pos > -1 Then
                                                        nreci = nreci + 1
                                                        MyLine = MyLine.Substring(pos + 1)
                                                    Else
                                                        MyLine = ""
                                                    End If
                                                End If
                                            Loop
                                            If nreci = 11 Then
                                                rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "/" & cel(8) & "/" & cel(9) & "/" & cel(10) & "/"
                                            ElseIf nreci = 10 Then
                                                rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "/" & cel(8) & "/" & cel(9) & "//"
                                            ElseIf nreci = 9 Then
                                                rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "/" & cel(8) & "///"
                                            ElseIf nreci = 8 Then
                                                rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/" & cel(7) & "////"
                                            ElseIf nreci = 7 Then
                                                rl = "3/" & cel(1) & "/" & cel(2) & "/" & cel(3) & "/" & cel(4) & "/" & cel(5) & "/" & cel(6) & "/////"
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                            ' For "3/" and "7/" lines longer than eight characters, the first
                            ' "TOTALE" found in any case is replaced by "T0TALE" with a zero. For
                            ' example, "3/Totale merce/" becomes "3/T0TALE merce/". Later
                            ' occurrences are kept.
                            If rl.Substring(0, 2) = "3/" Or rl.Substring(0, 2) = "7/" Then
                                If (rl.Length > 8) Then
                                    pos = rl.ToUpper.IndexOf("TOTALE")
                                    If pos > -1 Then
                                        rl = rl.Substring(0, pos) & "T0TALE" & rl.Substring(pos + 6)
                                    End If
                                End If
                            End If
                            ' The line is queued after all rewrites, so ListBox3 holds the edited
                            ' text while BufferTemp holds the cleaned original.
                            ListBox3.Items.Add(rl)
                        End If
                    Else
                        ' Short lines of one to three characters are queued as read, apart from
                        ' the NUL and form-feed removal.
                        If rl.Length > 0 Then ListBox3.Items.Add(rl)
                    End If
                    If rl.Length > 0 Then
                        ' Logs the line as it was queued. For t09X this is the original line, not
                        ' the four commands added in its place.
                        If Me.OrCompattoVerboso > 0 Then ScriviLog(9, "          Aggiungo comando :<" & rl & ">", "", 0)
                    End If

                Loop
                DaElaborare.Close()
            End Using
        Catch ex As Exception
            ' Whatever was already queued is discarded in the error branch below.
            ErroreFile = True
        End Try

        ' On a read error the work file is not deleted. The timer restarts in 3 seconds, so the
        ' same file can be picked up again.
        If ErroreFile = True Then
            ' ----- Se siamo qui e' avvenuto un errore nell'importazione del file in struttura Firenze che non va elaborato
            ListBox3.Items.Clear()
            FileInStampa = False
            DataOraImporta = DateTime.Now()
            If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "Errore lettura File: " & NomeFileInStampa & "! Abbandono", "", 2)
            Timer_Check.Interval = 3000
            Timer_Check.Enabled = True
        Else
            EsisteFileErrore = False
            CartellaErrore = ""
            ' The folder for Errore.LOG is CartellaLOG when set, otherwise CartellaRicerca, and
            ' finally the application folder.
            If CartellaLOG.Length > 0 Then
                CartellaErrore = CartellaLOG
            Else
                If CartellaRicerca.Length > 0 Then
                    CartellaErrore = CartellaRicerca
                Else
                    CartellaErrore = AppPath
                End If
            End If
            If Me.CheckBox92.Checked Then ScriviMonitor("File " & NomeFileInStampa & " - Preso in carico da Cartella Ricerca.")
            'Qui il file e' stato importato correttamente nella ListBox3
            'ora devo controllare la correttezza e scrivere eventualmente il Log di Errore se devo' e poi cancellare il file correttamente importato
            If ListBox3.Items.Count > 0 Then
                ' From here StampaOK chooses between the failure-report path and the send path.
                ' Its value also sets the log level (0 or 2) for the deletion messages.
                StampaOK = True
                If CheckFormato = 1 Then
                    Try
                        ' The old Errore.LOG is removed and ErroreStampante is cleared before the
                        ' check result is recorded. Failures during this are ignored.
                        PathErrore = CartellaErrore + "\Errore.LOG"
                        EsisteFileErrore = File.Exists(PathErrore)
                        If EsisteFileErrore Then
                            File.Delete(PathErrore)
                        End If
                        ErroreStampante = False
                    Catch ex As Exception
                    End Try
                    If Me.CheckBox92.Checked Then
                        If StampaOK Then
                            ScriviMonitor("File " & NomeFileInStampa & " - Check Formato OK.")
                        Else
                            ScriviMonitor("File " & NomeFileInStampa & " - Stampa annullata per errore Check Formato. Maggiori dettagli in Log Response o Log Errore se attivi.")
                        End If
                    End If
                    If Not StampaOK Then
                        ' The row, description and command come from the CkEcc fields on the form
                        ' and are logged on one line.
                        If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "     Errore Check Comando: riga " & Me.CkEccRiga.ToString.Trim & " - " & Me.CkEccDesc & " - Comando <" & Me.CkEccCom & ">", "", 0)
                        If Me.FileResponse = 1 Then
                            ' The response document is built as text with a fixed utf-8
                            ' declaration. Each CkEcc value is placed inside its element exactly
                            ' as it is.
                            rl = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & " standalone=" & Chr(34) & "yes" & Chr(34) & "?>" & vbCrLf
                            rl = rl & "<RESPONSE>" & vbCrLf
                            rl = rl & "   <ESITO>NON OK</ESITO>" & vbCrLf
                            rl = rl & "   <ECCEZIONE>" & vbCrLf
                            rl = rl & "      <NUMERO_RIGA_ECCEZIONE>" & Me.CkEccRiga.ToString.Trim & "</NUMERO_RIGA_ECCEZIONE>" & vbCrLf
                            rl = rl & "      <COMANDO_ECCEZIONE>" & Me.CkEccCom & "</COMANDO_ECCEZIONE>" & vbCrLf
                            rl = rl & "      <REPLY_ECCEZIONE>" & Me.CkEccReply & "</REPLY_ECCEZIONE>" & vbCrLf
                            rl = rl & "      <DESC_ERRORE_ECCEZIONE>" & Me.CkEccDesc & "</DESC_ERRORE_ECCEZIONE>" & vbCrLf
                            rl = rl & "   </ECCEZIONE>" & vbCrLf
                            rl = rl & "</RESPONSE>" & vbCrLf
                            Try
                                ' Opened with append set to False, so each result replaces the
                                ' earlier response file. Write failures are ignored.
                                Using SW As StreamWriter = New StreamWriter(PathNomeResponse, False)
                                    SW.Write(rl)
                                    SW.Flush()
                                    SW.Close()
                                End Using
                            Catch ex As Exception
                            End Try
                        End If
                        ' Set before the optional error log so the printer-error state holds even
                        ' if writing Errore.LOG fails.
                        ErroreStampante = True
                        If Me.FileErrore = 1 Then
                            PathErrore = CartellaErrore + "\Errore.LOG"
                            ' Errore.LOG is overwritten with three lines: the row, the reply and
                            ' description, and the failing command.
                            rl = "ERRORE NELLA STRUTTURA DEL FILE: riga " & Me.CkEccRiga.ToString.Trim & vbCrLf
                            rl = rl & "Errore: " & Me.CkEccReply & " - " & Me.CkEccDesc & vbCrLf
                            rl = rl & "Comando: " & Me.CkEccCom
                            Try
                                Using WS As StreamWriter = New StreamWriter(PathErrore, False)
                                    WS.WriteLine(rl)
                                    WS.Close()
                                End Using
                            Catch ex As Exception
                            End Try
                        End If
                    Else
                        If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "     Check formato Comandi OK (nessun errore)", "", 0)
                    End If
                End If
                ' ErroreFile is reused here to mean that the work file could not be deleted, not
                ' that it could not be read.
                ErroreFile = False
                Try
                    ' The work file is deleted whatever the check result, so the next poll does
                    ' not process it again.
                    If File.Exists(Me.PathImporta) Then
                        File.Delete(Me.PathImporta)
                    End If
                Catch ex As Exception
                    ErroreFile = True
                End Try
                If Not ErroreFile Then
                    If Me.CheckBox92.Checked Then ScriviMonitor("File " & NomeFileInStampa & " - Rimosso da Cartella Ricerca.")
                    If StampaOK Then
                        If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "     Cancello file di lavoro: " & Me.PathImporta, "", 0)
                    Else
                        ' The same message is logged with level 2 instead of 0 when the check
                        ' failed.
                        If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "     Cancello file di lavoro: " & Me.PathImporta, "", 2)
                    End If
                Else
                    If Me.CheckBox92.Checked Then ScriviMonitor("File " & NomeFileInStampa & " - Rimozione da Cartella Ricerca non riuscita.")
                    If StampaOK Then
                        If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "     Rimozione file di lavoro non riuscita: " & Me.PathImporta, "", 0)
                    Else
                        If Me.OrCompattoVerboso > 0 Then ScriviLog(1, "     Rimozione file di lavoro non riuscita: " & Me.PathImporta, "", 2)
                    End If
                End If
                ' On a failed check nothing is sent. The import state is reset and the worker is
                ' restarted, like the empty-list path.
                If Not StampaOK Then
                    FileInStampa = False
                    DataOraImporta = DateTime.Now()
                    ' The worker starts only when StatoServer is 1 and it is not already marked
                    ' active. Setting ImportaAttivo before RunWorkerAsync blocks a second start on
                    ' the next pass.
                    If Me.StatoServer = 1 And ImportaAttivo = False Then
                        lChiudiImporta = False
                        Importabusy = False ' attenzione questa variabile deve essere false quando lancio il BackGround' altrimenti in OnProgress del Background Worker non entro perche vede il semaforo a true
                        ImportaAttivo = True
                        Importa.WorkerReportsProgress = True
                        Importa.WorkerSupportsCancellation = True
                        Importa.RunWorkerAsync()
                    End If
                    Timer_Check.Interval = 3000
                    Timer_Check.Enabled = True
                Else
                    If Me.FileSemaforo = 1 Then
                        ' Any existing Scontrino.OK in CartellaLOG is removed before this file's
                        ' commands are sent.
                        If File.Exists(Me.CartellaLOG & "\Scontrino.OK") Then
                            File.Delete(Me.CartellaLOG & "\Scontrino.OK")
                        End If
                    End If
                    If Me.FileResponse = 1 Then
                        ' Response tags are prepared only when response files are enabled, before
                        ' sending starts.
                        InitTAG()
                    End If
                    ' avvio invio comandi
                    If Me.InvioComandoPeriodoI Then
                        ' When this option is set, sending goes through CheckPeriodoInattivo
                        ' instead of the transport routines below.
                        CheckPeriodoInattivo()
                    Else
                        ' 1 is RS232, 2 is UDP, 3 is TCP and 4 is TCP_DCR. Any other value sends
                        ' nothing, and Timer_Check stays disabled on this path.
                        If CommType = 1 Then
                            InviaComandiRS232()
                        ElseIf CommType = 2 Then
                            InviaComandiUDP()
                        ElseIf CommType = 3 Then
                            InviaComandiTCP()
                        ElseIf CommType = 4 Then
                            InviaComandiTCP_DCR()
                        End If
                    End If
                End If
            Else
                ' Reached when nothing was queued, including after REPRINT:, SAVEDOC: or
                ' READINFO:. The file is deleted and failures are ignored.
                Try
                    If File.Exists(Me.PathImporta) Then
                        File.Delete(Me.PathImporta)
                    End If
                Catch ex As Exception
                End Try
                FileInStampa = False
                DataOraImporta = DateTime.Now()
                If Me.StatoServer = 1 And ImportaAttivo = False Then
                    lChiudiImporta = False
                    Importabusy = False ' attenzione questa variabile deve essere false quando lancio il BackGround' altrimenti in OnProgress del Background Worker non entro perche vede il semaforo a true
                    ImportaAttivo = True
                    Importa.WorkerReportsProgress = True
                    Importa.WorkerSupportsCancellation = True
                    Importa.RunWorkerAsync()
                End If
                Timer_Check.Interval = 3000
                Timer_Check.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Timer_Check is re-enabled whenever the printer is judged online, the reply is too short, or
    ''' a short-circuit applies. It stays as it is when the send fails or the printer reports the
    ''' inactive period.
    ''' </summary>
    Private Sub CheckRTperiodoinattivo()
        ' When ModelloNewFW is set, no probe is sent and the printer is treated as not in its
        ' inactive period.
        If ModelloNewFW = True Then
            'questa funzione serve per pilotare FireROUTER da CassaModerna. In questa modo se RT e' spento non posso nemmeno entrare in scrittura importa xml
            'verifichiamo se il fiscale opera in conformita con pilotaggio di FireROUTER da CassaModerna
            Me.RTinPeriodoInattivo = False
            Timer_Check.Enabled = True
            Exit Sub
        End If
        Dim EsitoSend As Boolean = False
        Dim Codice1 As String
        ' The same "t/" probe goes out on the transport selected by CommType. Start-up logging is
        ' written only while LOGattivoPIavvio is True.
        If CommType = 1 Then
            If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "telreRio ver. " & AppVersion & " - RS232 - Check periodo inattivo con comando t/", "", 1)
            EsitoSend = InviaUnoRS232("t/")
        ElseIf CommType = 2 Then
            If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "telreRio ver. " & AppVersion & " - UDP - Check periodo inattivo con comando t/", "", 1)
            EsitoSend = InviaUnoUDP("t/")
        ElseIf CommType = 3 Then
            If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "telreRio ver. " & AppVersion & " - TCPIP - Check periodo inattivo con comando t/", "", 1)
            EsitoSend = InviaUnoTCP("t/")
        ElseIf CommType = 4 Then
            ' bypasso Check PeriododInattivo se con CommType 4 FireROUTER fa tutto lui
            Me.RTinPeriodoInattivo = False
            Timer_Check.Enabled = True
            Exit Sub
        End If
        ' On a failed send, RTinPeriodoInattivo, Timer_Check and LOGattivoPIavvio are all left
        ' unchanged.
        If EsitoSend = False Then
            If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "Ritorno FALSE a risposta a comando t/", "", 2)
        Else
            Codice1 = ""
            Dim eccez As Boolean = False
            Try

                ' A reply shorter than nine characters counts as invalid. If RitornaCom is
                ' Nothing, reading Length throws, and the Catch marks it invalid too. Only the
                ' first two characters are used as the status code.
                If RitornaCom.Length < 9 Then
                    eccez = True
                Else
                    Codice1 = RitornaCom.Substring(0, 2)
                End If
            Catch ex As Exception
                eccez = True
            End Try
            If eccez = False Then
                If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "     Ricevuto messaggio :" & Me.RitornaCom, "", 0)

                ' Codes 78, 70 and A7 mean the inactive period. TimeWaitPI is set to 40000, and
                ' the timer is not re-enabled on this branch.
                If Codice1 = "78" Or Codice1 = "70" Or Codice1 = "A7" Then
                    TimeWaitPI = 40000
                    Me.RTinPeriodoInattivo = True
                    ' GiaMem stops the same monitor line from being written again. It compares the
                    ' ListBox4 entry at the index of ListBox1's last item with this transport's
                    ' message.
                    Dim GiaMem As Boolean = False
                    If Module1.CommType = 1 Then
                        If Me.CheckBox92.Checked Then
                            GiaMem = False
                            If Me.ListBox1.Items.Count > 0 Then
                                ' The three transport branches differ only in the message text.
                                ' Transports other than 1 and 2 use the TCPIP text.
                                If Me.ListBox4.Items.Item(Me.ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!" Then
                                    GiaMem = True
                                End If
                            End If
                            If Not GiaMem Then ScriviMonitor("Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!")
                            If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "     Stampante connessa RS232 / VCOM - RT in PERIODO INATTIVO!", "", 2)
                        End If
                    ElseIf Module1.CommType = 2 Then
                        If Me.CheckBox92.Checked Then
                            GiaMem = False
                            If Me.ListBox1.Items.Count > 0 Then
                                If Me.ListBox4.Items.Item(Me.ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via UDP - RT in PERIODO INATTIVO!" Then
                                    GiaMem = True
                                End If
                            End If
                            If Not GiaMem Then ScriviMonitor("Stampante connessa via UDP - RT in PERIODO INATTIVO!")
                            If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "     Stampante connessa via UDP - RT in PERIODO INATTIVO!", "", 2)
                        End If
                    Else
                        If Me.CheckBox92.Checked Then
                            GiaMem = False
                            If Me.ListBox1.Items.Count > 0 Then
                                If Me.ListBox4.Items.Item(Me.ListBox1.Items.Count - 1).ToString.Trim = "Stampante connessa via TCPIP - RT in PERIODO INATTIVO!" Then
                                    GiaMem = True
                                End If
                            End If
                            If Not GiaMem Then ScriviMonitor("Stampante connessa via TCPIP - RT in PERIODO INATTIVO!")
                            If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then ScriviLog(1, "     Stampante connessa via TCPIP - RT in PERIODO INATTIVO!", "", 2)
                        End If
                    End If
                    ' GiaMem is set only while CheckBox92 is checked, so with the monitor off the
                    ' balloon and sound repeat on every probe that finds the inactive period.
                    If GiaMem = False And FumettoAttivo = 1 Then
                        Try
                            NotifyIcon1.Visible = True
                            NotifyIcon1.BalloonTipText = "RT IN PERIODO INATTIVO..."
                            NotifyIcon1.ShowBalloonTip(10000)
                            If Module1.BloccaAudio = False Then
                                ' The sound file is read from the audio subfolder of AppPath. If
                                ' it is missing or cannot play, the empty Catch ignores the error.
                                My.Computer.Audio.Play(AppPath & "\audio\PERIODO INATTIVO.wav")
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    If Me.LOGattivoPIavvio = True And OrCompattoVerboso > 0 Then
                        ScriviLog(1, "     Stampante RT IN LINEA!", "", 2)
                    End If
                    ' Any other two-character code counts as online. The flag is cleared and
                    ' polling resumes.
                    Me.RTinPeriodoInattivo = False
                    Timer_Check.Enabled = True
                End If
                ' Cleared after the first decoded reply, so later probes write no start-up log
                ' lines. It is not cleared on a failed send or a reply that is too short.
                Me.LOGattivoPIavvio = False
            Else
                If OrCompattoVerboso > 0 Then
                    ScriviLog(1, "     ERRORE di RUNTIME per substring su risposta vuota su comando t!", "", 2)
                End If
                ' A reply that is too short or missing is treated as online, so polling continues
                ' instead of waiting.
                Me.RTinPeriodoInattivo = False
                Timer_Check.Enabled = True
            End If
        End If
    End Sub
End Class
