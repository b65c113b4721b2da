' Event handlers for the settings panels: each setup button sets TastoSelo, calls SettaColoreTasti
' and ChiudiPannelliMain, loads the current shared configuration fields into its controls, and
' shows Panel210 together with its own panel. Each matching confirm button calls
' SalvaParametriConfigurazione with a section number (2 for port, 3 for file system, 4 for LOG, 5
' for the other options) and hides only its own panel, so Panel210 stays visible. Two handlers
' open a folder picker for a text box, and Timer1 closes or hides the form once, depending on
' T1sel.
Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography
Imports Microsoft.Win32

Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing

Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html

Imports System.IO.Ports

Partial Public Class Main
   Inherits System.Windows.Forms.Form


#Region ".:CopyFile-Pulsanti-Button-2:."
   ''' <summary>
   ''' Loads the communication settings into the port panel, enabling either the serial controls or
   ''' the IP/UDP controls depending on CommType.
   ''' </summary>
   Private Sub Button203_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button203.Click       'Setup porta

      Dim IPtmp As String                                                  'Indirizzo IP
      Dim dotPos As Int32

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      TastoSelo = 3
      SettaColoreTasti()
      ChiudiPannelliMain()

      NumericUpDown9.Value = PortaCOM                                      'Seleziona porta COM
      ' Clearing the selection first means a PortaSpeed outside the six listed rates leaves the
      ' combo with no item selected.
      ComboBox50.SelectedIndex = -1
      If PortaSpeed = 9600 Then
         ComboBox50.SelectedIndex = 0
      ElseIf PortaSpeed = 19200 Then
         ComboBox50.SelectedIndex = 1
      ElseIf PortaSpeed = 38400 Then
         ComboBox50.SelectedIndex = 2
      ElseIf PortaSpeed = 57600 Then
         ComboBox50.SelectedIndex = 3
      ElseIf PortaSpeed = 115200 Then
         ComboBox50.SelectedIndex = 4
      ElseIf PortaSpeed = 230400 Then
         ComboBox50.SelectedIndex = 5
      End If
      NumericUpDown6.Value = 0                                             'Imposta IP Server
      NumericUpDown7.Value = 0
      NumericUpDown8.Value = 0
      NumericUpDown10.Value = 0
      ' IPprint is split on dots into four numeric boxes; it must hold four dot-separated numbers
      ' or be empty, in which case all four boxes stay 0.
      IPtmp = IPprint
      dotPos = 0
      If IPtmp.Length > 0 Then
         dotPos = InStr(1, IPtmp, ".", CompareMethod.Text)
         NumericUpDown6.Value = Convert.ToInt32(IPtmp.Substring(0, dotPos - 1))
         IPtmp = IPtmp.Substring(dotPos)
         dotPos = InStr(1, IPtmp, ".", CompareMethod.Text)
         NumericUpDown7.Value = Convert.ToInt32(IPtmp.Substring(0, dotPos - 1))
         IPtmp = IPtmp.Substring(dotPos)
         dotPos = InStr(1, IPtmp, ".", CompareMethod.Text)
         NumericUpDown8.Value = Convert.ToInt32(IPtmp.Substring(0, dotPos - 1))
         IPtmp = IPtmp.Substring(dotPos)
         ' After three dots have been consumed, what remains is the fourth number, converted
         ' whole.
         NumericUpDown10.Value = Convert.ToInt32(IPtmp)
      End If
      NumericUpDown11.Value = PortaUDP
      NumericUpDownTimeout.Value = TimeoutRisposta

      ' All radio buttons and field controls start cleared and disabled, so only the set matching
      ' CommType is turned on below.
      RadioButton11.Checked = False
      RadioButton12.Checked = False
      RadioButton13.Checked = False
      RadioButton1.Checked = False

      RadioButton1.Enabled = False
      RadioButton1.Visible = False                       'NON VISIBILE

      Label62.Enabled = False
      Label63.Enabled = False
      NumericUpDown9.Enabled = False
      ComboBox50.Enabled = False
      Label64.Enabled = False
      Label65.Enabled = False
      NumericUpDown6.Enabled = False
      NumericUpDown7.Enabled = False
      NumericUpDown8.Enabled = False
      NumericUpDown10.Enabled = False
      NumericUpDown11.Enabled = False

      ' CommType 1 enables only the COM number and speed controls; every other value falls into
      ' the IP branch.
      If CommType = 1 Then                               'Serial port
         RadioButton11.Checked = True
         Label62.Enabled = True
         Label63.Enabled = True
         NumericUpDown9.Enabled = True
         ComboBox50.Enabled = True
      Else
         If CommType = 2 Then
            RadioButton12.Checked = True                'USB port
         ElseIf CommType = 3 Then
            RadioButton13.Checked = True                'Ethernet port UDP
         ElseIf CommType = 4 Then
            'NON IN USO
            RadioButton1.Checked = True
            CommType = 3
            RadioButton13.Checked = True
         End If
         ' The IP and UDP controls are enabled for every CommType other than 1, including values
         ' that match none of the branches above.
         Label64.Enabled = True
         Label65.Enabled = True
         NumericUpDown6.Enabled = True
         NumericUpDown7.Enabled = True
         NumericUpDown8.Enabled = True
         NumericUpDown10.Enabled = True
         NumericUpDown11.Enabled = True
      End If

      Panel210.Enabled = True
      Panel210.Visible = True                     'Setta pannello principale per buttondown util 
      Panel212.Enabled = True
      Panel212.Visible = True

   End Sub
