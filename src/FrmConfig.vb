Imports System.IO


''' <summary>
''' Shows and edits the settings kept in setup.dat under Sys.strRootDir, a file of two 512-byte
''' blocks whose blocks carry a 32-bit checksum at offset 508. On load the first block is read into
''' bytSetUp and copied to bytSetUp_Update. Four radio buttons then switch among a function page, a
''' maintenance page, a drive-support page and a page of extra actions, all reusing the same seven
''' labels, seven value buttons, two trackbars and three combo boxes. Each page's Dsp routine paints
''' the file value beside the edited one, and its Get routine reads the controls back into
''' bytSetUp_Update before the page changes or the form closes, so the two must agree on which
''' control maps to which byte. The password, data-clear and factory-reset buttons set flag bytes
''' and intCloseNo, then close the form, and FrmConfig_FormClosing uses those flags and a byte
''' comparison to decide whether to ask and write both blocks to the card or, failing that, to the
''' desktop.
''' </summary>
Friend Class FrmConfig

    '-------------------------------------------------------------------------------
    '　Definition
    '-------------------------------------------------------------------------------
    Private Const DEF_UOF_PCDCLR As Integer = 4
    ''' <summary>
    ''' DEF_UOF_PCDCLR and the three constants here are offsets 4 to 7 of the settings block; this
    ''' class only ever writes &amp;H55 to them, from BtnSetDataClr_Click, BtnSetInit_Click,
    ''' PuSubSetPassNG_Clr and the change scan in FormClosing, and FormClosing reads them back to
    ''' choose what to prompt and write.
    ''' </summary>
    Private Const DEF_UOF_PCSCHG As Integer = 5
    Private Const DEF_UOF_PCPCHG As Integer = 6
    Private Const DEF_UOF_PCINIT As Integer = 7

    ''' <summary>
    ''' Offsets into the 512-byte settings block. DEF_UOF_OILODO starts a 4-byte little-endian
    ''' counter at bytes 404–407 that the maintenance page reads with BitConverter; bytes 408–410
    ''' are overwritten by FormClosing when a related setting changes.
    ''' </summary>
    Private Const DEF_UOF_OILODO As Integer = 404
    Private Const DEF_UOF_OILANA As Integer = 408
    Private Const DEF_UOF_12TANA As Integer = 409
    Private Const DEF_UOF_CARPUL As Integer = 410

    ''' <summary>
    ''' Offsets 464–477 hold one byte per user setting. FormClosing compares bytes 404 through 478
    ''' to detect a change, so a setting byte placed outside that range would never trigger a write.
    ''' </summary>
    Private Const DEF_UOF_SHKLEV As Integer = 464
    Private Const DEF_UOF_VOLSET As Integer = 465
    Private Const DEF_UOF_SRECON As Integer = 466
    Private Const DEF_UOF_RECMOD As Integer = 467
    Private Const DEF_UOF_SAFEST As Integer = 468
    Private Const DEF_UOF_SAFELV As Integer = 469
    Private Const DEF_UOF_ECOMOD As Integer = 470
    Private Const DEF_UOF_GPSANA As Integer = 471

    ''' <summary>
    ''' These are stored as combo index plus one with 0 meaning off, except DEF_UOF_ALLREC and
    ''' DEF_UOF_LEDSET, which are 0 or 1, as the Get routines show.
    ''' </summary>
    Private Const DEF_UOF_OILCHG As Integer = 472
    Private Const DEF_UOF_12TSET As Integer = 473
    Private Const DEF_UOF_LEDSET As Integer = 474
    Private Const DEF_UOF_ALLREC As Integer = 475
    Private Const DEF_UOF_CPULST As Integer = 476
    Private Const DEF_UOF_SPDALM As Integer = 477

    '-------------------------------------------------------------------------------
    '　Member Variable
    '-------------------------------------------------------------------------------
    Dim bytSetUp() As Byte
    ''' <summary>
    ''' bytSetUp is the block as read and supplies the left-hand column of file values;
    ''' bytSetUp_Update starts as a separate copy and collects every edit, so FormClosing can
    ''' compare the two byte by byte.
    ''' </summary>
    Dim bytSetUp_Update() As Byte
    ''' <summary>
    ''' Assigned only in BtnSetPass_Click, where it keeps the edited settings block while
    ''' bytSetUp_Update is given a new password block; FormClosing writes it as the first block on
    ''' the password path.
    ''' </summary>
    Dim bytSetUp_Update2() As Byte

    ''' <summary>
    ''' Index of the page on screen: 0 function, 1 maintenance, 2 drive support, 3 extra actions.
    ''' Every page reuses the same controls, so the Get and click dispatchers read it to know what
    ''' each control means.
    ''' </summary>
    Dim intStatus As Integer
    ''' <summary>
    ''' True only while FrmConfig_Load runs, which stops RadioButs_Click and FormClosing from
    ''' reading the still-blank controls into bytSetUp_Update.
    ''' </summary>
    Dim blnEvCancel As Boolean
    ''' <summary>
    ''' Which extra action closed the form: 0 none, 1 BtnSetDataClr_Click, 2 BtnSetInit_Click, 3
    ''' PuSubSetPassNG_Clr. It picks the prompt text in FormClosing, and 3 also gates the byte-25
    ''' rewrite there.
    ''' </summary>
    Dim intCloseNo As Integer
    Dim RadioButs() As System.Windows.Forms.RadioButton
    Dim Labels() As System.Windows.Forms.Label
    Dim Buttons() As System.Windows.Forms.Button
    ''' <summary>
    ''' Free-space figure from PuFncGetDrvFree divided by 1024*1024 and rounded to Integer on
    ''' assignment; PrFncModeComment compares it with 31000, 15000 and 7000.
    ''' </summary>
    Dim intDrvSize As Integer

    ''' <summary>
    ''' Row captions per page. Their counts, 7, 3 and 4, decide how many of the seven labels and
    ''' buttons a page shows, so none may exceed seven, and their order fixes which Buttons index
    ''' each Get routine reads.
    ''' </summary>
    Dim strFItems() As String = New String() {"常時録画", "衝撃感度", "録画モード", _
                                              "音声録音", "音量", "車速パルス", "威嚇LED"}
    Dim strMItems() As String = New String() {"オイル交換", "走行距離(km)", "12ヶ月点検"}
    Dim strDItems() As String = New String() {"安全運転報知", "GPSアナウンス", "車速アラーム", "エコモード"}

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs the whole save path. For a user close it first pulls the current page into
    ''' bytSetUp_Update, then decides whether anything must be written; if so it asks with a Yes/No
    ''' box and writes two 512-byte blocks to setup.dat, or to the desktop when that fails. Other
    ''' close reasons only log to the console. No branch sets e.Cancel, so the form closes every
    ''' time, including when nothing is written.
    ''' </summary>
    Private Sub FrmConfig_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '---------------------------------------------
        '　フォームのクロースイベント　【外部メッセージあり】
        '---------------------------------------------
        Dim ii As Integer
        Dim strOKNG As String
        Dim bytSetUp_Now() As Byte
        Dim bytCode As Byte
        Dim bytCode02 As Byte

        Select Case e.CloseReason

            Case CloseReason.UserClosing ' 3  'ユ ーザーインターフェイスによる
                Console.WriteLine("ユーザーインターフェイスによる")

                strOKNG = "設定を変更しますか？"
                ' On the password path the edited settings are in bytSetUp_Update2 and
                ' bytSetUp_Update already holds the new password block, so the page harvest and
                ' change scan below are skipped.
                If SetUp_PW_Set.blnPwInOK Then
                    strOKNG = "パスワード設定を変更しますか？"
                Else

                    ' The harvest reads only the page named by intStatus; during Load blnEvCancel
                    ' is True and nothing is read.
                    Select Case blnEvCancel
                        Case False
                            Select Case intStatus
                                Case 0
                                    PrSubDspFunctionGet()
                                Case 1
                                    PrSubDspMaintenanceGet()
                                Case 2
                                    PrSubDspDriveSupportGet()
                            End Select
                    End Select

                    ' Scans bytes 404–478 for the first difference between the file copy and the
                    ' edited copy. A difference marks dependent bytes, sets DEF_UOF_PCSCHG and
                    ' leaves the loop. If everything matches, the method goes on to ask only when
                    ' DEF_UOF_PCDCLR is &H55; otherwise it returns and the form closes with no
                    ' prompt and no write.
                    For ii = DEF_UOF_OILODO To 478
                        Select Case bytSetUp(ii) = bytSetUp_Update(ii)
                            Case False
                                ' These three checks run once, at the first difference, but
                                ' compare their own offsets directly, so they cover the whole
                                ' range. Example: changing only the oil interval from 2 to 3 makes
                                ' 472 the first difference, writes &HFF to byte 408 and sets byte
                                ' 5 to &H55.
                                If bytSetUp(DEF_UOF_OILCHG) <> bytSetUp_Update(DEF_UOF_OILCHG) Then
                                    bytSetUp_Update(DEF_UOF_OILANA) = &HFF
                                End If
                                If bytSetUp(DEF_UOF_12TSET) <> bytSetUp_Update(DEF_UOF_12TSET) Then
                                    bytSetUp_Update(DEF_UOF_12TANA) = &HFF
                                End If
                                If bytSetUp(DEF_UOF_CPULST) <> bytSetUp_Update(DEF_UOF_CPULST) Then
                                    ' A changed pulse setting puts DEF_UOF_CARPUL back to 8, the
                                    ' same value BtnSetInit_Click uses.
                                    bytSetUp_Update(DEF_UOF_CARPUL) = 8
                                End If
                                bytSetUp_Update(DEF_UOF_PCSCHG) = &H55
                                Exit For
                            Case True
                                ' Reached only when every byte up to 478 matched.
                                If ii >= 478 Then
                                    If bytSetUp_Update(DEF_UOF_PCDCLR) = &H55 Then
                                        Exit For
                                    Else
                                        Exit Sub 'キャンセルされた場合は処理終了
                                    End If
                                End If
                        End Select

                    Next
                End If

                ' An extra action replaces the prompt; with intCloseNo 0 the settings or password
                ' text chosen above stays.
                If intCloseNo = 1 Then
                    strOKNG = "録画したデータを消去しますか？"
                ElseIf intCloseNo = 2 Then
                    strOKNG = "録画したデータを消去し、" & vbCrLf & _
                              "工場出荷時の状態に戻しますか？"
                ElseIf intCloseNo = 3 Then
                    strOKNG = "パスワードクリア設定を保存しますか？"
                End If

                ' Button2 makes No the default, so pressing Enter does not write.
                If MessageBox.Show(strOKNG, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    ' Repaints the form before the blocking file calls below.
                    Me.Refresh()

                    If SetUp_PW_Set.blnPwInOK = True Then 'パスワード設定変更処理
                        ' The edited settings are compared with the block now on disk rather than
                        ' with bytSetUp, because BtnSetPass_Click replaced bytSetUp with the
                        ' second block.
                        bytSetUp_Now = PrFncReadSetupData(0)
                        For ii = DEF_UOF_OILODO To 478
                            If bytSetUp_Now(ii) <> bytSetUp_Update2(ii) Then
                                bytSetUp_Update2(DEF_UOF_PCSCHG) = &H55
                                Exit For
                            End If
                        Next
                        ' On this path DEF_UOF_PCPCHG is flagged unconditionally. The first block
                        ' written is the settings in bytSetUp_Update2, the second the password
                        ' block built in BtnSetPass_Click.
                        bytSetUp_Update2(DEF_UOF_PCPCHG) = &H55


                        ' PrFncWriteSetupData stamps checksums into both arrays before saving, so
                        ' the arrays passed here are changed even when the write fails.
                        If PrFncWriteSetupData(bytSetUp_Update2, bytSetUp_Update) = True Then

                            MessageBox.Show("書込みが終了しました。",
                                            "書込み完了", MessageBoxButtons.OK, MessageBoxIcon.None)
                        Else

                            ' The desktop copy uses the same two arrays, and the message tells the
                            ' user to copy it to the card by hand.
                            If PrFncWriteSetupData_DeskTop(bytSetUp_Update2, bytSetUp_Update) = True Then

                                MessageBox.Show("設定の保存ができませんでした。" & vbCrLf & vbCrLf & _
                                                     "SDカードにアクセスできないため、" & vbCrLf & _
                                                     "デスクトップに設定したデータ(setup.dat）を保存しました。" & vbCrLf & _
                                                     "｢setup.dat｣をSDカードに上書きコピーしてください。",
                                                "デスクトップに保存しました", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            Else
                                MessageBox.Show("書込みができません。",
                                                "書込みNG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                ' intDspAbort is reset to 0 on a failed write and on No, undoing
                                ' the 1 or 2 that the extra-action buttons set before closing.
                                intDspAbort = 0
                            End If
                        End If
                        ' The password flag in SetUp_PW_Set is cleared whatever the write result.
                        SetUp_PW_Set.blnPwInOK = False 'パスワード設定終了
                        bytSetUp_Now = Nothing
                    Else
                        ' Otherwise the second block on disk is written back unchanged apart from
                        ' byte 25, together with the edited settings block.
                        bytSetUp_Now = PrFncReadSetupData(1)

                        ' Factory reset and password clear both store &HAA XOR byte 20 XOR byte 21
                        ' at byte 25 of the second block. BtnSetPass_Click stores its on/off value
                        ' at byte 25 the same way, so XORing byte 25 with bytes 20 and 21 gives
                        ' back whichever value was stored.
                        If bytSetUp_Update(DEF_UOF_PCINIT) = &H55 Then '工場出荷時の状態に戻す場合
                            bytCode = &HAA
                            bytCode = bytCode Xor bytSetUp_Now(20)
                            bytSetUp_Now(25) = bytCode Xor bytSetUp_Now(21)

                        ElseIf bytSetUp_Update(DEF_UOF_PCDCLR) = &H55 And bytSetUp_Update(DEF_UOF_PCPCHG) = &H55 And bytSetUp_Update(DEF_UOF_PCSCHG) = 0 Then 'パスワードのクリア
                            If intCloseNo = 3 Then
                                bytCode02 = &HAA
                                bytCode02 = bytCode02 Xor bytSetUp_Now(20)
                                bytSetUp_Now(25) = bytCode02 Xor bytSetUp_Now(21)

                            End If

                        End If

                        ' The first block is the edited settings and the second is the password
                        ' block read from disk.
                        If PrFncWriteSetupData(bytSetUp_Update, bytSetUp_Now) = True Then

                            MessageBox.Show("書き込みが終了しました。",
                                      "書き込み完了", MessageBoxButtons.OK, MessageBoxIcon.None)
                        Else

                            If PrFncWriteSetupData_DeskTop(bytSetUp_Update, bytSetUp_Now) = True Then

                                MessageBox.Show("SDカードに書き込みができませんでした。" & vbCrLf & vbCrLf & _
                                                     "「setup.dat｣をデスクトップに保存しました。" & vbCrLf & _
                                                     "SDカードに上書きコピーしてください。",
                                                "デスクトップに保存しました", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            Else
                                MessageBox.Show("書き込みができません。",
                                                "書き込みNG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                intDspAbort = 0
                                If SetUp_PW_Set.blnPwInOK Then SetUp_PW_Set.blnPwInOK = False
                            End If

                        End If

                        bytSetUp_Now = Nothing
                    End If

                Else
                    intDspAbort = 0
                    If SetUp_PW_Set.blnPwInOK Then SetUp_PW_Set.blnPwInOK = False
                End If


            ' Closes not started by the user skip the save entirely, and pending edits are
            ' dropped.
            Case CloseReason.ApplicationExitCall '6   'Application.Exitによる 
                Console.WriteLine("Application.Exitによる")
            Case CloseReason.TaskManagerClosing '4   'タスクマネージャによる 
                Console.WriteLine("タスクマネージャによる")
            Case CloseReason.WindowsShutDown '1   'OSのシャットダウンによる 
                Console.WriteLine("OSのシャットダウンによる")
            Case CloseReason.None '0   '未知の理由 
                Console.WriteLine("未知の理由")
            Case Else
                Console.WriteLine("それ以外")
        End Select

    End Sub

    ''' <summary>
    ''' Builds the control arrays and handlers, reads block 0 and prepares the edit copy, then shows
    ''' the function page. blnEvCancel stays True until that page is painted, so the click it
    ''' triggers does not read blank controls back.
    ''' </summary>
    Private Sub FrmConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '---------------------------------------------
        '　初期化処理
        '---------------------------------------------
        Dim ii As Integer

        ' Uses only the size difference, halved: with Frm_Main 800 wide and this form 600 wide,
        ' Left becomes 100.
        Me.Left = (Frm_Main.Width - Me.Width) / 2
        Me.Top = (Frm_Main.Height - Me.Height) / 2
        Me.blnEvCancel = True

        ' These arrays map a row index to its caption, value button and page; intStatus and every
        ' Buttons(n) reference depend on this order.
        Me.Labels = New System.Windows.Forms.Label() {Label1, Label2, Label3, Label4, Label5, Label6, Label7}

        Me.RadioButs = New System.Windows.Forms.RadioButton() {RadioButton1, RadioButton2, RadioButton3, RadioButton4}

        Me.Buttons = New System.Windows.Forms.Button() {butSet01, butSet02, butSet03, butSet04, butSet05, butSet06, butSet07}

        ' All radio buttons share RadioButs_Click and all value buttons share Buttons_Click; each
        ' finds the sender's index by comparing it against its array.
        For ii = 0 To RadioButs.Length - 1
            AddHandler RadioButs(ii).Click, AddressOf RadioButs_Click
        Next

        For ii = 0 To Buttons.Length - 1
            AddHandler Buttons(ii).Click, AddressOf Buttons_Click
        Next

        ' Block 0 holds the settings. BlockCopy makes bytSetUp_Update an independent copy, which
        ' the change scan in FormClosing needs, because a shared array could never differ from
        ' itself.
        Me.bytSetUp = PrFncReadSetupData(0)

        ReDim Me.bytSetUp_Update(Me.bytSetUp.Length - 1)
        Buffer.BlockCopy(Me.bytSetUp, 0, Me.bytSetUp_Update, 0, Me.bytSetUp.Length)

        ' Computed once here, so the recording-mode hint does not follow changes in free space
        ' while the form is open.
        Me.intDrvSize = PuFncGetDrvFree(Sys.strRootDir, 1) / (1024 * 1024)

        ' Hides everything, including the extra-action buttons, before the first page is drawn.
        Call PrSubDspCtrlClear()

        Me.RadioButton1.Select()
        ' Windows' RadioButton clicks when the focus enters it, which shows the first page; Mono's
        ' does not, and its PerformClick raises Click at once (Windows' waits until it can select).
        Me.RadioButton1.PerformClick()

        ' intStatus 0 matches the function page just drawn.
        Me.intStatus = 0
        Me.intCloseNo = 0

        ' From here on, page switches and closing read the controls back into bytSetUp_Update.
        Me.blnEvCancel = False

    End Sub

    ''' <summary>
    ''' Saving happens in FrmConfig_FormClosing, which this Close raises.
    ''' </summary>
    Private Sub Btn_Close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_Close.Click
        '---------------------------------------------
        '　フォームのクローズボタンクリック
        '---------------------------------------------
        Me.Close()

    End Sub

    ''' <summary>
    ''' Switches pages. The old page is read into bytSetUp_Update using the old intStatus before
    ''' that value changes, because the next page repaints the same controls. The form is disabled
    ''' meanwhile so no click lands on a half-drawn page.
    ''' </summary>
    Private Sub RadioButs_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Me.Enabled = False
        Me.Label8.Visible = True
        If Me.blnEvCancel = False Then
            Select Case intStatus
                Case 0
                    PrSubDspFunctionGet()
                Case 1
                    PrSubDspMaintenanceGet()
                Case 2
                    PrSubDspDriveSupportGet()
            End Select

        End If

        For ii As Integer = 0 To RadioButs.Length - 1
            ' Equals compares references here, identifying which radio button raised the click.
            If RadioButs(ii).Equals(sender) Then
                intStatus = ii
                Select Case ii
                    Case 0
                        PrSubDspFunctionSet()
                    Case 1
                        PrSubDspMaintenance()
                    Case 2
                        PrSubDspDriveSupport()
                    ' Page 3 draws no settings, only the three extra-action buttons.
                    Case Else
                        Call PrSubDspCtrlClear()
                        Me.Label8.Visible = False
                        Call PrSubSetEtcBtn(True)
                End Select
                Exit For
            End If
        Next
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Routes a shared button click by page. Page 3 shows no value buttons, and case 4 does
    ''' nothing.
    ''' </summary>
    Private Sub Buttons_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Select Case intStatus
            Case 0
                PrSubBtnClk_Setting(sender, e)
            Case 1
                PrSubBtnClk_Mente(sender, e)
            Case 2
                PrSubBtnClk_Drvspo(sender, e)
            Case 4

        End Select

    End Sub

    ''' <summary>
    ''' Function-page clicks toggle between OFF and ON with a colour change, except Buttons(2), the
    ''' recording mode, which is always on and set through cmbSet01. Buttons tied to a trackbar or
    ''' combo replace ON with the value, so the next click, seeing text other than OFF, switches
    ''' back to OFF. Example: one click on the shock button shows the trackbar at 4 and the text
    ''' "0.4 G"; a second click hides it.
    ''' </summary>
    Private Sub PrSubBtnClk_Setting(ByVal sender As Object, ByVal e As System.EventArgs)
        '-------------------------------
        'ボタンクリック
        '   設定：基本設定
        '-------------------------------

        For ii As Integer = 0 To Buttons.Length - 1

            If Buttons(ii).Equals(sender) Then
                With Buttons(ii)
                    If Not (ii = 2) Then
                        If .Text = "OFF" Then
                            .Text = "ON"
                            .BackColor = Color.CadetBlue
                        Else
                            .Text = "OFF"
                            .BackColor = Color.DimGray
                        End If
                    End If

                    If ii = 1 Then
                        If .Text = "ON" Then
                            Me.tkbSet02.Visible = True
                            Me.tkbSet02.Value = 4   '  0.4 G
                            .Text = "0.4 G"
                        Else
                            Me.tkbSet02.Visible = False
                        End If

                    ElseIf ii = 2 Then
                    ElseIf ii = 4 Then
                        If .Text = "ON" Then
                            Me.tkbSet05.Visible = True
                            Me.tkbSet05.Value = 5
                            .Text = "5"
                        Else
                            Me.tkbSet05.Visible = False
                        End If
                    ElseIf ii = 5 Then
                        If .Text = "ON" Then
                            ' Index 7 is the last item, オート, in the list from PrSubSetItemPULS;
                            ' PrSubDspFunctionGet stores it as 8.
                            Me.cmbSet02.SelectedIndex = 7   'オート
                            Me.cmbSet02.Visible = True
                            ' The pulse items are padded with spaces, so they are trimmed for the
                            ' button.
                            .Text = Trim(Me.cmbSet02.Text)
                        Else
                            Me.cmbSet02.Visible = False
                        End If

                    End If

                End With
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Maintenance-page clicks. Here そのまま counts as OFF, so the oil-distance row cycles between
    ''' リセット and そのまま. Turning a row on selects the first combo item, for example 1000km for the oil
    ''' row.
    ''' </summary>
    Private Sub PrSubBtnClk_Mente(ByVal sender As Object, ByVal e As System.EventArgs)
        '-------------------------------
        'ボタンクリック
        '   設定：自動車定期点検
        '-------------------------------

        For ii As Integer = 0 To Buttons.Length - 1

            If Buttons(ii).Equals(sender) Then
                With Buttons(ii)
                    If .Text = "OFF" Or .Text = "そのまま" Then
                        .Text = "ON"
                        .BackColor = Color.CadetBlue
                    Else
                        .Text = "OFF"
                        .BackColor = Color.DimGray
                        ' OFF text uses the bold 12-point font; turning the oil row on switches it
                        ' to 10-point regular.
                        .Font = New Font("MS UI Gothic", 12.0, FontStyle.Bold)
                    End If

                    If ii = 0 Then
                        If .Text = "ON" Then
                            Me.cmbSet01.SelectedIndex = 0   '1000km
                            Me.cmbSet01.Visible = True
                            .Text = Me.cmbSet01.Text
                            .Font = New Font("MS UI Gothic", 10.0, FontStyle.Regular)
                        Else
                            Me.cmbSet01.Visible = False
                        End If
                    ElseIf ii = 1 Then
                        If .Text = "ON" Then
                            ' Row 1 never shows ON or OFF: ON becomes リセット and OFF becomes そのまま.
                            .Text = "リセット"
                            .BackColor = Color.CadetBlue
                        Else
                            .Text = "そのまま"
                            .BackColor = Color.DimGray
                            ' If an earlier page switch already zeroed bytes 404–407 for a reset,
                            ' going back to そのまま copies the four original bytes back from
                            ' bytSetUp. A nonzero counter is left alone.
                            If BitConverter.ToInt32(Me.bytSetUp_Update, DEF_UOF_OILODO) = 0 Then
                                Buffer.BlockCopy(Me.bytSetUp, DEF_UOF_OILODO, Me.bytSetUp_Update, DEF_UOF_OILODO, 4)
                            End If

                        End If
                    ElseIf ii = 2 Then
                        If .Text = "ON" Then
                            Me.cmbSet02.SelectedIndex = 0   '1 か月
                            Me.cmbSet02.Visible = True
                            .Text = Me.cmbSet02.Text
                        Else
                            Me.cmbSet02.Visible = False
                        End If

                    End If

                End With
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Drive-support clicks. Buttons(1), the GPS announce row, is a plain ON/OFF toggle; the other
    ''' rows open their combo box at its first item.
    ''' </summary>
    Private Sub PrSubBtnClk_Drvspo(ByVal sender As Object, ByVal e As System.EventArgs)
        '-------------------------------
        'ボタンクリック
        '   設定：ドライブサポート
        '-------------------------------

        For ii As Integer = 0 To Buttons.Length - 1

            If Buttons(ii).Equals(sender) Then
                With Buttons(ii)
                    If .Text = "OFF" Then
                        .Text = "ON"
                        .BackColor = Color.CadetBlue
                    Else
                        .Text = "OFF"
                        .BackColor = Color.DimGray
                        .Font = New Font("MS UI Gothic", 12.0, FontStyle.Bold)

                    End If

                    If ii = 0 Then
                        If .Text = "ON" Then
                            Me.cmbSet01.SelectedIndex = 0
                            Me.cmbSet01.Visible = True
                            .Text = Me.cmbSet01.Text
                        Else
                            Me.cmbSet01.Visible = False
                        End If
                    ElseIf ii = 2 Then
                        If .Text = "ON" Then
                            Me.cmbSet02.SelectedIndex = 0
                            Me.cmbSet02.Visible = True
                            .Text = Me.cmbSet02.Text
                            .Font = New Font("MS UI Gothic", 10.0, FontStyle.Regular)

                        Else
                            Me.cmbSet02.Visible = False
                        End If
                    ElseIf ii = 3 Then
                        If .Text = "ON" Then
                            Me.cmbSet03.SelectedIndex = 0
                            Me.cmbSet03.Visible = True
                            .Text = Me.cmbSet03.Text
                        Else
                            Me.cmbSet03.Visible = False
                        End If
                    End If

                End With
                Exit For
            End If
        Next

    End Sub


    ''' <summary>
    ''' Shows the trackbar in tenths of a G: a value of 7 gives "0.7 G". Nothing is stored here;
    ''' PrSubDspFunctionGet reads tkbSet02.Value later.
    ''' </summary>
    Private Sub tkbSet02_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tkbSet02.Scroll
        '------------------------------------------
        '   トラックバーのスクロールイベント　-> 感度調整
        '------------------------------------------
        With Me.Buttons(1)
            If .Visible Then
                .Text = CSng(Me.tkbSet02.Value * 0.1).ToString("0.0") & " G"

            End If
        End With

    End Sub

    ''' <summary>
    ''' The integer trackbar value becomes the text through implicit conversion; PrSubDspFunctionGet
    ''' reads the value itself.
    ''' </summary>
    Private Sub tkbSet05_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles tkbSet05.Scroll
        '------------------------------------------
        '   トラックバーのスクロールイベント　-> 音量選択
        '------------------------------------------
        With Me.Buttons(4)
            If .Visible Then
                .Text = Me.tkbSet05.Value
            End If
        End With

    End Sub

    ''' <summary>
    ''' cmbSet01 is the recording mode on the function page, feeding Buttons(2) and the lblMode
    ''' hint, and the first row on the other pages, feeding Buttons(0). The Visible test skips the
    ''' update while the button is hidden.
    ''' </summary>
    Private Sub cmbSet01_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSet01.SelectedIndexChanged
        '----------------------------------------------
        'コンボボックス１の選択時
        '----------------------------------------------
        If Me.intStatus = 0 Then
            With Me.Buttons(2)
                If .Visible Then
                    .Text = Me.cmbSet01.Text
                    Me.lblMode.Text = PrFncModeComment(Me.cmbSet01.Text)
                End If
            End With
        Else
            With Me.Buttons(0)
                If .Visible Then
                    .Text = Me.cmbSet01.Text
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Returns the frame-rate and recording-time hint for a mode name and intDrvSize. Any text
    ''' other than ロング or ノーマル, including an empty one, gets the ファイン text. Example: ノーマル with
    ''' intDrvSize 16000 passes the 15000 test and shows 24 hours with and without audio.
    ''' </summary>
    Private Function PrFncModeComment(ByVal pText As String) As String
        Dim strMode As String = Nothing

        If pText = "ロング" Then
            If Me.intDrvSize > 31000 Then '32Gb以上
                strMode = "フレーム数： 5fps" & vbCrLf & "音声あり：96時間" & vbCrLf & "音声なし：112時間"
            ElseIf Me.intDrvSize > 15000 Then '16Gb以上
                strMode = "フレーム数： 5fps" & vbCrLf & "音声あり：48時間" & vbCrLf & "音声なし：56時間"
            ElseIf Me.intDrvSize > 7000 Then
                strMode = "フレーム数： 5fps" & vbCrLf & "音声あり：24時間" & vbCrLf & "音声なし：28時間"
            Else
                strMode = "フレーム数： 5fps" & vbCrLf & "音声あり：12時間" & vbCrLf & "音声なし：14時間"
            End If
        ElseIf pText = "ノーマル" Then
            If Me.intDrvSize > 31000 Then '32Gb以上
                strMode = "フレーム数：10fps" & vbCrLf & "音声あり：48時間" & vbCrLf & "音声なし：48時間"
            ElseIf Me.intDrvSize > 15000 Then
                strMode = "フレーム数：10fps" & vbCrLf & "音声あり：24時間" & vbCrLf & "音声なし：24時間"
            ElseIf Me.intDrvSize > 7000 Then
                strMode = "フレーム数：10fps" & vbCrLf & "音声あり：12時間" & vbCrLf & "音声なし：12時間"
            Else
                strMode = "フレーム数：10fps" & vbCrLf & "音声あり： 6時間" & vbCrLf & "音声なし： 6時間"
            End If
        Else    'ﾌｧｲﾝ
            If Me.intDrvSize > 31000 Then '32Gb以上
                strMode = "フレーム数：20fps" & vbCrLf & "音声あり：24時間" & vbCrLf & "音声なし：24時間"
            ElseIf Me.intDrvSize > 15000 Then
                strMode = "フレーム数：20fps" & vbCrLf & "音声あり：12時間" & vbCrLf & "音声なし：12時間"
            ElseIf Me.intDrvSize > 7000 Then
                strMode = "フレーム数：20fps" & vbCrLf & "音声あり： 6時間" & vbCrLf & "音声なし： 6時間"
            Else
                strMode = "フレーム数：20fps" & vbCrLf & "音声あり： 3時間" & vbCrLf & "音声なし： 3時間"
            End If
        End If

        Return strMode

    End Function

    ''' <summary>
    ''' cmbSet02 is the pulse list on the function page, the 12-month check list on maintenance and
    ''' the speed-alarm list on drive support; the last two both feed Buttons(2). The pulse items
    ''' are padded with spaces, hence the Trim.
    ''' </summary>
    Private Sub cmbSet02_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSet02.SelectedIndexChanged
        '----------------------------------------------
        'コンボボックス２の選択時
        '----------------------------------------------
        If Me.intStatus = 0 Then
            With Me.Buttons(5)
                If .Visible Then
                    .Text = Trim(Me.cmbSet02.Text)
                End If
            End With
        ElseIf Me.intStatus = 1 Then
            With Me.Buttons(2)
                If .Visible Then
                    .Text = Me.cmbSet02.Text
                End If
            End With
        Else
            With Me.Buttons(2)
                If .Visible Then
                    .Text = Me.cmbSet02.Text
                End If
            End With


        End If
    End Sub

    ''' <summary>
    ''' cmbSet03 is used only on the drive-support page, for the eco-mode row.
    ''' </summary>
    Private Sub cmbSet03_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSet03.SelectedIndexChanged
        '----------------------------------------------
        'コンボボックス３の選択時
        '----------------------------------------------
        If Me.intStatus = 2 Then
            With Me.Buttons(3)
                If .Visible Then
                    .Text = Me.cmbSet03.Text
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Returns every shared control to a hidden, blank state. Each page painter calls this first so
    ''' nothing from the previous page remains. lblSet01–07, the column of file values, also get
    ''' back their default font, and the extra-action buttons are hidden.
    ''' </summary>
    Private Sub PrSubDspCtrlClear()
        '-----------------------------------------------------
        '　画面消去
        '-----------------------------------------------------
        For ii As Integer = 0 To Me.Labels.Length - 1
            With Me.Labels(ii)
                .Text = Nothing
                .Visible = False
            End With
        Next

        For ii As Integer = 0 To Me.Buttons.Length - 1
            With Me.Buttons(ii)
                .Text = Nothing
                .Font = New Font("MS UI Gothic", 12.0, FontStyle.Bold)
                .BackColor = Color.DimGray
                .Visible = False
            End With
        Next

        Me.tkbSet02.Visible = False
        Me.tkbSet05.Visible = False
        Me.cmbSet01.Visible = False
        Me.cmbSet02.Visible = False
        Me.cmbSet03.Visible = False

        Me.lblSet01.Text = Nothing
        Me.lblSet01.Font = New Font("MS UI Gothic", 14.25)
        Me.lblSet02.Text = Nothing
        Me.lblSet02.Font = New Font("MS UI Gothic", 14.25)
        Me.lblSet03.Text = Nothing
        Me.lblSet03.Font = New Font("MS UI Gothic", 14.25)
        Me.lblSet04.Text = Nothing
        Me.lblSet04.Font = New Font("MS UI Gothic", 14.25)
        Me.lblSet05.Text = Nothing
        Me.lblSet05.Font = New Font("MS UI Gothic", 14.25)
        Me.lblSet06.Text = Nothing
        Me.lblSet06.Font = New Font("MS UI Gothic", 14.25)
        Me.lblSet07.Text = Nothing
        Me.lblSet07.Font = New Font("MS UI Gothic", 14.25)

        Me.lblMode.Visible = False
        Me.lblComment.Visible = False

        Call PrSubSetEtcBtn(False)

    End Sub

    ''' <summary>
    ''' Paints the function page. For each setting, the lblSetNN label shows the value from
    ''' bytSetUp, the file as read, and the button shows bytSetUp_Update, which may hold edits from
    ''' an earlier visit. Each button starts at OFF and is switched on only when its byte says so.
    ''' </summary>
    Private Sub PrSubDspFunctionSet()
        '// ----------------------------------------
        '//  機能設定表示
        '// ----------------------------------------
        Call PrSubDspCtrlClear()

        For ii As Integer = 0 To Me.strFItems.Length - 1
            With Me.Labels(ii)
                .Text = Me.strFItems(ii)
                .Visible = True
            End With

            With Me.Buttons(ii)
                .Text = "OFF"
                .Visible = True
            End With
        Next


        If Me.bytSetUp(DEF_UOF_ALLREC) = 1 Then
            Me.lblSet01.Text = "ON"
        Else
            Me.lblSet01.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_ALLREC) = 1 Then
            With Me.Buttons(0)
                .Text = "ON"
                .BackColor = Color.CadetBlue
            End With
        End If

        ' Shock level is a trackbar value in tenths: a byte of 4 shows "0.4 G" and 0 shows OFF.
        If Me.bytSetUp(DEF_UOF_SHKLEV) >= 1 Then
            Me.lblSet02.Text = CSng(Me.bytSetUp(DEF_UOF_SHKLEV) * 0.1).ToString("0.0") & " G"
        Else
            Me.lblSet02.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_SHKLEV) >= 1 Then
            With Me.Buttons(1)
                .Text = CSng(Me.bytSetUp_Update(DEF_UOF_SHKLEV) * 0.1).ToString("0.0") & " G"
                .BackColor = Color.CadetBlue
            End With
            With Me.tkbSet02
                .Value = Me.bytSetUp_Update(DEF_UOF_SHKLEV)
                .Visible = True
            End With
        End If

        ' RECMOD is the raw combo index 0–2, with no plus one, and a larger byte makes the
        ' SelectedIndex assignment throw. The combo is first set to the file value only to read
        ' its text for lblSet03, then set to the edited value.
        PrSubSetItemRecMode(Me.cmbSet01)
        With Me.cmbSet01
            .SelectedIndex = Me.bytSetUp(DEF_UOF_RECMOD)
        End With

        Me.lblSet03.Text = Me.cmbSet01.Text

        With Me.cmbSet01
            ' Setting SelectedIndex raises cmbSet01_SelectedIndexChanged, which copies the text to
            ' Buttons(2) because that button is already visible.
            .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_RECMOD)
            .Visible = True
        End With

        With Me.Buttons(2)
            .Text = Me.cmbSet01.Text
            .BackColor = Color.CadetBlue
        End With

        With Me.lblMode
            .Visible = True
            .Left = Me.cmbSet01.Left + Me.cmbSet01.Width + 10
            .Top = Me.cmbSet01.Top
            Me.lblMode.Text = PrFncModeComment(Me.cmbSet01.Text)
        End With

        ' Only a byte of exactly 1 counts as ON here; any other value shows OFF.
        If Me.bytSetUp(DEF_UOF_SRECON) = 1 Then
            Me.lblSet04.Text = "ON"
        Else
            Me.lblSet04.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_SRECON) = 1 Then
            With Me.Buttons(3)
                .Text = "ON"
                .BackColor = Color.CadetBlue
            End With
        End If

        ' Volume is shown as the raw byte, and 0 means OFF.
        If Me.bytSetUp(DEF_UOF_VOLSET) >= 1 Then
            Me.lblSet05.Text = Me.bytSetUp(DEF_UOF_VOLSET)
        Else
            Me.lblSet05.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_VOLSET) >= 1 Then
            With Me.Buttons(4)
                .Text = Me.bytSetUp_Update(DEF_UOF_VOLSET)
                .BackColor = Color.CadetBlue
            End With
            With Me.tkbSet05
                .Value = Me.bytSetUp_Update(DEF_UOF_VOLSET)
                .Visible = True
            End With
        End If

        ' CPULST values 1–7 select a pulse count and 8 selects オート; for 8, the left column also
        ' reflects DEF_UOF_CARPUL. Example: CPULST 8 with a CARPUL of 3 in the edit copy selects
        ' index 2, "    6", and shows "ｵｰﾄ：6", while a file CARPUL of 8 shows plain オート.
        PrSubSetItemPULS(Me.cmbSet02)

        If Me.bytSetUp(DEF_UOF_CPULST) >= 1 Then
            If Me.bytSetUp(DEF_UOF_CPULST) = 8 Then
                With Me.cmbSet02
                    .SelectedIndex = Me.bytSetUp(DEF_UOF_CPULST) - 1
                End With
                If Me.bytSetUp(DEF_UOF_CARPUL) = 8 Then
                    Me.lblSet06.Text = "オート"
                Else
                    With Me.cmbSet02
                        .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_CARPUL) - 1
                        Me.lblSet06.Text = "ｵｰﾄ：" & StrConv(Trim(Me.cmbSet02.Text), VbStrConv.Narrow)
                    End With
                End If
            Else
                With Me.cmbSet02
                    .SelectedIndex = Me.bytSetUp(DEF_UOF_CPULST) - 1
                End With
                Me.lblSet06.Text = Trim(Me.cmbSet02.Text)
            End If
        Else
            Me.lblSet06.Text = "OFF"
        End If

        ' The edited value is selected last, so cmbSet02 is left on the value the button shows,
        ' which PrSubDspFunctionGet will read.
        If Me.bytSetUp_Update(DEF_UOF_CPULST) >= 1 Then
            With Me.cmbSet02
                .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_CPULST) - 1
                .Visible = True
            End With
            With Me.Buttons(5)
                .Text = Trim(Me.cmbSet02.Text)
                .BackColor = Color.CadetBlue
            End With
        Else
            Me.Buttons(5).Text = "OFF"
        End If

        If Me.bytSetUp(DEF_UOF_LEDSET) = 1 Then
            Me.lblSet07.Text = "ON"
        Else
            Me.lblSet07.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_LEDSET) = 1 Then
            With Me.Buttons(6)
                .Text = "ON"
                .BackColor = Color.CadetBlue
            End With
        End If

        ' The 32-bit value at bytes 432–435 of the file block is divided by 23400000, truncated
        ' and capped at 100. Example: 117000000 gives 5, and 3000000000 gives 128, which is capped
        ' to 100.
        Dim uintTanki As UInteger = BitConverter.ToUInt32(Me.bytSetUp, 432)

        Dim intPer As Integer = Fix(uintTanki / 23400000)
        If intPer > 100 Then intPer = 100

        With Me.lblComment
            .Left = Me.Buttons(6).Left + Me.Buttons(6).Width + 10
            .Top = Me.Buttons(6).Top + 5
            .Text = "【 充電： " & intPer.ToString & "% 】"
            .Visible = True
        End With

    End Sub

    ''' <summary>
    ''' Paints the maintenance page with the same file-versus-edit pattern. The oil and check values
    ''' are combo index plus one, with 0 meaning off.
    ''' </summary>
    Private Sub PrSubDspMaintenance()
        '// ----------------------------------------
        '//  メンテナンス表示
        '// ----------------------------------------
        Call PrSubDspCtrlClear()

        For ii As Integer = 0 To Me.strMItems.Length - 1
            With Me.Labels(ii)
                .Text = Me.strMItems(ii)
                .Visible = True
            End With

            With Me.Buttons(ii)
                .Text = "OFF"
                .Visible = True
            End With
        Next

        '○オイル交換
        PrSubSetItemOIL(Me.cmbSet01)
        ' Stored values 1–17 select an oil item; a larger byte makes the SelectedIndex assignment
        ' throw.
        If Me.bytSetUp(DEF_UOF_OILCHG) >= 1 Then
            With Me.cmbSet01
                .SelectedIndex = Me.bytSetUp(DEF_UOF_OILCHG) - 1
            End With
            Me.lblSet01.Text = Me.cmbSet01.Text
        Else
            Me.lblSet01.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_OILCHG) >= 1 Then
            With Me.cmbSet01
                .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_OILCHG) - 1
                .Visible = True
            End With
            With Me.Buttons(0)
                .Text = Me.cmbSet01.Text
                .BackColor = Color.CadetBlue
                .Font = New Font("MS UI Gothic", 10.0, FontStyle.Regular)
            End With
        Else
            Me.Buttons(0).Text = "OFF"
        End If

        ' The left column shows the 4-byte counter divided by 1000, truncated and capped at 99999:
        ' a counter of 12345678 shows 12345.
        If Fix(BitConverter.ToUInt32(Me.bytSetUp, DEF_UOF_OILODO) / 1000) <= 99999 Then
            Me.lblSet02.Text = Fix(BitConverter.ToUInt32(Me.bytSetUp, DEF_UOF_OILODO) / 1000)
        Else
            Me.lblSet02.Text = "99999"
        End If

        ' Buttons(1) shows リセット only when the edit copy is zero while the file value is not, as
        ' happens after a reset was harvested on an earlier visit. A counter already zero in the
        ' file has nothing to reset.
        If BitConverter.ToInt32(Me.bytSetUp_Update, DEF_UOF_OILODO) <> 0 Then
            Me.Buttons(1).Text = "そのまま"
        Else
            If BitConverter.ToInt32(Me.bytSetUp, DEF_UOF_OILODO) = 0 Then
                Me.Buttons(1).Text = "そのまま"
            Else
                With Me.Buttons(1)
                    .Text = "リセット"
                    .BackColor = Color.CadetBlue
                End With
            End If
        End If


        '○12か月点検
        PrSubSetItemCheck(Me.cmbSet02)
        If Me.bytSetUp(DEF_UOF_12TSET) >= 1 Then
            With Me.cmbSet02
                .SelectedIndex = Me.bytSetUp(DEF_UOF_12TSET) - 1
            End With
            Me.lblSet03.Text = Me.cmbSet02.Text
        Else
            Me.lblSet03.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_12TSET) >= 1 Then
            With Me.cmbSet02
                .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_12TSET) - 1
                .Visible = True
            End With
            With Me.Buttons(2)
                .Text = Me.cmbSet02.Text
                .BackColor = Color.CadetBlue
            End With
        Else
            Me.Buttons(2).Text = "OFF"
        End If

    End Sub

    ''' <summary>
    ''' Paints the drive-support page. The safe-drive, speed-alarm and eco rows use combo index plus
    ''' one; GPS announce is 0 or 1.
    ''' </summary>
    Private Sub PrSubDspDriveSupport()
        '// ----------------------------------------
        '//  ドライブサポート　表示
        '// ----------------------------------------
        Call PrSubDspCtrlClear()

        For ii As Integer = 0 To Me.strDItems.Length - 1
            With Me.Labels(ii)
                .Text = Me.strDItems(ii)
                .Visible = True
            End With

            With Me.Buttons(ii)
                .Text = "OFF"
                .Visible = True
            End With
        Next

        '○安全運転設定
        PrSubSetItemDSup(Me.cmbSet01)
        If Me.bytSetUp(DEF_UOF_SAFEST) >= 1 Then
            With Me.cmbSet01
                .SelectedIndex = Me.bytSetUp(DEF_UOF_SAFEST) - 1
            End With
            Me.lblSet01.Text = Me.cmbSet01.Text
        Else
            Me.lblSet01.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_SAFEST) >= 1 Then
            With Me.cmbSet01
                .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_SAFEST) - 1
                .Visible = True
            End With
            With Me.Buttons(0)
                .Text = Me.cmbSet01.Text
                .BackColor = Color.CadetBlue
            End With
        Else
            Me.Buttons(0).Text = "OFF"
        End If


        '○ＧPSアナウンス
        If Me.bytSetUp(DEF_UOF_GPSANA) = 1 Then
            Me.lblSet02.Text = "ON"
        Else
            Me.lblSet02.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_GPSANA) = 1 Then
            With Me.Buttons(1)
                .Text = "ON"
                .BackColor = Color.CadetBlue
            End With
        Else
            Me.Buttons(1).Text = "OFF"
        End If

        '○車速アラーム
        PrSubSetItemAlarm(Me.cmbSet02)
        If Me.bytSetUp(DEF_UOF_SPDALM) >= 1 Then
            With Me.cmbSet02
                .SelectedIndex = Me.bytSetUp(DEF_UOF_SPDALM) - 1
            End With
            Me.lblSet03.Text = Me.cmbSet02.Text
            ' Speed text in the left column uses a 12-point font, and OFF uses the default 14.25.
            Me.lblSet03.Font = New Font("MS UI Gothic", 12.0)
        Else
            Me.lblSet03.Text = "OFF"
            Me.lblSet03.Font = New Font("MS UI Gothic", 14.25)
        End If

        If Me.bytSetUp_Update(DEF_UOF_SPDALM) >= 1 Then
            With Me.cmbSet02
                .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_SPDALM) - 1
                .Visible = True
            End With
            With Me.Buttons(2)
                .Text = Me.cmbSet02.Text
                .BackColor = Color.CadetBlue
                .Font = New Font("MS UI Gothic", 10.0, FontStyle.Regular)
            End With
        Else
            Me.Buttons(2).Text = "OFF"
        End If

        '○エコモード
        PrSubSetItemEcoM(Me.cmbSet03)
        If Me.bytSetUp(DEF_UOF_ECOMOD) >= 1 Then
            With Me.cmbSet03
                .SelectedIndex = Me.bytSetUp(DEF_UOF_ECOMOD) - 1
            End With
            Me.lblSet04.Text = Me.cmbSet03.Text
        Else
            Me.lblSet04.Text = "OFF"
        End If

        If Me.bytSetUp_Update(DEF_UOF_ECOMOD) >= 1 Then
            With Me.cmbSet03
                .SelectedIndex = Me.bytSetUp_Update(DEF_UOF_ECOMOD) - 1
                .Visible = True
            End With
            With Me.Buttons(3)
                .Text = Me.cmbSet03.Text
                .BackColor = Color.CadetBlue
            End With
        Else
            Me.Buttons(3).Text = "OFF"
        End If

        ' The eco legend is placed under Buttons(3), the last row of this page.
        With Me.lblComment
            .Visible = True
            .Left = Me.Buttons(3).Left
            .Top = Me.Buttons(3).Top + Me.Buttons(3).Height + 10
            .Text = "エコ 1：アイドリング検出・タイヤ空気圧チェック" _
                    & vbCrLf & "　　　　・エアコン適正温度アナウンス" _
                    & vbCrLf & "エコ 2：エコ 1 + 加速評価・加減速評価" _
                    & vbCrLf & "　　　　・一定速度運転評価"
        End With

    End Sub

    ''' <summary>
    ''' Reads the function page back into bytSetUp_Update. It relies on the button texts set by the
    ''' click handlers and on the current trackbar and combo positions, so it must run while this
    ''' page is still shown; run on another page, it would read unrelated controls.
    ''' </summary>
    Private Sub PrSubDspFunctionGet()
        '---------------------------------------
        '　機能設定データの取得
        '---------------------------------------
        If Buttons(0).Text = "ON" Then
            bytSetUp_Update(DEF_UOF_ALLREC) = 1
        Else
            bytSetUp_Update(DEF_UOF_ALLREC) = 0
        End If

        If Me.Buttons(1).Text = "OFF" Then
            bytSetUp_Update(DEF_UOF_SHKLEV) = 0
        Else
            ' Shock and volume store the trackbar value directly, so 0.4 G is stored as 4.
            bytSetUp_Update(DEF_UOF_SHKLEV) = Me.tkbSet02.Value
        End If

        ' Stores the 0-based index (ロング 0, ノーマル 1, ファイン 2) with no plus one, unlike the other
        ' combo settings.
        bytSetUp_Update(DEF_UOF_RECMOD) = Me.cmbSet01.SelectedIndex

        If Me.Buttons(3).Text = "ON" Then
            bytSetUp_Update(DEF_UOF_SRECON) = 1
        Else
            bytSetUp_Update(DEF_UOF_SRECON) = 0
        End If

        If Me.Buttons(4).Text = "OFF" Then
            bytSetUp_Update(DEF_UOF_VOLSET) = 0
        Else
            bytSetUp_Update(DEF_UOF_VOLSET) = Me.tkbSet05.Value
        End If

        If Me.Buttons(5).Text = "OFF" Then
            bytSetUp_Update(DEF_UOF_CPULST) = 0
        Else
            ' Stores index plus one: "    2" gives 1 and オート gives 8.
            bytSetUp_Update(DEF_UOF_CPULST) = Me.cmbSet02.SelectedIndex + 1
        End If

        If Me.Buttons(6).Text = "ON" Then
            bytSetUp_Update(DEF_UOF_LEDSET) = 1
        Else
            bytSetUp_Update(DEF_UOF_LEDSET) = 0
        End If

    End Sub

    ''' <summary>
    ''' Reads the maintenance page back. The oil interval is stored as index plus one, so 1000km
    ''' gives 1 and 9000km gives 17.
    ''' </summary>
    Private Sub PrSubDspMaintenanceGet()
        '-----------------------------------
        'メンテナンス設定データの取得
        '-----------------------------------
        If Me.Buttons(0).Text = "OFF" Then
            Me.bytSetUp_Update(DEF_UOF_OILCHG) = 0
        Else
            Me.bytSetUp_Update(DEF_UOF_OILCHG) = Me.cmbSet01.SelectedIndex + 1
        End If

        ' Only リセット writes here; そのまま leaves bytes 404–407 as they are in the edit copy, zero or
        ' not.
        If Me.Buttons(1).Text = "リセット" Then
            Me.bytSetUp_Update(DEF_UOF_OILODO) = 0
            Me.bytSetUp_Update(DEF_UOF_OILODO + 1) = 0
            Me.bytSetUp_Update(DEF_UOF_OILODO + 2) = 0
            Me.bytSetUp_Update(DEF_UOF_OILODO + 3) = 0
        End If

        If Me.Buttons(2).Text = "OFF" Then
            Me.bytSetUp_Update(DEF_UOF_12TSET) = 0
        Else
            Me.bytSetUp_Update(DEF_UOF_12TSET) = Me.cmbSet02.SelectedIndex + 1
        End If

    End Sub

    ''' <summary>
    ''' Reads the drive-support page back; each combo row stores index plus one, and OFF stores 0.
    ''' </summary>
    Private Sub PrSubDspDriveSupportGet()
        '-----------------------------------
        'ドライブサポート設定データの取得
        '-----------------------------------
        If Me.Buttons(0).Text = "OFF" Then
            Me.bytSetUp_Update(DEF_UOF_SAFEST) = 0
        Else
            Me.bytSetUp_Update(DEF_UOF_SAFEST) = Me.cmbSet01.SelectedIndex + 1
        End If

        If Me.Buttons(1).Text = "ON" Then
            Me.bytSetUp_Update(DEF_UOF_GPSANA) = 1
        Else
            Me.bytSetUp_Update(DEF_UOF_GPSANA) = 0
        End If

        If Me.Buttons(2).Text = "OFF" Then
            Me.bytSetUp_Update(DEF_UOF_SPDALM) = 0
        Else
            Me.bytSetUp_Update(DEF_UOF_SPDALM) = Me.cmbSet02.SelectedIndex + 1
        End If

        If Me.Buttons(3).Text = "OFF" Then
            Me.bytSetUp_Update(DEF_UOF_ECOMOD) = 0
        Else
            Me.bytSetUp_Update(DEF_UOF_ECOMOD) = Me.cmbSet03.SelectedIndex + 1
        End If


    End Sub

    ''' <summary>
    ''' Returns one 512-byte block of setup.dat: pID 0 gives bytes 0–511 and pID 1 gives bytes
    ''' 512–1023. Only the first block's checksum at 508 is verified. A mismatch, or any exception
    ''' such as a missing or short file, returns a 513-element array of zeros instead. Any other pID
    ''' leaves start and end at 0 and returns a one-byte array.
    ''' </summary>
    Private Function PrFncReadSetupData(ByVal pID As Integer) As Byte()
        '-------------------------------
        'セットアップファイルの読込
        '-------------------------------
        Dim bytReadAll() As Byte
        Dim bytGetDat() As Byte
        Dim uintAddSum As UInteger
        Dim intStart As Integer
        Dim intEnd As Integer

        Try
            bytReadAll = File.ReadAllBytes(Sys.strRootDir & "setup.dat")
            uintAddSum = PuFncAddSum(bytReadAll, 0, 508)
            'アドレス32
            If uintAddSum <> BitConverter.ToUInt32(bytReadAll, 508) Then
                ' ReDim takes an upper bound, so 512 makes 513 zero bytes.
                ReDim bytGetDat(512)
                Return bytGetDat
            End If

            If pID = 0 Then
                intStart = 0
                intEnd = 511
            ElseIf pID = 1 Then
                intStart = 512
                intEnd = 1023
            End If

            ' The upper bound intEnd − intStart is 511, giving 512 bytes.
            ReDim bytGetDat(intEnd - intStart)
            Buffer.BlockCopy(bytReadAll, intStart, bytGetDat, 0, intEnd - intStart + 1)

            Return bytGetDat

        Catch ex As Exception
            ReDim bytGetDat(512)
            PrFncReadSetupData = bytGetDat
            Exit Function

        End Try
    End Function

    ''' <summary>
    ''' Stamps a checksum into bytes 508–511 of each array, so both caller arrays change, and
    ''' recomputes it as a check. It then joins the two blocks and overwrites setup.dat, clearing
    ''' the read-only attribute for the write and setting it again afterwards. Any exception returns
    ''' False. The 200 ms sleep runs on both outcomes.
    ''' </summary>
    Private Function PrFncWriteSetupData(ByVal pbytData() As Byte, ByVal pbytPass() As Byte) As Boolean
        '-------------------------------
        'セットアップファイルの書込み
        '-------------------------------
        Dim bytCData() As Byte
        Dim bytAddBytArray() As Byte
        Dim blnOKNG As Boolean = False
        Dim uintSum As UInteger

        ReDim bytAddBytArray(-1)

        ' The sum covers bytes 0–507 and is stored in machine byte order at 508.
        uintSum = PuFncAddSum(pbytData, 0, 508)
        'アドレス32
        bytAddBytArray = BitConverter.GetBytes(uintSum)
        Buffer.BlockCopy(bytAddBytArray, 0, pbytData, 508, 4)

        uintSum = PuFncAddSum(pbytData, 0, 508)
        If uintSum <> BitConverter.ToUInt32(pbytData, 508) Then
            Return blnOKNG

        End If

        uintSum = PuFncAddSum(pbytPass, 0, 508)
        'アドレス32
        bytAddBytArray = BitConverter.GetBytes(uintSum)
        Buffer.BlockCopy(bytAddBytArray, 0, pbytPass, 508, 4)

        uintSum = PuFncAddSum(pbytPass, 0, 508)
        If uintSum <> BitConverter.ToUInt32(pbytPass, 508) Then
            Return blnOKNG

        End If

        ' The file is the two arrays back to back, 1024 bytes for two 512-byte blocks.
        ReDim bytCData(pbytData.Length + pbytPass.Length - 1)
        Buffer.BlockCopy(pbytData, 0, bytCData, 0, pbytData.Length)
        Buffer.BlockCopy(pbytPass, 0, bytCData, pbytData.Length, pbytPass.Length)
        Try
            Dim strFileName As String = Sys.strRootDir & "setup.dat"
            Dim FnAttB As FileAttributes

            ' GetAttributes throws when the file is missing, so this path never creates setup.dat.
            ' The catch turns that into False, and FormClosing then tries the desktop.
            FnAttB = File.GetAttributes(strFileName)
            ' And Not clears only the ReadOnly bit, so other attributes are kept.
            FnAttB = FnAttB And Not FileAttributes.ReadOnly
            File.SetAttributes(strFileName, FnAttB)

            File.WriteAllBytes(strFileName, bytCData)
            FnAttB = FnAttB Or FileAttributes.ReadOnly
            File.SetAttributes(strFileName, FnAttB)
            blnOKNG = True
        Catch
        End Try
        Threading.Thread.Sleep(200)
        Return blnOKNG
    End Function

    ''' <summary>
    ''' Same layout as PrFncWriteSetupData, but only the first array gets a fresh checksum and the
    ''' second is written as passed. The file is created when missing, and an existing read-only
    ''' copy is unlocked first.
    ''' </summary>
    Private Function PrFncWriteSetupData_DeskTop(ByVal pbytData() As Byte, ByVal pbytPass() As Byte) As Boolean
        '-------------------------------
        'セットアップファイルの書込み
        '   デスクトップ書込み
        '-------------------------------
        Dim bytCData() As Byte
        Dim bytAddBytArray() As Byte
        Dim blnOKNG As Boolean = False
        Dim uintSum As UInteger

        ReDim bytAddBytArray(-1)

        uintSum = PuFncAddSum(pbytData, 0, 508)
        'アドレス32
        bytAddBytArray = BitConverter.GetBytes(uintSum)
        Buffer.BlockCopy(bytAddBytArray, 0, pbytData, 508, 4)

        uintSum = PuFncAddSum(pbytData, 0, 508)
        If uintSum <> BitConverter.ToUInt32(pbytData, 508) Then
            Return blnOKNG

        End If

        ReDim bytCData(pbytData.Length + pbytPass.Length - 1)
        Buffer.BlockCopy(pbytData, 0, bytCData, 0, pbytData.Length)
        Buffer.BlockCopy(pbytPass, 0, bytCData, pbytData.Length, pbytPass.Length)

        Dim FnFullName As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\setup.dat"
        Dim FnAttB As FileAttributes

        Try
            ' Only an existing file needs unlocking; WriteAllBytes creates a new one.
            If File.Exists(FnFullName) Then
                FnAttB = File.GetAttributes(FnFullName)

                FnAttB = FnAttB And Not FileAttributes.ReadOnly
                File.SetAttributes(FnFullName, FnAttB)
            End If
            File.WriteAllBytes(FnFullName, bytCData)
            FnAttB = File.GetAttributes(FnFullName)
            FnAttB = FnAttB Or FileAttributes.ReadOnly
            File.SetAttributes(FnFullName, FnAttB)
            blnOKNG = True
        Catch
        End Try

        Return blnOKNG

    End Function

    ''' <summary>
    ''' Fills the combo with the three recording modes in stored order 0–2 and parks it hidden at
    ''' the mode row. DropDownList means the user can only pick a list item.
    ''' </summary>
    Private Sub PrSubSetItemRecMode(ByVal pcmb As System.Windows.Forms.ComboBox)
        With pcmb
            .Items.Clear()
            .Items.Add("ロング")
            .Items.Add("ノーマル")
            .Items.Add("ファイン")
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 90
            .Left = 345
            .Top = 122
            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' The order fixes the stored values 1–8. The leading spaces right-align the numbers, and every
    ''' place that shows this text on a button or label trims it.
    ''' </summary>
    Private Sub PrSubSetItemPULS(ByVal pcmb As System.Windows.Forms.ComboBox)
        With pcmb
            .Items.Clear()
            .Items.Add("    2")
            .Items.Add("    4")
            .Items.Add("    6")
            .Items.Add("    8")
            .Items.Add("   16")
            .Items.Add("   20")
            .Items.Add("   25")
            .Items.Add("オート")

            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 90
            .Left = 345
            .Top = 248
            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' Seventeen steps of 500 km from 1000km. A stored value n selects item n − 1, so 5 means
    ''' 3000km.
    ''' </summary>
    Private Sub PrSubSetItemOIL(ByVal pcmb As System.Windows.Forms.ComboBox)
        With pcmb
            .Items.Clear()

            .Items.Add("1000km")
            .Items.Add("1500km")
            .Items.Add("2000km")
            .Items.Add("2500km")
            .Items.Add("3000km")
            .Items.Add("3500km")
            .Items.Add("4000km")
            .Items.Add("4500km")
            .Items.Add("5000km")
            .Items.Add("5500km")
            .Items.Add("6000km")
            .Items.Add("6500km")
            .Items.Add("7000km")
            .Items.Add("7500km")
            .Items.Add("8000km")
            .Items.Add("8500km")
            .Items.Add("9000km")

            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 90
            .Left = 345
            .Top = 35
            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' A stored value of 1–12 selects 1月–12月 as item number minus one.
    ''' </summary>
    Private Sub PrSubSetItemCheck(ByVal pcmb As System.Windows.Forms.ComboBox)
        With pcmb
            .Items.Clear()
            .Items.Add(" 1月")
            .Items.Add(" 2月")
            .Items.Add(" 3月")
            .Items.Add(" 4月")
            .Items.Add(" 5月")
            .Items.Add(" 6月")
            .Items.Add(" 7月")
            .Items.Add(" 8月")
            .Items.Add(" 9月")
            .Items.Add("10月")
            .Items.Add("11月")
            .Items.Add("12月")

            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 90
            .Left = 345
            .Top = 122
            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' Stored as 1 for アラーム and 2 for 音声, with 0 meaning off.
    ''' </summary>
    Private Sub PrSubSetItemDSup(ByVal pcmb As System.Windows.Forms.ComboBox)
        With pcmb
            .Items.Clear()
            .Items.Add("アラーム")
            .Items.Add("音声")
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 90
            .Left = 345
            .Top = 35
            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' Stored as 1–12 for 10–120 km/h in steps of 10.
    ''' </summary>
    Private Sub PrSubSetItemAlarm(ByVal pcmb As System.Windows.Forms.ComboBox)
        With pcmb
            .Items.Clear()
            .Items.Add(" 10km/h")
            .Items.Add(" 20km/h")
            .Items.Add(" 30km/h")
            .Items.Add(" 40km/h")
            .Items.Add(" 50km/h")
            .Items.Add(" 60km/h")
            .Items.Add(" 70km/h")
            .Items.Add(" 80km/h")
            .Items.Add(" 90km/h")
            .Items.Add("100km/h")
            .Items.Add("110km/h")
            .Items.Add("120km/h")

            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 90
            .Left = 345
            .Top = 122
            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' Stored as 1 or 2; the legend in PrSubDspDriveSupport describes both.
    ''' </summary>
    Private Sub PrSubSetItemEcoM(ByVal pcmb As System.Windows.Forms.ComboBox)
        With pcmb
            .Items.Clear()
            .Items.Add("エコ 1")
            .Items.Add("エコ 2")
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Width = 90
            .Left = 345
            .Top = 164
            .Visible = False
        End With

    End Sub

    ''' <summary>
    ''' Adds the 32-bit words starting at pFrom, stepping 4, up to and including the one at pTo − 4,
    ''' then adds 1 and returns the low 32 bits of the Long total. With 0 and 508 it covers 127
    ''' words, bytes 0–507. Example: word values 1 and 2 with every other word 0 give 4. pTo must
    ''' not exceed the array length, or ToUInt32 throws. 127 words stay far below the Long range.
    ''' </summary>
    Public Function PuFncAddSum(ByVal bytData() As Byte, ByVal pFrom As Integer, ByVal pTo As Integer) As UInteger
        '----------------------------------------------------------
        'チェックサムを計算する
        'ＥＲＲの場合0xffffffffを返す
        'pFrom   :開始アドレス
        'pTo     :終了アドレス
        '----------------------------------------------------------
        Dim i As Integer
        Dim lngSum As Long
        Dim bytOutSum() As Byte


        lngSum = 0
        For i = pFrom To pTo - 4 Step 4
            lngSum += BitConverter.ToUInt32(bytData, i)
        Next

        lngSum += 1

        ' GetBytes of a Long gives eight bytes. On a little-endian machine the first four are the
        ' low 32 bits, that is, the total modulo 2^32.
        bytOutSum = BitConverter.GetBytes(lngSum)

        Return BitConverter.ToUInt32(bytOutSum, 0)

    End Function

    ''' <summary>
    ''' True places the three extra-action buttons in a column at fixed spots. False hides them and
    ''' negates Left, so 129 becomes −129 and they move off the form. A second False flips the sign
    ''' back, but they stay hidden until True resets Left to 129.
    ''' </summary>
    Private Sub PrSubSetEtcBtn(ByVal pOnOff As Boolean)
        '---------------------------------------------------------
        'その他設定ボタンの初期処理
        '   パスワード設定
        '   録画データのみ消去
        '   工場出荷状態に戻す
        '---------------------------------------------------------
        If pOnOff Then
            With Me.BtnSetPass
                .Visible = True
                .Left = 129
                .Top = 36
                .Width = 240
            End With

            With Me.BtnSetDataClr
                .Visible = True
                .Left = 129
                .Top = 124
                .Width = 240
            End With

            With Me.BtnSetInit
                .Visible = True
                .Left = 129
                .Top = 212
                .Width = 240
            End With
        Else
            With Me.BtnSetPass
                .Visible = False
                .Left = .Left * (-1)
            End With

            With Me.BtnSetInit
                .Visible = False
                .Left = .Left * (-1)
            End With

            With Me.BtnSetDataClr
                .Visible = False
                .Left = .Left * (-1)
            End With
        End If


    End Sub

    ''' <summary>
    ''' Runs FrmID modally, then builds a new second block in bytSetUp_Update. Array assignment
    ''' copies the reference, so bytSetUp_Update2 and bytSetUp_Update first name the same edited
    ''' settings. The later ReDim of bytSetUp_Update gives that name a fresh array and leaves
    ''' bytSetUp_Update2 holding the settings. The form then closes into the password path of
    ''' FormClosing when the dialog succeeded.
    ''' </summary>
    Private Sub BtnSetPass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetPass.Click
        '//-------------------------------------------------------------------------------
        '//　パスワード設定
        '//　 パスワードIDの入力
        '//-------------------------------------------------------------------------------
        Dim bytCode As Byte


        SetUp_PW_Set.blnPwInOK = False
        SetUp_PW_Set.PassKey = &HFFFF

        Me.Enabled = False

        ReDim Me.bytSetUp_Update2(Me.bytSetUp_Update.Length - 1)
        Me.bytSetUp_Update2 = Me.bytSetUp_Update
        ' The extra-action buttons are hidden while the dialog is up and shown again after it
        ' closes.
        Call PrSubSetEtcBtn(False)
        FrmID.ShowDialog()
        Me.Enabled = True
        Call PrSubSetEtcBtn(True)
        FrmID.Dispose()

        SetUp_PW_Set.PassKey = 0

        If SetUp_PW_Set.blnPwInOK = True Then
            ' From here, bytSetUp holds the current second block from disk and bytSetUp_Update
            ' becomes the new one.
            Me.bytSetUp = PrFncReadSetupData(1)
            ReDim Me.bytSetUp_Update(Me.bytSetUp.Length - 1)
            Dim uintCode32 As UInteger
            ' The word at &H1F4, offset 500, is rebuilt so that, in the new block, word500 XOR
            ' word404 XOR word200 equals the same XOR in the old block. The random words at 404
            ' and 200 are XORed in after PrSubSetRandomVal runs.
            uintCode32 = BitConverter.ToUInt32(Me.bytSetUp, &H1F4)
            uintCode32 = uintCode32 Xor BitConverter.ToUInt32(Me.bytSetUp, 404)
            uintCode32 = uintCode32 Xor BitConverter.ToUInt32(Me.bytSetUp, 200)

            Call PrSubSetRandomVal(Me.bytSetUp_Update)
            Dim bytCodeArr(-1) As Byte
            uintCode32 = uintCode32 Xor BitConverter.ToUInt32(Me.bytSetUp_Update, 404)
            uintCode32 = uintCode32 Xor BitConverter.ToUInt32(Me.bytSetUp_Update, 200)

            bytCodeArr = BitConverter.GetBytes(uintCode32)
            Buffer.BlockCopy(bytCodeArr, 0, Me.bytSetUp_Update, &H1F4, 4)

            ' Bytes 504–507 are carried over unchanged from the old block, and bytes 0–3 are then
            ' set to the 32-bit value &H80.
            uintCode32 = BitConverter.ToUInt32(Me.bytSetUp, 504)
            bytCodeArr = BitConverter.GetBytes(uintCode32)
            Buffer.BlockCopy(bytCodeArr, 0, Me.bytSetUp_Update, 504, 4)

            uintCode32 = &H80
            bytCodeArr = BitConverter.GetBytes(uintCode32)
            Buffer.BlockCopy(bytCodeArr, 0, Me.bytSetUp_Update, 0, 4)

            ' Byte 25 gets PWOnOff XOR byte 20 XOR byte 21, so XORing it with those same two
            ' random bytes returns PWOnOff.
            bytCode = SetUp_PW_Set.PWOnOff
            bytCode = bytCode Xor Me.bytSetUp_Update(20)
            Me.bytSetUp_Update(25) = bytCode Xor Me.bytSetUp_Update(21)

            ' The four PWord bytes are stored only when PWOnOff is &H55. Each is XORed with two
            ' bytes of the random fill (302 and 21, 22 and 21, 110 and 21, 234 and 21) and written
            ' at 118, 219, 444 and 455.
            If SetUp_PW_Set.PWOnOff = &H55 Then
                bytCode = SetUp_PW_Set.PWord01
                bytCode = bytCode Xor Me.bytSetUp_Update(302)
                Me.bytSetUp_Update(118) = bytCode Xor Me.bytSetUp_Update(21)

                bytCode = SetUp_PW_Set.PWord02
                bytCode = bytCode Xor Me.bytSetUp_Update(22)
                Me.bytSetUp_Update(219) = bytCode Xor Me.bytSetUp_Update(21)

                bytCode = SetUp_PW_Set.PWord03
                bytCode = bytCode Xor Me.bytSetUp_Update(110)
                Me.bytSetUp_Update(444) = bytCode Xor Me.bytSetUp_Update(21)

                bytCode = SetUp_PW_Set.PWord04
                bytCode = bytCode Xor Me.bytSetUp_Update(234)
                Me.bytSetUp_Update(455) = bytCode Xor Me.bytSetUp_Update(21)
            End If
        End If

        ' If the dialog did not succeed, blnPwInOK is False and closing runs the normal settings
        ' save with the unchanged bytSetUp_Update.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Prepares a factory reset in bytSetUp_Update. The four flag bytes at 4–7 are set to &amp;H55,
    ''' bytes 404–450 are zeroed (including the oil counter and the value at 432), and the user
    ''' settings get fixed defaults. FormClosing, seeing DEF_UOF_PCINIT, also rewrites byte 25 of
    ''' the second block.
    ''' </summary>
    Private Sub BtnSetInit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetInit.Click
        '//-------------------------------------------------------------------------------
        '//　工場出荷時の設定に戻す
        '//-------------------------------------------------------------------------------
        Dim ii As Integer
        Me.bytSetUp_Update(DEF_UOF_PCDCLR) = &H55
        Me.bytSetUp_Update(DEF_UOF_PCSCHG) = &H55
        Me.bytSetUp_Update(DEF_UOF_PCPCHG) = &H55
        Me.bytSetUp_Update(DEF_UOF_PCINIT) = &H55

        For ii = DEF_UOF_OILODO To 450
            Me.bytSetUp_Update(ii) = 0
        Next

        ' In stored terms the defaults are shock 4 (0.4 G), volume 5, recording mode 1 (ノーマル),
        ' pulse 8 (オート) and continuous recording on.
        Me.bytSetUp_Update(DEF_UOF_CARPUL) = 8
        Me.bytSetUp_Update(DEF_UOF_SHKLEV) = 4
        Me.bytSetUp_Update(DEF_UOF_VOLSET) = 5
        Me.bytSetUp_Update(DEF_UOF_SRECON) = 1
        Me.bytSetUp_Update(DEF_UOF_RECMOD) = 1
        Me.bytSetUp_Update(DEF_UOF_SAFEST) = 0
        Me.bytSetUp_Update(DEF_UOF_SAFELV) = 1
        Me.bytSetUp_Update(DEF_UOF_ECOMOD) = 0
        Me.bytSetUp_Update(DEF_UOF_GPSANA) = 0

        Me.bytSetUp_Update(DEF_UOF_OILCHG) = 0
        Me.bytSetUp_Update(DEF_UOF_12TSET) = 0
        Me.bytSetUp_Update(DEF_UOF_LEDSET) = 0
        Me.bytSetUp_Update(DEF_UOF_ALLREC) = 1
        Me.bytSetUp_Update(DEF_UOF_CPULST) = 8
        Me.bytSetUp_Update(DEF_UOF_SPDALM) = 0

        ' FormClosing clears intDspAbort again if the user answers No or the write fails;
        ' intCloseNo 2 selects the reset prompt.
        intDspAbort = 2
        Me.intCloseNo = 2
        Me.Close()

    End Sub

    ''' <summary>
    ''' Setting DEF_UOF_PCDCLR lets FormClosing reach the prompt even when no setting changed,
    ''' because its scan returns early only when that flag is not &amp;H55.
    ''' </summary>
    Private Sub BtnSetDataClr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetDataClr.Click
        '//-------------------------------------------------------------------------------
        '//　録画データのみ消去
        '//-------------------------------------------------------------------------------
        Me.bytSetUp_Update(DEF_UOF_PCDCLR) = &H55
        intDspAbort = 1
        Me.intCloseNo = 1
        Me.Close()

    End Sub

    ''' <summary>
    ''' Public entry that flags a password clear and closes this form. In FormClosing, the byte-25
    ''' rewrite happens only with intCloseNo 3 and when the scan found no changed setting.
    ''' </summary>
    Public Sub PuSubSetPassNG_Clr()
        '//-------------------------------------------------------------------------------
        '//　パスワードＮＧサブ処理
        '//-------------------------------------------------------------------------------
        Me.bytSetUp_Update(DEF_UOF_PCDCLR) = &H55
        Me.bytSetUp_Update(DEF_UOF_PCPCHG) = &H55
        Me.intCloseNo = 3
        Me.Close()
        ' Mono ignores Close while another modal form (FrmID) is the active one; the closing, which
        ' asks and writes, then runs here. Where Close ran, the form is disposed.
        If Not Me.IsDisposed Then Me.OnFormClosing(New FormClosingEventArgs(CloseReason.UserClosing, False))
    End Sub

    ''' <summary>
    ''' Overwrites bytes 0–511 with values 0–255 from a new Random, so the array needs at least 512
    ''' elements. BtnSetPass_Click then sets the bytes it needs on top of this fill.
    ''' </summary>
    Private Sub PrSubSetRandomVal(ByRef pbytSet() As Byte)
        '//-------------------------------------------------------------------------------
        '//　アドレス0～511　ランダムな値の格納
        '//-------------------------------------------------------------------------------
        Dim ii As Integer


        Dim random As New Random()
        For ii = 0 To 511
            pbytSet(ii) = CByte(random.Next(256))
        Next ii


    End Sub

End Class
