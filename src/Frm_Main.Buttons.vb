' Drives a viewer form that plays recorded AVI clips through two DirectShow graph managers, mGrp
' and mGrp2, where mintGraphState picks the active one (1 means mGrp, any other value means mGrp2)
' and every playback handler acts only on that one. Most buttons use an image key ending in
' "30.png" to mark a disabled state and exit at once when they see it. Most playback handlers also
' run only while Pnl_Menu is pushed fully off the left edge (Left equals -Width), which is the
' viewing mode; Btn_Menu brings the menu back by setting Left to 0. Slow motion is tracked in
' intSlwMtnStat (0 normal, 1 forward, 2 back), and the graph, track bar and PicGraph click
' handlers keep the playback position and fltDrawCnt in step.
Imports DirectShowUtility
Imports iSafeView.mdlAvi
Imports iSafeView.mdlFileCtrl

Partial Public Class Frm_Main
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------------------
    '   終了
    '----------------------------------------------------------------
    Private Sub Frm_Main_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Both graphs are destroyed before DestroyGraph runs and before the references are
        ' cleared, so no playback is left holding the view panel while the form shuts down.
        mGrp.Destroy()
        mGrp2.Destroy()
        Call DestroyGraph()
        mGrp = Nothing
        mGrp2 = Nothing

        Pnl_Menu.Visible = False

        ' Each of the six picture boxes has its image disposed, which releases the bitmap
        ' resources instead of leaving them to garbage collection.
        For ii As Integer = 0 To 5
            With PictBoxs(ii)
                If .Image Is Nothing Then
                Else
                    .Image.Dispose()
                    .Image = Nothing
                End If
            End With
        Next


        Try
            Dim strDelFile As String
            ' Each Dir call restarts the search with the pattern and returns the first match, so
            ' deleting that match and asking again walks through every ApTemp\0000*.jpg file until
            ' Dir returns an empty string.
            Do
                strDelFile = Dir(Sys.strAppDir & "ApTemp\0000*.jpg")
                If strDelFile = "" Then Exit Do
                My.Computer.FileSystem.DeleteFile(Sys.strAppDir & "ApTemp\" & strDelFile)
            Loop
            ' This Try covers the jpg loop and both folder clean-ups, so a failure in any step
            ' skips the steps after it.
            PuSubDlDir(Sys.strAppDir & "SdTemp\")
            PuSubDlDir(Sys.strAppDir & "ApTemp\")
        Catch ex As Exception
            Trace.WriteLine("Folder Del error!!")
        End Try

        ' SDカードのイジェクト
        Try
            ' The first two characters of the root path give the drive name, e.g. "E:\..." becomes
            ' "E:". A failure is only traced so closing still completes.
            Eject(Sys.strRootDir.Substring(0, 2))
        Catch ex As Exception
            Trace.WriteLine("SD Eject error!!")
        End Try

    End Sub

    '----------------------------------------------------------------
    '   ウィンドウ移動時の処理
    '----------------------------------------------------------------
    Private Sub Frm_Main_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move

        ' When the active graph is stopped, StopWhenReady cues it again so the stopped frame is
        ' drawn at the window's new position.
        If mintGraphState = 1 Then
            With mGrp
                If .State = FilterGraphManager.GraphState.Stop Then
                    .StopWhenReady()
                End If
            End With
        Else
            With mGrp2
                If .State = FilterGraphManager.GraphState.Stop Then
                    .StopWhenReady()
                End If
            End With
        End If

    End Sub

    '----------------------------------------------------------------
    '   ウィンドウサイズ変更時の処理
    '----------------------------------------------------------------
    Private Sub Frm_Main_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Maximized gives the video the whole form (height less 76 pixels) with aspect ratio kept
        ' and hides the side panels and browser; Normal puts back the 640x480 view; Minimized
        ' changes nothing.
        Select Case WindowState
            Case FormWindowState.Maximized     ' 最大化の時

                Me.PicGmpClose.Visible = False

                ' 読込中の再描画
                Call SetAdjustType(FilterGraphManager.AdjustTypeValue.KeepAspectRate)
                With Pnl_View
                    .Left = 0
                    .Top = 0
                    .Width = Me.Width
                    .Height = Me.Height - 76
                End With

                Me.PnlDsp.Visible = False
                Me.PicGraph.Visible = False
                Me.WebBrowser1.Visible = False
                Me.WebBrowser1.Stop()

            Case FormWindowState.Minimized     ' 最小化の時

            Case FormWindowState.Normal     ' 標準の時

                ' フォーム表示中の再描画

                Me.Enabled = False      '       写真が描画領域に残ってしまうため、再描画中、formを無効化する
                ' The fixed 640x480 layout is restored only in viewing mode; with the menu shown,
                ' Pnl_View keeps the size Btn_Menu gave it.
                If Pnl_Menu.Left = -Pnl_Menu.Width Then
                    ' 読込中の再描画
                    Call SetAdjustType(FilterGraphManager.AdjustTypeValue.OriginalSize)
                    With Pnl_View
                        .Width = 640
                        .Height = 480
                        .Left = 12
                        .Top = 6
                    End With
                End If

                Me.PnlDsp.Visible = True
                Me.PicGraph.Visible = True
                ' The map close picture reappears only when intfrmMainStatus is zero or more and
                ' the menu is hidden; otherwise its visibility is left as it was.
                If intfrmMainStatus >= 0 Then
                    If Pnl_Menu.Left = -Pnl_Menu.Width Then
                        Me.PicGmpClose.Visible = True
                    End If
                End If
                Me.WebBrowser1.Visible = True
                Me.WebBrowser1.Refresh()

                Me.CenterToScreen()

                ' The form is enabled again only after CenterToScreen, so the whole redraw takes
                ' place while input is blocked.
                Me.Enabled = True
        End Select

    End Sub

    '----------------------------------------------------------------
    '   マウスホイール処理
    '----------------------------------------------------------------
    Private Sub Frm_Main_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        ' 画面のスクロール

        If Pnl_Menu.Left = -Pnl_Menu.Width Then Exit Sub

        ' The wheel scrolls the menu's scroll bar 6 units per event: down moves toward Maximum -
        ' 5, up toward Minimum. E.g. with Value 40 and Maximum 50 the limit is 45, so 40 + 6 = 46
        ' is clamped to 45. This runs only while the menu is shown.
        With VScrBar
            If .Visible = True Then
                If e.Delta < 0 Then
                    If .Value + 6 <= .Maximum - 5 Then
                        .Value += 6
                    Else
                        .Value = .Maximum - 5
                    End If
                Else
                    If .Value - 6 >= .Minimum Then
                        .Value -= 6
                    Else
                        .Value = .Minimum
                    End If
                End If
            End If
        End With

    End Sub

    '----------------------------------------------------------------
    '   config
    '----------------------------------------------------------------
    Private Sub Btn_Config_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Config.Click

        Dim ii As Integer

        ' intDspAbort is cleared before the dialog, so any nonzero value after it can only have
        ' been set while the dialog ran.
        intDspAbort = 0

        FrmConfig.ShowDialog()   'Frmconfigがダイアログで面セット。ここで編集

        ' Disposing the default FrmConfig instance means the next ShowDialog gets a new form built
        ' from scratch.
        FrmConfig.Dispose()

        If intDspAbort = 0 Then
            RadioButton1.Select()       ' フォーカスを本体車両に移す
        Else
            ' On abort the view timer is stopped and the six labels, thumbnails and status text
            ' are cleared, so no part of the cancelled load stays on screen.
            Timer_View.Enabled = False
            ' プログレスバー、キャンセルボタン、再生ボタンを非表示にする。

            Call PrSubSetControlForExit()

            BtnMkData.Visible = False
            For ii = 0 To 5
                Labels(ii).Text = Nothing
                With PictBoxs(ii)
                    If .Image Is Nothing Then
                    Else
                        .Image.Dispose()
                        .Image = Nothing
                    End If
                End With
            Next
            With SBLbl_Status
                .Text = Nothing
                .ForeColor = Color.Black
            End With
        End If
    End Sub

    '----------------------------------------------------------------
    '   プレゼンテーションへ移行
    '----------------------------------------------------------------
    Private Sub Btn_Switch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Switch.Click

    End Sub

    '----------------------------------------------------------------
    '   再生
    '----------------------------------------------------------------
    Private Sub Btn_Play_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Play.Click

        ' "Pause.png" on the button means a clip is playing, so a click pauses it; any other
        ' enabled key means paused or stopped, so a click plays.
        If Btn_Play.ImageKey = "Play30.png" Then Exit Sub

        If Pnl_Menu.Left <> -Pnl_Menu.Width Then Exit Sub

        If Btn_Play.ImageKey = "Pause.png" Then
            ' 再生中 --> 停止
            If mintGraphState = 1 Then
                mGrp.Pause()
            Else
                mGrp2.Pause()
            End If
            ' Once paused, the AVI and JPEG export buttons are shown and both slow-motion buttons
            ' are disabled, so exports are offered only on a paused frame.
            Btn_Play.ImageKey = "Play.png"
            With BtnMkData
                .ImageKey = "avi_out.png"
                .Visible = True
            End With
            Btn_MkJpg.Visible = True
            Btn_BSlw.ImageKey = "BkSlow30.png"
            Btn_FSlw.ImageKey = "FwSlow30.png"
            intSlwMtnStat = 0

        Else
            '停止中 --> 再生
            If mintGraphState = 1 Then
                ' The rate is set back to 1 before Play, so a rate left over from slow motion does
                ' not carry into normal playback.
                mGrp.IMediaSeeking.SetRate(1)
                mGrp.Play()
            Else
                mGrp2.IMediaSeeking.SetRate(1)
                mGrp2.Play()
            End If
            Btn_Play.ImageKey = "Pause.png"
            With BtnMkData
                .ImageKey = "avi_out.png"
                .Visible = False
            End With

            Btn_MkJpg.Visible = False
            Btn_BSlw.ImageKey = "BkSlow.png"
            Btn_FSlw.ImageKey = "FwSlow.png"
            intSlwMtnStat = 0
        End If
        Panel_Control.Focus()


    End Sub

    '----------------------------------------------------------------
    '   停止⇔画面端に戻る
    '----------------------------------------------------------------
    Private Sub Btn_Stop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Stop.Click

        ' Returns to the first clip: the active graph is torn down, mGrp is made active again and
        ' file number "0" is reloaded with its comments, sub data, map page and total time.
        If Btn_Stop.ImageKey = "Return30.png" Then Exit Sub
        If Pnl_Menu.Left <> -Pnl_Menu.Width Then Exit Sub
        Btn_Play.ImageKey = "Play.png"
        WebBrowser1.Stop()
        With BtnMkData
            .ImageKey = "avi_out.png"
            .Visible = False
        End With

        Btn_MkJpg.Visible = False

        Call PrSubBtnImageChange(False)
        Me.Refresh()
        If mintGraphState = 1 Then
            mGrp.Stop()
            ' Pnl_View is disabled while the graph is destroyed and enabled again afterwards.
            Pnl_View.Enabled = False
            mGrp.Destroy()
            Pnl_View.Enabled = True
        Else
            mGrp2.Stop()
            Pnl_View.Enabled = False
            mGrp2.Destroy()
            Pnl_View.Enabled = True
        End If
        mintGraphState = 1
        ' File names are "<save path><title>_<number>.<ext>", so with number 0 the clip is
        ' "<title>_0.avi" and its comment, sub data and map files use the same base name.
        mstrFileName = CStr(0)
        mstrNextFileName = mstrFileName
        ReDim JpgComm(0)
        Call PuSubGetJpgComment(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".dat")
        Call PuSubReadSubData(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".bas")
        WebBrowser1.Stop()
        Call PrSubMkGmapJs(Sys.MkAvi.strSavePath & "isfv.js")
        Call PrSubMkGmapHtml(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".html")
        ' The device time is copied only when the encode-time array exists; otherwise lngDevTime
        ' keeps its current value.
        If Not Sys.structEncTime Is Nothing Then
            Sys.MkAvi.lngDevTime = Sys.structEncTime(Sys.MkAvi.intArrayNo).lngDevTim
        End If

        intTotalTime = PrFncTotalTime(CInt(mstrNextFileName))
        ' The new graph is always built into mGrp, which matches mintGraphState having been set to
        ' 1 above.
        CreateGraphFromFile(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".avi", mGrp)
        Btn_BSlw.ImageKey = "BkSlow.png"
        Btn_FSlw.ImageKey = "FwSlow.png"
        intSlwMtnStat = 0
        Call PrSubBtnImageChange(True)
        ' After the reset the stop button is disabled and Play shows "Pause", the playing state.
        ' When RadioButton1 is not checked, the clip-change buttons are disabled too.
        Btn_Stop.ImageKey = "Return30.png"
        Btn_Play.ImageKey = "Pause.png"
        If Not RadioButton1.Checked Then
            Btn_Fore.ImageKey = "Forw_ch30.png"
            Btn_Back.ImageKey = "Back_ch30.png"
        End If


    End Sub

    '----------------------------------------------------------------
    '   前の車両アクティブ化 ※SW位置のため,ここでは前後が逆順
    '----------------------------------------------------------------
    Private Sub Btn_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Back.Click

        If Btn_Back.ImageKey = "Back_ch30.png" Then Exit Sub
        If Pnl_Menu.Left <> -Pnl_Menu.Width Then Exit Sub
        ' Clip jumps are allowed only while RadioButton1 is checked, i.e. the main vehicle view.
        If Not RadioButton1.Checked Then Exit Sub

        ' The button is switched to its disabled image and repainted before the jump, so a second
        ' click during the jump exits at the first check.
        Btn_Back.ImageKey = "Back_ch30.png"
        Btn_Back.Refresh()

        If mintGraphState = 1 Then
            ' The active graph is passed first and the other second, with 0 as the direction here
            ' and 1 in Btn_Fore_Click.
            Call PrSubActGrpJump(mGrp, mGrp2, 0)
        Else
            Call PrSubActGrpJump(mGrp2, mGrp, 0)
        End If

        BtnMkData.Visible = False
        Btn_MkJpg.Visible = False
        Btn_BSlw.ImageKey = "BkSlow.png"
        Btn_FSlw.ImageKey = "FwSlow.png"
    End Sub

    '----------------------------------------------------------------
    '   後の車両アクティブ化 ※SW位置のため,ここでは前後が逆順
    '----------------------------------------------------------------
    Private Sub Btn_Fore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Fore.Click

        If Btn_Fore.ImageKey = "Forw_ch30.png" Then Exit Sub
        If Pnl_Menu.Left <> -Pnl_Menu.Width Then Exit Sub
        If Not RadioButton1.Checked Then Exit Sub

        ' While data is still loading (status text red), moving forward is refused unless a clip
        ' past the next one is already saved. E.g. with current file 4, intSaveNo 5 gives 5 <= 5
        ' and the handler exits; intSaveNo 6 lets the jump go ahead.
        If SBLbl_Status.ForeColor = Color.Red Then
            If Sys.MkAvi.intSaveNo <= CInt(mstrFileName) + 1 Then Exit Sub
        End If

        Btn_Fore.ImageKey = "Forw_ch30.png"
        Btn_Fore.Refresh()

        If mintGraphState = 1 Then
            Call PrSubActGrpJump(mGrp, mGrp2, 1)
        Else
            Call PrSubActGrpJump(mGrp2, mGrp, 1)
        End If

        BtnMkData.Visible = False
        Btn_MkJpg.Visible = False
        Btn_BSlw.ImageKey = "BkSlow.png"
        Btn_FSlw.ImageKey = "FwSlow.png"

    End Sub

    '----------------------------------------------------------------
    '   メニュー
    '----------------------------------------------------------------
    Private Sub Btn_Menu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_Menu.Click

        If Btn_Menu.ImageKey = "Menu30.png" Then Exit Sub
        If Pnl_Menu.Left <> -Pnl_Menu.Width Then Exit Sub

        ' Playリセット
        If mintGraphState = 1 Then
            ' A stopped active graph is rewound to 0 and cued, so the menu view starts from the
            ' first frame.
            If mGrp.State = FilterGraphManager.GraphState.Stop Then
                mGrp.CurrentPosition = 0
                mGrp.StopWhenReady()
            End If
        Else
            If mGrp2.State = FilterGraphManager.GraphState.Stop Then
                mGrp2.CurrentPosition = 0
                mGrp2.StopWhenReady()
            End If
        End If
        ' end of Playリセット

        ' Mkstart
        If SBLbl_Status.ForeColor = Color.Red Then
            ' Cancellation is only requested; the loop pumps messages until the loader changes the
            ' status colour from red, so the graphs below are not destroyed while loading is still
            ' running.
            BgWorker1.CancelAsync()
            MessageBox.Show("データ読込み中です。" & vbCrLf & "読込み終了後、メニューに戻ります。", "しばらくお待ちください", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Do Until SBLbl_Status.ForeColor <> Color.Red
                Application.DoEvents()
            Loop
        End If

        ' end of Mkstart

        If mGrp Is Nothing Then Else mGrp.Destroy()
        ' Each graph is destroyed only if it exists, since this handler can run when one of them
        ' has not been created.
        If mGrp2 Is Nothing Then Else mGrp2.Destroy()

        With Pnl_View
            .Left = 0
            .Top = 0
            .Width = 664
            .Height = 488
        End With

        ' Setting Left to 0 shows the menu, which turns off every handler guarded by the "menu
        ' off-screen" check.
        Pnl_Menu.Left = 0
        Panel_Control.Focus()

        Btn_Play.ImageKey = "Play.png"
        With WebBrowser1
            .ScriptErrorsSuppressed = True
            ' Going to about:blank first means the overview page is loaded again even if it was
            ' the last page shown.
            .Navigate("about:blank")
            .Navigate(PuFncAppPath() & "ApTemp\isfv_op.html")
        End With
        Me.PicGmpClose.Visible = False
        ' ディスプレイエリアのフラッシュ

        LblDsp.Text = Nothing
        LblDspSpd.Text = Nothing

        lblRecMode.Visible = False
        PicBrk.Visible = False
        PicSpeak.Visible = False
        PicLev_X.Visible = False
        PicLev_Y.Visible = False
        PicLev_Z.Visible = False

        ' mEventCancel is raised only while the track bar is reset to 0 and cleared right after;
        ' PicGraph_MouseDown sets it the same way around its own change to the bar.
        mEventCancel = True
        TBar_Position.Value = 0

        mEventCancel = False
        ' In menu mode the data button exports CSV, not AVI; BtnMkData_Click picks its branch from
        ' this image key.
        With BtnMkData
            .ImageKey = "csv.png"
            .Visible = True
        End With


        Btn_MkJpg.Visible = False
        Btn_BSlw.ImageKey = "BkSlow.png"
        Btn_FSlw.ImageKey = "FwSlow.png"

        ' The comment array is erased and given one element again, and the draw position goes to
        ' 0, so the graph repaint does not draw data from the clip just closed.
        Erase JpgComm
        fltDrawCnt = 0
        ReDim JpgComm(0)
        ''        ゴミデータが残っているため、初期化
        Me.PicGraph.Refresh()

        ' The device time and overwrite state are cleared, so the next clip loaded from the menu
        ' starts with neither set.
        Sys.MkAvi.lngDevTime = 0
        Sys.MkAvi.intOverWrite = 0

    End Sub

    '----------------------------------------------------------------
    '   back slow motion
    '----------------------------------------------------------------
    Private Sub Btn_BSlw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_BSlw.Click
        If Btn_BSlw.ImageKey = "BkSlow30.png" Then Exit Sub
        ' Slow motion works only while playing, shown by Play's key not being "Play.png".
        If Btn_Play.ImageKey = "Play.png" Then Exit Sub

        ' From normal or forward slow, this pauses the graph and enters back-slow state 2;
        ' pressing again while already in state 2 returns to normal speed at rate 1. A stopped
        ' graph leaves the state unchanged.
        If intSlwMtnStat = 0 Or intSlwMtnStat = 1 Then
            If mintGraphState = 1 Then
                With mGrp
                    If .State = FilterGraphManager.GraphState.Stop Then Exit Sub
                    .Pause()
                End With
            Else
                With mGrp2
                    If .State = FilterGraphManager.GraphState.Stop Then Exit Sub
                    .Pause()
                End With
            End If
            intSlwMtnStat = 2
            ' intTickCount is set to one second after the current tick count.
            intTickCount = GetTickCount() + 1000
        Else
            intSlwMtnStat = 0
            If mintGraphState = 1 Then
                mGrp.IMediaSeeking.SetRate(1)
                mGrp.Play()
            Else
                mGrp2.IMediaSeeking.SetRate(1)
                mGrp2.Play()
            End If
        End If
    End Sub

    '----------------------------------------------------------------
    '   forward slow motion
    '----------------------------------------------------------------
    Private Sub Btn_FSlw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_FSlw.Click
        If Btn_FSlw.ImageKey = "FwSlow30.png" Then Exit Sub
        If Btn_Play.ImageKey = "Play.png" Then Exit Sub

        ' Mirror of Btn_BSlw_Click: from normal or back slow it pauses and enters forward-slow
        ' state 1; pressing again in state 1 returns to rate 1 and plays.
        If intSlwMtnStat = 0 Or intSlwMtnStat = 2 Then
            If mintGraphState = 1 Then
                With mGrp
                    If .State = FilterGraphManager.GraphState.Stop Then Exit Sub
                    .Pause()
                End With
            Else
                With mGrp2
                    If .State = FilterGraphManager.GraphState.Stop Then Exit Sub
                    .Pause()
                End With
            End If
            intSlwMtnStat = 1
            intTickCount = GetTickCount() + 1000
        Else
            intSlwMtnStat = 0
            If mintGraphState = 1 Then
                mGrp.IMediaSeeking.SetRate(1)
                mGrp.Play()
            Else
                mGrp2.IMediaSeeking.SetRate(1)
                mGrp2.Play()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Toggles a graph's rate between two values: if the current rate equals pBaseRate it becomes
    ''' pChngRate, otherwise it is reset to pBaseRate. E.g. base 1 and change 0.5: rate 1 becomes
    ''' 0.5, 0.5 becomes 1, and 2 also becomes 1. Errors are only traced.
    ''' </summary>
    Private Sub PrSubSetSeekRate(ByVal pGrp As FilterGraphManager, ByVal pBaseRate As Double, ByVal pChngRate As Double)

        Dim dblRate As Double
        Dim intCode As Integer

        Try
            With pGrp.IMediaSeeking
                .GetRate(dblRate)

                If dblRate = pBaseRate Then
                    intCode = .SetRate(pChngRate)
                Else
                    intCode = .SetRate(pBaseRate)
                End If
            End With
        Catch ex As Exception
            Trace.WriteLine(".SetRate NG")
        End Try

    End Sub
    '----------------------------------------------------------------
    '   jpeg出力
    '----------------------------------------------------------------
    Private Sub Btn_MkJpg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Btn_MkJpg.Click

        Dim strFileName, strFullPath As String
        If Me.Btn_MkJpg.ImageKey = "jpg_out30.png" Then Exit Sub     ''        変なタイミングでbutton.PerformClickを使わない

        ' The file name is the current time as two-digit year, month and day, an underscore, then
        ' 24-hour hour, minute and second, and the file is saved on the user's desktop.
        strFileName = String.Format("{0:yyMMdd_HHmmss}", Now) & ".jpg"
        strFullPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), strFileName)
        ' The frame is taken from the active graph, so the JPEG matches whatever frame is showing.
        If mintGraphState = 1 Then
            Call PrSubMkJpg_Export(mGrp, strFullPath)
        Else
            Call PrSubMkJpg_Export(mGrp2, strFullPath)
        End If


    End Sub

    '----------------------------------------------------------------
    '   AVI or csv 出力
    '----------------------------------------------------------------
    Private Sub BtnMkData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMkData.Click

        If BtnMkData.ImageKey = "csv30.png" Then Exit Sub            ''    変なタイミングでbutton.PerformClickを使わない
        ' An AVI export is refused until the clip set at intArrayNo is marked complete in
        ' intMkComp; a CSV export has no such check.
        If BtnMkData.ImageKey = "avi_out.png" Then
            If Sys.intMkComp(Sys.MkAvi.intArrayNo) = 0 Then
                MessageBox.Show("データ作成中です。" & vbCrLf & "作成終了後、Aviファイル出力可能です。", "しばらくお待ちください", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        ' MkCompFlg stays True for the AVI branch; only the CSV branch can clear it, and then no
        ' completion message is shown.
        Dim MkCompFlg As Boolean = True
        Dim eachFolderBrowserDialog As New FolderBrowserDialog
        With eachFolderBrowserDialog
            .Description = "フォルダを指定してください。"

            'ルートフォルダ
            .RootFolder = Environment.SpecialFolder.Desktop

            '初期選択するフォルダ
            .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)

            '「新しいフォルダ作成」を許すか
            .ShowNewFolderButton = True
        End With

        'ダイアログを表示する
        If eachFolderBrowserDialog.ShowDialog(Me) = DialogResult.OK Then

            Console.WriteLine(eachFolderBrowserDialog.SelectedPath)

            Dim filename As String
            Dim strStatus As String
            Dim strSavePath As String
            Dim intStartNo, intEndNo As Integer


            If BtnMkData.ImageKey = "avi_out.png" Then
                With SBLbl_Status
                    strStatus = .Text
                    .Text = "Aviファイル作成中..."
                End With
                ' Playback buttons and the JPEG button are disabled and the form repainted before
                ' the export, which runs on this thread.
                Call PrSubBtnImageChange(False)

                Btn_MkJpg.ImageKey = "jpg_out30.png"
                Me.Refresh()
                intStartNo = CInt(mstrFileName)
                ' The export covers at most eight clip numbers starting from the current one,
                ' capped at the saved count. E.g. current 3 and intSaveNo 20 give 3 to 10;
                ' intSaveNo 8 gives 3 to 8.
                If Sys.MkAvi.intSaveNo <= CInt(mstrFileName) + 7 Then
                    intEndNo = Sys.MkAvi.intSaveNo
                Else
                    intEndNo = CInt(mstrFileName) + 7
                End If
                ' Named by date and time to the second, as the JPEG and CSV exports are.
                filename = String.Format("{0:yyMMdd_HHmmss}", Now)
                '選択したフォルダの完全パスを取得する
                strSavePath = eachFolderBrowserDialog.SelectedPath & "\"
                ' Both export routines get the same folder and base name; the first is given the
                ' name with ".avi" added, the second the bare name.
                PuSubMkAvi_Export(strSavePath, filename & ".avi", intStartNo, intEndNo)
                PuSubMkAvi_Export2(strSavePath, filename, intStartNo, intEndNo)
                SBLbl_Status.Text = strStatus
            Else
                ' プレイボタンを押せなくする
                Call PrSubBtnImageChange(False)

                Me.Refresh()
                filename = String.Format("{0:yyMMdd_HHmmss}", Now) & ".csv"
                strSavePath = eachFolderBrowserDialog.SelectedPath & "\" & filename
                MkCompFlg = PrFncMkCsvTravel(strSavePath)

            End If

            If MkCompFlg Then
                MessageBox.Show("ファイル作成終了しました。", "作成終了", MessageBoxButtons.OK, MessageBoxIcon.None)
            End If
            ' Buttons are enabled again after either branch, whether or not the completion message
            ' was shown.
            Call PrSubBtnImageChange(True)
            Btn_MkJpg.ImageKey = "jpg_out.png"

        End If

        ' The dialog is disposed whether or not the user confirmed a folder.
        eachFolderBrowserDialog.Dispose()
        eachFolderBrowserDialog = Nothing


    End Sub

    '----------------------------------------------------------------
    '   バー移動（ドラッグ中）
    '----------------------------------------------------------------

    Private Sub TBar_Position_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBar_Position.Scroll

        '   現在位置を再度表示する
        If mintGraphState = 1 Then
            With mGrp
                ' The track bar value divided by POSITIONBIAS gives seconds. A position within the
                ' last second of the clip is pulled back 2.5 seconds, e.g. with Duration 60, 59.5
                ' becomes 57. fltDrawCnt then follows the graph's actual position.
                If TBar_Position.Value / POSITIONBIAS >= .Duration - 1 Then
                    .CurrentPosition = TBar_Position.Value / POSITIONBIAS - 2.5
                Else
                    .CurrentPosition = TBar_Position.Value / POSITIONBIAS
                End If
                fltDrawCnt = .CurrentPosition
                ' When stopped, StopWhenReady cues the graph so the frame at the new position is
                ' shown without starting playback.
                If .State = FilterGraphManager.GraphState.Stop Then
                    .StopWhenReady()
                End If
            End With
        Else
            With mGrp2
                If TBar_Position.Value / POSITIONBIAS >= .Duration - 1 Then
                    .CurrentPosition = TBar_Position.Value / POSITIONBIAS - 2.5
                Else
                    .CurrentPosition = TBar_Position.Value / POSITIONBIAS
                End If
                fltDrawCnt = .CurrentPosition
                If .State = FilterGraphManager.GraphState.Stop Then
                    .StopWhenReady()
                End If
            End With
        End If

    End Sub

    '-------------------------------------------------------------
    '  マウスクリック時の処理
    '----------------------------------------------------------

    Private Sub PicGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicGraph.MouseDown

        ' With a known graph step, the click X is turned into a time: (X - DEF_POSX_START) /
        ' fltGrStep. E.g. 40 pixels past the start with a step of 2 gives 20 seconds.
        If fltGrStep <> 0 Then
            fltDrawCnt = CSng((e.Location.X - DEF_POSX_START) / fltGrStep) 'SET jpg
            mEventCancel = True
            With TBar_Position
                If .Minimum <= fltDrawCnt * POSITIONBIAS And .Maximum >= fltDrawCnt * POSITIONBIAS Then
                    .Value = fltDrawCnt * POSITIONBIAS
                    If mintGraphState = 1 Then
                        mGrp.CurrentPosition = fltDrawCnt
                        ' A seek at or past the end is moved to two seconds before Duration so
                        ' there is still a frame to show.
                        If mGrp.CurrentPosition >= mGrp.Duration Then mGrp.CurrentPosition = mGrp.Duration - 2
                    Else
                        mGrp2.CurrentPosition = fltDrawCnt
                        If mGrp2.CurrentPosition >= mGrp2.Duration Then mGrp2.CurrentPosition = mGrp2.Duration - 2
                    End If

                Else
                    ' A click whose time falls outside the track bar range and lies in the left
                    ' 28-pixel strip toggles one trace: Y 70–79 toggles X, 80–89 Y, 90–99 Z, and
                    ' 100 up to DEF_POSY_END C. E.g. a click at (10, 85) switches blnG_Y.
                    If e.Location.X < 28 Then
                        If e.Location.Y >= 70 And e.Location.Y < 80 Then
                            If DspSet.blnG_X Then
                                DspSet.blnG_X = False
                            Else
                                DspSet.blnG_X = True
                            End If

                        ElseIf e.Location.Y >= 80 And e.Location.Y < 90 Then
                            If DspSet.blnG_Y Then
                                DspSet.blnG_Y = False
                            Else
                                DspSet.blnG_Y = True
                            End If

                        ElseIf e.Location.Y >= 90 And e.Location.Y < 100 Then
                            If DspSet.blnG_Z Then
                                DspSet.blnG_Z = False
                            Else
                                DspSet.blnG_Z = True
                            End If

                        ElseIf e.Location.Y >= 100 And e.Location.Y < DEF_POSY_END Then
                            If DspSet.blnG_C Then
                                DspSet.blnG_C = False
                            Else
                                DspSet.blnG_C = True
                            End If
                        End If

                    End If
                End If
            End With
            mEventCancel = False
        Else
            ' With no graph step set, a fixed scale is used: X / 10 * 2 - 6, so X 50 gives 4 and X
            ' 20 gives -2. Only the track bar moves, not the graphs.
            fltDrawCnt = CSng(e.Location.X / 10 * 2 - 6)
            With TBar_Position
                If .Minimum <= CInt(fltDrawCnt * POSITIONBIAS) And .Maximum >= CInt(fltDrawCnt * POSITIONBIAS) Then
                    .Value = CInt(fltDrawCnt * POSITIONBIAS)
                End If
            End With
        End If
        ' Negative results, such as clicks left of the start, are clamped to 0 before the repaint
        ' uses fltDrawCnt.
        If fltDrawCnt < 0 Then fltDrawCnt = 0


        ' Repaints the form so the graph is drawn again for the new fltDrawCnt.
        Me.Refresh()

    End Sub

End Class
