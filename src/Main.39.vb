' These handlers exchange a 9-character electronic receipt code with the RT and build or fetch
' PDFs around that code. Button5 sends the code, and btnDownloadTicket asks for the stored receipt
' PDF and then pulls it in Base64 chunks until the announced byte count is reached. Both pick the
' transport from CommType and read the reply from RitornaCom, whose first two characters are the
' status and which must be at least 9 characters long. Button7 writes an A4 PDF whose QR code
' holds a JSON user record, and TextBox1_TextChanged parses that same JSON back into the fields;
' Button10 feeds it in one character at a time. Button9 switches between manual entry and a random
' code, and LoadMail reads the SMTP settings from an ini file.
Imports System.IO
Imports System.IO.Ports
Imports System.Drawing.Color
Imports Microsoft.VisualBasic.FileIO
Imports iTextSharp.text.pdf
Imports iTextSharp.text

Partial Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends the code to the RT and reports the result by status code. AvviaWEB runs after both the
    ''' "00" branch and the other-status branch. Only a failed send or a reply shorter than 9
    ''' characters jumps to ErrScontrino, which skips it.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Dim CodiceSE As String = TextBox11.Text.Trim

        ' The code needs exactly 9 letters or digits. For example, "AB12CD34E" passes, but
        ' "AB12-CD34" fails on the hyphen even though it also has 9 characters. Letters are
        ' accepted even though the message says "cifre".
        If CodiceSE.Length <> 9 OrElse Not CodiceSE.All(AddressOf Char.IsLetterOrDigit) Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Il Codice Scontrino Elettronico deve essere di 9 cifre!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox11.Focus()
            Exit Sub
        End If

        Dim p As Integer = 0
        Dim AlfaNum As String = "0123456789"
        Dim res As String
        Dim l_RispostaOK As Integer = 0
        Dim stretto As Boolean = False
        Dim Comando As String
        Cursor = Cursors.WaitCursor
        Label223.Text = "Invio del Codice Scontrino Elettronico a RT..."
        Panel24.Visible = True
        ' With code "AB12CD34E" the command becomes "I/AB12CD34E/0".
        Comando = "I/" & CodiceSE & "/0"
        Dim Eseguito As Boolean = False
        ' CommType 1 to 4 selects RS232, UDP, TCP or TCP_DCR. Any other value leaves Eseguito
        ' False, so the error path is taken.
        If CommType = 1 Then
            Eseguito = InviaUnoRS232(Comando)
        ElseIf CommType = 2 Then
            Eseguito = InviaUnoUDP(Comando)
        ElseIf CommType = 3 Then
            Eseguito = InviaUnoTCP(Comando)
        ElseIf CommType = 4 Then
            Eseguito = InviaUnoTCP_DCR(Comando)
        End If

        If Eseguito = False Then GoTo ErrScontrino

        ' RitornaCom holds the RT reply to the command just sent. Its first two characters are
        ' checked as the status.
        Dim Risp As String = RitornaCom
        If Risp.Length < 9 Then GoTo ErrScontrino
        Dim CodErrore As String = Risp.Substring(0, 2)

        If CodErrore = "00" Then 'Tutto OK

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Invio Codice Scontrino Elettronico a RT eseguito con successo! Premere OK per connettersi alla RT via web per la generazione dello scontrino commerciale.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()

        Else
            Panel24.Visible = False
            Cursor = Cursors.Default

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            ' Status "14" gets its own message about an open transaction. Any other code is passed
            ' to DammiPostaction, which fills PostActionError for the message.
            If CodErrore = "14" Then
                MsgBox("ATTENZIONE!! Invio Codice Scontrino Elettronico non riuscito! Transazione aperta sulla RT. Chiudere prima la transazione e riprovare...", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
            Else
                DammiPostaction(CodErrore)
                MsgBox("ATTENZIONE!! Invio Codice Scontrino Elettronico non riuscito! Errore in Risposta: " & PostActionError.ToLower & ".", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
            End If

            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End If

        Panel24.Visible = False
        Cursor = Cursors.Default

        AvviaWEB()

        TextBox1.Focus()

        Exit Sub
' This label is reached only when the send fails or the reply is too short. In that case the web
' connection is not started.
ErrScontrino:

        Panel24.Visible = False
        Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
        MsgBox("ATTENZIONE!! Invio del Codice Scontrino Elettronico a RT non riuscito! Si prega di riprovare...", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
        If BloccaAudio = False Then My.Computer.Audio.Stop()

        TextBox1.Focus()
    End Sub

    ''' <summary>
    ''' Builds a one-page A4 PDF that holds a QR code of the code and the optional names, after a
    ''' confirmation and a save dialog.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Dim CodiceSE As String = TextBox2.Text.Trim

        If CodiceSE.Length <> 9 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Il Codice Scontrino Elettronico deve essere di 9 cifre!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox2.Focus()
            Exit Sub
        End If

        Dim p As Integer = 0
        Dim AlfaNum As String = "0123456789"
        Dim l_RispostaOK As Integer = 0
        Dim stretto As Boolean = False
        Dim PDFbuffer As String = ""
        Dim Cognome As String = TextBox4.Text.Trim
        Dim Nome As String = TextBox5.Text.Trim
        Dim Risposta As MsgBoxResult

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\RICHIESTA CONFERMA.wav")

        ' The wording of the prompt depends on which of the optional names are missing.
        ' DefaultButton2 makes No the default, so pressing Enter cancels.
        If Cognome.Length = 0 And Nome.Length = 0 Then
            Risposta = MsgBox("ATTENZIONE!! Non sono stati indicati i campi Cognome e Nome non obbligatori! Non sarano inseriti nel QR code. Si conferma comunque la creazione di un documento A4 PDF con il QR Code contenente i dati indicati?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        ElseIf Cognome.Length = 0 Then
            Risposta = MsgBox("ATTENZIONE!! Non è stato indicato il campo Cognome non obbligatorio! Non sarà inserito nel QR code. Si conferma comunque la creazione di un documento A4 PDF con il QR Code contenente i dati indicati?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        ElseIf Nome.Length = 0 Then
            Risposta = MsgBox("ATTENZIONE!! Non è stato indicato il campo Nome non obbligatorio! Non sarà inserito nel QR code. Si conferma comunque la creazione di un documento A4 PDF con il QR Code contenente i dati indicati?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        Else
            Risposta = MsgBox("ATTENZIONE!! Si conferma la creazione di un documento A4 PDF con il QR Code contenente tutti i dati indicati?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Richiesta di Conferma")
        End If

        If BloccaAudio = False Then My.Computer.Audio.Stop()

        If Risposta = MsgBoxResult.No Then Exit Sub

        ' With name "A", surname "B" and code "AB12CD34E" this gives {"user": {"name": "A",
        ' "surname": "B", "ecode": "AB12CD34E"}}. TextBox1_TextChanged parses exactly this key
        ' order and layout, so both must change together.
        Dim Stringa As String = "{""user"": {""name"": """ & Nome & """, ""surname"": """ & Cognome & """, ""ecode"": """ & CodiceSE & """}}"
        Dim percorso_file As String = ""

        SaveFileDialog1.InitialDirectory = percorso_file
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "File pdf PDF|*.pdf"

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            percorso_file = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If

        ' Guards against an empty file name even after OK.
        If percorso_file = "" Then
            Exit Sub
        End If

        ' An existing file is removed first. If that fails, for example because the file is open
        ' in a viewer, the PDF is not written.
        Try
            If IO.File.Exists(percorso_file) = True Then IO.File.Delete(percorso_file)
        Catch ex As Exception
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Impossibile sostituire il file " & percorso_file & "! Chiudere il file e riprovare...", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End Try

        Dim MaxRow As Integer = 0

        ' The page is A4 with 25-point margins on every side.
        Dim doc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4, 25, 25, 25, 25)
        ' GetInstance is shared and is reached through the variable. FileMode.Create creates the
        ' file or truncates an existing one.
        Dim writer As PdfWriter = writer.GetInstance(doc, New FileStream(percorso_file, FileMode.Create))
        'Apertura file
        doc.Open()

        doc.NewPage()
        Dim tc As PdfContentByte = writer.DirectContent
        ' Helvetica is used with the CP1252 encoding and is not embedded, so the viewer supplies
        ' the font.
        Dim bf As BaseFont = BaseFont.CreateFont(BaseFont.HELVETICA, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)
        Dim bf2 As BaseFont = BaseFont.CreateFont(BaseFont.HELVETICA_BOLD, BaseFont.CP1252, BaseFont.NOT_EMBEDDED)

        MaxRow = 800

        ' A module size of 1 gives the smallest image. ScalePercent(300) then enlarges it three
        ' times. SetAbsolutePosition uses points from the bottom-left corner of the page.
        Dim qrcode As New BarcodeQRCode(Stringa, 1, 1, Nothing)
        Dim qrcodeImg As iTextSharp.text.Image = qrcode.GetImage()
        qrcodeImg.SetAbsolutePosition(50, 650)
        qrcodeImg.ScalePercent(300)
        doc.Add(qrcodeImg)

        Dim t_Text As String
        t_Text = " Dati per Scontrino Elettronico"

        tc.BeginText()
        tc.SetFontAndSize(bf, 18.0F)
        ' PDF y grows upward, so y = 800 on the 842-point-tall A4 page puts the title near the
        ' top.
        tc.SetTextMatrix(45, MaxRow)
        tc.ShowText(t_Text)
        tc.EndText()

        ' The field rows start below the QR image's lower edge at y = 650. Each row sits 22 points
        ' lower, at 600, 578 and 556.
        MaxRow = 600

        t_Text = "Name:    " & Nome

        tc.BeginText()
        tc.SetFontAndSize(bf, 15.0F)
        tc.SetTextMatrix(45, MaxRow)
        tc.ShowText(t_Text)
        tc.EndText()

        MaxRow -= 22

        t_Text = "Surname: " & Cognome

        tc.BeginText()
        tc.SetFontAndSize(bf, 15.0F)
        tc.SetTextMatrix(45, MaxRow)
        tc.ShowText(t_Text)
        tc.EndText()

        MaxRow -= 22

        t_Text = "Code:    " & CodiceSE

        tc.BeginText()
        tc.SetFontAndSize(bf, 15.0F)
        tc.SetTextMatrix(45, MaxRow)
        tc.ShowText(t_Text)
        tc.EndText()

        ' Close writes out the document and closes the FileStream that was handed to GetInstance.
        doc.Close()

        TextBox1.Focus()

    End Sub
    ''' <summary>
    ''' InseManuale toggles the mode. Turning it on enables the entry fields for typing. Turning it
    ''' off fills both code boxes with a fresh random code and disables TextBox2, TextBox4 and
    ''' TextBox5.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        If InseManuale = False Then
            InseManuale = True
            Button9.Text = "INSERIMENTO DA QR CODE"
            TextBox2.Enabled = True
            TextBox4.Enabled = True
            TextBox5.Enabled = True
            TextBox11.Enabled = True
            TextBox2.Focus()
        Else
            InseManuale = False
            Dim AlfaNum As String = "0123456789" & _
                                    "ABCDEFGHIJKLMNOPQRSTUVWXYZ"

            ' A new Random is created on each click, with a seed based on the clock.
            Dim r As New Random
            Dim num As String = ""
            Dim sChar As Integer = 0
            Dim lun As Integer = 0
            For lun = 1 To 9
                ' The upper bound of Next is exclusive, so 0 to 35 indexes all 36 symbols; for
                ' example, 10 selects "A".
                sChar = r.Next(0, 36)
                num = num & AlfaNum.Substring(sChar, 1)
            Next
            TextBox2.Text = num
            TextBox11.Text = num
            TextBox2.Enabled = False
            TextBox4.Enabled = False
            TextBox5.Enabled = False
            TextBox1.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Runs on every change, but parses only once the text ends with "}}". A JSON record typed one
    ''' character at a time is therefore parsed only after its last character arrives.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        Dim Stringa As String = TextBox1.Text

        If Stringa.Length > 2 Then
            If Stringa.Substring(Stringa.Length - 2, 2) = "}}" Then
                ' Removes all spaces, including spaces inside names, and turns each "}" into ","
                ' so the last value is also ended by a comma. It then drops the quotes. The
                ' Button7 example becomes {user:{name:A,surname:B,ecode:AB12CD34E,,
                Stringa = Stringa.Replace(" ", "")
                Stringa = Stringa.Replace("}", ",")
                Stringa = Stringa.Replace("""", "")

                Dim IndPos As Integer = 0
                Dim a_stringa As String = ""
                Dim Nome As String = ""
                Dim Cognome As String = ""
                Dim CodiceSE As String = ""

                a_stringa = Stringa
                ' Each search runs on what is left after the previous key, so the keys must appear
                ' in the order name, surname, ecode. If "surname:" came first, "name:" would match
                ' inside it.
                IndPos = a_stringa.IndexOf("name:")
                If IndPos > -1 Then
                    a_stringa = a_stringa.Substring(IndPos + 5)
                    IndPos = a_stringa.IndexOf(",")
                    Nome = a_stringa.Substring(0, IndPos).Trim
                End If

                IndPos = a_stringa.IndexOf("surname:")
                If IndPos > -1 Then
                    a_stringa = a_stringa.Substring(IndPos + 8)
                    IndPos = a_stringa.IndexOf(",")
                    Cognome = a_stringa.Substring(0, IndPos).Trim
                End If

                IndPos = a_stringa.IndexOf("ecode:")
                If IndPos > -1 Then
                    a_stringa = a_stringa.Substring(IndPos + 6)
                    IndPos = a_stringa.IndexOf(",")
                    CodiceSE = a_stringa.Substring(0, IndPos).Trim
                End If

                linit = True
                TextBox2.Text = CodiceSE
                TextBox11.Text = CodiceSE
                TextBox4.Text = Cognome
                TextBox5.Text = Nome
                linit = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Types a fixed sample record into TextBox1 one character at a time. DoEvents lets each
    ''' TextChanged run and the box repaint, so the parse happens only on the final "}".
    ''' </summary>
    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click

        Dim Nome As String = "MARIO"
        Dim CodiceSE As String = "U64WN8VYH"
        Dim Cognome As String = "ROSSI"

        Dim Stringa As String = "{""user"": {""name"": """ & Nome & """, ""surname"": """ & Cognome & """, ""ecode"": """ & CodiceSE & """}}"
        TextBox1.Focus()
        Dim i As Integer = 0
        For i = 0 To Stringa.Length - 1
            TextBox1.Text = TextBox1.Text & Stringa.Substring(i, 1)
            My.Application.DoEvents()
        Next


    End Sub
    ''' <summary>
    ''' The mail fields are cleared first, so they stay empty if the file is absent. An unreadable
    ''' file is deleted, and so is a file that lacks any of the five keys.
    ''' </summary>
    Private Sub LoadMail()

        Mail_Mittente = ""
        Mail_Password = ""
        Mail_Porta = 0
        Mail_SMTP = ""
        Mail_Username = ""

        Dim Buffer As String = ""
        Dim Testo As String
        Dim Errore As Boolean = False
        Dim Ind As Integer = 0
        Dim a_buff As String = ""
        Dim FILE_NAME As String

        FILE_NAME = Path.Combine(AppPath, "Mail_parametri.ini")

        If System.IO.File.Exists(FILE_NAME) = True Then
            Try
                Using objReader As New System.IO.StreamReader(FILE_NAME)
                    ' ReadToEnd consumes the whole stream, so the loop body runs at most once.
                    Do While objReader.EndOfStream = False
                        Buffer = objReader.ReadToEnd()
                    Loop
                    objReader.Close()
                End Using
            Catch ex As Exception
                Errore = True
            End Try

            If Errore Then
                Try
                    ' A failed delete is ignored and the fields stay empty.
                    File.Delete(FILE_NAME)
                Catch ex As Exception

                End Try
            Else
                ' All spaces are removed, including spaces inside values such as the password.
                ' Each line break, CRLF or LF, becomes '|', which ends a value. One more '|' ends
                ' a last line that has no line break.
                Buffer = Buffer.Replace(" ", "")
                Buffer = Buffer.Replace(vbCrLf, vbLf).Replace(vbLf, "|") & "|"

                ' MITTENTE 
                Ind = Buffer.IndexOf("mittente:")

                If Ind > -1 Then
                    ' With "smtp:host|porta:25||" the steps below give Mail_SMTP "host" and
                    ' Mail_Porta 25. Each value runs from just after its key to the next '|'.
                    a_buff = Buffer.Substring(Ind + 9) ' +9 è la lunghezza di "MITTENTE:" 
                    Ind = a_buff.IndexOf("|")
                    Mail_Mittente = a_buff.Substring(0, Ind).Trim
                Else
                    Errore = True
                End If

                ' USERNAME 
                Ind = Buffer.IndexOf("username:")

                If Ind > -1 Then
                    a_buff = Buffer.Substring(Ind + 9) ' +9 è la lunghezza di "USERNAME:" 
                    Ind = a_buff.IndexOf("|")
                    Mail_Username = a_buff.Substring(0, Ind).Trim
                Else
                    Errore = True
                End If

                ' PASSWORD 
                Ind = Buffer.IndexOf("password:")

                If Ind > -1 Then
                    a_buff = Buffer.Substring(Ind + 9) ' +9 è la lunghezza di "PASSWORD:" 
                    Ind = a_buff.IndexOf("|")
                    Mail_Password = a_buff.Substring(0, Ind).Trim
                Else
                    Errore = True
                End If

                ' SMPT
                Ind = Buffer.IndexOf("smtp:")

                If Ind > -1 Then
                    a_buff = Buffer.Substring(Ind + 5) ' +5 è la lunghezza di "smtp:" 
                    Ind = a_buff.IndexOf("|")
                    Mail_SMTP = a_buff.Substring(0, Ind).Trim
                Else
                    Errore = True
                End If

                ' PORTA 
                Ind = Buffer.IndexOf("porta:")

                If Ind > -1 Then
                    a_buff = Buffer.Substring(Ind + 6) ' +6 è la lunghezza di "porta:" 
                    Ind = a_buff.IndexOf("|")
                    Mail_Porta = Convert.ToInt32(a_buff.Substring(0, Ind).Trim)
                Else
                    Errore = True
                End If

                ' A missing key clears all five values and deletes the file, so partial settings
                ' are never kept.
                If Errore Then ' Cancello file INI
                    Mail_Mittente = ""
                    Mail_Password = ""
                    Mail_Porta = 0
                    Mail_SMTP = ""
                    Mail_Username = ""
                    Try
                        File.Delete(FILE_NAME)
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Asks the RT for the stored PDF of the code in TextBox2. The reply gives the size and file
    ''' name. The file is then fetched chunk by chunk and saved in Scontrini_Elettronici as
    ''' Matricola_name.
    ''' </summary>
    Private Sub btnDownloadTicket_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownloadTicket.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        Dim FileName As String
        Dim percorso_file As String = AppPath & "\Scontrini_Elettronici"
        Dim CodiceSE As String
        Dim res As String
        Dim P As Integer

        ' Errors creating the folder are ignored here; a failed write is reported later.
        If Directory.Exists(percorso_file) = False Then
            Try
                Directory.CreateDirectory(percorso_file)
            Catch ex As Exception
            End Try
        End If

        CodiceSE = TextBox2.Text.Trim

        If CodiceSE.Length <> 9 OrElse Not CodiceSE.All(AddressOf Char.IsLetterOrDigit) Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Il Codice Scontrino Elettronico deve essere di 9 cifre!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox2.Focus()
            Exit Sub
        End If

        Dim l_RispostaOK As Integer = 0
        Dim AlfaNum As String = "0123456789"
        Dim Errore As Boolean = False
        Dim Comando As String

        Cursor = Cursors.WaitCursor
        Label223.Text = "Lettura PDF Scontrino Elettronico da RT..."
        Panel24.Visible = True
        My.Application.DoEvents()

        ' With code "AB12CD34E" the request is ",/100///AB12CD34E/".
        Comando = ",/100///" & CodiceSE & "/"

        Dim Eseguito As Boolean = False

        Try
            If CommType = 1 Then
                Eseguito = InviaUnoRS232(Comando)
            ElseIf CommType = 2 Then
                Eseguito = InviaUnoUDP(Comando)
            ElseIf CommType = 3 Then
                Eseguito = InviaUnoTCP(Comando)
            ElseIf CommType = 4 Then
                Eseguito = InviaUnoTCP_DCR(Comando)
            End If
        Catch
            Eseguito = False
        End Try

        If Eseguito = False Then GoTo ErrScontrino

        Dim Risp As String = RitornaCom
        If Risp.Length < 9 Then GoTo ErrScontrino
        Dim CodErrore As String = Risp.Substring(0, 2)

        If CodErrore <> "00" Then 'Errore RT
            Panel24.Visible = False
            Cursor = Cursors.Default

            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            ' Status "51" means the data was not found on the SD, as the message says. Other codes
            ' go through DammiPostaction.
            If CodErrore = "51" Then
                MsgBox("ATTENZIONE!! Lettura PDF Scontrino Elettronico da RT non riuscita! Dati su SD non trovati.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
            Else
                DammiPostaction(CodErrore)
                MsgBox("ATTENZIONE!! Lettura PDF Scontrino Elettronico da RT non riuscita! Errore in Risposta: " & PostActionError.ToLower & ".", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
            End If

            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox1.Focus()
            Exit Sub
        End If

        FileName = ""
        Dim NomeFile As String = ""
        Dim DimFile As Long = 0
        Dim DimBuffer As Long = 0
        Dim bBuffer As Byte()
        Dim bStringa As String
        Dim PDFSize As Long

        ' After the 9-character header the reply reads size/name/. For example, "2048/X.pdf/"
        ' gives NomeFile "2048", which is the byte count, and FileName Matricola & "_X.pdf".
        ' Without a second '/', the rest is accepted only if it contains ".PDF", in any case.
        Risp = Risp.Substring(9)

        P = Risp.IndexOf("/") : If P > -1 Then
            NomeFile = Risp.Substring(0, P).Trim
            Risp = Risp.Substring(P + 1)
        Else
            GoTo ErrScontrino
        End If

        P = Risp.IndexOf("/") : If P > -1 Then
            Risp = Risp.Substring(0, P).Trim
            FileName = Matricola & "_" & Risp
        Else
            If Risp.Length > 0 And Risp.ToUpper.Contains(".PDF") Then
                FileName = Matricola & "_" & Risp
            Else
                GoTo ErrScontrino
            End If
        End If

        ' Composizione del destinatario e nome del file
        PathNomeFilePDF = System.IO.Path.Combine(percorso_file, FileName)

        ' The full path must start with the folder's full path plus a separator, so names such as
        ' "..\x.pdf" are rejected. The separator also stops a sibling folder whose name merely
        ' begins with Scontrini_Elettronici from matching.
        Dim PercorsoValido As Boolean = False
        Try
            Dim CartellaBase As String = Path.GetFullPath(percorso_file).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            PercorsoValido = Path.GetFullPath(PathNomeFilePDF).StartsWith(CartellaBase, StringComparison.OrdinalIgnoreCase)
        Catch
            PercorsoValido = False
        End Try

        If PercorsoValido = False Then GoTo ErrScontrino

        ' An empty size becomes 0. The loop then ends at once and B_ARD stays Nothing, so
        ' WriteAllBytes fails and the save-error message is shown.
        If NomeFile.Length = 0 Then NomeFile = "0"
        DimFile = Convert.ToInt64(NomeFile)
        PDFbuffer = ""
        bStringa = ""

        Comando = "*/"
        Dim ContinueRead As Boolean = True
        Dim B_ARD() As Byte = Nothing
        Dim FirstBlock As Boolean = True

        Dim UNO As String = "="
        Dim DUE As String = "=="
        Dim TRE As String = "==="
        Dim digit1 As Long = 0

        Do While ContinueRead
            If DimBuffer >= DimFile Then
                ContinueRead = False
            Else
                Try
                    If CommType = 1 Then
                        Eseguito = InviaUnoRS232(Comando)
                    ElseIf CommType = 2 Then
                        Eseguito = InviaUnoUDP(Comando)
                    ElseIf CommType = 3 Then
                        Eseguito = InviaUnoTCP(Comando)
                    ElseIf CommType = 4 Then
                        Eseguito = InviaUnoTCP_DCR(Comando)
                    End If
                Catch
                    Eseguito = False
                End Try

                If Eseguito = False Then GoTo ErrScontrino
                If RitornaCom.Length < 9 OrElse RitornaCom.Substring(0, 2) <> "00" Then GoTo ErrScontrino

                ' The first 9 characters of each chunk reply are the header, with "00" meaning
                ' success. The Base64 chunk follows, up to the next '/'.
                bStringa = RitornaCom.Substring(9)
                P = bStringa.IndexOf("/") : If P > -1 Then
                    bStringa = bStringa.Substring(0, P)
                End If

                ' Maps the URL-safe Base64 characters back to the standard alphabet that
                ' FromBase64String accepts.
                bStringa = bStringa.Replace("-", "+")
                bStringa = bStringa.Replace("_", "/")

                ' Restores the stripped padding so the length is a multiple of 4. For example, 6
                ' characters (6 mod 4 = 2) get "==" and become 8.
                digit1 = bStringa.Length
                Select Case digit1 Mod 4
                    Case 0
                    Case 1
                        bStringa = bStringa & TRE
                    Case 2
                        bStringa = bStringa & DUE
                    Case 3
                        bStringa = bStringa & UNO
                End Select

                bBuffer = System.Convert.FromBase64String(bStringa)

                ' The first chunk becomes the array. Later chunks are appended with Concat, which
                ' builds a new array each time.
                If FirstBlock Then
                    FirstBlock = False
                    B_ARD = bBuffer
                Else
                    B_ARD = B_ARD.Concat(bBuffer).ToArray()
                End If

                ' DimBuffer counts decoded bytes, not Base64 characters, so it is compared with
                ' the byte size taken from the reply.
                DimBuffer += bBuffer.Length
            End If
        Loop

        Errore = False

        Try
            ' WriteAllBytes replaces any existing file of the same name.
            File.WriteAllBytes(PathNomeFilePDF, B_ARD)
        Catch
            Errore = True
        End Try

        If Errore Then
            Cursor = Cursors.Default
            Panel24.Visible = False
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Impossibile salvare il file PDF ricevuto dalla RT nella cartella Scontrini_Elettronici!", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        Cursor = Cursors.Default
        Panel24.Visible = False
        MsgBox("ATTENZIONE!! Download PDF scontrino elettronico eseguito con successo! E' stato salvato nella cartella " & percorso_file & " il file " & FileName, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Avviso")
        Exit Sub

' Reached on a failed send, a short or non-"00" reply (including chunk replies), a malformed name
' field, or a path outside the folder.
ErrScontrino:
        Panel24.Visible = False
        Cursor = Cursors.Default
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
        MsgBox("ATTENZIONE!! Richiesta a RT di lettura del PDF Dello Scontrino Elettronico fallita! Si prega di riprovare...", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Errore")
        If BloccaAudio = False Then My.Computer.Audio.Stop()
        TextBox1.Focus()

    End Sub
    ''' <summary>
    ''' Hides the main form instead of closing it and opens ConfiguraMail.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Me.Hide()
        ConfiguraMail.Show()
    End Sub
End Class
