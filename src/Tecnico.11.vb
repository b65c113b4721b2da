Imports Microsoft.Win32
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Net.Mail

Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Partial Public Class Tecnico
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the example panel for the sale case in ItemScontrino (1 to 19). Everything is reset
    ''' first, so any other value leaves an empty list, no picture, Button19 and Button20 hidden,
    ''' and only Button21 set.
    ''' </summary>
    Private Sub SettaObjScontrino()

        '------------RESETTO OGGETTI
        PictureBox14.Enabled = False
        ' PictureBox15 is shown only by case 3. Hiding it here keeps the second picture from
        ' lingering into other cases.
        PictureBox14.Visible = False
        ' Only Enabled and Visible are reset for PictureBox15. The Image that case 3 assigns stays
        ' on the box while it is hidden, and no other case touches it.
        PictureBox15.Enabled = False
        PictureBox15.Visible = False

        ' Label41 holds the case title. It is cleared here but, unlike the line labels, never
        ' hidden.
        Label41.Text = ""
        ' The text is cleared as well as hidden because each case sets Visible only on the labels
        ' it fills. A label that a case skips then shows neither old text nor an old visible
        ' state.
        Label52.Text = ""
        Label51.Text = ""
        Label50.Text = ""
        Label49.Text = ""
        Label48.Text = ""
        Label47.Text = ""
        Label40.Text = ""
        Label42.Text = ""
        Label43.Text = ""
        Label44.Text = ""
        Label45.Text = ""
        Label46.Text = ""

        ' Every line label is hidden because the cases use different line counts (4 to 10).
        ' Without this, a short case would keep showing lines left over from a longer one.
        Label52.Visible = False
        Label51.Visible = False
        Label50.Visible = False
        Label49.Visible = False
        Label48.Visible = False
        Label47.Visible = False
        Label40.Visible = False
        Label42.Visible = False
        Label43.Visible = False
        Label44.Visible = False
        Label45.Visible = False
        Label46.Visible = False

        ' Both buttons are hidden here, so each case must turn on the ones it uses after its
        ' picture is loaded.
        Button20.Enabled = False
        ' Each case sets Enabled and Visible together for the buttons it uses. After this reset, a
        ' button is therefore either fully on or fully off, never visible but disabled.
        Button19.Enabled = False
        Button20.Visible = False
        Button19.Visible = False

        ' Items.Add below appends to the list, so it must be emptied first. Otherwise the previous
        ' case's commands would stay above the new ones.
        ListBox1.Items.Clear()
        ' Button21 is re-enabled on every call and then turned off when VediSoloScontrini is True.
        ' Its state therefore follows the flag, not the previously shown case.
        Button21.Enabled = True
        ' VediSoloScontrini and ItemScontrino are read here but never assigned. The flag is tested
        ' before the case chain, so it decides Button21 even when ItemScontrino matches no case.
        If VediSoloScontrini = True Then
            Button21.Enabled = False
        End If

        ' Every branch follows the same steps in the same order: title into Label41, commands into
        ' ListBox1, the same texts copied into the labels, the filled labels shown, then the
        ' picture and the buttons. Only the first matching ElseIf runs.
        If ItemScontrino = 1 Then

            Label41.Text = "Beni in sospeso - ACCONTO"

            ' Every case opens its list with this same I/ line. Case 3 adds a second one partway
            ' through to start another receipt.
            ListBox1.Items.Add("I/12345678/0/")
            ' The sample figures balance: 50 + 5 × 10 + 100 = 200, the sum of the three 5/ lines
            ' (100 + 80 + 20). Changing one figure means adjusting a payment line as well, in both
            ' the list and the matching label.
            ListBox1.Items.Add("3/S/Acconto Prodotto ""A""//1/50/4/22///0/")
            ListBox1.Items.Add("3/S/Prodotto ""B""//5/10/1/4///0/")
            ListBox1.Items.Add("3/S/Prodotto ""C""//1/100/8/0/N4//0/")
            ' A U/ line separates the 3/ and 4/ lines from the 5/ lines in every case except 3,
            ' whose two receipts go straight from sale lines to payment lines.
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/100////PC//")
            ListBox1.Items.Add("5/4/80////PE//")
            ListBox1.Items.Add("5/6/20////PC//")

            ' Each label mirrors one list item, prefixed with a space. The labels are filled in
            ' the fixed order Label52, 51, 50, 49, 48, 47, 40, 42, 43, 44. A new command line goes
            ' into the next label in that order and needs its Visible set below as well.
            Label52.Text = " I/12345678/0/"
            ' The doubled quotes are Visual Basic's way of writing one quote character, so each
            ' label shows the same text as its list item, for example Prodotto "A" with single
            ' quotes.
            Label51.Text = " 3/S/Acconto Prodotto ""A""//1/50/4/22///0/"
            Label50.Text = " 3/S/Prodotto ""B""//5/10/1/4///0/"
            Label49.Text = " 3/S/Prodotto ""C""//1/100/8/0/N4//0/"
            Label48.Text = " U/"
            Label47.Text = " 5/1/100////PC//"
            Label40.Text = " 5/4/80////PE//"
            Label42.Text = " 5/6/20////PC//"

            ' Eight labels are shown for the eight list items. Label43 and the labels after it in
            ' the fill order keep the hidden state set by the reset.
            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True

            ' Image.FromFile throws if the file is missing. By that point the list and labels are
            ' already filled, and the buttons set below stay disabled and hidden. The same
            ' ordering holds in every case, and the picture is read from disk on each call.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es1.png")
            ' AppPath is joined to the file name with a forward slash. The Es file numbers do not
            ' follow the case number: case 3 loads Es2bis and Es2bis2, case 11 loads Es14, and
            ' case 19 loads Es24.
            PictureBox14.Image = immagine_caricata
            ' Most cases use this 175 × 322 box at Left 483, ending at 658. Cases 4 and 5 widen it
            ' to 248 at Left 418, ending at 666, and raise the height to 335.
            PictureBox14.Height = 322
            ' Top is 17 in every case, so only Height, Width and Left change between branches.
            ' Each branch sets all of them because the reset at the top leaves the box's size and
            ' position alone.
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            ' The box is enabled and made visible only after its size and position are set, so it
            ' appears already in its final place.
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            ' Case 1 shows only Button19. Every later case except 19 also shows Button20.
            Button19.Enabled = True
            Button19.Visible = True

        ElseIf ItemScontrino = 2 Then

            ' Case 2 keeps case 1's three goods, but the acconto is now taken off as a 3/B line
            ' after the full Prodotto A line instead of being sold as a 3/S line.
            Label41.Text = "Beni in sospeso - CONSEGNA BENE"

            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Prodotto ""A""//1/100/4/22///0/")
            ' Counting this 3/B line's 50 as a deduction, 100 − 50 + 10 + 100 = 160, which is the
            ' sum of the two 5/ lines (100 + 60). The 50 is the same figure as the Acconto line in
            ' case 1.
            ListBox1.Items.Add("3/B/Acconto//1/50/4/22///0/")
            ' The field before /10 is 5 in case 1 and 1 here, so Prodotto B adds 10 instead of 50
            ' to the total.
            ListBox1.Items.Add("3/S/Prodotto ""B""//1/10/1/4///0/")
            ListBox1.Items.Add("3/S/Prodotto ""C""//1/100/8/0/N4//0/")
            ListBox1.Items.Add("U/")
            ' Compared with case 1, the 5/6 line is gone and the 5/4 line falls from 80 to 60,
            ' bringing the payments from 200 down to 160.
            ListBox1.Items.Add("5/1/100////PC//")
            ListBox1.Items.Add("5/4/60////PE//")

            ' Each label after Label50 holds the line one place later than in case 1, because of
            ' the extra 3/B line. Label42 still ends up holding the last payment line.
            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Prodotto ""A""//1/100/4/22///0/"
            Label50.Text = " 3/B/Acconto//1/50/4/22///0/"
            Label49.Text = " 3/S/Prodotto ""B""//1/10/1/4///0/"
            Label48.Text = " 3/S/Prodotto ""C""//1/100/8/0/N4//0/"
            Label47.Text = " U/"
            Label40.Text = " 5/1/100////PC//"
            Label42.Text = " 5/4/60////PE//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True

            ' This case uses the same 175 × 322 box at Left 483 as case 1, with the Es2 picture.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es2.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            ' Button20 appears here for the first time in the chain. Cases 3 to 18 end with the
            ' same four lines that turn on both buttons.
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 3 Then

            Label41.Text = "Acconto senza individuazione del Bene"

            ' This case holds two receipts in one list, each opened by its own I/ line. The first
            ' takes 22 with a 5/1/0 line. The second totals 172 (122 + 50), and the 5/11 SP line
            ' of 22 brings it down to the 150 on the last line. Keep the two 22s equal when
            ' editing either receipt.
            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Acconto//1/22/6/0/N2//0/")
            ListBox1.Items.Add("5/1/0////PC//")
            ' This second I/ line begins the second receipt. Its first receipt has just three
            ' lines: the I/ line, the acconto and a single 5/1 line.
            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Bene A//1/122/4/22///0/")
            ListBox1.Items.Add("3/S/Bene B//1/50/1/4///0/")
            ListBox1.Items.Add("5/11/22////SP/SP/")
            ListBox1.Items.Add("5/1/150////PC//")

            ' Label49 holds the second I/ line, so the label column breaks between the two
            ' receipts at the same point as the list.
            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Acconto//1/22/6/0/N2//0/"
            Label50.Text = " 5/1/0////PC//"
            Label49.Text = " I/12345678/0/"
            Label48.Text = " 3/S/Bene A//1/122/4/22///0/"
            Label47.Text = " 3/S/Bene B//1/50/1/4///0/"
            Label40.Text = " 5/11/22////SP/SP/"
            Label42.Text = " 5/1/150////PC//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True

            ' Only this case shows two pictures, one per receipt, so both boxes are narrowed to
            ' 125. The first spans 388 to 513 and the second 546 to 671, leaving a 33 pixel gap
            ' between them.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es2bis.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 125
            PictureBox14.Top = 17
            PictureBox14.Left = 388
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            ' A second local variable holds the picture for PictureBox15, which gets its own file,
            ' Es2bis2, distinct from the Es2bis file in PictureBox14.
            Dim immagine_caricata2 As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es2bis2.png")
            PictureBox15.Image = immagine_caricata2
            ' Both boxes share Top 17 and Height 322, so the two pictures line up side by side at
            ' the same height.
            PictureBox15.Height = 322
            PictureBox15.Width = 125
            PictureBox15.Top = 17
            PictureBox15.Left = 546
            PictureBox15.Enabled = True
            PictureBox15.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 4 Then

            ' Case 4 is the first case to use a 4/ line and the first to fill ten list items and
            ' ten labels.
            Label41.Text = "Bene CONSEGNATO"

            ListBox1.Items.Add("I/12345678/0/")
            ' Here 160.65 − 10.65 + 5 × 10 + 100 = 300, the sum of the four 5/ lines (200 + 80 +
            ' 10 + 10). Cases 5, 6, 16 and 17 reuse these figures and also reach 300, either
            ' across several 5/ lines or in a single one.
            ListBox1.Items.Add("3/S/Prodotto ""A""//1/160.65/4/22///0/")
            ' The 4/ line comes straight after the line it reduces. Here 160.65 minus 10.65 leaves
            ' a round 150 for Prodotto A.
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Prodotto ""B""//5/10/1/4///0/")
            ListBox1.Items.Add("3/S/Prodotto ""C""//1/100/8/0/N4//0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/200////PC//")
            ListBox1.Items.Add("5/4/80////PE//")
            ListBox1.Items.Add("5/6/10////PC//")
            ' This fourth payment line, 5/2 NR/AL for 10, is what takes the payments to 300. It
            ' also needs Label44, which only the ten-line cases use.
            ListBox1.Items.Add("5/2/10////NR/AL/")

            ' Ten labels are filled here, through Label43 and Label44, following the fixed order
            ' given in case 1.
            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Prodotto ""A""//1/160.65/4/22///0/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Prodotto ""B""//5/10/1/4///0/"
            Label48.Text = " 3/S/Prodotto ""C""//1/100/8/0/N4//0/"
            Label47.Text = " U/"
            Label40.Text = " 5/1/200////PC//"
            Label42.Text = " 5/4/80////PE//"
            Label43.Text = " 5/6/10////PC//"
            Label44.Text = " 5/2/10////NR/AL/"

            ' Label43 and Label44 are made visible only in cases 4, 5 and 16, the three cases with
            ' ten list items.
            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True
            Label43.Visible = True
            Label44.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es3.png")
            PictureBox14.Image = immagine_caricata
            ' The box is resized to 248 × 335 here and stays that size until another branch runs.
            ' This is why every later case sets Height and Width again instead of relying on
            ' earlier values.
            PictureBox14.Height = 335
            PictureBox14.Width = 248
            PictureBox14.Top = 17
            PictureBox14.Left = 418
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 5 Then

            Label41.Text = "Servizi NON RISCOSSO"

            ListBox1.Items.Add("I/12345678/0/")
            ' Case 5 keeps case 4's amounts, but each 3/S line now uses the 14/22 fields and ends
            ' in 1 instead of 0. The 4/ line is the same as in case 4.
            ListBox1.Items.Add("3/S/Servizio ""A""//1/160.65/14/22///1/")
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Servizio ""B""//5/10/14/22///1/")
            ListBox1.Items.Add("3/S/Servizio ""C""//1/100/14/22///1/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/200////PC//")
            ListBox1.Items.Add("5/4/80////PE//")
            ListBox1.Items.Add("5/6/10////PC//")
            ' The first three payments match case 4. The last becomes 5/14 NR/SE for 10, the same
            ' 5/14 NR/SE form that case 19 uses for 100.
            ListBox1.Items.Add("5/14/10////NR/SE/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Servizio ""A""//1/160.65/14/22///1/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Servizio ""B""//5/10/14/22///1/"
            Label48.Text = " 3/S/Servizio ""C""//1/100/14/22///1/"
            Label47.Text = " U/"
            Label40.Text = " 5/1/200////PC//"
            Label42.Text = " 5/4/80////PE//"
            Label43.Text = " 5/6/10////PC//"
            Label44.Text = " 5/14/10////NR/SE/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True
            Label43.Visible = True
            Label44.Visible = True

            ' Case 5 reuses case 4's wider 248 × 335 box at Left 418 for the Es4 picture. These
            ' are the only two cases with this size.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es4.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 335
            PictureBox14.Width = 248
            PictureBox14.Top = 17
            PictureBox14.Left = 418
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 6 Then

            ' Case 6 keeps case 4's amounts but collects the whole total into one payment line, so
            ' its list is three items shorter.
            Label41.Text = "NON RISCOSSO Segue Fattura"

            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Bene ""A""//1/160.65/4/22///0/")
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ' Servizio B uses the 11/4 fields and ends in 1, while the Bene lines on either side
            ' end in 0. This puts a service line among goods lines in one receipt.
            ListBox1.Items.Add("3/S/Servizio ""B""//5/10/11/4///1/")
            ListBox1.Items.Add("3/S/Bene ""C""//1/100/8/0/N4//0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/16/300////NR/SF/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/160.65/4/22///0/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Servizio ""B""//5/10/11/4///1/"
            Label48.Text = " 3/S/Bene ""C""//1/100/8/0/N4//0/"
            Label47.Text = " U/"
            ' With only seven list items, the labels stop at Label40. Label42 to Label44 stay
            ' hidden from the reset.
            Label40.Text = " 5/16/300////NR/SF/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True

            ' Case 6 goes back to the 175 × 322 box at Left 483. Every case after 5 restores this
            ' size because case 4 or 5 may have widened the box on an earlier call.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es5.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 7 Then

            Label41.Text = "OMAGGIO"

            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Bene ""A""//1/160.65/4/22///0/")
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Servizio ""B""//5/10/11/4///1/")
            ' Prodotto C uses the 4/22 fields here, not the 8/0/N4 fields of cases 4 and 6. The
            ' 3/G line below repeats this line field for field.
            ListBox1.Items.Add("3/S/Prodotto ""C""//1/100/4/22///0/")
            ' The three 3/S lines total 300 (150 + 50 + 100), but the single payment line holds
            ' 200. The missing 100 matches the figure on this 3/G line.
            ListBox1.Items.Add("3/G/Omaggio ""C""//1/100/4/22///0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/200////PC//")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/160.65/4/22///0/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Servizio ""B""//5/10/11/4///1/"
            Label48.Text = " 3/S/Prodotto ""C""//1/100/4/22///0/"
            ' The 3/G line takes Label47, so U/ moves to Label40 and the single payment line ends
            ' up in Label42.
            Label47.Text = " 3/G/Omaggio ""C""//1/100/4/22///0/"
            Label40.Text = " U/"
            Label42.Text = " 5/1/200////PC//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es6.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 8 Then

            Label41.Text = "SCONTO A PAGARE"

            ListBox1.Items.Add("I/12345678/0/")
            ' These lines total 300.04 (160.69 − 10.65 + 5 × 10 + 100), while the cash line holds
            ' 300 and is followed by the 0.00 SP line.
            ListBox1.Items.Add("3/S/Bene ""A""//1/160.69/4/22///0/")
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Servizio ""B""//5/10/11/4///1/")
            ' Servizio C uses the 11/4 fields ending in 1. Cases 9, 10 and 16 repeat this exact
            ' line.
            ListBox1.Items.Add("3/S/Servizio ""C""//1/100/11/4///1/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/300////PC//")
            ' This line has the same 5/11 SP/SP form that cases 3 and 18 use with 22, here with a
            ' zero amount.
            ListBox1.Items.Add("5/11/0.00////SP/SP/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/160.69/4/22///0/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Servizio ""B""//5/10/11/4///1/"
            Label48.Text = " 3/S/Servizio ""C""//1/100/11/4///1/"
            Label47.Text = " U/"
            Label40.Text = " 5/1/300////PC//"
            ' Label42 mirrors the 5/11 SP/SP line and is the eighth and last label shown for this
            ' case.
            Label42.Text = " 5/11/0////SP/SP/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es7.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 9 Then

            Label41.Text = "Arrotondamento DL50/2017 - Difetto"

            ListBox1.Items.Add("I/12345678/0/")
            ' These figures total 300.02 (160.67 − 10.65 + 5 × 10 + 100) against a 5/1/0 line. The
            ' Eccesso case below differs only in 160.69 and 10.60, which gives 300.09, so the two
            ' rounding cases depend on exactly these cents.
            ListBox1.Items.Add("3/S/Bene ""A""//1/160.67/4/22///0/")
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Servizio ""B""//5/10/11/4///1/")
            ListBox1.Items.Add("3/S/Servizio ""C""//1/100/11/4///1/")
            ListBox1.Items.Add("U/")
            ' Compared with case 8, the sale lines differ only in Bene A (160.67 instead of
            ' 160.69). The two payment lines are replaced by a single 5/1/0 line.
            ListBox1.Items.Add("5/1/0////PC//")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/160.67/4/22///0/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Servizio ""B""//5/10/11/4///1/"
            Label48.Text = " 3/S/Servizio ""C""//1/100/11/4///1/"
            Label47.Text = " U/"
            Label40.Text = " 5/1/0////PC//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es8.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 10 Then

            Label41.Text = "Arrotondamento DL50/2017 - Eccesso"

            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Bene ""A""//1/160.69/4/22///0/")
            ' The discount of 10.60 instead of 10.65 is the second change from case 9. With Bene A
            ' at 160.69, this line leaves 150.09 for that item.
            ListBox1.Items.Add("4/10.60/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Servizio ""B""//5/10/11/4///1/")
            ListBox1.Items.Add("3/S/Servizio ""C""//1/100/11/4///1/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/0////PC//")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/160.69/4/22///0/"
            Label50.Text = " 4/10.60/Sconto//0/0/1/"
            Label49.Text = " 3/S/Servizio ""B""//5/10/11/4///1/"
            Label48.Text = " 3/S/Servizio ""C""//1/100/11/4///1/"
            Label47.Text = " U/"
            ' As in case 9, Label40 is the last label shown, because the list has seven items.
            Label40.Text = " 5/1/0////PC//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es9.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 11 Then

            Label41.Text = "BUONI MONOUSO"

            ListBox1.Items.Add("I/12345678/0/")
            ' The single sale of 122 is paid in full by the 5/1/122 line, so this case needs only
            ' four list items and four labels, ending at Label49.
            ListBox1.Items.Add("3/S/Buono Monouso ""A//1/122/4/22///0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/122////PC//")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Buono Monouso ""A//1/122/4/22///0/"
            Label50.Text = " U/"
            Label49.Text = " 5/1/122////PC//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True

            ' The picture for this case is Es14. The file names jump from Es9 in case 10 to Es14
            ' here.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es14.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 12 Then

            Label41.Text = "BUONO MONOUSO - Utilizzo"

            ListBox1.Items.Add("I/12345678/0/")
            ' This line repeats the 122 and 4/22 fields of case 11's voucher line, but under a
            ' product name.
            ListBox1.Items.Add("3/S/Prodotto ""A""//1/122/4/22///0/")
            ' The 3/M line repeats the 3/S line's figures (122) exactly, and the payment line is
            ' 5/1/0.
            ListBox1.Items.Add("3/M/Prodotto ""A""//1/122/4/22///0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/0////PC//")

            ' Five labels are filled here. Label48 holds the 5/1/0 line that closes the list.
            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Prodotto ""A""//1/122/4/22///0/"
            Label50.Text = " 3/M/Prodotto ""A""//1/122/4/22///0/"
            Label49.Text = " U/"
            Label48.Text = " 5/1/0////PC//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es15.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 13 Then

            ' Case 13 has the same four-line shape as case 11: I/, one 3/S line, U/ and one 5/
            ' line.
            Label41.Text = "BUONI MULTIUSO"

            ListBox1.Items.Add("I/12345678/0/")
            ' Unlike the voucher line in case 11 (4/22, paid with 5/1/122), this line uses the
            ' same 6/0/N2 fields as the deposit in case 3, and its payment line is 5/1/0.
            ListBox1.Items.Add("3/S/Buono Multi ""A""//1/122/6/0/N2//0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/0////PC//")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Buono Multi ""A""//1/122/6/0/N2//0/"
            Label50.Text = " U/"
            Label49.Text = " 5/1/0////PC//"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es16.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 14 Then

            Label41.Text = "BUONI MULTIUSO - Utilizzo"

            ListBox1.Items.Add("I/12345678/0/")
            ' Cases 14 and 15 share this sale line and differ only in the closing 5/ line (5/12
            ' SP/BM here, 5/13 NR/TKC there).
            ListBox1.Items.Add("3/S/Bene ""A""//1/122/4/22///0/")
            ListBox1.Items.Add("U/")
            ' The only payment line is 5/12 SP/BM with a zero amount. Unlike most cases, no 5/1
            ' line follows it.
            ListBox1.Items.Add("5/12/0////SP/BM/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/122/4/22///0/"
            Label50.Text = " U/"
            Label49.Text = " 5/12/0////SP/BM/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es17.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 15 Then

            Label41.Text = "BUONI MULTIUSO - Celiachia"

            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Bene ""A""//1/122/4/22///0/")
            ListBox1.Items.Add("U/")
            ' The 5/13 NR/TKC line with a zero amount is the only difference from case 14's list
            ' and labels.
            ListBox1.Items.Add("5/13/0////NR/TKC/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/122/4/22///0/"
            Label50.Text = " U/"
            Label49.Text = " 5/13/0////NR/TKC/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True

            ' This case loads Es18. The same 175 × 322 box at Left 483 is used as in cases 14 and
            ' 16.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es18.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 16 Then

            Label41.Text = "TICKET RESTAURANT"

            ListBox1.Items.Add("I/12345678/0/")
            ' The sale lines match case 8's except that Bene A is 160.65, so the sale total is a
            ' round 300 instead of 300.04.
            ListBox1.Items.Add("3/S/Bene ""A""//1/160.65/4/22///0/")
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Servizio ""B""//5/10/11/4///1/")
            ListBox1.Items.Add("3/S/Servizio ""C""//1/100/11/4///1/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/200////PC//")
            ListBox1.Items.Add("5/4/80////PE//")
            ListBox1.Items.Add("5/6/10////PC//")
            ' The first three payments copy case 4's. Its 5/2 NR/AL line is replaced by 5/3 NR/TKT
            ' for the same 10, which keeps the total at 300.
            ListBox1.Items.Add("5/3/10////NR/TKT/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/160.65/4/22///0/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Servizio ""B""//5/10/11/4///1/"
            Label48.Text = " 3/S/Servizio ""C""//1/100/11/4///1/"
            Label47.Text = " U/"
            Label40.Text = " 5/1/200////PC//"
            Label42.Text = " 5/4/80////PE//"
            Label43.Text = " 5/6/10////PC//"
            Label44.Text = " 5/3/10////NR/TKT/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            Label40.Visible = True
            Label42.Visible = True
            Label43.Visible = True
            Label44.Visible = True

            ' Although case 16 fills ten labels like cases 4 and 5, its Es20 picture uses the
            ' narrower 175 × 322 box at Left 483.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es20.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 17 Then

            Label41.Text = "NON RISCOSSO DCR a SSN"

            ListBox1.Items.Add("I/12345678/0/")
            ' The sale lines are case 4's. A single 5/17 NR/SS line then carries all 300, just as
            ' the 5/16 line does in case 6.
            ListBox1.Items.Add("3/S/Bene ""A""//1/160.65/4/22///0/")
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("3/S/Bene ""B""//5/10/1/4///0/")
            ListBox1.Items.Add("3/S/Bene ""C""//1/100/8/0/N4//0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/17/300////NR/SS/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Bene ""A""//1/160.65/4/22///0/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " 3/S/Bene ""B""//5/10/1/4///0/"
            Label48.Text = " 3/S/Bene ""C""//1/100/8/0/N4//0/"
            Label47.Text = " U/"
            Label40.Text = " 5/17/300////NR/SS/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True
            ' Seven labels are shown, ending at Label40, the same count as case 6, which has the
            ' same list shape.
            Label40.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es22.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 18 Then

            Label41.Text = "LOTTERIA - Sconto a Pagare"

            ' The 122 is split between the 5/1 line (100) and the 5/11 SP line (22).
            ListBox1.Items.Add("I/12345678/0/")
            ListBox1.Items.Add("3/S/Prodotto ""A""//1/122/4/22///0/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/100////PC//")
            ListBox1.Items.Add("5/11/22////SP/SP/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Prodotto ""A""//1/122/4/22///0/"
            Label50.Text = " U/"
            Label49.Text = " 5/1/100////PC//"
            ' Label48 mirrors the 5/11 SP/SP line. It is the fifth and last label shown for this
            ' case.
            Label48.Text = " 5/11/22////SP/SP/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True

            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es23.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            Button19.Enabled = True
            Button19.Visible = True
            Button20.Enabled = True
            Button20.Visible = True

        ElseIf ItemScontrino = 19 Then

            Label41.Text = "Reso prestazione Servizi-Acconto/Saldo"

            ListBox1.Items.Add("I/12345678/0/")
            ' Here 160.65 − 10.65 = 150, which is split across the 5/1 line (50) and the 5/14 NR
            ' line (100).
            ListBox1.Items.Add("3/S/Servizio ""A""//1/160.65/14/22///1/")
            ' Only one sale line and its 4/ line come before U/, so the list has six items and the
            ' labels stop at Label47.
            ListBox1.Items.Add("4/10.65/Sconto//0/0/1/")
            ListBox1.Items.Add("U/")
            ListBox1.Items.Add("5/1/50////PC//")
            ListBox1.Items.Add("5/14/100////NR/SE/")

            Label52.Text = " I/12345678/0/"
            Label51.Text = " 3/S/Servizio ""A""//1/160.65/14/22///1/"
            Label50.Text = " 4/10.65/Sconto//0/0/1/"
            Label49.Text = " U/"
            Label48.Text = " 5/1/50////PC//"
            Label47.Text = " 5/14/100////NR/SE/"

            Label52.Visible = True
            Label51.Visible = True
            Label50.Visible = True
            Label49.Visible = True
            Label48.Visible = True
            Label47.Visible = True

            ' Case 19 loads Es24 into the standard 175 × 322 box at Left 483, the last size set in
            ' the chain.
            Dim immagine_caricata As System.Drawing.Image = System.Drawing.Image.FromFile(AppPath + "/ICONE/Es24.png")
            PictureBox14.Image = immagine_caricata
            PictureBox14.Height = 322
            PictureBox14.Width = 175
            PictureBox14.Top = 17
            PictureBox14.Left = 483
            PictureBox14.Enabled = True
            PictureBox14.Visible = True

            ' This is the only case that shows Button20 without Button19. Button19 stays disabled
            ' and hidden from the reset at the top.
            Button20.Enabled = True
            Button20.Visible = True

        End If

    End Sub

End Class
