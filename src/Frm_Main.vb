' Defines the main window as a Windows Forms class that holds the on-screen controls, two filter
' graph managers, and the playback and graph-display state shared by the form's other code. The
' constructor builds the controls, and Dispose releases the designer's component container before
' the base form cleans up. The fields record the current and next file names, graph state,
' per-clip durations, total recorded time, tick counts and status flags, and the constants set
' drawing bounds and button captions.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Frm_Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' GetTickCount returns the milliseconds since system start, and this declaration reads it as a
    ''' 32-bit Integer. Readings past Int32.MaxValue therefore show up as negative values, so only
    ''' the difference between two readings gives a usable elapsed time.
    ''' </summary>
    Private Declare Function GetTickCount Lib "kernel32" () As Integer

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' A disposing value of False means the call came from finalization, where managed objects
        ' must not be touched. components stays Nothing if the designer never created it.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs whatever branch was taken above, so the form's own handle and child controls
        ' are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These are declared WithEvents so that Handles clauses elsewhere in the class can attach
    ''' event handlers to each control.
    ''' </summary>
    Friend WithEvents Panel_Control As System.Windows.Forms.Panel
    Friend WithEvents TBar_Position As System.Windows.Forms.TrackBar
    Friend WithEvents Btn_Stop As System.Windows.Forms.Button
    Friend WithEvents ImgList_View As System.Windows.Forms.ImageList
    Friend WithEvents Btn_Play As System.Windows.Forms.Button
    Friend WithEvents Pnl_View As System.Windows.Forms.Panel
    Friend WithEvents Timer_View As System.Windows.Forms.Timer
    Friend WithEvents Pnl_Menu As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer_Status As System.Windows.Forms.Timer
    Friend WithEvents VScrBar As System.Windows.Forms.VScrollBar
    Friend WithEvents BgWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents PicWait As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_Menu As System.Windows.Forms.Button
    Friend WithEvents PicGraph As System.Windows.Forms.PictureBox
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents PnlDsp As System.Windows.Forms.Panel
    Friend WithEvents LblDsp As System.Windows.Forms.Label
    Friend WithEvents LblDspSpd As System.Windows.Forms.Label
    Friend WithEvents Btn_Back As System.Windows.Forms.Button
    Friend WithEvents Btn_Fore As System.Windows.Forms.Button
    Friend WithEvents Btn_Switch As System.Windows.Forms.Button
    Friend WithEvents Btn_Config As System.Windows.Forms.Button
    Friend WithEvents SBLbl_Position As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SBLbl_Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip_View As System.Windows.Forms.StatusStrip
    Friend WithEvents BtnMkData As System.Windows.Forms.Button
    Friend WithEvents PicBrk As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_MkJpg As System.Windows.Forms.Button
    Friend WithEvents PicSpeak As System.Windows.Forms.PictureBox
    Friend WithEvents PicGmpClose As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_FSlw As System.Windows.Forms.Button
    Friend WithEvents Btn_BSlw As System.Windows.Forms.Button
    Friend WithEvents PicLev_Y As System.Windows.Forms.PictureBox
    Friend WithEvents PicLev_X As System.Windows.Forms.PictureBox
    Friend WithEvents PicLev_Z As System.Windows.Forms.PictureBox
    Friend WithEvents lblRecMode As System.Windows.Forms.Label

    Private Const POSITIONBIAS As Double = 100.0R
    ''' <summary>
    ''' The X bounds span 860 - 30 = 830 units.
    ''' </summary>
    Private Const DEF_POSX_START As Integer = 30    'X座標　開始
    Private Const DEF_POSX_END As Integer = 860     'X座標　終了
    ''' <summary>
    ''' The Y bounds span 110 - 0 = 110 units.
    ''' </summary>
    Private Const DEF_POSY_START As Integer = 0     'Y座標　開始
    Private Const DEF_POSY_END As Integer = 110      'Y座標　終了
    ''' <summary>
    ''' These captions are Public so that other classes can set or compare button text against
    ''' exactly these strings.
    ''' </summary>
    Public Const DEF_BTN_MKAVI As String = "Aviﾃﾞｰﾀ出力"       'Aviﾃﾞｰﾀ出力
    Public Const DEF_BTN_MKDAT As String = "管理ﾃﾞｰﾀ出力"       '管理ﾃﾞｰﾀ出力
    Private Const DEF_TITLE_VER As String = "iSafe Viewer  Ver."    'タイトル表示・初期設定用

    ''' <summary>
    ''' Each manager is a separate instance. Both are created by field initializers, which run
    ''' before the constructor body, so they already exist when InitializeComponent runs.
    ''' </summary>
    Private mGrp As New DirectShowUtility.FilterGraphManager
    Private mGrp2 As New DirectShowUtility.FilterGraphManager

    Private mEventCancel As Boolean = False
    Private mstrFileName As String
    Private mstrNextFileName As String
    Private mintGraphState As Integer

    ''' <summary>
    ''' These control arrays stay Nothing until the code assigns them, so using them before that
    ''' raises a NullReferenceException.
    ''' </summary>
    Private Labels() As Label
    Private PictBoxs() As PictureBox
    Private RadioButs() As RadioButton
    Private ToolTip1 As ToolTip

    Private DspSet As MainDspData       '表示を行うか？画面
    Private fltDrawCnt As Single        'グラフ表示用のカウンタ（厳密には、グラフ表示開始行）
    Private fltGrStep As Single         '計測タイル数
    Private gblnWLine As Boolean        'MainLineがある場合、２行表示にする
    Private intTotalTime As Integer     'トータル記録時間
    ''' <summary>
    ''' This array stays Nothing until it is sized, so its length is only valid after that point.
    ''' </summary>
    Private DbDurat() As Double         '各動画時間
    Private intJsCounter As Integer     'ジャンプしたとき、参照しないようにする

    Private intfrmMainStatus As Integer
    Private dblfrmMainStatusTime As Double
    Private intSlwMtnStat As Integer

    ''' <summary>
    ''' This field has the same Integer type that GetTickCount returns.
    ''' </summary>
    Private intTickCount As Integer
    Private intforcedTerm As Integer
    Private intAllDataZero As Integer
    Private intAllDataClear As Integer

    ''' <summary>
    ''' InitializeComponent creates and lays out every WithEvents control, so none of them may be
    ''' used before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
