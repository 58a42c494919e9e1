<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConfig
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmConfig))
        Me.Btn_Close = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblComment = New System.Windows.Forms.Label
        Me.lblMode = New System.Windows.Forms.Label
        Me.BtnSetDataClr = New System.Windows.Forms.Button
        Me.BtnSetInit = New System.Windows.Forms.Button
        Me.BtnSetPass = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmbSet03 = New System.Windows.Forms.ComboBox
        Me.lblSet07 = New System.Windows.Forms.Label
        Me.lblSet06 = New System.Windows.Forms.Label
        Me.lblSet05 = New System.Windows.Forms.Label
        Me.lblSet04 = New System.Windows.Forms.Label
        Me.lblSet03 = New System.Windows.Forms.Label
        Me.lblSet02 = New System.Windows.Forms.Label
        Me.lblSet01 = New System.Windows.Forms.Label
        Me.cmbSet01 = New System.Windows.Forms.ComboBox
        Me.tkbSet02 = New System.Windows.Forms.TrackBar
        Me.cmbSet02 = New System.Windows.Forms.ComboBox
        Me.butSet07 = New System.Windows.Forms.Button
        Me.butSet06 = New System.Windows.Forms.Button
        Me.butSet05 = New System.Windows.Forms.Button
        Me.butSet04 = New System.Windows.Forms.Button
        Me.butSet03 = New System.Windows.Forms.Button
        Me.butSet02 = New System.Windows.Forms.Button
        Me.butSet01 = New System.Windows.Forms.Button
        Me.tkbSet05 = New System.Windows.Forms.TrackBar
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.RadioButton4 = New System.Windows.Forms.RadioButton
        Me.RadioButton3 = New System.Windows.Forms.RadioButton
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.Panel1.SuspendLayout()
        CType(Me.tkbSet02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tkbSet05, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Btn_Close
        '
        Me.Btn_Close.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Btn_Close.ForeColor = System.Drawing.SystemColors.Control
        Me.Btn_Close.Location = New System.Drawing.Point(552, 12)
        Me.Btn_Close.Name = "Btn_Close"
        Me.Btn_Close.Size = New System.Drawing.Size(90, 37)
        Me.Btn_Close.TabIndex = 0
        Me.Btn_Close.Text = "Close"
        Me.Btn_Close.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Panel1.Controls.Add(Me.lblComment)
        Me.Panel1.Controls.Add(Me.lblMode)
        Me.Panel1.Controls.Add(Me.BtnSetDataClr)
        Me.Panel1.Controls.Add(Me.BtnSetInit)
        Me.Panel1.Controls.Add(Me.BtnSetPass)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.cmbSet03)
        Me.Panel1.Controls.Add(Me.lblSet07)
        Me.Panel1.Controls.Add(Me.lblSet06)
        Me.Panel1.Controls.Add(Me.lblSet05)
        Me.Panel1.Controls.Add(Me.lblSet04)
        Me.Panel1.Controls.Add(Me.lblSet03)
        Me.Panel1.Controls.Add(Me.lblSet02)
        Me.Panel1.Controls.Add(Me.lblSet01)
        Me.Panel1.Controls.Add(Me.cmbSet01)
        Me.Panel1.Controls.Add(Me.tkbSet02)
        Me.Panel1.Controls.Add(Me.cmbSet02)
        Me.Panel1.Controls.Add(Me.butSet07)
        Me.Panel1.Controls.Add(Me.butSet06)
        Me.Panel1.Controls.Add(Me.butSet05)
        Me.Panel1.Controls.Add(Me.butSet04)
        Me.Panel1.Controls.Add(Me.butSet03)
        Me.Panel1.Controls.Add(Me.butSet02)
        Me.Panel1.Controls.Add(Me.butSet01)
        Me.Panel1.Controls.Add(Me.tkbSet05)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(23, 79)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(585, 391)
        Me.Panel1.TabIndex = 1
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblComment.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblComment.Location = New System.Drawing.Point(500, 300)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(68, 15)
        Me.lblComment.TabIndex = 32
        Me.lblComment.Text = "Comment"
        '
        'lblMode
        '
        Me.lblMode.AutoSize = True
        Me.lblMode.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblMode.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblMode.Location = New System.Drawing.Point(488, 117)
        Me.lblMode.Name = "lblMode"
        Me.lblMode.Size = New System.Drawing.Size(26, 15)
        Me.lblMode.TabIndex = 31
        Me.lblMode.Text = "fps"
        '
        'BtnSetDataClr
        '
        Me.BtnSetDataClr.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSetDataClr.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnSetDataClr.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.BtnSetDataClr.Location = New System.Drawing.Point(390, 337)
        Me.BtnSetDataClr.Name = "BtnSetDataClr"
        Me.BtnSetDataClr.Size = New System.Drawing.Size(180, 39)
        Me.BtnSetDataClr.TabIndex = 30
        Me.BtnSetDataClr.Text = "録画データ消去"
        Me.BtnSetDataClr.UseVisualStyleBackColor = True
        '
        'BtnSetInit
        '
        Me.BtnSetInit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSetInit.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnSetInit.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.BtnSetInit.Location = New System.Drawing.Point(200, 337)
        Me.BtnSetInit.Name = "BtnSetInit"
        Me.BtnSetInit.Size = New System.Drawing.Size(180, 39)
        Me.BtnSetInit.TabIndex = 29
        Me.BtnSetInit.Text = "工場出荷時に戻す"
        Me.BtnSetInit.UseVisualStyleBackColor = True
        '
        'BtnSetPass
        '
        Me.BtnSetPass.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnSetPass.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.BtnSetPass.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.BtnSetPass.Location = New System.Drawing.Point(10, 337)
        Me.BtnSetPass.Name = "BtnSetPass"
        Me.BtnSetPass.Size = New System.Drawing.Size(180, 39)
        Me.BtnSetPass.TabIndex = 28
        Me.BtnSetPass.Text = "パスワード"
        Me.BtnSetPass.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label8.Location = New System.Drawing.Point(170, 6)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(72, 19)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "現設定値"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbSet03
        '
        Me.cmbSet03.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSet03.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbSet03.FormattingEnabled = True
        Me.cmbSet03.Location = New System.Drawing.Point(345, 285)
        Me.cmbSet03.Name = "cmbSet03"
        Me.cmbSet03.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSet03.Size = New System.Drawing.Size(130, 23)
        Me.cmbSet03.TabIndex = 26
        '
        'lblSet07
        '
        Me.lblSet07.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSet07.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSet07.Location = New System.Drawing.Point(170, 294)
        Me.lblSet07.Name = "lblSet07"
        Me.lblSet07.Size = New System.Drawing.Size(72, 23)
        Me.lblSet07.TabIndex = 25
        Me.lblSet07.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSet06
        '
        Me.lblSet06.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSet06.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSet06.Location = New System.Drawing.Point(170, 252)
        Me.lblSet06.Name = "lblSet06"
        Me.lblSet06.Size = New System.Drawing.Size(72, 23)
        Me.lblSet06.TabIndex = 24
        Me.lblSet06.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSet05
        '
        Me.lblSet05.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSet05.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSet05.Location = New System.Drawing.Point(170, 210)
        Me.lblSet05.Name = "lblSet05"
        Me.lblSet05.Size = New System.Drawing.Size(72, 23)
        Me.lblSet05.TabIndex = 23
        Me.lblSet05.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSet04
        '
        Me.lblSet04.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSet04.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSet04.Location = New System.Drawing.Point(170, 168)
        Me.lblSet04.Name = "lblSet04"
        Me.lblSet04.Size = New System.Drawing.Size(72, 23)
        Me.lblSet04.TabIndex = 22
        Me.lblSet04.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSet03
        '
        Me.lblSet03.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSet03.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSet03.Location = New System.Drawing.Point(170, 124)
        Me.lblSet03.Name = "lblSet03"
        Me.lblSet03.Size = New System.Drawing.Size(72, 23)
        Me.lblSet03.TabIndex = 21
        Me.lblSet03.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSet02
        '
        Me.lblSet02.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSet02.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSet02.Location = New System.Drawing.Point(170, 80)
        Me.lblSet02.Name = "lblSet02"
        Me.lblSet02.Size = New System.Drawing.Size(72, 23)
        Me.lblSet02.TabIndex = 20
        Me.lblSet02.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSet01
        '
        Me.lblSet01.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSet01.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.lblSet01.Location = New System.Drawing.Point(166, 38)
        Me.lblSet01.Name = "lblSet01"
        Me.lblSet01.Size = New System.Drawing.Size(80, 23)
        Me.lblSet01.TabIndex = 19
        Me.lblSet01.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbSet01
        '
        Me.cmbSet01.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSet01.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbSet01.FormattingEnabled = True
        Me.cmbSet01.Location = New System.Drawing.Point(345, 117)
        Me.cmbSet01.Name = "cmbSet01"
        Me.cmbSet01.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSet01.Size = New System.Drawing.Size(130, 23)
        Me.cmbSet01.TabIndex = 18
        '
        'tkbSet02
        '
        Me.tkbSet02.LargeChange = 1
        Me.tkbSet02.Location = New System.Drawing.Point(345, 70)
        Me.tkbSet02.Minimum = 1
        Me.tkbSet02.Name = "tkbSet02"
        Me.tkbSet02.Size = New System.Drawing.Size(178, 45)
        Me.tkbSet02.TabIndex = 17
        Me.tkbSet02.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.tkbSet02.Value = 5
        '
        'cmbSet02
        '
        Me.cmbSet02.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSet02.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbSet02.FormattingEnabled = True
        Me.cmbSet02.Location = New System.Drawing.Point(345, 243)
        Me.cmbSet02.Name = "cmbSet02"
        Me.cmbSet02.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSet02.Size = New System.Drawing.Size(130, 23)
        Me.cmbSet02.TabIndex = 16
        '
        'butSet07
        '
        Me.butSet07.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.butSet07.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSet07.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.butSet07.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.butSet07.Location = New System.Drawing.Point(257, 285)
        Me.butSet07.Name = "butSet07"
        Me.butSet07.Size = New System.Drawing.Size(72, 30)
        Me.butSet07.TabIndex = 7
        Me.butSet07.Text = "OFF"
        Me.butSet07.UseVisualStyleBackColor = False
        '
        'butSet06
        '
        Me.butSet06.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.butSet06.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSet06.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.butSet06.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.butSet06.Location = New System.Drawing.Point(257, 243)
        Me.butSet06.Name = "butSet06"
        Me.butSet06.Size = New System.Drawing.Size(72, 30)
        Me.butSet06.TabIndex = 6
        Me.butSet06.Text = "OFF"
        Me.butSet06.UseVisualStyleBackColor = False
        '
        'butSet05
        '
        Me.butSet05.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.butSet05.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSet05.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.butSet05.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.butSet05.Location = New System.Drawing.Point(257, 201)
        Me.butSet05.Name = "butSet05"
        Me.butSet05.Size = New System.Drawing.Size(72, 30)
        Me.butSet05.TabIndex = 5
        Me.butSet05.Text = "OFF"
        Me.butSet05.UseVisualStyleBackColor = False
        '
        'butSet04
        '
        Me.butSet04.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.butSet04.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSet04.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.butSet04.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.butSet04.Location = New System.Drawing.Point(257, 159)
        Me.butSet04.Name = "butSet04"
        Me.butSet04.Size = New System.Drawing.Size(72, 30)
        Me.butSet04.TabIndex = 4
        Me.butSet04.Text = "OFF"
        Me.butSet04.UseVisualStyleBackColor = False
        '
        'butSet03
        '
        Me.butSet03.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.butSet03.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSet03.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.butSet03.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.butSet03.Location = New System.Drawing.Point(257, 117)
        Me.butSet03.Name = "butSet03"
        Me.butSet03.Size = New System.Drawing.Size(72, 30)
        Me.butSet03.TabIndex = 3
        Me.butSet03.Text = "OFF"
        Me.butSet03.UseVisualStyleBackColor = False
        '
        'butSet02
        '
        Me.butSet02.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.butSet02.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSet02.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.butSet02.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.butSet02.Location = New System.Drawing.Point(257, 75)
        Me.butSet02.Name = "butSet02"
        Me.butSet02.Size = New System.Drawing.Size(72, 30)
        Me.butSet02.TabIndex = 2
        Me.butSet02.Text = "OFF"
        Me.butSet02.UseVisualStyleBackColor = False
        '
        'butSet01
        '
        Me.butSet01.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.butSet01.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.butSet01.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.butSet01.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.butSet01.Location = New System.Drawing.Point(257, 33)
        Me.butSet01.Name = "butSet01"
        Me.butSet01.Size = New System.Drawing.Size(72, 30)
        Me.butSet01.TabIndex = 1
        Me.butSet01.Text = "OFF"
        Me.butSet01.UseVisualStyleBackColor = False
        '
        'tkbSet05
        '
        Me.tkbSet05.LargeChange = 1
        Me.tkbSet05.Location = New System.Drawing.Point(345, 196)
        Me.tkbSet05.Minimum = 1
        Me.tkbSet05.Name = "tkbSet05"
        Me.tkbSet05.Size = New System.Drawing.Size(178, 45)
        Me.tkbSet05.TabIndex = 7
        Me.tkbSet05.TickStyle = System.Windows.Forms.TickStyle.Both
        Me.tkbSet05.Value = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label7.Location = New System.Drawing.Point(49, 294)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 19)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "威嚇LED"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label6.Location = New System.Drawing.Point(49, 252)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 19)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "車速パルス"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label5.Location = New System.Drawing.Point(49, 210)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(47, 19)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "音量"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label4.Location = New System.Drawing.Point(49, 168)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 19)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "音声録音"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label3.Location = New System.Drawing.Point(49, 124)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 19)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "撮影モード"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label2.Location = New System.Drawing.Point(49, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 19)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "衝撃感度"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Label1.Location = New System.Drawing.Point(49, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "常時録画"
        '
        'RadioButton4
        '
        Me.RadioButton4.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RadioButton4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton4.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RadioButton4.ForeColor = System.Drawing.SystemColors.Control
        Me.RadioButton4.Location = New System.Drawing.Point(346, 27)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(102, 22)
        Me.RadioButton4.TabIndex = 13
        Me.RadioButton4.Text = "その他"
        Me.RadioButton4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton4.UseVisualStyleBackColor = False
        '
        'RadioButton3
        '
        Me.RadioButton3.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RadioButton3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton3.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RadioButton3.ForeColor = System.Drawing.SystemColors.Control
        Me.RadioButton3.Location = New System.Drawing.Point(239, 27)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(102, 22)
        Me.RadioButton3.TabIndex = 12
        Me.RadioButton3.Text = "ドライブサポート"
        Me.RadioButton3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton3.UseVisualStyleBackColor = False
        '
        'RadioButton2
        '
        Me.RadioButton2.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RadioButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RadioButton2.ForeColor = System.Drawing.SystemColors.Control
        Me.RadioButton2.Location = New System.Drawing.Point(131, 27)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(102, 22)
        Me.RadioButton2.TabIndex = 11
        Me.RadioButton2.Text = "メンテナンス"
        Me.RadioButton2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton2.UseVisualStyleBackColor = False
        '
        'RadioButton1
        '
        Me.RadioButton1.Appearance = System.Windows.Forms.Appearance.Button
        Me.RadioButton1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.RadioButton1.Checked = True
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.RadioButton1.ForeColor = System.Drawing.SystemColors.Control
        Me.RadioButton1.Location = New System.Drawing.Point(23, 27)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(102, 22)
        Me.RadioButton1.TabIndex = 10
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "基本設定"
        Me.RadioButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.RadioButton1.UseVisualStyleBackColor = False
        '
        'FrmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(654, 482)
        Me.ControlBox = False
        Me.Controls.Add(Me.RadioButton4)
        Me.Controls.Add(Me.RadioButton3)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Btn_Close)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConfig"
        Me.Text = "Configuration"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.tkbSet02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tkbSet05, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Btn_Close As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tkbSet05 As System.Windows.Forms.TrackBar
    Friend WithEvents butSet01 As System.Windows.Forms.Button
    Friend WithEvents tkbSet02 As System.Windows.Forms.TrackBar
    Friend WithEvents cmbSet02 As System.Windows.Forms.ComboBox
    Friend WithEvents butSet07 As System.Windows.Forms.Button
    Friend WithEvents butSet06 As System.Windows.Forms.Button
    Friend WithEvents butSet05 As System.Windows.Forms.Button
    Friend WithEvents butSet04 As System.Windows.Forms.Button
    Friend WithEvents butSet03 As System.Windows.Forms.Button
    Friend WithEvents butSet02 As System.Windows.Forms.Button
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents cmbSet01 As System.Windows.Forms.ComboBox
    Friend WithEvents lblSet01 As System.Windows.Forms.Label
    Friend WithEvents lblSet02 As System.Windows.Forms.Label
    Friend WithEvents lblSet05 As System.Windows.Forms.Label
    Friend WithEvents lblSet04 As System.Windows.Forms.Label
    Friend WithEvents lblSet03 As System.Windows.Forms.Label
    Friend WithEvents lblSet07 As System.Windows.Forms.Label
    Friend WithEvents lblSet06 As System.Windows.Forms.Label
    Friend WithEvents cmbSet03 As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents BtnSetDataClr As System.Windows.Forms.Button
    Friend WithEvents BtnSetInit As System.Windows.Forms.Button
    Friend WithEvents BtnSetPass As System.Windows.Forms.Button
    Friend WithEvents lblMode As System.Windows.Forms.Label
    Friend WithEvents lblComment As System.Windows.Forms.Label
End Class
