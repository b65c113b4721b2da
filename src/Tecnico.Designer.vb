Partial Class Tecnico
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tecnico))
        '
        'Button95
        '
        Me.Button95.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button95.ForeColor = System.Drawing.Color.Black
        Me.Button95.Location = New System.Drawing.Point(56, 159)
        Me.Button95.Name = "Button95"
        Me.Button95.Size = New System.Drawing.Size(52, 48)
        Me.Button95.TabIndex = 33
        Me.Button95.Text = "2"
        Me.Button95.UseVisualStyleBackColor = False
        '
        'Button96
        '
        Me.Button96.BackColor = System.Drawing.Color.White
        Me.Button96.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button96.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button96.ForeColor = System.Drawing.Color.Black
        Me.Button96.Location = New System.Drawing.Point(3, 159)
        Me.Button96.Name = "Button96"
        Me.Button96.Size = New System.Drawing.Size(52, 48)
        Me.Button96.TabIndex = 32
        Me.Button96.Text = "1"
        Me.Button96.UseVisualStyleBackColor = False
        '
        'Button97
        '
        Me.Button97.BackColor = System.Drawing.Color.White
        Me.Button97.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button97.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button97.ForeColor = System.Drawing.Color.Black
        Me.Button97.Location = New System.Drawing.Point(109, 110)
        Me.Button97.Name = "Button97"
        Me.Button97.Size = New System.Drawing.Size(52, 48)
        Me.Button97.TabIndex = 31
        Me.Button97.Text = "6"
        Me.Button97.UseVisualStyleBackColor = False
        '
        'Button98
        '
        Me.Button98.BackColor = System.Drawing.Color.White
        Me.Button98.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button98.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button98.ForeColor = System.Drawing.Color.Black
        Me.Button98.Location = New System.Drawing.Point(56, 110)
        Me.Button98.Name = "Button98"
        Me.Button98.Size = New System.Drawing.Size(52, 48)
        Me.Button98.TabIndex = 30
        Me.Button98.Text = "5"
        Me.Button98.UseVisualStyleBackColor = False
        '
        'Button99
        '
        Me.Button99.BackColor = System.Drawing.Color.White
        Me.Button99.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button99.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button99.ForeColor = System.Drawing.Color.Black
        Me.Button99.Location = New System.Drawing.Point(3, 110)
        Me.Button99.Name = "Button99"
        Me.Button99.Size = New System.Drawing.Size(52, 48)
        Me.Button99.TabIndex = 29
        Me.Button99.Text = "4"
        Me.Button99.UseVisualStyleBackColor = False
        '
        'Button100
        '
        Me.Button100.BackColor = System.Drawing.Color.White
        Me.Button100.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button100.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button100.ForeColor = System.Drawing.Color.Black
        Me.Button100.Location = New System.Drawing.Point(109, 61)
        Me.Button100.Name = "Button100"
        Me.Button100.Size = New System.Drawing.Size(52, 48)
        Me.Button100.TabIndex = 28
        Me.Button100.Text = "9"
        Me.Button100.UseVisualStyleBackColor = False
        '
        'Button101
        '
        Me.Button101.BackColor = System.Drawing.Color.White
        Me.Button101.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button101.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button101.ForeColor = System.Drawing.Color.Black
        Me.Button101.Location = New System.Drawing.Point(56, 61)
        Me.Button101.Name = "Button101"
        Me.Button101.Size = New System.Drawing.Size(52, 48)
        Me.Button101.TabIndex = 27
        Me.Button101.Text = "8"
        Me.Button101.UseVisualStyleBackColor = False
        '
        'Button102
        '
        Me.Button102.BackColor = System.Drawing.Color.White
        Me.Button102.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button102.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button102.ForeColor = System.Drawing.Color.Black
        Me.Button102.Location = New System.Drawing.Point(3, 61)
        Me.Button102.Name = "Button102"
        Me.Button102.Size = New System.Drawing.Size(52, 48)
        Me.Button102.TabIndex = 26
        Me.Button102.Text = "7"
        Me.Button102.UseVisualStyleBackColor = False
        '
        'Button90
        '
        Me.Button90.BackColor = System.Drawing.Color.DarkGray
        Me.Button90.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button90.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button90.ForeColor = System.Drawing.Color.White
        Me.Button90.Location = New System.Drawing.Point(56, 12)
        Me.Button90.Name = "Button90"
        Me.Button90.Size = New System.Drawing.Size(52, 48)
        Me.Button90.TabIndex = 8
        Me.Button90.Text = "KEY"
        Me.Button90.UseVisualStyleBackColor = False
        '
        'Button91
        '
        Me.Button91.BackColor = System.Drawing.Color.DarkGray
        Me.Button91.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button91.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button91.ForeColor = System.Drawing.Color.White
        Me.Button91.Location = New System.Drawing.Point(3, 12)
        Me.Button91.Name = "Button91"
        Me.Button91.Size = New System.Drawing.Size(52, 48)
        Me.Button91.TabIndex = 7
        Me.Button91.Text = "CL"
        Me.Button91.UseVisualStyleBackColor = False
        '
        'Panel302
        '
        Me.Panel302.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel302.Controls.Add(Me.ListBox1)
        Me.Panel302.Controls.Add(Me.PictureBox15)
        Me.Panel302.Controls.Add(Me.Button21)
        Me.Panel302.Controls.Add(Me.Button19)
        Me.Panel302.Controls.Add(Me.Button20)
        Me.Panel302.Controls.Add(Me.PictureBox14)
        Me.Panel302.Controls.Add(Me.Button9)
        Me.Panel302.Controls.Add(Me.Label47)
        Me.Panel302.Controls.Add(Me.Label48)
        Me.Panel302.Controls.Add(Me.Label49)
        Me.Panel302.Controls.Add(Me.Label50)
        Me.Panel302.Controls.Add(Me.Label51)
        Me.Panel302.Controls.Add(Me.Label52)
        Me.Panel302.Controls.Add(Me.Label46)
        Me.Panel302.Controls.Add(Me.Label45)
        Me.Panel302.Controls.Add(Me.Label44)
        Me.Panel302.Controls.Add(Me.Label43)
        Me.Panel302.Controls.Add(Me.Label42)
        Me.Panel302.Controls.Add(Me.Label41)
        Me.Panel302.Controls.Add(Me.Label40)
        Me.Panel302.Location = New System.Drawing.Point(9, 270)
        Me.Panel302.Name = "Panel302"
        Me.Panel302.Size = New System.Drawing.Size(767, 364)
        Me.Panel302.TabIndex = 47
        '
        'ListBox1
        '
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(112, 281)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(62, 17)
        Me.ListBox1.TabIndex = 136
        Me.ListBox1.Visible = False
        '
        'PictureBox15
        '
        Me.PictureBox15.Image = CType(resources.GetObject("PictureBox15.Image"), System.Drawing.Image)
        Me.PictureBox15.Location = New System.Drawing.Point(546, 16)
        Me.PictureBox15.Name = "PictureBox15"
        Me.PictureBox15.Size = New System.Drawing.Size(152, 322)
        Me.PictureBox15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox15.TabIndex = 135
        Me.PictureBox15.TabStop = False
        '
        'Button21
        '
        Me.Button21.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button21.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button21.FlatAppearance.BorderSize = 0
        Me.Button21.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button21.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button21.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button21.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button21.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button21.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button21.Location = New System.Drawing.Point(236, 302)
        Me.Button21.Name = "Button21"
        Me.Button21.Size = New System.Drawing.Size(130, 54)
        Me.Button21.TabIndex = 134
        Me.Button21.Text = "STAMPA"
        Me.Button21.UseVisualStyleBackColor = False
        '
        'Button19
        '
        Me.Button19.BackColor = System.Drawing.Color.White
        Me.Button19.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button19.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button19.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button19.Image = CType(resources.GetObject("Button19.Image"), System.Drawing.Image)
        Me.Button19.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button19.Location = New System.Drawing.Point(708, 142)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(54, 64)
        Me.Button19.TabIndex = 133
        Me.Button19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button19.UseVisualStyleBackColor = False
        '
        'Button20
        '
        Me.Button20.BackColor = System.Drawing.Color.White
        Me.Button20.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button20.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button20.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button20.Image = CType(resources.GetObject("Button20.Image"), System.Drawing.Image)
        Me.Button20.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button20.Location = New System.Drawing.Point(3, 146)
        Me.Button20.Name = "Button20"
        Me.Button20.Size = New System.Drawing.Size(54, 64)
        Me.Button20.TabIndex = 132
        Me.Button20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button20.UseVisualStyleBackColor = False
        '
        'PictureBox14
        '
        Me.PictureBox14.Image = CType(resources.GetObject("PictureBox14.Image"), System.Drawing.Image)
        Me.PictureBox14.Location = New System.Drawing.Point(388, 16)
        Me.PictureBox14.Name = "PictureBox14"
        Me.PictureBox14.Size = New System.Drawing.Size(152, 322)
        Me.PictureBox14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox14.TabIndex = 131
        Me.PictureBox14.TabStop = False
        '
        'Button9
        '
        Me.Button9.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button9.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button9.FlatAppearance.BorderSize = 0
        Me.Button9.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button9.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button9.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button9.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button9.Location = New System.Drawing.Point(8, 301)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(130, 54)
        Me.Button9.TabIndex = 130
        Me.Button9.Text = "ESCI"
        Me.Button9.UseVisualStyleBackColor = False
        '
        'Label47
        '
        Me.Label47.BackColor = System.Drawing.Color.White
        Me.Label47.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label47.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label47.Location = New System.Drawing.Point(68, 137)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(300, 21)
        Me.Label47.TabIndex = 129
        Me.Label47.Text = "5/1/0////PC/"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label48
        '
        Me.Label48.BackColor = System.Drawing.Color.White
        Me.Label48.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label48.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label48.Location = New System.Drawing.Point(68, 117)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(300, 21)
        Me.Label48.TabIndex = 128
        Me.Label48.Text = "3/S/Articolo 5//1/1/1////"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label49
        '
        Me.Label49.BackColor = System.Drawing.Color.White
        Me.Label49.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label49.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(68, 97)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(300, 21)
        Me.Label49.TabIndex = 127
        Me.Label49.Text = "3/S/Articolo 4//1/1/1////"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label50
        '
        Me.Label50.BackColor = System.Drawing.Color.White
        Me.Label50.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label50.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(68, 77)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(300, 21)
        Me.Label50.TabIndex = 126
        Me.Label50.Text = "3/S/Articolo 3//1/1/1////"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label51
        '
        Me.Label51.BackColor = System.Drawing.Color.White
        Me.Label51.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label51.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(68, 57)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(300, 21)
        Me.Label51.TabIndex = 125
        Me.Label51.Text = "3/S/Articolo 2//1/1/1////"
        Me.Label51.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label52
        '
        Me.Label52.BackColor = System.Drawing.Color.White
        Me.Label52.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label52.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label52.Location = New System.Drawing.Point(68, 37)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(300, 21)
        Me.Label52.TabIndex = 124
        Me.Label52.Text = "3/S/Articolo 1//1/1/1////"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label46
        '
        Me.Label46.BackColor = System.Drawing.Color.White
        Me.Label46.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label46.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label46.Location = New System.Drawing.Point(68, 257)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(300, 21)
        Me.Label46.TabIndex = 123
        Me.Label46.Text = "5/1/0////"
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label45
        '
        Me.Label45.BackColor = System.Drawing.Color.White
        Me.Label45.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label45.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(68, 237)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(300, 21)
        Me.Label45.TabIndex = 122
        Me.Label45.Text = "3/S/Articolo 5//1/1/1//"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label44
        '
        Me.Label44.BackColor = System.Drawing.Color.White
        Me.Label44.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label44.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(68, 217)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(300, 21)
        Me.Label44.TabIndex = 121
        Me.Label44.Text = "3/S/Articolo 4//1/1/1//"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label43
        '
        Me.Label43.BackColor = System.Drawing.Color.White
        Me.Label43.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label43.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label43.Location = New System.Drawing.Point(68, 197)
        Me.Label43.Name = "Label43"
        Me.Label43.Size = New System.Drawing.Size(300, 21)
        Me.Label43.TabIndex = 120
        Me.Label43.Text = "3/S/Articolo 3//1/1/1//"
        Me.Label43.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label42
        '
        Me.Label42.BackColor = System.Drawing.Color.White
        Me.Label42.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label42.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label42.Location = New System.Drawing.Point(68, 177)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(300, 21)
        Me.Label42.TabIndex = 119
        Me.Label42.Text = "3/S/Articolo 2//1/1/1//"
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label41
        '
        Me.Label41.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Label41.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label41.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label41.Location = New System.Drawing.Point(68, 11)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(300, 25)
        Me.Label41.TabIndex = 118
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label40
        '
        Me.Label40.BackColor = System.Drawing.Color.White
        Me.Label40.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label40.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label40.Location = New System.Drawing.Point(68, 157)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(300, 21)
        Me.Label40.TabIndex = 117
        Me.Label40.Text = "3/S/Articolo 1//1/1/1//"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel303
        '
        Me.Panel303.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel303.Controls.Add(Me.Button10)
        Me.Panel303.Controls.Add(Me.Button134)
        Me.Panel303.Controls.Add(Me.GroupBox3)
        Me.Panel303.Controls.Add(Me.GroupBox2)
        Me.Panel303.Location = New System.Drawing.Point(10, 270)
        Me.Panel303.Name = "Panel303"
        Me.Panel303.Size = New System.Drawing.Size(766, 365)
        Me.Panel303.TabIndex = 48
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.TextBox163)
        Me.GroupBox3.Controls.Add(Me.TextBox162)
        Me.GroupBox3.Controls.Add(Me.TextBox161)
        Me.GroupBox3.Controls.Add(Me.Label56)
        Me.GroupBox3.Controls.Add(Me.Label57)
        Me.GroupBox3.Controls.Add(Me.Label58)
        Me.GroupBox3.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(87, 152)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(605, 100)
        Me.GroupBox3.TabIndex = 123
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Nuovo Numero di Fattura"
        '
        'TextBox163
        '
        Me.TextBox163.BackColor = System.Drawing.Color.White
        Me.TextBox163.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox163.Enabled = False
        Me.TextBox163.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox163.ForeColor = System.Drawing.Color.Black
        Me.TextBox163.Location = New System.Drawing.Point(367, 61)
        Me.TextBox163.MaxLength = 5
        Me.TextBox163.Name = "TextBox163"
        Me.TextBox163.Size = New System.Drawing.Size(72, 26)
        Me.TextBox163.TabIndex = 127
        Me.TextBox163.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox162
        '
        Me.TextBox162.BackColor = System.Drawing.Color.White
        Me.TextBox162.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox162.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox162.ForeColor = System.Drawing.Color.Black
        Me.TextBox162.Location = New System.Drawing.Point(236, 61)
        Me.TextBox162.MaxLength = 6
        Me.TextBox162.Name = "TextBox162"
        Me.TextBox162.Size = New System.Drawing.Size(125, 26)
        Me.TextBox162.TabIndex = 126
        Me.TextBox162.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TextBox161
        '
        Me.TextBox161.BackColor = System.Drawing.Color.White
        Me.TextBox161.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox161.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox161.ForeColor = System.Drawing.Color.Black
        Me.TextBox161.Location = New System.Drawing.Point(157, 61)
        Me.TextBox161.MaxLength = 3
        Me.TextBox161.Name = "TextBox161"
        Me.TextBox161.Size = New System.Drawing.Size(72, 26)
        Me.TextBox161.TabIndex = 125
        Me.TextBox161.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label56
        '
        Me.Label56.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label56.Location = New System.Drawing.Point(237, 36)
        Me.Label56.Name = "Label56"
        Me.Label56.Size = New System.Drawing.Size(122, 21)
        Me.Label56.TabIndex = 123
        Me.Label56.Text = "Numero"
        Me.Label56.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label57
        '
        Me.Label57.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label57.Location = New System.Drawing.Point(367, 36)
        Me.Label57.Name = "Label57"
        Me.Label57.Size = New System.Drawing.Size(72, 21)
        Me.Label57.TabIndex = 124
        Me.Label57.Text = "Suffisso"
        Me.Label57.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label58
        '
        Me.Label58.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label58.Location = New System.Drawing.Point(157, 36)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(72, 21)
        Me.Label58.TabIndex = 122
        Me.Label58.Text = "Prefisso"
        Me.Label58.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label55)
        Me.GroupBox2.Controls.Add(Me.Label54)
        Me.GroupBox2.Controls.Add(Me.Label53)
        Me.GroupBox2.Controls.Add(Me.Label323)
        Me.GroupBox2.Controls.Add(Me.Label324)
        Me.GroupBox2.Controls.Add(Me.Label322)
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(87, 16)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(605, 107)
        Me.GroupBox2.TabIndex = 122
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Attuale Numero di Fattura"
        '
        'Label55
        '
        Me.Label55.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label55.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label55.Location = New System.Drawing.Point(367, 66)
        Me.Label55.Name = "Label55"
        Me.Label55.Size = New System.Drawing.Size(72, 21)
        Me.Label55.TabIndex = 124
        Me.Label55.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label54
        '
        Me.Label54.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label54.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.Location = New System.Drawing.Point(236, 66)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(125, 21)
        Me.Label54.TabIndex = 123
        Me.Label54.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label53
        '
        Me.Label53.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label53.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label53.Location = New System.Drawing.Point(157, 66)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(72, 21)
        Me.Label53.TabIndex = 122
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label323
        '
        Me.Label323.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label323.Location = New System.Drawing.Point(237, 41)
        Me.Label323.Name = "Label323"
        Me.Label323.Size = New System.Drawing.Size(122, 21)
        Me.Label323.TabIndex = 121
        Me.Label323.Text = "Numero"
        Me.Label323.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label324
        '
        Me.Label324.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label324.Location = New System.Drawing.Point(367, 41)
        Me.Label324.Name = "Label324"
        Me.Label324.Size = New System.Drawing.Size(72, 21)
        Me.Label324.TabIndex = 121
        Me.Label324.Text = "Suffisso"
        Me.Label324.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label322
        '
        Me.Label322.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label322.Location = New System.Drawing.Point(154, 41)
        Me.Label322.Name = "Label322"
        Me.Label322.Size = New System.Drawing.Size(72, 21)
        Me.Label322.TabIndex = 120
        Me.Label322.Text = "Prefisso"
        Me.Label322.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel304
        '
        Me.Panel304.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel304.Controls.Add(Me.Button16)
        Me.Panel304.Controls.Add(Me.ListBox11)
        Me.Panel304.Controls.Add(Me.Button11)
        Me.Panel304.Controls.Add(Me.Button88)
        Me.Panel304.Controls.Add(Me.Button86)
        Me.Panel304.Controls.Add(Me.TextBox123)
        Me.Panel304.Controls.Add(Me.Label218)
        Me.Panel304.Controls.Add(Me.Button89)
        Me.Panel304.Controls.Add(Me.ListBox6)
        Me.Panel304.Controls.Add(Me.Label219)
        Me.Panel304.Controls.Add(Me.Button87)
        Me.Panel304.Controls.Add(Me.TextBox122)
        Me.Panel304.Controls.Add(Me.Label59)
        Me.Panel304.Controls.Add(Me.Label217)
        Me.Panel304.Location = New System.Drawing.Point(10, 270)
        Me.Panel304.Name = "Panel304"
        Me.Panel304.Size = New System.Drawing.Size(766, 364)
        Me.Panel304.TabIndex = 49
        '
        'Button16
        '
        Me.Button16.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button16.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button16.FlatAppearance.BorderSize = 0
        Me.Button16.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button16.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button16.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button16.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button16.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button16.Location = New System.Drawing.Point(632, 221)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(122, 54)
        Me.Button16.TabIndex = 121
        Me.Button16.Text = "SALVA SU TXT"
        Me.Button16.UseVisualStyleBackColor = False
        '
        'ListBox11
        '
        Me.ListBox11.BackColor = System.Drawing.Color.White
        Me.ListBox11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox11.ForeColor = System.Drawing.Color.Black
        Me.ListBox11.FormattingEnabled = True
        Me.ListBox11.Location = New System.Drawing.Point(656, 131)
        Me.ListBox11.Name = "ListBox11"
        Me.ListBox11.Size = New System.Drawing.Size(60, 15)
        Me.ListBox11.TabIndex = 120
        Me.ListBox11.Visible = False
        '
        'Button11
        '
        Me.Button11.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button11.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button11.FlatAppearance.BorderSize = 0
        Me.Button11.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button11.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button11.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button11.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button11.Location = New System.Drawing.Point(631, 2)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(122, 54)
        Me.Button11.TabIndex = 119
        Me.Button11.Text = "CHIUDI"
        Me.Button11.UseVisualStyleBackColor = False
        '
        'Button88
        '
        Me.Button88.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button88.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button88.FlatAppearance.BorderSize = 0
        Me.Button88.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button88.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button88.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button88.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button88.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button88.Location = New System.Drawing.Point(631, 294)
        Me.Button88.Name = "Button88"
        Me.Button88.Size = New System.Drawing.Size(122, 54)
        Me.Button88.TabIndex = 118
        Me.Button88.Text = "INVIA FILE"
        Me.Button88.UseVisualStyleBackColor = False
        '
        'Button86
        '
        Me.Button86.BackColor = System.Drawing.Color.White
        Me.Button86.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button86.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.Button86.FlatAppearance.MouseDownBackColor = System.Drawing.Color.RoyalBlue
        Me.Button86.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSkyBlue
        Me.Button86.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button86.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button86.ForeColor = System.Drawing.Color.Black
        Me.Button86.Image = CType(resources.GetObject("Button86.Image"), System.Drawing.Image)
        Me.Button86.Location = New System.Drawing.Point(568, 294)
        Me.Button86.Name = "Button86"
        Me.Button86.Size = New System.Drawing.Size(54, 54)
        Me.Button86.TabIndex = 117
        Me.Button86.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button86.UseVisualStyleBackColor = False
        '
        'TextBox123
        '
        Me.TextBox123.BackColor = System.Drawing.Color.White
        Me.TextBox123.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox123.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox123.ForeColor = System.Drawing.Color.Black
        Me.TextBox123.Location = New System.Drawing.Point(22, 313)
        Me.TextBox123.MaxLength = 300
        Me.TextBox123.Name = "TextBox123"
        Me.TextBox123.ReadOnly = True
        Me.TextBox123.Size = New System.Drawing.Size(533, 23)
        Me.TextBox123.TabIndex = 116
        Me.TextBox123.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label218
        '
        Me.Label218.AutoSize = True
        Me.Label218.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label218.Location = New System.Drawing.Point(25, 294)
        Me.Label218.Name = "Label218"
        Me.Label218.Size = New System.Drawing.Size(33, 16)
        Me.Label218.TabIndex = 115
        Me.Label218.Text = "File:"
        '
        'Button89
        '
        Me.Button89.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button89.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button89.FlatAppearance.BorderSize = 0
        Me.Button89.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button89.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button89.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button89.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button89.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button89.Location = New System.Drawing.Point(631, 152)
        Me.Button89.Name = "Button89"
        Me.Button89.Size = New System.Drawing.Size(122, 54)
        Me.Button89.TabIndex = 114
        Me.Button89.Text = "PULISCI"
        Me.Button89.UseVisualStyleBackColor = False
        '
        'ListBox6
        '
        Me.ListBox6.BackColor = System.Drawing.Color.White
        Me.ListBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox6.ForeColor = System.Drawing.Color.Black
        Me.ListBox6.FormattingEnabled = True
        Me.ListBox6.Location = New System.Drawing.Point(22, 150)
        Me.ListBox6.Name = "ListBox6"
        Me.ListBox6.Size = New System.Drawing.Size(601, 132)
        Me.ListBox6.TabIndex = 113
        '
        'Label219
        '
        Me.Label219.AutoSize = True
        Me.Label219.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label219.Location = New System.Drawing.Point(25, 131)
        Me.Label219.Name = "Label219"
        Me.Label219.Size = New System.Drawing.Size(101, 16)
        Me.Label219.TabIndex = 110
        Me.Label219.Text = "Risposta / esito:"
        '
        'Button87
        '
        Me.Button87.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button87.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button87.FlatAppearance.BorderSize = 0
        Me.Button87.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button87.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button87.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button87.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button87.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button87.Location = New System.Drawing.Point(631, 67)
        Me.Button87.Name = "Button87"
        Me.Button87.Size = New System.Drawing.Size(122, 54)
        Me.Button87.TabIndex = 109
        Me.Button87.Text = "INVIA CMD"
        Me.Button87.UseVisualStyleBackColor = False
        '
        'TextBox122
        '
        Me.TextBox122.BackColor = System.Drawing.Color.White
        Me.TextBox122.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox122.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox122.ForeColor = System.Drawing.Color.Black
        Me.TextBox122.Location = New System.Drawing.Point(21, 85)
        Me.TextBox122.MaxLength = 300
        Me.TextBox122.Name = "TextBox122"
        Me.TextBox122.Size = New System.Drawing.Size(602, 23)
        Me.TextBox122.TabIndex = 105
        Me.TextBox122.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label59.Location = New System.Drawing.Point(24, 65)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(67, 16)
        Me.Label59.TabIndex = 103
        Me.Label59.Text = "Comando:"
        '
        'Label217
        '
        Me.Label217.AutoSize = True
        Me.Label217.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label217.Location = New System.Drawing.Point(18, 13)
        Me.Label217.Name = "Label217"
        Me.Label217.Size = New System.Drawing.Size(271, 18)
        Me.Label217.TabIndex = 102
        Me.Label217.Text = "Invia alla stampante comandi SF20 o file"
        '
        'Panel305
        '
        Me.Panel305.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel305.Controls.Add(Me.CheckBox12)
        Me.Panel305.Controls.Add(Me.Button13)
        Me.Panel305.Controls.Add(Me.Button12)
        Me.Panel305.Controls.Add(Me.CheckBox11)
        Me.Panel305.Controls.Add(Me.CheckBox10)
        Me.Panel305.Controls.Add(Me.CheckBox9)
        Me.Panel305.Controls.Add(Me.CheckBox8)
        Me.Panel305.Controls.Add(Me.CheckBox7)
        Me.Panel305.Controls.Add(Me.CheckBox6)
        Me.Panel305.Controls.Add(Me.CheckBox5)
        Me.Panel305.Controls.Add(Me.CheckBox4)
        Me.Panel305.Controls.Add(Me.CheckBox3)
        Me.Panel305.Controls.Add(Me.CheckBox2)
        Me.Panel305.Controls.Add(Me.CheckBox1)
        Me.Panel305.Controls.Add(Me.Label60)
        Me.Panel305.Location = New System.Drawing.Point(10, 270)
        Me.Panel305.Name = "Panel305"
        Me.Panel305.Size = New System.Drawing.Size(766, 364)
        Me.Panel305.TabIndex = 50
        '
        'CheckBox12
        '
        Me.CheckBox12.AutoSize = True
        Me.CheckBox12.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox12.Location = New System.Drawing.Point(409, 159)
        Me.CheckBox12.Name = "CheckBox12"
        Me.CheckBox12.Size = New System.Drawing.Size(255, 22)
        Me.CheckBox12.TabIndex = 25
        Me.CheckBox12.Text = "Disattiva tasto Scontrino Elettronico"
        Me.CheckBox12.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button13.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button13.FlatAppearance.BorderSize = 0
        Me.Button13.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button13.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button13.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button13.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button13.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button13.Location = New System.Drawing.Point(484, 288)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(190, 59)
        Me.Button13.TabIndex = 24
        Me.Button13.Text = "ANNULLA"
        Me.Button13.UseVisualStyleBackColor = False
        '
        'Button12
        '
        Me.Button12.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button12.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button12.FlatAppearance.BorderSize = 0
        Me.Button12.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button12.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button12.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button12.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button12.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button12.Location = New System.Drawing.Point(99, 289)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(190, 59)
        Me.Button12.TabIndex = 23
        Me.Button12.Text = "SALVA ABILITAZIONI"
        Me.Button12.UseVisualStyleBackColor = False
        '
        'CheckBox11
        '
        Me.CheckBox11.AutoSize = True
        Me.CheckBox11.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox11.Location = New System.Drawing.Point(409, 231)
        Me.CheckBox11.Name = "CheckBox11"
        Me.CheckBox11.Size = New System.Drawing.Size(234, 22)
        Me.CheckBox11.TabIndex = 11
        Me.CheckBox11.Text = "Disattiva tasto Gestione Lotteria"
        Me.CheckBox11.UseVisualStyleBackColor = True
        '
        'CheckBox10
        '
        Me.CheckBox10.AutoSize = True
        Me.CheckBox10.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox10.Location = New System.Drawing.Point(409, 195)
        Me.CheckBox10.Name = "CheckBox10"
        Me.CheckBox10.Size = New System.Drawing.Size(283, 22)
        Me.CheckBox10.TabIndex = 10
        Me.CheckBox10.Text = "Disattiva tasto Trasmissioni Corrispettivi"
        Me.CheckBox10.UseVisualStyleBackColor = True
        '
        'CheckBox9
        '
        Me.CheckBox9.AutoSize = True
        Me.CheckBox9.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox9.Location = New System.Drawing.Point(409, 120)
        Me.CheckBox9.Name = "CheckBox9"
        Me.CheckBox9.Size = New System.Drawing.Size(212, 22)
        Me.CheckBox9.TabIndex = 9
        Me.CheckBox9.Text = "Disattiva tasto Lettura DFGE"
        Me.CheckBox9.UseVisualStyleBackColor = True
        '
        'CheckBox8
        '
        Me.CheckBox8.AutoSize = True
        Me.CheckBox8.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox8.Location = New System.Drawing.Point(409, 82)
        Me.CheckBox8.Name = "CheckBox8"
        Me.CheckBox8.Size = New System.Drawing.Size(222, 22)
        Me.CheckBox8.TabIndex = 8
        Me.CheckBox8.Text = "Disattiva tasto Uso come ECR"
        Me.CheckBox8.UseVisualStyleBackColor = True
        '
        'CheckBox7
        '
        Me.CheckBox7.AutoSize = True
        Me.CheckBox7.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox7.Location = New System.Drawing.Point(409, 46)
        Me.CheckBox7.Name = "CheckBox7"
        Me.CheckBox7.Size = New System.Drawing.Size(295, 22)
        Me.CheckBox7.TabIndex = 7
        Me.CheckBox7.Text = "Disattiva tasto Configurazione Stampante"
        Me.CheckBox7.UseVisualStyleBackColor = True
        '
        'CheckBox6
        '
        Me.CheckBox6.AutoSize = True
        Me.CheckBox6.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox6.Location = New System.Drawing.Point(37, 231)
        Me.CheckBox6.Name = "CheckBox6"
        Me.CheckBox6.Size = New System.Drawing.Size(241, 22)
        Me.CheckBox6.TabIndex = 6
        Me.CheckBox6.Text = "Disattiva tasto Parametri generali"
        Me.CheckBox6.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.AutoSize = True
        Me.CheckBox5.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox5.Location = New System.Drawing.Point(37, 195)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(265, 22)
        Me.CheckBox5.TabIndex = 5
        Me.CheckBox5.Text = "Disattiva tasto LOG e File di Risposta"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox4.Location = New System.Drawing.Point(37, 159)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(237, 22)
        Me.CheckBox4.TabIndex = 4
        Me.CheckBox4.Text = "Disattiva tasto Server di Stampa"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox3.Location = New System.Drawing.Point(37, 120)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(282, 22)
        Me.CheckBox3.TabIndex = 3
        Me.CheckBox3.Text = "Disattiva tasto Connessione Stampante"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox2.Location = New System.Drawing.Point(37, 82)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(228, 22)
        Me.CheckBox2.TabIndex = 2
        Me.CheckBox2.Text = "Disattiva tasto Info Stampante"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(37, 46)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(287, 22)
        Me.CheckBox1.TabIndex = 1
        Me.CheckBox1.Text = "Disattiva tasto Modalità Esecuzione FPiD"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label60.Location = New System.Drawing.Point(12, 10)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(399, 19)
        Me.Label60.TabIndex = 0
        Me.Label60.Text = "Abilitazioni attività finestra principale telreRio"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Panel28)
        Me.GroupBox1.Controls.Add(Me.Panel21)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(490, 264)
        Me.GroupBox1.TabIndex = 51
        Me.GroupBox1.TabStop = False
        '
        'Panel28
        '
        Me.Panel28.BackColor = System.Drawing.Color.White
        Me.Panel28.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel28.Controls.Add(Me.Label242)
        Me.Panel28.Controls.Add(Me.PictureBox88)
        Me.Panel28.Location = New System.Drawing.Point(32, 169)
        Me.Panel28.Name = "Panel28"
        Me.Panel28.Size = New System.Drawing.Size(428, 92)
        Me.Panel28.TabIndex = 112
        '
        'Label242
        '
        Me.Label242.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label242.Location = New System.Drawing.Point(5, 12)
        Me.Label242.Name = "Label242"
        Me.Label242.Size = New System.Drawing.Size(420, 13)
        Me.Label242.TabIndex = 43
        Me.Label242.Text = "Label242"
        '
        'PictureBox88
        '
        Me.PictureBox88.Image = CType(resources.GetObject("PictureBox88.Image"), System.Drawing.Image)
        Me.PictureBox88.Location = New System.Drawing.Point(102, 43)
        Me.PictureBox88.Name = "PictureBox88"
        Me.PictureBox88.Size = New System.Drawing.Size(220, 19)
        Me.PictureBox88.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox88.TabIndex = 42
        Me.PictureBox88.TabStop = False
        '
        'Panel21
        '
        Me.Panel21.BackgroundImage = CType(resources.GetObject("Panel21.BackgroundImage"), System.Drawing.Image)
        Me.Panel21.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel21.Controls.Add(Me.Label216)
        Me.Panel21.Controls.Add(Me.Label215)
        Me.Panel21.Controls.Add(Me.Label214)
        Me.Panel21.Controls.Add(Me.Label213)
        Me.Panel21.Controls.Add(Me.Label212)
        Me.Panel21.Controls.Add(Me.Label211)
        Me.Panel21.Controls.Add(Me.Label210)
        Me.Panel21.Controls.Add(Me.Label209)
        Me.Panel21.Controls.Add(Me.Label208)
        Me.Panel21.Controls.Add(Me.Label207)
        Me.Panel21.Controls.Add(Me.Label206)
        Me.Panel21.Controls.Add(Me.Label205)
        Me.Panel21.Controls.Add(Me.Label204)
        Me.Panel21.Controls.Add(Me.Label203)
        Me.Panel21.Controls.Add(Me.Label202)
        Me.Panel21.Controls.Add(Me.Label201)
        Me.Panel21.Controls.Add(Me.Label200)
    End Sub

End Class
