' Runs two BackgroundWorker loops on the main form and writes a receipt marker file. DaiFumetto
' checks the printer status flags about once a second, plays a warning sound and shows a tray
' balloon for the fault it picks. Importa polls a folder for the next file matching a wildcard
' pattern, renames it to .apes and publishes its paths in form fields. Each DoWork does one pass,
' and its RunWorkerCompleted handler clears the busy flag and starts the next pass unless a
' cancellation set the matching lChiudi flag. Importa stops restarting once a file is found and
' hands the paths to LeggiFile on the UI thread.
Imports System
Imports System.IO
Imports System.Timers
Imports System.Threading
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Array
Imports System.Text.UTF8Encoding
Imports System.IO.IsolatedStorage
Imports System.Environment
Imports System.Net.NetworkInformation
Imports System.Linq
Imports iTextSharp
Imports iTextSharp.text.pdf
Imports iTextSharp.text

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    'SUL THREAD TIMER

    'SUL THREAD IMPORTA

    Private Sub ScriviSemaforo()

        ' Overwrites Scontrino.OK in CartellaLOG with a single line holding the current local
        ' time; any I/O error is caught and ignored, so a missing or read-only log folder leaves
        ' the old file, or none, without stopping the caller.
        Dim MessaggioDebug As String
        Dim ResultStringa As String
        Dim Adesso As Date = Date.Now
        ' Builds the time as dd/MM/yyyy HH.mm.ss by hand, padding day, month, hour, minute and
        ' second to two digits; the year is not padded.
        ResultStringa = Adesso.Day.ToString.Trim.PadLeft(2, "0"c) & "/" & Adesso.Month.ToString.Trim.PadLeft(2, "0"c) & "/" & Adesso.Year.ToString.Trim & " " & Adesso.Hour.ToString.Trim.PadLeft(2, "0"c) & "." & Adesso.Minute.ToString.Trim.PadLeft(2, "0"c) & "." & Adesso.Second.ToString.Trim.PadLeft(2, "0"c)
        MessaggioDebug = "Scontrino stampato : " & ResultStringa
        Try
            ' The False argument opens the file for overwrite rather than append, so the file only
            ' ever holds the latest print time.
            Using sw As New StreamWriter(CartellaLOG & "\Scontrino.OK", False)
                sw.WriteLine(MessaggioDebug)
                sw.Close()
            End Using
        Catch exw As Exception
        End Try

    End Sub

    ''' <summary>
    ''' One status pass: the audio block plays at most one sound, then the balloon block shows or
    ''' hides at most one balloon, then the pass ends with a one second pause.
    ''' </summary>
    Private Sub DaiFumetto_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles DaiFumetto.DoWork

        ' Re-entry guard; the flag is cleared only in DaiFumetto_RunWorkerCompleted, so it marks a
        ' pass in progress.
        If DaiFumettobusy Then Exit Sub
        DaiFumettobusy = True

        ' A pending cancel sets lChiudiDaiFumetto and e.Result so the completed handler stops the
        ' loop instead of restarting it; the same check is repeated between steps so a cancel is
        ' honoured before the next sound or balloon.
        If DaiFumetto.CancellationPending Then
            lChiudiDaiFumetto = True
            e.Result = True
            Exit Sub
        End If
        ' A stop already requested ends the pass without work; the completed handler then clears
        ' the flag and does not restart.
        If lChiudiDaiFumetto = True Then
            Exit Sub
        End If

        ' AudioFineCarta, AudioSportello, AudioDisplay and AudioErroreGrave remember which sound
        ' was played last: a sound plays only while its fault is true and its flag is 0, and
        ' playing it sets its own flag to 1 and clears the other three, so a fault that stays on
        ' is not replayed every second.
        If BloccaAudio = False Then
            If StatoNonOK = True Then
                If DaiFumetto.CancellationPending Then
                    lChiudiDaiFumetto = True
                    e.Result = True
                    Exit Sub
                End If
                ' Checked in the order paper out, door open, display disconnected, serious error;
                ' a later sound is considered only when the earlier fault is false or its sound is
                ' already marked as played.
                If FineCarta = True And AudioFineCarta = 0 Then
                    AudioFineCarta = 1
                    AudioDisplay = 0
                    AudioErroreGrave = 0
                    AudioSportello = 0
                    My.Computer.Audio.Play(AppPath & "\audio\" & "FINE CARTA.wav")
                Else
                    If DaiFumetto.CancellationPending Then
                        lChiudiDaiFumetto = True
                        e.Result = True
                        Exit Sub
                    End If
                    If SportelloAperto = True And AudioSportello = 0 Then
                        AudioFineCarta = 0
                        AudioDisplay = 0
                        AudioErroreGrave = 0
                        AudioSportello = 1
                        My.Computer.Audio.Play(AppPath & "\audio\" & "SPORTELLO.wav")
                    Else
                        If DaiFumetto.CancellationPending Then
                            lChiudiDaiFumetto = True
                            e.Result = True
                            Exit Sub
                        End If
                        If DisplayDisconnesso = True And AudioDisplay = 0 Then
                            AudioFineCarta = 0
                            AudioDisplay = 1
                            AudioErroreGrave = 0
                            AudioSportello = 0
                            My.Computer.Audio.Play(AppPath & "\audio\" & "DISPLAY.wav")
                        Else
                            If DaiFumetto.CancellationPending Then
                                lChiudiDaiFumetto = True
                                e.Result = True
                                Exit Sub
                            End If
                            If ErroGraveStampante = True And AudioErroreGrave = 0 Then
                                AudioFineCarta = 0
                                AudioDisplay = 0
                                AudioErroreGrave = 1
                                AudioSportello = 0
                                My.Computer.Audio.Play(AppPath & "\audio\" & "ERRORE GRAVE.wav")
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Balloons are handled only when FumettoAttivo is 1; otherwise the pass just waits.
        If FumettoAttivo <> 1 Then
            GoTo ChiudiConta
        End If
        ' Printer disconnection is checked before StatoNonOK, so it has priority over every other
        ' balloon.
        If StampanteConnessa = False Then
            ' FumettoTipo holds the code of the balloon on screen (1 disconnected, 2 paper out, 3
            ' door open, 4 display, 5 serious error). The balloon is shown again only when the
            ' code changes or the previous one has closed, which avoids reshowing it on every one
            ' second pass.
            If (FumettoTipo <> 1 Or FumettoAperto = False) Then
                FumettoTipo = 1
                NotifyIcon1.Visible = True
                NotifyIcon1.BalloonTipText = "STAMPANTE NON CONNESSA..."
                ' The argument is the balloon timeout in milliseconds; when it closes,
                ' NotifyIcon1_BalloonTipClosed clears FumettoAperto so a fault that is still
                ' active is shown again on the next pass.
                NotifyIcon1.ShowBalloonTip(10000)
                FumettoAperto = True
                GoTo ChiudiConta
            End If
        End If

        If DaiFumetto.CancellationPending Then
            lChiudiDaiFumetto = True
            e.Result = True
            Exit Sub
        End If
        ' Status back to normal while a balloon is open: the balloon is dismissed by hiding the
        ' icon.
        If StatoNonOK = False And FumettoAperto = True Then
            FumettoTipo = 0
            NotifyIcon1.Visible = False
            ' In ModoServer 2 the tray icon stays visible even with no fault.
            If ModoServer = 2 Then
                NotifyIcon1.Visible = True
            End If
            FumettoAperto = False
            GoTo ChiudiConta
        End If

        If DaiFumetto.CancellationPending Then
            lChiudiDaiFumetto = True
            e.Result = True
            Exit Sub
        End If
        ' Same priority as the sounds: the first fault whose balloon is not already showing wins
        ' and ends the pass.
        If StatoNonOK = True Then
            If FineCarta = True Then
                If (FumettoTipo <> 2 Or FumettoAperto = False) Then
                    FumettoTipo = 2
                    NotifyIcon1.Visible = True
                    NotifyIcon1.BalloonTipText = "FINE CARTA..."
                    NotifyIcon1.ShowBalloonTip(10000)
                    FumettoAperto = True
                    GoTo ChiudiConta
                End If
            End If
            If DaiFumetto.CancellationPending Then
                lChiudiDaiFumetto = True
                e.Result = True
                Exit Sub
            End If
            If SportelloAperto = True Then
                If (FumettoTipo <> 3 Or FumettoAperto = False) Then
                    FumettoTipo = 3
                    NotifyIcon1.Visible = True
                    NotifyIcon1.BalloonTipText = "SPORTELLO APERTO..."
                    NotifyIcon1.ShowBalloonTip(10000)
                    FumettoAperto = True
                    GoTo ChiudiConta
                End If
            End If
            If DaiFumetto.CancellationPending Then
                lChiudiDaiFumetto = True
                e.Result = True
                Exit Sub
            End If
            If DisplayDisconnesso = True Then
                If (FumettoTipo <> 4 Or FumettoAperto = False) Then
                    FumettoTipo = 4
                    NotifyIcon1.Visible = True
                    NotifyIcon1.BalloonTipText = "DISPLAY NON CONNESSO..."
                    NotifyIcon1.ShowBalloonTip(10000)
                    FumettoAperto = True
                    GoTo ChiudiConta
                End If
            End If
            If DaiFumetto.CancellationPending Then
                lChiudiDaiFumetto = True
                e.Result = True
                Exit Sub
            End If
            If ErroGraveStampante = True Then
                If (FumettoTipo <> 5 Or FumettoAperto = False) Then
                    FumettoTipo = 5
                    NotifyIcon1.Visible = True
                    NotifyIcon1.BalloonTipText = "ERRORE GRAVE. RICHIEDERE INTERVENTO TECNICO..."
                    NotifyIcon1.ShowBalloonTip(10000)
                    FumettoAperto = True
                    GoTo ChiudiConta
                End If
            End If
            If DaiFumetto.CancellationPending Then
                lChiudiDaiFumetto = True
                e.Result = True
                Exit Sub
            End If
        End If
ChiudiConta:
        ' Paces the loop, since the completed handler restarts the worker straight away.
        System.Threading.Thread.Sleep(1000)


    End Sub

    ''' <summary>
    ''' Completion of a DaiFumetto pass: clears the busy flag, then either consumes the stop request
    ''' or starts the next pass.
    ''' </summary>
    Private Sub DaiFumetto_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles DaiFumetto.RunWorkerCompleted
        DaiFumettobusy = False
        ' The stop flag is reset here so a later RunWorkerAsync call starts a clean loop.
        If lChiudiDaiFumetto = True Then
            lChiudiDaiFumetto = False
            Exit Sub
        End If
        DaiFumetto.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Marks the balloon as closed so DaiFumetto_DoWork can show it again; outside ModoServer 2 the
    ''' tray icon is hidden along with it.
    ''' </summary>
    Private Sub NotifyIcon1_BalloonTipClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.BalloonTipClosed
        FumettoAperto = False
        If ModoServer <> 2 Then
            NotifyIcon1.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' One polling pass that looks for the next input file. It sets PathImporta to a non-empty path
    ''' only when a file is found, and Importa_RunWorkerCompleted uses that to choose between
    ''' polling again and handing the file to LeggiFile.
    ''' </summary>
    Private Sub Importa_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Importa.DoWork

        ' Same busy and stop flag handling as DaiFumetto_DoWork.
        If Importabusy Then Exit Sub
        Importabusy = True

        If Importa.CancellationPending Then
            lChiudiImporta = True
            e.Result = True
            Exit Sub
        End If
        If lChiudiImporta = True Then
            Exit Sub
        End If

        ' While a check is running, the printer status is not OK, or the initial data has not been
        ' requested yet, the pass waits 20 ms and ends, and the completed handler retries.
        If CheckInCorso = True Then
            System.Threading.Thread.Sleep(20)
            GoTo ChiudiConta
        End If
        If StatoNonOK = True Then
            System.Threading.Thread.Sleep(20)
            GoTo ChiudiConta
        End If
        If RichiestaDatiIniziali = False Then
            System.Threading.Thread.Sleep(20)
            GoTo ChiudiConta
        End If
        ' FileInStampa is raised before the search and lowered again on every exit path that finds
        ' no file.
        FileInStampa = True
        DataOraImporta = Date.Now

        ' Both paths are cleared first so an empty PathImporta at the end means no file was
        ' claimed.
        PathImporta = ""
        PathImportaAnnullato = ""
        Dim NomeFile As String
        Dim pathfile As String
        Dim nomefileApes As String
        NomeFile = ""
        pathfile = ""
        Dim apesok As Integer
        Dim trovato As Boolean = False
        Dim EstFileRichiesta As String
        Dim MiniNome As String
        Dim del As Integer
        Dim lunghezzaminiNome As Integer
        Dim TipoRicerca As Integer
        Dim Estensione As String
        Dim Prova As String

        Dim Ricerca As IOrderedEnumerable(Of System.IO.FileInfo)


        MiniNome = ""
        EstFileRichiesta = ""
        TipoRicerca = 0
        del = 0
        lunghezzaminiNome = 0
        Estensione = ""
        Prova = ""

        ' An empty or missing search folder waits 3 seconds before the next pass instead of the
        ' usual 1 second.
        If CartellaRicerca.Length = 0 Then
            FileInStampa = False
            System.Threading.Thread.Sleep(3000)
            GoTo ChiudiConta
        End If

        If Directory.Exists(CartellaRicerca) = False Then
            FileInStampa = False
            System.Threading.Thread.Sleep(3000)
            GoTo ChiudiConta
        End If

        ' FileRicerca is split at its first dot (InStr is 1-based). Example "ABC*.TXT": del is 5,
        ' the extension is "TXT", the name part "ABC*" is cut at its star to "ABC" with length 3,
        ' giving TipoRicerca 2.
        del = InStr(1, FileRicerca, ".", CompareMethod.Text)
        If del = 0 Then
            ' A pattern with no dot is taken as a bare extension: TipoRicerca stays 0, so "TXT"
            ' matches any file ending in .TXT.
            EstFileRichiesta = FileRicerca
            MiniNome = ""
            lunghezzaminiNome = 0
        Else
            EstFileRichiesta = FileRicerca.Substring(del).Trim
            MiniNome = FileRicerca.Substring(0, del - 1).Trim
            ' TipoRicerca codes: 0 *.EST, 1 NAME.EST, 2 NAME*.EST, 3 *.*, 4 NAME.*, 5 NAME*.*.
            ' Only the text before the first star is kept as a prefix, so "*ABC.*" leaves an empty
            ' prefix of length 0 and matches every name.
            If MiniNome = "*" And EstFileRichiesta = "*" Then
                TipoRicerca = 3
            ElseIf MiniNome = "*" Then
                TipoRicerca = 0
            ElseIf EstFileRichiesta = "*" Then
                del = InStr(1, MiniNome, "*", CompareMethod.Text)
                If del > 0 Then
                    MiniNome = MiniNome.Substring(0, del - 1).Trim
                    lunghezzaminiNome = MiniNome.Length
                    TipoRicerca = 5
                Else
                    TipoRicerca = 4
                End If
            Else
                del = InStr(1, MiniNome, "*", CompareMethod.Text)
                If del > 0 Then
                    MiniNome = MiniNome.Substring(0, del - 1).Trim
                    lunghezzaminiNome = MiniNome.Length
                    TipoRicerca = 2
                Else
                    TipoRicerca = 1
                End If
            End If
        End If

        ' OrdinaFileIn 0 takes the oldest file by creation time first; any other value takes names
        ' in ascending order. The two loops are otherwise identical.
        If OrdinaFileIn = 0 Then
            trovato = False
            Ricerca = From fi In New DirectoryInfo(CartellaRicerca).GetFiles() Order By fi.CreationTime Ascending
            For Each fi In Ricerca
                Estensione = fi.Extension.ToUpper
                ' Log, XML and .apes files are never picked; .apes is the extension this method
                ' gives to a claimed file, so a claimed file is not taken again.
                If Estensione = ".LOG" Or Estensione = ".XML" Or Estensione = ".APES" Then
                    Continue For
                End If
                ' BufferEst is searched for the upper-cased extension followed by "|", so a value
                ' such as ".TMP|.BAK|" excludes files ending in .tmp or .bak.
                If BufferEst.Length <> 0 Then
                    Prova = fi.Extension.ToUpper & "|"
                    del = InStr(1, BufferEst, Prova, CompareMethod.Text)
                    If del > 0 Then
                        Continue For
                    End If
                End If
                ' Every branch keeps the first match in the sort order and records its name, full
                ' path and creation time.
                If TipoRicerca = 0 Then 'caso *.EST
                    If fi.Extension.ToUpper = "." + EstFileRichiesta.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 1 Then 'caso NOME.EST
                    ' The name part is everything before the first dot of the file name, while
                    ' fi.Extension is the text from the last dot: for "A.B.TXT" the name part is
                    ' "A" and the extension ".TXT".
                    Prova = fi.Name.ToUpper
                    del = InStr(1, Prova, ".", CompareMethod.Text)
                    If del > 0 Then
                        Prova = Prova.Substring(0, del - 1).Trim
                    End If
                    If fi.Extension.ToUpper = "." + EstFileRichiesta.ToUpper And Prova = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 2 Then 'caso NOME*.EST
                    ' The length test is evaluated before Substring through AndAlso, so names
                    ' shorter than the prefix are rejected rather than raising an error.
                    If fi.Extension.ToUpper = "." + EstFileRichiesta.ToUpper And fi.Name.Length >= lunghezzaminiNome AndAlso fi.Name.Substring(0, lunghezzaminiNome).ToUpper = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 4 Then 'caso NOME.*
                    Prova = fi.Name.ToUpper
                    del = InStr(1, Prova, ".", CompareMethod.Text)
                    If del > 0 Then
                        Prova = Prova.Substring(0, del - 1).Trim
                    End If
                    If Prova = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 5 Then 'caso NOME*.*
                    If fi.Name.Length >= lunghezzaminiNome AndAlso fi.Name.Substring(0, lunghezzaminiNome).ToUpper = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 3 Then 'caso *.*
                    NomeFile = fi.Name
                    pathfile = fi.FullName
                    DataCreaFileInStampa = fi.CreationTime
                    trovato = True
                    Exit For

                End If
            Next
        Else
            trovato = False
            Ricerca = From fi In New DirectoryInfo(CartellaRicerca).GetFiles() Order By fi.Name Ascending
            For Each fi In Ricerca
                Estensione = fi.Extension.ToUpper
                If Estensione = ".LOG" Or Estensione = ".XML" Or Estensione = ".APES" Then
                    Continue For
                End If
                If BufferEst.Length <> 0 Then
                    Prova = fi.Extension.ToUpper & "|"
                    del = InStr(1, BufferEst, Prova, CompareMethod.Text)
                    If del > 0 Then
                        Continue For
                    End If
                End If
                If TipoRicerca = 0 Then 'caso *.EST
                    If fi.Extension.ToUpper = "." + EstFileRichiesta.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 1 Then 'caso NOME.EST
                    Prova = fi.Name.ToUpper
                    del = InStr(1, Prova, ".", CompareMethod.Text)
                    If del > 0 Then
                        Prova = Prova.Substring(0, del - 1).Trim
                    End If
                    If fi.Extension.ToUpper = "." + EstFileRichiesta.ToUpper And Prova = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 2 Then 'caso NOME*.EST
                    If fi.Extension.ToUpper = "." + EstFileRichiesta.ToUpper And fi.Name.Length >= lunghezzaminiNome AndAlso fi.Name.Substring(0, lunghezzaminiNome).ToUpper = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 4 Then 'caso NOME.*
                    Prova = fi.Name.ToUpper
                    del = InStr(1, Prova, ".", CompareMethod.Text)
                    If del > 0 Then
                        Prova = Prova.Substring(0, del - 1).Trim
                    End If
                    If Prova = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 5 Then 'caso NOME*.*
                    If fi.Name.Length >= lunghezzaminiNome AndAlso fi.Name.Substring(0, lunghezzaminiNome).ToUpper = MiniNome.ToUpper Then
                        NomeFile = fi.Name
                        pathfile = fi.FullName
                        DataCreaFileInStampa = fi.CreationTime
                        trovato = True
                        Exit For
                    End If

                ElseIf TipoRicerca = 3 Then 'caso *.*
                    NomeFile = fi.Name
                    pathfile = fi.FullName
                    DataCreaFileInStampa = fi.CreationTime
                    trovato = True
                    Exit For

                End If
            Next
        End If


        ' No matching file: wait one second and leave PathImporta empty so the worker polls again.
        If trovato = False Then
            FileInStampa = False
            System.Threading.Thread.Sleep(1000)
            GoTo ChiudiConta
        End If

        nomefileApes = ""
        trovato = False
        ' The .apes name keeps only the text before the first dot: "ORDINE.01.TXT" becomes
        ' "ORDINE.apes", and its response file becomes Response_ORDINE.xml in CartellaLOG.
        del = InStr(1, NomeFile, ".", CompareMethod.Text)
        If del > 0 Then
            nomefileApes = NomeFile.Substring(0, del - 1).Trim
        Else
            nomefileApes = NomeFile
        End If
        Dim pathcomporta As String = pathfile
        ' PathImportaAnnullato keeps the original full path before the rename.
        PathImportaAnnullato = pathfile
        pathfile = Path.Combine(Path.GetDirectoryName(pathfile), nomefileApes & ".apes")
        apesok = 0
        trovato = False
        ' An existing .apes with the same base name is deleted first so the rename can succeed;
        ' RenameFile takes only the new file name and keeps the folder.
        Try
            trovato = File.Exists(pathfile)
            If trovato = True Then
                File.Delete(pathfile)
            End If
            Dim Dest As String = nomefileApes & ".apes"
            My.Computer.FileSystem.RenameFile(pathcomporta, Dest)
        Catch exi As Exception
            apesok = 1
        End Try

        ' If the delete or rename failed, the file is processed under its original path and
        ' VecchioNomeFileInStampa is left empty; otherwise it holds the original name and NomeFile
        ' the .apes name.
        If apesok = 1 Then
            pathfile = pathcomporta
            VecchioNomeFileInStampa = ""
        Else
            VecchioNomeFileInStampa = NomeFile
            NomeFile = nomefileApes & ".apes"
        End If

        PathImporta = pathfile
        NomeFileInStampa = NomeFile
        PathNomeResponse = CartellaLOG & "\Response_" & nomefileApes & ".xml"

ChiudiConta:

    End Sub

    ''' <summary>
    ''' Completion of an Importa pass: with no file found it polls again; with a file it stops
    ''' polling and runs LeggiFile through the form's Invoke with the LeggiFil delegate, which
    ''' executes it on the UI thread.
    ''' </summary>
    Private Sub Importa_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Importa.RunWorkerCompleted
        Importabusy = False
        If lChiudiImporta = True Then
            lChiudiImporta = False
            Exit Sub
        End If
        If PathImporta.Length = 0 Then
            Importa.RunWorkerAsync()
        Else
            ImportaAttivo = False
            Me.Invoke(New LeggiFil(AddressOf LeggiFile))
        End If
    End Sub

End Class
