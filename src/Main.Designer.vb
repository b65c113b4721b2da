Partial Class Main
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in MODALITÀ PROGETTAZIONE.
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.ListBox3 = New System.Windows.Forms.ListBox()
        Me.ListBox5 = New System.Windows.Forms.ListBox()
        Me.PictureBox30 = New System.Windows.Forms.PictureBox()
        Me.Label327 = New System.Windows.Forms.Label()
        Me.PictureBox44 = New System.Windows.Forms.PictureBox()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ApriToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EsciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DaiFumetto = New System.ComponentModel.BackgroundWorker()
        Me.Importa = New System.ComponentModel.BackgroundWorker()
        Me.ServerUDP = New System.ComponentModel.BackgroundWorker()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Timer_Check = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel102 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.btnDownloadTicket = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Panel217 = New System.Windows.Forms.Panel()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Panel240 = New System.Windows.Forms.Panel()
        Me.ListBox4 = New System.Windows.Forms.ListBox()
        Me.CheckBox92 = New System.Windows.Forms.CheckBox()
        Me.Button132 = New System.Windows.Forms.Button()
        Me.Button131 = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.Panel210 = New System.Windows.Forms.Panel()
        Me.Panel222 = New System.Windows.Forms.Panel()
        Me.Button803 = New System.Windows.Forms.Button()
        Me.Button802 = New System.Windows.Forms.Button()
        Me.Label801 = New System.Windows.Forms.Label()
        Me.TextBox801 = New System.Windows.Forms.TextBox()
        Me.Panel215 = New System.Windows.Forms.Panel()
        Me.CheckBox257 = New System.Windows.Forms.CheckBox()
        Me.Button505 = New System.Windows.Forms.Button()
        Me.CheckBox256 = New System.Windows.Forms.CheckBox()
        Me.CheckBox105 = New System.Windows.Forms.CheckBox()
        Me.CheckBox104 = New System.Windows.Forms.CheckBox()
        Me.CheckBox103 = New System.Windows.Forms.CheckBox()
        Me.CheckBox102 = New System.Windows.Forms.CheckBox()
        Me.Label395 = New System.Windows.Forms.Label()
        Me.Panel213 = New System.Windows.Forms.Panel()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Button502 = New System.Windows.Forms.Button()
        Me.Button113 = New System.Windows.Forms.Button()
        Me.TextBox92 = New System.Windows.Forms.TextBox()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.TextBox91 = New System.Windows.Forms.TextBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.TextBox90 = New System.Windows.Forms.TextBox()
        Me.Label389 = New System.Windows.Forms.Label()
        Me.CheckBox91 = New System.Windows.Forms.CheckBox()
        Me.Panel212 = New System.Windows.Forms.Panel()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Button501 = New System.Windows.Forms.Button()
        Me.NumericUpDown11 = New System.Windows.Forms.NumericUpDown()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.NumericUpDown10 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown8 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown7 = New System.Windows.Forms.NumericUpDown()
        Me.NumericUpDown6 = New System.Windows.Forms.NumericUpDown()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.RadioButton13 = New System.Windows.Forms.RadioButton()
        Me.RadioButton12 = New System.Windows.Forms.RadioButton()
        Me.ComboBox50 = New System.Windows.Forms.ComboBox()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.NumericUpDown9 = New System.Windows.Forms.NumericUpDown()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.RadioButton11 = New System.Windows.Forms.RadioButton()
        Me.Label388 = New System.Windows.Forms.Label()
        Me.Panel211 = New System.Windows.Forms.Panel()
        Me.Button500 = New System.Windows.Forms.Button()
        Me.RadioButton104 = New System.Windows.Forms.RadioButton()
        Me.RadioButton103 = New System.Windows.Forms.RadioButton()
        Me.RadioButton102 = New System.Windows.Forms.RadioButton()
        Me.RadioButton101 = New System.Windows.Forms.RadioButton()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Panel216 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Panel214 = New System.Windows.Forms.Panel()
        Me.Button504 = New System.Windows.Forms.Button()
        Me.CheckBox101 = New System.Windows.Forms.CheckBox()
        Me.CheckBox100 = New System.Windows.Forms.CheckBox()
        Me.CheckBox99 = New System.Windows.Forms.CheckBox()
        Me.CheckBox98 = New System.Windows.Forms.CheckBox()
        Me.CheckBox97 = New System.Windows.Forms.CheckBox()
        Me.Button124 = New System.Windows.Forms.Button()
        Me.TextBox136 = New System.Windows.Forms.TextBox()
        Me.Label240 = New System.Windows.Forms.Label()
        Me.CheckBox96 = New System.Windows.Forms.CheckBox()
        Me.CheckBox95 = New System.Windows.Forms.CheckBox()
        Me.CheckBox94 = New System.Windows.Forms.CheckBox()
        Me.CheckBox93 = New System.Windows.Forms.CheckBox()
        Me.Label392 = New System.Windows.Forms.Label()
        Me.Panel24 = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label223 = New System.Windows.Forms.Label()
        Me.Panel200 = New System.Windows.Forms.Panel()
        Me.Button215 = New System.Windows.Forms.Button()
        Me.Button201 = New System.Windows.Forms.Button()
        Me.Button202 = New System.Windows.Forms.Button()
        Me.Button203 = New System.Windows.Forms.Button()
        Me.Button204 = New System.Windows.Forms.Button()
        Me.Button207 = New System.Windows.Forms.Button()
        Me.Button208 = New System.Windows.Forms.Button()
        Me.Button209 = New System.Windows.Forms.Button()
        Me.Button212 = New System.Windows.Forms.Button()
        Me.Button211 = New System.Windows.Forms.Button()
        Me.Button210 = New System.Windows.Forms.Button()
        Me.Button206 = New System.Windows.Forms.Button()
        Me.Button205 = New System.Windows.Forms.Button()
        Me.CheckCodaServer = New System.ComponentModel.BackgroundWorker()
        Me.Timer_FinePI = New System.Windows.Forms.Timer(Me.components)
        Me.Label52 = New System.Windows.Forms.Label()
        Me.NumericUpDownTimeout = New System.Windows.Forms.NumericUpDown()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel102.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel217.SuspendLayout()
        Me.Panel240.SuspendLayout()
        Me.Panel210.SuspendLayout()
        Me.Panel222.SuspendLayout()
        Me.Panel215.SuspendLayout()
        Me.Panel213.SuspendLayout()
        Me.Panel212.SuspendLayout()
        CType(Me.NumericUpDown11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel211.SuspendLayout()
        Me.Panel216.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel214.SuspendLayout()
        Me.Panel24.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel200.SuspendLayout()
        CType(Me.NumericUpDownTimeout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Label38)
        Me.Panel1.Controls.Add(Me.ListBox3)
        Me.Panel1.Controls.Add(Me.ListBox5)
        Me.Panel1.Controls.Add(Me.PictureBox30)
        Me.Panel1.Controls.Add(Me.Label327)
        Me.Panel1.Controls.Add(Me.PictureBox44)
        Me.Panel1.Controls.Add(Me.PictureBox9)
        Me.Panel1.Controls.Add(Me.PictureBox8)
        Me.Panel1.Controls.Add(Me.PictureBox7)
        Me.Panel1.Controls.Add(Me.PictureBox6)
        Me.Panel1.Controls.Add(Me.PictureBox5)
        Me.Panel1.Controls.Add(Me.PictureBox4)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(2, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1014, 57)
        Me.Panel1.TabIndex = 2
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label38.Location = New System.Drawing.Point(344, 19)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(89, 14)
        Me.Label38.TabIndex = 115
        Me.Label38.Text = "Versione FW: "
        '
        'ListBox3
        '
        Me.ListBox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox3.FormattingEnabled = True
        Me.ListBox3.Location = New System.Drawing.Point(679, 27)
        Me.ListBox3.Name = "ListBox3"
        Me.ListBox3.Size = New System.Drawing.Size(55, 17)
        Me.ListBox3.TabIndex = 114
        Me.ListBox3.Visible = False
        '
        'ListBox5
        '
        Me.ListBox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox5.FormattingEnabled = True
        Me.ListBox5.Location = New System.Drawing.Point(617, 19)
        Me.ListBox5.Name = "ListBox5"
        Me.ListBox5.Size = New System.Drawing.Size(55, 17)
        Me.ListBox5.TabIndex = 113
        Me.ListBox5.Visible = False
        '
        'PictureBox30
        '
        Me.PictureBox30.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox30.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox30.Image = CType(resources.GetObject("PictureBox30.Image"), System.Drawing.Image)
        Me.PictureBox30.Location = New System.Drawing.Point(280, 4)
        Me.PictureBox30.Name = "PictureBox30"
        Me.PictureBox30.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox30.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox30.TabIndex = 13
        Me.PictureBox30.TabStop = False
        '
        'Label327
        '
        Me.Label327.AutoSize = True
        Me.Label327.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label327.ForeColor = System.Drawing.Color.Black
        Me.Label327.Location = New System.Drawing.Point(344, 37)
        Me.Label327.Name = "Label327"
        Me.Label327.Size = New System.Drawing.Size(323, 14)
        Me.Label327.TabIndex = 12
        Me.Label327.Text = "Mod. Fiscale data messa in servizio RT: 12/12/2022"
        '
        'PictureBox44
        '
        Me.PictureBox44.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox44.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox44.Image = CType(resources.GetObject("PictureBox44.Image"), System.Drawing.Image)
        Me.PictureBox44.Location = New System.Drawing.Point(796, 4)
        Me.PictureBox44.Name = "PictureBox44"
        Me.PictureBox44.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox44.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox44.TabIndex = 11
        Me.PictureBox44.TabStop = False
        '
        'PictureBox9
        '
        Me.PictureBox9.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox9.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        Me.PictureBox9.Location = New System.Drawing.Point(740, 4)
        Me.PictureBox9.Name = "PictureBox9"
        Me.PictureBox9.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox9.TabIndex = 10
        Me.PictureBox9.TabStop = False
        '
        'PictureBox8
        '
        Me.PictureBox8.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox8.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox8.Image = CType(resources.GetObject("PictureBox8.Image"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(226, 3)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox8.TabIndex = 9
        Me.PictureBox8.TabStop = False
        '
        'PictureBox7
        '
        Me.PictureBox7.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox7.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox7.Image = CType(resources.GetObject("PictureBox7.Image"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(171, 4)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox7.TabIndex = 8
        Me.PictureBox7.TabStop = False
        '
        'PictureBox6
        '
        Me.PictureBox6.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox6.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(117, 4)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox6.TabIndex = 7
        Me.PictureBox6.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(850, 4)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox5.TabIndex = 6
        Me.PictureBox5.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(904, 4)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 5
        Me.PictureBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox4, "Apri manuale online")
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(591, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 14)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "S/N: 0000989878"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(344, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(171, 14)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Modello Stampante: Hydra"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(959, 4)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 1
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(5, 2)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 53)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Hydra48.png")
        Me.ImageList1.Images.SetKeyName(1, "control_panel-007.png")
        Me.ImageList1.Images.SetKeyName(2, "Hydra48_cf.png")
        Me.ImageList1.Images.SetKeyName(3, "Hydra48pt.png")
        Me.ImageList1.Images.SetKeyName(4, "My Documents c-003.png")
        '
        'Timer2
        '
        '
        'Timer1
        '
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApriToolStripMenuItem, Me.EsciToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(97, 48)
        Me.ContextMenuStrip1.Text = "RXDati_PF"
        '
        'ApriToolStripMenuItem
        '
        Me.ApriToolStripMenuItem.Name = "ApriToolStripMenuItem"
        Me.ApriToolStripMenuItem.Size = New System.Drawing.Size(96, 22)
        Me.ApriToolStripMenuItem.Text = "Apri"
        '
        'EsciToolStripMenuItem
        '
        Me.EsciToolStripMenuItem.Name = "EsciToolStripMenuItem"
        Me.EsciToolStripMenuItem.Size = New System.Drawing.Size(96, 22)
        Me.EsciToolStripMenuItem.Text = "Esci"
        '
        'DaiFumetto
        '
        '
        'Importa
        '
        '
        'ServerUDP
        '
        '
        'SerialPort1
        '
        If Type.GetType("Mono.Runtime") Is Nothing Then Me.SerialPort1.DiscardNull = True
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Warning
        Me.NotifyIcon1.BalloonTipTitle = "ATTENZIONE!!"
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "telreRio ver. 5.6.0"
        Me.NotifyIcon1.Visible = True
        '
        'Timer_Check
        '
        '
        'Timer3
        '
        '
        'Panel102
        '
        Me.Panel102.BackColor = System.Drawing.Color.White
        Me.Panel102.Controls.Add(Me.Panel4)
        Me.Panel102.Controls.Add(Me.Panel210)
        Me.Panel102.Controls.Add(Me.Panel217)
        Me.Panel102.Controls.Add(Me.Panel240)
        Me.Panel102.Location = New System.Drawing.Point(229, 61)
        Me.Panel102.Name = "Panel102"
        Me.Panel102.Size = New System.Drawing.Size(789, 639)
        Me.Panel102.TabIndex = 16
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.White
        Me.Panel4.Controls.Add(Me.Panel6)
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Location = New System.Drawing.Point(0, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(787, 438)
        Me.Panel4.TabIndex = 124
        '
        'Panel6
        '
        Me.Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel6.Controls.Add(Me.Button8)
        Me.Panel6.Controls.Add(Me.Button6)
        Me.Panel6.Controls.Add(Me.btnDownloadTicket)
        Me.Panel6.Controls.Add(Me.Button9)
        Me.Panel6.Controls.Add(Me.Button10)
        Me.Panel6.Controls.Add(Me.Button7)
        Me.Panel6.Controls.Add(Me.TextBox1)
        Me.Panel6.Controls.Add(Me.TextBox5)
        Me.Panel6.Controls.Add(Me.Label51)
        Me.Panel6.Controls.Add(Me.TextBox4)
        Me.Panel6.Controls.Add(Me.Label50)
        Me.Panel6.Controls.Add(Me.TextBox3)
        Me.Panel6.Controls.Add(Me.Label49)
        Me.Panel6.Controls.Add(Me.TextBox2)
        Me.Panel6.Controls.Add(Me.Label48)
        Me.Panel6.Controls.Add(Me.Label47)
        Me.Panel6.Location = New System.Drawing.Point(11, 135)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(770, 303)
        Me.Panel6.TabIndex = 1
        '
        'Button8
        '
        Me.Button8.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button8.FlatAppearance.BorderSize = 0
        Me.Button8.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button8.Location = New System.Drawing.Point(389, 225)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(190, 62)
        Me.Button8.TabIndex = 126
        Me.Button8.Text = "CONFIGURA PROVIDER MAIL"
        Me.Button8.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button8.UseVisualStyleBackColor = False
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button6.FlatAppearance.BorderSize = 0
        Me.Button6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button6.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button6.Location = New System.Drawing.Point(203, 225)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(179, 62)
        Me.Button6.TabIndex = 125
        Me.Button6.Text = " SCARICA SCONTRINO E INVIA MAIL"
        Me.Button6.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button6.UseVisualStyleBackColor = False
        '
        'btnDownloadTicket
        '
        Me.btnDownloadTicket.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.btnDownloadTicket.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDownloadTicket.FlatAppearance.BorderSize = 0
        Me.btnDownloadTicket.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.btnDownloadTicket.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.btnDownloadTicket.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDownloadTicket.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDownloadTicket.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.btnDownloadTicket.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDownloadTicket.Location = New System.Drawing.Point(17, 225)
        Me.btnDownloadTicket.Name = "btnDownloadTicket"
        Me.btnDownloadTicket.Size = New System.Drawing.Size(179, 62)
        Me.btnDownloadTicket.TabIndex = 124
        Me.btnDownloadTicket.Text = " SCARICA SCONTRINO SU FILE PDF"
        Me.btnDownloadTicket.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDownloadTicket.UseVisualStyleBackColor = False
        '
        'Button9
        '
        Me.Button9.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button9.FlatAppearance.BorderSize = 0
        Me.Button9.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button9.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button9.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button9.Location = New System.Drawing.Point(523, 41)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(235, 62)
        Me.Button9.TabIndex = 122
        Me.Button9.Text = " INSERIMENTO MANUALE"
        Me.Button9.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button9.UseVisualStyleBackColor = False
        '
        'Button10
        '
        Me.Button10.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button10.FlatAppearance.BorderSize = 0
        Me.Button10.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button10.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button10.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button10.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button10.Location = New System.Drawing.Point(626, 155)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(131, 57)
        Me.Button10.TabIndex = 123
        Me.Button10.Text = "SIMULA LETTURA QR CODE"
        Me.Button10.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button10.UseVisualStyleBackColor = False
        '
        'Button7
        '
        Me.Button7.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button7.FlatAppearance.BorderSize = 0
        Me.Button7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button7.Location = New System.Drawing.Point(590, 225)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(168, 62)
        Me.Button7.TabIndex = 120
        Me.Button7.Text = " GENERA QR CODE SU FILE PDF"
        Me.Button7.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button7.UseVisualStyleBackColor = False
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.LightGray
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.ForeColor = System.Drawing.Color.Black
        Me.TextBox1.Location = New System.Drawing.Point(624, 66)
        Me.TextBox1.MaxLength = 1000
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(10, 14)
        Me.TextBox1.TabIndex = 119
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox5
        '
        Me.TextBox5.BackColor = System.Drawing.Color.White
        Me.TextBox5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox5.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox5.ForeColor = System.Drawing.Color.Black
        Me.TextBox5.Location = New System.Drawing.Point(400, 122)
        Me.TextBox5.MaxLength = 100
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(359, 26)
        Me.TextBox5.TabIndex = 10
        Me.TextBox5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label51
        '
        Me.Label51.AutoSize = True
        Me.Label51.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(403, 100)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(47, 18)
        Me.Label51.TabIndex = 9
        Me.Label51.Text = "Nome"
        '
        'TextBox4
        '
        Me.TextBox4.BackColor = System.Drawing.Color.White
        Me.TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox4.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox4.ForeColor = System.Drawing.Color.Black
        Me.TextBox4.Location = New System.Drawing.Point(18, 122)
        Me.TextBox4.MaxLength = 100
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(376, 26)
        Me.TextBox4.TabIndex = 8
        Me.TextBox4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(21, 100)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(70, 18)
        Me.Label50.TabIndex = 7
        Me.Label50.Text = "Cognome"
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.Color.White
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox3.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.ForeColor = System.Drawing.Color.Black
        Me.TextBox3.Location = New System.Drawing.Point(18, 178)
        Me.TextBox3.MaxLength = 100
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(450, 26)
        Me.TextBox3.TabIndex = 6
        Me.TextBox3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label49
        '
        Me.Label49.AutoSize = True
        Me.Label49.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(21, 156)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(51, 18)
        Me.Label49.TabIndex = 5
        Me.Label49.Text = "Email: "
        '
        'TextBox2
        '
        Me.TextBox2.BackColor = System.Drawing.Color.White
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.ForeColor = System.Drawing.Color.Black
        Me.TextBox2.Location = New System.Drawing.Point(18, 60)
        Me.TextBox2.MaxLength = 9
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(131, 26)
        Me.TextBox2.TabIndex = 4
        Me.TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(21, 38)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(50, 18)
        Me.Label48.TabIndex = 3
        Me.Label48.Text = "Codice"
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(4, 5)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(329, 23)
        Me.Label47.TabIndex = 1
        Me.Label47.Text = "Leggi PDF Scontrino Elettronico da RT"
        '
        'Panel5
        '
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add(Me.Button5)
        Me.Panel5.Controls.Add(Me.TextBox11)
        Me.Panel5.Controls.Add(Me.Label46)
        Me.Panel5.Controls.Add(Me.Label45)
        Me.Panel5.Location = New System.Drawing.Point(11, 6)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(776, 125)
        Me.Panel5.TabIndex = 0
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button5.FlatAppearance.BorderSize = 0
        Me.Button5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button5.Location = New System.Drawing.Point(524, 28)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(235, 62)
        Me.Button5.TabIndex = 117
        Me.Button5.Text = " APRI TRANSAZIONE"
        Me.Button5.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button5.UseVisualStyleBackColor = False
        '
        'TextBox11
        '
        Me.TextBox11.BackColor = System.Drawing.Color.White
        Me.TextBox11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox11.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox11.ForeColor = System.Drawing.Color.Black
        Me.TextBox11.Location = New System.Drawing.Point(127, 50)
        Me.TextBox11.MaxLength = 9
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(165, 27)
        Me.TextBox11.TabIndex = 2
        Me.TextBox11.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(57, 54)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(67, 19)
        Me.Label46.TabIndex = 1
        Me.Label46.Text = "Codice: "
        '
        'Label45
        '
        Me.Label45.AutoSize = True
        Me.Label45.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(4, 5)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(348, 23)
        Me.Label45.TabIndex = 0
        Me.Label45.Text = "Inserimento codice Scontrino Elettronico"
        '
        'Panel217
        '
        Me.Panel217.Controls.Add(Me.Button4)
        Me.Panel217.Controls.Add(Me.ListBox2)
        Me.Panel217.Controls.Add(Me.Label44)
        Me.Panel217.Controls.Add(Me.Button3)
        Me.Panel217.Controls.Add(Me.Label43)
        Me.Panel217.Controls.Add(Me.Label42)
        Me.Panel217.Controls.Add(Me.Button2)
        Me.Panel217.Controls.Add(Me.Label41)
        Me.Panel217.Location = New System.Drawing.Point(10, 10)
        Me.Panel217.Name = "Panel217"
        Me.Panel217.Size = New System.Drawing.Size(770, 422)
        Me.Panel217.TabIndex = 21
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button4.FlatAppearance.BorderSize = 0
        Me.Button4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button4.Location = New System.Drawing.Point(494, 185)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(264, 57)
        Me.Button4.TabIndex = 123
        Me.Button4.Text = "INVIA ALL'A.d.E XML SELEZIONATO"
        Me.Button4.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button4.UseVisualStyleBackColor = False
        '
        'ListBox2
        '
        Me.ListBox2.BackColor = System.Drawing.Color.White
        Me.ListBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox2.ForeColor = System.Drawing.Color.Black
        Me.ListBox2.FormattingEnabled = True
        Me.ListBox2.ItemHeight = 16
        Me.ListBox2.Location = New System.Drawing.Point(30, 184)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(438, 194)
        Me.ListBox2.TabIndex = 122
        '
        'Label44
        '
        Me.Label44.AutoSize = True
        Me.Label44.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(32, 159)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(259, 19)
        Me.Label44.TabIndex = 121
        Me.Label44.Text = "Elenco File XML Esportati da inviare"
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button3.FlatAppearance.BorderSize = 0
        Me.Button3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button3.Location = New System.Drawing.Point(627, 97)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(131, 57)
        Me.Button3.TabIndex = 120
        Me.Button3.Text = "SELEZIONA CARTELLA"
        Me.Button3.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Label43
        '
        Me.Label43.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label43.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(27, 118)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(581, 23)
        Me.Label43.TabIndex = 119
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(29, 93)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(267, 19)
        Me.Label42.TabIndex = 118
        Me.Label42.Text = "Cartella dei File XML dei Corrispettivi"
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button2.FlatAppearance.BorderSize = 0
        Me.Button2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button2.Location = New System.Drawing.Point(494, 8)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(264, 57)
        Me.Button2.TabIndex = 117
        Me.Button2.Text = " AVVIA SERVIZIO WEB RT"
        Me.Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Label41
        '
        Me.Label41.AutoSize = True
        Me.Label41.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(9, 7)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(214, 23)
        Me.Label41.TabIndex = 0
        Me.Label41.Text = "Trasmissioni Corrispettivi"
        '
        'Panel240
        '
        Me.Panel240.Controls.Add(Me.ListBox4)
        Me.Panel240.Controls.Add(Me.CheckBox92)
        Me.Panel240.Controls.Add(Me.Button132)
        Me.Panel240.Controls.Add(Me.Button131)
        Me.Panel240.Controls.Add(Me.ListBox1)
        Me.Panel240.Location = New System.Drawing.Point(5, 452)
        Me.Panel240.Name = "Panel240"
        Me.Panel240.Size = New System.Drawing.Size(776, 182)
        Me.Panel240.TabIndex = 1
        '
        'ListBox4
        '
        Me.ListBox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox4.FormattingEnabled = True
        Me.ListBox4.Location = New System.Drawing.Point(708, 8)
        Me.ListBox4.Name = "ListBox4"
        Me.ListBox4.Size = New System.Drawing.Size(55, 17)
        Me.ListBox4.TabIndex = 119
        Me.ListBox4.Visible = False
        '
        'CheckBox92
        '
        Me.CheckBox92.AutoSize = True
        Me.CheckBox92.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox92.Location = New System.Drawing.Point(6, 10)
        Me.CheckBox92.Name = "CheckBox92"
        Me.CheckBox92.Size = New System.Drawing.Size(152, 18)
        Me.CheckBox92.TabIndex = 118
        Me.CheckBox92.Text = "Abilita Monitor Runtime"
        Me.CheckBox92.UseVisualStyleBackColor = True
        '
        'Button132
        '
        Me.Button132.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button132.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button132.FlatAppearance.BorderSize = 0
        Me.Button132.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button132.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button132.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button132.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button132.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button132.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button132.Location = New System.Drawing.Point(641, 118)
        Me.Button132.Name = "Button132"
        Me.Button132.Size = New System.Drawing.Size(131, 57)
        Me.Button132.TabIndex = 117
        Me.Button132.Text = "SALVA MONITOR"
        Me.Button132.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button132.UseVisualStyleBackColor = False
        '
        'Button131
        '
        Me.Button131.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button131.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button131.FlatAppearance.BorderSize = 0
        Me.Button131.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button131.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button131.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button131.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button131.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button131.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button131.Location = New System.Drawing.Point(641, 37)
        Me.Button131.Name = "Button131"
        Me.Button131.Size = New System.Drawing.Size(131, 57)
        Me.Button131.TabIndex = 116
        Me.Button131.Text = " PULISCI MONITOR"
        Me.Button131.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button131.UseVisualStyleBackColor = False
        '
        'ListBox1
        '
        Me.ListBox1.BackColor = System.Drawing.Color.White
        Me.ListBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ForeColor = System.Drawing.Color.Black
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 14
        Me.ListBox1.Location = New System.Drawing.Point(3, 36)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(632, 142)
        Me.ListBox1.TabIndex = 0
        '
        'Panel210
        '
        Me.Panel210.Controls.Add(Me.Panel212)
        Me.Panel210.Controls.Add(Me.Panel222)
        Me.Panel210.Controls.Add(Me.Panel215)
        Me.Panel210.Controls.Add(Me.Panel213)
        Me.Panel210.Controls.Add(Me.Panel211)
        Me.Panel210.Controls.Add(Me.Panel216)
        Me.Panel210.Controls.Add(Me.Panel214)
        Me.Panel210.Location = New System.Drawing.Point(2, 3)
        Me.Panel210.Name = "Panel210"
        Me.Panel210.Size = New System.Drawing.Size(785, 443)
        Me.Panel210.TabIndex = 20
        '
        'Panel222
        '
        Me.Panel222.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel222.Controls.Add(Me.Button803)
        Me.Panel222.Controls.Add(Me.Button802)
        Me.Panel222.Controls.Add(Me.Label801)
        Me.Panel222.Controls.Add(Me.TextBox801)
        Me.Panel222.Location = New System.Drawing.Point(101, 109)
        Me.Panel222.Name = "Panel222"
        Me.Panel222.Size = New System.Drawing.Size(583, 224)
        Me.Panel222.TabIndex = 27
        '
        'Button803
        '
        Me.Button803.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button803.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button803.FlatAppearance.BorderSize = 0
        Me.Button803.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button803.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button803.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button803.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button803.Location = New System.Drawing.Point(345, 152)
        Me.Button803.Name = "Button803"
        Me.Button803.Size = New System.Drawing.Size(196, 58)
        Me.Button803.TabIndex = 103
        Me.Button803.Text = "ANNULLA"
        Me.Button803.UseVisualStyleBackColor = False
        '
        'Button802
        '
        Me.Button802.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button802.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button802.FlatAppearance.BorderSize = 0
        Me.Button802.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button802.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button802.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button802.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button802.Location = New System.Drawing.Point(39, 152)
        Me.Button802.Name = "Button802"
        Me.Button802.Size = New System.Drawing.Size(196, 58)
        Me.Button802.TabIndex = 102
        Me.Button802.Text = "ACCEDI"
        Me.Button802.UseVisualStyleBackColor = False
        '
        'Label801
        '
        Me.Label801.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label801.ForeColor = System.Drawing.Color.Black
        Me.Label801.Location = New System.Drawing.Point(158, 42)
        Me.Label801.Name = "Label801"
        Me.Label801.Size = New System.Drawing.Size(265, 18)
        Me.Label801.TabIndex = 100
        Me.Label801.Text = "PASSWORD tecnico qualificato"
        Me.Label801.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TextBox801
        '
        Me.TextBox801.BackColor = System.Drawing.Color.White
        Me.TextBox801.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox801.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox801.ForeColor = System.Drawing.Color.Black
        Me.TextBox801.Location = New System.Drawing.Point(155, 67)
        Me.TextBox801.MaxLength = 50
        Me.TextBox801.Name = "TextBox801"
        Me.TextBox801.Size = New System.Drawing.Size(274, 26)
        Me.TextBox801.TabIndex = 99
        Me.TextBox801.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Panel215
        '
        Me.Panel215.Controls.Add(Me.CheckBox257)
        Me.Panel215.Controls.Add(Me.Button505)
        Me.Panel215.Controls.Add(Me.CheckBox256)
        Me.Panel215.Controls.Add(Me.CheckBox105)
        Me.Panel215.Controls.Add(Me.CheckBox104)
        Me.Panel215.Controls.Add(Me.CheckBox103)
        Me.Panel215.Controls.Add(Me.CheckBox102)
        Me.Panel215.Controls.Add(Me.Label395)
        Me.Panel215.Location = New System.Drawing.Point(5, 66)
        Me.Panel215.Name = "Panel215"
        Me.Panel215.Size = New System.Drawing.Size(773, 310)
        Me.Panel215.TabIndex = 25
        '
        'CheckBox257
        '
        Me.CheckBox257.AutoSize = True
        Me.CheckBox257.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox257.Location = New System.Drawing.Point(20, 242)
        Me.CheckBox257.Name = "CheckBox257"
        Me.CheckBox257.Size = New System.Drawing.Size(531, 22)
        Me.CheckBox257.TabIndex = 132
        Me.CheckBox257.Text = "Attiva chiusura Automatica PERIODO INATTIVO all'avvio di telreRio"
        Me.CheckBox257.UseVisualStyleBackColor = True
        '
        'Button505
        '
        Me.Button505.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button505.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button505.FlatAppearance.BorderSize = 0
        Me.Button505.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button505.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button505.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button505.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button505.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button505.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button505.Location = New System.Drawing.Point(601, 232)
        Me.Button505.Name = "Button505"
        Me.Button505.Size = New System.Drawing.Size(146, 57)
        Me.Button505.TabIndex = 131
        Me.Button505.Text = "SALVA"
        Me.Button505.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button505.UseVisualStyleBackColor = False
        '
        'CheckBox256
        '
        Me.CheckBox256.AutoSize = True
        Me.CheckBox256.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox256.Location = New System.Drawing.Point(20, 204)
        Me.CheckBox256.Name = "CheckBox256"
        Me.CheckBox256.Size = New System.Drawing.Size(639, 22)
        Me.CheckBox256.TabIndex = 130
        Me.CheckBox256.Text = "Attiva invio automatico del comando di chiusura del PERIODO INATTIVO su Server di " &
    "Stampa"
        Me.CheckBox256.UseVisualStyleBackColor = True
        '
        'CheckBox105
        '
        Me.CheckBox105.AutoSize = True
        Me.CheckBox105.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox105.Location = New System.Drawing.Point(20, 166)
        Me.CheckBox105.Name = "CheckBox105"
        Me.CheckBox105.Size = New System.Drawing.Size(335, 22)
        Me.CheckBox105.TabIndex = 127
        Me.CheckBox105.Text = "Attiva annullo documento Fiscale per Fine Carta"
        Me.CheckBox105.UseVisualStyleBackColor = True
        '
        'CheckBox104
        '
        Me.CheckBox104.AutoSize = True
        Me.CheckBox104.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox104.Location = New System.Drawing.Point(20, 128)
        Me.CheckBox104.Name = "CheckBox104"
        Me.CheckBox104.Size = New System.Drawing.Size(229, 22)
        Me.CheckBox104.TabIndex = 126
        Me.CheckBox104.Text = "Attiva Check Formato Comandi"
        Me.CheckBox104.UseVisualStyleBackColor = True
        Me.CheckBox104.Visible = False
        '
        'CheckBox103
        '
        Me.CheckBox103.AutoSize = True
        Me.CheckBox103.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox103.Location = New System.Drawing.Point(20, 91)
        Me.CheckBox103.Name = "CheckBox103"
        Me.CheckBox103.Size = New System.Drawing.Size(542, 22)
        Me.CheckBox103.TabIndex = 125
        Me.CheckBox103.Text = "Attiva Usa Aliquota IVA del Reparto anche se dichiarata nel comando di vendita"
        Me.CheckBox103.UseVisualStyleBackColor = True
        '
        'CheckBox102
        '
        Me.CheckBox102.AutoSize = True
        Me.CheckBox102.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox102.Location = New System.Drawing.Point(20, 53)
        Me.CheckBox102.Name = "CheckBox102"
        Me.CheckBox102.Size = New System.Drawing.Size(184, 22)
        Me.CheckBox102.TabIndex = 124
        Me.CheckBox102.Text = "Attiva Descrizioni a capo"
        Me.CheckBox102.UseVisualStyleBackColor = True
        '
        'Label395
        '
        Me.Label395.AutoSize = True
        Me.Label395.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label395.ForeColor = System.Drawing.Color.Black
        Me.Label395.Location = New System.Drawing.Point(16, 17)
        Me.Label395.Name = "Label395"
        Me.Label395.Size = New System.Drawing.Size(154, 18)
        Me.Label395.TabIndex = 83
        Me.Label395.Text = "Parametri generali:"
        '
        'Panel213
        '
        Me.Panel213.Controls.Add(Me.CheckBox2)
        Me.Panel213.Controls.Add(Me.CheckBox1)
        Me.Panel213.Controls.Add(Me.Button502)
        Me.Panel213.Controls.Add(Me.Button113)
        Me.Panel213.Controls.Add(Me.TextBox92)
        Me.Panel213.Controls.Add(Me.Label68)
        Me.Panel213.Controls.Add(Me.TextBox91)
        Me.Panel213.Controls.Add(Me.Label67)
        Me.Panel213.Controls.Add(Me.Button15)
        Me.Panel213.Controls.Add(Me.TextBox90)
        Me.Panel213.Controls.Add(Me.Label389)
        Me.Panel213.Controls.Add(Me.CheckBox91)
        Me.Panel213.Location = New System.Drawing.Point(9, 59)
        Me.Panel213.Name = "Panel213"
        Me.Panel213.Size = New System.Drawing.Size(770, 325)
        Me.Panel213.TabIndex = 23
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox2.Location = New System.Drawing.Point(24, 290)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(546, 22)
        Me.CheckBox2.TabIndex = 121
        Me.CheckBox2.Text = "Attiva Annullo e ristampa del Documento per Timeout risposta a comando SF20"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(24, 260)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(534, 22)
        Me.CheckBox1.TabIndex = 120
        Me.CheckBox1.Text = "Attiva Annullo Documento in caso di errore bloccante su riga di comando SF20"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Button502
        '
        Me.Button502.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button502.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button502.FlatAppearance.BorderSize = 0
        Me.Button502.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button502.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button502.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button502.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button502.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button502.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button502.Location = New System.Drawing.Point(614, 254)
        Me.Button502.Name = "Button502"
        Me.Button502.Size = New System.Drawing.Size(131, 57)
        Me.Button502.TabIndex = 119
        Me.Button502.Text = "SALVA"
        Me.Button502.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button502.UseVisualStyleBackColor = False
        '
        'Button113
        '
        Me.Button113.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button113.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button113.FlatAppearance.BorderSize = 0
        Me.Button113.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button113.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button113.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button113.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button113.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button113.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button113.Location = New System.Drawing.Point(462, 167)
        Me.Button113.Name = "Button113"
        Me.Button113.Size = New System.Drawing.Size(282, 58)
        Me.Button113.TabIndex = 112
        Me.Button113.Text = " ESTENSIONI NON UTILIZZABILI"
        Me.Button113.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button113.UseVisualStyleBackColor = False
        '
        'TextBox92
        '
        Me.TextBox92.BackColor = System.Drawing.Color.White
        Me.TextBox92.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox92.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox92.ForeColor = System.Drawing.Color.Black
        Me.TextBox92.Location = New System.Drawing.Point(297, 186)
        Me.TextBox92.MaxLength = 4
        Me.TextBox92.Name = "TextBox92"
        Me.TextBox92.Size = New System.Drawing.Size(113, 26)
        Me.TextBox92.TabIndex = 100
        Me.TextBox92.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label68.Location = New System.Drawing.Point(299, 164)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(107, 18)
        Me.Label68.TabIndex = 99
        Me.Label68.Text = "Estensione File:"
        '
        'TextBox91
        '
        Me.TextBox91.BackColor = System.Drawing.Color.White
        Me.TextBox91.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox91.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox91.ForeColor = System.Drawing.Color.Black
        Me.TextBox91.Location = New System.Drawing.Point(23, 186)
        Me.TextBox91.MaxLength = 50
        Me.TextBox91.Name = "TextBox91"
        Me.TextBox91.Size = New System.Drawing.Size(255, 26)
        Me.TextBox91.TabIndex = 98
        Me.TextBox91.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label67
        '
        Me.Label67.AutoSize = True
        Me.Label67.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label67.Location = New System.Drawing.Point(27, 164)
        Me.Label67.Name = "Label67"
        Me.Label67.Size = New System.Drawing.Size(77, 18)
        Me.Label67.TabIndex = 97
        Me.Label67.Text = "Nome File:"
        '
        'Button15
        '
        Me.Button15.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button15.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button15.FlatAppearance.BorderSize = 0
        Me.Button15.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button15.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button15.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button15.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button15.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button15.Location = New System.Drawing.Point(599, 70)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(146, 58)
        Me.Button15.TabIndex = 95
        Me.Button15.Text = "SCEGLI CARTELLA"
        Me.Button15.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button15.UseVisualStyleBackColor = False
        '
        'TextBox90
        '
        Me.TextBox90.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TextBox90.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox90.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox90.ForeColor = System.Drawing.Color.Black
        Me.TextBox90.Location = New System.Drawing.Point(23, 89)
        Me.TextBox90.Name = "TextBox90"
        Me.TextBox90.ReadOnly = True
        Me.TextBox90.Size = New System.Drawing.Size(566, 26)
        Me.TextBox90.TabIndex = 94
        '
        'Label389
        '
        Me.Label389.AutoSize = True
        Me.Label389.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label389.ForeColor = System.Drawing.Color.Black
        Me.Label389.Location = New System.Drawing.Point(15, 13)
        Me.Label389.Name = "Label389"
        Me.Label389.Size = New System.Drawing.Size(142, 18)
        Me.Label389.TabIndex = 79
        Me.Label389.Text = "Server di Stampa:"
        '
        'CheckBox91
        '
        Me.CheckBox91.AutoSize = True
        Me.CheckBox91.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox91.Location = New System.Drawing.Point(23, 61)
        Me.CheckBox91.Name = "CheckBox91"
        Me.CheckBox91.Size = New System.Drawing.Size(370, 22)
        Me.CheckBox91.TabIndex = 78
        Me.CheckBox91.Text = "Attiva Ricerca Automatica File di Stampa su Cartella: "
        Me.CheckBox91.UseVisualStyleBackColor = True
        '
        'Panel212
        '
        Me.Panel212.Controls.Add(Me.NumericUpDownTimeout)
        Me.Panel212.Controls.Add(Me.Label52)
        Me.Panel212.Controls.Add(Me.RadioButton1)
        Me.Panel212.Controls.Add(Me.Button501)
        Me.Panel212.Controls.Add(Me.NumericUpDown11)
        Me.Panel212.Controls.Add(Me.Label65)
        Me.Panel212.Controls.Add(Me.NumericUpDown10)
        Me.Panel212.Controls.Add(Me.NumericUpDown8)
        Me.Panel212.Controls.Add(Me.NumericUpDown7)
        Me.Panel212.Controls.Add(Me.NumericUpDown6)
        Me.Panel212.Controls.Add(Me.Label64)
        Me.Panel212.Controls.Add(Me.RadioButton13)
        Me.Panel212.Controls.Add(Me.RadioButton12)
        Me.Panel212.Controls.Add(Me.ComboBox50)
        Me.Panel212.Controls.Add(Me.Label63)
        Me.Panel212.Controls.Add(Me.NumericUpDown9)
        Me.Panel212.Controls.Add(Me.Label62)
        Me.Panel212.Controls.Add(Me.RadioButton11)
        Me.Panel212.Controls.Add(Me.Label388)
        Me.Panel212.Location = New System.Drawing.Point(7, 35)
        Me.Panel212.Name = "Panel212"
        Me.Panel212.Size = New System.Drawing.Size(771, 388)
        Me.Panel212.TabIndex = 22
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton1.Location = New System.Drawing.Point(32, 215)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(160, 22)
        Me.RadioButton1.TabIndex = 120
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Ethernet TCPIP DCR"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'Button501
        '
        Me.Button501.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button501.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button501.FlatAppearance.BorderSize = 0
        Me.Button501.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button501.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button501.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button501.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button501.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button501.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button501.Location = New System.Drawing.Point(603, 322)
        Me.Button501.Name = "Button501"
        Me.Button501.Size = New System.Drawing.Size(131, 57)
        Me.Button501.TabIndex = 119
        Me.Button501.Text = "SALVA"
        Me.Button501.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button501.UseVisualStyleBackColor = False
        '
        'NumericUpDown11
        '
        Me.NumericUpDown11.BackColor = System.Drawing.Color.White
        Me.NumericUpDown11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown11.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown11.ForeColor = System.Drawing.Color.Black
        Me.NumericUpDown11.Location = New System.Drawing.Point(609, 129)
        Me.NumericUpDown11.Maximum = New Decimal(New Integer() {65000, 0, 0, 0})
        Me.NumericUpDown11.Name = "NumericUpDown11"
        Me.NumericUpDown11.Size = New System.Drawing.Size(125, 26)
        Me.NumericUpDown11.TabIndex = 84
        Me.NumericUpDown11.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NumericUpDown11.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label65
        '
        Me.Label65.AutoSize = True
        Me.Label65.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label65.Location = New System.Drawing.Point(559, 132)
        Me.Label65.Name = "Label65"
        Me.Label65.Size = New System.Drawing.Size(47, 18)
        Me.Label65.TabIndex = 83
        Me.Label65.Text = "Porta:"
        '
        'NumericUpDown10
        '
        Me.NumericUpDown10.BackColor = System.Drawing.Color.White
        Me.NumericUpDown10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown10.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown10.ForeColor = System.Drawing.Color.Black
        Me.NumericUpDown10.Location = New System.Drawing.Point(490, 129)
        Me.NumericUpDown10.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.NumericUpDown10.Name = "NumericUpDown10"
        Me.NumericUpDown10.Size = New System.Drawing.Size(51, 26)
        Me.NumericUpDown10.TabIndex = 82
        Me.NumericUpDown10.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NumericUpDown8
        '
        Me.NumericUpDown8.BackColor = System.Drawing.Color.White
        Me.NumericUpDown8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown8.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown8.ForeColor = System.Drawing.Color.Black
        Me.NumericUpDown8.Location = New System.Drawing.Point(438, 129)
        Me.NumericUpDown8.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.NumericUpDown8.Name = "NumericUpDown8"
        Me.NumericUpDown8.Size = New System.Drawing.Size(51, 26)
        Me.NumericUpDown8.TabIndex = 81
        Me.NumericUpDown8.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NumericUpDown7
        '
        Me.NumericUpDown7.BackColor = System.Drawing.Color.White
        Me.NumericUpDown7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown7.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown7.ForeColor = System.Drawing.Color.Black
        Me.NumericUpDown7.Location = New System.Drawing.Point(386, 129)
        Me.NumericUpDown7.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.NumericUpDown7.Name = "NumericUpDown7"
        Me.NumericUpDown7.Size = New System.Drawing.Size(51, 26)
        Me.NumericUpDown7.TabIndex = 80
        Me.NumericUpDown7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NumericUpDown6
        '
        Me.NumericUpDown6.BackColor = System.Drawing.Color.White
        Me.NumericUpDown6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown6.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown6.ForeColor = System.Drawing.Color.Black
        Me.NumericUpDown6.Location = New System.Drawing.Point(334, 129)
        Me.NumericUpDown6.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.NumericUpDown6.Name = "NumericUpDown6"
        Me.NumericUpDown6.Size = New System.Drawing.Size(51, 26)
        Me.NumericUpDown6.TabIndex = 79
        Me.NumericUpDown6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NumericUpDown6.Value = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'Label64
        '
        Me.Label64.AutoSize = True
        Me.Label64.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label64.Location = New System.Drawing.Point(226, 132)
        Me.Label64.Name = "Label64"
        Me.Label64.Size = New System.Drawing.Size(102, 18)
        Me.Label64.TabIndex = 78
        Me.Label64.Text = "IP stampante:"
        '
        'RadioButton13
        '
        Me.RadioButton13.AutoSize = True
        Me.RadioButton13.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton13.Location = New System.Drawing.Point(32, 161)
        Me.RadioButton13.Name = "RadioButton13"
        Me.RadioButton13.Size = New System.Drawing.Size(127, 22)
        Me.RadioButton13.TabIndex = 77
        Me.RadioButton13.TabStop = True
        Me.RadioButton13.Text = "Ethernet TCPIP"
        Me.RadioButton13.UseVisualStyleBackColor = True
        '
        'RadioButton12
        '
        Me.RadioButton12.AutoSize = True
        Me.RadioButton12.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton12.Location = New System.Drawing.Point(32, 107)
        Me.RadioButton12.Name = "RadioButton12"
        Me.RadioButton12.Size = New System.Drawing.Size(114, 22)
        Me.RadioButton12.TabIndex = 68
        Me.RadioButton12.TabStop = True
        Me.RadioButton12.Text = "Ethernet UDP"
        Me.RadioButton12.UseVisualStyleBackColor = True
        '
        'ComboBox50
        '
        Me.ComboBox50.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ComboBox50.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox50.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox50.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox50.ForeColor = System.Drawing.Color.Black
        Me.ComboBox50.FormattingEnabled = True
        Me.ComboBox50.Items.AddRange(New Object() {"9600", "19200", "38400", "57600", "115200", "230400"})
        Me.ComboBox50.Location = New System.Drawing.Point(540, 52)
        Me.ComboBox50.Name = "ComboBox50"
        Me.ComboBox50.Size = New System.Drawing.Size(195, 26)
        Me.ComboBox50.TabIndex = 67
        '
        'Label63
        '
        Me.Label63.AutoSize = True
        Me.Label63.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label63.Location = New System.Drawing.Point(472, 55)
        Me.Label63.Name = "Label63"
        Me.Label63.Size = New System.Drawing.Size(62, 18)
        Me.Label63.TabIndex = 66
        Me.Label63.Text = "Velocità:"
        '
        'NumericUpDown9
        '
        Me.NumericUpDown9.BackColor = System.Drawing.Color.White
        Me.NumericUpDown9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown9.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown9.ForeColor = System.Drawing.Color.Black
        Me.NumericUpDown9.Location = New System.Drawing.Point(359, 52)
        Me.NumericUpDown9.Maximum = New Decimal(New Integer() {32, 0, 0, 0})
        Me.NumericUpDown9.Name = "NumericUpDown9"
        Me.NumericUpDown9.Size = New System.Drawing.Size(79, 26)
        Me.NumericUpDown9.TabIndex = 65
        Me.NumericUpDown9.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NumericUpDown9.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label62
        '
        Me.Label62.AutoSize = True
        Me.Label62.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label62.Location = New System.Drawing.Point(226, 55)
        Me.Label62.Name = "Label62"
        Me.Label62.Size = New System.Drawing.Size(129, 18)
        Me.Label62.TabIndex = 64
        Me.Label62.Text = "Porta COM seriale:"
        '
        'RadioButton11
        '
        Me.RadioButton11.AutoSize = True
        Me.RadioButton11.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton11.Location = New System.Drawing.Point(32, 53)
        Me.RadioButton11.Name = "RadioButton11"
        Me.RadioButton11.Size = New System.Drawing.Size(159, 22)
        Me.RadioButton11.TabIndex = 14
        Me.RadioButton11.TabStop = True
        Me.RadioButton11.Text = "RS232 / Virtual COM"
        Me.RadioButton11.UseVisualStyleBackColor = True
        '
        'Label388
        '
        Me.Label388.AutoSize = True
        Me.Label388.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label388.ForeColor = System.Drawing.Color.Black
        Me.Label388.Location = New System.Drawing.Point(8, 8)
        Me.Label388.Name = "Label388"
        Me.Label388.Size = New System.Drawing.Size(245, 18)
        Me.Label388.TabIndex = 13
        Me.Label388.Text = "Tipo di Connessione Stampante:"
        '
        'Panel211
        '
        Me.Panel211.Controls.Add(Me.Button500)
        Me.Panel211.Controls.Add(Me.RadioButton104)
        Me.Panel211.Controls.Add(Me.RadioButton103)
        Me.Panel211.Controls.Add(Me.RadioButton102)
        Me.Panel211.Controls.Add(Me.RadioButton101)
        Me.Panel211.Controls.Add(Me.Label60)
        Me.Panel211.Location = New System.Drawing.Point(3, 3)
        Me.Panel211.Name = "Panel211"
        Me.Panel211.Size = New System.Drawing.Size(775, 437)
        Me.Panel211.TabIndex = 2
        '
        'Button500
        '
        Me.Button500.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button500.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button500.FlatAppearance.BorderSize = 0
        Me.Button500.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button500.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button500.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button500.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button500.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button500.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button500.Location = New System.Drawing.Point(549, 228)
        Me.Button500.Name = "Button500"
        Me.Button500.Size = New System.Drawing.Size(131, 57)
        Me.Button500.TabIndex = 118
        Me.Button500.Text = "SALVA"
        Me.Button500.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button500.UseVisualStyleBackColor = False
        '
        'RadioButton104
        '
        Me.RadioButton104.AutoSize = True
        Me.RadioButton104.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton104.Location = New System.Drawing.Point(91, 256)
        Me.RadioButton104.Name = "RadioButton104"
        Me.RadioButton104.Size = New System.Drawing.Size(291, 29)
        Me.RadioButton104.TabIndex = 5
        Me.RadioButton104.TabStop = True
        Me.RadioButton104.Text = "Visualizzazione ECR Virtuale"
        Me.RadioButton104.UseVisualStyleBackColor = True
        '
        'RadioButton103
        '
        Me.RadioButton103.AutoSize = True
        Me.RadioButton103.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton103.Location = New System.Drawing.Point(90, 210)
        Me.RadioButton103.Name = "RadioButton103"
        Me.RadioButton103.Size = New System.Drawing.Size(267, 29)
        Me.RadioButton103.TabIndex = 4
        Me.RadioButton103.TabStop = True
        Me.RadioButton103.Text = "Visualizzazione Iconizzata"
        Me.RadioButton103.UseVisualStyleBackColor = True
        '
        'RadioButton102
        '
        Me.RadioButton102.AutoSize = True
        Me.RadioButton102.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton102.Location = New System.Drawing.Point(90, 167)
        Me.RadioButton102.Name = "RadioButton102"
        Me.RadioButton102.Size = New System.Drawing.Size(282, 29)
        Me.RadioButton102.TabIndex = 3
        Me.RadioButton102.TabStop = True
        Me.RadioButton102.Text = "Visualizzazione Minimizzata"
        Me.RadioButton102.UseVisualStyleBackColor = True
        '
        'RadioButton101
        '
        Me.RadioButton101.AutoSize = True
        Me.RadioButton101.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton101.Location = New System.Drawing.Point(90, 124)
        Me.RadioButton101.Name = "RadioButton101"
        Me.RadioButton101.Size = New System.Drawing.Size(252, 29)
        Me.RadioButton101.TabIndex = 2
        Me.RadioButton101.TabStop = True
        Me.RadioButton101.Text = "Visualizzazione Normale"
        Me.RadioButton101.UseVisualStyleBackColor = True
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label60.Location = New System.Drawing.Point(15, 12)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(206, 19)
        Me.Label60.TabIndex = 1
        Me.Label60.Text = "Modalità di esecuzione: "
        '
        'Panel216
        '
        Me.Panel216.Controls.Add(Me.Button1)
        Me.Panel216.Controls.Add(Me.Panel3)
        Me.Panel216.Controls.Add(Me.Panel2)
        Me.Panel216.Controls.Add(Me.GroupBox4)
        Me.Panel216.Controls.Add(Me.GroupBox3)
        Me.Panel216.Controls.Add(Me.GroupBox2)
        Me.Panel216.Controls.Add(Me.Label9)
        Me.Panel216.Controls.Add(Me.GroupBox1)
        Me.Panel216.Location = New System.Drawing.Point(4, 1)
        Me.Panel216.Name = "Panel216"
        Me.Panel216.Size = New System.Drawing.Size(775, 440)
        Me.Panel216.TabIndex = 26
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(312, 371)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(131, 57)
        Me.Button1.TabIndex = 131
        Me.Button1.Text = " CHIUDI INFO"
        Me.Button1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Label36)
        Me.Panel3.Controls.Add(Me.Label37)
        Me.Panel3.Location = New System.Drawing.Point(387, 325)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(381, 31)
        Me.Panel3.TabIndex = 130
        '
        'Label36
        '
        Me.Label36.BackColor = System.Drawing.Color.White
        Me.Label36.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label36.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label36.Location = New System.Drawing.Point(138, 5)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(238, 20)
        Me.Label36.TabIndex = 129
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label37
        '
        Me.Label37.BackColor = System.Drawing.Color.White
        Me.Label37.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label37.Location = New System.Drawing.Point(4, 6)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(126, 18)
        Me.Label37.TabIndex = 128
        Me.Label37.Text = "telreRio:"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.Label35)
        Me.Panel2.Controls.Add(Me.Label34)
        Me.Panel2.Location = New System.Drawing.Point(6, 325)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(380, 31)
        Me.Panel2.TabIndex = 129
        '
        'Label35
        '
        Me.Label35.BackColor = System.Drawing.Color.White
        Me.Label35.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label35.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label35.Location = New System.Drawing.Point(116, 5)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(258, 20)
        Me.Label35.TabIndex = 129
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label34
        '
        Me.Label34.BackColor = System.Drawing.Color.White
        Me.Label34.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label34.Location = New System.Drawing.Point(4, 6)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(171, 18)
        Me.Label34.TabIndex = 128
        Me.Label34.Text = "Versione OS:"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.White
        Me.GroupBox4.Controls.Add(Me.Label26)
        Me.GroupBox4.Controls.Add(Me.Label27)
        Me.GroupBox4.Controls.Add(Me.Label28)
        Me.GroupBox4.Controls.Add(Me.Label29)
        Me.GroupBox4.Controls.Add(Me.Label30)
        Me.GroupBox4.Controls.Add(Me.Label31)
        Me.GroupBox4.Controls.Add(Me.Label32)
        Me.GroupBox4.Controls.Add(Me.Label33)
        Me.GroupBox4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(386, 188)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(382, 136)
        Me.GroupBox4.TabIndex = 123
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "  Stato MEMORIA FISCALE"
        '
        'Label26
        '
        Me.Label26.BackColor = System.Drawing.Color.White
        Me.Label26.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label26.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(139, 100)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(238, 20)
        Me.Label26.TabIndex = 7
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label27.Location = New System.Drawing.Point(2, 103)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(142, 16)
        Me.Label27.TabIndex = 6
        Me.Label27.Text = "Azzeramenti rimanenti:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label28
        '
        Me.Label28.BackColor = System.Drawing.Color.White
        Me.Label28.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label28.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label28.Location = New System.Drawing.Point(139, 73)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(238, 20)
        Me.Label28.TabIndex = 5
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label29
        '
        Me.Label29.BackColor = System.Drawing.Color.White
        Me.Label29.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label29.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label29.Location = New System.Drawing.Point(139, 46)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(238, 20)
        Me.Label29.TabIndex = 4
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label30
        '
        Me.Label30.BackColor = System.Drawing.Color.White
        Me.Label30.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label30.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(139, 19)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(238, 20)
        Me.Label30.TabIndex = 3
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(2, 76)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(123, 16)
        Me.Label31.TabIndex = 2
        Me.Label31.Text = "Totale azzeramenti:"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label32.Location = New System.Drawing.Point(2, 49)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(137, 16)
        Me.Label32.TabIndex = 1
        Me.Label32.Text = "Stato Memoria fiscale:"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label33.Location = New System.Drawing.Point(2, 22)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(123, 16)
        Me.Label33.TabIndex = 0
        Me.Label33.Text = "Stato collegamento:"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.White
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.Label21)
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.Label23)
        Me.GroupBox3.Controls.Add(Me.Label24)
        Me.GroupBox3.Controls.Add(Me.Label25)
        Me.GroupBox3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(6, 188)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(381, 136)
        Me.GroupBox3.TabIndex = 122
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "  Stato DFGE"
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.White
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(117, 100)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(258, 20)
        Me.Label18.TabIndex = 7
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(6, 102)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(115, 16)
        Me.Label19.TabIndex = 6
        Me.Label19.Text = "Spazio disponibile:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.White
        Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(117, 73)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(258, 20)
        Me.Label20.TabIndex = 5
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label21
        '
        Me.Label21.BackColor = System.Drawing.Color.White
        Me.Label21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(117, 46)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(258, 20)
        Me.Label21.TabIndex = 4
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.Color.White
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(117, 19)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(258, 20)
        Me.Label22.TabIndex = 3
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(6, 75)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(104, 16)
        Me.Label23.TabIndex = 2
        Me.Label23.Text = "Giorni rimanenti:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.Location = New System.Drawing.Point(6, 49)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(101, 16)
        Me.Label24.TabIndex = 1
        Me.Label24.Text = "Data Fine DFGE:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label25.Location = New System.Drawing.Point(6, 21)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(92, 16)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "Numero DFGE:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.White
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label16)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(386, 49)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(382, 136)
        Me.GroupBox2.TabIndex = 121
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "  Stato Stampante"
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.White
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(119, 101)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(258, 20)
        Me.Label14.TabIndex = 7
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(2, 103)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(104, 16)
        Me.Label13.TabIndex = 6
        Me.Label13.Text = "Errore Hardware"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.White
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(119, 74)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(258, 20)
        Me.Label10.TabIndex = 5
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(119, 47)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(258, 20)
        Me.Label11.TabIndex = 4
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.White
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(119, 20)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(258, 20)
        Me.Label12.TabIndex = 3
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(2, 76)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(104, 16)
        Me.Label15.TabIndex = 2
        Me.Label15.Text = "Stato Taglierina:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(2, 49)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(111, 16)
        Me.Label16.TabIndex = 1
        Me.Label16.Text = "Sportello/Testina:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(2, 22)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(84, 16)
        Me.Label17.TabIndex = 0
        Me.Label17.Text = "Rotolo Carta:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(15, 12)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(141, 23)
        Me.Label9.TabIndex = 120
        Me.Label9.Text = "Info Stampante"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.White
        Me.GroupBox1.Controls.Add(Me.Label40)
        Me.GroupBox1.Controls.Add(Me.Label39)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(6, 49)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(381, 136)
        Me.GroupBox1.TabIndex = 119
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "  Dati Stampante"
        '
        'Label40
        '
        Me.Label40.BackColor = System.Drawing.Color.White
        Me.Label40.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label40.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(117, 101)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(258, 20)
        Me.Label40.TabIndex = 7
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label39.Location = New System.Drawing.Point(6, 103)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(99, 16)
        Me.Label39.TabIndex = 6
        Me.Label39.Text = "Ver.FW Fiscale:"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(117, 74)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(258, 20)
        Me.Label6.TabIndex = 5
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(117, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(258, 20)
        Me.Label5.TabIndex = 4
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.White
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(117, 20)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(258, 20)
        Me.Label4.TabIndex = 3
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Versione FW:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 49)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 16)
        Me.Label7.TabIndex = 1
        Me.Label7.Text = "S/N:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(57, 16)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Modello:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel214
        '
        Me.Panel214.Controls.Add(Me.Button504)
        Me.Panel214.Controls.Add(Me.CheckBox101)
        Me.Panel214.Controls.Add(Me.CheckBox100)
        Me.Panel214.Controls.Add(Me.CheckBox99)
        Me.Panel214.Controls.Add(Me.CheckBox98)
        Me.Panel214.Controls.Add(Me.CheckBox97)
        Me.Panel214.Controls.Add(Me.Button124)
        Me.Panel214.Controls.Add(Me.TextBox136)
        Me.Panel214.Controls.Add(Me.Label240)
        Me.Panel214.Controls.Add(Me.CheckBox96)
        Me.Panel214.Controls.Add(Me.CheckBox95)
        Me.Panel214.Controls.Add(Me.CheckBox94)
        Me.Panel214.Controls.Add(Me.CheckBox93)
        Me.Panel214.Controls.Add(Me.Label392)
        Me.Panel214.Location = New System.Drawing.Point(6, 25)
        Me.Panel214.Name = "Panel214"
        Me.Panel214.Size = New System.Drawing.Size(770, 392)
        Me.Panel214.TabIndex = 24
        '
        'Button504
        '
        Me.Button504.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button504.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button504.FlatAppearance.BorderSize = 0
        Me.Button504.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button504.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button504.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button504.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button504.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button504.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button504.Location = New System.Drawing.Point(605, 324)
        Me.Button504.Name = "Button504"
        Me.Button504.Size = New System.Drawing.Size(146, 57)
        Me.Button504.TabIndex = 120
        Me.Button504.Text = "SALVA"
        Me.Button504.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button504.UseVisualStyleBackColor = False
        '
        'CheckBox101
        '
        Me.CheckBox101.AutoSize = True
        Me.CheckBox101.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox101.Location = New System.Drawing.Point(26, 315)
        Me.CheckBox101.Name = "CheckBox101"
        Me.CheckBox101.Size = New System.Drawing.Size(223, 22)
        Me.CheckBox101.TabIndex = 106
        Me.CheckBox101.Text = "Attiva file flag ERRORE GRAVE"
        Me.CheckBox101.UseVisualStyleBackColor = True
        '
        'CheckBox100
        '
        Me.CheckBox100.AutoSize = True
        Me.CheckBox100.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox100.Location = New System.Drawing.Point(504, 277)
        Me.CheckBox100.Name = "CheckBox100"
        Me.CheckBox100.Size = New System.Drawing.Size(177, 22)
        Me.CheckBox100.TabIndex = 105
        Me.CheckBox100.Text = "Attiva file flag DISPLAY"
        Me.CheckBox100.UseVisualStyleBackColor = True
        '
        'CheckBox99
        '
        Me.CheckBox99.AutoSize = True
        Me.CheckBox99.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox99.Location = New System.Drawing.Point(269, 277)
        Me.CheckBox99.Name = "CheckBox99"
        Me.CheckBox99.Size = New System.Drawing.Size(198, 22)
        Me.CheckBox99.TabIndex = 104
        Me.CheckBox99.Text = "Attiva file flag SPORTELLO"
        Me.CheckBox99.UseVisualStyleBackColor = True
        '
        'CheckBox98
        '
        Me.CheckBox98.AutoSize = True
        Me.CheckBox98.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox98.Location = New System.Drawing.Point(26, 277)
        Me.CheckBox98.Name = "CheckBox98"
        Me.CheckBox98.Size = New System.Drawing.Size(205, 22)
        Me.CheckBox98.TabIndex = 103
        Me.CheckBox98.Text = "Attiva file flag FINE_CARTA"
        Me.CheckBox98.UseVisualStyleBackColor = True
        '
        'CheckBox97
        '
        Me.CheckBox97.AutoSize = True
        Me.CheckBox97.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox97.Location = New System.Drawing.Point(27, 239)
        Me.CheckBox97.Name = "CheckBox97"
        Me.CheckBox97.Size = New System.Drawing.Size(173, 22)
        Me.CheckBox97.TabIndex = 102
        Me.CheckBox97.Text = "Attiva file flag ERRORE"
        Me.CheckBox97.UseVisualStyleBackColor = True
        '
        'Button124
        '
        Me.Button124.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button124.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button124.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button124.FlatAppearance.BorderSize = 0
        Me.Button124.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button124.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button124.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button124.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button124.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button124.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button124.Location = New System.Drawing.Point(605, 63)
        Me.Button124.Name = "Button124"
        Me.Button124.Size = New System.Drawing.Size(146, 58)
        Me.Button124.TabIndex = 101
        Me.Button124.Text = "SCEGLI CARTELLA"
        Me.Button124.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button124.UseVisualStyleBackColor = False
        '
        'TextBox136
        '
        Me.TextBox136.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TextBox136.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox136.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox136.ForeColor = System.Drawing.Color.Black
        Me.TextBox136.Location = New System.Drawing.Point(26, 80)
        Me.TextBox136.Name = "TextBox136"
        Me.TextBox136.ReadOnly = True
        Me.TextBox136.Size = New System.Drawing.Size(566, 26)
        Me.TextBox136.TabIndex = 100
        '
        'Label240
        '
        Me.Label240.AutoSize = True
        Me.Label240.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label240.Location = New System.Drawing.Point(29, 54)
        Me.Label240.Name = "Label240"
        Me.Label240.Size = New System.Drawing.Size(240, 18)
        Me.Label240.TabIndex = 99
        Me.Label240.Text = "Cartella Salvataggio File LOG e Flag:"
        '
        'CheckBox96
        '
        Me.CheckBox96.AutoSize = True
        Me.CheckBox96.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox96.Location = New System.Drawing.Point(27, 201)
        Me.CheckBox96.Name = "CheckBox96"
        Me.CheckBox96.Size = New System.Drawing.Size(195, 22)
        Me.CheckBox96.TabIndex = 84
        Me.CheckBox96.Text = "Attiva file flag SEMAFORO"
        Me.CheckBox96.UseVisualStyleBackColor = True
        '
        'CheckBox95
        '
        Me.CheckBox95.AutoSize = True
        Me.CheckBox95.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox95.Location = New System.Drawing.Point(27, 163)
        Me.CheckBox95.Name = "CheckBox95"
        Me.CheckBox95.Size = New System.Drawing.Size(165, 22)
        Me.CheckBox95.TabIndex = 83
        Me.CheckBox95.Text = "Attiva Response XML"
        Me.CheckBox95.UseVisualStyleBackColor = True
        '
        'CheckBox94
        '
        Me.CheckBox94.AutoSize = True
        Me.CheckBox94.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox94.Location = New System.Drawing.Point(220, 125)
        Me.CheckBox94.Name = "CheckBox94"
        Me.CheckBox94.Size = New System.Drawing.Size(155, 22)
        Me.CheckBox94.TabIndex = 82
        Me.CheckBox94.Text = "Attiva LOG Verbose"
        Me.CheckBox94.UseVisualStyleBackColor = True
        '
        'CheckBox93
        '
        Me.CheckBox93.AutoSize = True
        Me.CheckBox93.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox93.Location = New System.Drawing.Point(27, 125)
        Me.CheckBox93.Name = "CheckBox93"
        Me.CheckBox93.Size = New System.Drawing.Size(166, 22)
        Me.CheckBox93.TabIndex = 81
        Me.CheckBox93.Text = "Attiva LOG Compatto"
        Me.CheckBox93.UseVisualStyleBackColor = True
        '
        'Label392
        '
        Me.Label392.AutoSize = True
        Me.Label392.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label392.ForeColor = System.Drawing.Color.Black
        Me.Label392.Location = New System.Drawing.Point(23, 14)
        Me.Label392.Name = "Label392"
        Me.Label392.Size = New System.Drawing.Size(177, 18)
        Me.Label392.TabIndex = 80
        Me.Label392.Text = "LOG e File di Risposta:"
        '
        'Panel24
        '
        Me.Panel24.BackColor = System.Drawing.Color.White
        Me.Panel24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel24.Controls.Add(Me.PictureBox3)
        Me.Panel24.Controls.Add(Me.Label223)
        Me.Panel24.Location = New System.Drawing.Point(409, 328)
        Me.Panel24.Name = "Panel24"
        Me.Panel24.Size = New System.Drawing.Size(428, 70)
        Me.Panel24.TabIndex = 27
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(104, 37)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(220, 19)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 45
        Me.PictureBox3.TabStop = False
        '
        'Label223
        '
        Me.Label223.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label223.Location = New System.Drawing.Point(7, 8)
        Me.Label223.Name = "Label223"
        Me.Label223.Size = New System.Drawing.Size(420, 13)
        Me.Label223.TabIndex = 44
        Me.Label223.Text = "Label223"
        '
        'Panel200
        '
        Me.Panel200.Controls.Add(Me.Button215)
        Me.Panel200.Controls.Add(Me.Button201)
        Me.Panel200.Controls.Add(Me.Button202)
        Me.Panel200.Controls.Add(Me.Button203)
        Me.Panel200.Controls.Add(Me.Button204)
        Me.Panel200.Controls.Add(Me.Button207)
        Me.Panel200.Controls.Add(Me.Button208)
        Me.Panel200.Controls.Add(Me.Button209)
        Me.Panel200.Controls.Add(Me.Button212)
        Me.Panel200.Controls.Add(Me.Button211)
        Me.Panel200.Controls.Add(Me.Button210)
        Me.Panel200.Controls.Add(Me.Button206)
        Me.Panel200.Controls.Add(Me.Button205)
        Me.Panel200.Location = New System.Drawing.Point(1, 62)
        Me.Panel200.Name = "Panel200"
        Me.Panel200.Size = New System.Drawing.Size(227, 639)
        Me.Panel200.TabIndex = 17
        '
        'Button215
        '
        Me.Button215.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button215.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button215.FlatAppearance.BorderSize = 0
        Me.Button215.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button215.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button215.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button215.Image = CType(resources.GetObject("Button215.Image"), System.Drawing.Image)
        Me.Button215.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button215.Location = New System.Drawing.Point(3, 394)
        Me.Button215.Name = "Button215"
        Me.Button215.Size = New System.Drawing.Size(220, 48)
        Me.Button215.TabIndex = 23
        Me.Button215.Text = "     Scontrino Elettronico"
        Me.Button215.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button215.UseVisualStyleBackColor = False
        '
        'Button201
        '
        Me.Button201.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button201.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button201.FlatAppearance.BorderSize = 0
        Me.Button201.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button201.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button201.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button201.Image = CType(resources.GetObject("Button201.Image"), System.Drawing.Image)
        Me.Button201.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button201.Location = New System.Drawing.Point(3, 2)
        Me.Button201.Name = "Button201"
        Me.Button201.Size = New System.Drawing.Size(220, 48)
        Me.Button201.TabIndex = 22
        Me.Button201.Text = "     Modalità Esecuzione FPiD"
        Me.Button201.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button201.UseVisualStyleBackColor = False
        '
        'Button202
        '
        Me.Button202.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button202.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button202.FlatAppearance.BorderSize = 0
        Me.Button202.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button202.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button202.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button202.Image = CType(resources.GetObject("Button202.Image"), System.Drawing.Image)
        Me.Button202.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button202.Location = New System.Drawing.Point(3, 51)
        Me.Button202.Name = "Button202"
        Me.Button202.Size = New System.Drawing.Size(220, 48)
        Me.Button202.TabIndex = 21
        Me.Button202.Text = "       Info Stampante"
        Me.Button202.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button202.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button202.UseVisualStyleBackColor = False
        '
        'Button203
        '
        Me.Button203.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button203.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button203.FlatAppearance.BorderSize = 0
        Me.Button203.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button203.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button203.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button203.Image = CType(resources.GetObject("Button203.Image"), System.Drawing.Image)
        Me.Button203.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button203.Location = New System.Drawing.Point(3, 100)
        Me.Button203.Name = "Button203"
        Me.Button203.Size = New System.Drawing.Size(220, 48)
        Me.Button203.TabIndex = 20
        Me.Button203.Text = "     Connessione RT"
        Me.Button203.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button203.UseVisualStyleBackColor = False
        '
        'Button204
        '
        Me.Button204.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button204.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button204.FlatAppearance.BorderSize = 0
        Me.Button204.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button204.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button204.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button204.Image = CType(resources.GetObject("Button204.Image"), System.Drawing.Image)
        Me.Button204.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button204.Location = New System.Drawing.Point(3, 149)
        Me.Button204.Name = "Button204"
        Me.Button204.Size = New System.Drawing.Size(220, 48)
        Me.Button204.TabIndex = 19
        Me.Button204.Text = "     Server di Stampa"
        Me.Button204.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button204.UseVisualStyleBackColor = False
        '
        'Button207
        '
        Me.Button207.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button207.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button207.FlatAppearance.BorderSize = 0
        Me.Button207.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button207.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button207.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button207.Image = CType(resources.GetObject("Button207.Image"), System.Drawing.Image)
        Me.Button207.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button207.Location = New System.Drawing.Point(3, 296)
        Me.Button207.Name = "Button207"
        Me.Button207.Size = New System.Drawing.Size(220, 48)
        Me.Button207.TabIndex = 18
        Me.Button207.Text = "     Configurazione RT"
        Me.Button207.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button207.UseVisualStyleBackColor = False
        '
        'Button208
        '
        Me.Button208.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button208.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button208.FlatAppearance.BorderSize = 0
        Me.Button208.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button208.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button208.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button208.Image = CType(resources.GetObject("Button208.Image"), System.Drawing.Image)
        Me.Button208.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button208.Location = New System.Drawing.Point(3, 345)
        Me.Button208.Name = "Button208"
        Me.Button208.Size = New System.Drawing.Size(220, 48)
        Me.Button208.TabIndex = 17
        Me.Button208.Text = "     Uso come ECR"
        Me.Button208.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button208.UseVisualStyleBackColor = False
        '
        'Button209
        '
        Me.Button209.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button209.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button209.FlatAppearance.BorderSize = 0
        Me.Button209.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button209.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button209.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button209.Image = CType(resources.GetObject("Button209.Image"), System.Drawing.Image)
        Me.Button209.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button209.Location = New System.Drawing.Point(3, 443)
        Me.Button209.Name = "Button209"
        Me.Button209.Size = New System.Drawing.Size(220, 48)
        Me.Button209.TabIndex = 16
        Me.Button209.Text = "     Lettura DFGE"
        Me.Button209.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button209.UseVisualStyleBackColor = False
        '
        'Button212
        '
        Me.Button212.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button212.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button212.FlatAppearance.BorderSize = 0
        Me.Button212.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button212.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button212.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button212.Image = CType(resources.GetObject("Button212.Image"), System.Drawing.Image)
        Me.Button212.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button212.Location = New System.Drawing.Point(3, 590)
        Me.Button212.Name = "Button212"
        Me.Button212.Size = New System.Drawing.Size(220, 47)
        Me.Button212.TabIndex = 15
        Me.Button212.Text = "  Pannello del Tecnico"
        Me.Button212.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button212.UseVisualStyleBackColor = False
        '
        'Button211
        '
        Me.Button211.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button211.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button211.FlatAppearance.BorderSize = 0
        Me.Button211.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button211.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button211.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button211.Image = CType(resources.GetObject("Button211.Image"), System.Drawing.Image)
        Me.Button211.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button211.Location = New System.Drawing.Point(3, 541)
        Me.Button211.Name = "Button211"
        Me.Button211.Size = New System.Drawing.Size(220, 48)
        Me.Button211.TabIndex = 14
        Me.Button211.Text = "    Trasmissioni Lotteria"
        Me.Button211.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button211.UseVisualStyleBackColor = False
        '
        'Button210
        '
        Me.Button210.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button210.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button210.FlatAppearance.BorderSize = 0
        Me.Button210.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button210.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button210.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button210.Image = CType(resources.GetObject("Button210.Image"), System.Drawing.Image)
        Me.Button210.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button210.Location = New System.Drawing.Point(3, 492)
        Me.Button210.Name = "Button210"
        Me.Button210.Size = New System.Drawing.Size(220, 48)
        Me.Button210.TabIndex = 13
        Me.Button210.Text = "   Trasmissioni Corrispettivi"
        Me.Button210.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button210.UseVisualStyleBackColor = False
        '
        'Button206
        '
        Me.Button206.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button206.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button206.FlatAppearance.BorderSize = 0
        Me.Button206.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button206.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button206.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button206.Image = CType(resources.GetObject("Button206.Image"), System.Drawing.Image)
        Me.Button206.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button206.Location = New System.Drawing.Point(3, 247)
        Me.Button206.Name = "Button206"
        Me.Button206.Size = New System.Drawing.Size(220, 48)
        Me.Button206.TabIndex = 9
        Me.Button206.Text = "      Parametri generali"
        Me.Button206.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button206.UseVisualStyleBackColor = False
        '
        'Button205
        '
        Me.Button205.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button205.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button205.FlatAppearance.BorderSize = 0
        Me.Button205.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button205.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button205.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button205.Image = CType(resources.GetObject("Button205.Image"), System.Drawing.Image)
        Me.Button205.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button205.Location = New System.Drawing.Point(3, 198)
        Me.Button205.Name = "Button205"
        Me.Button205.Size = New System.Drawing.Size(220, 48)
        Me.Button205.TabIndex = 8
        Me.Button205.Text = "   LOG e File di Risposta"
        Me.Button205.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button205.UseVisualStyleBackColor = False
        '
        'CheckCodaServer
        '
        '
        'Timer_FinePI
        '
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.ForeColor = System.Drawing.Color.Black
        Me.Label52.Location = New System.Drawing.Point(11, 258)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(177, 18)
        Me.Label52.TabIndex = 121
        Me.Label52.Text = "Timeout risposta (ms):"
        '
        'NumericUpDownTimeout
        '
        Me.NumericUpDownTimeout.BackColor = System.Drawing.Color.White
        Me.NumericUpDownTimeout.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDownTimeout.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDownTimeout.ForeColor = System.Drawing.Color.Black
        Me.NumericUpDownTimeout.Location = New System.Drawing.Point(34, 298)
        Me.NumericUpDownTimeout.Maximum = New Decimal(New Integer() {180000, 0, 0, 0})
        Me.NumericUpDownTimeout.Minimum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDownTimeout.Name = "NumericUpDownTimeout"
        Me.NumericUpDownTimeout.Size = New System.Drawing.Size(125, 26)
        Me.NumericUpDownTimeout.TabIndex = 122
        Me.NumericUpDownTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NumericUpDownTimeout.Value = New Decimal(New Integer() {1000, 0, 0, 0})
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1018, 704)
        Me.Controls.Add(Me.Panel24)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel200)
        Me.Controls.Add(Me.Panel102)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "telreRio versione 5.7.1"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel102.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel217.ResumeLayout(False)
        Me.Panel217.PerformLayout()
        Me.Panel240.ResumeLayout(False)
        Me.Panel240.PerformLayout()
        Me.Panel210.ResumeLayout(False)
        Me.Panel222.ResumeLayout(False)
        Me.Panel222.PerformLayout()
        Me.Panel215.ResumeLayout(False)
        Me.Panel215.PerformLayout()
        Me.Panel213.ResumeLayout(False)
        Me.Panel213.PerformLayout()
        Me.Panel212.ResumeLayout(False)
        Me.Panel212.PerformLayout()
        CType(Me.NumericUpDown11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel211.ResumeLayout(False)
        Me.Panel211.PerformLayout()
        Me.Panel216.ResumeLayout(False)
        Me.Panel216.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Panel214.ResumeLayout(False)
        Me.Panel214.PerformLayout()
        Me.Panel24.ResumeLayout(False)
        Me.Panel24.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel200.ResumeLayout(False)
        CType(Me.NumericUpDownTimeout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