#End Region

#Region ".:CopyFile-Pulsanti-Button-5:."
   Private Sub Button501_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button501.Click      'Conferma setta porte

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      ' Panel210 is left visible; only the port panel is closed after saving section 2.
      SalvaParametriConfigurazione(2)

      Panel212.Enabled = False
      Panel212.Visible = False

   End Sub
#End Region

#Region ".:TextBox-Button-1:."
   Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click         'Cartella ricerca

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      Dim myFolderBrowserDialog As New Windows.Forms.FolderBrowserDialog

      ' Starting the dialog at the folder already typed lets the user browse from there; Cancel
      ' leaves the text box unchanged.
      If TextBox90.Text.Trim.Length > 0 Then myFolderBrowserDialog.SelectedPath = TextBox90.Text.Trim
      If myFolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
         TextBox90.Text = myFolderBrowserDialog.SelectedPath
      End If
   End Sub
#End Region

#Region ".:Timer1:."
   Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

      ' Disabling the timer first makes each start fire exactly once; T1sel values other than 1
      ' and 2 do nothing.
      Timer1.Enabled = False
      If T1sel = 2 Then
         Me.Close()
      ElseIf T1sel = 1 Then
         Me.Hide()
      End If
   End Sub
#End Region

#Region ".:CopyFile-Pulsanti-Button-4:."
   Private Sub Button502_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button502.Click      'Conferma impostazioni file system

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      SalvaParametriConfigurazione(3)

      Panel213.Enabled = False
      Panel213.Visible = False
   End Sub
#End Region

