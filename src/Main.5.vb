Imports System.Threading                'per threading
Imports System.Drawing.Printing         'per poter utilizzare PrintDocument
Imports System.Net.Sockets              'per connessione Socket
Imports System.IO.Ports
Imports System.Net.Mail                 'per spedizione email dopo conv. PDF
Imports System.IO


Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads every setting of the form from bravoRix.ini in AppPath into shared fields, then reads
    ''' three optional flag files and sets the matching check boxes. If the ini file is missing, a
    ''' default one is written and the built-in defaults are kept for this run. If the file is
    ''' unreadable, or any key fails validation, the file is deleted and control restarts at
    ''' caricaparametri, which regenerates it. All paths, including the failure paths, end at
    ''' caricaflag, so the check boxes are always refreshed.
    ''' </summary>
    Private Sub LoadParametri()

' Restart point used after the ini file has been deleted, so that every field is first reset to
' its default before the default file is written again.
caricaparametri:
        ' These assignments run before any file access, so a run that never parses the file still
        ' leaves every field holding a usable default.
        PortaCOM = 1
        PortaSpeed = 115200
        Modello = "Vela SKy"

        StatoServer = 0 '0=off 1=on
        ModoServer = 0  '0=normale 1=minimizzato 2=iconizzato 3=virtualecrypt
        CartellaRicerca = AppPath & "\Cartella_Stampa"
        FileRicerca = "*.txt"
        CartellaLOG = AppPath & "\Cartella_LOG"
        ServerLOG = 0   '0=disattivo 1=attivo
        ServerLOGfile = ""
        ' Parsing never produces a negative value here: the MaxDim value must be all digits or
        ' empty, and empty becomes 0.
        ServerLOGMaxDim = 0 '-1=infinita max in bytes
        WrapDescription = 0 '0=Off 1=On
        AlIVAauto = 0  '0=Off 1=On
        LOGverbose = 0  '0=Off 1=On
        OrCompattoVerboso = 0   '0=verboso 1=compatto
        CommType = 1    '1=seriale 2=ip printer 3=usbnoserver 4=USB (command line se commtype=4 2 parametri: PID e VID)
        IPprint = "0.0.0.0"
        PortaUDP = 9101

        FileSemaforo = 0  '0=Off 1=On
        ServerEmulazione = "None"   'None/LS1
        FileResponse = 1  '0=Off 1=On
        FileErrore = 0  '0=Off 1=On
        FileFineCarta = 0  '0=Off 1=On
        FileSportello = 0  '0=Off 1=On

        FileDisplay = 0 '0=Off 1=On
        FileErroGrave = 0 '0=Off 1=On
        ' The same DefProtoTimeout is written into a newly generated file, so the in-memory
        ' default and the file default agree.
        TimeoutRisposta = DefProtoTimeout
        InviaCAN = 1    '1/0
        OrdinaFileIn = 0    '0=alfabetico 1=cronologico
        CheckFormato = 0
        FineCartaAnnullo = 0    '0=Off 1=On
        ' Only 0 and 1 are accepted for this field when it is read back from the file.
        AzioneTimeout = 0   '0=chiudi connessione, comando 43  1= ripete le attese del messaggio precedente

        Dim Finput As String
        Dim serr As Boolean

        Dim i As Integer
        Dim Fexist As Boolean

        Dim splitstr1, scritta As String
        Dim isPar As Integer
        Dim sSN, sRV As Integer
        Dim sMW, sPT1, sPT2, sPT3, iniName As String

        ' Clears the text tables before parsing. Their sizes match the keys read later: 8 REP, 6
        ' Foot and 6 TASTO_F, 10 Msg and 12 Head entries, stored at index n-1 for key n.
        For i = 0 To 7
            aRep(i) = ""
        Next
        For i = 0 To 5
            aFoot(i) = ""
            aTastoF(i) = ""
        Next
        For i = 0 To 9
            aMess(i) = ""
        Next
        For i = 0 To 11
            aHead(i) = ""
        Next
        cVersione = AppVersion
        ' Stays empty unless the SN line of the [Current] section is parsed.
        Matricola = ""
        ' These mirror the Campo=TN and Num=1 lines of the generated default file.
        cCampoIni = "TN"
        cNumIni = "1"

        ' Every path built here and below is rooted at AppPath, so the ini files sit next to the
        ' application.
        iniName = AppPath & "\bravoRix.ini"

        Finput = ""
        serr = False
        ' A missing file is the only case handled by writing defaults without trying to read
        ' anything.
        Fexist = System.IO.File.Exists(iniName)

        ' Builds the whole default file as one string and writes it once. The order of keys in
        ' this text matters, because the parser later takes the first occurrence of each key name
        ' anywhere in the file.
        If Fexist = False Then
            'scriviamo il file .ini di partenza
            Finput = "[Parametri]" & vbCrLf
            ' Each line is built as Key=Value followed by vbCrLf. The parser requires a CR LF
            ' after every value, so a file saved with bare LF line endings fails validation and is
            ' regenerated.
            Finput = Finput & "Porta=1" & vbCrLf 'valore di partenza
            Finput = Finput & "Velocita=115200" & vbCrLf
            Finput = Finput & "Modello=Vela SKy" & vbCrLf
            Finput = Finput & "ServerStato=Off" & vbCrLf
            Finput = Finput & "ServerModalita=Normal" & vbCrLf
            Finput = Finput & "ServerDir=" & AppPath & "\Cartella_Stampa" & vbCrLf
            Finput = Finput & "ServerFile=*.txt" & vbCrLf
            Finput = Finput & "ServerLog=Off" & vbCrLf
            Finput = Finput & "ServerLogFIle=" & vbCrLf
            Finput = Finput & "ServerLogMaxDim=" & vbCrLf
            Finput = Finput & "WrapDescription=Off" & vbCrLf
            Finput = Finput & "AlIVAauto=Off" & vbCrLf
            Finput = Finput & "ServerLogVerbose=Off" & vbCrLf
            ' The file gets CommType=2 while the in-memory default set above is 1. On this first
            ' run the file is not parsed, so 1 is used now and 2 only from the next start.
            Finput = Finput & "CommType=2" & vbCrLf
            Finput = Finput & "IPAddress=0.0.0.0" & vbCrLf
            Finput = Finput & "IPPort=9101" & vbCrLf


            Finput = Finput & "FileSemaforo=Off" & vbCrLf
            Finput = Finput & "ServerEmulazione=None" & vbCrLf
            ' Likewise, the file gets Off here while the in-memory default set above is
            ' FileResponse = 1, so the two differ until the file is next read.
            Finput = Finput & "FileResponse=Off" & vbCrLf
            Finput = Finput & "FileErrore=Off" & vbCrLf
            Finput = Finput & "FileFineCarta=Off" & vbCrLf
            Finput = Finput & "FileSportello=Off" & vbCrLf
            Finput = Finput & "FileDisplay=Off" & vbCrLf
            Finput = Finput & "FileErroGrave=Off" & vbCrLf
            ' TimeoutRisposta is written before AzioneTimeoutRisposta. The name TIMEOUTRISPOSTA is
            ' also contained in AZIONETIMEOUTRISPOSTA, so the first-occurrence search finds the
            ' right line only with this order.
            Finput = Finput & "TimeoutRisposta=" & DefProtoTimeout & vbCrLf
            Finput = Finput & "InviaCAN=On" & vbCrLf
            Finput = Finput & "OrdinaFileIn=0" & vbCrLf
            Finput = Finput & "Check_Formato=Off" & vbCrLf
            Finput = Finput & "FineCarta_Annullo=Off" & vbCrLf
            Finput = Finput & "AzioneTimeoutRisposta=0" & vbCrLf
            Finput = Finput & "CartellaLOG=" & AppPath & "\Cartella_LOG" & vbCrLf
            ' Section headers and blank lines are never looked for by the parser; they only make
            ' the file readable, since each key is found by plain text search.
            Finput = Finput & vbCrLf & vbLf
            Finput = Finput & "[Tasti]" & vbCrLf
            ' The parser does not recognise this as a comment. It stays harmless only because its
            ' uppercased text contains none of the key names searched for.
            Finput = Finput & "'Eventualmente si puo' fare una programmazione specifica per tasto" & vbCrLf
            Finput = Finput & "REP1=" & vbCrLf
            Finput = Finput & "REP2=" & vbCrLf
            Finput = Finput & "REP3=" & vbCrLf
            Finput = Finput & "REP4=" & vbCrLf
            Finput = Finput & "REP5=" & vbCrLf
            Finput = Finput & "REP6=" & vbCrLf
            Finput = Finput & "REP7=" & vbCrLf
            Finput = Finput & "REP8=" & vbCrLf

            Finput = Finput & vbCrLf
            Finput = Finput & "[Funzioni]" & vbCrLf
            Finput = Finput & "'programmabili" & vbCrLf
            Finput = Finput & "TASTO_F1=" & vbCrLf
            Finput = Finput & "TASTO_F2=" & vbCrLf
            Finput = Finput & "TASTO_F3=" & vbCrLf
            Finput = Finput & "TASTO_F4=" & vbCrLf
            Finput = Finput & "TASTO_F5=" & vbCrLf
            Finput = Finput & "TASTO_F6=" & vbCrLf

            Finput = Finput & vbCrLf
            Finput = Finput & "[Messaggi]" & vbCrLf
            Finput = Finput & "Msg1=" & vbCrLf
            Finput = Finput & "Msg2=" & vbCrLf
            Finput = Finput & "Msg3=" & vbCrLf
            Finput = Finput & "Msg4=" & vbCrLf
            Finput = Finput & "Msg5=" & vbCrLf
            Finput = Finput & "Msg6=" & vbCrLf
            Finput = Finput & "Msg7=" & vbCrLf
            Finput = Finput & "Msg8=" & vbCrLf
            Finput = Finput & "Msg9=" & vbCrLf
            Finput = Finput & "Msg10=" & vbCrLf

            Finput = Finput & vbCrLf
            Finput = Finput & "[Intestazioni]" & vbCrLf
            Finput = Finput & "Head1=" & vbCrLf
            Finput = Finput & "Head2=" & vbCrLf
            Finput = Finput & "Head3=" & vbCrLf
            Finput = Finput & "Head4=" & vbCrLf
            Finput = Finput & "Head5=" & vbCrLf
            Finput = Finput & "Head6=" & vbCrLf
            Finput = Finput & "Head7=" & vbCrLf
            Finput = Finput & "Head8=" & vbCrLf
            Finput = Finput & "Head9=" & vbCrLf
            Finput = Finput & "Head10=" & vbCrLf
            Finput = Finput & "Head11=" & vbCrLf
            Finput = Finput & "Head12=" & vbCrLf

            Finput = Finput & "Foot1=" & vbCrLf
            Finput = Finput & "Foot2=" & vbCrLf
            Finput = Finput & "Foot3=" & vbCrLf
            Finput = Finput & "Foot4=" & vbCrLf
            Finput = Finput & "Foot5=" & vbCrLf
            Finput = Finput & "Foot6=" & vbCrLf

            Finput = Finput & vbCrLf
            ' The Campo, SN and Num lines of this section are later searched with a leading CR LF,
            ' so they are matched only at the start of a line.
            Finput = Finput & "[Current]" & vbCrLf 'ultimi dati usati durante una sessione
            Finput = Finput & vbCrLf
            Finput = Finput & "FPid=2.14.2" & vbCrLf
            Finput = Finput & "SN=" & vbCrLf
            Finput = Finput & "Campo=TN" & vbCrLf
            ' The trailing vbCrLf is required: Num is the last key parsed, and its value is cut at
            ' the next CR LF.
            Finput = Finput & "Num=1" & vbCrLf

            ' A write failure is swallowed. The defaults set above stay in effect, and the next
            ' start finds no file and tries to write it again.
            Try
                Using myFile As New StreamWriter(iniName) 'For output.
                    ' WriteLine adds one more line break after the text, which already ends in
                    ' vbCrLf, so the file ends with an extra empty line.
                    myFile.WriteLine(Finput)
                    myFile.Close()
                End Using
            Catch ex As Exception

            End Try

            ' A freshly written file is not read back; the in-memory defaults are already equal to
            ' or close to it.
            GoTo caricaflag
        End If
        ' Scratch variables shared by every key block below; each block overwrites them before
        ' use.
        isPar = 0
        scritta = ""
        splitstr1 = ""
        Try
            Using readerini As New System.IO.StreamReader(iniName)
                ' ReadToEnd consumes the whole stream on the first pass, so the loop body runs at
                ' most once. An empty file leaves Finput as the empty string, and the first key
                ' search then fails.
                Do While Not readerini.EndOfStream
                    Finput = readerini.ReadToEnd
                Loop
                readerini.Close()
            End Using
        Catch ex As Exception
            ' Any read exception is treated like a corrupt file.
            serr = True
        End Try

        ' Recovery deletes the file and restarts from caricaparametri. The defaults are then reset
        ' and a new default file is written, which breaks the cycle.
        If serr Then 'corrotto o non trovato
            Try
                System.IO.File.Delete(iniName)
            Catch ex As Exception
                ' If even deletion fails, the settings parsing is skipped and the defaults
                ' assigned at the top stay in effect; only the flag files are still read.
                GoTo caricaflag
            End Try
            'scrivere il file ini di nuovo
            GoTo caricaparametri
        End If

        'vediamo che formato abbia
        'verifichiamo formato file
        Dim FinputCase As String = Finput : Finput = Finput.ToUpper

        'PORTA=1
        isPar = InStr(1, Finput, "PORTA", CompareMethod.Text)
        ' Key lookup rule used by every block: InStr finds the first occurrence of the key text
        ' anywhere in the uppercased file, not only at line start. A missing key sends control to
        ' errcaricapar, which regenerates the file.
        If isPar = 0 Then GoTo errcaricapar
        ' InStr is 1-based while Substring is 0-based, so isPar - 1 is the index of the key's
        ' first letter.
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        ' For example, the text PORTA=3 followed by CR LF has its CR at position 8, so
        ' Substring(0, 7) keeps PORTA=3.
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        ' The value is everything after the first '='. For example, PORTA=3 has '=' at position 6,
        ' Substring(6) gives 3, and spaces around the '=' are removed by the Trim.
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' The digit-only check rejects signs, decimal points and inner spaces before the
        ' conversion, so only plain unsigned numbers reach Convert.
        For i = 0 To scritta.Length - 1
            splitstr1 = scritta.Substring(i, 1)
            isPar = InStr(1, "0123456789", splitstr1, CompareMethod.Text)
            If isPar = 0 Then GoTo errcaricapar
        Next


        ' Only 1 to 64 are accepted; for example, 0 or 65 sends control to errcaricapar.
        If Convert.ToInt16(scritta) < 1 Or Convert.ToInt16(scritta) > 64 Then
            GoTo errcaricapar
        End If
        PortaCOM = Convert.ToInt16(scritta)

        'VELOCITA	=115200

        isPar = InStr(1, Finput, "VELOCITA", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        For i = 0 To scritta.Length - 1
            splitstr1 = scritta.Substring(i, 1)
            isPar = InStr(1, "0123456789", splitstr1, CompareMethod.Text)
            If isPar = 0 Then GoTo errcaricapar
        Next

        ' The comparison is done on the text, so only these six exact spellings pass; for example,
        ' 0115200 is all digits but is rejected.
        If scritta = "9600" Then
            PortaSpeed = 9600
        ElseIf scritta = "19200" Then
            PortaSpeed = 19200
        ElseIf scritta = "38400" Then
            PortaSpeed = 38400
        ElseIf scritta = "57600" Then
            PortaSpeed = 57600
        ElseIf scritta = "115200" Then
            PortaSpeed = 115200
        ElseIf scritta = "230400" Then
            PortaSpeed = 230400
        Else
            GoTo errcaricapar
        End If

        'MODELLO
        isPar = InStr(1, Finput, "MODELLO", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' VELA SKY is the only accepted model. The field is stored with the mixed-case spelling,
        ' not the uppercased file text.
        If scritta = "VELA SKY" Then
            Modello = "Vela SKy"
        Else
            GoTo errcaricapar
        End If

        'SERVERSTATO	On
        isPar = InStr(1, Finput, "SERVERSTATO", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' All On/Off values are compared in upper case because Finput was uppercased, so on, On
        ' and ON are all accepted. Anything else is an error.
        If scritta = "ON" Then
            StatoServer = 1
        ElseIf scritta = "OFF" Then
            StatoServer = 0
        Else
            GoTo errcaricapar
        End If


        'SERVERMODALITA	Normal
        isPar = InStr(1, Finput, "SERVERMODALITA", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' Unlike the On/Off keys, an unrecognised mode does not invalidate the file; it silently
        ' falls back to 0.
        If scritta = "NORMAL" Then
            ModoServer = 0
        ElseIf scritta = "MINIMIZED" Then
            ModoServer = 1
        ElseIf scritta = "ICONIZED" Then
            ModoServer = 2
        ElseIf scritta = "VIRTUALECR" Then
            ModoServer = 3
        Else
            ModoServer = 0
        End If


        'SERVERDIR	c:\bravorix\cartella_stampa
        isPar = InStr(1, Finput, "SERVERDIR", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        ' The position found in the uppercased copy is applied to FinputCase, so the folder path
        ' keeps its original letter case.
        scritta = FinputCase.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' An empty ServerDir value falls back to the default print folder instead of being an
        ' error.
        If scritta.Trim.Length = 0 Then
            scritta = AppPath & "\Cartella_Stampa"
        End If


        CartellaRicerca = scritta

        '        SERVERFILE = *.txt
        isPar = InStr(1, Finput, "SERVERFILE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim
        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)
        scritta = scritta.Trim
        ' Any text is accepted as the file pattern, including an empty one. It is taken from the
        ' uppercased copy, so *.txt is stored as *.TXT.
        FileRicerca = scritta

        'SERVERLOG	On
        isPar = InStr(1, Finput, "SERVERLOG", CompareMethod.Text)
        ' SERVERLOG is also the start of SERVERLOGFILE, SERVERLOGMAXDIM and SERVERLOGVERBOSE. This
        ' finds the right line only because ServerLog is the first of them in the file.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            ServerLOG = 1
        ElseIf scritta = "OFF" Then
            ServerLOG = 0
        Else
            GoTo errcaricapar
        End If

        'SERVERLOGFILE	srvfpid.log
        isPar = InStr(1, Finput, "SERVERLOGFILE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' The log file name may be empty and is stored uppercased, like every value read from
        ' Finput.
        ServerLOGfile = scritta

        'SERVERLOGMAXDIM
        isPar = InStr(1, Finput, "SERVERLOGMAXDIM", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' MaxDim is optional: an empty value is allowed, but a non-empty one must be all digits.
        If scritta.Length > 0 Then
            For i = 0 To scritta.Length - 1
                splitstr1 = scritta.Substring(i, 1)
                isPar = InStr(1, "0123456789", splitstr1, CompareMethod.Text)
                If isPar = 0 Then GoTo errcaricapar
            Next
        End If

        If scritta.Length = 0 Then
            ServerLOGMaxDim = 0
        Else
            ' The value is held as Int64, so sizes larger than the Int32 range can be set.
            ServerLOGMaxDim = Convert.ToInt64(scritta)
        End If


        'WRAPDESCRIPTION	On
        isPar = InStr(1, Finput, "WRAPDESCRIPTION", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            WrapDescription = 1
        ElseIf scritta = "OFF" Then
            WrapDescription = 0
        Else
            GoTo errcaricapar
        End If

        'AlIVAauto  On
        isPar = InStr(1, Finput, "ALIVAAUTO", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            AlIVAauto = 1
        ElseIf scritta = "OFF" Then
            AlIVAauto = 0
        Else
            GoTo errcaricapar
        End If


        'SERVERLOGVERBOSE	On
        isPar = InStr(1, Finput, "SERVERLOGVERBOSE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            LOGverbose = 1
        ElseIf scritta = "OFF" Then
            LOGverbose = 0
        Else
            GoTo errcaricapar
        End If
        ' Combines the two flags into 0, 1 or 2; for example, ServerLog On with Verbose Off gives
        ' 1, and both On gives 2.
        OrCompattoVerboso = ServerLOG + LOGverbose


        'COMMTYPE	1
        isPar = InStr(1, Finput, "COMMTYPE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' Only the four single-digit codes are accepted; for example, 02 or 5 is an error.
        If scritta <> "1" And scritta <> "2" And scritta <> "3" And scritta <> "4" Then GoTo errcaricapar
        CommType = Convert.ToInt16(scritta)

        'IPADDRESS	0.0.0.0
        isPar = InStr(1, Finput, "IPADDRESS", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length < 7 Or scritta.Length > 15 Then GoTo errcaricapar

        'verifichiamo siano solo numeri e puntini
        sSN = 0 'dovra' essere 3
        sRV = 0 'variabile puntini
        sMW = "" '1
        sPT1 = "" '2
        sPT2 = "" '3
        sPT3 = "" '4
        serr = False
        For i = 0 To scritta.Length - 1
            splitstr1 = scritta.Substring(i, 1)
            isPar = InStr(1, ".0123456789", splitstr1, CompareMethod.Text)
            If isPar = 0 Then
                serr = True
                Exit For
            End If
            ' sSN and sRV count the same dots. sRV selects the group that the following digits are
            ' appended to.
            If splitstr1 = "." Then
                sSN = sSN + 1
                sRV = sRV + 1
            Else
                If sRV = 0 Then
                    sMW = sMW & splitstr1
                ElseIf sRV = 1 Then
                    sPT1 = sPT1 & splitstr1
                ElseIf sRV = 2 Then
                    sPT2 = sPT2 & splitstr1
                ElseIf sRV = 3 Then
                    sPT3 = sPT3 & splitstr1
                End If
            End If
        Next
        If serr Then GoTo errcaricapar
        ' Exactly three dots are required; for example, 10.0.0 or 1.2.3.4.5 is rejected.
        If sSN <> 3 Then GoTo errcaricapar
        ' Each group must contain at least one digit, so text such as 1..2.3 or .1.2.3 fails here
        ' even though it has three dots.
        If sMW.Length = 0 Or sPT1.Length = 0 Or sPT2.Length = 0 Or sPT3.Length = 0 Then GoTo errcaricapar
        ' Each group is limited to 255 as a number, so leading zeros such as 010 are still
        ' accepted.
        If Convert.ToInt16(sMW) > 255 Or Convert.ToInt16(sPT1) > 255 Or Convert.ToInt16(sPT2) > 255 Or Convert.ToInt16(sPT3) > 255 Then GoTo errcaricapar
        IPprint = scritta

        'IPPORT	9101
        isPar = InStr(1, Finput, "IPPORT", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        For i = 0 To scritta.Length - 1
            splitstr1 = scritta.Substring(i, 1)
            isPar = InStr(1, "0123456789", splitstr1, CompareMethod.Text)
            If isPar = 0 Then GoTo errcaricapar
        Next
        ' Conversion happens before the range check, so PortaUDP briefly holds the rejected value
        ' before control jumps to errcaricapar.
        PortaUDP = Convert.ToInt32(scritta)
        ' Ports above 65000 are rejected, while 0 passes this check.
        If PortaUDP > 65000 Then GoTo errcaricapar

        'FILESEMAFORO	0=Off 1=On

        isPar = InStr(1, Finput, "FILESEMAFORO", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            FileSemaforo = 1
        ElseIf scritta = "OFF" Then
            FileSemaforo = 0
        Else
            GoTo errcaricapar
        End If

        'SERVEREMULAZIONE	None
        isPar = InStr(1, Finput, "SERVEREMULAZIONE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' Empty, NONE and LS1 are the only accepted values. The stored text is uppercased, so the
        ' default None becomes NONE after the file has been read once.
        If scritta <> "" And scritta <> "NONE" And scritta <> "LS1" Then GoTo errcaricapar

        ServerEmulazione = scritta

        'FILERESPONSE	0
        isPar = InStr(1, Finput, "FILERESPONSE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' FileResponse, FileErrore, FileFineCarta, FileSportello, FileDisplay and FileErroGrave
        ' all use the same strict On/Off rule, storing 1 or 0.
        If scritta = "ON" Then
            FileResponse = 1
        ElseIf scritta = "OFF" Then
            FileResponse = 0
        Else
            GoTo errcaricapar
        End If

        'FILEERRORE	0
        isPar = InStr(1, Finput, "FILEERRORE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            FileErrore = 1
        ElseIf scritta = "OFF" Then
            FileErrore = 0
        Else
            GoTo errcaricapar
        End If

        'FILEFINECARTA	1
        isPar = InStr(1, Finput, "FILEFINECARTA", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            FileFineCarta = 1
        ElseIf scritta = "OFF" Then
            FileFineCarta = 0
        Else
            GoTo errcaricapar
        End If

        'FILESPORTELLO	1
        isPar = InStr(1, Finput, "FILESPORTELLO", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            FileSportello = 1
        ElseIf scritta = "OFF" Then
            FileSportello = 0
        Else
            GoTo errcaricapar
        End If

        'FILEDISPLAY	1
        isPar = InStr(1, Finput, "FILEDISPLAY", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            FileDisplay = 1
        ElseIf scritta = "OFF" Then
            FileDisplay = 0
        Else
            GoTo errcaricapar
        End If

        'FILEERROGRAVE	1
        isPar = InStr(1, Finput, "FILEERROGRAVE", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            FileErroGrave = 1
        ElseIf scritta = "OFF" Then
            FileErroGrave = 0
        Else
            GoTo errcaricapar
        End If


        'TIMEOUTRISPOSTA	5000
        isPar = InStr(1, Finput, "TIMEOUTRISPOSTA", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        For i = 0 To scritta.Length - 1
            splitstr1 = scritta.Substring(i, 1)
            isPar = InStr(1, "0123456789", splitstr1, CompareMethod.Text)
            If isPar = 0 Then GoTo errcaricapar
        Next
        ' Digits only were checked above, so the conversion sees a plain number before the range
        ' test.
        TimeoutRisposta = Convert.ToInt32(scritta)
        ' The accepted response timeout runs from 1000 to 180000 inclusive.
        If TimeoutRisposta < 1000 Or TimeoutRisposta > 180000 Then GoTo errcaricapar


        'INVIACAN	On
        isPar = InStr(1, Finput, "INVIACAN", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            InviaCAN = 1
        ElseIf scritta = "OFF" Then
            InviaCAN = 0
        Else
            GoTo errcaricapar
        End If

        'ORDINAFILEIN	0=alfabetico, 1=cronologico
        isPar = InStr(1, Finput, "ORDINAFILEIN", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' Only the texts 0 and 1 are accepted, so the conversion below cannot see any other value.
        If scritta <> "0" And scritta <> "1" Then
            GoTo errcaricapar
        Else
            OrdinaFileIn = Convert.ToInt16(scritta)
        End If

        'CHECK_FORMATO	Off
        isPar = InStr(1, Finput, "CHECK_FORMATO", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' Check_Formato is searched with its underscore, so a spelling without it counts as a
        ' missing key.
        If scritta = "ON" Then
            CheckFormato = 1
        ElseIf scritta = "OFF" Then
            CheckFormato = 0
        Else
            GoTo errcaricapar
        End If


        'FINECARTA_ANNULLO	Off
        isPar = InStr(1, Finput, "FINECARTA_ANNULLO", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        If scritta = "ON" Then
            FineCartaAnnullo = 1
        ElseIf scritta = "OFF" Then
            FineCartaAnnullo = 0
        Else
            GoTo errcaricapar
        End If

        'AZIONETIMEOUTRISPOSTA	0=chiudi connessione, comando 43  1= ripete le attese del messaggio precedente
        isPar = InStr(1, Finput, "AZIONETIMEOUTRISPOSTA", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        If scritta.Length = 0 Then GoTo errcaricapar

        ' As with OrdinaFileIn, only the texts 0 and 1 pass.
        If scritta <> "0" And scritta <> "1" Then
            GoTo errcaricapar
        Else
            AzioneTimeout = Convert.ToInt16(scritta)
        End If


        'CARTELLALOG
        isPar = InStr(1, Finput, "CARTELLALOG", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        ' The log folder is read from FinputCase, like ServerDir, so the path keeps its case.
        scritta = FinputCase.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        'verifichiamo indice =
        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' An empty value falls back to the default log folder under AppPath.
        If scritta.Trim.Length = 0 Then
            scritta = AppPath & "\Cartella_LOG"
        End If


        CartellaLOG = scritta

        'TASTI REP1	End	Pag. 29
        isPar = InStr(1, Finput, "REP1", CompareMethod.Text)
        ' The REP, TASTO_F, Msg, Head and Foot keys below are free text: the key and its '=' must
        ' exist, but an empty value is allowed, and values are stored uppercased.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' REP1 fills index 0. The same n-1 mapping holds for every table below.
        aRep(0) = scritta

        'TASTI REP2	End	Pag. 29

        isPar = InStr(1, Finput, "REP2", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aRep(1) = scritta

        'TASTI REP3	End	Pag. 29
        isPar = InStr(1, Finput, "REP3", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aRep(2) = scritta

        'TASTI REP4	End	Pag. 29
        isPar = InStr(1, Finput, "REP4", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aRep(3) = scritta

        'TASTI REP5	End	Pag. 29
        isPar = InStr(1, Finput, "REP5", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aRep(4) = scritta

        'TASTI REP6	End	Pag. 29
        isPar = InStr(1, Finput, "REP6", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aRep(5) = scritta

        'TASTI REP7	End	Pag. 29
        isPar = InStr(1, Finput, "REP7", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aRep(6) = scritta

        'TASTI REP8 End Pag. 29
        isPar = InStr(1, Finput, "REP8", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aRep(7) = scritta

        'FUNZIONI TASTO_F1
        isPar = InStr(1, Finput, "TASTO_F1", CompareMethod.Text)
        ' TASTO_F1 is searched with its underscore.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' The function key texts go into aTastoF at indexes 0 to 5 for F1 to F6.
        aTastoF(0) = scritta

        'FUNZIONI TASTO_F2=CancellaCampiFD
        isPar = InStr(1, Finput, "TASTO_F2", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aTastoF(1) = scritta

        'FUNZIONI TASTO_F3=None
        isPar = InStr(1, Finput, "TASTO_F3", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aTastoF(2) = scritta

        'FUNZIONI TASTO_F4=None
        isPar = InStr(1, Finput, "TASTO_F4", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aTastoF(3) = scritta

        'FUNZIONI TASTO_F5=None
        isPar = InStr(1, Finput, "TASTO_F5", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aTastoF(4) = scritta

        'FUNZIONI TASTO_F6=None
        isPar = InStr(1, Finput, "TASTO_F6", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aTastoF(5) = scritta

        'MENSAGGI MSG1	Corri piu' forte!
        isPar = InStr(1, Finput, "MSG1", CompareMethod.Text)
        ' MSG1 is also the start of MSG10, so the first hit is correct only while Msg1 appears
        ' before Msg10 in the file, as in the default.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar
        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' Message texts fill aMess at indexes 0 to 9.
        aMess(0) = scritta

        'MENSAGGI MSG2	End
        isPar = InStr(1, Finput, "MSG2", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(1) = scritta

        'MENSAGGI MSG3	End Pag. 31
        isPar = InStr(1, Finput, "MSG3", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(2) = scritta

        'MENSAGGI MSG4	End
        isPar = InStr(1, Finput, "MSG4", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(3) = scritta

        'MENSAGGI MSG5	End
        isPar = InStr(1, Finput, "MSG5", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(4) = scritta

        'MENSAGGI MSG6	End
        isPar = InStr(1, Finput, "MSG6", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(5) = scritta

        'MENSAGGI MSG7	End
        isPar = InStr(1, Finput, "MSG7", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(6) = scritta

        'MENSAGGI MSG8	End
        isPar = InStr(1, Finput, "MSG8", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(7) = scritta

        'MENSAGGI MSG9	End
        isPar = InStr(1, Finput, "MSG9", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(8) = scritta

        'MENSAGGI MSG10	End
        isPar = InStr(1, Finput, "MSG10", CompareMethod.Text)
        ' MSG10 itself is unambiguous, because no other key contains it.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aMess(9) = scritta

        'Intestazione Head1
        isPar = InStr(1, Finput, "HEAD1", CompareMethod.Text)
        ' HEAD1 also prefixes HEAD10, HEAD11 and HEAD12, so Head1 must stay before them in the
        ' file.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' Heading texts fill aHead at indexes 0 to 11.
        aHead(0) = scritta


        'Intestazione Head2	Operatrice	Pag. 31
        isPar = InStr(1, Finput, "HEAD2", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(1) = scritta

        'Intestazione Head3	Descrizione:	Pag. 31
        isPar = InStr(1, Finput, "HEAD3", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(2) = scritta

        'Intestazione Head4		Pag. 31
        isPar = InStr(1, Finput, "HEAD4", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(3) = scritta

        'Intestazione Head5		Pag. 31
        isPar = InStr(1, Finput, "HEAD5", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(4) = scritta

        'Intestazione Head6		Pag. 31
        isPar = InStr(1, Finput, "HEAD6", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(5) = scritta

        'Intestazione Head7		Pag. 31
        isPar = InStr(1, Finput, "HEAD7", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(6) = scritta

        'Intestazione Head8		Pag. 31
        isPar = InStr(1, Finput, "HEAD8", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(7) = scritta

        'Intestazione Head9		Pag. 31
        isPar = InStr(1, Finput, "HEAD9", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(8) = scritta


        'Intestazione Head10		Pag. 31
        isPar = InStr(1, Finput, "HEAD10", CompareMethod.Text)
        ' HEAD10, HEAD11 and HEAD12 are each unique as text, so their position in the file does
        ' not matter.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(9) = scritta

        'Intestazione Head11		Pag. 31
        isPar = InStr(1, Finput, "HEAD11", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(10) = scritta


        'Intestazione Head12		Pag. 31
        isPar = InStr(1, Finput, "HEAD12", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aHead(11) = scritta


        'Intestazione Foot1	Pag. 40
        isPar = InStr(1, Finput, "FOOT1", CompareMethod.Text)
        ' The Foot keys have no shared prefixes among FOOT1 to FOOT6, so their order is free.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' Footer texts fill aFoot at indexes 0 to 5.
        aFoot(0) = scritta

        'Intestazione Foot2	Pag. 40
        isPar = InStr(1, Finput, "FOOT2", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aFoot(1) = scritta


        'Intestazione Foot3		Pag. 40
        isPar = InStr(1, Finput, "FOOT3", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aFoot(2) = scritta

        'Intestazione Foot4
        isPar = InStr(1, Finput, "FOOT4", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aFoot(3) = scritta

        'Intestazione Foot5
        isPar = InStr(1, Finput, "FOOT5", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aFoot(4) = scritta


        'Intestazione Foot6
        isPar = InStr(1, Finput, "FOOT6", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        aFoot(5) = scritta

        'USATO PER LA INIZIALIZZAZIONE
        'Inizializzazione FPid
        isPar = InStr(1, Finput, "FPID=", CompareMethod.Text)
        ' The search includes the '=', so only a line written as FPid= satisfies it. A missing
        ' line sends control to errcaricapar like any other key.
        If isPar = 0 Then GoTo errcaricapar
        scritta = Finput.Substring(isPar - 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim

        'Campo indirizzo del diario
        'CAMPO=TN
        'Matricola =

        isPar = InStr(1, Finput, vbCrLf & "CAMPO", CompareMethod.Text)
        ' The leading vbCrLf anchors CAMPO to the start of a line, so the same letters inside an
        ' earlier free-text value cannot be taken instead.
        If isPar = 0 Then GoTo errcaricapar
        ' isPar is the 1-based position of the CR, so index isPar - 1 is the CR and isPar is the
        ' LF. Substring(isPar + 1) therefore starts exactly at the C of CAMPO.
        scritta = Finput.Substring(isPar + 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim

        ' The Campo value is not validated; any text, including an empty one, is accepted.
        cCampoIni = scritta

        ' Anchoring matters most here, because SN is only two letters and could easily occur
        ' inside an earlier heading or message text.
        isPar = InStr(1, Finput, vbCrLf & "SN", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar

        scritta = Finput.Substring(isPar + 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        scritta = scritta.Trim
        ' The serial number is taken as written, uppercased, with an empty value allowed.
        Matricola = scritta

        'NUM=1

        isPar = InStr(1, Finput, vbCrLf & "NUM", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        ' The same line-start offset as for CAMPO skips the CR LF pair.
        scritta = Finput.Substring(isPar + 1)
        isPar = InStr(1, scritta, vbCrLf)
        If isPar = 0 Then GoTo errcaricapar

        'verifichiamo indice =
        scritta = scritta.Substring(0, (isPar - 1))
        scritta = scritta.Trim

        isPar = InStr(1, scritta, "=", CompareMethod.Text)
        If isPar = 0 Then GoTo errcaricapar
        scritta = scritta.Substring(isPar)

        'da qui possiamo inizializzare
        scritta = scritta.Trim
        ' Num is kept as text without a digit check; this is the last key parsed, and normal
        ' parsing falls through to caricaflag.
        cNumIni = scritta

' Common end point, reached after a fresh default file, after a failed deletion, and after full
' parsing. The flag files below are read on every path.
caricaflag:
        InvioComandoPeriodoI = False

        Try
            ' Only the presence of this file matters; its content is never read.
            If System.IO.File.Exists(AppPath & "\bravoRix_PI.ini") = True Then
                InvioComandoPeriodoI = True
            End If
        Catch ex As Exception

        End Try

        ' Clearing the box first makes it reflect the current flag even when the method runs more
        ' than once.
        CheckBox256.Checked = False

        If InvioComandoPeriodoI = True Then
            CheckBox256.Checked = True
        End If

        ChiudiPIinAvvio = False

        Try
            ' Same presence-only rule as the other flag file above, for ChiudiPIinAvvio.
            If System.IO.File.Exists(AppPath & "\bravoRix_PI_avvio.ini") = True Then
                ChiudiPIinAvvio = True
            End If
        Catch ex As Exception

        End Try

        CheckBox257.Checked = False

        If ChiudiPIinAvvio = True Then
            CheckBox257.Checked = True
        End If

        ' Both options default to off and are turned on only by a readable bravoRix_SE.ini with
        ' the right content.
        AnnulloSuErrore = False
        AnnulloRistampaSuTimeout = False

        Try
            ' Any exception while reading or splitting this file is swallowed, leaving whatever
            ' flags were set before the error.
            If System.IO.File.Exists(AppPath & "\bravoRix_SE.ini") = True Then
                Dim sinput, sar1, sar2 As String
                Dim iars As Integer
                sinput = ""
                iars = 0
                sar1 = ""
                sar2 = ""

                Using readerini As New System.IO.StreamReader(AppPath & "\bravoRix_SE.ini")
                    Do While Not readerini.EndOfStream
                        ' As with the main ini, ReadToEnd takes the whole content in one pass.
                        sinput = readerini.ReadToEnd
                    Loop
                    readerini.Close()
                End Using
                If sinput.Length > 0 Then

                    'annullo su errore
                    iars = sinput.IndexOf(";")
                    ' Expected content is two fields separated by semicolons. For example, 1;0;
                    ' sets sar1=1 and sar2=0, while 1 alone, with no semicolon, leaves both empty.
                    If iars > -1 Then
                        sar1 = sinput.Substring(0, iars).Trim
                        sinput = sinput.Substring(iars + 1)

                        'annullo su TIMEOUT
                        iars = sinput.IndexOf(";")
                        ' The second field needs its own closing semicolon: 1;1 leaves sar2 empty,
                        ' so only the first option turns on.
                        If iars > -1 Then
                            sar2 = sinput.Substring(0, iars).Trim
                        End If
                    End If
                End If
                'sar1 e sar2 hanno valore della situazione dei tasti

                If sar1 = "1" Then AnnulloSuErrore = True
                ' Only the exact text 1 enables an option; any other value leaves it off.
                If sar2 = "1" Then AnnulloRistampaSuTimeout = True
            End If
        Catch ex As Exception
        End Try

        ' As with the other boxes, these are cleared first and then set from the flags just read.
        CheckBox1.Checked = False
        CheckBox2.Checked = False

        If AnnulloSuErrore = True Then CheckBox1.Checked = True
        If AnnulloRistampaSuTimeout = True Then CheckBox2.Checked = True

        ' Guarantees a non-empty log folder by falling back to the print folder.
        If CartellaLOG.Length = 0 Then CartellaLOG = CartellaRicerca

        ' Stops here so the normal path never falls into the errcaricapar block below.
        Exit Sub


' Shared failure exit for every key block. Fields already assigned keep their parsed values only
' if deletion fails; otherwise caricaparametri resets them all.
errcaricapar:
        Try
            ' Deleting the file is what makes the restart write a fresh default file instead of
            ' reading the same invalid one again.
            System.IO.File.Delete(iniName)
        Catch ex As Exception
            ' If the file cannot be deleted, control skips regeneration to avoid an endless
            ' restart, and the values parsed so far stay in effect alongside the defaults set at
            ' the top.
            GoTo caricaflag
        End Try
        'scrivere il file ini di nuovo
        GoTo caricaparametri
    End Sub


End Class
