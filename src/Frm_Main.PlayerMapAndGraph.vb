' Plays a recorded track through one of two FilterGraphManager instances and keeps the position
' trackbar, the on-screen readout and a painted graph panel in step with it. The per-frame records
' in JpgComm feed the text readout, the map page with its companion coordinate file, and a KML
' file built by joining those companion files. Painting first draws the grid frame, which sets
' fltGrStep; the position and event line drawers then use that value to scale their x positions.
' Card lookup checks the SDCARD_ROOT folder when that variable is set, and otherwise checks
' removable drives, storing the root that qualifies in Sys.strRootDir.
Option Strict Off
Option Explicit On
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Threading
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Imports DirectShowUtility

Partial Public Class Frm_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Both graphs get the same value, so the setting holds whichever graph mintGraphState selects
    ''' later.
    ''' </summary>
    Private Sub SetAdjustType(ByVal Value As FilterGraphManager.AdjustTypeValue)
        mGrp.AdjustType = Value
        mGrp2.AdjustType = Value
    End Sub
    Private Sub DestroyGraph()
        ' Only one graph is torn down: mGrp when mintGraphState is 1, mGrp2 for any other value.
        If mintGraphState = 1 Then
            mGrp.Destroy()
        Else
            mGrp2.Destroy()
        End If
        ' mEventCancel stays True only while the trackbar is reset to an empty 0..0 range, the
        ' same guard CreateGraphFromFile puts around its own trackbar writes.
        mEventCancel = True
        With TBar_Position
            .Maximum = 0
            .Value = 0
        End With
        mEventCancel = False
    End Sub
    Private Sub CreateGraphFromFile(ByVal Filename As String, ByVal pGrp As FilterGraphManager)
        Dim flg As Boolean

        Try
            ' Steps run in a fixed order: open, attach video to Pnl_View, size the trackbar,
            ' record the duration, play, reset the buttons, then show frame 0's readout. If any
            ' step throws, the catch shows the error and calls DestroyGraph, which tears down the
            ' graph chosen by mintGraphState.
            pGrp.OpenFile(Filename)
            pGrp.SetParentWindow(Pnl_View, True)

            mEventCancel = True
            With TBar_Position
                ' Seconds are scaled by POSITIONBIAS and rounded by CInt, so each trackbar step is
                ' 1/POSITIONBIAS of a second.
                .Maximum = CInt(pGrp.Duration * POSITIONBIAS)
                .Value = 0
            End With

            ' DbDurat is indexed by the track number parsed from mstrFileName, not from Filename,
            ' so mstrFileName must hold a numeric string. The array must already reach that index,
            ' or the exception lands in the catch below. A duration is stored only once per track,
            ' and only when nonzero. If the array ends at this track, it then grows by one so the
            ' next track's slot exists and holds 0; it never shrinks. For example, track "2"
            ' lasting 30.5 s stores DbDurat(2) = 30.5 and leaves four slots, with DbDurat(3) = 0.
            flg = DbDurat(CInt(mstrFileName)) = 0
            If flg Then
                If pGrp.Duration <> 0 Then
                    DbDurat(CInt(mstrFileName)) = pGrp.Duration
                    If UBound(DbDurat) <= CInt(mstrFileName) Then
                        ReDim Preserve DbDurat(CInt(mstrFileName) + 1)
                        DbDurat(CInt(mstrFileName) + 1) = 0
                    End If
                End If
            End If
            mEventCancel = False

            ' Playback starts before the play button changes to the pause image, so the button
            ' reflects a graph that is already running.
            pGrp.Play()

            Btn_Play.ImageKey = "Pause.png"

            With BtnMkData
                .ImageKey = "avi_out.png"
                .Visible = False
            End With
            Btn_MkJpg.Visible = False

            Btn_BSlw.ImageKey = "BkSlow.png"
            Btn_FSlw.ImageKey = "FwSlow.png"
            intJsCounter = 0

            ' The UI thread is blocked for 100 ms before frame 0's readout is shown and the graph
            ' panel is repainted.
            Thread.Sleep(100)
            PrSubJpgCommentDspOut(0)
            PicGraph.Refresh()

        Catch ex As Exception
            MessageBox.Show("ファイルを開けません。" & vbCrLf & ex.Message)
            DestroyGraph()
        End Try
    End Sub
    '--------------------------------------------------------------------------
    ' 概    要： ドライブがリムーバブル(SDカード)かチェックする関数
    ' 変数宣言:
    '   bln   Flg   [i/ ]  データ有無フラグ
    ' 返 値：（Bool型）True=データあり/False=データなし
    '--------------------------------------------------------------------------
    Private Function PrFncChkDrvTyp_Remv() As Boolean
        ' Returns True only when a root qualifies, and only then sets Sys.strRootDir. When
        ' SDCARD_ROOT is set, no drives are scanned at all. In the drive loop there is no early
        ' exit, so if several removable drives qualify, the last one enumerated wins.
        Dim drv As IO.DriveInfo() = System.IO.DriveInfo.GetDrives()
        Dim Flg As Boolean = False
        Dim strCard As String = Environment.GetEnvironmentVariable("SDCARD_ROOT")

        ' SDCARD_ROOT names a card folder on this machine; it gets the same checks as a drive.
        If strCard <> Nothing Then
            ' The trailing separators are trimmed and one DirectorySeparatorChar is added, so
            ' values such as "card" and "card\" both end in a single separator. The
            ' non-short-circuit And runs all three existence checks.
            strCard = strCard.TrimEnd("/"c, "\"c) & IO.Path.DirectorySeparatorChar
            If PuFncFileExist(strCard & "system.sys") And PuFncDirExist(strCard & "0") And PuFncDirExist(strCard & "1") Then Sys.strRootDir = strCard : Flg = True
            Return Flg
        End If

        'チェックルーチン
        For Each ds As IO.DriveInfo In drv
            If ds.DriveType = IO.DriveType.Removable Then
                ' Drives that are not ready are skipped before any file check, so an empty card
                ' slot adds no error.
                If ds.IsReady Then
                    If PuFncFileExist(ds.Name & "system.sys") Then
                        If PuFncDirExist(ds.Name & "0") And PuFncDirExist(ds.Name & "1") Then
                            Flg = True
                            Sys.strRootDir = ds.Name
                        End If
                    End If
                End If
            End If
        Next
        Return Flg
    End Function
    Public Function PrFncSearSD_Retry() As Boolean
        ' The dialog returns 1 (DialogResult.OK) only for the OK button, so Cancel or closing the
        ' dialog returns False.
        If MessageBox.Show("SDカードが見つかりません。" & vbCrLf & _
                           "SDカードを確認してください。", _
                           "データが見つかりません", _
                           MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub PrSubJpgCommentDspOut(ByVal pNo As Integer)
        Dim wk As Integer

        ' A pNo beyond the last JpgComm record leaves the whole readout unchanged.
        If UBound(JpgComm) >= pNo Then
            wk = pNo
            ' There are three outcomes. If the status colour is not red, the full readout is shown
            ' with a 1-based track number, so track "0" of save number 4 shows "1 / 5". If the
            ' colour is red and the status reads playing, the same fields are shown with the
            ' data-creation line. Any other red status changes nothing.
            If SBLbl_Status.ForeColor <> Color.Red Then
                PicBrk.Visible = True
                LblDspSpd.Text = JpgComm(wk).strSpeed
                LblDsp.Text = "Track No.  " & (CInt(mstrFileName) + 1).ToString & "  /  " & (Sys.MkAvi.intSaveNo + 1).ToString & vbCrLf & _
                                vbCrLf & JpgComm(wk).strDate & vbCrLf & _
                                vbCrLf & JpgComm(wk).strGpsido & vbCrLf & _
                                JpgComm(wk).strGpskei & vbCrLf & _
                                JpgComm(wk).strSenX & vbCrLf & _
                                JpgComm(wk).strSenY & vbCrLf & _
                                JpgComm(wk).strSenZ & vbCrLf & "  "
                ' IndexOf is case-sensitive, so the speaker icon is hidden only when the mode text
                ' contains exactly "No Voice".
                If JpgComm(wk).strRecMode.IndexOf("No Voice") = -1 Then
                    PicSpeak.Visible = True
                    PicSpeak.BringToFront()
                Else
                    PicSpeak.Visible = False
                End If

                ' The label starts at the fine text. FINE takes priority over NORMAL, and the
                ' long-mode text applies only when neither word is present. For example, "NORMAL
                ' No Voice" shows the normal label and hides the speaker.
                lblRecMode.Text = "ファイン"
                If JpgComm(wk).strRecMode.IndexOf("FINE") = -1 Then
                    If JpgComm(wk).strRecMode.IndexOf("NORMAL") = -1 Then
                        lblRecMode.Text = "ロング"
                    Else
                        lblRecMode.Text = "ノーマル"
                    End If
                End If
                lblRecMode.Visible = True
                lblRecMode.BringToFront()

                ' Only a value of exactly 1 shows the brake-on image; any other value shows
                ' brake-off.
                If JpgComm(wk).intBrkOnOff = 1 Then
                    PicBrk.Image = My.Resources.Resources.Brk_On
                Else
                    PicBrk.Image = My.Resources.Resources.Brk_Off
                End If
                Dim dbl As Double
                ' Each bar's width is the G value times 0.64, rounded by CInt. For example,
                ' intSenX_G = 25 gives 50 * 0.32 = 16 px.
                dbl = JpgComm(wk).intSenX_G * 2

                With PicLev_X
                    .Visible = True
                    .Width = CInt(dbl * 0.32)
                    .BringToFront()
                End With
                dbl = JpgComm(wk).intSenY_G * 2
                With PicLev_Y
                    .Visible = True
                    .Width = CInt(dbl * 0.32)
                    .BringToFront()
                End With
                dbl = JpgComm(wk).intSenZ_G * 2
                With PicLev_Z
                    .Visible = True
                    .Width = CInt(dbl * 0.32)
                    .BringToFront()
                End With

            ElseIf SBLbl_Status.Text = "再生中" Then
                PicBrk.Visible = True
                LblDspSpd.Text = JpgComm(wk).strSpeed
                ' Unlike the first branch, intSaveNo is shown here as stored, with no +1.
                LblDsp.Text = "Track No.  データ作成中 (" & Sys.MkAvi.intSaveNo & ")" & vbCrLf & _
                                vbCrLf & JpgComm(wk).strDate & vbCrLf & _
                                vbCrLf & JpgComm(wk).strGpsido & vbCrLf & _
                                JpgComm(wk).strGpskei & vbCrLf & _
                                JpgComm(wk).strSenX & vbCrLf & _
                                JpgComm(wk).strSenY & vbCrLf & _
                                JpgComm(wk).strSenZ & vbCrLf & "  "

                If JpgComm(wk).strRecMode.IndexOf("No Voice") = -1 Then
                    PicSpeak.Visible = True
                    PicSpeak.BringToFront()
                Else
                    PicSpeak.Visible = False
                End If

                lblRecMode.Text = "ファイン"
                If JpgComm(wk).strRecMode.IndexOf("FINE") = -1 Then
                    If JpgComm(wk).strRecMode.IndexOf("NORMAL") = -1 Then
                        lblRecMode.Text = "ロング"
                    Else
                        lblRecMode.Text = "ノーマル"
                    End If
                End If
                lblRecMode.Visible = True
                lblRecMode.BringToFront()

                If JpgComm(wk).intBrkOnOff = 1 Then
                    PicBrk.Image = My.Resources.Resources.Brk_On
                Else
                    PicBrk.Image = My.Resources.Resources.Brk_Off
                End If

                Dim dbl As Double
                dbl = JpgComm(wk).intSenX_G * 2

                With PicLev_X
                    .Visible = True
                    .Width = CInt(dbl * 0.32)
                    .BringToFront()
                End With
                dbl = JpgComm(wk).intSenY_G * 2
                With PicLev_Y
                    .Visible = True
                    .Width = CInt(dbl * 0.32)
                    .BringToFront()
                End With
                dbl = JpgComm(wk).intSenZ_G * 2
                With PicLev_Z
                    .Visible = True
                    .Width = CInt(dbl * 0.32)
                    .BringToFront()
                End With

            End If

        End If

    End Sub
    '-----------------------------------------------------------------------------
    ' Ａ．機能        : 日付変換関数
    '
    ' Ｃ．関数名称     : PrFncGetDate
    ' Ｄ．引数         : pstrData:（String）日付データ
    ' Ｅ．戻り値       : （String）日付文字列
    ' Ｆ．備考         : なし
    '-----------------------------------------------------------------------------
    Private Function PrFncGetDate(ByVal pstrData As String) As String
        ' The input is expected as 14 digits in year, month, day, hour, minute, second order. For
        ' example, "12345678901234" becomes "1234/56/78  90:12:34". Characters past the 14th are
        ' ignored. A year of "0000" gives the dashed placeholder, a shorter string gives the
        ' question-mark placeholder, and a Nothing argument throws on .Length.
        Dim strDate As String
        Dim strDsDt As String

        strDate = Nothing
        'データが足りているかチェック
        If pstrData.Length >= 14 Then
            strDsDt = Mid(pstrData, 1, 4)
            If strDsDt <> "0000" Then
                strDsDt = strDsDt & "/" & Mid(pstrData, 5, 2)
                strDsDt = strDsDt & "/" & Mid(pstrData, 7, 2)
                strDsDt = strDsDt & "  " & Mid(pstrData, 9, 2)
                strDsDt = strDsDt & ":" & Mid(pstrData, 11, 2)
                strDsDt = strDsDt & ":" & Mid(pstrData, 13, 2)
            Else
                'GPS不定
                strDsDt = "----/--/--/--/--/--"
            End If
        Else
            strDsDt = "????/??/??  ??:??:??"       '不定データ
        End If
        strDate = strDsDt
        Return strDate

    End Function
    'Kmlデータの抽出
    Private Function PrFncMkGmapGpsData() As String
        ' Builds one "strGpskei_G,strGpsido_G," line per odd-indexed record, each line ending in
        ' CRLF. Four or fewer records (UBound <= 3) yield three all-zero lines. Otherwise the
        ' first usable pair is taken from the even-indexed records, and odd records whose pair
        ' contains a zero repeat the last usable pair. For example, UBound 9 gives five lines, for
        ' records 1, 3, 5, 7 and 9.
        Dim wkLpCnt As Integer
        Dim Flg As Boolean
        Dim wkstr As String
        Dim strGpskei As String = Nothing
        Dim strGpsido As String = Nothing

        Flg = False
        Try
            If UBound(JpgComm) <= 3 Then
                '（データが無い場合：ダミー作成）
                wkstr = Nothing
                wkstr = wkstr & "0.000000,0.000000," & vbCrLf
                wkstr = wkstr & "0.000000,0.000000," & vbCrLf
                wkstr = wkstr & "0.000000,0.000000," & vbCrLf
                PrFncMkGmapGpsData = wkstr
                Exit Function
            End If

            '最初に振れる座標を検索する
            For wkLpCnt = 0 To UBound(JpgComm) Step 2
                ' In VB a Nothing string compares equal to "", so it passes the "0.000000" test.
                ' The IsNot Nothing check is what rejects it.
                If JpgComm(wkLpCnt).strGpskei_G <> "0.000000" And JpgComm(wkLpCnt).strGpsido_G <> "0.000000" Then
                    If (JpgComm(wkLpCnt).strGpskei_G IsNot Nothing) And (JpgComm(wkLpCnt).strGpsido_G IsNot Nothing) Then
                        strGpskei = JpgComm(wkLpCnt).strGpskei_G
                        strGpsido = JpgComm(wkLpCnt).strGpsido_G
                        Flg = True
                        Exit For
                    End If
                End If
            Next wkLpCnt

            wkstr = Nothing
            ' With no usable pair found anywhere in the search, each odd record's values are
            ' written as they are, zeros included.
            For wkLpCnt = 1 To UBound(JpgComm) Step 2
                If Flg Then
                    'データはありそうだ・・・
                    If JpgComm(wkLpCnt).strGpskei_G = "0.000000" Or JpgComm(wkLpCnt).strGpsido_G = "0.000000" Then
                        '振れづくならば、前回の座標を出力
                        wkstr = wkstr & strGpskei & "," & strGpsido & "," & vbCrLf
                    Else
                        '振れる場合は、現在の座標を出力
                        wkstr = wkstr & JpgComm(wkLpCnt).strGpskei_G & "," & JpgComm(wkLpCnt).strGpsido_G & "," & vbCrLf
                        strGpskei = JpgComm(wkLpCnt).strGpskei_G
                        strGpsido = JpgComm(wkLpCnt).strGpsido_G
                    End If
                Else
                    '（データがまったく無い場合：ダミー作成）
                    wkstr = wkstr & JpgComm(wkLpCnt).strGpskei_G & "," & JpgComm(wkLpCnt).strGpsido_G & "," & vbCrLf
                End If
            Next

            Return wkstr
        Catch ex As Exception
            ' On failure the function returns Nothing. PrSubMkGmapHtml then concatenates it as an
            ' empty string, giving a page with an empty coordinate array.
            Diagnostics.Trace.WriteLine("PrFncMkGmapGpsData　NG")
            Return Nothing
        End Try
    End Function
    Private Function PrFncMkGmapGpsData2() As String
        ' Works like PrFncMkGmapGpsData, but it samples every tenth record and ends each line with
        ' the extra field ",10". For example, UBound 25 searches records 0, 10 and 20 and outputs
        ' lines for records 1, 11 and 21.
        Dim wkLpCnt As Integer
        Dim Flg As Boolean
        Dim wkstr As String
        Dim strGpskei As String = Nothing
        Dim strGpsido As String = Nothing

        Flg = False

        Try
            If UBound(JpgComm) <= 3 Then
                '（データが無い場合：ダミー作成）
                wkstr = Nothing
                wkstr = wkstr & "0.000000,0.000000," & "10" & vbCrLf
                wkstr = wkstr & "0.000000,0.000000," & "10" & vbCrLf
                wkstr = wkstr & "0.000000,0.000000," & "10" & vbCrLf
                PrFncMkGmapGpsData2 = wkstr
                Exit Function
            End If

            '最初に振れる座標を検索する
            For wkLpCnt = 0 To UBound(JpgComm) Step 10
                If JpgComm(wkLpCnt).strGpskei_G <> "0.000000" And JpgComm(wkLpCnt).strGpsido_G <> "0.000000" Then
                    If (JpgComm(wkLpCnt).strGpskei_G IsNot Nothing) And (JpgComm(wkLpCnt).strGpsido_G IsNot Nothing) Then
                        strGpskei = JpgComm(wkLpCnt).strGpskei_G
                        strGpsido = JpgComm(wkLpCnt).strGpsido_G
                        Flg = True
                        Exit For
                    End If
                End If
            Next wkLpCnt

            wkstr = Nothing
            For wkLpCnt = 1 To UBound(JpgComm) Step 10
                If Flg Then
                    'データはありそうだ・・・
                    If JpgComm(wkLpCnt).strGpskei_G = "0.000000" Or JpgComm(wkLpCnt).strGpsido_G = "0.000000" Then
                        '振れづくならば、前回の座標を出力
                        wkstr = wkstr & strGpskei & "," & strGpsido & ",10" & vbCrLf
                    Else
                        '振れる場合は、現在の座標を出力
                        wkstr = wkstr & JpgComm(wkLpCnt).strGpskei_G & "," & JpgComm(wkLpCnt).strGpsido_G & ",10" & vbCrLf
                        strGpskei = JpgComm(wkLpCnt).strGpskei_G
                        strGpsido = JpgComm(wkLpCnt).strGpsido_G
                    End If
                Else
                    '（データがまったく無い場合：ダミー作成）
                    wkstr = wkstr & JpgComm(wkLpCnt).strGpskei_G & "," & JpgComm(wkLpCnt).strGpsido_G & ",10" & vbCrLf
                End If
            Next

            Return wkstr
        Catch ex As Exception
            Diagnostics.Trace.WriteLine("PrFncMkGmapGpsData　NG")
            Return Nothing
        End Try
    End Function

    'Mapデータのベース作成
    Private Sub PrSubMkGmapHtml(ByVal pPath As String)
        Dim objEnc As Encoding = Encoding.GetEncoding("UTF-8")
        Dim strContent As String

        ' The gmap resource must end inside an open script array: the coordinate lines are
        ' appended after it, and "];" then closes the array before the closing markup.
        strContent = My.Resources.gmap
        strContent = strContent & PrFncMkGmapGpsData()
        strContent = strContent & "];" & vbCrLf & _
                                vbTab & "</script>" & vbCrLf & _
                                vbTab & "</head>" & vbCrLf & _
                                vbTab & "<body bgcolor=""#000000"" onload=""onLoad()"" onunload=""onUnLoad()"">" & vbCrLf & _
                                vbTab & vbTab & "<div id=""map"" style=""width:262px; height:266px;"" scroll=""no""></div>" & vbCrLf & _
                                vbTab & "</body>" & vbCrLf & _
                                vbTab & "</html>" & vbCrLf

        'Html(画面データ)の生成
        File.WriteAllText(pPath, strContent, objEnc)

        ' The step-10 list goes to pPath & "2". When pPath ends in ".html", this produces the
        ' "_n.html2" names that PrSubMkGmapKML reads back.
        strContent = PrFncMkGmapGpsData2()
        'Gmapのバック生成
        File.WriteAllText(pPath & "2", strContent, objEnc)

        strContent = Nothing

        ' Any exception in the browser block navigates to the opening page and runs the whole
        ' block again; the loop ends only after a pass that throws nothing.
        Do
            Try
                With WebBrowser1
                    .ScriptErrorsSuppressed = True

                    ' A Nothing Url throws here and is handled by the catch. Any page other than
                    ' the opening page is blanked before the new file is loaded.
                    If .Url.LocalPath <> IO.Path.Combine(PuFncAppPath(), "ApTemp", "isfv_op.html") Then
                        .Navigate("about:blank")
                    End If
                    Dim objOS As System.OperatingSystem
                    objOS = System.Environment.OSVersion
                    ' The generated page is navigated to on NT version 6 or later and on Unix
                    ' (Mono). Earlier systems keep whatever page was already shown.
                    If objOS.Platform = PlatformID.Unix Then
                        .Navigate(pPath)
                    ElseIf objOS.Platform = PlatformID.Win32NT Then
                        'Win７対応
                        If objOS.Version.Major >= 6 Then
                            .Navigate(pPath)
                        End If
                    End If
                End With
                Exit Do
            Catch ex As Exception
                WebBrowser1.Navigate(PuFncAppPath() & "ApTemp\isfv_op.html")
            End Try
        Loop

    End Sub

    Private Sub PicGmpClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicGmpClose.Click
        ' Stopping first cancels a map load still in progress before the browser returns to the
        ' opening page.
        WebBrowser1.Stop()
        WebBrowser1.Navigate(PuFncAppPath() & "ApTemp\isfv_op.html")
        PicGmpClose.Visible = False
    End Sub

    Private Sub PrSubMkGmapKML()
        ' Appends the files "<strSavePath><title>_0.html2", "_1.html2" and so on, stopping at the
        ' first missing index, so a gap drops every later file. The ",10" lines supply three
        ' comma-separated values per tuple, as KML coordinates use. The resource must open the
        ' coordinates element, which this method closes along with the LineString, Placemark,
        ' Document and kml elements. The result overwrites test.kml on the desktop, encoded as
        ' Shift_JIS.
        Dim objEnc As Encoding = Encoding.GetEncoding("shift_jis")
        Dim strContent As String
        Dim wkLpCnt As Integer
        Dim strfl As String

        strContent = My.Resources.gmap_kml
        wkLpCnt = 0

        Do
            strfl = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & wkLpCnt & ".html2"

            If System.IO.File.Exists(strfl) Then
                strContent = strContent & System.IO.File.ReadAllText(strfl)
            Else
                Exit Do
            End If

            wkLpCnt = wkLpCnt + 1
        Loop

        strContent = strContent & "</coordinates>" & vbCrLf & _
                                "</LineString>" & vbCrLf & _
                                "</Placemark>" & vbCrLf & _
                                "</Document>" & vbCrLf & _
                                "</kml>"
        strfl = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\test.kml"
        'Kml(画面データ)の生成
        File.WriteAllText(strfl, strContent, objEnc)

    End Sub

    'Mapデータのベース作成
    Private Sub PrSubMkGmapJs(ByVal pPath As String)
        Dim objEnc As Encoding = Encoding.GetEncoding("shift_jis")
        Dim strContent As String

        ' The script defines onCt_Up to add 2 to a global lpcnt and return it. The file
        ' PrSubJsCnt_Renew writes redefines onCt_Up to return a fixed value instead.
        strContent = "function onCt_Up() {" & vbCrLf & _
                    "lpcnt = lpcnt + 2;" & vbCrLf & _
                    "return lpcnt;" & vbCrLf & _
                    "}"
        File.WriteAllText(pPath, strContent, objEnc)

        strContent = Nothing

    End Sub
    'Scriptの更新処理
    Private Sub PrSubJsCnt_Renew(ByVal pintPos As Integer, ByVal pDuration As Double)
        Dim strContent As String
        Dim strHead As String, strTail As String


        strHead = " function onCt_Up() {" & vbCrLf
        strTail = "return lpcnt;" & vbCrLf & _
                "}"

        If pintPos Mod 2 = 0 Then
            ' isfv.js is rewritten only on even positions, and only when the stored counter
            ' differs from pintPos * 2 + 8. The counter stops advancing once it reaches Fix(duration)
            ' * 2 - 8. For example, pintPos = 10 with a duration of 60.7 writes "lpcnt = 28;", and the
            ' cap is 112. Once the counter is capped, each later even position rewrites the same
            ' value.
            If intJsCounter <> pintPos * 2 + 8 Then
                ' CInt rounds where the cap uses Fix. A 60.7 s duration rounds to 61, so position
                ' 60 still writes, while position 61 returns without changing intJsCounter.
                If pintPos >= CInt(pDuration) Then
                    Exit Sub
                End If
                If intJsCounter < CInt(Fix(pDuration) * 2) - 8 Then
                    intJsCounter = pintPos * 2 + 8
                End If

                strContent = strHead & vbCrLf & _
                            "lpcnt = " & intJsCounter & ";" & vbCrLf & _
                          strTail

                ' File.WriteAllText with no encoding argument writes UTF-8 and overwrites any
                ' earlier isfv.js.
                File.WriteAllText(Sys.MkAvi.strSavePath & "\isfv.js", strContent)

                strContent = Nothing
                strHead = Nothing
                strTail = Nothing
            End If
        End If

    End Sub
    'PicGraph_Paintからの枠出力
    Private Sub PicGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PicGraph.Paint
        ' Nothing is painted until JpgComm holds at least three records. The frame is sized for
        ' Length \ 2 points, so 101 records plot 50. The frame runs first because it sets
        ' fltGrStep, which the line drawers need.
        If JpgComm.Length - 2 > 0 Then
            PrSubOuterFrame(e, JpgComm.Length \ 2)

            If gblnWLine Then
                If intfrmMainStatus < 3 Then
                    PrSubWrLine_Now(fltDrawCnt, e)
                End If
            End If

            ' Graph data is drawn only while Pnl_Menu is pushed fully off the left edge, that is,
            ' when Left equals -Width.
            If Pnl_Menu.Left = Pnl_Menu.Width * -1 Then
                PrSubWrGrpData(2, e)
            End If
        End If
        e.Dispose()
    End Sub
    Private Sub PrSubOuterFrame(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal plength As Integer)
        '   plength:プロット枚数

        Dim op As System.Drawing.Pen = New System.Drawing.Pen(Color.DimGray, 1)
        Dim posX As Single
        Dim posY As Integer
        Dim fltLineX As Single

        ' Gives the pixels per point in tenths, clamped to 1..10. For example, plength 100 gives
        ' 83 / 10 = 8.3, plength 500 gives 17 / 10 = 1.7, and plength 50 gives 16.6, clamped to
        ' 10. Because callers pass at least 1, there is no division by zero.
        fltGrStep = CInt(8300 / plength) / 10
        If fltGrStep >= 10 Then
            fltGrStep = 10
        End If
        If fltGrStep <= 0 Then
            fltGrStep = 1
        End If

        ' The frame's right edge follows the data length rather than DEF_POSX_END. For example,
        ' 100 points at 8.3 px end 830 px to the right of DEF_POSX_START.
        posX = (plength * fltGrStep) + DEF_POSX_START

        op.DashStyle = Drawing2D.DashStyle.Solid
        For posY = DEF_POSY_START To DEF_POSY_END Step 10
            e.Graphics.DrawLine(op, DEF_POSX_START, posY, posX, posY)
        Next
        ' Columns past posX are cut off even when DEF_POSX_END lies further right.
        For fltLineX = DEF_POSX_START To DEF_POSX_END Step fltGrStep                 '枠の大きさ
            If fltLineX >= posX Then
                Exit For
            End If
            '外枠の表示

            If CInt((fltLineX - 30.0) * 10) Mod CInt(fltGrStep * 100.0R) = 0 Then
                op.Brush = System.Drawing.Brushes.DimGray
                e.Graphics.DrawLine(op, fltLineX, DEF_POSY_START, fltLineX, DEF_POSY_END)
            End If
            op.Brush = System.Drawing.Brushes.DarkCyan
        Next
        op.Brush = System.Drawing.Brushes.DarkGray
        op.DashStyle = Drawing2D.DashStyle.Solid
        ' Solid rows at y = 10, y = 60 and the bottom edge, plus the left edge, are drawn last so
        ' they sit on top of the grid.
        e.Graphics.DrawLine(op, DEF_POSX_START, 10, posX, 10)
        e.Graphics.DrawLine(op, DEF_POSX_START, 60, posX, 60)
        e.Graphics.DrawLine(op, DEF_POSX_START, DEF_POSY_END, posX, DEF_POSY_END)
        e.Graphics.DrawLine(op, DEF_POSX_START, DEF_POSY_START, DEF_POSX_START, DEF_POSY_END)

        op.Dispose()
        op = Nothing
    End Sub
    Private Sub PrSubWrLine_Now(ByVal pfltDrawCnt As Single, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim op As System.Drawing.Pen = New System.Drawing.Pen(Color.White, 1)

        op.Brush = System.Drawing.Brushes.White
        ' PrSubOuterFrame never leaves fltGrStep at 0, so the 5 px fallback applies only before
        ' the first frame is drawn. For example, count 40 at 8.3 px gives x = 362.
        If fltGrStep <> 0 Then
            ' The count is in plotted points, the same unit as plength, so the white line lines up
            ' with the frame's columns.
            e.Graphics.DrawLine(op, ((pfltDrawCnt * fltGrStep)) + DEF_POSX_START, DEF_POSY_START, ((pfltDrawCnt * fltGrStep)) + DEF_POSX_START, DEF_POSY_END)
        Else
            e.Graphics.DrawLine(op, ((pfltDrawCnt * 5)) + DEF_POSX_START, DEF_POSY_START, ((pfltDrawCnt * 5)) + DEF_POSX_START, DEF_POSY_END)
        End If

        op.Dispose()
        op = Nothing

    End Sub

    '//--------------------------------
    Private Sub PrSubWrLine_Event(ByVal pintKind As Integer, ByVal pfltPosX As Single, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim op As System.Drawing.Pen = New System.Drawing.Pen(Color.White, 1)
        Dim myFont As System.Drawing.Font = New System.Drawing.Font("MS UI Gothic", 10)

        ' Unlike PrSubWrLine_Now, pfltPosX is used directly as a pixel x here. The symbol sits
        ' 5 px left of it, below the 110 px grid, and nothing is drawn before the frame has set
        ' fltGrStep.
        If fltGrStep <> 0 Then

            ' Kind 0 draws a green star, 1 a red "G", 2 a red "S", and any other value an orange
            ' triangle. The pen's brush colours the dotted line to match the symbol.
            Select Case pintKind
                Case 0
                    op.Brush = System.Drawing.Brushes.LawnGreen
                    e.Graphics.DrawString("★", myFont, System.Drawing.Brushes.LawnGreen, pfltPosX - 5, 115)
                Case 1
                    op.Brush = System.Drawing.Brushes.OrangeRed
                    e.Graphics.DrawString("Ｇ", myFont, System.Drawing.Brushes.OrangeRed, pfltPosX - 5, 115)
                Case 2
                    op.Brush = System.Drawing.Brushes.OrangeRed
                    e.Graphics.DrawString("Ｓ", myFont, System.Drawing.Brushes.OrangeRed, pfltPosX - 5, 115)
                Case Else
                    op.Brush = System.Drawing.Brushes.Orange
                    e.Graphics.DrawString("▲", myFont, System.Drawing.Brushes.Orange, pfltPosX - 5, 115)
            End Select
            op.DashStyle = Drawing2D.DashStyle.Dot
            e.Graphics.DrawLine(op, pfltPosX, DEF_POSY_START, pfltPosX, DEF_POSY_END)
        End If

        myFont.Dispose()
        myFont = Nothing
        op.Dispose()
        op = Nothing

    End Sub

End Class
