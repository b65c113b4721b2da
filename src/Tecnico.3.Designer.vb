Partial Class Tecnico
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tecnico))
        Button6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button6.Location = New System.Drawing.Point(227, 125)
        Button6.Name = "Button6"
        Button6.Size = New System.Drawing.Size(275, 54)
        Button6.TabIndex = 3
        Button6.Text = "ESEGUI LETTURA MEMORIA FISCALE"
        Button6.UseVisualStyleBackColor = False
        Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel5.Controls.Add(Me.Button5)
        Panel5.Controls.Add(Me.Label9)
        Panel5.Location = New System.Drawing.Point(9, 81)
        Panel5.Name = "Panel5"
        Panel5.Size = New System.Drawing.Size(750, 203)
        Panel5.TabIndex = 6
        Button5.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Button5.Cursor = System.Windows.Forms.Cursors.Hand
        Button5.FlatAppearance.BorderSize = 0
        Button5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button5.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button5.Location = New System.Drawing.Point(227, 125)
        Button5.Name = "Button5"
        Button5.Size = New System.Drawing.Size(275, 54)
        Button5.TabIndex = 3
        Button5.Text = "STAMPA CHIUSURA"
        Button5.UseVisualStyleBackColor = False
        Label9.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label9.Location = New System.Drawing.Point(28, 32)
        Label9.Name = "Label9"
        Label9.Size = New System.Drawing.Size(676, 36)
        Label9.TabIndex = 0
        Label9.Text = "Stampa la Chiusura Fiscale"
        Label9.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel4.Controls.Add(Me.ComboBox1)
        Panel4.Controls.Add(Me.Button4)
        Panel4.Controls.Add(Me.Label6)
        Panel4.Controls.Add(Me.TextBox2)
        Panel4.Controls.Add(Me.Label7)
        Panel4.Location = New System.Drawing.Point(9, 82)
        Panel4.Name = "Panel4"
        Panel4.Size = New System.Drawing.Size(750, 203)
        Panel4.TabIndex = 5
        ComboBox1.BackColor = System.Drawing.Color.WhiteSmoke
        ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        ComboBox1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ComboBox1.ForeColor = System.Drawing.Color.Black
        ComboBox1.FormattingEnabled = True
        ComboBox1.Items.AddRange(New Object() {"NON RISCOSSO ALTRO", "di tipo CONTANTI"})
        ComboBox1.Location = New System.Drawing.Point(411, 66)
        ComboBox1.Name = "ComboBox1"
        ComboBox1.Size = New System.Drawing.Size(186, 26)
        ComboBox1.TabIndex = 4
        Button4.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button4.Cursor = System.Windows.Forms.Cursors.Hand
        Button4.FlatAppearance.BorderSize = 0
        Button4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button4.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button4.Location = New System.Drawing.Point(228, 125)
        Button4.Name = "Button4"
        Button4.Size = New System.Drawing.Size(275, 54)
        Button4.TabIndex = 3
        Button4.Text = "STAMPA SCONTRINO 2"
        Button4.UseVisualStyleBackColor = False
        Label6.AutoSize = True
        Label6.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label6.Location = New System.Drawing.Point(140, 68)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(268, 19)
        Label6.TabIndex = 2
        Label6.Text = "su Reparto 1 chiuso con  pagamento"
        TextBox2.BackColor = System.Drawing.Color.White
        TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        TextBox2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TextBox2.ForeColor = System.Drawing.Color.Black
        TextBox2.Location = New System.Drawing.Point(494, 28)
        TextBox2.MaxLength = 6
        TextBox2.Name = "TextBox2"
        TextBox2.Size = New System.Drawing.Size(100, 26)
        TextBox2.TabIndex = 1
        TextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Label7.AutoSize = True
        Label7.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label7.Location = New System.Drawing.Point(138, 32)
        Label7.Name = "Label7"
        Label7.Size = New System.Drawing.Size(355, 19)
        Label7.TabIndex = 0
        Label7.Text = "Emetti un Documento Fiscale di Vendita da Euro "
        Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel3.Controls.Add(Me.Button3)
        Panel3.Controls.Add(Me.Label5)
        Panel3.Controls.Add(Me.TextBox1)
        Panel3.Controls.Add(Me.Label4)
        Panel3.Location = New System.Drawing.Point(9, 82)
        Panel3.Name = "Panel3"
        Panel3.Size = New System.Drawing.Size(750, 203)
        Panel3.TabIndex = 3
        Button3.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button3.Cursor = System.Windows.Forms.Cursors.Hand
        Button3.FlatAppearance.BorderSize = 0
        Button3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button3.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button3.Location = New System.Drawing.Point(229, 125)
        Button3.Name = "Button3"
        Button3.Size = New System.Drawing.Size(275, 54)
        Button3.TabIndex = 3
        Button3.Text = "STAMPA SCONTRINO 1"
        Button3.UseVisualStyleBackColor = False
        Label5.AutoSize = True
        Label5.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label5.Location = New System.Drawing.Point(174, 68)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(372, 19)
        Label5.TabIndex = 2
        Label5.Text = "su Reparto 1 chiuso con  pagamento in CONTANTI"
        TextBox1.BackColor = System.Drawing.Color.White
        TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        TextBox1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TextBox1.ForeColor = System.Drawing.Color.Black
        TextBox1.Location = New System.Drawing.Point(495, 28)
        TextBox1.MaxLength = 6
        TextBox1.Name = "TextBox1"
        TextBox1.Size = New System.Drawing.Size(86, 26)
        TextBox1.TabIndex = 1
        TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Label4.AutoSize = True
        Label4.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label4.Location = New System.Drawing.Point(139, 32)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(355, 19)
        Label4.TabIndex = 0
        Label4.Text = "Emetti un Documento Fiscale di Vendita da Euro "
        Panel306.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel306.Controls.Add(Me.Button14)
        Panel306.Controls.Add(Me.Button15)
        Panel306.Controls.Add(Me.TextBox4)
        Panel306.Controls.Add(Me.Label63)
        Panel306.Controls.Add(Me.TextBox3)
        Panel306.Controls.Add(Me.Label62)
        Panel306.Controls.Add(Me.Label61)
        Panel306.Location = New System.Drawing.Point(10, 270)
        Panel306.Name = "Panel306"
        Panel306.Size = New System.Drawing.Size(766, 365)
        Panel306.TabIndex = 52
        TextBox4.BackColor = System.Drawing.Color.White
        TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        TextBox4.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TextBox4.ForeColor = System.Drawing.Color.Black
        TextBox4.Location = New System.Drawing.Point(332, 170)
        TextBox4.MaxLength = 50
        TextBox4.Name = "TextBox4"
        TextBox4.Size = New System.Drawing.Size(267, 26)
        TextBox4.TabIndex = 103
        TextBox4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Label63.AutoSize = True
        Label63.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label63.Location = New System.Drawing.Point(170, 174)
        Label63.Name = "Label63"
        Label63.Size = New System.Drawing.Size(159, 18)
        Label63.TabIndex = 102
        Label63.Text = "Conferma PASSWORD:"
        TextBox3.BackColor = System.Drawing.Color.White
        TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        TextBox3.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        TextBox3.ForeColor = System.Drawing.Color.Black
        TextBox3.Location = New System.Drawing.Point(332, 97)
        TextBox3.MaxLength = 50
        TextBox3.Name = "TextBox3"
        TextBox3.Size = New System.Drawing.Size(267, 26)
        TextBox3.TabIndex = 101
        TextBox3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Label62.AutoSize = True
        Label62.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label62.Location = New System.Drawing.Point(170, 101)
        Label62.Name = "Label62"
        Label62.Size = New System.Drawing.Size(137, 18)
        Label62.TabIndex = 1
        Label62.Text = "Nuova PASSWORD:"
        Label61.AutoSize = True
        Label61.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label61.Location = New System.Drawing.Point(22, 15)
        Label61.Name = "Label61"
        Label61.Size = New System.Drawing.Size(238, 19)
        Label61.TabIndex = 0
        Label61.Text = "Cambio PASSWORD del Tecnico"
        Panel104.Controls.Add(GroupBox1)
        Panel104.Controls.Add(GroupBox11)
        Panel104.Controls.Add(Panel307)
        Panel104.Controls.Add(Panel303)
        Panel104.Controls.Add(Panel314)
        Panel104.Controls.Add(Panel304)
        Panel104.Controls.Add(Panel305)
        Panel104.Controls.Add(Panel306)
        Panel104.Controls.Add(Panel301)
        Panel104.Controls.Add(Panel308)
        Panel104.Controls.Add(Panel302)
        Panel104.Location = New System.Drawing.Point(230, 65)
        Panel104.Name = "Panel104"
        Panel104.Size = New System.Drawing.Size(785, 638)
        Panel104.TabIndex = 21
        Panel314.BackColor = System.Drawing.Color.White
        Panel314.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel314.Controls.Add(Me.Button25)
        Panel314.Controls.Add(Me.Label36)
        Panel314.Controls.Add(Me.RadioButton4)
        Panel314.Controls.Add(Me.Label35)
        Panel314.Controls.Add(Me.Label34)
        Panel314.Controls.Add(Me.RadioButton3)
        Panel314.Location = New System.Drawing.Point(10, 270)
        Panel314.Name = "Panel314"
        Panel314.Size = New System.Drawing.Size(766, 364)
        Panel314.TabIndex = 150
        Button25.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button25.Cursor = System.Windows.Forms.Cursors.Hand
        Button25.FlatAppearance.BorderSize = 0
        Button25.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button25.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button25.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button25.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button25.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button25.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Button25.Location = New System.Drawing.Point(201, 267)
        Button25.Name = "Button25"
        Button25.Size = New System.Drawing.Size(364, 59)
        Button25.TabIndex = 26
        Button25.Text = "CAMBIA ENDPOINT TX CORRISPETTIVI SU RT"
        Button25.UseVisualStyleBackColor = False
        Label36.AutoSize = True
        Label36.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label36.Location = New System.Drawing.Point(362, 165)
        Label36.Name = "Label36"
        Label36.Size = New System.Drawing.Size(204, 19)
        Label36.TabIndex = 4
        Label36.Text = "[endpoint: sanita.finanze.it]"
        RadioButton4.AutoSize = True
        RadioButton4.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        RadioButton4.Location = New System.Drawing.Point(46, 160)
        RadioButton4.Name = "RadioButton4"
        RadioButton4.Size = New System.Drawing.Size(184, 29)
        RadioButton4.TabIndex = 3
        RadioButton4.TabStop = True
        RadioButton4.Text = "SERVER: Sanità "
        RadioButton4.UseVisualStyleBackColor = True
        Label35.AutoSize = True
        Label35.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label35.Location = New System.Drawing.Point(10, 10)
        Label35.Name = "Label35"
        Label35.Size = New System.Drawing.Size(359, 29)
        Label35.TabIndex = 2
        Label35.Text = "Cambio Endpoint TX Corrispettivi"
        Label34.AutoSize = True
        Label34.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label34.Location = New System.Drawing.Point(362, 104)
        Label34.Name = "Label34"
        Label34.Size = New System.Drawing.Size(310, 19)
        Label34.TabIndex = 1
        Label34.Text = "[endpoint: ivaservizi.agenziaentrate.gov.it]"
        RadioButton3.AutoSize = True
        RadioButton3.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        RadioButton3.Location = New System.Drawing.Point(46, 99)
        RadioButton3.Name = "RadioButton3"
        RadioButton3.Size = New System.Drawing.Size(318, 29)
        RadioButton3.TabIndex = 0
        RadioButton3.TabStop = True
        RadioButton3.Text = "SERVER: Agenzia delle Entrate"
        RadioButton3.UseVisualStyleBackColor = True
        Panel308.BackColor = System.Drawing.Color.White
        Panel308.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel308.Controls.Add(Me.Button24)
        Panel308.Controls.Add(Me.Label33)
        Panel308.Controls.Add(Me.Label32)
        Panel308.Controls.Add(Me.Button22)
        Panel308.Controls.Add(Me.Button23)
        Panel308.Location = New System.Drawing.Point(10, 274)
        Panel308.Name = "Panel308"
        Panel308.Size = New System.Drawing.Size(763, 357)
        Panel308.TabIndex = 123
        Button24.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button24.Cursor = System.Windows.Forms.Cursors.Hand
        Button24.FlatAppearance.BorderSize = 0
        Button24.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button24.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button24.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button24.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button24.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button24.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Button24.Location = New System.Drawing.Point(287, 153)
        Button24.Name = "Button24"
        Button24.Size = New System.Drawing.Size(190, 59)
        Button24.TabIndex = 29
        Button24.Text = "CAMBIA STATO CLOUD SYNC"
        Button24.UseVisualStyleBackColor = False
        Label33.Font = New System.Drawing.Font("Arial Rounded MT Bold", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label33.ForeColor = System.Drawing.Color.Navy
        Label33.Location = New System.Drawing.Point(27, 241)
        Label33.Name = "Label33"
        Label33.Size = New System.Drawing.Size(712, 99)
        Label33.TabIndex = 28
        Label33.Text = "ATTENZIONE! Si ricorda che la funzione Cloud SYNC sulla stampante RT deve essere attivata e gestita solo dopo previa registrazione sul portale cloud.apesse.com"
        Label33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Label32.Font = New System.Drawing.Font("Arial Rounded MT Bold", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label32.Location = New System.Drawing.Point(28, 47)
        Label32.Name = "Label32"
        Label32.Size = New System.Drawing.Size(711, 48)
        Label32.TabIndex = 27
        Label32.Text = "Stato del Cloud SYNC su RT:"
        Label32.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Button22.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button22.Cursor = System.Windows.Forms.Cursors.Hand
        Button22.FlatAppearance.BorderSize = 0
        Button22.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button22.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button22.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button22.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button22.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button22.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Button22.Location = New System.Drawing.Point(519, 153)
        Button22.Name = "Button22"
        Button22.Size = New System.Drawing.Size(190, 59)
        Button22.TabIndex = 26
        Button22.Text = "CHIUDI"
        Button22.UseVisualStyleBackColor = False
        Button23.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button23.Cursor = System.Windows.Forms.Cursors.Hand
        Button23.FlatAppearance.BorderSize = 0
        Button23.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button23.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button23.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button23.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button23.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button23.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Button23.Location = New System.Drawing.Point(55, 154)
        Button23.Name = "Button23"
        Button23.Size = New System.Drawing.Size(190, 59)
        Button23.TabIndex = 25
        Button23.Text = "LEGGI STATO CLOUD SYNC"
        Button23.UseVisualStyleBackColor = False
        Panel307.BackColor = System.Drawing.Color.White
        Panel307.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel307.Controls.Add(Me.Label65)
        Panel307.Controls.Add(Me.Button17)
        Panel307.Controls.Add(Me.Button18)
        Panel307.Controls.Add(Me.CheckBox15)
        Panel307.Controls.Add(Me.CheckBox14)
        Panel307.Controls.Add(Me.CheckBox13)
        Panel307.Controls.Add(Me.Label64)
        Panel307.Location = New System.Drawing.Point(11, 273)
        Panel307.Name = "Panel307"
        Panel307.Size = New System.Drawing.Size(765, 357)
        Panel307.TabIndex = 22
        Label65.AutoSize = True
        Label65.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label65.Location = New System.Drawing.Point(186, 60)
        Label65.Name = "Label65"
        Label65.Size = New System.Drawing.Size(352, 23)
        Label65.TabIndex = 128
        Label65.Text = "Configurazione generale e comunicazioni"
        Button18.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button18.Cursor = System.Windows.Forms.Cursors.Hand
        Button18.FlatAppearance.BorderSize = 0
        Button18.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button18.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button18.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button18.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button18.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button18.Location = New System.Drawing.Point(152, 286)
        Button18.Name = "Button18"
        Button18.Size = New System.Drawing.Size(182, 54)
        Button18.TabIndex = 126
        Button18.Text = "AVVIA LETTURA"
        Button18.UseVisualStyleBackColor = False
        CheckBox15.AutoSize = True
        CheckBox15.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CheckBox15.Location = New System.Drawing.Point(188, 179)
        CheckBox15.Name = "CheckBox15"
        CheckBox15.Size = New System.Drawing.Size(328, 27)
        CheckBox15.TabIndex = 4
        CheckBox15.Text = "Configurazione parametri di vendita"
        CheckBox15.UseVisualStyleBackColor = True
        CheckBox14.AutoSize = True
        CheckBox14.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CheckBox14.Location = New System.Drawing.Point(188, 139)
        CheckBox14.Name = "CheckBox14"
        CheckBox14.Size = New System.Drawing.Size(225, 27)
        CheckBox14.TabIndex = 3
        CheckBox14.Text = "Configurazione Tastiera"
        CheckBox14.UseVisualStyleBackColor = True
        CheckBox13.AutoSize = True
        CheckBox13.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        CheckBox13.Location = New System.Drawing.Point(188, 99)
        CheckBox13.Name = "CheckBox13"
        CheckBox13.Size = New System.Drawing.Size(131, 27)
        CheckBox13.TabIndex = 2
        CheckBox13.Text = "Loghi grafici"
        CheckBox13.UseVisualStyleBackColor = True
        Label64.AutoSize = True
        Label64.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label64.Location = New System.Drawing.Point(8, 6)
        Label64.Name = "Label64"
        Label64.Size = New System.Drawing.Size(282, 23)
        Label64.TabIndex = 1
        Label64.Text = "Leggi Configurazione Stampante"
        OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1018, 704)
        Me.Controls.Add(Me.Panel104)
        Me.Controls.Add(Me.Panel202)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Tecnico"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "telreRio - Pannello del Tecnico"
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        CType(PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Panel202.ResumeLayout(False)
        GroupBox11.ResumeLayout(False)
        Panel302.ResumeLayout(False)
        CType(PictureBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox14, System.ComponentModel.ISupportInitialize).EndInit()
        Panel303.ResumeLayout(False)
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        GroupBox2.ResumeLayout(False)
        Panel304.ResumeLayout(False)
        Panel304.PerformLayout()
        Panel305.ResumeLayout(False)
        Panel305.PerformLayout()
        GroupBox1.ResumeLayout(False)
        Panel28.ResumeLayout(False)
        Panel28.PerformLayout()
        CType(PictureBox88, System.ComponentModel.ISupportInitialize).EndInit()
        Panel21.ResumeLayout(False)
        Panel301.ResumeLayout(False)
        Panel11.ResumeLayout(False)
        Panel11.PerformLayout()
        Panel2.ResumeLayout(False)
        CType(PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Panel8.ResumeLayout(False)
        Panel8.PerformLayout()
        Panel9.ResumeLayout(False)
        Panel9.PerformLayout()
        CType(PictureBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox13, System.ComponentModel.ISupportInitialize).EndInit()
        Panel7.ResumeLayout(False)
        Panel13.ResumeLayout(False)
        Panel13.PerformLayout()
        CType(PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Panel6.ResumeLayout(False)
        Panel6.PerformLayout()
        Panel12.ResumeLayout(False)
        Panel12.PerformLayout()
        CType(PictureBox47, System.ComponentModel.ISupportInitialize).EndInit()
        Panel5.ResumeLayout(False)
        Panel4.ResumeLayout(False)
        Panel4.PerformLayout()
        Panel3.ResumeLayout(False)
        Panel3.PerformLayout()
        Panel306.ResumeLayout(False)
        Panel306.PerformLayout()
        Panel104.ResumeLayout(False)
        Panel314.ResumeLayout(False)
        Panel314.PerformLayout()
        Panel308.ResumeLayout(False)
        Panel307.ResumeLayout(False)
        Panel307.PerformLayout()
        Me.ResumeLayout(False)
    End Sub

End Class
