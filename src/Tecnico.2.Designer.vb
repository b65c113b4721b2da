Partial Class Tecnico
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificare nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tecnico))
        Panel21.Controls.Add(Label199)
        Panel21.Controls.Add(Label198)
        Panel21.Controls.Add(Label197)
        Panel21.Controls.Add(Label196)
        Panel21.Controls.Add(Label195)
        Panel21.Controls.Add(Label194)
        Panel21.Controls.Add(Label193)
        Panel21.Controls.Add(Label192)
        Panel21.Controls.Add(Label191)
        Panel21.Controls.Add(Label190)
        Panel21.Controls.Add(Label189)
        Panel21.Controls.Add(Label188)
        Panel21.Controls.Add(Label187)
        Panel21.Controls.Add(Label186)
        Panel21.Controls.Add(Label185)
        Panel21.Controls.Add(Label184)
        Panel21.Controls.Add(Label183)
        Panel21.Controls.Add(Label182)
        Panel21.Controls.Add(Label181)
        Panel21.Controls.Add(Label180)
        Panel21.Controls.Add(Label179)
        Panel21.Controls.Add(Label178)
        Panel21.Controls.Add(Label177)
        Panel21.Cursor = System.Windows.Forms.Cursors.Default
        Panel21.Location = New System.Drawing.Point(9, 81)
        Panel21.Name = "Panel21"
        Panel21.Size = New System.Drawing.Size(473, 84)
        Panel21.TabIndex = 3
        '
        'Label216
        '
        Label216.BackColor = System.Drawing.Color.DarkSeaGreen
        Label216.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label216.ForeColor = System.Drawing.Color.White
        Label216.Location = New System.Drawing.Point(443, 43)
        Label216.Name = "Label216"
        Label216.Size = New System.Drawing.Size(22, 32)
        Label216.TabIndex = 39
        Label216.Text = "0"
        Label216.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label215
        '
        Label215.BackColor = System.Drawing.Color.DarkSeaGreen
        Label215.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label215.ForeColor = System.Drawing.Color.White
        Label215.Location = New System.Drawing.Point(420, 43)
        Label215.Name = "Label215"
        Label215.Size = New System.Drawing.Size(22, 32)
        Label215.TabIndex = 38
        Label215.Text = "0"
        Label215.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label214
        '
        Label214.BackColor = System.Drawing.Color.DarkSeaGreen
        Label214.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label214.ForeColor = System.Drawing.Color.White
        Label214.Location = New System.Drawing.Point(397, 43)
        Label214.Name = "Label214"
        Label214.Size = New System.Drawing.Size(22, 32)
        Label214.TabIndex = 37
        Label214.Text = "0"
        Label214.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label213
        '
        Label213.BackColor = System.Drawing.Color.DarkSeaGreen
        Label213.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label213.ForeColor = System.Drawing.Color.White
        Label213.Location = New System.Drawing.Point(374, 43)
        Label213.Name = "Label213"
        Label213.Size = New System.Drawing.Size(22, 32)
        Label213.TabIndex = 36
        Label213.Text = "0"
        Label213.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label212
        '
        Label212.BackColor = System.Drawing.Color.DarkSeaGreen
        Label212.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label212.ForeColor = System.Drawing.Color.White
        Label212.Location = New System.Drawing.Point(351, 43)
        Label212.Name = "Label212"
        Label212.Size = New System.Drawing.Size(22, 32)
        Label212.TabIndex = 35
        Label212.Text = "0"
        Label212.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label211
        '
        Label211.BackColor = System.Drawing.Color.DarkSeaGreen
        Label211.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label211.ForeColor = System.Drawing.Color.White
        Label211.Location = New System.Drawing.Point(328, 43)
        Label211.Name = "Label211"
        Label211.Size = New System.Drawing.Size(22, 32)
        Label211.TabIndex = 34
        Label211.Text = "0"
        Label211.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label210
        '
        Label210.BackColor = System.Drawing.Color.DarkSeaGreen
        Label210.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label210.ForeColor = System.Drawing.Color.White
        Label210.Location = New System.Drawing.Point(305, 43)
        Label210.Name = "Label210"
        Label210.Size = New System.Drawing.Size(22, 32)
        Label210.TabIndex = 33
        Label210.Text = "0"
        Label210.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label209
        '
        Label209.BackColor = System.Drawing.Color.DarkSeaGreen
        Label209.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label209.ForeColor = System.Drawing.Color.White
        Label209.Location = New System.Drawing.Point(282, 43)
        Label209.Name = "Label209"
        Label209.Size = New System.Drawing.Size(22, 32)
        Label209.TabIndex = 32
        Label209.Text = "0"
        Label209.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label208
        '
        Label208.BackColor = System.Drawing.Color.DarkSeaGreen
        Label208.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label208.ForeColor = System.Drawing.Color.White
        Label208.Location = New System.Drawing.Point(259, 43)
        Label208.Name = "Label208"
        Label208.Size = New System.Drawing.Size(22, 32)
        Label208.TabIndex = 31
        Label208.Text = "0"
        Label208.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label207
        '
        Label207.BackColor = System.Drawing.Color.DarkSeaGreen
        Label207.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label207.ForeColor = System.Drawing.Color.White
        Label207.Location = New System.Drawing.Point(236, 43)
        Label207.Name = "Label207"
        Label207.Size = New System.Drawing.Size(22, 32)
        Label207.TabIndex = 30
        Label207.Text = "0"
        Label207.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label206
        '
        Label206.BackColor = System.Drawing.Color.DarkSeaGreen
        Label206.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label206.ForeColor = System.Drawing.Color.White
        Label206.Location = New System.Drawing.Point(213, 43)
        Label206.Name = "Label206"
        Label206.Size = New System.Drawing.Size(22, 32)
        Label206.TabIndex = 29
        Label206.Text = "0"
        Label206.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label205
        '
        Label205.BackColor = System.Drawing.Color.DarkSeaGreen
        Label205.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label205.ForeColor = System.Drawing.Color.White
        Label205.Location = New System.Drawing.Point(190, 43)
        Label205.Name = "Label205"
        Label205.Size = New System.Drawing.Size(22, 32)
        Label205.TabIndex = 28
        Label205.Text = "0"
        Label205.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label204
        '
        Label204.BackColor = System.Drawing.Color.DarkSeaGreen
        Label204.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label204.ForeColor = System.Drawing.Color.White
        Label204.Location = New System.Drawing.Point(167, 43)
        Label204.Name = "Label204"
        Label204.Size = New System.Drawing.Size(22, 32)
        Label204.TabIndex = 27
        Label204.Text = "0"
        Label204.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label203
        '
        Label203.BackColor = System.Drawing.Color.DarkSeaGreen
        Label203.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label203.ForeColor = System.Drawing.Color.White
        Label203.Location = New System.Drawing.Point(144, 43)
        Label203.Name = "Label203"
        Label203.Size = New System.Drawing.Size(22, 32)
        Label203.TabIndex = 26
        Label203.Text = "0"
        Label203.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label202
        '
        Label202.BackColor = System.Drawing.Color.DarkSeaGreen
        Label202.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label202.ForeColor = System.Drawing.Color.White
        Label202.Location = New System.Drawing.Point(121, 43)
        Label202.Name = "Label202"
        Label202.Size = New System.Drawing.Size(22, 32)
        Label202.TabIndex = 25
        Label202.Text = "0"
        Label202.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label201
        '
        Label201.BackColor = System.Drawing.Color.DarkSeaGreen
        Label201.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label201.ForeColor = System.Drawing.Color.White
        Label201.Location = New System.Drawing.Point(98, 43)
        Label201.Name = "Label201"
        Label201.Size = New System.Drawing.Size(22, 32)
        Label201.TabIndex = 24
        Label201.Text = "0"
        Label201.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label200
        '
        Label200.BackColor = System.Drawing.Color.DarkSeaGreen
        Label200.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label200.ForeColor = System.Drawing.Color.White
        Label200.Location = New System.Drawing.Point(75, 43)
        Label200.Name = "Label200"
        Label200.Size = New System.Drawing.Size(22, 32)
        Label200.TabIndex = 23
        Label200.Text = "0"
        Label200.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label199
        '
        Label199.BackColor = System.Drawing.Color.DarkSeaGreen
        Label199.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label199.ForeColor = System.Drawing.Color.White
        Label199.Location = New System.Drawing.Point(52, 43)
        Label199.Name = "Label199"
        Label199.Size = New System.Drawing.Size(22, 32)
        Label199.TabIndex = 22
        Label199.Text = "0"
        Label199.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label198
        '
        Label198.BackColor = System.Drawing.Color.DarkSeaGreen
        Label198.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label198.ForeColor = System.Drawing.Color.White
        Label198.Location = New System.Drawing.Point(29, 43)
        Label198.Name = "Label198"
        Label198.Size = New System.Drawing.Size(22, 32)
        Label198.TabIndex = 21
        Label198.Text = "0"
        Label198.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label197
        '
        Label197.BackColor = System.Drawing.Color.DarkSeaGreen
        Label197.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label197.ForeColor = System.Drawing.Color.White
        Label197.Location = New System.Drawing.Point(6, 43)
        Label197.Name = "Label197"
        Label197.Size = New System.Drawing.Size(22, 32)
        Label197.TabIndex = 20
        Label197.Text = "0"
        Label197.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label196
        '
        Label196.BackColor = System.Drawing.Color.DarkSeaGreen
        Label196.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label196.ForeColor = System.Drawing.Color.White
        Label196.Location = New System.Drawing.Point(443, 9)
        Label196.Name = "Label196"
        Label196.Size = New System.Drawing.Size(22, 32)
        Label196.TabIndex = 19
        Label196.Text = "0"
        Label196.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label195
        '
        Label195.BackColor = System.Drawing.Color.DarkSeaGreen
        Label195.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label195.ForeColor = System.Drawing.Color.White
        Label195.Location = New System.Drawing.Point(420, 9)
        Label195.Name = "Label195"
        Label195.Size = New System.Drawing.Size(22, 32)
        Label195.TabIndex = 18
        Label195.Text = "0"
        Label195.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label194
        '
        Label194.BackColor = System.Drawing.Color.DarkSeaGreen
        Label194.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label194.ForeColor = System.Drawing.Color.White
        Label194.Location = New System.Drawing.Point(397, 9)
        Label194.Name = "Label194"
        Label194.Size = New System.Drawing.Size(22, 32)
        Label194.TabIndex = 17
        Label194.Text = "0"
        Label194.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label193
        '
        Label193.BackColor = System.Drawing.Color.DarkSeaGreen
        Label193.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label193.ForeColor = System.Drawing.Color.White
        Label193.Location = New System.Drawing.Point(374, 9)
        Label193.Name = "Label193"
        Label193.Size = New System.Drawing.Size(22, 32)
        Label193.TabIndex = 16
        Label193.Text = "0"
        Label193.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label192
        '
        Label192.BackColor = System.Drawing.Color.DarkSeaGreen
        Label192.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label192.ForeColor = System.Drawing.Color.White
        Label192.Location = New System.Drawing.Point(351, 9)
        Label192.Name = "Label192"
        Label192.Size = New System.Drawing.Size(22, 32)
        Label192.TabIndex = 15
        Label192.Text = "0"
        Label192.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label191
        '
        Label191.BackColor = System.Drawing.Color.DarkSeaGreen
        Label191.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label191.ForeColor = System.Drawing.Color.White
        Label191.Location = New System.Drawing.Point(328, 9)
        Label191.Name = "Label191"
        Label191.Size = New System.Drawing.Size(22, 32)
        Label191.TabIndex = 14
        Label191.Text = "0"
        Label191.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label190
        '
        Label190.BackColor = System.Drawing.Color.DarkSeaGreen
        Label190.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label190.ForeColor = System.Drawing.Color.White
        Label190.Location = New System.Drawing.Point(305, 9)
        Label190.Name = "Label190"
        Label190.Size = New System.Drawing.Size(22, 32)
        Label190.TabIndex = 13
        Label190.Text = "0"
        Label190.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label189
        '
        Label189.BackColor = System.Drawing.Color.DarkSeaGreen
        Label189.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label189.ForeColor = System.Drawing.Color.White
        Label189.Location = New System.Drawing.Point(282, 9)
        Label189.Name = "Label189"
        Label189.Size = New System.Drawing.Size(22, 32)
        Label189.TabIndex = 12
        Label189.Text = "0"
        Label189.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label188
        '
        Label188.BackColor = System.Drawing.Color.DarkSeaGreen
        Label188.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label188.ForeColor = System.Drawing.Color.White
        Label188.Location = New System.Drawing.Point(259, 9)
        Label188.Name = "Label188"
        Label188.Size = New System.Drawing.Size(22, 32)
        Label188.TabIndex = 11
        Label188.Text = "0"
        Label188.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label187
        '
        Label187.BackColor = System.Drawing.Color.DarkSeaGreen
        Label187.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label187.ForeColor = System.Drawing.Color.White
        Label187.Location = New System.Drawing.Point(236, 9)
        Label187.Name = "Label187"
        Label187.Size = New System.Drawing.Size(22, 32)
        Label187.TabIndex = 10
        Label187.Text = "0"
        Label187.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label186
        '
        Label186.BackColor = System.Drawing.Color.DarkSeaGreen
        Label186.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label186.ForeColor = System.Drawing.Color.White
        Label186.Location = New System.Drawing.Point(213, 9)
        Label186.Name = "Label186"
        Label186.Size = New System.Drawing.Size(22, 32)
        Label186.TabIndex = 9
        Label186.Text = "0"
        Label186.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label185
        '
        Label185.BackColor = System.Drawing.Color.DarkSeaGreen
        Label185.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label185.ForeColor = System.Drawing.Color.White
        Label185.Location = New System.Drawing.Point(190, 9)
        Label185.Name = "Label185"
        Label185.Size = New System.Drawing.Size(22, 32)
        Label185.TabIndex = 8
        Label185.Text = "0"
        Label185.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label184
        '
        Label184.BackColor = System.Drawing.Color.DarkSeaGreen
        Label184.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label184.ForeColor = System.Drawing.Color.White
        Label184.Location = New System.Drawing.Point(167, 9)
        Label184.Name = "Label184"
        Label184.Size = New System.Drawing.Size(22, 32)
        Label184.TabIndex = 7
        Label184.Text = "0"
        Label184.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label183
        '
        Label183.BackColor = System.Drawing.Color.DarkSeaGreen
        Label183.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label183.ForeColor = System.Drawing.Color.White
        Label183.Location = New System.Drawing.Point(144, 9)
        Label183.Name = "Label183"
        Label183.Size = New System.Drawing.Size(22, 32)
        Label183.TabIndex = 6
        Label183.Text = "0"
        Label183.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label182
        '
        Label182.BackColor = System.Drawing.Color.DarkSeaGreen
        Label182.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label182.ForeColor = System.Drawing.Color.White
        Label182.Location = New System.Drawing.Point(121, 9)
        Label182.Name = "Label182"
        Label182.Size = New System.Drawing.Size(22, 32)
        Label182.TabIndex = 5
        Label182.Text = "0"
        Label182.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label181
        '
        Label181.BackColor = System.Drawing.Color.DarkSeaGreen
        Label181.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label181.ForeColor = System.Drawing.Color.White
        Label181.Location = New System.Drawing.Point(98, 9)
        Label181.Name = "Label181"
        Label181.Size = New System.Drawing.Size(22, 32)
        Label181.TabIndex = 4
        Label181.Text = "0"
        Label181.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label180
        '
        Label180.BackColor = System.Drawing.Color.DarkSeaGreen
        Label180.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label180.ForeColor = System.Drawing.Color.White
        Label180.Location = New System.Drawing.Point(75, 9)
        Label180.Name = "Label180"
        Label180.Size = New System.Drawing.Size(22, 32)
        Label180.TabIndex = 3
        Label180.Text = "0"
        Label180.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label179
        '
        Label179.BackColor = System.Drawing.Color.DarkSeaGreen
        Label179.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label179.ForeColor = System.Drawing.Color.White
        Label179.Location = New System.Drawing.Point(52, 9)
        Label179.Name = "Label179"
        Label179.Size = New System.Drawing.Size(22, 32)
        Label179.TabIndex = 2
        Label179.Text = "0"
        Label179.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label178
        '
        Label178.BackColor = System.Drawing.Color.DarkSeaGreen
        Label178.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label178.ForeColor = System.Drawing.Color.White
        Label178.Location = New System.Drawing.Point(29, 9)
        Label178.Name = "Label178"
        Label178.Size = New System.Drawing.Size(22, 32)
        Label178.TabIndex = 1
        Label178.Text = "0"
        Label178.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label177
        '
        Label177.BackColor = System.Drawing.Color.DarkSeaGreen
        Label177.Font = New System.Drawing.Font("Tahoma", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label177.ForeColor = System.Drawing.Color.White
        Label177.Location = New System.Drawing.Point(6, 9)
        Label177.Name = "Label177"
        Label177.Size = New System.Drawing.Size(22, 32)
        Label177.TabIndex = 0
        Label177.Text = "0"
        Label177.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel301
        '
        Panel301.Controls.Add(Panel11)
        Panel301.Controls.Add(Panel2)
        Panel301.Controls.Add(Panel8)
        Panel301.Controls.Add(Panel7)
        Panel301.Controls.Add(Panel6)
        Panel301.Controls.Add(Panel5)
        Panel301.Controls.Add(Panel4)
        Panel301.Controls.Add(Panel3)
        Panel301.Location = New System.Drawing.Point(9, 269)
        Panel301.Name = "Panel301"
        Panel301.Size = New System.Drawing.Size(767, 365)
        Panel301.TabIndex = 46
        '
        'Panel11
        '
        Panel11.BackColor = System.Drawing.Color.WhiteSmoke
        Panel11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel11.Controls.Add(Label13)
        Panel11.Controls.Add(Label12)
        Panel11.Controls.Add(Label11)
        Panel11.Location = New System.Drawing.Point(9, 5)
        Panel11.Name = "Panel11"
        Panel11.Size = New System.Drawing.Size(750, 76)
        Panel11.TabIndex = 1
        '
        'Label13
        '
        Label13.AutoSize = True
        Label13.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label13.Location = New System.Drawing.Point(9, 53)
        Label13.Name = "Label13"
        Label13.Size = New System.Drawing.Size(49, 16)
        Label13.TabIndex = 2
        Label13.Text = "ESITO:"
        '
        'Label12
        '
        Label12.BackColor = System.Drawing.Color.White
        Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label12.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label12.Location = New System.Drawing.Point(136, 2)
        Label12.Name = "Label12"
        Label12.Size = New System.Drawing.Size(610, 41)
        Label12.TabIndex = 1
        Label12.Text = "   Stampa Documento Fiscale"
        Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Label11.BackColor = System.Drawing.Color.White
        Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label11.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label11.Location = New System.Drawing.Point(2, 2)
        Label11.Name = "Label11"
        Label11.Size = New System.Drawing.Size(133, 41)
        Label11.TabIndex = 0
        Label11.Text = "  Step 1 di 6"
        Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Panel2.BackColor = System.Drawing.Color.WhiteSmoke
        Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel2.Controls.Add(Button2)
        Panel2.Controls.Add(Button1)
        Panel2.Controls.Add(PictureBox3)
        Panel2.Location = New System.Drawing.Point(9, 286)
        Panel2.Name = "Panel2"
        Panel2.Size = New System.Drawing.Size(750, 72)
        Panel2.TabIndex = 4
        '
        'Button2
        '
        Button2.BackColor = System.Drawing.Color.White
        Button2.Cursor = System.Windows.Forms.Cursors.Hand
        Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Button2.Location = New System.Drawing.Point(382, 3)
        Button2.Name = "Button2"
        Button2.Size = New System.Drawing.Size(121, 64)
        Button2.TabIndex = 2
        Button2.Text = "Step 1"
        Button2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Button2.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Button1.BackColor = System.Drawing.Color.White
        Button1.Cursor = System.Windows.Forms.Cursors.Hand
        Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Button1.Location = New System.Drawing.Point(229, 3)
        Button1.Name = "Button1"
        Button1.Size = New System.Drawing.Size(121, 64)
        Button1.TabIndex = 1
        Button1.Text = "Step 1"
        Button1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Button1.UseVisualStyleBackColor = False
        '
        'PictureBox3
        '
        PictureBox3.Cursor = System.Windows.Forms.Cursors.Hand
        PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        PictureBox3.Location = New System.Drawing.Point(685, 8)
        PictureBox3.Name = "PictureBox3"
        PictureBox3.Size = New System.Drawing.Size(54, 54)
        PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox3.TabIndex = 0
        PictureBox3.TabStop = False
        '
        'Panel8
        '
        Panel8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel8.Controls.Add(Label67)
        Panel8.Controls.Add(Label66)
        Panel8.Controls.Add(Label30)
        Panel8.Controls.Add(Label29)
        Panel8.Controls.Add(Label28)
        Panel8.Controls.Add(Button8)
        Panel8.Controls.Add(Label27)
        Panel8.Controls.Add(Label26)
        Panel8.Controls.Add(Label25)
        Panel8.Controls.Add(Label24)
        Panel8.Controls.Add(Label23)
        Panel8.Controls.Add(Label22)
        Panel8.Controls.Add(Label21)
        Panel8.Controls.Add(Label20)
        Panel8.Controls.Add(Label19)
        Panel8.Controls.Add(Label18)
        Panel8.Controls.Add(Panel9)
        Panel8.Location = New System.Drawing.Point(9, 81)
        Panel8.Name = "Panel8"
        Panel8.Size = New System.Drawing.Size(750, 203)
        Panel8.TabIndex = 9
        '
        'Label67
        '
        Label67.AutoSize = True
        Label67.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label67.Location = New System.Drawing.Point(375, 59)
        Label67.Name = "Label67"
        Label67.Size = New System.Drawing.Size(96, 16)
        Label67.TabIndex = 18
        Label67.Text = "Ver.FW fiscale:"
        '
        'Label66
        '
        Label66.BackColor = System.Drawing.Color.White
        Label66.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label66.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label66.Location = New System.Drawing.Point(473, 58)
        Label66.Name = "Label66"
        Label66.Size = New System.Drawing.Size(261, 16)
        Label66.TabIndex = 17
        Label66.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label30
        '
        Label30.BackColor = System.Drawing.Color.White
        Label30.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label30.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label30.Location = New System.Drawing.Point(473, 143)
        Label30.Name = "Label30"
        Label30.Size = New System.Drawing.Size(261, 17)
        Label30.TabIndex = 16
        Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label29
        '
        Label29.BackColor = System.Drawing.Color.White
        Label29.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label29.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label29.Location = New System.Drawing.Point(473, 127)
        Label29.Name = "Label29"
        Label29.Size = New System.Drawing.Size(261, 17)
        Label29.TabIndex = 15
        Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label28
        '
        Label28.BackColor = System.Drawing.Color.White
        Label28.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label28.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label28.Location = New System.Drawing.Point(473, 108)
        Label28.Name = "Label28"
        Label28.Size = New System.Drawing.Size(261, 17)
        Label28.TabIndex = 14
        Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button8
        '
        Button8.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button8.Cursor = System.Windows.Forms.Cursors.Hand
        Button8.FlatAppearance.BorderSize = 0
        Button8.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button8.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightGray
        Button8.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button8.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button8.Location = New System.Drawing.Point(281, 145)
        Button8.Name = "Button8"
        Button8.Size = New System.Drawing.Size(171, 54)
        Button8.TabIndex = 13
        Button8.Text = "TERMINA COLLAUDO"
        Button8.UseVisualStyleBackColor = False
        '
        'Label27
        '
        Label27.BackColor = System.Drawing.Color.White
        Label27.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label27.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label27.Location = New System.Drawing.Point(473, 92)
        Label27.Name = "Label27"
        Label27.Size = New System.Drawing.Size(261, 17)
        Label27.TabIndex = 12
        Label27.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label26
        '
        Label26.BackColor = System.Drawing.Color.White
        Label26.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label26.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label26.Location = New System.Drawing.Point(473, 76)
        Label26.Name = "Label26"
        Label26.Size = New System.Drawing.Size(261, 17)
        Label26.TabIndex = 11
        Label26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label25
        '
        Label25.BackColor = System.Drawing.Color.White
        Label25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label25.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label25.Location = New System.Drawing.Point(473, 40)
        Label25.Name = "Label25"
        Label25.Size = New System.Drawing.Size(261, 16)
        Label25.TabIndex = 10
        Label25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label24
        '
        Label24.BackColor = System.Drawing.Color.White
        Label24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label24.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label24.Location = New System.Drawing.Point(473, 22)
        Label24.Name = "Label24"
        Label24.Size = New System.Drawing.Size(261, 16)
        Label24.TabIndex = 9
        Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label23
        '
        Label23.BackColor = System.Drawing.Color.White
        Label23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Label23.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label23.Location = New System.Drawing.Point(473, 4)
        Label23.Name = "Label23"
        Label23.Size = New System.Drawing.Size(261, 16)
        Label23.TabIndex = 8
        Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Label22.AutoSize = True
        Label22.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label22.Location = New System.Drawing.Point(375, 126)
        Label22.Name = "Label22"
        Label22.Size = New System.Drawing.Size(64, 16)
        Label22.TabIndex = 7
        Label22.Text = "Stato MF:"
        '
        'Label21
        '
        Label21.AutoSize = True
        Label21.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label21.Location = New System.Drawing.Point(375, 77)
        Label21.Name = "Label21"
        Label21.Size = New System.Drawing.Size(77, 16)
        Label21.TabIndex = 6
        Label21.Text = "Stato DFGE:"
        '
        'Label20
        '
        Label20.AutoSize = True
        Label20.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label20.Location = New System.Drawing.Point(375, 41)
        Label20.Name = "Label20"
        Label20.Size = New System.Drawing.Size(86, 16)
        Label20.TabIndex = 5
        Label20.Text = "Versione FW:"
        '
        'Label19
        '
        Label19.AutoSize = True
        Label19.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label19.Location = New System.Drawing.Point(375, 23)
        Label19.Name = "Label19"
        Label19.Size = New System.Drawing.Size(34, 16)
        Label19.TabIndex = 4
        Label19.Text = "S/N:"
        '
        'Label18
        '
        Label18.AutoSize = True
        Label18.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label18.Location = New System.Drawing.Point(375, 5)
        Label18.Name = "Label18"
        Label18.Size = New System.Drawing.Size(57, 16)
        Label18.TabIndex = 3
        Label18.Text = "Modello:"
        '
        'Panel9
        '
        Panel9.BackColor = System.Drawing.Color.WhiteSmoke
        Panel9.Controls.Add(PictureBox9)
        Panel9.Controls.Add(PictureBox10)
        Panel9.Controls.Add(PictureBox11)
        Panel9.Controls.Add(PictureBox12)
        Panel9.Controls.Add(PictureBox13)
        Panel9.Controls.Add(Label17)
        Panel9.Controls.Add(Label16)
        Panel9.Controls.Add(Label15)
        Panel9.Controls.Add(Label14)
        Panel9.Controls.Add(Label31)
        Panel9.Location = New System.Drawing.Point(3, 3)
        Panel9.Name = "Panel9"
        Panel9.Size = New System.Drawing.Size(274, 197)
        Panel9.TabIndex = 0
        '
        'PictureBox9
        '
        PictureBox9.Image = CType(resources.GetObject("PictureBox9.Image"), System.Drawing.Image)
        PictureBox9.Location = New System.Drawing.Point(238, 156)
        PictureBox9.Name = "PictureBox9"
        PictureBox9.Size = New System.Drawing.Size(28, 28)
        PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox9.TabIndex = 12
        PictureBox9.TabStop = False
        '
        'PictureBox10
        '
        PictureBox10.Image = CType(resources.GetObject("PictureBox10.Image"), System.Drawing.Image)
        PictureBox10.Location = New System.Drawing.Point(238, 118)
        PictureBox10.Name = "PictureBox10"
        PictureBox10.Size = New System.Drawing.Size(28, 28)
        PictureBox10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox10.TabIndex = 11
        PictureBox10.TabStop = False
        '
        'PictureBox11
        '
        PictureBox11.Image = CType(resources.GetObject("PictureBox11.Image"), System.Drawing.Image)
        PictureBox11.Location = New System.Drawing.Point(238, 82)
        PictureBox11.Name = "PictureBox11"
        PictureBox11.Size = New System.Drawing.Size(28, 28)
        PictureBox11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox11.TabIndex = 10
        PictureBox11.TabStop = False
        '
        'PictureBox12
        '
        PictureBox12.Image = CType(resources.GetObject("PictureBox12.Image"), System.Drawing.Image)
        PictureBox12.Location = New System.Drawing.Point(238, 44)
        PictureBox12.Name = "PictureBox12"
        PictureBox12.Size = New System.Drawing.Size(28, 28)
        PictureBox12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox12.TabIndex = 9
        PictureBox12.TabStop = False
        '
        'PictureBox13
        '
        PictureBox13.Image = CType(resources.GetObject("PictureBox13.Image"), System.Drawing.Image)
        PictureBox13.Location = New System.Drawing.Point(238, 6)
        PictureBox13.Name = "PictureBox13"
        PictureBox13.Size = New System.Drawing.Size(28, 28)
        PictureBox13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        PictureBox13.TabIndex = 8
        PictureBox13.TabStop = False
        '
        'Label17
        '
        Label17.AutoSize = True
        Label17.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label17.Location = New System.Drawing.Point(7, 164)
        Label17.Name = "Label17"
        Label17.Size = New System.Drawing.Size(209, 16)
        Label17.TabIndex = 7
        Label17.Text = "Step 5: Lettura Giornale Elettronico"
        '
        'Label16
        '
        Label16.AutoSize = True
        Label16.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label16.Location = New System.Drawing.Point(7, 126)
        Label16.Name = "Label16"
        Label16.Size = New System.Drawing.Size(191, 16)
        Label16.TabIndex = 6
        Label16.Text = "Step 4: Lettura Memoria Fiscale"
        '
        'Label15
        '
        Label15.AutoSize = True
        Label15.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label15.Location = New System.Drawing.Point(7, 88)
        Label15.Name = "Label15"
        Label15.Size = New System.Drawing.Size(147, 16)
        Label15.TabIndex = 5
        Label15.Text = "Step 3: Chiusura Fiscale"
        '
        'Label14
        '
        Label14.AutoSize = True
        Label14.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label14.Location = New System.Drawing.Point(7, 50)
        Label14.Name = "Label14"
        Label14.Size = New System.Drawing.Size(209, 16)
        Label14.TabIndex = 4
        Label14.Text = "Step 2: Stampa Documento Fiscale"
        '
        'Label31
        '
        Label31.AutoSize = True
        Label31.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label31.Location = New System.Drawing.Point(7, 12)
        Label31.Name = "Label31"
        Label31.Size = New System.Drawing.Size(209, 16)
        Label31.TabIndex = 3
        Label31.Text = "Step 1: Stampa Documento Fiscale"
        '
        'Panel7
        '
        Panel7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel7.Controls.Add(Panel13)
        Panel7.Controls.Add(Button7)
        Panel7.Controls.Add(Label8)
        Panel7.Location = New System.Drawing.Point(9, 81)
        Panel7.Name = "Panel7"
        Panel7.Size = New System.Drawing.Size(750, 203)
        Panel7.TabIndex = 8
        '
        'Panel13
        '
        Panel13.BackColor = System.Drawing.Color.White
        Panel13.Controls.Add(Label3)
        Panel13.Controls.Add(PictureBox5)
        Panel13.Location = New System.Drawing.Point(226, 63)
        Panel13.Name = "Panel13"
        Panel13.Size = New System.Drawing.Size(275, 47)
        Panel13.TabIndex = 4
        '
        'Label3
        '
        Label3.Location = New System.Drawing.Point(5, 4)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(267, 13)
        Label3.TabIndex = 44
        Label3.Text = "CHIUSURA NUMERO:"
        Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox5
        '
        PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        PictureBox5.Location = New System.Drawing.Point(27, 23)
        PictureBox5.Name = "PictureBox5"
        PictureBox5.Size = New System.Drawing.Size(220, 19)
        PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        PictureBox5.TabIndex = 43
        PictureBox5.TabStop = False
        '
        'Button7
        '
        Button7.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button7.Cursor = System.Windows.Forms.Cursors.Hand
        Button7.FlatAppearance.BorderSize = 0
        Button7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button7.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Button7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Button7.Location = New System.Drawing.Point(226, 125)
        Button7.Name = "Button7"
        Button7.Size = New System.Drawing.Size(275, 54)
        Button7.TabIndex = 3
        Button7.Text = "ESEGUI LETTURA GIORNALE ELETTRONICO"
        Button7.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Label8.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label8.Location = New System.Drawing.Point(31, 23)
        Label8.Name = "Label8"
        Label8.Size = New System.Drawing.Size(665, 36)
        Label8.TabIndex = 0
        Label8.Text = "Esegui la lettura del giornale elettronico dei documenti emessi negli Step 1, 2, " &
    "3, 4"
        Label8.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel6
        '
        Panel6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Panel6.Controls.Add(RadioButton2)
        Panel6.Controls.Add(RadioButton1)
        Panel6.Controls.Add(Panel12)
        Panel6.Controls.Add(Button6)
        Panel6.Location = New System.Drawing.Point(9, 81)
        Panel6.Name = "Panel6"
        Panel6.Size = New System.Drawing.Size(750, 203)
        Panel6.TabIndex = 7
        '
        'RadioButton2
        '
        RadioButton2.AutoSize = True
        RadioButton2.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        RadioButton2.Location = New System.Drawing.Point(90, 30)
        RadioButton2.Name = "RadioButton2"
        RadioButton2.Size = New System.Drawing.Size(524, 23)
        RadioButton2.TabIndex = 6
        RadioButton2.TabStop = True
        RadioButton2.Text = "Esegui la lettura della memoria fiscale dell'ultimo azzeramento emesso"
        RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        RadioButton1.AutoSize = True
        RadioButton1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        RadioButton1.Location = New System.Drawing.Point(90, 5)
        RadioButton1.Name = "RadioButton1"
        RadioButton1.Size = New System.Drawing.Size(543, 23)
        RadioButton1.TabIndex = 5
        RadioButton1.TabStop = True
        RadioButton1.Text = "Esegui la lettura della memoria fiscale degli ultimi 10 azzeramenti emessi"
        RadioButton1.UseVisualStyleBackColor = True
        '
        'Panel12
        '
        Panel12.BackColor = System.Drawing.Color.White
        Panel12.Controls.Add(Label10)
        Panel12.Controls.Add(PictureBox47)
        Panel12.Location = New System.Drawing.Point(227, 63)
        Panel12.Name = "Panel12"
        Panel12.Size = New System.Drawing.Size(275, 47)
        Panel12.TabIndex = 4
        '
        'Label10
        '
        Label10.Location = New System.Drawing.Point(27, 4)
        Label10.Name = "Label10"
        Label10.Size = New System.Drawing.Size(220, 13)
        Label10.TabIndex = 44
        Label10.Text = "CHIUSURA NUMERO:"
        Label10.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox47
        '
        PictureBox47.Image = CType(resources.GetObject("PictureBox47.Image"), System.Drawing.Image)
        PictureBox47.Location = New System.Drawing.Point(27, 23)
        PictureBox47.Name = "PictureBox47"
        PictureBox47.Size = New System.Drawing.Size(220, 19)
        PictureBox47.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        PictureBox47.TabIndex = 43
        PictureBox47.TabStop = False
        '
        'Button6
        '
        Button6.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Button6.Cursor = System.Windows.Forms.Cursors.Hand
        Button6.FlatAppearance.BorderSize = 0
        Button6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Button6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Button6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Button6.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    End Sub

End Class
