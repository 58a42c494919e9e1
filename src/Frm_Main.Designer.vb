Partial Class Frm_Main
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_Main))
        Me.Panel_Control = New System.Windows.Forms.Panel()
        Me.Btn_BSlw = New System.Windows.Forms.Button()
        Me.ImgList_View = New System.Windows.Forms.ImageList(Me.components)
        Me.Btn_FSlw = New System.Windows.Forms.Button()
        Me.Btn_MkJpg = New System.Windows.Forms.Button()
        Me.BtnMkData = New System.Windows.Forms.Button()
        Me.Btn_Back = New System.Windows.Forms.Button()
        Me.Btn_Fore = New System.Windows.Forms.Button()
        Me.Btn_Menu = New System.Windows.Forms.Button()
        Me.TBar_Position = New System.Windows.Forms.TrackBar()
        Me.Btn_Stop = New System.Windows.Forms.Button()
        Me.Btn_Play = New System.Windows.Forms.Button()
        Me.Pnl_View = New System.Windows.Forms.Panel()
        Me.PicWait = New System.Windows.Forms.PictureBox()
        Me.Pnl_Menu = New System.Windows.Forms.Panel()
        Me.VScrBar = New System.Windows.Forms.VScrollBar()
        Me.Btn_Switch = New System.Windows.Forms.Button()
        Me.Btn_Config = New System.Windows.Forms.Button()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Timer_View = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_Status = New System.Windows.Forms.Timer(Me.components)
        Me.BgWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.PicGraph = New System.Windows.Forms.PictureBox()
        Me.PnlDsp = New System.Windows.Forms.Panel()
        Me.lblRecMode = New System.Windows.Forms.Label()
        Me.PicLev_X = New System.Windows.Forms.PictureBox()
        Me.PicLev_Z = New System.Windows.Forms.PictureBox()
        Me.PicLev_Y = New System.Windows.Forms.PictureBox()
        Me.PicSpeak = New System.Windows.Forms.PictureBox()
        Me.PicBrk = New System.Windows.Forms.PictureBox()
        Me.LblDspSpd = New System.Windows.Forms.Label()
        Me.LblDsp = New System.Windows.Forms.Label()
        Me.SBLbl_Position = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SBLbl_Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip_View = New System.Windows.Forms.StatusStrip()
        Me.PicGmpClose = New System.Windows.Forms.PictureBox()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.Panel_Control.SuspendLayout()
        CType(Me.TBar_Position, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pnl_View.SuspendLayout()
        CType(Me.PicWait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pnl_Menu.SuspendLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlDsp.SuspendLayout()
        CType(Me.PicLev_X, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicLev_Z, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicLev_Y, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicSpeak, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicBrk, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip_View.SuspendLayout()
        CType(Me.PicGmpClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel_Control
        '
        Me.Panel_Control.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Panel_Control.Controls.Add(Me.Btn_BSlw)
        Me.Panel_Control.Controls.Add(Me.Btn_FSlw)
        Me.Panel_Control.Controls.Add(Me.Btn_MkJpg)
        Me.Panel_Control.Controls.Add(Me.BtnMkData)
        Me.Panel_Control.Controls.Add(Me.Btn_Back)
        Me.Panel_Control.Controls.Add(Me.Btn_Fore)
        Me.Panel_Control.Controls.Add(Me.Btn_Menu)
        Me.Panel_Control.Controls.Add(Me.TBar_Position)
        Me.Panel_Control.Controls.Add(Me.Btn_Stop)
        Me.Panel_Control.Controls.Add(Me.Btn_Play)
        Me.Panel_Control.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_Control.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Panel_Control.Location = New System.Drawing.Point(0, 628)
        Me.Panel_Control.Name = "Panel_Control"
        Me.Panel_Control.Size = New System.Drawing.Size(958, 38)
        Me.Panel_Control.TabIndex = 6
        '
        'Btn_BSlw
        '
        Me.Btn_BSlw.BackColor = System.Drawing.Color.Transparent
        Me.Btn_BSlw.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_BSlw.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_BSlw.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_BSlw.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_BSlw.ImageKey = "BkSlow.png"
        Me.Btn_BSlw.ImageList = Me.ImgList_View
        Me.Btn_BSlw.Location = New System.Drawing.Point(82, 1)
        Me.Btn_BSlw.Name = "Btn_BSlw"
        Me.Btn_BSlw.Size = New System.Drawing.Size(36, 36)
        Me.Btn_BSlw.TabIndex = 10
        Me.Btn_BSlw.TabStop = False
        Me.Btn_BSlw.UseVisualStyleBackColor = False
        '
        'ImgList_View
        '
        Me.ImgList_View.ImageStream = CType(resources.GetObject("ImgList_View.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgList_View.TransparentColor = System.Drawing.Color.Fuchsia
        Me.ImgList_View.Images.SetKeyName(0, "Play.png")
        Me.ImgList_View.Images.SetKeyName(1, "Pause.png")
        Me.ImgList_View.Images.SetKeyName(2, "Forw_ch.png")
        Me.ImgList_View.Images.SetKeyName(3, "Back_ch.png")
        Me.ImgList_View.Images.SetKeyName(4, "Menu.png")
        Me.ImgList_View.Images.SetKeyName(5, "avi_out.png")
        Me.ImgList_View.Images.SetKeyName(6, "csv.png")
        Me.ImgList_View.Images.SetKeyName(7, "jpg_out.png")
        Me.ImgList_View.Images.SetKeyName(8, "Home.png")
        Me.ImgList_View.Images.SetKeyName(9, "FwSlow.png")
        Me.ImgList_View.Images.SetKeyName(10, "BkSlow.png")
        Me.ImgList_View.Images.SetKeyName(11, "Return.png")
        Me.ImgList_View.Images.SetKeyName(12, "Forw_ch30.png")
        Me.ImgList_View.Images.SetKeyName(13, "Back_ch30.png")
        Me.ImgList_View.Images.SetKeyName(14, "FwSlow30.png")
        Me.ImgList_View.Images.SetKeyName(15, "BkSlow30.png")
        Me.ImgList_View.Images.SetKeyName(16, "Return30.png")
        Me.ImgList_View.Images.SetKeyName(17, "csv30.png")
        Me.ImgList_View.Images.SetKeyName(18, "Play30.png")
        Me.ImgList_View.Images.SetKeyName(19, "Pause30.png")
        Me.ImgList_View.Images.SetKeyName(20, "Menu30.png")
        Me.ImgList_View.Images.SetKeyName(21, "jpg_out30.png")
        '
        'Btn_FSlw
        '
        Me.Btn_FSlw.BackColor = System.Drawing.Color.Transparent
        Me.Btn_FSlw.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_FSlw.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_FSlw.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_FSlw.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_FSlw.ImageKey = "FwSlow.png"
        Me.Btn_FSlw.ImageList = Me.ImgList_View
        Me.Btn_FSlw.Location = New System.Drawing.Point(154, 1)
        Me.Btn_FSlw.Name = "Btn_FSlw"
        Me.Btn_FSlw.Size = New System.Drawing.Size(36, 36)
        Me.Btn_FSlw.TabIndex = 9
        Me.Btn_FSlw.TabStop = False
        Me.Btn_FSlw.UseVisualStyleBackColor = False
        '
        'Btn_MkJpg
        '
        Me.Btn_MkJpg.BackColor = System.Drawing.Color.Transparent
        Me.Btn_MkJpg.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_MkJpg.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_MkJpg.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_MkJpg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_MkJpg.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Btn_MkJpg.ForeColor = System.Drawing.SystemColors.Control
        Me.Btn_MkJpg.ImageKey = "jpg_out.png"
        Me.Btn_MkJpg.ImageList = Me.ImgList_View
        Me.Btn_MkJpg.Location = New System.Drawing.Point(262, 1)
        Me.Btn_MkJpg.Name = "Btn_MkJpg"
        Me.Btn_MkJpg.Size = New System.Drawing.Size(36, 36)
        Me.Btn_MkJpg.TabIndex = 8
        Me.Btn_MkJpg.TabStop = False
        Me.Btn_MkJpg.UseVisualStyleBackColor = False
        '
        'BtnMkData
        '
        Me.BtnMkData.BackColor = System.Drawing.Color.Transparent
        Me.BtnMkData.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnMkData.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnMkData.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.BtnMkData.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnMkData.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnMkData.ForeColor = System.Drawing.SystemColors.Control
        Me.BtnMkData.ImageKey = "avi_out.png"
        Me.BtnMkData.ImageList = Me.ImgList_View
        Me.BtnMkData.Location = New System.Drawing.Point(298, 1)
        Me.BtnMkData.Name = "BtnMkData"
        Me.BtnMkData.Size = New System.Drawing.Size(36, 36)
        Me.BtnMkData.TabIndex = 7
        Me.BtnMkData.TabStop = False
        Me.BtnMkData.UseVisualStyleBackColor = False
        '
        'Btn_Back
        '
        Me.Btn_Back.BackColor = System.Drawing.Color.Transparent
        Me.Btn_Back.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Back.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Back.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_Back.ImageKey = "Back_ch.png"
        Me.Btn_Back.ImageList = Me.ImgList_View
        Me.Btn_Back.Location = New System.Drawing.Point(46, 1)
        Me.Btn_Back.Name = "Btn_Back"
        Me.Btn_Back.Size = New System.Drawing.Size(36, 36)
        Me.Btn_Back.TabIndex = 6
        Me.Btn_Back.TabStop = False
        Me.Btn_Back.UseVisualStyleBackColor = False
        '
        'Btn_Fore
        '
        Me.Btn_Fore.BackColor = System.Drawing.Color.Transparent
        Me.Btn_Fore.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Fore.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Fore.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Fore.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_Fore.ImageKey = "Forw_ch.png"
        Me.Btn_Fore.ImageList = Me.ImgList_View
        Me.Btn_Fore.Location = New System.Drawing.Point(190, 1)
        Me.Btn_Fore.Name = "Btn_Fore"
        Me.Btn_Fore.Size = New System.Drawing.Size(36, 36)
        Me.Btn_Fore.TabIndex = 5
        Me.Btn_Fore.TabStop = False
        Me.Btn_Fore.UseVisualStyleBackColor = False
        '
        'Btn_Menu
        '
        Me.Btn_Menu.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Menu.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Menu.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Menu.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Menu.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_Menu.ImageKey = "Menu.png"
        Me.Btn_Menu.ImageList = Me.ImgList_View
        Me.Btn_Menu.Location = New System.Drawing.Point(226, 1)
        Me.Btn_Menu.Name = "Btn_Menu"
        Me.Btn_Menu.Size = New System.Drawing.Size(36, 36)
        Me.Btn_Menu.TabIndex = 4
        Me.Btn_Menu.TabStop = False
        Me.Btn_Menu.UseVisualStyleBackColor = False
        '
        'TBar_Position
        '
        Me.TBar_Position.Location = New System.Drawing.Point(344, 0)
        Me.TBar_Position.Maximum = 0
        Me.TBar_Position.Name = "TBar_Position"
        Me.TBar_Position.Size = New System.Drawing.Size(542, 45)
        Me.TBar_Position.SmallChange = 0
        Me.TBar_Position.TabIndex = 3
        Me.TBar_Position.TabStop = False
        Me.TBar_Position.TickFrequency = 0
        Me.TBar_Position.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'Btn_Stop
        '
        Me.Btn_Stop.BackColor = System.Drawing.Color.Transparent
        Me.Btn_Stop.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Stop.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Stop.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Stop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_Stop.ImageKey = "Return.png"
        Me.Btn_Stop.ImageList = Me.ImgList_View
        Me.Btn_Stop.Location = New System.Drawing.Point(10, 1)
        Me.Btn_Stop.Name = "Btn_Stop"
        Me.Btn_Stop.Size = New System.Drawing.Size(36, 36)
        Me.Btn_Stop.TabIndex = 1
        Me.Btn_Stop.TabStop = False
        Me.Btn_Stop.UseVisualStyleBackColor = False
        '
        'Btn_Play
        '
        Me.Btn_Play.BackColor = System.Drawing.Color.Transparent
        Me.Btn_Play.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Play.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Play.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Play.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_Play.ImageKey = "Play.png"
        Me.Btn_Play.ImageList = Me.ImgList_View
        Me.Btn_Play.Location = New System.Drawing.Point(118, 1)
        Me.Btn_Play.Name = "Btn_Play"
        Me.Btn_Play.Size = New System.Drawing.Size(36, 36)
        Me.Btn_Play.TabIndex = 0
        Me.Btn_Play.TabStop = False
        Me.Btn_Play.UseVisualStyleBackColor = False
        '
        'Pnl_View
        '
        Me.Pnl_View.BackColor = System.Drawing.Color.Black
        Me.Pnl_View.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pnl_View.Controls.Add(Me.PicWait)
        Me.Pnl_View.Controls.Add(Me.Pnl_Menu)
        Me.Pnl_View.Location = New System.Drawing.Point(0, 0)
        Me.Pnl_View.Margin = New System.Windows.Forms.Padding(0)
        Me.Pnl_View.Name = "Pnl_View"
        Me.Pnl_View.Size = New System.Drawing.Size(664, 488)
        Me.Pnl_View.TabIndex = 7
        '
        'PicWait
        '
        Me.PicWait.BackColor = System.Drawing.Color.Transparent
        Me.PicWait.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PicWait.Image = CType(resources.GetObject("PicWait.Image"), System.Drawing.Image)
        Me.PicWait.Location = New System.Drawing.Point(320, 210)
        Me.PicWait.Name = "PicWait"
        Me.PicWait.Size = New System.Drawing.Size(182, 82)
        Me.PicWait.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PicWait.TabIndex = 10
        Me.PicWait.TabStop = False
        '
        'Pnl_Menu
        '
        Me.Pnl_Menu.AutoScroll = True
        Me.Pnl_Menu.BackColor = System.Drawing.Color.Black
        Me.Pnl_Menu.Controls.Add(Me.VScrBar)
        Me.Pnl_Menu.Controls.Add(Me.Btn_Switch)
        Me.Pnl_Menu.Controls.Add(Me.Btn_Config)
        Me.Pnl_Menu.Controls.Add(Me.RadioButton3)
        Me.Pnl_Menu.Controls.Add(Me.RadioButton2)
        Me.Pnl_Menu.Controls.Add(Me.RadioButton1)
        Me.Pnl_Menu.Controls.Add(Me.Label6)
        Me.Pnl_Menu.Controls.Add(Me.Label5)
        Me.Pnl_Menu.Controls.Add(Me.Label4)
        Me.Pnl_Menu.Controls.Add(Me.PictureBox6)
        Me.Pnl_Menu.Controls.Add(Me.PictureBox5)
        Me.Pnl_Menu.Controls.Add(Me.PictureBox4)
        Me.Pnl_Menu.Controls.Add(Me.Label3)
        Me.Pnl_Menu.Controls.Add(Me.PictureBox3)
        Me.Pnl_Menu.Controls.Add(Me.Label2)
        Me.Pnl_Menu.Controls.Add(Me.Label1)
        Me.Pnl_Menu.Controls.Add(Me.PictureBox2)
        Me.Pnl_Menu.Controls.Add(Me.PictureBox1)
        Me.Pnl_Menu.Location = New System.Drawing.Point(5, 12)
        Me.Pnl_Menu.Name = "Pnl_Menu"
        Me.Pnl_Menu.Size = New System.Drawing.Size(656, 472)
        Me.Pnl_Menu.TabIndex = 8
        '
        'VScrBar
        '
        Me.VScrBar.Location = New System.Drawing.Point(637, 26)
        Me.VScrBar.Name = "VScrBar"
        Me.VScrBar.Size = New System.Drawing.Size(16, 387)
        Me.VScrBar.SmallChange = 6
        Me.VScrBar.TabIndex = 12
        '
        'Btn_Switch
        '
        Me.Btn_Switch.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Switch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_Switch.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Btn_Switch.ForeColor = System.Drawing.SystemColors.Control
        Me.Btn_Switch.Location = New System.Drawing.Point(462, 3)
        Me.Btn_Switch.Name = "Btn_Switch"
        Me.Btn_Switch.Size = New System.Drawing.Size(102, 22)
        Me.Btn_Switch.TabIndex = 4
        Me.Btn_Switch.Text = "PCソフト設定"
        Me.Btn_Switch.UseVisualStyleBackColor = False
        '
        'Btn_Config
        '
        Me.Btn_Config.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Config.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Btn_Config.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Btn_Config.ForeColor = System.Drawing.SystemColors.Control
        Me.Btn_Config.Location = New System.Drawing.Point(354, 3)
        Me.Btn_Config.Name = "Btn_Config"
        Me.Btn_Config.Size = New System.Drawing.Size(102, 22)
        Me.Btn_Config.TabIndex = 3
        Me.Btn_Config.Text = "設定"
        Me.Btn_Config.UseVisualStyleBackColor = False
        '
        'RadioButton3
        '
        Me.RadioButton3.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RadioButton3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton3.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RadioButton3.ForeColor = System.Drawing.SystemColors.Control
        Me.RadioButton3.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RadioButton3.Location = New System.Drawing.Point(138, 3)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(102, 22)
        Me.RadioButton3.TabIndex = 2
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "EVENT"
        Me.RadioButton3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton3.UseVisualStyleBackColor = False
        '
        'RadioButton2
        '
        Me.RadioButton2.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RadioButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RadioButton2.ForeColor = System.Drawing.SystemColors.Control
        Me.RadioButton2.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RadioButton2.Location = New System.Drawing.Point(30, 3)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(102, 22)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "SWITCH"
        Me.RadioButton2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton2.UseVisualStyleBackColor = False
        '
        'RadioButton1
        '
        Me.RadioButton1.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RadioButton1.Checked = True
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RadioButton1.ForeColor = System.Drawing.SystemColors.Control
        Me.RadioButton1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.RadioButton1.Location = New System.Drawing.Point(246, 3)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(102, 22)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "ALL"
        Me.RadioButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton1.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.Control
        Me.Label6.Location = New System.Drawing.Point(434, 391)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(0, 13)
        Me.Label6.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.Control
        Me.Label5.Location = New System.Drawing.Point(232, 391)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(0, 13)
        Me.Label5.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.Control
        Me.Label4.Location = New System.Drawing.Point(30, 391)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(0, 13)
        Me.Label4.TabIndex = 9
        '
        'PictureBox6
        '
        Me.PictureBox6.Location = New System.Drawing.Point(434, 233)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(196, 140)
        Me.PictureBox6.TabIndex = 8
        Me.PictureBox6.TabStop = False
        '
        'PictureBox5
        '
        Me.PictureBox5.Location = New System.Drawing.Point(232, 233)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(196, 140)
        Me.PictureBox5.TabIndex = 7
        Me.PictureBox5.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.Location = New System.Drawing.Point(30, 233)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(196, 140)
        Me.PictureBox4.TabIndex = 6
        Me.PictureBox4.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.Control
        Me.Label3.Location = New System.Drawing.Point(434, 192)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(0, 13)
        Me.Label3.TabIndex = 5
        '
        'PictureBox3
        '
        Me.PictureBox3.Location = New System.Drawing.Point(434, 41)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(196, 140)
        Me.PictureBox3.TabIndex = 4
        Me.PictureBox3.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.Control
        Me.Label2.Location = New System.Drawing.Point(232, 192)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.Control
        Me.Label1.Location = New System.Drawing.Point(30, 192)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 2
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(232, 41)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(196, 140)
        Me.PictureBox2.TabIndex = 1
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(30, 41)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(196, 140)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'Timer_View
        '
        Me.Timer_View.Enabled = True
        Me.Timer_View.Interval = 250
        '
        'Timer_Status
        '
        Me.Timer_Status.Interval = 500
        '
        'PicGraph
        '
        Me.PicGraph.BackColor = System.Drawing.Color.Transparent
        Me.PicGraph.Location = New System.Drawing.Point(8, 490)
        Me.PicGraph.Name = "PicGraph"
        Me.PicGraph.Size = New System.Drawing.Size(892, 128)
        Me.PicGraph.TabIndex = 13
        Me.PicGraph.TabStop = False
        '
        'PnlDsp
        '
        Me.PnlDsp.Controls.Add(Me.lblRecMode)
        Me.PnlDsp.Controls.Add(Me.PicLev_X)
        Me.PnlDsp.Controls.Add(Me.PicLev_Z)
        Me.PnlDsp.Controls.Add(Me.PicLev_Y)
        Me.PnlDsp.Controls.Add(Me.PicSpeak)
        Me.PnlDsp.Controls.Add(Me.PicBrk)
        Me.PnlDsp.Controls.Add(Me.LblDspSpd)
        Me.PnlDsp.Controls.Add(Me.LblDsp)
        Me.PnlDsp.Location = New System.Drawing.Point(668, 292)
        Me.PnlDsp.Name = "PnlDsp"
        Me.PnlDsp.Size = New System.Drawing.Size(272, 193)
        Me.PnlDsp.TabIndex = 11
        '
        'lblRecMode
        '
        Me.lblRecMode.AutoSize = True
        Me.lblRecMode.BackColor = System.Drawing.Color.Transparent
        Me.lblRecMode.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblRecMode.ForeColor = System.Drawing.Color.White
        Me.lblRecMode.Location = New System.Drawing.Point(204, 40)
        Me.lblRecMode.Name = "lblRecMode"
        Me.lblRecMode.Size = New System.Drawing.Size(57, 16)
        Me.lblRecMode.TabIndex = 23
        Me.lblRecMode.Text = "ノーマル"
        Me.lblRecMode.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PicLev_X
        '
        Me.PicLev_X.BackColor = System.Drawing.Color.Transparent
        Me.PicLev_X.Image = My.Resources.Resources.M0044_12
        Me.PicLev_X.Location = New System.Drawing.Point(122, 148)
        Me.PicLev_X.Name = "PicLev_X"
        Me.PicLev_X.Size = New System.Drawing.Size(64, 12)
        Me.PicLev_X.TabIndex = 22
        Me.PicLev_X.TabStop = False
        '
        'PicLev_Z
        '
        Me.PicLev_Z.BackColor = System.Drawing.Color.Transparent
        Me.PicLev_Z.Image = My.Resources.Resources.M0044_12
        Me.PicLev_Z.Location = New System.Drawing.Point(122, 180)
        Me.PicLev_Z.Name = "PicLev_Z"
        Me.PicLev_Z.Size = New System.Drawing.Size(64, 12)
        Me.PicLev_Z.TabIndex = 21
        Me.PicLev_Z.TabStop = False
        '
        'PicLev_Y
        '
        Me.PicLev_Y.BackColor = System.Drawing.Color.Transparent
        Me.PicLev_Y.Image = My.Resources.Resources.M0044_12
        Me.PicLev_Y.Location = New System.Drawing.Point(122, 164)
        Me.PicLev_Y.Name = "PicLev_Y"
        Me.PicLev_Y.Size = New System.Drawing.Size(64, 12)
        Me.PicLev_Y.TabIndex = 20
        Me.PicLev_Y.TabStop = False
        '
        'PicSpeak
        '
        Me.PicSpeak.BackColor = System.Drawing.Color.Transparent
        Me.PicSpeak.Image = My.Resources.Resources.Speaker
        Me.PicSpeak.Location = New System.Drawing.Point(228, 78)
        Me.PicSpeak.Name = "PicSpeak"
        Me.PicSpeak.Size = New System.Drawing.Size(24, 24)
        Me.PicSpeak.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicSpeak.TabIndex = 19
        Me.PicSpeak.TabStop = False
        '
        'PicBrk
        '
        Me.PicBrk.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PicBrk.Image = My.Resources.Resources.Brk_Off
        Me.PicBrk.Location = New System.Drawing.Point(182, 6)
        Me.PicBrk.Name = "PicBrk"
        Me.PicBrk.Size = New System.Drawing.Size(80, 29)
        Me.PicBrk.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicBrk.TabIndex = 18
        Me.PicBrk.TabStop = False
        '
        'LblDspSpd
        '
        Me.LblDspSpd.AutoSize = True
        Me.LblDspSpd.BackColor = System.Drawing.Color.Transparent
        Me.LblDspSpd.Font = New System.Drawing.Font("MS UI Gothic", 21.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblDspSpd.ForeColor = System.Drawing.Color.Lime
        Me.LblDspSpd.Location = New System.Drawing.Point(26, 6)
        Me.LblDspSpd.Name = "LblDspSpd"
        Me.LblDspSpd.Size = New System.Drawing.Size(67, 29)
        Me.LblDspSpd.TabIndex = 17
        Me.LblDspSpd.Text = "DSP"
        '
        'LblDsp
        '
        Me.LblDsp.AutoSize = True
        Me.LblDsp.BackColor = System.Drawing.Color.Transparent
        Me.LblDsp.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LblDsp.ForeColor = System.Drawing.Color.White
        Me.LblDsp.Location = New System.Drawing.Point(10, 40)
        Me.LblDsp.Name = "LblDsp"
        Me.LblDsp.Size = New System.Drawing.Size(38, 16)
        Me.LblDsp.TabIndex = 16
        Me.LblDsp.Text = "DSP"
        '
        'SBLbl_Position
        '
        Me.SBLbl_Position.AutoSize = False
        Me.SBLbl_Position.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.SBLbl_Position.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.SBLbl_Position.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.SBLbl_Position.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SBLbl_Position.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SBLbl_Position.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.SBLbl_Position.Margin = New System.Windows.Forms.Padding(10, 3, 0, 2)
        Me.SBLbl_Position.Name = "SBLbl_Position"
        Me.SBLbl_Position.Size = New System.Drawing.Size(160, 27)
        Me.SBLbl_Position.Text = " 00:00:00 / 00:00:00"
        '
        'SBLbl_Status
        '
        Me.SBLbl_Status.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.SBLbl_Status.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.SBLbl_Status.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SBLbl_Status.Name = "SBLbl_Status"
        Me.SBLbl_Status.Size = New System.Drawing.Size(773, 27)
        Me.SBLbl_Status.Spring = True
        '
        'StatusStrip_View
        '
        Me.StatusStrip_View.AutoSize = False
        Me.StatusStrip_View.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.StatusStrip_View.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SBLbl_Position, Me.SBLbl_Status})
        Me.StatusStrip_View.Location = New System.Drawing.Point(0, 666)
        Me.StatusStrip_View.Margin = New System.Windows.Forms.Padding(2)
        Me.StatusStrip_View.Name = "StatusStrip_View"
        Me.StatusStrip_View.Size = New System.Drawing.Size(958, 32)
        Me.StatusStrip_View.SizingGrip = False
        Me.StatusStrip_View.TabIndex = 4
        Me.StatusStrip_View.Text = "StatusStrip1"
        '
        'PicGmpClose
        '
        Me.PicGmpClose.Image = CType(resources.GetObject("PicGmpClose.Image"), System.Drawing.Image)
        Me.PicGmpClose.Location = New System.Drawing.Point(940, 8)
        Me.PicGmpClose.Name = "PicGmpClose"
        Me.PicGmpClose.Size = New System.Drawing.Size(18, 18)
        Me.PicGmpClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicGmpClose.TabIndex = 14
        Me.PicGmpClose.TabStop = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.AllowWebBrowserDrop = False
        Me.WebBrowser1.CausesValidation = False
        Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser1.Location = New System.Drawing.Point(668, 4)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScrollBarsEnabled = False
        Me.WebBrowser1.Size = New System.Drawing.Size(272, 282)
        Me.WebBrowser1.TabIndex = 11
        Me.WebBrowser1.TabStop = False
        Me.WebBrowser1.WebBrowserShortcutsEnabled = False
        '
        'Frm_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(958, 698)
        Me.Controls.Add(Me.PicGmpClose)
        Me.Controls.Add(Me.Panel_Control)
        Me.Controls.Add(Me.StatusStrip_View)
        Me.Controls.Add(Me.PnlDsp)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.PicGraph)
        Me.Controls.Add(Me.Pnl_View)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Frm_Main"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "iSafe Viewer"
        Me.Panel_Control.ResumeLayout(False)
        Me.Panel_Control.PerformLayout()
        CType(Me.TBar_Position, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pnl_View.ResumeLayout(False)
        CType(Me.PicWait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pnl_Menu.ResumeLayout(False)
        Me.Pnl_Menu.PerformLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlDsp.ResumeLayout(False)
        Me.PnlDsp.PerformLayout()
        CType(Me.PicLev_X, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicLev_Z, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicLev_Y, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicSpeak, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicBrk, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip_View.ResumeLayout(False)
        Me.StatusStrip_View.PerformLayout()
        CType(Me.PicGmpClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
