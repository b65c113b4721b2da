<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UsoComeECR
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New Panel()
        Me.Label1 = New Label()
        Me.Label2 = New Label()
        Me.Label223 = New Label()
        Me.Label327 = New Label()
        Me.PictureBox4 = New PictureBox()
        Me.PictureBox2 = New PictureBox()
        Me.Button4 = New Button()
        Me.Button5 = New Button()
        Me.Button7 = New Button()
        Me.Button14 = New Button()
        Me.Button15 = New Button()
        Me.Button20 = New Button()
        Me.Button9 = New Button()
        Me.Button8 = New Button()
        Me.Button12 = New Button()
        Me.Button13 = New Button()
        Me.Button11 = New Button()
        Me.Button18 = New Button()
        Me.Button10 = New Button()
        Me.Panel3 = New Panel()
        Me.Panel6 = New Panel()
        Me.Button26 = New Button()
        Me.Button27 = New Button()
        Me.Button28 = New Button()
        Me.Button29 = New Button()
        Me.Button30 = New Button()
        Me.Button31 = New Button()
        Me.Button32 = New Button()
        Me.Button33 = New Button()
        Me.Button34 = New Button()
        Me.Button35 = New Button()
        Me.Button36 = New Button()
        Me.Button37 = New Button()
        Me.Button38 = New Button()
        Me.Button39 = New Button()
        Me.Button40 = New Button()
        Me.Button41 = New Button()
        Me.Button42 = New Button()
        Me.Button43 = New Button()
        Me.Button44 = New Button()
        Me.Button45 = New Button()
        Me.Button46 = New Button()
        Me.Button47 = New Button()
        Me.Button48 = New Button()
        Me.Button49 = New Button()
        Me.Button50 = New Button()
        Me.Button51 = New Button()
        Me.Button52 = New Button()
        Me.Button53 = New Button()
        Me.Button54 = New Button()
        Me.Button55 = New Button()
        Me.Button56 = New Button()
        Me.Button57 = New Button()
        Me.Button58 = New Button()
        Me.Button59 = New Button()
        Me.Button60 = New Button()
        Me.Button61 = New Button()
        Me.Button62 = New Button()
        Me.Button63 = New Button()
        Me.Button64 = New Button()
        Me.Button69 = New Button()
        Me.Button70 = New Button()
        Me.Button72 = New Button()
        Me.Button73 = New Button()
        Me.Button74 = New Button()
        Me.Button75 = New Button()
        Me.Button76 = New Button()
        Me.PictureBox48 = New PictureBox()
        Me.PictureBox49 = New PictureBox()
        Me.PictureBox50 = New PictureBox()
        Me.PictureBox51 = New PictureBox()
        Me.PictureBox52 = New PictureBox()
        Me.PictureBox53 = New PictureBox()
        Me.PictureBox54 = New PictureBox()
        Me.PictureBox55 = New PictureBox()
        Me.PictureBox56 = New PictureBox()
        Me.PictureBox57 = New PictureBox()
        Me.PictureBox58 = New PictureBox()
        Me.PictureBox59 = New PictureBox()
        Me.PictureBox60 = New PictureBox()
        Me.PictureBox61 = New PictureBox()
        Me.PictureBox62 = New PictureBox()
        Me.PictureBox63 = New PictureBox()
        Me.PictureBox64 = New PictureBox()
        Me.PictureBox65 = New PictureBox()
        Me.PictureBox66 = New PictureBox()
        Me.PictureBox67 = New PictureBox()
        Me.PictureBox68 = New PictureBox()
        Me.PictureBox69 = New PictureBox()
        Me.PictureBox70 = New PictureBox()
        Me.PictureBox71 = New PictureBox()
        Me.PictureBox72 = New PictureBox()
        Me.PictureBox73 = New PictureBox()
        Me.PictureBox74 = New PictureBox()
        Me.PictureBox75 = New PictureBox()
        Me.PictureBox76 = New PictureBox()
        Me.PictureBox77 = New PictureBox()
        Me.PictureBox78 = New PictureBox()
        Me.PictureBox79 = New PictureBox()
        Me.PictureBox80 = New PictureBox()
        Me.PictureBox81 = New PictureBox()
        Me.PictureBox82 = New PictureBox()
        Me.PictureBox83 = New PictureBox()
        Me.PictureBox84 = New PictureBox()
        Me.PictureBox85 = New PictureBox()
        Me.PictureBox86 = New PictureBox()
        Me.PictureBox14 = New PictureBox()
        Me.PictureBox15 = New PictureBox()
        Me.PictureBox16 = New PictureBox()
        Me.PictureBox17 = New PictureBox()
        Me.PictureBox18 = New PictureBox()
        Me.PictureBox19 = New PictureBox()
        Me.PictureBox20 = New PictureBox()
        Me.PictureBox21 = New PictureBox()
        Me.PictureBox22 = New PictureBox()
        Me.PictureBox23 = New PictureBox()
        Me.PictureBox24 = New PictureBox()
        Me.PictureBox25 = New PictureBox()
        Me.PictureBox26 = New PictureBox()
        Me.PictureBox27 = New PictureBox()
        Me.PictureBox28 = New PictureBox()
        Me.PictureBox29 = New PictureBox()
        Me.PictureBox30 = New PictureBox()
        Me.PictureBox31 = New PictureBox()
        Me.PictureBox32 = New PictureBox()
        Me.PictureBox33 = New PictureBox()
        Me.PictureBox34 = New PictureBox()
        Me.PictureBox35 = New PictureBox()
        Me.PictureBox36 = New PictureBox()
        Me.PictureBox37 = New PictureBox()
        Me.PictureBox38 = New PictureBox()
        Me.PictureBox39 = New PictureBox()
        Me.PictureBox40 = New PictureBox()
        Me.PictureBox41 = New PictureBox()
        Me.PictureBox42 = New PictureBox()
        Me.PictureBox43 = New PictureBox()
        Me.PictureBox90 = New PictureBox()
        Me.PictureBox91 = New PictureBox()
        Me.PictureBox92 = New PictureBox()
        Me.PictureBox93 = New PictureBox()
        Me.PictureBox94 = New PictureBox()
        Me.PictureBox95 = New PictureBox()
        Me.PictureBox96 = New PictureBox()
        Me.PictureBox97 = New PictureBox()
        Me.PictureBox98 = New PictureBox()
        Me.PictureBox99 = New PictureBox()
        Me.PictureBox100 = New PictureBox()
        Me.PictureBox101 = New PictureBox()
        Me.PictureBox102 = New PictureBox()
        Me.PictureBox103 = New PictureBox()
        Me.PictureBox104 = New PictureBox()
        Me.PictureBox105 = New PictureBox()
        Me.PictureBox106 = New PictureBox()
        Me.PictureBox107 = New PictureBox()
        Me.PictureBox108 = New PictureBox()
        Me.PictureBox109 = New PictureBox()
        Me.PictureBox110 = New PictureBox()
        Me.PictureBox111 = New PictureBox()
        Me.PictureBox112 = New PictureBox()
        Me.PictureBox113 = New PictureBox()
        Me.PictureBox114 = New PictureBox()
        Me.PictureBox115 = New PictureBox()
        Me.PictureBox116 = New PictureBox()
        Me.PictureBox117 = New PictureBox()
        Me.PictureBox118 = New PictureBox()
        Me.PictureBox119 = New PictureBox()
        Me.PictureBox120 = New PictureBox()
        Me.PictureBox121 = New PictureBox()
        Me.PictureBox122 = New PictureBox()
        Me.PictureBox123 = New PictureBox()
        Me.Panel7 = New Panel()
        Me.Label29 = New Label()
        Me.Label4 = New Label()
        Me.Label3 = New Label()
        Me.TextBox1 = New TextBox()
        Me.Button16 = New Button()
        Me.Panel2 = New Panel()
        Me.Label5 = New Label()
        Me.RadioButton1 = New RadioButton()
        Me.RadioButton2 = New RadioButton()
        Me.RadioButton3 = New RadioButton()
        Me.RadioButton4 = New RadioButton()
        Me.Label6 = New Label()
        Me.DateTimePicker2 = New DateTimePicker()
        Me.Label7 = New Label()
        Me.TextBox5 = New TextBox()
        Me.Label8 = New Label()
        Me.TextBox4 = New TextBox()
        Me.Label9 = New Label()
        Me.TextBox6 = New TextBox()
        Me.Label10 = New Label()
        Me.TextBox17 = New TextBox()
        Me.Label11 = New Label()
        Me.Label12 = New Label()
        Me.Label13 = New Label()
        Me.TextBox16 = New TextBox()
        Me.TextBox9 = New TextBox()
        Me.Label14 = New Label()
        Me.TextBox15 = New TextBox()
        Me.TextBox10 = New TextBox()
        Me.Label15 = New Label()
        Me.TextBox14 = New TextBox()
        Me.TextBox11 = New TextBox()
        Me.Label16 = New Label()
        Me.TextBox7 = New TextBox()
        Me.TextBox12 = New TextBox()
        Me.Label17 = New Label()
        Me.TextBox8 = New TextBox()
        Me.TextBox13 = New TextBox()
        Me.ComboBox1 = New ComboBox()
        Me.CheckBox1 = New CheckBox()
        Me.TextBox2 = New TextBox()
        Me.CheckBox2 = New CheckBox()
        Me.TextBox3 = New TextBox()
        Me.Button19 = New Button()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label223)
        Me.Panel1.Controls.Add(Me.Label327)
        Me.Panel1.Controls.Add(Me.PictureBox4)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.BorderStyle = BorderStyle.FixedSingle
        Me.Panel1.Location = New Point(1, 2)
        Me.Panel1.Size = New Size(1014, 57)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New Point(8, 4)
        Me.Label1.Text = "Modello stampante:"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New Point(8, 22)
        Me.Label2.Text = "SN:"
        Me.Label223.AutoSize = True
        Me.Label223.Location = New Point(344, 4)
        Me.Label223.Text = "Versione FW: "
        Me.Label327.AutoSize = True
        Me.Label327.Location = New Point(344, 22)
        Me.Label327.Text = ""
        Me.PictureBox4.BackColor = Color.SteelBlue
        Me.PictureBox4.Cursor = Cursors.Hand
        Me.PictureBox4.Location = New Point(907, 4)
        Me.PictureBox4.Size = New Size(48, 48)
        Me.PictureBox2.BackColor = Color.Firebrick
        Me.PictureBox2.Cursor = Cursors.Hand
        Me.PictureBox2.Location = New Point(960, 4)
        Me.PictureBox2.Size = New Size(48, 48)
        Me.Button4.Location = New Point(5, 66)
        Me.Button4.Size = New Size(190, 40)
        Me.Button4.Text = "Chiusura Giornaliera"
        Me.Button5.Location = New Point(5, 112)
        Me.Button5.Size = New Size(190, 40)
        Me.Button5.Text = "Totali Venduto"
        Me.Button7.Location = New Point(5, 158)
        Me.Button7.Size = New Size(190, 40)
        Me.Button7.Text = "  Tastiera"
        Me.Button14.Location = New Point(5, 204)
        Me.Button14.Size = New Size(190, 40)
        Me.Button14.Text = "Reso Merce"
        Me.Button15.Location = New Point(5, 250)
        Me.Button15.Size = New Size(190, 40)
        Me.Button15.Text = "Annullo"
        Me.Button20.Location = New Point(5, 296)
        Me.Button20.Size = New Size(190, 40)
        Me.Button20.Text = "Lotteria Scontrini"
        Me.Button9.Location = New Point(5, 342)
        Me.Button9.Size = New Size(190, 40)
        Me.Button9.Text = "ANNULLO su tasto PREZZO PLU"
        Me.Button8.Location = New Point(5, 388)
        Me.Button8.Size = New Size(190, 40)
        Me.Button8.Text = "RESO MERCE su tasto FATTURA"
        Me.Button12.Location = New Point(5, 434)
        Me.Button12.Size = New Size(190, 40)
        Me.Button12.Text = "RESO MERCE su tasto RESO MERCE"
        Me.Button13.Location = New Point(5, 480)
        Me.Button13.Size = New Size(190, 40)
        Me.Button13.Text = "ANNULLO su tasto ANNUL."
        Me.Button11.Location = New Point(5, 526)
        Me.Button11.Size = New Size(190, 40)
        Me.Button11.Text = "Ripristino tasti FATTURA e PREZZO PLU"
        Me.Button18.Location = New Point(5, 572)
        Me.Button18.Size = New Size(190, 40)
        Me.Button18.Text = "Chiudi Pannello"
        Me.Button10.Location = New Point(5, 618)
        Me.Button10.Size = New Size(190, 40)
        Me.Button10.Text = "Esci"
        Me.Panel3.Controls.Add(Me.Button26)
        Me.Panel3.Controls.Add(Me.Button27)
        Me.Panel3.Controls.Add(Me.Button28)
        Me.Panel3.Controls.Add(Me.Button29)
        Me.Panel3.Controls.Add(Me.Button30)
        Me.Panel3.Controls.Add(Me.Button31)
        Me.Panel3.Controls.Add(Me.Button32)
        Me.Panel3.Controls.Add(Me.Button33)
        Me.Panel3.Controls.Add(Me.Button34)
        Me.Panel3.Controls.Add(Me.Button35)
        Me.Panel3.Controls.Add(Me.Button36)
        Me.Panel3.Controls.Add(Me.Button37)
        Me.Panel3.Controls.Add(Me.Button38)
        Me.Panel3.Controls.Add(Me.Button39)
        Me.Panel3.Controls.Add(Me.Button40)
        Me.Panel3.Controls.Add(Me.Button41)
        Me.Panel3.Controls.Add(Me.Button42)
        Me.Panel3.Controls.Add(Me.Button43)
        Me.Panel3.Controls.Add(Me.Button44)
        Me.Panel3.Controls.Add(Me.Button45)
        Me.Panel3.Controls.Add(Me.Button46)
        Me.Panel3.Controls.Add(Me.Button47)
        Me.Panel3.Controls.Add(Me.Button48)
        Me.Panel3.Controls.Add(Me.Button49)
        Me.Panel3.Controls.Add(Me.Button50)
        Me.Panel3.Controls.Add(Me.Button51)
        Me.Panel3.Controls.Add(Me.Button52)
        Me.Panel3.Controls.Add(Me.Button53)
        Me.Panel3.Controls.Add(Me.Button54)
        Me.Panel3.Controls.Add(Me.Button55)
        Me.Panel3.Controls.Add(Me.Button56)
        Me.Panel3.Controls.Add(Me.Button57)
        Me.Panel3.Controls.Add(Me.Button58)
        Me.Panel3.Controls.Add(Me.Button59)
        Me.Panel3.Controls.Add(Me.Button60)
        Me.Panel3.Controls.Add(Me.Button61)
        Me.Panel3.Controls.Add(Me.Button62)
        Me.Panel3.Controls.Add(Me.Button63)
        Me.Panel3.Controls.Add(Me.Button64)
        Me.Panel3.Controls.Add(Me.Button69)
        Me.Panel3.Controls.Add(Me.Button70)
        Me.Panel3.Controls.Add(Me.Button72)
        Me.Panel3.Controls.Add(Me.Button73)
        Me.Panel3.Controls.Add(Me.Button74)
        Me.Panel3.Controls.Add(Me.Button75)
        Me.Panel3.Controls.Add(Me.Button76)
        Me.Panel3.Controls.Add(Me.PictureBox48)
        Me.Panel3.Controls.Add(Me.PictureBox49)
        Me.Panel3.Controls.Add(Me.PictureBox50)
        Me.Panel3.Controls.Add(Me.PictureBox51)
        Me.Panel3.Controls.Add(Me.PictureBox52)
        Me.Panel3.Controls.Add(Me.PictureBox53)
        Me.Panel3.Controls.Add(Me.PictureBox54)
        Me.Panel3.Controls.Add(Me.PictureBox55)
        Me.Panel3.Controls.Add(Me.PictureBox56)
        Me.Panel3.Controls.Add(Me.PictureBox57)
        Me.Panel3.Controls.Add(Me.PictureBox58)
        Me.Panel3.Controls.Add(Me.PictureBox59)
        Me.Panel3.Controls.Add(Me.PictureBox60)
        Me.Panel3.Controls.Add(Me.PictureBox61)
        Me.Panel3.Controls.Add(Me.PictureBox62)
        Me.Panel3.Controls.Add(Me.PictureBox63)
        Me.Panel3.Controls.Add(Me.PictureBox64)
        Me.Panel3.Controls.Add(Me.PictureBox65)
        Me.Panel3.Controls.Add(Me.PictureBox66)
        Me.Panel3.Controls.Add(Me.PictureBox67)
        Me.Panel3.Controls.Add(Me.PictureBox68)
        Me.Panel3.Controls.Add(Me.PictureBox69)
        Me.Panel3.Controls.Add(Me.PictureBox70)
        Me.Panel3.Controls.Add(Me.PictureBox71)
        Me.Panel3.Controls.Add(Me.PictureBox72)
        Me.Panel3.Controls.Add(Me.PictureBox73)
        Me.Panel3.Controls.Add(Me.PictureBox74)
        Me.Panel3.Controls.Add(Me.PictureBox75)
        Me.Panel3.Controls.Add(Me.PictureBox76)
        Me.Panel3.Controls.Add(Me.PictureBox77)
        Me.Panel3.Controls.Add(Me.PictureBox78)
        Me.Panel3.Controls.Add(Me.PictureBox79)
        Me.Panel3.Controls.Add(Me.PictureBox80)
        Me.Panel3.Controls.Add(Me.PictureBox81)
        Me.Panel3.Controls.Add(Me.PictureBox82)
        Me.Panel3.Controls.Add(Me.PictureBox83)
        Me.Panel3.Controls.Add(Me.PictureBox84)
        Me.Panel3.Controls.Add(Me.PictureBox85)
        Me.Panel3.Controls.Add(Me.PictureBox86)
        Me.Panel3.Location = New Point(200, 66)
        Me.Panel3.Size = New Size(810, 600)
        Me.Panel3.Visible = False
        Me.Panel6.Controls.Add(Me.PictureBox14)
        Me.Panel6.Controls.Add(Me.PictureBox15)
        Me.Panel6.Controls.Add(Me.PictureBox16)
        Me.Panel6.Controls.Add(Me.PictureBox17)
        Me.Panel6.Controls.Add(Me.PictureBox18)
        Me.Panel6.Controls.Add(Me.PictureBox19)
        Me.Panel6.Controls.Add(Me.PictureBox20)
        Me.Panel6.Controls.Add(Me.PictureBox21)
        Me.Panel6.Controls.Add(Me.PictureBox22)
        Me.Panel6.Controls.Add(Me.PictureBox23)
        Me.Panel6.Controls.Add(Me.PictureBox24)
        Me.Panel6.Controls.Add(Me.PictureBox25)
        Me.Panel6.Controls.Add(Me.PictureBox26)
        Me.Panel6.Controls.Add(Me.PictureBox27)
        Me.Panel6.Controls.Add(Me.PictureBox28)
        Me.Panel6.Controls.Add(Me.PictureBox29)
        Me.Panel6.Controls.Add(Me.PictureBox30)
        Me.Panel6.Controls.Add(Me.PictureBox31)
        Me.Panel6.Controls.Add(Me.PictureBox32)
        Me.Panel6.Controls.Add(Me.PictureBox33)
        Me.Panel6.Controls.Add(Me.PictureBox34)
        Me.Panel6.Controls.Add(Me.PictureBox35)
        Me.Panel6.Controls.Add(Me.PictureBox36)
        Me.Panel6.Controls.Add(Me.PictureBox37)
        Me.Panel6.Controls.Add(Me.PictureBox38)
        Me.Panel6.Controls.Add(Me.PictureBox39)
        Me.Panel6.Controls.Add(Me.PictureBox40)
        Me.Panel6.Controls.Add(Me.PictureBox41)
        Me.Panel6.Controls.Add(Me.PictureBox42)
        Me.Panel6.Controls.Add(Me.PictureBox43)
        Me.Panel6.Controls.Add(Me.PictureBox90)
        Me.Panel6.Controls.Add(Me.PictureBox91)
        Me.Panel6.Controls.Add(Me.PictureBox92)
        Me.Panel6.Controls.Add(Me.PictureBox93)
        Me.Panel6.Controls.Add(Me.PictureBox94)
        Me.Panel6.Controls.Add(Me.PictureBox95)
        Me.Panel6.Controls.Add(Me.PictureBox96)
        Me.Panel6.Controls.Add(Me.PictureBox97)
        Me.Panel6.Controls.Add(Me.PictureBox98)
        Me.Panel6.Controls.Add(Me.PictureBox99)
        Me.Panel6.Controls.Add(Me.PictureBox100)
        Me.Panel6.Controls.Add(Me.PictureBox101)
        Me.Panel6.Controls.Add(Me.PictureBox102)
        Me.Panel6.Controls.Add(Me.PictureBox103)
        Me.Panel6.Controls.Add(Me.PictureBox104)
        Me.Panel6.Controls.Add(Me.PictureBox105)
        Me.Panel6.Controls.Add(Me.PictureBox106)
        Me.Panel6.Controls.Add(Me.PictureBox107)
        Me.Panel6.Controls.Add(Me.PictureBox108)
        Me.Panel6.Controls.Add(Me.PictureBox109)
        Me.Panel6.Controls.Add(Me.PictureBox110)
        Me.Panel6.Controls.Add(Me.PictureBox111)
        Me.Panel6.Controls.Add(Me.PictureBox112)
        Me.Panel6.Controls.Add(Me.PictureBox113)
        Me.Panel6.Controls.Add(Me.PictureBox114)
        Me.Panel6.Controls.Add(Me.PictureBox115)
        Me.Panel6.Controls.Add(Me.PictureBox116)
        Me.Panel6.Controls.Add(Me.PictureBox117)
        Me.Panel6.Controls.Add(Me.PictureBox118)
        Me.Panel6.Controls.Add(Me.PictureBox119)
        Me.Panel6.Controls.Add(Me.PictureBox120)
        Me.Panel6.Controls.Add(Me.PictureBox121)
        Me.Panel6.Controls.Add(Me.PictureBox122)
        Me.Panel6.Controls.Add(Me.PictureBox123)
        Me.Panel6.Location = New Point(200, 66)
        Me.Panel6.Size = New Size(810, 600)
        Me.Panel6.Visible = False
        Me.Button26.Location = New Point(5, 5)
        Me.Button26.Size = New Size(75, 35)
        Me.Button26.Text = "26"
        Me.Button27.Location = New Point(85, 5)
        Me.Button27.Size = New Size(75, 35)
        Me.Button27.Text = "27"
        Me.Button28.Location = New Point(165, 5)
        Me.Button28.Size = New Size(75, 35)
        Me.Button28.Text = "28"
        Me.Button29.Location = New Point(245, 5)
        Me.Button29.Size = New Size(75, 35)
        Me.Button29.Text = "29"
        Me.Button30.Location = New Point(325, 5)
        Me.Button30.Size = New Size(75, 35)
        Me.Button30.Text = "30"
        Me.Button31.Location = New Point(405, 5)
        Me.Button31.Size = New Size(75, 35)
        Me.Button31.Text = "31"
        Me.Button32.Location = New Point(485, 5)
        Me.Button32.Size = New Size(75, 35)
        Me.Button32.Text = "32"
        Me.Button33.Location = New Point(565, 5)
        Me.Button33.Size = New Size(75, 35)
        Me.Button33.Text = "33"
        Me.Button34.Location = New Point(645, 5)
        Me.Button34.Size = New Size(75, 35)
        Me.Button34.Text = "34"
        Me.Button35.Location = New Point(725, 5)
        Me.Button35.Size = New Size(75, 35)
        Me.Button35.Text = "35"
        Me.Button36.Location = New Point(5, 45)
        Me.Button36.Size = New Size(75, 35)
        Me.Button36.Text = "36"
        Me.Button37.Location = New Point(85, 45)
        Me.Button37.Size = New Size(75, 35)
        Me.Button37.Text = "37"
        Me.Button38.Location = New Point(165, 45)
        Me.Button38.Size = New Size(75, 35)
        Me.Button38.Text = "38"
        Me.Button39.Location = New Point(245, 45)
        Me.Button39.Size = New Size(75, 35)
        Me.Button39.Text = "39"
        Me.Button40.Location = New Point(325, 45)
        Me.Button40.Size = New Size(75, 35)
        Me.Button40.Text = "40"
        Me.Button41.Location = New Point(405, 45)
        Me.Button41.Size = New Size(75, 35)
        Me.Button41.Text = "41"
        Me.Button42.Location = New Point(485, 45)
        Me.Button42.Size = New Size(75, 35)
        Me.Button42.Text = "42"
        Me.Button43.Location = New Point(565, 45)
        Me.Button43.Size = New Size(75, 35)
        Me.Button43.Text = "43"
        Me.Button44.Location = New Point(645, 45)
        Me.Button44.Size = New Size(75, 35)
        Me.Button44.Text = "44"
        Me.Button45.Location = New Point(725, 45)
        Me.Button45.Size = New Size(75, 35)
        Me.Button45.Text = "45"
        Me.Button46.Location = New Point(5, 85)
        Me.Button46.Size = New Size(75, 35)
        Me.Button46.Text = "46"
        Me.Button47.Location = New Point(85, 85)
        Me.Button47.Size = New Size(75, 35)
        Me.Button47.Text = "47"
        Me.Button48.Location = New Point(165, 85)
        Me.Button48.Size = New Size(75, 35)
        Me.Button48.Text = "48"
        Me.Button49.Location = New Point(245, 85)
        Me.Button49.Size = New Size(75, 35)
        Me.Button49.Text = "49"
        Me.Button50.Location = New Point(325, 85)
        Me.Button50.Size = New Size(75, 35)
        Me.Button50.Text = "50"
        Me.Button51.Location = New Point(405, 85)
        Me.Button51.Size = New Size(75, 35)
        Me.Button51.Text = "51"
        Me.Button52.Location = New Point(485, 85)
        Me.Button52.Size = New Size(75, 35)
        Me.Button52.Text = "52"
        Me.Button53.Location = New Point(565, 85)
        Me.Button53.Size = New Size(75, 35)
        Me.Button53.Text = "53"
        Me.Button54.Location = New Point(645, 85)
        Me.Button54.Size = New Size(75, 35)
        Me.Button54.Text = "54"
        Me.Button55.Location = New Point(725, 85)
        Me.Button55.Size = New Size(75, 35)
        Me.Button55.Text = "55"
        Me.Button56.Location = New Point(5, 125)
        Me.Button56.Size = New Size(75, 35)
        Me.Button56.Text = "56"
        Me.Button57.Location = New Point(85, 125)
        Me.Button57.Size = New Size(75, 35)
        Me.Button57.Text = "57"
        Me.Button58.Location = New Point(165, 125)
        Me.Button58.Size = New Size(75, 35)
        Me.Button58.Text = "58"
        Me.Button59.Location = New Point(245, 125)
        Me.Button59.Size = New Size(75, 35)
        Me.Button59.Text = "59"
        Me.Button60.Location = New Point(325, 125)
        Me.Button60.Size = New Size(75, 35)
        Me.Button60.Text = "60"
        Me.Button61.Location = New Point(405, 125)
        Me.Button61.Size = New Size(75, 35)
        Me.Button61.Text = "61"
        Me.Button62.Location = New Point(485, 125)
        Me.Button62.Size = New Size(75, 35)
        Me.Button62.Text = "62"
        Me.Button63.Location = New Point(565, 125)
        Me.Button63.Size = New Size(75, 35)
        Me.Button63.Text = "63"
        Me.Button64.Location = New Point(645, 125)
        Me.Button64.Size = New Size(75, 35)
        Me.Button64.Text = "64"
        Me.Button69.Location = New Point(725, 125)
        Me.Button69.Size = New Size(75, 35)
        Me.Button69.Text = "69"
        Me.Button70.Location = New Point(5, 165)
        Me.Button70.Size = New Size(75, 35)
        Me.Button70.Text = "70"
        Me.Button72.Location = New Point(85, 165)
        Me.Button72.Size = New Size(75, 35)
        Me.Button72.Text = "72"
        Me.Button73.Location = New Point(165, 165)
        Me.Button73.Size = New Size(75, 35)
        Me.Button73.Text = "73"
        Me.Button74.Location = New Point(245, 165)
        Me.Button74.Size = New Size(75, 35)
        Me.Button74.Text = "74"
        Me.Button75.Location = New Point(325, 165)
        Me.Button75.Size = New Size(75, 35)
        Me.Button75.Text = "75"
        Me.Button76.Location = New Point(405, 165)
        Me.Button76.Size = New Size(75, 35)
        Me.Button76.Text = "76"
        Me.PictureBox48.BackColor = Color.LightSteelBlue
        Me.PictureBox48.Location = New Point(5, 215)
        Me.PictureBox48.Size = New Size(75, 35)
        Me.PictureBox49.BackColor = Color.LightSteelBlue
        Me.PictureBox49.Location = New Point(85, 215)
        Me.PictureBox49.Size = New Size(75, 35)
        Me.PictureBox50.BackColor = Color.LightSteelBlue
        Me.PictureBox50.Location = New Point(165, 215)
        Me.PictureBox50.Size = New Size(75, 35)
        Me.PictureBox51.BackColor = Color.LightSteelBlue
        Me.PictureBox51.Location = New Point(245, 215)
        Me.PictureBox51.Size = New Size(75, 35)
        Me.PictureBox52.BackColor = Color.LightSteelBlue
        Me.PictureBox52.Location = New Point(325, 215)
        Me.PictureBox52.Size = New Size(75, 35)
        Me.PictureBox53.BackColor = Color.LightSteelBlue
        Me.PictureBox53.Location = New Point(405, 215)
        Me.PictureBox53.Size = New Size(75, 35)
        Me.PictureBox54.BackColor = Color.LightSteelBlue
        Me.PictureBox54.Location = New Point(485, 215)
        Me.PictureBox54.Size = New Size(75, 35)
        Me.PictureBox55.BackColor = Color.LightSteelBlue
        Me.PictureBox55.Location = New Point(565, 215)
        Me.PictureBox55.Size = New Size(75, 35)
        Me.PictureBox56.BackColor = Color.LightSteelBlue
        Me.PictureBox56.Location = New Point(645, 215)
        Me.PictureBox56.Size = New Size(75, 35)
        Me.PictureBox57.BackColor = Color.LightSteelBlue
        Me.PictureBox57.Location = New Point(725, 215)
        Me.PictureBox57.Size = New Size(75, 35)
        Me.PictureBox58.BackColor = Color.LightSteelBlue
        Me.PictureBox58.Location = New Point(5, 255)
        Me.PictureBox58.Size = New Size(75, 35)
        Me.PictureBox59.BackColor = Color.LightSteelBlue
        Me.PictureBox59.Location = New Point(85, 255)
        Me.PictureBox59.Size = New Size(75, 35)
        Me.PictureBox60.BackColor = Color.LightSteelBlue
        Me.PictureBox60.Location = New Point(165, 255)
        Me.PictureBox60.Size = New Size(75, 35)
        Me.PictureBox61.BackColor = Color.LightSteelBlue
        Me.PictureBox61.Location = New Point(245, 255)
        Me.PictureBox61.Size = New Size(75, 35)
        Me.PictureBox62.BackColor = Color.LightSteelBlue
        Me.PictureBox62.Location = New Point(325, 255)
        Me.PictureBox62.Size = New Size(75, 35)
        Me.PictureBox63.BackColor = Color.LightSteelBlue
        Me.PictureBox63.Location = New Point(405, 255)
        Me.PictureBox63.Size = New Size(75, 35)
        Me.PictureBox64.BackColor = Color.LightSteelBlue
        Me.PictureBox64.Location = New Point(485, 255)
        Me.PictureBox64.Size = New Size(75, 35)
        Me.PictureBox65.BackColor = Color.LightSteelBlue
        Me.PictureBox65.Location = New Point(565, 255)
        Me.PictureBox65.Size = New Size(75, 35)
        Me.PictureBox66.BackColor = Color.LightSteelBlue
        Me.PictureBox66.Location = New Point(645, 255)
        Me.PictureBox66.Size = New Size(75, 35)
        Me.PictureBox67.BackColor = Color.LightSteelBlue
        Me.PictureBox67.Location = New Point(725, 255)
        Me.PictureBox67.Size = New Size(75, 35)
        Me.PictureBox68.BackColor = Color.LightSteelBlue
        Me.PictureBox68.Location = New Point(5, 295)
        Me.PictureBox68.Size = New Size(75, 35)
        Me.PictureBox69.BackColor = Color.LightSteelBlue
        Me.PictureBox69.Location = New Point(85, 295)
        Me.PictureBox69.Size = New Size(75, 35)
        Me.PictureBox70.BackColor = Color.LightSteelBlue
        Me.PictureBox70.Location = New Point(165, 295)
        Me.PictureBox70.Size = New Size(75, 35)
        Me.PictureBox71.BackColor = Color.LightSteelBlue
        Me.PictureBox71.Location = New Point(245, 295)
        Me.PictureBox71.Size = New Size(75, 35)
        Me.PictureBox72.BackColor = Color.LightSteelBlue
        Me.PictureBox72.Location = New Point(325, 295)
        Me.PictureBox72.Size = New Size(75, 35)
        Me.PictureBox73.BackColor = Color.LightSteelBlue
        Me.PictureBox73.Location = New Point(405, 295)
        Me.PictureBox73.Size = New Size(75, 35)
        Me.PictureBox74.BackColor = Color.LightSteelBlue
        Me.PictureBox74.Location = New Point(485, 295)
        Me.PictureBox74.Size = New Size(75, 35)
        Me.PictureBox75.BackColor = Color.LightSteelBlue
        Me.PictureBox75.Location = New Point(565, 295)
        Me.PictureBox75.Size = New Size(75, 35)
        Me.PictureBox76.BackColor = Color.LightSteelBlue
        Me.PictureBox76.Location = New Point(645, 295)
        Me.PictureBox76.Size = New Size(75, 35)
        Me.PictureBox77.BackColor = Color.LightSteelBlue
        Me.PictureBox77.Location = New Point(725, 295)
        Me.PictureBox77.Size = New Size(75, 35)
        Me.PictureBox78.BackColor = Color.LightSteelBlue
        Me.PictureBox78.Location = New Point(5, 335)
        Me.PictureBox78.Size = New Size(75, 35)
        Me.PictureBox79.BackColor = Color.LightSteelBlue
        Me.PictureBox79.Location = New Point(85, 335)
        Me.PictureBox79.Size = New Size(75, 35)
        Me.PictureBox80.BackColor = Color.LightSteelBlue
        Me.PictureBox80.Location = New Point(165, 335)
        Me.PictureBox80.Size = New Size(75, 35)
        Me.PictureBox81.BackColor = Color.LightSteelBlue
        Me.PictureBox81.Location = New Point(245, 335)
        Me.PictureBox81.Size = New Size(75, 35)
        Me.PictureBox82.BackColor = Color.LightSteelBlue
        Me.PictureBox82.Location = New Point(325, 335)
        Me.PictureBox82.Size = New Size(75, 35)
        Me.PictureBox83.BackColor = Color.LightSteelBlue
        Me.PictureBox83.Location = New Point(405, 335)
        Me.PictureBox83.Size = New Size(75, 35)
        Me.PictureBox84.BackColor = Color.LightSteelBlue
        Me.PictureBox84.Location = New Point(485, 335)
        Me.PictureBox84.Size = New Size(75, 35)
        Me.PictureBox85.BackColor = Color.LightSteelBlue
        Me.PictureBox85.Location = New Point(565, 335)
        Me.PictureBox85.Size = New Size(75, 35)
        Me.PictureBox86.BackColor = Color.LightSteelBlue
        Me.PictureBox86.Location = New Point(645, 335)
        Me.PictureBox86.Size = New Size(75, 35)
        Me.PictureBox14.BackColor = Color.LightGray
        Me.PictureBox14.Location = New Point(5, 5)
        Me.PictureBox14.Size = New Size(75, 35)
        Me.PictureBox15.BackColor = Color.LightGray
        Me.PictureBox15.Location = New Point(85, 5)
        Me.PictureBox15.Size = New Size(75, 35)
        Me.PictureBox16.BackColor = Color.LightGray
        Me.PictureBox16.Location = New Point(165, 5)
        Me.PictureBox16.Size = New Size(75, 35)
        Me.PictureBox17.BackColor = Color.LightGray
        Me.PictureBox17.Location = New Point(245, 5)
        Me.PictureBox17.Size = New Size(75, 35)
        Me.PictureBox18.BackColor = Color.LightGray
        Me.PictureBox18.Location = New Point(325, 5)
        Me.PictureBox18.Size = New Size(75, 35)
        Me.PictureBox19.BackColor = Color.LightGray
        Me.PictureBox19.Location = New Point(405, 5)
        Me.PictureBox19.Size = New Size(75, 35)
        Me.PictureBox20.BackColor = Color.LightGray
        Me.PictureBox20.Location = New Point(485, 5)
        Me.PictureBox20.Size = New Size(75, 35)
        Me.PictureBox21.BackColor = Color.LightGray
        Me.PictureBox21.Location = New Point(565, 5)
        Me.PictureBox21.Size = New Size(75, 35)
        Me.PictureBox22.BackColor = Color.LightGray
        Me.PictureBox22.Location = New Point(645, 5)
        Me.PictureBox22.Size = New Size(75, 35)
        Me.PictureBox23.BackColor = Color.LightGray
        Me.PictureBox23.Location = New Point(725, 5)
        Me.PictureBox23.Size = New Size(75, 35)
        Me.PictureBox24.BackColor = Color.LightGray
        Me.PictureBox24.Location = New Point(5, 45)
        Me.PictureBox24.Size = New Size(75, 35)
        Me.PictureBox25.BackColor = Color.LightGray
        Me.PictureBox25.Location = New Point(85, 45)
        Me.PictureBox25.Size = New Size(75, 35)
        Me.PictureBox26.BackColor = Color.LightGray
        Me.PictureBox26.Location = New Point(165, 45)
        Me.PictureBox26.Size = New Size(75, 35)
        Me.PictureBox27.BackColor = Color.LightGray
        Me.PictureBox27.Location = New Point(245, 45)
        Me.PictureBox27.Size = New Size(75, 35)
        Me.PictureBox28.BackColor = Color.LightGray
        Me.PictureBox28.Location = New Point(325, 45)
        Me.PictureBox28.Size = New Size(75, 35)
        Me.PictureBox29.BackColor = Color.LightGray
        Me.PictureBox29.Location = New Point(405, 45)
        Me.PictureBox29.Size = New Size(75, 35)
        Me.PictureBox30.BackColor = Color.LightGray
        Me.PictureBox30.Location = New Point(485, 45)
        Me.PictureBox30.Size = New Size(75, 35)
        Me.PictureBox31.BackColor = Color.LightGray
        Me.PictureBox31.Location = New Point(565, 45)
        Me.PictureBox31.Size = New Size(75, 35)
        Me.PictureBox32.BackColor = Color.LightGray
        Me.PictureBox32.Location = New Point(645, 45)
        Me.PictureBox32.Size = New Size(75, 35)
        Me.PictureBox33.BackColor = Color.LightGray
        Me.PictureBox33.Location = New Point(725, 45)
        Me.PictureBox33.Size = New Size(75, 35)
        Me.PictureBox34.BackColor = Color.LightGray
        Me.PictureBox34.Location = New Point(5, 85)
        Me.PictureBox34.Size = New Size(75, 35)
        Me.PictureBox35.BackColor = Color.LightGray
        Me.PictureBox35.Location = New Point(85, 85)
        Me.PictureBox35.Size = New Size(75, 35)
        Me.PictureBox36.BackColor = Color.LightGray
        Me.PictureBox36.Location = New Point(165, 85)
        Me.PictureBox36.Size = New Size(75, 35)
        Me.PictureBox37.BackColor = Color.LightGray
        Me.PictureBox37.Location = New Point(245, 85)
        Me.PictureBox37.Size = New Size(75, 35)
        Me.PictureBox38.BackColor = Color.LightGray
        Me.PictureBox38.Location = New Point(325, 85)
        Me.PictureBox38.Size = New Size(75, 35)
        Me.PictureBox39.BackColor = Color.LightGray
        Me.PictureBox39.Location = New Point(405, 85)
        Me.PictureBox39.Size = New Size(75, 35)
        Me.PictureBox40.BackColor = Color.LightGray
        Me.PictureBox40.Location = New Point(485, 85)
        Me.PictureBox40.Size = New Size(75, 35)
        Me.PictureBox41.BackColor = Color.LightGray
        Me.PictureBox41.Location = New Point(565, 85)
        Me.PictureBox41.Size = New Size(75, 35)
        Me.PictureBox42.BackColor = Color.LightGray
        Me.PictureBox42.Location = New Point(645, 85)
        Me.PictureBox42.Size = New Size(75, 35)
        Me.PictureBox43.BackColor = Color.LightGray
        Me.PictureBox43.Location = New Point(725, 85)
        Me.PictureBox43.Size = New Size(75, 35)
        Me.PictureBox90.BackColor = Color.LightGray
        Me.PictureBox90.Location = New Point(5, 125)
        Me.PictureBox90.Size = New Size(75, 35)
        Me.PictureBox91.BackColor = Color.LightGray
        Me.PictureBox91.Location = New Point(85, 125)
        Me.PictureBox91.Size = New Size(75, 35)
        Me.PictureBox92.BackColor = Color.LightGray
        Me.PictureBox92.Location = New Point(165, 125)
        Me.PictureBox92.Size = New Size(75, 35)
        Me.PictureBox93.BackColor = Color.LightGray
        Me.PictureBox93.Location = New Point(245, 125)
        Me.PictureBox93.Size = New Size(75, 35)
        Me.PictureBox94.BackColor = Color.LightGray
        Me.PictureBox94.Location = New Point(325, 125)
        Me.PictureBox94.Size = New Size(75, 35)
        Me.PictureBox95.BackColor = Color.LightGray
        Me.PictureBox95.Location = New Point(405, 125)
        Me.PictureBox95.Size = New Size(75, 35)
        Me.PictureBox96.BackColor = Color.LightGray
        Me.PictureBox96.Location = New Point(485, 125)
        Me.PictureBox96.Size = New Size(75, 35)
        Me.PictureBox97.BackColor = Color.LightGray
        Me.PictureBox97.Location = New Point(565, 125)
        Me.PictureBox97.Size = New Size(75, 35)
        Me.PictureBox98.BackColor = Color.LightGray
        Me.PictureBox98.Location = New Point(645, 125)
        Me.PictureBox98.Size = New Size(75, 35)
        Me.PictureBox99.BackColor = Color.LightGray
        Me.PictureBox99.Location = New Point(725, 125)
        Me.PictureBox99.Size = New Size(75, 35)
        Me.PictureBox100.BackColor = Color.LightGray
        Me.PictureBox100.Location = New Point(5, 165)
        Me.PictureBox100.Size = New Size(75, 35)
        Me.PictureBox101.BackColor = Color.LightGray
        Me.PictureBox101.Location = New Point(85, 165)
        Me.PictureBox101.Size = New Size(75, 35)
        Me.PictureBox102.BackColor = Color.LightGray
        Me.PictureBox102.Location = New Point(165, 165)
        Me.PictureBox102.Size = New Size(75, 35)
        Me.PictureBox103.BackColor = Color.LightGray
        Me.PictureBox103.Location = New Point(245, 165)
        Me.PictureBox103.Size = New Size(75, 35)
        Me.PictureBox104.BackColor = Color.LightGray
        Me.PictureBox104.Location = New Point(325, 165)
        Me.PictureBox104.Size = New Size(75, 35)
        Me.PictureBox105.BackColor = Color.LightGray
        Me.PictureBox105.Location = New Point(405, 165)
        Me.PictureBox105.Size = New Size(75, 35)
        Me.PictureBox106.BackColor = Color.LightGray
        Me.PictureBox106.Location = New Point(485, 165)
        Me.PictureBox106.Size = New Size(75, 35)
        Me.PictureBox107.BackColor = Color.LightGray
        Me.PictureBox107.Location = New Point(565, 165)
        Me.PictureBox107.Size = New Size(75, 35)
        Me.PictureBox108.BackColor = Color.LightGray
        Me.PictureBox108.Location = New Point(645, 165)
        Me.PictureBox108.Size = New Size(75, 35)
        Me.PictureBox109.BackColor = Color.LightGray
        Me.PictureBox109.Location = New Point(725, 165)
        Me.PictureBox109.Size = New Size(75, 35)
        Me.PictureBox110.BackColor = Color.LightGray
        Me.PictureBox110.Location = New Point(5, 205)
        Me.PictureBox110.Size = New Size(75, 35)
        Me.PictureBox111.BackColor = Color.LightGray
        Me.PictureBox111.Location = New Point(85, 205)
        Me.PictureBox111.Size = New Size(75, 35)
        Me.PictureBox112.BackColor = Color.LightGray
        Me.PictureBox112.Location = New Point(165, 205)
        Me.PictureBox112.Size = New Size(75, 35)
        Me.PictureBox113.BackColor = Color.LightGray
        Me.PictureBox113.Location = New Point(245, 205)
        Me.PictureBox113.Size = New Size(75, 35)
        Me.PictureBox114.BackColor = Color.LightGray
        Me.PictureBox114.Location = New Point(325, 205)
        Me.PictureBox114.Size = New Size(75, 35)
        Me.PictureBox115.BackColor = Color.LightGray
        Me.PictureBox115.Location = New Point(405, 205)
        Me.PictureBox115.Size = New Size(75, 35)
        Me.PictureBox116.BackColor = Color.LightGray
        Me.PictureBox116.Location = New Point(485, 205)
        Me.PictureBox116.Size = New Size(75, 35)
        Me.PictureBox117.BackColor = Color.LightGray
        Me.PictureBox117.Location = New Point(565, 205)
        Me.PictureBox117.Size = New Size(75, 35)
        Me.PictureBox118.BackColor = Color.LightGray
        Me.PictureBox118.Location = New Point(645, 205)
        Me.PictureBox118.Size = New Size(75, 35)
        Me.PictureBox119.BackColor = Color.LightGray
        Me.PictureBox119.Location = New Point(725, 205)
        Me.PictureBox119.Size = New Size(75, 35)
        Me.PictureBox120.BackColor = Color.LightGray
        Me.PictureBox120.Location = New Point(5, 245)
        Me.PictureBox120.Size = New Size(75, 35)
        Me.PictureBox121.BackColor = Color.LightGray
        Me.PictureBox121.Location = New Point(85, 245)
        Me.PictureBox121.Size = New Size(75, 35)
        Me.PictureBox122.BackColor = Color.LightGray
        Me.PictureBox122.Location = New Point(165, 245)
        Me.PictureBox122.Size = New Size(75, 35)
        Me.PictureBox123.BackColor = Color.LightGray
        Me.PictureBox123.Location = New Point(245, 245)
        Me.PictureBox123.Size = New Size(75, 35)
        Me.Panel7.Controls.Add(Me.Label29)
        Me.Panel7.Controls.Add(Me.Label4)
        Me.Panel7.Controls.Add(Me.Label3)
        Me.Panel7.Controls.Add(Me.TextBox1)
        Me.Panel7.Controls.Add(Me.Button16)
        Me.Panel7.Location = New Point(200, 66)
        Me.Panel7.Size = New Size(810, 600)
        Me.Panel7.Visible = False
        Me.Label29.AutoSize = True
        Me.Label29.Location = New Point(20, 20)
        Me.Label29.Text = "LOTTERIA DEGLI SCONTRINI"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New Point(20, 50)
        Me.Label4.Text = ""
        Me.Label3.AutoSize = True
        Me.Label3.Location = New Point(20, 83)
        Me.Label3.Text = ""
        Me.TextBox1.Location = New Point(200, 80)
        Me.TextBox1.Size = New Size(120, 20)
        Me.TextBox1.TabIndex = 0
        Me.Button16.Location = New Point(340, 75)
        Me.Button16.Size = New Size(100, 30)
        Me.Button16.Text = "Invia"
        Me.Button16.TabIndex = 1
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.RadioButton1)
        Me.Panel2.Controls.Add(Me.RadioButton2)
        Me.Panel2.Controls.Add(Me.RadioButton3)
        Me.Panel2.Controls.Add(Me.RadioButton4)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.DateTimePicker2)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.TextBox5)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.TextBox4)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.TextBox6)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.TextBox17)
        Me.Panel2.Controls.Add(Me.Label11)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.TextBox16)
        Me.Panel2.Controls.Add(Me.TextBox9)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Controls.Add(Me.TextBox15)
        Me.Panel2.Controls.Add(Me.TextBox10)
        Me.Panel2.Controls.Add(Me.Label15)
        Me.Panel2.Controls.Add(Me.TextBox14)
        Me.Panel2.Controls.Add(Me.TextBox11)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.TextBox7)
        Me.Panel2.Controls.Add(Me.TextBox12)
        Me.Panel2.Controls.Add(Me.Label17)
        Me.Panel2.Controls.Add(Me.TextBox8)
        Me.Panel2.Controls.Add(Me.TextBox13)
        Me.Panel2.Controls.Add(Me.ComboBox1)
        Me.Panel2.Controls.Add(Me.CheckBox1)
        Me.Panel2.Controls.Add(Me.TextBox2)
        Me.Panel2.Controls.Add(Me.CheckBox2)
        Me.Panel2.Controls.Add(Me.TextBox3)
        Me.Panel2.Controls.Add(Me.Button19)
        Me.Panel2.Location = New Point(200, 66)
        Me.Panel2.Size = New Size(810, 600)
        Me.Panel2.Visible = False
        Me.Label5.AutoSize = True
        Me.Label5.Location = New Point(20, 10)
        Me.Label5.Text = ""
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New Point(20, 35)
        Me.RadioButton1.Text = "Documento di vendita"
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New Point(220, 35)
        Me.RadioButton2.Text = "Documento POS"
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New Point(380, 35)
        Me.RadioButton3.Text = "Vuoto a rendere"
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New Point(540, 35)
        Me.RadioButton4.Text = "Altro"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New Point(20, 73)
        Me.Label6.Text = "Data documento"
        Me.DateTimePicker2.Location = New Point(260, 70)
        Me.DateTimePicker2.Size = New Size(150, 20)
        Me.DateTimePicker2.TabIndex = 0
        Me.DateTimePicker2.Format = DateTimePickerFormat.Short
        Me.Label7.AutoSize = True
        Me.Label7.Location = New Point(20, 103)
        Me.Label7.Text = "Numero Chiusura Fiscale"
        Me.TextBox5.Location = New Point(260, 100)
        Me.TextBox5.Size = New Size(150, 20)
        Me.TextBox5.TabIndex = 1
        Me.Label8.AutoSize = True
        Me.Label8.Location = New Point(20, 133)
        Me.Label8.Text = "Numero Documento"
        Me.TextBox4.Location = New Point(260, 130)
        Me.TextBox4.Size = New Size(150, 20)
        Me.TextBox4.TabIndex = 2
        Me.Label9.AutoSize = True
        Me.Label9.Location = New Point(20, 163)
        Me.Label9.Text = "Matricola RT (vuota = questa RT)"
        Me.TextBox6.Location = New Point(260, 160)
        Me.TextBox6.Size = New Size(150, 20)
        Me.TextBox6.TabIndex = 3
        Me.TextBox6.MaxLength = 11
        Me.Label10.AutoSize = True
        Me.Label10.Location = New Point(20, 193)
        Me.Label10.Text = "Codice Lotteria"
        Me.TextBox17.Location = New Point(260, 190)
        Me.TextBox17.Size = New Size(150, 20)
        Me.TextBox17.TabIndex = 4
        Me.TextBox17.MaxLength = 8
        Me.Label11.AutoSize = True
        Me.Label11.Location = New Point(260, 225)
        Me.Label11.Text = "Importo"
        Me.Label12.AutoSize = True
        Me.Label12.Location = New Point(400, 225)
        Me.Label12.Text = "Reparto"
        Me.Label13.AutoSize = True
        Me.Label13.Location = New Point(20, 253)
        Me.Label13.Text = "IVA 0"
        Me.TextBox16.Location = New Point(260, 250)
        Me.TextBox16.Size = New Size(120, 20)
        Me.TextBox16.TabIndex = 5
        Me.TextBox9.Location = New Point(400, 250)
        Me.TextBox9.Size = New Size(60, 20)
        Me.TextBox9.TabIndex = 6
        Me.Label14.AutoSize = True
        Me.Label14.Location = New Point(20, 283)
        Me.Label14.Text = "IVA 4%"
        Me.TextBox15.Location = New Point(260, 280)
        Me.TextBox15.Size = New Size(120, 20)
        Me.TextBox15.TabIndex = 7
        Me.TextBox10.Location = New Point(400, 280)
        Me.TextBox10.Size = New Size(60, 20)
        Me.TextBox10.TabIndex = 8
        Me.Label15.AutoSize = True
        Me.Label15.Location = New Point(20, 313)
        Me.Label15.Text = "IVA 5%"
        Me.TextBox14.Location = New Point(260, 310)
        Me.TextBox14.Size = New Size(120, 20)
        Me.TextBox14.TabIndex = 9
        Me.TextBox11.Location = New Point(400, 310)
        Me.TextBox11.Size = New Size(60, 20)
        Me.TextBox11.TabIndex = 10
        Me.Label16.AutoSize = True
        Me.Label16.Location = New Point(20, 343)
        Me.Label16.Text = "IVA 10%"
        Me.TextBox7.Location = New Point(260, 340)
        Me.TextBox7.Size = New Size(120, 20)
        Me.TextBox7.TabIndex = 11
        Me.TextBox12.Location = New Point(400, 340)
        Me.TextBox12.Size = New Size(60, 20)
        Me.TextBox12.TabIndex = 12
        Me.Label17.AutoSize = True
        Me.Label17.Location = New Point(20, 373)
        Me.Label17.Text = "IVA 22%"
        Me.TextBox8.Location = New Point(260, 370)
        Me.TextBox8.Size = New Size(120, 20)
        Me.TextBox8.TabIndex = 13
        Me.TextBox13.Location = New Point(400, 370)
        Me.TextBox13.Size = New Size(60, 20)
        Me.TextBox13.TabIndex = 14
        Me.ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        Me.ComboBox1.Location = New Point(480, 250)
        Me.ComboBox1.Size = New Size(250, 21)
        Me.ComboBox1.TabIndex = 15
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New Point(20, 410)
        Me.CheckBox1.Text = "Pagamento NON RISCOSSO SERVIZI"
        Me.TextBox2.Location = New Point(260, 408)
        Me.TextBox2.Size = New Size(120, 20)
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New Point(20, 440)
        Me.CheckBox2.Text = "Pagamento NON RISCOSSO FATTURE"
        Me.TextBox3.Location = New Point(260, 438)
        Me.TextBox3.Size = New Size(120, 20)
        Me.Button19.Location = New Point(260, 480)
        Me.Button19.Size = New Size(200, 40)
        Me.Button19.Text = "CONFERMA"
        Me.Button19.TabIndex = 16
        '
        'Timer2
        '
        Me.Timer2.Interval = 200
        '
        'UsoComeECR
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1016, 680)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.Button15)
        Me.Controls.Add(Me.Button20)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button18)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel6)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "UsoComeECR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Uso come ECR"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label223 As Label
    Friend WithEvents Label327 As Label
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents Button4 As Button
    Friend WithEvents Button5 As Button
    Friend WithEvents Button14 As Button
    Friend WithEvents Button15 As Button
    Friend WithEvents Button20 As Button
    Friend WithEvents Button9 As Button
    Friend WithEvents Button8 As Button
    Friend WithEvents Button12 As Button
    Friend WithEvents Button13 As Button
    Friend WithEvents Button11 As Button
    Friend WithEvents Button18 As Button
    Friend WithEvents Button10 As Button
    Friend WithEvents Button26 As Button
    Friend WithEvents Button27 As Button
    Friend WithEvents Button28 As Button
    Friend WithEvents Button29 As Button
    Friend WithEvents Button30 As Button
    Friend WithEvents Button31 As Button
    Friend WithEvents Button32 As Button
    Friend WithEvents Button33 As Button
    Friend WithEvents Button34 As Button
    Friend WithEvents Button35 As Button
    Friend WithEvents Button36 As Button
    Friend WithEvents Button37 As Button
    Friend WithEvents Button38 As Button
    Friend WithEvents Button39 As Button
    Friend WithEvents Button40 As Button
    Friend WithEvents Button41 As Button
    Friend WithEvents Button42 As Button
    Friend WithEvents Button43 As Button
    Friend WithEvents Button44 As Button
    Friend WithEvents Button45 As Button
    Friend WithEvents Button46 As Button
    Friend WithEvents Button47 As Button
    Friend WithEvents Button48 As Button
    Friend WithEvents Button49 As Button
    Friend WithEvents Button50 As Button
    Friend WithEvents Button51 As Button
    Friend WithEvents Button52 As Button
    Friend WithEvents Button53 As Button
    Friend WithEvents Button54 As Button
    Friend WithEvents Button55 As Button
    Friend WithEvents Button56 As Button
    Friend WithEvents Button57 As Button
    Friend WithEvents Button58 As Button
    Friend WithEvents Button59 As Button
    Friend WithEvents Button60 As Button
    Friend WithEvents Button61 As Button
    Friend WithEvents Button62 As Button
    Friend WithEvents Button63 As Button
    Friend WithEvents Button64 As Button
    Friend WithEvents Button69 As Button
    Friend WithEvents Button70 As Button
    Friend WithEvents Button72 As Button
    Friend WithEvents Button73 As Button
    Friend WithEvents Button74 As Button
    Friend WithEvents Button75 As Button
    Friend WithEvents Button76 As Button
    Friend WithEvents PictureBox48 As PictureBox
    Friend WithEvents PictureBox49 As PictureBox
    Friend WithEvents PictureBox50 As PictureBox
    Friend WithEvents PictureBox51 As PictureBox
    Friend WithEvents PictureBox52 As PictureBox
    Friend WithEvents PictureBox53 As PictureBox
    Friend WithEvents PictureBox54 As PictureBox
    Friend WithEvents PictureBox55 As PictureBox
    Friend WithEvents PictureBox56 As PictureBox
    Friend WithEvents PictureBox57 As PictureBox
    Friend WithEvents PictureBox58 As PictureBox
    Friend WithEvents PictureBox59 As PictureBox
    Friend WithEvents PictureBox60 As PictureBox
    Friend WithEvents PictureBox61 As PictureBox
    Friend WithEvents PictureBox62 As PictureBox
    Friend WithEvents PictureBox63 As PictureBox
    Friend WithEvents PictureBox64 As PictureBox
    Friend WithEvents PictureBox65 As PictureBox
    Friend WithEvents PictureBox66 As PictureBox
    Friend WithEvents PictureBox67 As PictureBox
    Friend WithEvents PictureBox68 As PictureBox
    Friend WithEvents PictureBox69 As PictureBox
    Friend WithEvents PictureBox70 As PictureBox
    Friend WithEvents PictureBox71 As PictureBox
    Friend WithEvents PictureBox72 As PictureBox
    Friend WithEvents PictureBox73 As PictureBox
    Friend WithEvents PictureBox74 As PictureBox
    Friend WithEvents PictureBox75 As PictureBox
    Friend WithEvents PictureBox76 As PictureBox
    Friend WithEvents PictureBox77 As PictureBox
    Friend WithEvents PictureBox78 As PictureBox
    Friend WithEvents PictureBox79 As PictureBox
    Friend WithEvents PictureBox80 As PictureBox
    Friend WithEvents PictureBox81 As PictureBox
    Friend WithEvents PictureBox82 As PictureBox
    Friend WithEvents PictureBox83 As PictureBox
    Friend WithEvents PictureBox84 As PictureBox
    Friend WithEvents PictureBox85 As PictureBox
    Friend WithEvents PictureBox86 As PictureBox
    Friend WithEvents PictureBox14 As PictureBox
    Friend WithEvents PictureBox15 As PictureBox
    Friend WithEvents PictureBox16 As PictureBox
    Friend WithEvents PictureBox17 As PictureBox
    Friend WithEvents PictureBox18 As PictureBox
    Friend WithEvents PictureBox19 As PictureBox
    Friend WithEvents PictureBox20 As PictureBox
    Friend WithEvents PictureBox21 As PictureBox
    Friend WithEvents PictureBox22 As PictureBox
    Friend WithEvents PictureBox23 As PictureBox
    Friend WithEvents PictureBox24 As PictureBox
    Friend WithEvents PictureBox25 As PictureBox
    Friend WithEvents PictureBox26 As PictureBox
    Friend WithEvents PictureBox27 As PictureBox
    Friend WithEvents PictureBox28 As PictureBox
    Friend WithEvents PictureBox29 As PictureBox
    Friend WithEvents PictureBox30 As PictureBox
    Friend WithEvents PictureBox31 As PictureBox
    Friend WithEvents PictureBox32 As PictureBox
    Friend WithEvents PictureBox33 As PictureBox
    Friend WithEvents PictureBox34 As PictureBox
    Friend WithEvents PictureBox35 As PictureBox
    Friend WithEvents PictureBox36 As PictureBox
    Friend WithEvents PictureBox37 As PictureBox
    Friend WithEvents PictureBox38 As PictureBox
    Friend WithEvents PictureBox39 As PictureBox
    Friend WithEvents PictureBox40 As PictureBox
    Friend WithEvents PictureBox41 As PictureBox
    Friend WithEvents PictureBox42 As PictureBox
    Friend WithEvents PictureBox43 As PictureBox
    Friend WithEvents PictureBox90 As PictureBox
    Friend WithEvents PictureBox91 As PictureBox
    Friend WithEvents PictureBox92 As PictureBox
    Friend WithEvents PictureBox93 As PictureBox
    Friend WithEvents PictureBox94 As PictureBox
    Friend WithEvents PictureBox95 As PictureBox
    Friend WithEvents PictureBox96 As PictureBox
    Friend WithEvents PictureBox97 As PictureBox
    Friend WithEvents PictureBox98 As PictureBox
    Friend WithEvents PictureBox99 As PictureBox
    Friend WithEvents PictureBox100 As PictureBox
    Friend WithEvents PictureBox101 As PictureBox
    Friend WithEvents PictureBox102 As PictureBox
    Friend WithEvents PictureBox103 As PictureBox
    Friend WithEvents PictureBox104 As PictureBox
    Friend WithEvents PictureBox105 As PictureBox
    Friend WithEvents PictureBox106 As PictureBox
    Friend WithEvents PictureBox107 As PictureBox
    Friend WithEvents PictureBox108 As PictureBox
    Friend WithEvents PictureBox109 As PictureBox
    Friend WithEvents PictureBox110 As PictureBox
    Friend WithEvents PictureBox111 As PictureBox
    Friend WithEvents PictureBox112 As PictureBox
    Friend WithEvents PictureBox113 As PictureBox
    Friend WithEvents PictureBox114 As PictureBox
    Friend WithEvents PictureBox115 As PictureBox
    Friend WithEvents PictureBox116 As PictureBox
    Friend WithEvents PictureBox117 As PictureBox
    Friend WithEvents PictureBox118 As PictureBox
    Friend WithEvents PictureBox119 As PictureBox
    Friend WithEvents PictureBox120 As PictureBox
    Friend WithEvents PictureBox121 As PictureBox
    Friend WithEvents PictureBox122 As PictureBox
    Friend WithEvents PictureBox123 As PictureBox
    Friend WithEvents Button16 As Button
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label5 As Label
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents RadioButton3 As RadioButton
    Friend WithEvents RadioButton4 As RadioButton
    Friend WithEvents Label6 As Label
    Friend WithEvents DateTimePicker2 As DateTimePicker
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents TextBox17 As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents ComboBox1 As ComboBox
End Class
