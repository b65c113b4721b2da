''' <summary>
''' Lets the user edit the list of extensions that cannot be used, kept in FileExt.ini with one
''' [ext] line per extension. Load fills ListBox1 from the file. The add and remove buttons change
''' ListBox1 and then rewrite the whole file through SalvaEstensioni, so after each successful
''' change the file matches the list exactly. A successful save sets ListaCambiata. On closing, that
''' flag is passed to Main through ModiEstensioni, WaitEstensioni is cleared and Main is shown
''' again.
''' </summary>
Public Class Estensioni

    ''' <summary>
    ''' True once an extension has been added or removed, so that on closing Main reloads FileExt.ini
    ''' through ModiEstensioni.
    ''' </summary>
    Private ListaCambiata As Boolean = False

    ''' <summary>
    ''' Reads FileExt.ini with the rules of LoadEstensioni (Main.6): a line counts only if it starts
    ''' with "[" and contains "]". A missing file leaves the list empty.
    ''' </summary>
    Private Sub Estensioni_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim filepath As String = AppPath & "\FileExt.ini"
        Dim CharX As Integer

        Me.Text = "telreRio versione " & AppVersion & " - Estensioni non utilizzabili"
        ' Reset on every load, so only changes saved while this form is open raise ModiEstensioni.
        ListaCambiata = False
        ListBox1.Items.Clear()

        If IO.File.Exists(filepath) = False Then Exit Sub

        Try
            For Each strLine As String In IO.File.ReadAllLines(filepath)
                ' CharX is the 1-based position of the first "]", so Substring(1, CharX - 2) is
                ' the text between the brackets. For "[pdf]", CharX is 5 and the entry is "pdf".
                ' "[]" adds an empty entry, and anything after the "]" is ignored.
                CharX = InStr(1, strLine, "]", CompareMethod.Text)
                ' AndAlso keeps Substring from running on an empty line, which would throw.
                If strLine.Length > 0 AndAlso strLine.Substring(0, 1) = "[" And CharX > 0 Then
                    ListBox1.Items.Add(strLine.Substring(1, CharX - 2).Trim)
                End If
            Next
        Catch ex As Exception
            ' Lines read before the failure stay in the list.
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! File Estensioni corrotto!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Adds the extension in TextBox1 after the checks Main.34 makes on the search extension: not
    ''' empty, no "*", not LOG or XML, not already in the list.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

        ' The list stores the text as typed. The checks below compare it upper-cased, so "Pdf" and
        ' "PDF" count as the same extension.
        Dim sval As String = TextBox1.Text.Trim
        If sval.Length = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Indicare l'estensione da inserire nella Lista delle estensioni non utilizzabili.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox1.Focus()
            Exit Sub
        End If
        If InStr(1, sval, "*", CompareMethod.Text) > 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Indicare una estensione senza presenza di *.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox1.Focus()
            Exit Sub
        End If
        ' Only the exact text LOG or XML in any case is refused. ".log" with a dot passes this
        ' check.
        If sval.ToUpper = "LOG" Or sval.ToUpper = "XML" Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Le estensioni LOG o XML non possono essere usate perchè utilizzate dall'applicazione per la gestione delle risposte e dei file di informazione!", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            TextBox1.Focus()
            Exit Sub
        End If
        ' Existing entries are trimmed and upper-cased before comparing, so duplicates are caught
        ' regardless of case or spaces.
        For c As Integer = 0 To ListBox1.Items.Count - 1
            If sval.ToUpper = ListBox1.Items.Item(c).ToString.Trim.ToUpper Then
                If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
                MsgBox("ATTENZIONE!! L'estensione indicata è presente nella Lista delle estensioni non utilizzabili.", MsgBoxStyle.Exclamation, "Avviso")
                If BloccaAudio = False Then My.Computer.Audio.Stop()
                TextBox1.Focus()
                Exit Sub
            End If
        Next

        ' The item is added before saving. If the save fails, it stays in the list but not in the
        ' file, and ListaCambiata is not set.
        ListBox1.Items.Add(sval)
        TextBox1.Text = ""
        SalvaEstensioni()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If ListBox1.SelectedIndex < 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath + "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Selezionare nella Lista l'estensione da rimuovere.", MsgBoxStyle.Exclamation, "Avviso")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If
        ' As with adding, the list changes first and the file follows only if SalvaEstensioni
        ' succeeds.
        ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
        SalvaEstensioni()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        Close()
    End Sub

    ''' <summary>
    ''' Rewrites FileExt.ini with one [ext] line per entry of the list.
    ''' </summary>
    Private Sub SalvaEstensioni()
        Try
            ' False truncates the file, so it is fully rebuilt from the current list order.
            Using SW As New IO.StreamWriter(AppPath & "\FileExt.ini", False)
                For Each Estens As String In ListBox1.Items
                    SW.Write("[" & Estens & "]" & vbCrLf)
                Next
            End Using
            ' Set only after the writer has closed without error.
            ListaCambiata = True
        Catch ex As Exception
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\ERRORE.wav")
            MsgBox("ATTENZIONE!! Salvataggio del file Estensioni non riuscito! Si prega riprovare...", MsgBoxStyle.Critical, "Errore")
            If BloccaAudio = False Then My.Computer.Audio.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' Main waits in a DoEvents loop until WaitEstensioni is False and reloads the extensions when
    ''' ModiEstensioni is set.
    ''' </summary>
    Private Sub Estensioni_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' ModiEstensioni is only ever raised here, never cleared, so a change stays signalled even
        ' if a later session changes nothing.
        If ListaCambiata = True Then ModiEstensioni = True
        WaitEstensioni = False
        Main.Show()
    End Sub

End Class