#Region ".:CopyFile-Pulsanti-Button-6:."
   ''' <summary>
   ''' Loads the search-folder settings and splits FileRicerca into a name box and an extension box.
   ''' </summary>
   Private Sub Button204_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button204.Click       'Setup file system

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      Dim indexPos As Int32 = 0

      TastoSelo = 4
      SettaColoreTasti()
      ChiudiPannelliMain()

      CheckBox91.Checked = False
      ' Only StatoServer = 1 checks the box; any other value leaves it cleared.
      If StatoServer = 1 Then CheckBox91.Checked = True

      TextBox90.Text = CartellaRicerca

      If FileRicerca.Length = 0 Then
         TextBox91.Text = ""
         TextBox92.Text = ""
      Else
         ' The split uses the first dot: "report.txt" gives position 7, so TextBox91 gets "report"
         ' and TextBox92 gets "txt"; "a.b.c" gives "a" and "b.c".
         indexPos = InStr(1, FileRicerca, ".", CompareMethod.Text)
         If indexPos = 0 Then
            TextBox91.Text = ""
            ' With no dot the whole value goes into the second box and the first stays empty.
            TextBox92.Text = FileRicerca
         Else
            TextBox91.Text = FileRicerca.Substring(0, indexPos - 1).Trim
            TextBox92.Text = FileRicerca.Substring(indexPos).Trim
         End If
      End If

      Panel210.Enabled = True
      Panel210.Visible = True
      Panel213.Enabled = True
      Panel213.Visible = True

   End Sub
#End Region

#Region ".:CopyFile-Pulsanti-Button-7:."
   ''' <summary>
   ''' Loads the LOG flags; each checkbox is cleared and then checked only when its matching field
   ''' equals 1.
   ''' </summary>
   Private Sub Button205_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button205.Click      'Setup LOG

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      TastoSelo = 5
      SettaColoreTasti()
      ChiudiPannelliMain()

      CheckBox93.Checked = False
      CheckBox94.Checked = False                   'LOGverbose
      CheckBox95.Checked = False
      CheckBox96.Checked = False
      CheckBox97.Checked = False
      CheckBox98.Checked = False
      CheckBox99.Checked = False
      CheckBox100.Checked = False
      CheckBox101.Checked = False

      If ServerLOG = 1 Then CheckBox93.Checked = True
      If LOGverbose = 1 Then CheckBox94.Checked = True
      If FileResponse = 1 Then CheckBox95.Checked = True
      If FileSemaforo = 1 Then CheckBox96.Checked = True
      If FileErrore = 1 Then CheckBox97.Checked = True
      If FileFineCarta = 1 Then CheckBox98.Checked = True
      If FileSportello = 1 Then CheckBox99.Checked = True
      If FileDisplay = 1 Then CheckBox100.Checked = True
      If FileErroGrave = 1 Then CheckBox101.Checked = True

      ' CheckBox103 is cleared here as well, although the options panel reloads it from AlIVAauto
      ' when that panel opens.
      CheckBox103.Checked = False
      TextBox136.Text = CartellaLOG

      Panel210.Enabled = True
      Panel210.Visible = True
      Panel214.Enabled = True
      Panel214.Visible = True

   End Sub
#End Region

#Region ".:TextBox-Button-1:."
   Private Sub Button124_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button124.Click       'Cartella LOG

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      Dim myFolderBrowserDialog As New Windows.Forms.FolderBrowserDialog

      ' Same folder-picker pattern as the search-folder button, applied to the LOG folder box.
      If TextBox136.Text.Trim.Length > 0 Then myFolderBrowserDialog.SelectedPath = TextBox136.Text.Trim
      If myFolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
         TextBox136.Text = myFolderBrowserDialog.SelectedPath
      End If
   End Sub
#End Region

#Region ".:CopyFile-Pulsanti-Button-8:."
   Private Sub Button504_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button504.Click      'Conferma impostazioni LOG

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      ' Saves section 4 and closes only the LOG panel.
      SalvaParametriConfigurazione(4)

      Panel214.Enabled = False
      Panel214.Visible = False

   End Sub
#End Region

#Region ".:CopyFile-Pulsanti-Button-9:."
   Private Sub Button206_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button206.Click      'Opzioni varie

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      TastoSelo = 6
      SettaColoreTasti()
      ChiudiPannelliMain()

      ' Each flag checks its box only when equal to 1; any other value leaves it unchecked.
      CheckBox103.Checked = False
      If AlIVAauto = 1 Then CheckBox103.Checked = True

      CheckBox102.Checked = False
      If WrapDescription = 1 Then CheckBox102.Checked = True

      ' CheckBox104 is not loaded from any field; it always opens cleared.
      CheckBox104.Checked = False
      CheckBox105.Checked = False
      If FineCartaAnnullo = 1 Then CheckBox105.Checked = True

      Panel210.Enabled = True
      Panel210.Visible = True
      Panel215.Enabled = True
      Panel215.Visible = True

   End Sub
#End Region

#Region ".:CopyFile-Pulsanti-Button-10:."
   Private Sub Button505_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button505.Click      'Conferma settings varie

      If Not BloccaAudio Then My.Computer.Audio.Play(AppPath & "\audio\click.wav")

      ' CheckBox104 is cleared before section 5 is saved, so its state at save time is always
      ' unchecked.
      CheckBox104.Checked = False
      SalvaParametriConfigurazione(5)

      Panel215.Enabled = False
      Panel215.Visible = False

   End Sub
#End Region

End Class
