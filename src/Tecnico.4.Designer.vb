<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tecnico

    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button86 As System.Windows.Forms.Button
    Friend WithEvents Button87 As System.Windows.Forms.Button
    Friend WithEvents Button88 As System.Windows.Forms.Button
    Friend WithEvents Button89 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button90 As System.Windows.Forms.Button
    Friend WithEvents Button91 As System.Windows.Forms.Button
    Friend WithEvents Button95 As System.Windows.Forms.Button
    Friend WithEvents Button96 As System.Windows.Forms.Button
    Friend WithEvents Button97 As System.Windows.Forms.Button
    Friend WithEvents Button98 As System.Windows.Forms.Button
    Friend WithEvents Button99 As System.Windows.Forms.Button
    Friend WithEvents Button100 As System.Windows.Forms.Button
    Friend WithEvents Button101 As System.Windows.Forms.Button
    Friend WithEvents Button102 As System.Windows.Forms.Button
    Friend WithEvents Button112 As System.Windows.Forms.Button
    Friend WithEvents Button401 As System.Windows.Forms.Button
    Friend WithEvents Button402 As System.Windows.Forms.Button
    Friend WithEvents Button403 As System.Windows.Forms.Button
    Friend WithEvents Button404 As System.Windows.Forms.Button
    Friend WithEvents Button405 As System.Windows.Forms.Button
    Friend WithEvents Button406 As System.Windows.Forms.Button
    Friend WithEvents Button407 As System.Windows.Forms.Button
    Friend WithEvents Button408 As System.Windows.Forms.Button
    Friend WithEvents Button409 As System.Windows.Forms.Button
    Friend WithEvents Button410 As System.Windows.Forms.Button
    Friend WithEvents Button411 As System.Windows.Forms.Button
    Friend WithEvents Button412 As System.Windows.Forms.Button
    Friend WithEvents Button413 As System.Windows.Forms.Button
    Friend WithEvents Button414 As System.Windows.Forms.Button
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label56 As System.Windows.Forms.Label
    Friend WithEvents Label57 As System.Windows.Forms.Label
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Label177 As System.Windows.Forms.Label
    Friend WithEvents Label178 As System.Windows.Forms.Label
    Friend WithEvents Label179 As System.Windows.Forms.Label
    Friend WithEvents Label180 As System.Windows.Forms.Label
    Friend WithEvents Label181 As System.Windows.Forms.Label
    Friend WithEvents Label182 As System.Windows.Forms.Label
    Friend WithEvents Label183 As System.Windows.Forms.Label
    Friend WithEvents Label184 As System.Windows.Forms.Label
    Friend WithEvents Label185 As System.Windows.Forms.Label
    Friend WithEvents Label186 As System.Windows.Forms.Label
    Friend WithEvents Label187 As System.Windows.Forms.Label
    Friend WithEvents Label188 As System.Windows.Forms.Label
    Friend WithEvents Label189 As System.Windows.Forms.Label
    Friend WithEvents Label190 As System.Windows.Forms.Label
    Friend WithEvents Label191 As System.Windows.Forms.Label
    Friend WithEvents Label192 As System.Windows.Forms.Label
    Friend WithEvents Label193 As System.Windows.Forms.Label
    Friend WithEvents Label194 As System.Windows.Forms.Label
    Friend WithEvents Label195 As System.Windows.Forms.Label
    Friend WithEvents Label196 As System.Windows.Forms.Label
    Friend WithEvents Label197 As System.Windows.Forms.Label
    Friend WithEvents Label198 As System.Windows.Forms.Label
    Friend WithEvents Label199 As System.Windows.Forms.Label
    Friend WithEvents Label200 As System.Windows.Forms.Label
    Friend WithEvents Label201 As System.Windows.Forms.Label
    Friend WithEvents Label202 As System.Windows.Forms.Label
    Friend WithEvents Label203 As System.Windows.Forms.Label
    Friend WithEvents Label204 As System.Windows.Forms.Label
    Friend WithEvents Label205 As System.Windows.Forms.Label
    Friend WithEvents Label206 As System.Windows.Forms.Label
    Friend WithEvents Label207 As System.Windows.Forms.Label
    Friend WithEvents Label208 As System.Windows.Forms.Label
    Friend WithEvents Label209 As System.Windows.Forms.Label
    Friend WithEvents Label210 As System.Windows.Forms.Label
    Friend WithEvents Label211 As System.Windows.Forms.Label
    Friend WithEvents Label212 As System.Windows.Forms.Label
    Friend WithEvents Label213 As System.Windows.Forms.Label
    Friend WithEvents Label214 As System.Windows.Forms.Label
    Friend WithEvents Label215 As System.Windows.Forms.Label
    Friend WithEvents Label216 As System.Windows.Forms.Label
    Friend WithEvents Label217 As System.Windows.Forms.Label
    Friend WithEvents Label218 As System.Windows.Forms.Label
    Friend WithEvents Label219 As System.Windows.Forms.Label
    Friend WithEvents Label322 As System.Windows.Forms.Label
    Friend WithEvents Label323 As System.Windows.Forms.Label
    Friend WithEvents Label324 As System.Windows.Forms.Label
    Friend WithEvents Label327 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents Panel21 As System.Windows.Forms.Panel
    Friend WithEvents Panel104 As System.Windows.Forms.Panel
    Friend WithEvents Panel202 As System.Windows.Forms.Panel
    Friend WithEvents Panel301 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox9 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox10 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox11 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox12 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox13 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox30 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox47 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox88 As System.Windows.Forms.PictureBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tecnico))
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button20 = New System.Windows.Forms.Button()
        Me.Button21 = New System.Windows.Forms.Button()
        Me.Button22 = New System.Windows.Forms.Button()
        Me.Button23 = New System.Windows.Forms.Button()
        Me.Button24 = New System.Windows.Forms.Button()
        Me.Button25 = New System.Windows.Forms.Button()
        Me.Button86 = New System.Windows.Forms.Button()
        Me.Button87 = New System.Windows.Forms.Button()
        Me.Button88 = New System.Windows.Forms.Button()
        Me.Button89 = New System.Windows.Forms.Button()
        Me.Button90 = New System.Windows.Forms.Button()
        Me.Button91 = New System.Windows.Forms.Button()
        Me.Button95 = New System.Windows.Forms.Button()
        Me.Button96 = New System.Windows.Forms.Button()
        Me.Button97 = New System.Windows.Forms.Button()
        Me.Button98 = New System.Windows.Forms.Button()
        Me.Button99 = New System.Windows.Forms.Button()
        Me.Button100 = New System.Windows.Forms.Button()
        Me.Button101 = New System.Windows.Forms.Button()
        Me.Button102 = New System.Windows.Forms.Button()
        Me.Button112 = New System.Windows.Forms.Button()
        Me.Button134 = New System.Windows.Forms.Button()
        Me.Button401 = New System.Windows.Forms.Button()
        Me.Button402 = New System.Windows.Forms.Button()
        Me.Button403 = New System.Windows.Forms.Button()
        Me.Button404 = New System.Windows.Forms.Button()
        Me.Button405 = New System.Windows.Forms.Button()
        Me.Button406 = New System.Windows.Forms.Button()
        Me.Button407 = New System.Windows.Forms.Button()
        Me.Button408 = New System.Windows.Forms.Button()
        Me.Button409 = New System.Windows.Forms.Button()
        Me.Button410 = New System.Windows.Forms.Button()
        Me.Button411 = New System.Windows.Forms.Button()
        Me.Button412 = New System.Windows.Forms.Button()
        Me.Button413 = New System.Windows.Forms.Button()
        Me.Button414 = New System.Windows.Forms.Button()
        Me.Button415 = New System.Windows.Forms.Button()
        Me.Button416 = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.CheckBox6 = New System.Windows.Forms.CheckBox()
        Me.CheckBox7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox8 = New System.Windows.Forms.CheckBox()
        Me.CheckBox9 = New System.Windows.Forms.CheckBox()
        Me.CheckBox10 = New System.Windows.Forms.CheckBox()
        Me.CheckBox11 = New System.Windows.Forms.CheckBox()
        Me.CheckBox12 = New System.Windows.Forms.CheckBox()
        Me.CheckBox13 = New System.Windows.Forms.CheckBox()
        Me.CheckBox14 = New System.Windows.Forms.CheckBox()
        Me.CheckBox15 = New System.Windows.Forms.CheckBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label177 = New System.Windows.Forms.Label()
        Me.Label178 = New System.Windows.Forms.Label()
        Me.Label179 = New System.Windows.Forms.Label()
        Me.Label180 = New System.Windows.Forms.Label()
        Me.Label181 = New System.Windows.Forms.Label()
        Me.Label182 = New System.Windows.Forms.Label()
        Me.Label183 = New System.Windows.Forms.Label()
        Me.Label184 = New System.Windows.Forms.Label()
        Me.Label185 = New System.Windows.Forms.Label()
        Me.Label186 = New System.Windows.Forms.Label()
        Me.Label187 = New System.Windows.Forms.Label()
        Me.Label188 = New System.Windows.Forms.Label()
        Me.Label189 = New System.Windows.Forms.Label()
        Me.Label190 = New System.Windows.Forms.Label()
        Me.Label191 = New System.Windows.Forms.Label()
        Me.Label192 = New System.Windows.Forms.Label()
        Me.Label193 = New System.Windows.Forms.Label()
        Me.Label194 = New System.Windows.Forms.Label()
        Me.Label195 = New System.Windows.Forms.Label()
        Me.Label196 = New System.Windows.Forms.Label()
        Me.Label197 = New System.Windows.Forms.Label()
        Me.Label198 = New System.Windows.Forms.Label()
        Me.Label199 = New System.Windows.Forms.Label()
        Me.Label200 = New System.Windows.Forms.Label()
        Me.Label201 = New System.Windows.Forms.Label()
        Me.Label202 = New System.Windows.Forms.Label()
        Me.Label203 = New System.Windows.Forms.Label()
        Me.Label204 = New System.Windows.Forms.Label()
        Me.Label205 = New System.Windows.Forms.Label()
        Me.Label206 = New System.Windows.Forms.Label()
        Me.Label207 = New System.Windows.Forms.Label()
        Me.Label208 = New System.Windows.Forms.Label()
        Me.Label209 = New System.Windows.Forms.Label()
        Me.Label210 = New System.Windows.Forms.Label()
        Me.Label211 = New System.Windows.Forms.Label()
        Me.Label212 = New System.Windows.Forms.Label()
        Me.Label213 = New System.Windows.Forms.Label()
        Me.Label214 = New System.Windows.Forms.Label()
        Me.Label215 = New System.Windows.Forms.Label()
        Me.Label216 = New System.Windows.Forms.Label()
        Me.Label217 = New System.Windows.Forms.Label()
        Me.Label218 = New System.Windows.Forms.Label()
        Me.Label219 = New System.Windows.Forms.Label()
        Me.Label223 = New System.Windows.Forms.Label()
        Me.Label242 = New System.Windows.Forms.Label()
        Me.Label322 = New System.Windows.Forms.Label()
        Me.Label323 = New System.Windows.Forms.Label()
        Me.Label324 = New System.Windows.Forms.Label()
        Me.Label327 = New System.Windows.Forms.Label()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ListBox6 = New System.Windows.Forms.ListBox()
        Me.ListBox11 = New System.Windows.Forms.ListBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Panel21 = New System.Windows.Forms.Panel()
        Me.Panel28 = New System.Windows.Forms.Panel()
        Me.Panel104 = New System.Windows.Forms.Panel()
        Me.Panel202 = New System.Windows.Forms.Panel()
        Me.Panel301 = New System.Windows.Forms.Panel()
        Me.Panel302 = New System.Windows.Forms.Panel()
        Me.Panel303 = New System.Windows.Forms.Panel()
        Me.Panel304 = New System.Windows.Forms.Panel()
        Me.Panel305 = New System.Windows.Forms.Panel()
        Me.Panel306 = New System.Windows.Forms.Panel()
        Me.Panel307 = New System.Windows.Forms.Panel()
        Me.Panel308 = New System.Windows.Forms.Panel()
        Me.Panel314 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.PictureBox14 = New System.Windows.Forms.PictureBox()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.PictureBox30 = New System.Windows.Forms.PictureBox()
        Me.PictureBox47 = New System.Windows.Forms.PictureBox()
        Me.PictureBox88 = New System.Windows.Forms.PictureBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.TextBox122 = New System.Windows.Forms.TextBox()
        Me.TextBox123 = New System.Windows.Forms.TextBox()
        Me.TextBox161 = New System.Windows.Forms.TextBox()
        Me.TextBox162 = New System.Windows.Forms.TextBox()
        Me.TextBox163 = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel202.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.Panel302.SuspendLayout()
        CType(Me.PictureBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel303.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.Panel304.SuspendLayout()
        Me.Panel305.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel28.SuspendLayout()
        CType(Me.PictureBox88, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel21.SuspendLayout()
        Me.Panel301.SuspendLayout()
        Me.Panel11.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel8.SuspendLayout()
        Me.Panel9.SuspendLayout()
        CType(Me.PictureBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel7.SuspendLayout()
        Me.Panel13.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel6.SuspendLayout()
        Me.Panel12.SuspendLayout()
        CType(Me.PictureBox47, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel306.SuspendLayout()
        Me.Panel104.SuspendLayout()
        Me.Panel314.SuspendLayout()
        Me.Panel308.SuspendLayout()
        Me.Panel307.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.PictureBox4)
        Me.Panel1.Controls.Add(Me.Label223)
        Me.Panel1.Controls.Add(Me.PictureBox30)
        Me.Panel1.Controls.Add(Me.Label327)
        Me.Panel1.Controls.Add(Me.PictureBox8)
        Me.Panel1.Controls.Add(Me.PictureBox7)
        Me.Panel1.Controls.Add(Me.PictureBox6)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(1, 2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1014, 57)
        Me.Panel1.TabIndex = 8
        '
        'PictureBox4
        '
        Me.PictureBox4.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(907, 4)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 50
        Me.PictureBox4.TabStop = False
        '
        'Label223
        '
        Me.Label223.AutoSize = True
        Me.Label223.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label223.Location = New System.Drawing.Point(344, 19)
        Me.Label223.Name = "Label223"
        Me.Label223.Size = New System.Drawing.Size(89, 14)
        Me.Label223.TabIndex = 49
        Me.Label223.Text = "Versione FW: "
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
        Me.Label327.Text = ""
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
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(591, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 14)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = ""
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
        Me.Label1.Text = ""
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
        'Panel202
        '
        Me.Panel202.Controls.Add(Me.Button401)
        Me.Panel202.Controls.Add(Me.Button402)
        Me.Panel202.Controls.Add(Me.Button403)
        Me.Panel202.Controls.Add(Me.Button404)
        Me.Panel202.Controls.Add(Me.Button405)
        Me.Panel202.Controls.Add(Me.Button406)
        Me.Panel202.Controls.Add(Me.Button407)
        Me.Panel202.Controls.Add(Me.Button408)
        Me.Panel202.Controls.Add(Me.Button409)
        Me.Panel202.Controls.Add(Me.Button410)
        Me.Panel202.Controls.Add(Me.Button411)
        Me.Panel202.Controls.Add(Me.Button412)
        Me.Panel202.Controls.Add(Me.Button413)
        Me.Panel202.Controls.Add(Me.Button415)
        Me.Panel202.Controls.Add(Me.Button416)
        Me.Panel202.Controls.Add(Me.Button414)
        Me.Panel202.Location = New System.Drawing.Point(1, 64)
        Me.Panel202.Name = "Panel202"
        Me.Panel202.Size = New System.Drawing.Size(227, 639)
        Me.Panel202.TabIndex = 20
        '
        'Button401
        '
        Me.Button401.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button401.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button401.FlatAppearance.BorderSize = 0
        Me.Button401.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button401.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button401.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button401.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button401.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button401.Location = New System.Drawing.Point(3, 3)
        Me.Button401.Name = "Button401"
        Me.Button401.Size = New System.Drawing.Size(220, 37)
        Me.Button401.TabIndex = 0
        Me.Button401.Text = "Leggi Configurazione"
        Me.Button401.UseVisualStyleBackColor = False
        '
        'Button402
        '
        Me.Button402.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button402.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button402.FlatAppearance.BorderSize = 0
        Me.Button402.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button402.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button402.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button402.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button402.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button402.Location = New System.Drawing.Point(3, 42)
        Me.Button402.Name = "Button402"
        Me.Button402.Size = New System.Drawing.Size(220, 37)
        Me.Button402.TabIndex = 1
        Me.Button402.Text = "Collaudo"
        Me.Button402.UseVisualStyleBackColor = False
        '
        'Button403
        '
        Me.Button403.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button403.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button403.FlatAppearance.BorderSize = 0
        Me.Button403.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button403.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button403.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button403.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button403.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button403.Location = New System.Drawing.Point(3, 81)
        Me.Button403.Name = "Button403"
        Me.Button403.Size = New System.Drawing.Size(220, 37)
        Me.Button403.TabIndex = 2
        Me.Button403.Text = "Invia Configurazione"
        Me.Button403.UseVisualStyleBackColor = False
        '
        'Button404
        '
        Me.Button404.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button404.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button404.FlatAppearance.BorderSize = 0
        Me.Button404.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button404.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button404.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button404.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button404.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button404.Location = New System.Drawing.Point(3, 120)
        Me.Button404.Name = "Button404"
        Me.Button404.Size = New System.Drawing.Size(220, 37)
        Me.Button404.TabIndex = 3
        Me.Button404.Text = "Chiusura Giornaliera"
        Me.Button404.UseVisualStyleBackColor = False
        '
        'Button405
        '
        Me.Button405.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button405.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button405.FlatAppearance.BorderSize = 0
        Me.Button405.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button405.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button405.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button405.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button405.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button405.Location = New System.Drawing.Point(3, 159)
        Me.Button405.Name = "Button405"
        Me.Button405.Size = New System.Drawing.Size(220, 37)
        Me.Button405.TabIndex = 4
        Me.Button405.Text = "Totali Vendite"
        Me.Button405.UseVisualStyleBackColor = False
        '
        'Button406
        '
        Me.Button406.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button406.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button406.FlatAppearance.BorderSize = 0
        Me.Button406.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button406.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button406.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button406.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button406.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button406.Location = New System.Drawing.Point(3, 198)
        Me.Button406.Name = "Button406"
        Me.Button406.Size = New System.Drawing.Size(220, 37)
        Me.Button406.TabIndex = 5
        Me.Button406.Text = "Scontrini di Esempio"
        Me.Button406.UseVisualStyleBackColor = False
        '
        'Button407
        '
        Me.Button407.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button407.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button407.FlatAppearance.BorderSize = 0
        Me.Button407.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button407.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button407.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button407.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button407.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button407.Location = New System.Drawing.Point(3, 237)
        Me.Button407.Name = "Button407"
        Me.Button407.Size = New System.Drawing.Size(220, 37)
        Me.Button407.TabIndex = 6
        Me.Button407.Text = "Messaggio Display"
        Me.Button407.UseVisualStyleBackColor = False
        '
        'Button408
        '
        Me.Button408.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button408.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button408.FlatAppearance.BorderSize = 0
        Me.Button408.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button408.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button408.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button408.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button408.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button408.Location = New System.Drawing.Point(3, 276)
        Me.Button408.Name = "Button408"
        Me.Button408.Size = New System.Drawing.Size(220, 37)
        Me.Button408.TabIndex = 7
        Me.Button408.Text = "Allinea Data e Ora"
        Me.Button408.UseVisualStyleBackColor = False
        '
        'Button409
        '
        Me.Button409.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button409.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button409.FlatAppearance.BorderSize = 0
        Me.Button409.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button409.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button409.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button409.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button409.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button409.Location = New System.Drawing.Point(3, 315)
        Me.Button409.Name = "Button409"
        Me.Button409.Size = New System.Drawing.Size(220, 37)
        Me.Button409.TabIndex = 8
        Me.Button409.Text = "Numero Fattura"
        Me.Button409.UseVisualStyleBackColor = False
        '
        'Button410
        '
        Me.Button410.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button410.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button410.FlatAppearance.BorderSize = 0
        Me.Button410.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button410.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button410.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button410.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button410.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button410.Location = New System.Drawing.Point(3, 354)
        Me.Button410.Name = "Button410"
        Me.Button410.Size = New System.Drawing.Size(220, 37)
        Me.Button410.TabIndex = 9
        Me.Button410.Text = "Console SF20"
        Me.Button410.UseVisualStyleBackColor = False
        '
        'Button411
        '
        Me.Button411.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button411.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button411.FlatAppearance.BorderSize = 0
        Me.Button411.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button411.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button411.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button411.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button411.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button411.Location = New System.Drawing.Point(3, 393)
        Me.Button411.Name = "Button411"
        Me.Button411.Size = New System.Drawing.Size(220, 37)
        Me.Button411.TabIndex = 10
        Me.Button411.Text = "Aggiornamento FW"
        Me.Button411.UseVisualStyleBackColor = False
        '
        'Button412
        '
        Me.Button412.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button412.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button412.FlatAppearance.BorderSize = 0
        Me.Button412.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button412.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button412.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button412.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button412.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button412.Location = New System.Drawing.Point(3, 432)
        Me.Button412.Name = "Button412"
        Me.Button412.Size = New System.Drawing.Size(220, 37)
        Me.Button412.TabIndex = 11
        Me.Button412.Text = "Abilita Tasti"
        Me.Button412.UseVisualStyleBackColor = False
        '
        'Button413
        '
        Me.Button413.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button413.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button413.FlatAppearance.BorderSize = 0
        Me.Button413.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button413.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button413.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button413.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button413.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button413.Location = New System.Drawing.Point(3, 471)
        Me.Button413.Name = "Button413"
        Me.Button413.Size = New System.Drawing.Size(220, 37)
        Me.Button413.TabIndex = 12
        Me.Button413.Text = "Cambia Password"
        Me.Button413.UseVisualStyleBackColor = False
        '
        'Button415
        '
        Me.Button415.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button415.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button415.FlatAppearance.BorderSize = 0
        Me.Button415.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button415.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button415.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button415.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button415.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button415.Location = New System.Drawing.Point(3, 510)
        Me.Button415.Name = "Button415"
        Me.Button415.Size = New System.Drawing.Size(220, 37)
        Me.Button415.TabIndex = 13
        Me.Button415.Text = "Cloud SYNC"
        Me.Button415.UseVisualStyleBackColor = False
        '
        'Button416
        '
        Me.Button416.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button416.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button416.FlatAppearance.BorderSize = 0
        Me.Button416.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button416.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button416.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button416.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button416.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button416.Location = New System.Drawing.Point(3, 549)
        Me.Button416.Name = "Button416"
        Me.Button416.Size = New System.Drawing.Size(220, 37)
        Me.Button416.TabIndex = 14
        Me.Button416.Text = "Endpoint Scontrini"
        Me.Button416.UseVisualStyleBackColor = False
        '
        'Button414
        '
        Me.Button414.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button414.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button414.FlatAppearance.BorderSize = 0
        Me.Button414.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button414.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button414.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button414.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button414.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button414.Location = New System.Drawing.Point(3, 588)
        Me.Button414.Name = "Button414"
        Me.Button414.Size = New System.Drawing.Size(220, 37)
        Me.Button414.TabIndex = 15
        Me.Button414.Text = "Esci"
        Me.Button414.UseVisualStyleBackColor = False
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.Button112)
        Me.GroupBox11.Controls.Add(Me.Button90)
        Me.GroupBox11.Controls.Add(Me.Button91)
        Me.GroupBox11.Controls.Add(Me.Button100)
        Me.GroupBox11.Controls.Add(Me.Button101)
        Me.GroupBox11.Controls.Add(Me.Button102)
        Me.GroupBox11.Controls.Add(Me.Button97)
        Me.GroupBox11.Controls.Add(Me.Button98)
        Me.GroupBox11.Controls.Add(Me.Button99)
        Me.GroupBox11.Controls.Add(Me.Button95)
        Me.GroupBox11.Controls.Add(Me.Button96)
        Me.GroupBox11.Location = New System.Drawing.Point(502, 2)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(166, 264)
        Me.GroupBox11.TabIndex = 52
        Me.GroupBox11.TabStop = False
        '
        'Button112
        '
        Me.Button112.BackColor = System.Drawing.Color.DarkGray
        Me.Button112.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button112.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button112.ForeColor = System.Drawing.Color.White
        Me.Button112.Location = New System.Drawing.Point(109, 12)
        Me.Button112.Name = "Button112"
        Me.Button112.Size = New System.Drawing.Size(52, 48)
        Me.Button112.TabIndex = 9
        Me.Button112.Text = "TOT"
        Me.Button112.UseVisualStyleBackColor = False
        '
        'Button134
        '
        Me.Button134.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button134.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button134.FlatAppearance.BorderSize = 0
        Me.Button134.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button134.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button134.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button134.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button134.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button134.Location = New System.Drawing.Point(99, 289)
        Me.Button134.Name = "Button134"
        Me.Button134.Size = New System.Drawing.Size(190, 59)
        Me.Button134.TabIndex = 1
        Me.Button134.Text = "INVIA NUOVO NUMERO"
        Me.Button134.UseVisualStyleBackColor = False
        '
        'Button10
        '
        Me.Button10.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button10.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button10.FlatAppearance.BorderSize = 0
        Me.Button10.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button10.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button10.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button10.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button10.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button10.Location = New System.Drawing.Point(484, 289)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(190, 59)
        Me.Button10.TabIndex = 0
        Me.Button10.Text = "CHIUDI"
        Me.Button10.UseVisualStyleBackColor = False
        '
        'Button15
        '
        Me.Button15.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button15.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button15.FlatAppearance.BorderSize = 0
        Me.Button15.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button15.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button15.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button15.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button15.Location = New System.Drawing.Point(99, 260)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(190, 59)
        Me.Button15.TabIndex = 5
        Me.Button15.Text = "SALVA PASSWORD"
        Me.Button15.UseVisualStyleBackColor = False
        '
        'Button14
        '
        Me.Button14.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button14.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button14.FlatAppearance.BorderSize = 0
        Me.Button14.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button14.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button14.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button14.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button14.Location = New System.Drawing.Point(484, 260)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(190, 59)
        Me.Button14.TabIndex = 6
        Me.Button14.Text = "ANNULLA"
        Me.Button14.UseVisualStyleBackColor = False
        '
        'Button17
        '
        Me.Button17.BackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(60, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.Button17.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Button17.FlatAppearance.BorderSize = 0
        Me.Button17.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkGray
        Me.Button17.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Silver
        Me.Button17.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button17.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button17.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(169, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.Button17.Location = New System.Drawing.Point(430, 286)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(182, 54)
        Me.Button17.TabIndex = 127
        Me.Button17.Text = "ANNULLA"
        Me.Button17.UseVisualStyleBackColor = False
        '
        'Button95
        '
        Me.Button95.BackColor = System.Drawing.Color.White
        Me.Button95.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
    End Sub

End Class
