' Plays a run of numbered AVI segments through two filter graphs, one active and one held for the
' next segment; mintGraphState picks the active one (1 means mGrp, any other value means mGrp2).
' Each tick of the view timer does several things: it steps the active graph during frame
' stepping, refreshes the time text, comment overlay, button images, trackbar and status label,
' then hands the position to PrSubActGrpNext. Near a segment's end, PrSubActGrpNext loads the next
' number's .dat/.bas data, then builds the next graph in the idle slot, destroys the current one
' and flips mintGraphState. PrSubActGrpJump does the same swap on demand. intfrmMainStatus 3 or 4
' records that next-segment data was loaded, and dblfrmMainStatusTime records the position at
' which that happened.
Imports System.IO
Imports DirectShowUtility

Partial Public Class Frm_Main
    Inherits System.Windows.Forms.Form

    '//Timer event
    Private Sub Timer_View_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Timer_View.Tick

        Dim dblDuration As Double
        Dim dblPosition As Double

        Try
            ' Forward stepping moves at most once every 1000 GetTickCount units, by 0.5 s each
            ' time; at the end it clamps to Duration and stops stepping. For example, position
            ' 10.0 with duration 10.3 gives 10.5 > 10.3 false, so the position becomes 10.3 and
            ' intSlwMtnStat returns to 0.
            If intSlwMtnStat = 1 Then
                If (Frm_Main.GetTickCount >= intTickCount) Then
                    intTickCount = Frm_Main.GetTickCount + 1000
                    If mintGraphState = 1 Then
                        With mGrp
                            Dim wPosition As Double
                            wPosition = .CurrentPosition
                            If .Duration > wPosition + 0.5 Then
                                .CurrentPosition = wPosition + 0.5
                            Else
                                .CurrentPosition = .Duration
                                intSlwMtnStat = 0
                            End If
                        End With
                    Else
                        With mGrp2
                            Dim wPosition As Double
                            wPosition = .CurrentPosition
                            If .Duration > wPosition + 0.5 Then
                                .CurrentPosition = wPosition + 0.5
                            Else
                                .CurrentPosition = .Duration
                                intSlwMtnStat = 0
                            End If
                        End With
                    End If
                End If
            ElseIf intSlwMtnStat = 2 Then
                ' Backward stepping mirrors the forward case; once position minus 0.5 is no longer
                ' above 0, it parks at 0, ends stepping and fires the Play button's click handler.
                If (Frm_Main.GetTickCount >= intTickCount) Then
                    intTickCount = Frm_Main.GetTickCount + 1000
                    If mintGraphState = 1 Then
                        With mGrp
                            Dim wPosition As Double
                            wPosition = .CurrentPosition
                            If wPosition - 0.5 > 0 Then
                                .CurrentPosition = wPosition - 0.5
                            Else
                                .CurrentPosition = 0
                                intSlwMtnStat = 0
                                Btn_Play.PerformClick()
                            End If
                        End With
                    Else
                        With mGrp2
                            Dim wPosition As Double
                            wPosition = .CurrentPosition
                            If wPosition - 0.5 > 0 Then
                                .CurrentPosition = wPosition - 0.5
                            Else
                                .CurrentPosition = 0
                                intSlwMtnStat = 0
                                Btn_Play.PerformClick()
                            End If
                        End With
                    End If
                End If
            End If

            ' These two values come from whichever graph is active; dblPosition is also the input
            ' to the next-segment logic after this Try block.
            If mintGraphState = 1 Then
                dblPosition = mGrp.CurrentPosition
                dblDuration = mGrp.Duration
            Else
                dblPosition = mGrp2.CurrentPosition
                dblDuration = mGrp2.Duration
            End If
            ' Fix truncates to whole seconds, and \ binds tighter than Mod, so P_MM is minutes
            ' within the hour; Pos 3725 gives P_MM 2 and P_SS 5.
            Dim Pos As Integer = Fix(dblPosition)
            Dim P_MM As Integer = Pos \ 60 Mod 60
            Dim P_SS As Integer = Pos Mod 60
            If mintGraphState > 0 Then
                ' The text after the slash is lngDevTime in seconds; the part before it adds
                ' intTotalTime, the offset from PrFncTotalTime, so elapsed time runs across
                ' segments. With offset 600 and Pos 75, Pos2 is 675 and shows as 0:11:15.
                Dim intTime As Integer = Fix(Sys.MkAvi.lngDevTime / 1000)
                Dim Pos2 As Integer = Pos + intTotalTime
                Dim P2_HH As Integer = Pos2 \ 3600
                Dim P2_MM As Integer = Pos2 \ 60 Mod 60
                Dim P2_SS As Integer = Pos2 Mod 60
                ' Orange text marks the state where intOverWrite is 1; every other value gives
                ' WhiteSmoke.
                If Sys.MkAvi.intOverWrite = 1 Then
                    SBLbl_Position.ForeColor = Color.DarkOrange
                Else
                    SBLbl_Position.ForeColor = Color.WhiteSmoke
                End If
                SBLbl_Position.Text = _
                    Format(P2_HH, "") & ":" _
                    & Format(P2_MM, "00") & ":" _
                    & Format(P2_SS, "00") & " / " _
                    & Format(intTime \ 3600, "") & ":" _
                    & Format(intTime \ 60 Mod 60, "00") & ":" _
                    & Format(intTime Mod 60, "00")
            End If

            ' JpgComm is read in half-second slots, with index = seconds × 2, plus 1 when the
            ' fraction exceeds 0.5; 12.7 s gives 25. Because minutes wrap at 60, slots repeat
            ' after an hour. When there is no comment data, the overlays are cleared and hidden.
            If dblPosition >= 0 And UBound(JpgComm) > 0 Then
                If dblPosition - Pos > 0.5 Then
                    PrSubJpgCommentDspOut((P_MM * 60 + P_SS) * 2 + 1)
                Else
                    PrSubJpgCommentDspOut((P_MM * 60 + P_SS) * 2)
                End If
            Else
                LblDsp.Text = Nothing
                LblDspSpd.Text = Nothing
                Me.lblRecMode.Visible = False
                Me.PicBrk.Visible = False
                Me.PicSpeak.Visible = False
                Me.PicLev_X.Visible = False
                Me.PicLev_Y.Visible = False
                Me.PicLev_Z.Visible = False
            End If
            ' After 1.2 s into a segment, the dimmed "30" button images are swapped back to their
            ' normal ones, but only under the listed button and radio conditions.
            If dblPosition >= 1.2 Then
                If RadioButton1.Checked = True Then
                    If Btn_Fore.ImageKey = "Forw_ch30.png" And Btn_Menu.ImageKey = "Menu.png" Then
                        Btn_Fore.ImageKey = "Forw_ch.png"
                    End If
                    If Btn_Back.ImageKey = "Back_ch30.png" And Btn_Menu.ImageKey = "Menu.png" Then
                        Btn_Back.ImageKey = "Back_ch.png"
                    End If
                End If
                If Btn_Stop.ImageKey = "Return30.png" Then
                    If Btn_Play.ImageKey = "Play.png" Or Btn_Play.ImageKey = "Pause.png" Then
                        Btn_Stop.ImageKey = "Return.png"
                    End If
                End If
            End If

            ' The trackbar follows playback only while comment text is showing and no segment
            ' switch is pending. mEventCancel is True only for the duration of the assignment, and
            ' an out-of-range Value throws into the Catch below.
            If LblDspSpd.Text <> Nothing Then
                If intfrmMainStatus < 3 Then
                    mEventCancel = True
                    TBar_Position.Value = dblPosition * POSITIONBIAS
                    mEventCancel = False
                    fltDrawCnt = dblPosition
                End If
            End If
        Catch ex As Exception
            ' If the exception came before the position was read, dblPosition stays 0, so the
            ' next-segment step below is skipped for this tick.
            SBLbl_Position.ForeColor = Color.WhiteSmoke
            SBLbl_Position.Text = "error!"
            Trace.WriteLine("error!　NG")
        End Try

        '//Next Graph
        If dblPosition > 0 Then
            If mintGraphState = 1 Then
                PrSubActGrpNext(mGrp, mGrp2, dblPosition)
            Else
                PrSubActGrpNext(mGrp2, mGrp, dblPosition)
            End If
        End If

        '//表示部
        Try
            ' The status label reflects the active graph. In the Pause case, the AVI-creation
            ' message and the data-loading message in the Stop case are left in place.
            Dim wState As FilterGraphManager.GraphState
            If mintGraphState = 1 Then
                wState = mGrp.State
            Else
                wState = mGrp2.State
            End If
            Select Case wState
                Case FilterGraphManager.GraphState.Unknown
                    SBLbl_Status.Text = "不明"
                Case FilterGraphManager.GraphState.Stop
                    If SBLbl_Status.Text <> "データ読み込み中" Then
                        SBLbl_Status.Text = "停止中"
                    End If
                Case FilterGraphManager.GraphState.Play
                    SBLbl_Status.Text = "再生中"
                Case FilterGraphManager.GraphState.Pause
                    If intSlwMtnStat = 0 Then
                        If SBLbl_Status.Text <> "Aviファイル作成中..." Then
                            SBLbl_Status.Text = "一時停止中"
                            Btn_Play.ImageKey = "Play.png"
                        End If
                    ElseIf intSlwMtnStat = 1 Then
                        SBLbl_Status.Text = "コマ送り中"
                    ElseIf intSlwMtnStat = 2 Then
                        SBLbl_Status.Text = "コマ戻し中"
                    Else
                        SBLbl_Status.Text = "一時停止中"
                    End If
                Case Else
                    ' Busy is tested as a bit flag, so any state with that bit set shows "...".
                    If (wState And FilterGraphManager.GraphState.Busy) <> 0 Then
                        SBLbl_Status.Text = "..."
                    Else
                        SBLbl_Status.Text = ""
                    End If
            End Select

        Catch ex As Exception
            SBLbl_Status.Text = ex.Message

        End Try

        If LblDspSpd.Text <> Nothing Then
            ' The graph picture is redrawn only while comment data is displayed.
            PicGraph.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Acts on three position windows measured from the end of pGrp. The first, from Duration−1.5
    ''' up to Duration−0.5, preloads the next segment's data. The second, at Duration−0.4 or later,
    ''' swaps in the next graph. Anywhere else, it updates the map counter.
    ''' </summary>
    Private Sub PrSubActGrpNext(ByVal pGrp As FilterGraphManager, ByVal pNGrp As FilterGraphManager, ByVal pdblPosition As Double)

        ' Implicit Double-to-Integer conversion rounds to the nearest value, with ties going to
        ' even, rather than truncating as Fix does above. So 12.5 becomes 12 and 13.5 becomes 14.
        Dim intPosSec As Integer = pdblPosition
        Dim intVolume2 As Integer
        Dim intVolume1 As Integer
        Dim strFilePath As String

        ' A position earlier than the recorded load time means playback moved back after a
        ' preload, so the status drops to 1 and the preload can run again.
        If intfrmMainStatus >= 3 Then
            If dblfrmMainStatusTime > pdblPosition Then
                intfrmMainStatus = 1
            End If
        End If

        '再生終了
        If pGrp IsNot Nothing And pdblPosition >= pGrp.Duration Then
            pGrp.Pause()
            If Btn_Play.ImageKey <> "Play.png" Then
                Btn_Play.ImageKey = "Play.png"
                With BtnMkData
                    .ImageKey = "avi_out.png"
                    .Visible = True
                End With
                Btn_MkJpg.Visible = True
                Btn_BSlw.ImageKey = "BkSlow30.png" : Btn_FSlw.ImageKey = "FwSlow30.png" : intSlwMtnStat = 0
            End If
        End If
        '音声ｵﾌ
        If pdblPosition >= pGrp.Duration - 1.5 And pdblPosition < pGrp.Duration - 0.5 Then
            pGrp.IBasicAudio.get_Volume(intVolume1)
            If intVolume1 <> -700 Then
                pGrp.IBasicAudio.put_Volume(-700)
                mstrNextFileName = CInt(mstrFileName) + 1
                strFilePath = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".bas"
                If File.Exists(strFilePath) = True Then
                    strFilePath = Sys.MkAvi.strSavePath _
                            & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".avi"
                    ' The timer is off while the comment and subsidiary data for the next segment
                    ' are read, and back on once they are in memory.
                    Timer_View.Enabled = False
                    Trace.WriteLine("表示ﾃﾞｰﾀ1作成開始: " & Now)
                    intfrmMainStatus = 3 : dblfrmMainStatusTime = pdblPosition

                    WebBrowser1.Stop()
                    PuSubGetJpgComment(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".dat")
                    PuSubReadSubData(Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".bas")

                    ' lngDevTime, shown as the total on the status bar, is refreshed from the
                    ' encode-time table for the current array slot.
                    If Sys.structEncTime IsNot Nothing Then
                        Sys.MkAvi.lngDevTime = Sys.structEncTime(Sys.MkAvi.intArrayNo).lngDevTim
                    End If
                    Trace.WriteLine("表示ﾃﾞｰﾀ1作成終了: " & Now)
                    Timer_View.Enabled = True
                End If
            End If
        End If
        '再生終了
        If pdblPosition >= pGrp.Duration - 0.4 Then
            If mstrFileName <> Nothing Then
                pGrp.IBasicAudio.get_Volume(intVolume2)
                If intVolume2 <> -1000 Then
                    pGrp.IBasicAudio.put_Volume(-1000)
                    mstrNextFileName = CInt(mstrFileName) + 1
                    strFilePath = Sys.MkAvi.strSavePath _
                                & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".bas"
                    Timer_View.Enabled = False
                    Trace.WriteLine("表示ﾃﾞｰﾀ2作成開始: " & Now)
                    If File.Exists(strFilePath) = True Then
                        strFilePath = Sys.MkAvi.strSavePath _
                                & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".avi"
                        ' If the preload never ran, the graph rewinds to Duration−1.2, which falls
                        ' inside the preload window. For Duration 60, that is 58.8, within
                        ' 58.5–59.5, so the data loads first and the switch happens on a later
                        ' pass.
                        If intfrmMainStatus < 3 Then
                            pGrp.CurrentPosition = pGrp.Duration - 1.2 '少し戻して再生すると停止時間が短くなる??
                            Trace.WriteLine("表示ﾃﾞｰﾀ2作成終了: " & Now)
                            Timer_View.Enabled = True
                            Exit Sub
                        End If
                        ' The swap order matters: the new graph is created in the idle slot before
                        ' the current one is stopped and destroyed. mintGraphState flips last, so
                        ' the next tick reads the new graph.
                        intfrmMainStatus = 4 : dblfrmMainStatusTime = pdblPosition

                        mstrFileName = mstrNextFileName
                        WebBrowser1.Stop()

                        ' intTotalTime is updated together with the file name so the elapsed-time
                        ' text uses the new segment's offset.
                        intTotalTime = PrFncTotalTime(mstrNextFileName)
                        ''Webbrowser1.Stopが完了するまで実行されない
                        CreateGraphFromFile(strFilePath, pNGrp)

                        Pnl_View.Enabled = False
                        pGrp.Stop()
                        pGrp.Destroy()

                        If mintGraphState = 1 Then
                            mintGraphState = 2
                        Else
                            mintGraphState = 1
                        End If
                        '自然再生の場合は（コマ送り中にであれば、nop）
                        intSlwMtnStat = 0
                        ' The map script and HTML are regenerated for the new number unless the
                        ' browser is showing the isfv_op.html page in ApTemp.
                        If WebBrowser1.Url.LocalPath <> IO.Path.Combine(PuFncAppPath(), "ApTemp", "isfv_op.html") Then
                            PrSubMkGmapJs(Sys.MkAvi.strSavePath & "isfv.js")
                            PrSubMkGmapHtml(Sys.MkAvi.strSavePath _
                                    & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".html")
                            If WebBrowser1.Visible = True Then PicGmpClose.Visible = True
                        Else
                            PicGmpClose.Visible = False
                        End If
                        Pnl_View.Enabled = True

                    Else
                        ' When no next .bas file exists, playback is treated as finished and the
                        ' output and jpg buttons reappear with stepping reset.
                        BtnMkData.ImageKey = "avi_out.png" : BtnMkData.Visible = True
                        Btn_MkJpg.Visible = True
                        Btn_BSlw.ImageKey = "BkSlow30.png" : Btn_FSlw.ImageKey = "FwSlow30.png" : intSlwMtnStat = 0
                    End If
                    Trace.WriteLine("表示ﾃﾞｰﾀ2作成終了: " & Now)
                    Timer_View.Enabled = True
                End If
            End If
        Else
            ' During ordinary play, the map counter follows the whole-second position, but only
            ' when gblnWLine is set and no switch is pending.
            If gblnWLine Then
                If intfrmMainStatus < 3 Then
                    PrSubJsCnt_Renew(intPosSec, pGrp.Duration)
                End If
            End If
            If WebBrowser1.Url.LocalPath <> IO.Path.Combine(PuFncAppPath(), "ApTemp", "isfv_op.html") Then
                If WebBrowser1.Visible = True Then PicGmpClose.Visible = True
            Else
                PicGmpClose.Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' pDirect 1 moves to the next segment, and any other value moves to the previous one. Unlike
    ''' the automatic switch, it loads data and the map before building the graph, and it destroys
    ''' the old graph without a Stop call. The timer is off throughout and is re-enabled on every
    ''' exit path.
    ''' </summary>
    Private Sub PrSubActGrpJump(ByVal pGrp As FilterGraphManager, ByVal pNGrp As FilterGraphManager, ByVal pDirect As Integer)

        Dim strFilePath As String
        If mstrFileName <> Nothing Then
            Timer_View.Enabled = False

            If pDirect = 1 Then
                ' While the status text is red, a forward jump needs intSaveNo above the next
                ' number. With file "5" and intSaveNo 6, 6 > 6 is false, so nothing happens.
                If SBLbl_Status.ForeColor <> Color.Red Then
                    mstrNextFileName = CInt(mstrFileName) + 1
                Else
                    If Sys.MkAvi.intSaveNo > CInt(mstrFileName) + 1 Then
                        mstrNextFileName = CInt(mstrFileName) + 1
                    Else
                        Timer_View.Enabled = True : Debug.Print("no next step")
                        Exit Sub
                    End If
                End If
            Else
                ' Going back is clamped at 0; from segment 0 it reloads segment 0.
                If CInt(mstrFileName) <= 0 Then
                    mstrNextFileName = 0
                Else
                    mstrNextFileName = CInt(mstrFileName) - 1
                End If
            End If
            intSlwMtnStat = 0
            strFilePath = Sys.MkAvi.strSavePath _
                    & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".bas"
            ' If the target .bas file is absent, nothing is swapped and only slow-motion stepping
            ' has been reset.
            If File.Exists(strFilePath) = True Then


                strFilePath = Sys.MkAvi.strSavePath _
                        & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".avi"
                WebBrowser1.Stop()

                PuSubGetJpgComment(Sys.MkAvi.strSavePath _
                        & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".dat")
                PuSubReadSubData(Sys.MkAvi.strSavePath _
                        & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".bas")

                If Sys.structEncTime IsNot Nothing Then
                    Sys.MkAvi.lngDevTime = Sys.structEncTime(Sys.MkAvi.intArrayNo).lngDevTim
                End If
                If WebBrowser1.Url.LocalPath <> IO.Path.Combine(PuFncAppPath(), "ApTemp", "isfv_op.html") Then
                    PrSubMkGmapJs(Sys.MkAvi.strSavePath & "isfv.js")
                    PrSubMkGmapHtml(Sys.MkAvi.strSavePath _
                            & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & mstrNextFileName & ".html")
                    If WebBrowser1.Visible = True Then PicGmpClose.Visible = True
                Else
                    PicGmpClose.Visible = False
                End If

                mstrFileName = mstrNextFileName
                intTotalTime = PrFncTotalTime(mstrNextFileName)

                ''Webbrowser1.Stopが完了するまで実行されない
                CreateGraphFromFile(strFilePath, pNGrp)

                Pnl_View.Enabled = False
                pGrp.Destroy() : Pnl_View.Enabled = True

                If mintGraphState = 1 Then
                    mintGraphState = 2
                Else
                    mintGraphState = 1
                End If

            End If
            Timer_View.Enabled = True
        End If

    End Sub

End Class
