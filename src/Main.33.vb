' Event handlers on the main form: one exports the Monitor Runtime list to a text file, one opens
' the server-mode panels with the stored mode preselected, and one saves the configuration and
' closes the inner panel. Each handler plays a sound only while BloccaAudio is False. ModoServer
' decides which radio button is shown as selected.
Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Drawing.Drawing2D

Partial Public Class Main

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes every ListBox1 entry, trimmed, as one line of a user-chosen .txt file. With an empty
    ''' list it warns and returns before any dialog opens.
    ''' </summary>
    Private Sub Button132_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button132.Click

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If ListBox1.Items.Count = 0 Then
            If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Nessun voce nel Monitor Runtime!", MsgBoxStyle.Exclamation, "Avviso")
            ' Stops the warning sound once the message box has been dismissed.
            If BloccaAudio = False Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        Dim NomeFileSalva As String = ""
        SaveFileDialog1.InitialDirectory = NomeFileSalva
        SaveFileDialog1.FileName = ""
        SaveFileDialog1.Filter = "File testo TXT|*.txt"

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            NomeFileSalva = SaveFileDialog1.FileName
        Else
            ' A cancelled dialog leaves everything unchanged.
            Exit Sub
        End If

        If NomeFileSalva = "" Then
            Exit Sub
        End If

        Dim RigaIn As String = ""
        Dim i As Integer = 0
        Dim FileEsiste As Boolean = File.Exists(NomeFileSalva)
        If FileEsiste = True Then File.Delete(NomeFileSalva)

        Using sw As StreamWriter = New StreamWriter(NomeFileSalva)
            For i = 0 To ListBox1.Items.Count - 1
                ' Lets the form process pending messages while a long list is being written.
                My.Application.DoEvents()
                RigaIn = ListBox1.Items(i).ToString.Trim
                sw.WriteLine(RigaIn)
            Next
            sw.Close()
        End Using


    End Sub

    Private Sub Button201_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button201.Click

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        TastoSelo = 1
        SettaColoreTasti()
        ChiudiPannelliMain()

        ' All four buttons are cleared first, so a ModoServer outside 0–3 leaves none checked. For
        ' example, ModoServer = 2 checks only RadioButton103.
        RadioButton101.Checked = False
        RadioButton102.Checked = False
        RadioButton103.Checked = False
        RadioButton104.Checked = False

        If ModoServer = 0 Then
            RadioButton101.Checked = True
        ElseIf ModoServer = 1 Then
            RadioButton102.Checked = True
        ElseIf ModoServer = 2 Then
            RadioButton103.Checked = True
        ElseIf ModoServer = 3 Then
            RadioButton104.Checked = True
        End If

        Panel210.Enabled = True
        Panel210.Visible = True
        Panel211.Enabled = True
        Panel211.Visible = True

    End Sub

    Private Sub Button500_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button500.Click

        If BloccaAudio = False Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        ' Panel210 stays visible; only Panel211 is closed after saving.
        SalvaParametriConfigurazione(1)
        Panel211.Enabled = False
        Panel211.Visible = False

    End Sub
End Class
