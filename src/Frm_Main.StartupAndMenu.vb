' Runs the main form's startup checks, fills a six-slot thumbnail list with a scroll bar, and
' starts playback of a chosen recording. A one-shot status timer finds the SD drive and compares
' the card size with free space on the startup drive. It then checks the card data and an optional
' password, reads the system file and fills the list; most failures set intforcedTerm and close
' the form, while a password failure leaves it open. Radio buttons reload the list for the chosen
' button index, and the scroll handlers page through Sys.strAllTitle by counting down from UBound
' minus the bar value. Clicking a thumbnail either plays files that are already built or starts
' BgWorker1, whose DoWork builds video parts while ProgressChanged opens the first part on the UI
' thread and bumps Sys.MkAvi.intSaveNo, which DoWork then waits on.
Option Strict Off
Option Explicit On
Partial Public Class Frm_Main
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------------
    'スタートアップの表示処理
    '----------------------------------------------------------------------
    Private Sub Timer_Status_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_Status.Tick

        ' Result of the startup checks, using the codes listed further down; it stays 0 when every
        ' check passes and no password failure occurs.
        Dim intALLDataOK As Integer

        ' Passed to both PrFncIniChkSystem and PrFncIniChkSetupData in that order, so the system
        ' check runs before the setup-data check on the same key variable.
        Dim uintKey As UInteger

        ' Disabling the timer first makes this handler run once per enable, because the blocking
        ' work below would otherwise let further ticks queue up; only the SD retry path turns it
        ' back on.
        Timer_Status.Enabled = False
        '■起動時は以下を実行する

        '▼PictureBox群をカラーに戻す
        PrSubBtnImageChange(False)

        ' The handler runs on the UI thread and the following drive and file work blocks it, so
        ' Refresh forces the colour images and wait picture to paint before that work starts.
        Refresh()

        '▼データ読込終了のためPictureWaitを表示
        With PicWait
            .Left = CInt(Me.Width / 2 - PicWait.Width / 2)
            .Top = CInt(Me.Height / 3)
            .Visible = True
            .BringToFront()
        End With
        With SBLbl_Status
            .Text = "SDカードドライブ検索中..."
            .ForeColor = System.Drawing.Color.LimeGreen
        End With

        Refresh()

        ' When the drive check fails, a successful retry re-enables the timer so this whole
        ' sequence runs again on the next tick; a failed retry shuts down through the same exit
        ' path as the other fatal checks.
        If PrFncChkDrvTyp_Remv() = False Then

            If PrFncSearSD_Retry() = True Then

                Timer_Status.Enabled = True
                'False時の環境戻しは既にルーチン内で行っている
                Exit Sub
            Else

                PrSubSetControlForExit()

                With SBLbl_Status
                    .Text = Nothing
                    .ForeColor = System.Drawing.Color.Black
                End With

                ' intforcedTerm is set to 1 before Close on every fatal startup path, so close
                ' handling can tell a forced exit from a normal one.
                intforcedTerm = 1
                Me.Close()
                Exit Sub
            End If
        End If
        Dim intSdSize As Integer
        Dim intDrvFree As Integer

        ' Both figures come from PuFncGetDrvFree, with 1 for the SD root and 2 for the startup
        ' path, and are divided by 1024*1024 into the MB values shown in the message below.
        intSdSize = CInt(PuFncGetDrvFree(Sys.strRootDir, 1) / (1024 * 1024))
        intDrvFree = CInt(PuFncGetDrvFree(System.Windows.Forms.Application.StartupPath, 2) / (1024 * 1024))

        ' Startup goes on only if free space is strictly larger than the card size; for example, a
        ' 1900 MB card with 1900 MB free is refused, because the test is >=.
        If intSdSize >= intDrvFree Then
            MessageBox.Show("データを展開する為の空き容量が十分ではありません。" & vbCrLf & _
                            "ドライブ容量を空けるか、別ドライブからソフトを起動してください。" & vbCrLf & vbCrLf & _
                            "SDカード容量          : " & intSdSize & "MB" & vbCrLf & _
                            "ソフト起動ドライブ容量: " & intDrvFree & "MB", "ＰＣハードディスク容量確認!!", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            PrSubSetControlForExit()

            With SBLbl_Status
                .Text = Nothing
                .ForeColor = System.Drawing.Color.Black
            End With

            intforcedTerm = 1
            Me.Close()
            Exit Sub
        End If

        With SBLbl_Status
            .Text = "SDカード内データ照合中..."
            .ForeColor = System.Drawing.Color.LimeGreen
        End With

        PicWait.Visible = True
        Refresh()


        '▼処理結果　-1:終了処理が行われていない状態、またはデータクリア/出荷状態を検出
        '           -2:パスワード照合NG
        '           -3:パスワード入力中止
        intALLDataOK = 0

        ' Both checks must return True before the password step is reached; a failure in either
        ' gives -1 and hides the wait picture.
        If PrFncIniChkSystem(0, uintKey) = True Then '取得したかどうか

            If PrFncIniChkSetupData(0, uintKey) = True Then '全データを取得してきたかどうか

                PicWait.Visible = False

                With SBLbl_Status
                    .Text = Nothing
                    .ForeColor = System.Drawing.Color.Black
                End With

                ' The password dialog appears only when PWOnOff holds this exact value. blnPwInOK
                ' is cleared first, so closing the dialog without setting it counts as a failed
                ' entry.
                If SetUp_PW.PWOnOff = &H55 Then '&H55=85
                    SetUp_PW.blnPwInOK = False
                    intPWNGCnt = 0
                    ' A minimized parent is restored so the modal ID dialog can be seen.
                    If Me.WindowState = FormWindowState.Minimized Then
                        Me.WindowState = FormWindowState.Normal
                    End If

                    FrmID.ShowDialog()
                    FrmID.Dispose()

                    If SetUp_PW.blnPwInOK = False Then
                        intALLDataOK = -2
                        ' intPWNGCnt is reset to 0 before the dialog; a value of -1 afterwards
                        ' turns the failure into the cancel code -3.
                        If intPWNGCnt = -1 Then
                            intALLDataOK = -3
                        End If
                        PicWait.Visible = False
                    End If
                End If
            Else

                intALLDataOK = -1
                PicWait.Visible = False
            End If
        Else

            intALLDataOK = -1
            PicWait.Visible = False
        End If

        If intALLDataOK = -1 Then
            ' The same -1 code covers two cases, told apart only by intAllDataClear: 1 shows the
            ' data-clear notice, and any other value shows the repair steps.
            If intAllDataClear <> 1 Then
                MessageBox.Show("SDカード内のデータが正常に終了処理されていないことを　　　　　" & vbCrLf & _
                                "確認しました。" & vbCrLf & _
                                "解決方法を参照し、データの修復作業を行ってください。" & vbCrLf & vbCrLf & vbCrLf & _
                                "【解決方法】" & vbCrLf & _
                                "  ①ドライブレコーダーにSDカードを挿入し、起動してください。" & vbCrLf & _
                                "  ②自動的にデータの修復を開始します。" & vbCrLf & _
                                "  ③ドライブレコーダーより｢修復完了しました｣とアナウンスが" & vbCrLf & _
                                "  　流れます。" & vbCrLf & _
                                "  ④ドライブレコーダーの電源をOFFし、POWERランプのLEDが" & vbCrLf & _
                                "  　消灯していることを確認してからSDカードを取出してください。" & vbCrLf & _
                                "  ⑤ビューワソフトでの再生が可能になります。" & vbCrLf & vbCrLf, _
                             "再生できません", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else

                MessageBox.Show("録画データクリアまたは、出荷状態設定を検出しました。" & vbCrLf & _
                                "本体にSDカードを挿入し、起動すると自動的に設定変更を行います。", "データクリア設定検出", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            PrSubSetControlForExit()

            With SBLbl_Status
                .Text = Nothing
                .ForeColor = System.Drawing.Color.Black
            End With

            intforcedTerm = 1
            Me.Close()
            Exit Sub
        End If

        ' Password failure or cancel puts the controls into the exit state but neither closes the
        ' form nor sets intforcedTerm. Cancel (-3) shows no message, while a failed entry (-2)
        ' shows one.
        If intALLDataOK = -2 Or intALLDataOK = -3 Then

            If intALLDataOK = -2 Then
                MessageBox.Show("パスワード入力に失敗しました。" & vbCrLf & _
                                "パスワードを確認してください。", "パスワード照合NG", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            PrSubSetControlForExit()
            With SBLbl_Status
                .Text = Nothing
                .ForeColor = System.Drawing.Color.Black
            End With
            Exit Sub
        End If

        ' Timer_View is enabled only after every startup check has passed.
        Timer_View.Enabled = True

        With PicWait
            .Visible = True
            '▼コントロールの最前面へ移動
            .BringToFront()
        End With

        ' Reads the system file for index 0, the same index the first radio button passes in
        ' RadioButs_Click, so the startup list matches that button's list.
        Call PuSubReadSystemFile(0)

        ' intAllDataZero decides the mode: 0 builds the thumbnail list, and any other value shows
        ' only the radio buttons and config button, with no thumbnails and no scroll bar.
        If intAllDataZero = 0 Then
            RadioButton1.Visible = True
            RadioButton2.Visible = True
            RadioButton3.Visible = True
            Btn_Config.Visible = True
            Pnl_Menu.Left = 0
            With SBLbl_Status
                .Text = "データ読み込み中"
                .ForeColor = System.Drawing.Color.Blue
            End With


            VScrBar.Visible = False

            ' The menu panel is hidden and disabled while thumbnails load, so clicks cannot reach
            ' half-filled slots.
            Pnl_Menu.Enabled = False
            Pnl_Menu.Visible = False


            Dim i As Integer
            Dim intCount As Integer
            Dim strFile As String

            i = 0
            ' Walks from the highest index down to 0, so slot 0 shows the last array entry; with
            ' UBound 9, entries 9 to 4 fill slots 0 to 5.
            For intCount = UBound(Sys.structFileNo) To 0 Step -1

                ' The folder is the floored quotient of intStartNo by 100, and the file
                ' name is intStartNo Mod 100, its last two decimal digits.
                strFile = Sys.strRootDir & Int(Sys.structFileNo(intCount).intStartNo / 100) & "\" & (Sys.structFileNo(intCount).intStartNo Mod 100) & ".dat"
                ' Every entry gets its title, not only the first six, because the scroll handlers
                ' and the click handler later build jpg paths and array positions from
                ' Sys.strAllTitle.
                Sys.strAllTitle(intCount) = PuFncGetJpg(strFile)

                '１ページに６個表示する
                If i < 6 Then
                    ' The thumbnail is read from the ApTemp folder under strAppDir, named by the
                    ' title just returned, so PuFncGetJpg must have produced that jpg before this
                    ' line.
                    strFile = IO.Path.Combine(Sys.strAppDir, "ApTemp", Sys.strAllTitle(intCount) & ".jpg")
                    Me.Labels(i).Text = PrFncGetDate(Sys.strAllTitle(intCount))

                    With PictBoxs(i)
                        .Image = Image.FromFile(strFile)
                        .SizeMode = PictureBoxSizeMode.StretchImage
                    End With
                    i += 1
                ElseIf i = 6 Then '1ページの場合を除く
                    i += 1
                End If
                strFile = Nothing
                ' DoEvents lets the form repaint and handle queued messages between files during a
                ' long card scan.
                My.Application.DoEvents()
            Next

            PrSubBtnImageChange(True)

            PicWait.Visible = False
            Pnl_Menu.Visible = True
            Pnl_Menu.Enabled = True

            '１ページ７枚以下の場合はScrollBarを表示しない
            If UBound(Sys.structFileNo) < 6 Then
                VScrBar.Visible = False
                VScrBar.Value = 0
            Else
                VScrBar.LargeChange = 6  '5にすると移動は５コマずつ
                VScrBar.Maximum = UBound(Sys.structFileNo)
                VScrBar.Value = 0
                VScrBar.Visible = True
            End If
            Btn_MkJpg.Visible = False

            With BtnMkData
                .ImageKey = "csv.png"
                .Visible = True
                '▼ボタンにフォーカスを設定する（マウスオーバー時に陰影を表示するため）
                .Focus()
            End With

        Else
            RadioButton1.Visible = True
            RadioButton2.Visible = True
            RadioButton3.Visible = True
            Btn_Config.Visible = True
            Btn_Config.Select()
            Pnl_Menu.Left = 0

            VScrBar.Visible = False


            Pnl_Menu.Visible = True

            PrSubBtnImageChange(True)
            PicWait.Visible = False
        End If

        With SBLbl_Status
            .ForeColor = System.Drawing.Color.WhiteSmoke
            .Text = "停止中"
        End With

        intfrmMainStatus = 0
    End Sub
    '***********************************************************************
    '■PictureBoxのクリック処理
    '***********************************************************************
    Private Sub PictBoxs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim i As Integer

        ' lngDevTime is reset on every click, so it stays 0 unless Sys.structEncTime supplies a
        ' value for the chosen entry.
        Sys.MkAvi.lngDevTime = 0

        For i = 0 To PictBoxs.Length - 1
            If PictBoxs(i).Equals(sender) Then
                ' Only slots whose date label has text react; in VB, comparing a string with
                ' Nothing treats Nothing as an empty string, so cleared or empty slots are
                ' ignored.
                If Labels(i).Text <> Nothing Then
                    ' Clamping keeps the index below within the array when the bar value has run
                    ' past UBound.
                    If VScrBar.Value > UBound(Sys.structFileNo) Then
                        VScrBar.Value = UBound(Sys.structFileNo)
                    End If

                    ' This mirrors the scroll mapping, where slot i shows entry UBound - Value -
                    ' i; for example, UBound 9, Value 2 and slot 1 select entry 6.
                    Sys.MkAvi.intArrayNo = UBound(Sys.structFileNo) - VScrBar.Value - i

                    '▼メニューパネルを表示しない
                    Pnl_Menu.Left = -Pnl_Menu.Width

                    ' Moving the menu panel off screen also acts as a flag: RadioButs_Click exits
                    ' while Pnl_Menu.Left equals -Pnl_Menu.Width.
                    With BtnMkData
                        .ImageKey = "avi_out.png"
                        .Visible = False
                    End With

                    Me.Btn_MkJpg.Visible = False

                    ' The view panel starts at a fixed 640 by 480 at (12, 6) and grows to the
                    ' whole form later only when the window is maximized.
                    With Pnl_View
                        .Width = 640
                        .Height = 480
                        .Left = 12
                        .Top = 6
                    End With

                    With PicWait
                        .Left = CInt(Me.Width / 2 - PicWait.Width / 2)
                        .Top = CInt(Me.Height / 3)
                        .Visible = True
                        .BringToFront()
                    End With

                    Refresh()

                    ' An intMkComp of 0 for this entry means the files must be built in the
                    ' background. Any other value loads the existing part-0 files directly and
                    ' plays them without the worker.
                    If Sys.intMkComp(Sys.MkAvi.intArrayNo) = 0 Then

                        Btn_Stop.ImageKey = "Return30.png"
                        SBLbl_Status.ForeColor = System.Drawing.Color.Red

                        ' Cancellation and progress must be enabled before RunWorkerAsync, because
                        ' DoWork polls CancellationPending and ProgressChanged opens the first
                        ' movie.
                        With BgWorker1
                            'キャンセルを許可する
                            .WorkerSupportsCancellation = True
                            .WorkerReportsProgress = True
                            .RunWorkerAsync()
                        End With
                    Else

                        ' DbDurat and intTotalTime are reset the same way DoWork resets them, so
                        ' durations left over from an earlier recording do not carry into this
                        ' one.
                        ReDim DbDurat(0)
                        DbDurat(0) = 0
                        intTotalTime = 0
                        '▼初期化
                        intSlwMtnStat = 0 '0.8.10.0 2009/02/20 Change

                        ReDim JpgComm(0)

                        ' Every file for this entry sits in SdTemp under strAppDir, in a folder
                        ' named by the title, and this path is reused for the bas, dat, js, html
                        ' and avi files below.
                        Sys.MkAvi.strSavePath = Sys.strAppDir & "SdTemp\" & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "\"
                        PuSubReadSubData(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_0.bas")
                        PuSubGetJpgComment(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_0.dat")
                        PrSubMkGmapJs(Sys.MkAvi.strSavePath & "isfv.js")
                        PrSubMkGmapHtml(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "__0.html")
                        If Sys.structEncTime Is Nothing = False Then
                            Sys.MkAvi.lngDevTime = Sys.structEncTime(Sys.MkAvi.intArrayNo).lngDevTim
                        End If

                        ' intSaveNo is taken from the stored part count for this entry rather than
                        ' counted up, since no background build runs on this path.
                        Sys.MkAvi.intSaveNo = Sys.intMkSaveNo(Sys.MkAvi.intArrayNo)

                        ' The old graph is destroyed before the part-0 avi is opened, and
                        ' PrFncTotalTime(0) is computed first with mstrFileName at 0.
                        DestroyGraph()
                        mstrFileName = 0
                        intTotalTime = PrFncTotalTime(0)

                        CreateGraphFromFile(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_0.avi", mGrp)

                        ' When maximized, the view fills the form except for 76 pixels at the
                        ' bottom and keeps the video aspect ratio.
                        If Me.WindowState = FormWindowState.Maximized Then
                            SetAdjustType(DirectShowUtility.FilterGraphManager.AdjustTypeValue.KeepAspectRate)

                            With Pnl_View
                                .Left = 0
                                .Top = 0
                                .Width = Me.Width
                                .Height = Me.Height - 76
                            End With
                        End If

                        PicWait.Visible = False
                        '▼最初から再生して終わり
                        mstrNextFileName = mstrFileName
                        ' Sets the same graph state value that ProgressChanged sets after it opens
                        ' a movie.
                        mintGraphState = 1
                    End If
                End If
                Exit For
            End If
        Next
        'i = 0　0から始まるので７個目の場合は６になる
        If i >= PictBoxs.Length Then
            i = -1
        End If
    End Sub

    '***********************************************************************
    '■フォルダ選択処理
    '   各章データフォルダをソートし一覧の表示を行う
    '***********************************************************************
    Private Sub RadioButs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim intCount As Integer
        Dim intIdx As Integer '0.8.12.0 2009/04/14 Add
        Dim strFile As String

        ' While the menu is off screen (playback is showing), radio clicks are ignored.
        If Pnl_Menu.Left = -Pnl_Menu.Width Then Exit Sub

        ' The data button image changes for the reload and is set back to csv.png at the end,
        ' including when the loop exits early.
        Me.BtnMkData.ImageKey = "csv30.png"

        For intIdx = 0 To RadioButs.Length - 1

            If RadioButs(intIdx).Equals(sender) Then
                '▼データ読込終了のためPictureWaitを表示
                With PicWait
                    .Left = CInt(Me.Width / 2 - PicWait.Width / 2)
                    .Top = CInt(Me.Height / 3)
                    .Visible = True
                    '▼コントロールの最前面へ移動
                    .BringToFront()
                End With

                ' All six slots are cleared and their images disposed first; Image.FromFile keeps
                ' the file locked until disposal, and leftover slots would otherwise show old
                ' entries.
                For intCount = 0 To 5

                    Labels(intCount).Text = Nothing

                    With PictBoxs(intCount)
                        If .Image Is Nothing = False Then
                            .Image.Dispose()
                            .Image = Nothing
                        End If
                    End With
                Next

                With SBLbl_Status
                    .Text = "データ読み込み中"
                    .ForeColor = System.Drawing.Color.Blue
                End With


                VScrBar.Visible = False
                Pnl_Menu.Enabled = False

                Refresh()

                Pnl_Menu.Visible = False

                ' The radio button's index picks the data passed to PuSubReadSystemFile and,
                ' below, which number field and which jpg function are used.
                Call PuSubReadSystemFile(intIdx)

                ' With no chapters the menu is restored and Exit For leaves the button search, so
                ' the list stays empty and no scroll bar is shown.
                If Sys.intCountChapter = 0 Then
                    Pnl_Menu.Visible = True
                    Pnl_Menu.Enabled = True
                    PicWait.Visible = False
                    With SBLbl_Status
                        .ForeColor = System.Drawing.Color.WhiteSmoke
                        .Text = "停止中"
                    End With
                    Exit For
                End If

                i = 0

                'SDカードに記録されたデータと合わせるため、上から下
                For intCount = UBound(Sys.structFileNo) To 0 Step -1

                    '▼ルートディレクトリ
                    strFile = Sys.strRootDir

                    '　保存時は、bioscop_2.pとするが返される値は　bioscop_02.pとなっている
                    '▼カラデータをイメージ化して表示　1ページに最大6個
                    If intIdx = 0 Then
                        ' Index 0 builds the dat path from intStartNo; the folder is the floored
                        ' quotient by 100 and the file is the remainder, so 1234 gives folder 12
                        ' and 34.dat. Without zero padding, 1205 gives 12\5.dat.
                        strFile = Sys.strRootDir & Int(Sys.structFileNo(intCount).intStartNo / 100) & "\" & (Sys.structFileNo(intCount).intStartNo Mod 100) & ".dat"
                        Sys.strAllTitle(intCount) = PuFncGetJpg(strFile)
                    Else
                        ' Other indexes use intEvtNo with the same folder and file split, and read
                        ' titles with PuFncGetJpg_Trg, which also receives the array position.
                        strFile = Sys.strRootDir & Int(Sys.structFileNo(intCount).intEvtNo / 100) & "\" & (Sys.structFileNo(intCount).intEvtNo Mod 100) & ".dat"
                        Sys.strAllTitle(intCount) = PuFncGetJpg_Trg(strFile, intCount)
                    End If

                    '１ページに６個表示する
                    If i < 6 Then
                        strFile = IO.Path.Combine(Sys.strAppDir, "ApTemp", Sys.strAllTitle(intCount) & ".jpg")
                        Me.Labels(i).Text = PrFncGetDate(Sys.strAllTitle(intCount))

                        With PictBoxs(i)
                            .Image = Image.FromFile(strFile)
                            .SizeMode = PictureBoxSizeMode.StretchImage
                        End With
                        i += 1
                    ElseIf i = 6 Then '1ページの場合を除く
                        i += 1
                    End If
                    strFile = Nothing
                    '▼表示を毎回更新する
                    My.Application.DoEvents()
                Next

                PicWait.Visible = False
                Pnl_Menu.Visible = True

                '１ページ７枚以下の場合はScrollBarを表示しない
                If UBound(Sys.structFileNo) < 6 Then
                    VScrBar.Visible = False
                    VScrBar.Value = 0
                Else
                    VScrBar.LargeChange = 6
                    VScrBar.Maximum = UBound(Sys.structFileNo)
                    VScrBar.Value = 0
                    VScrBar.Visible = True
                End If
                With SBLbl_Status
                    .ForeColor = System.Drawing.Color.WhiteSmoke
                    .Text = "停止中"
                End With

                Pnl_Menu.Enabled = True
                ' Focus moves to Panel_Control, and the forward and back button images depend on
                ' whether index 0 was chosen.
                Panel_Control.Focus()

                If intIdx = 0 Then
                    Btn_Fore.ImageKey = "Forw_ch.png"
                    Btn_Back.ImageKey = "Back_ch.png"
                Else
                    Btn_Fore.ImageKey = "Forw_ch30.png"
                    Btn_Back.ImageKey = "Back_ch30.png"
                End If
            End If
        Next

        BtnMkData.ImageKey = "csv.png"
    End Sub

    '***********************************************************************
    '■スクロールバーの処理（スクロール）
    '***********************************************************************
    Private Sub VScrBar_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrBar.Scroll
        Dim i As Integer
        Dim j As Integer
        Dim strFile As String

        ' A value past UBound is clamped and the handler exits; assigning Value raises
        ' ValueChanged, which then redraws with the clamped value.
        If VScrBar.Value > UBound(Sys.structFileNo) Then
            VScrBar.Value = UBound(Sys.structFileNo)
            Exit Sub
        End If

        ' j is the entry shown in slot 0 and falls by one per slot. With UBound 9 and Value 6,
        ' slots 0 to 3 show entries 3 to 0 and slots 4 and 5 are cleared.
        j = CInt(UBound(Sys.structFileNo) - VScrBar.Value) '0.8.6.0 2008/12/15 Change Sys.intCntChapterからUBound(Sys.structFileNo)へ変更

        For i = 0 To 5
            If j < 0 Then
                Labels(i).Text = Nothing

                With PictBoxs(i)
                    ' Slots past entry 0 have their image disposed and removed, so the file is
                    ' released and the slot's empty label blocks clicks.
                    If .Image Is Nothing = False Then
                        .Image.Dispose()
                        .Image = Nothing
                    End If
                End With
            Else
                strFile = IO.Path.Combine(Sys.strAppDir, "ApTemp", Sys.strAllTitle(j) & ".jpg")
                Me.Labels(i).Text = PrFncGetDate(Sys.strAllTitle(j))

                With PictBoxs(i)
                    ' The previous image is disposed before it is replaced, which releases the jpg
                    ' file that Image.FromFile had kept open.
                    If .Image Is Nothing = False Then
                        .Image.Dispose()
                    End If

                    .Image = Image.FromFile(strFile)
                    .SizeMode = PictureBoxSizeMode.StretchImage
                End With
                j -= 1
            End If
        Next
    End Sub

    '***********************************************************************
    '■スクロールバーの処理（一番上/下までスクロール）
    '***********************************************************************
    Private Sub VScrBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrBar.ValueChanged
        Dim i As Integer
        Dim j As Integer
        Dim strFile As String

        If VScrBar.Value > UBound(Sys.structFileNo) Then
            VScrBar.Value = UBound(Sys.structFileNo)
            Exit Sub
        End If

        j = CInt(UBound(Sys.structFileNo) - VScrBar.Value) '0.8.6.0 2008/12/15 Change Sys.intCntChapterからUBound(Sys.structFileNo)へ変更

        For i = 0 To 5
            If j < 0 Then
                Labels(i).Text = Nothing

                With PictBoxs(i)
                    If .Image Is Nothing = False Then
                        .Image.Dispose()
                        .Image = Nothing
                    End If
                End With
            Else
                strFile = IO.Path.Combine(Sys.strAppDir, "ApTemp", Sys.strAllTitle(j) & ".jpg")
                Me.Labels(i).Text = PrFncGetDate(Sys.strAllTitle(j))

                With PictBoxs(i)
                    If .Image Is Nothing = False Then
                        .Image.Dispose()
                    End If

                    .Image = Image.FromFile(strFile)
                    .SizeMode = PictureBoxSizeMode.StretchImage
                End With
                j -= 1
            End If
        Next
    End Sub

    '***********************************************************************
    '■１分割AVI作成処理
    '   データ作成例：AVI 全長 = 0.102 sec
    '                 AVI 1 sec = 12.988 frames
    '               : 102 % 1000 = 102 frames
    '            => AVI 102 frames = 1.008 sec
    '               AVI 全長 - AVI 102 fames = Movieにコピーする位置
    '***********************************************************************
    Private Sub BgWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BgWorker1.DoWork

        Dim BgWork As System.ComponentModel.BackgroundWorker
        '非同期操作を実装するオブジェクト

        '▼イベントを発生させるオブジェクト
        BgWork = CType(sender, System.ComponentModel.BackgroundWorker)

        '▼操作を開始します.
        'SDデータ（pのみ）作成処理用

        '▼保存するデータはすべてイベントデータ（ｐ）を原画像とする
        '▼根拠は描画ではなく、再生することを前提とするため
        '▼DoWorkを開始する前にインスタンス化する必要がある
        '▼インデックスデータをデータ化して保存（０固定ぽい）PuSubMkAvi内数箇所設定。
        '▼読込処理に多分不具合、サイズが超えると意味がおかしくなっているのか、続きを読む段階でEOFを読んでいる
        ReDim DbDurat(0)
        ' DbDurat and intTotalTime start from zero before PuSubMkAvi_ini prepares the selected
        ' entry.
        DbDurat(0) = 0

        intTotalTime = 0

        PuSubMkAvi_ini(Sys.MkAvi.intArrayNo)

        '▼枚数を確認してから動作する必要がある
        '　06_2.pや07_2.pが存在するため２枚目以降を表示する場合が存在する
        '**********************************************************************************
        PuSubMkAvi(Sys.MkAvi.intArrayNo)

        ' These reads use the current intSaveNo to pick the part files, and they run on the worker
        ' thread before any progress is reported.
        PuSubGetJpgComment(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & Sys.MkAvi.intSaveNo & ".dat")
        PuSubReadSubData(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & Sys.MkAvi.intSaveNo & ".bas")
        PrSubMkGmapJs(Sys.MkAvi.strSavePath & "isfv.js")
        PrSubMkGmapHtml(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & Sys.MkAvi.intSaveNo & ".html")
        If Sys.structEncTime Is Nothing = False Then
            Sys.MkAvi.lngDevTime = Sys.structEncTime(Sys.MkAvi.intArrayNo).lngDevTim
        End If

        Dim strHtml As String '0.8.14.2 2009/06/19 Add
        Dim fi As System.IO.FileInfo
        Dim lngHtmlLength As Long
        Dim waitTime As Integer
        strHtml = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & Sys.MkAvi.intSaveNo & ".html"
        gblnWLine = True
        fi = New System.IO.FileInfo(strHtml)
        lngHtmlLength = fi.Length
        ' The wait grows with the html size by 800 ms per started 5120 bytes; a 12,000-byte file
        ' gives 12000 \ 5120 = 2, plus 1 = 3, so 2400 ms.
        waitTime = (lngHtmlLength \ 5120) + 1
        System.Threading.Thread.Sleep(waitTime * 800)

        '▼ディレイタイムはいらない
        '****************************************************

        'BG待機
        BgWork.ReportProgress(10)
        ' ReportProgress(10) posts the event to the UI thread, where ProgressChanged opens the
        ' movie for the current intSaveNo and then increments it. The value 55 falls outside every
        ' range the handler tests, so the handler does nothing for it.
        System.Threading.Thread.Sleep(10)
        '0.8.6.15 2008/12/16 Add
        BgWork.ReportProgress(55) '100ms時間が飛ぶことへの対処

        ' Because ReportProgress(10) is handled later on the UI thread, this loop waits in
        ' 2-second steps until ProgressChanged has raised intSaveNo to at least 1. Cancellation is
        ' checked on each pass and reports 80 before setting e.Cancel.
        Do
            If Sys.MkAvi.intSaveNo >= 1 Then
                Exit Do
            End If

            '保留中のキャンセル要求があないかどうか.
            If BgWork.CancellationPending Then
                BgWork.ReportProgress(80)
                'キャンセルされたときは e.Cancel に true を設定する.
                e.Cancel = True
                Exit Sub
            End If

            System.Threading.Thread.Sleep(2000)
        Loop

        ' If the entry is not yet complete, PuSubMkAvi is called again after each 400 ms wait, and
        ' intSaveNo counts up until intMkComp for the entry becomes 1. If it is already complete,
        ' intSaveNo is decremented once.
        If Sys.intMkComp(Sys.MkAvi.intArrayNo) <> 1 Then

            Do
                '保留中のキャンセル要求があないかどうか.
                '******************************************************************
                If BgWork.CancellationPending Then
                    ' This cancel check runs before each build call, so a cancel is noticed at
                    ' most one PuSubMkAvi call after it is requested.
                    BgWork.ReportProgress(80)
                    'キャンセルされたときは e.Cancel に true を設定する.
                    e.Cancel = True
                    Exit Sub
                End If
                '******************************************************************

                PuSubMkAvi(Sys.MkAvi.intArrayNo)

                If Sys.intMkComp(Sys.MkAvi.intArrayNo) = 1 Then
                    Exit Do
                End If

                Sys.MkAvi.intSaveNo += 1
                System.Threading.Thread.Sleep(400)
            Loop
        Else
            Sys.MkAvi.intSaveNo -= 1
        End If

        'BG完了
        BgWork.ReportProgress(100)
    End Sub

    '***********************************************************************
    '■１分割AVI作成処理の進捗通知
    '***********************************************************************
    Private Sub BgWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BgWorker1.ProgressChanged

        ' Of the values DoWork reports, only 10 falls in this range, so the movie is opened once
        ' per worker run, on the UI thread where the graph and panels can be touched.
        If 10 <= e.ProgressPercentage And e.ProgressPercentage <= 50 Then

            mintGraphState = 1

            mstrFileName = 0

            intTotalTime = PrFncTotalTime(0)

            Dim strMovie As String

            strMovie = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & Sys.MkAvi.intSaveNo & ".avi"

            CreateGraphFromFile(strMovie, mGrp)

            If Me.WindowState = FormWindowState.Maximized Then
                SetAdjustType(DirectShowUtility.FilterGraphManager.AdjustTypeValue.KeepAspectRate)

                With Pnl_View
                    .Left = 0
                    .Top = 0
                    .Width = Me.Width
                    .Height = Me.Height - 76
                End With
            End If

            ' This increment is what ends DoWork's wait loop, and it also moves intSaveNo past the
            ' part just opened.
            Sys.MkAvi.intSaveNo += 1


            PicWait.Visible = False
            ' The return image replaces the one set when the worker started, and the wait picture
            ' is hidden, once the first part is playing.
            Btn_Stop.ImageKey = "Return.png"
        ElseIf e.ProgressPercentage = 80 Then

            ' Cancel (80) and completion (100) both set the status label colour back to
            ' WhiteSmoke, undoing the red set when the worker started.
            SBLbl_Status.ForeColor = System.Drawing.Color.WhiteSmoke

        ElseIf e.ProgressPercentage = 100 Then

            SBLbl_Status.ForeColor = System.Drawing.Color.WhiteSmoke

        End If
    End Sub

    '***********************************************************************
    '■BackgroundWorker終了処理
    '***********************************************************************
    Private Sub BgWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BgWorker1.RunWorkerCompleted
        Debug.Print("BG終了！！")
        ' e.Error is set when DoWork throws; the wait picture is hidden and the exception message
        ' is shown, while cancel and normal ends need no action here.
        If e.Error IsNot Nothing Then
            PicWait.Visible = False
            SBLbl_Status.ForeColor = System.Drawing.Color.WhiteSmoke
            MessageBox.Show("データを作成できません。" & vbCrLf & e.Error.Message)
        End If
    End Sub
End Class
