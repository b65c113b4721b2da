' Handles the receipt-lottery entry in the ECR tab of this form. One button checks the printer
' firmware version against a per-model threshold and, only if it is newer, opens Panel7 set up for
' an eight-character customer code; another button closes the ECR panels. The panel's text boxes
' and check boxes share the linit flag, which makes their change handlers ignore values set by
' code. Numeric input is checked by CheckNum1, and the handlers read its outcome from lRitorno.
Imports System.IO.Ports
Imports System.Drawing.Printing


Partial Public Class UsoComeECR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mode value for the panel; Button20 sets it to 2 before showing the lottery entry.
    ''' </summary>
    Dim LotteriaOCF As Integer

    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox

#Region "TabGestioneEcr"
    Private Sub Button20_Click(sender As Object, e As EventArgs) Handles Button20.Click 'LOTTERIA DEGLI SCONTRINI
        If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")
        If LockKey Then Exit Sub

        Dim FwOK As Boolean = False
        Dim VerDaCercare As String = VersioneFW
        Dim ipos As Integer = 0
        Dim VerAtt As Integer = 0

        ' Hydra versions are read from the text after the first F: for example "06.62" loses its
        ' dot and leading zero to become "662", is padded to "6620" and passes the test against
        ' 6615.
        If Modello.ToUpper.Contains("HYDRA") Then 'cerco punto F
            ipos = VerDaCercare.IndexOf("F")
            If ipos > -1 Then
                VerDaCercare = VerDaCercare.Substring(ipos + 1)
                VerDaCercare = VerDaCercare.Replace(".", "")
                If VerDaCercare.Substring(0, 1) = "0" Then VerDaCercare = VerDaCercare.Substring(1)
                VerDaCercare = VerDaCercare.PadRight(4, "0"c)
                VerAtt = Convert.ToInt32(VerDaCercare)
                If VerAtt > 6615 Then
                    FwOK = True
                End If
            End If

        Else 'cerco t in avanti
            ' AURA versions are normalised as in Main's check, with or without the "T": "12.9"
            ' becomes "12.09", which does not pass.
            If Modello.ToUpper.Contains("AURA") Then
                If VerDaCercare.IndexOf("T") > -1 Then VerDaCercare = VerDaCercare.Substring(VerDaCercare.IndexOf("T") + 1)
                If VerDaCercare = "12.9" Then VerDaCercare = "12.09"
                If VerDaCercare = "12.8" Then VerDaCercare = "12.08"
                VerDaCercare = "T" & VerDaCercare
            End If
            ' Text after the first T becomes a four-digit number in the same way; without a T,
            ' VerAtt stays 0 and none of the models below passes.
            ipos = VerDaCercare.IndexOf("T")
            If ipos > -1 Then
                VerDaCercare = VerDaCercare.Substring(ipos + 1)
                VerDaCercare = VerDaCercare.Replace(".", "")
                If VerDaCercare.Substring(0, 1) = "0" Then VerDaCercare = VerDaCercare.Substring(1)
                ' Padding makes short versions compare as if followed by zeros, so "12.1" becomes
                ' 1210 and passes the Aura test, while "12.09" gives 1209 and does not.
                VerDaCercare = VerDaCercare.PadRight(4, "0"c)
                VerAtt = Convert.ToInt32(VerDaCercare)
            End If

            If Modello.ToUpper.Contains("HELIOS") Then
                If VerAtt > 5430 Then FwOK = True
            ElseIf Modello.ToUpper.Contains("EDOPLUS") Then
                If VerAtt > 8230 Then FwOK = True
            ElseIf Modello.ToUpper.Contains("AURA") Then
                If VerAtt > 1209 Then FwOK = True
            End If
        End If
        If Not FwOK Then
            If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\AVVISO.wav")
            MsgBox("ATTENZIONE!! Funzione non utilizzabile per la versione FW al momento installata sulla stampante!", MsgBoxStyle.Critical, "Avviso")
            If Not BloccaAudio Then My.Computer.Audio.Stop()
            Exit Sub
        End If

        ChiudiPannelliECR(1)
        TastoSeloECR = 8
        SettaColoreTastiECR()
        LotteriaOCF = 2
        ' linit stays raised while the panel's controls are reset, so their change handlers skip
        ' these edits.
        linit = True
        Label29.Visible = True
        Label4.Text = "Inserisci Codice Lotteria"
        Label3.Text = "Codice Cliente Lotteria"
        TextBox1.Text = ""
        TextBox1.MaxLength = 8
        linit = False
        Panel7.Enabled = True
        Panel7.Visible = True
        TextBox1.Focus()
    End Sub

    Private Sub TextBox2_TextChanged(sender As Object, e As EventArgs) Handles TextBox2.TextChanged
        If linit Then Exit Sub

        Dim StrAppo As String = TextBox2.Text.Trim
        CheckNum1(StrAppo)
        ' When CheckNum1 rejects the text it sets lRitorno, and the box is emptied; clearing it
        ' raises this handler again.
        If lRitorno Then
            TextBox2.Text = ""
            TextBox2.Focus()
        End If
    End Sub
    Private Sub TextBox3_TextChanged(sender As Object, e As EventArgs) Handles TextBox3.TextChanged
        If linit Then Exit Sub

        Dim StrAppo As String = TextBox3.Text.Trim
        CheckNum1(StrAppo)
        If lRitorno Then
            TextBox3.Text = ""
            TextBox3.Focus()
        End If
    End Sub
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If linit Then Exit Sub
        ' Raising linit first keeps the guarded handlers from reacting; TextBox2 is enabled and
        ' focused only while CheckBox1 is checked.
        linit = True
        TextBox2.Enabled = False
        If CheckBox1.Checked Then
            TextBox2.Enabled = True
            TextBox2.Focus()
        End If
        linit = False
    End Sub
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If linit Then Exit Sub
        linit = True
        TextBox3.Enabled = False
        If CheckBox2.Checked Then
            TextBox3.Enabled = True
            TextBox3.Focus()
        End If
        linit = False
    End Sub

    Private Sub Button18_Click(sender As Object, e As EventArgs) Handles Button18.Click

        ' Sets TastoSeloECR back to 0, replacing the 8 set by Button20, before the keys are
        ' recoloured.
        ChiudiPannelliECR(1)
        TastoSeloECR = 0
        SettaColoreTastiECR()
    End Sub

#End Region
End Class
