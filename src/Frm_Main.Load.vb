' Sets up the main window, lets Escape close it, and decides whether a close request goes through.
' The Load handler writes the title, hides the working controls, resets shared fields and arrays,
' makes the ApTemp and SdTemp folders, points the browser at a page in ApTemp, and starts only the
' status timer. User closes can be cancelled by the menu panel's position, by the status bar, or
' by a Yes/No prompt. Closes from any other source are only logged to the console.
Imports DirectShowUtility
Partial Public Class Frm_Main
    Inherits System.Windows.Forms.Form

    Private Sub Frm_Main_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        ' &H1B is the Escape character code, so Escape closes the form through FormClosing, which
        ' can still cancel it.
        If AscW(e.KeyChar) = &H1B Then
            Me.Close()
        End If
    End Sub

    Private Sub Frm_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '>>>>>デバッグビルド処理（本番では、コメントにすること★★★★★
        System.Diagnostics.Trace.Listeners.Add(New System.Diagnostics.TextWriterTraceListener(System.Console.Out))
        Dim strVersion As String
        strVersion = _
             My.Application.Info.Version.Major.ToString & "." & _
             My.Application.Info.Version.Minor.ToString & _
             My.Application.Info.Version.Build.ToString
        Me.Text = DEF_TITLE_VER & strVersion
        '<<<<<デバッグビルド処理（本番では、コメントにすること★★★★★

        intfrmMainStatus = -1

        '配列型の、構造体配列の初期化 
        ReDim JpgComm(0)

        'Display setting
        '画面非表示
        Pnl_Menu.Left = -Pnl_Menu.Width - 100
        PicWait.Visible = False
        BtnMkData.Visible = False
        Btn_MkJpg.Visible = False
        LblDspSpd.Text = Nothing
        LblDsp.Text = Nothing
        lblRecMode.Visible = False
        PicBrk.Visible = False '案内（デフォルト）
        PicSpeak.Visible = False '案内（デフォルト）
        PicLev_X.Visible = False
        PicLev_Y.Visible = False
        PicLev_Z.Visible = False
        VScrBar.Visible = False
        PicGmpClose.Visible = False

        intforcedTerm = 0

        Pnl_View.BorderStyle = BorderStyle.None

        '---------------------------------------
        'シークバー設定
        ReDim DbDurat(0)
        ' The seek-bar array is reset to one zero element, with a total time of zero, until media
        ' is loaded.
        DbDurat(0) = 0
        intTotalTime = 0

        'パスワード処理初期設定
        SetUp_PW_Set.blnPwInOK = False
        SetUp_PW_Set.PassKey = 0

        '描画遅延対策
        Me.DoubleBuffered = True

        ' The video starts at its original size rather than being scaled to the panel.
        SetAdjustType(FilterGraphManager.AdjustTypeValue.OriginalSize) 'Original Size

        Sys.strAppDir = PuFncAppPath() 'アプリケーションパス

        'アプリケーション一時フォルダ
        If Dir$(Sys.strAppDir & "ApTemp\", vbDirectory) = vbNullString Then
            ' Both temp folders are created before the graph area is set up and the browser
            ' navigates to ApTemp, so those steps find their folder on first run.
            PuSubMkDir(Sys.strAppDir & "ApTemp\")
        End If

        'ユーザー選択フォルダ
        If Dir$(Sys.strAppDir & "SdTemp\", vbDirectory) = vbNullString Then
            PuSubMkDir(Sys.strAppDir & "SdTemp\")
        End If

        PrSubInitGmapArea("isfv_op") '２次元グラフ描画の初期化

        'ブラウザモードの初期化
        WebBrowser1.ScriptErrorsSuppressed = True
        WebBrowser1.Navigate(PuFncAppPath() & "ApTemp\isfv_op.html")

        PrSubSetCtrls() 'コントロール設定
        PrSubSetToolTip() 'ツールチップ

        RadioButton1.Text = "オールデータ"
        RadioButton2.Text = "スイッチイベント"
        RadioButton3.Text = "衝撃イベント"
        RadioButton1.Visible = False
        RadioButton2.Visible = False
        RadioButton3.Visible = False
        Btn_Config.Visible = False
        Btn_Switch.Visible = False


        DspSet.blnG_X = True
        DspSet.blnG_Y = True
        DspSet.blnG_Z = True
        DspSet.blnG_C = False

        ' Timer_View stays off here; only Timer_Status runs from startup, every 100 ms.
        Timer_View.Interval = 250
        Timer_View.Enabled = False

        Timer_Status.Interval = 100
        Timer_Status.Enabled = True

    End Sub

    Private Sub Frm_Main_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

        Select Case e.CloseReason
            Case CloseReason.UserClosing
                Console.WriteLine("ユーザーインターフェイスによる")

                ' If the menu panel is exactly its own width off-screen, the close is cancelled
                ' and Btn_Menu is clicked instead. The Load position of -Width-100 does not match
                ' this test.
                If Pnl_Menu.Left = -Pnl_Menu.Width Then
                    Btn_Menu.PerformClick()
                    e.Cancel = True
                    Return
                End If

                ' A non-empty status text in any colour other than WhiteSmoke blocks the close
                ' without a message.
                If SBLbl_Status.Text <> Nothing And SBLbl_Status.ForeColor <> Color.WhiteSmoke Then
                    e.Cancel = True
                    Return
                End If
                Dim resultForm As DialogResult
                ' intforcedTerm is 0 after Load, so the user is asked to confirm; any other value
                ' closes without asking.
                If intforcedTerm = 0 Then
                    resultForm = MessageBox.Show("本アプリを終了します。", _
                                                 "アプリ終了", _
                                                 MessageBoxButtons.YesNo, _
                                                 MessageBoxIcon.Question _
                                                 )
                    If resultForm = DialogResult.No Then
                        e.Cancel = True
                        Me.Refresh()
                        Return
                    End If
                End If
                Return
            ' None of these reasons set e.Cancel, so the form always closes for them.
            Case CloseReason.ApplicationExitCall
                Console.WriteLine("Application.Exitによる")
            Case CloseReason.TaskManagerClosing
                Console.WriteLine("タスクマネージャによる")
            Case CloseReason.WindowsShutDown
                Console.WriteLine("OSのシャットダウンによる")
            Case CloseReason.None
                Console.WriteLine("未知の理由")
            Case Else
                Console.WriteLine("それ以外")
        End Select
    End Sub

End Class
