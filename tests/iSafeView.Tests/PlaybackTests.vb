Imports System.Text.RegularExpressions
Imports System.Threading
Imports DirectShowUtility
Imports iSafeView

''' <summary>Opening a recording, the sensor panel, the controls, map, exports, menu.</summary>
<Collection("ui")>
Public Class PlaybackTests

    ''' <summary>Starts the program, waits for the menu and opens the thumbnail in slot i.</summary>
    Private Shared Function Open(options As SdCard.CardOptions, Optional slot As Integer = 0) As Ui
        Dim ui As New Ui(options)
        ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
        ' The click handler is called directly, with the chosen picture box as its sender, so slot
        ' selects one of the first three thumbnails.
        ui.Calls("PictBoxs_Click", ui.Run(Function() {ui.Main.PictureBox1, ui.Main.PictureBox2, ui.Main.PictureBox3}(slot)), EventArgs.Empty)
        ' Open returns only once the status bar shows the playing text, so every test begins with
        ' a graph loaded.
        WaitPlaying(ui)
        Return ui
    End Function

    Private Shared Sub WaitPlaying(ui As Ui)
        ui.WaitFor(Function() ui.Main.SBLbl_Status.Text = "再生中", 60, "playing")
    End Sub

    Private Shared Function Graph(ui As Ui) As FilterGraphManager
        ' Two graph managers are kept: mintGraphState 1 selects mGrp and any other value mGrp2, so
        ' the helpers always act on the graph now in use.
        Return CType(ui.Field(If(CInt(ui.Field("mintGraphState")) = 1, "mGrp", "mGrp2")), FilterGraphManager)
    End Function

    Private Shared Function Position(ui As Ui) As Double
        Return ui.Run(Function() Graph(ui).CurrentPosition)
    End Function

    ''' <summary>Where, in PnlDsp, the bottom of LblDsp's line n (1-based) falls.</summary>
    Private Shared Function LineBottom(m As Frm_Main, n As Integer) As Integer
        Dim lines() As String = m.LblDsp.Text.Split({vbCrLf}, StringSplitOptions.None)
        ' Joining the first n lines and measuring them with the label's own font gives their
        ' height; added to the label's top, this is where line n ends in the panel.
        Return m.LblDsp.Top + TextRenderer.MeasureText(String.Join(vbCrLf, lines, 0, n), m.LblDsp.Font).Height
    End Function

    Private Shared Function SavePath() As String
        ' Backslashes become forward slashes so the path compares with the paths these tests
        ' build.
        Return mdlAvi.Sys.MkAvi.strSavePath.Replace("\", "/")
    End Function

    Private Shared Function Desktop() As String
        ' Exports are looked for on the desktop, and the tests delete what they find there.
        Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    End Function

    ''' <summary>Answers the folder dialog of an export with OK: it keeps the desktop it starts on.</summary>
    Private Shared Sub ChooseDesktop()
        ' The dialog is matched either by its title or by its type name.
        Dim dlg As Form = Ui.OpenForm(Function(f) f.Text = "フォルダを指定してください。" OrElse f.GetType().Name = "DialogForm")
        Assert.True(dlg IsNot Nothing, "no folder dialog")
        ' DialogResult is set through Invoke, on the thread that owns the dialog; the export
        ' waiting on it then goes on.
        dlg.Invoke(Sub() dlg.DialogResult = DialogResult.OK)
    End Sub

    <Fact>
    Public Sub OpenRecording_ConvertsSegmentAndPlays_ConvertedOnePlaysAtOnce()
        Using ui As Ui = Open(New SdCard.CardOptions)
            Dim title As String = "20240601093000"
            ' Conversion writes into SdTemp, in a folder named by the recording's title; segment
            ' 0's files carry the suffix _0.
            Assert.Equal(mdlFileCtrl.PuFncAppPath() & "SdTemp/" & title & "/", SavePath())
            For Each ext As String In {".avi", ".dat", ".bas", ".html", ".html2"}
                Assert.True(File.Exists(SavePath() & title & "_0" & ext), ext)
            Next
            ' Segment 0 is playable before the whole conversion ends; its duration is 4 to three
            ' decimals.
            Assert.Equal(4.0, ui.Run(Function() Graph(ui).Duration), 3)
            ui.WaitFor(Function() mdlAvi.Sys.intMkComp(mdlAvi.Sys.MkAvi.intArrayNo) = 1, 30, "conversion")
            ' The position label shows elapsed and total time, both under ten seconds in this
            ' segment.
            Assert.Matches("^0:00:0\d / 0:00:0\d$", ui.Run(Function() ui.Main.SBLbl_Position.Text))

            ' The test clicks the menu button only once its image is Menu.png and the status text
            ' is no longer red.
            ui.WaitFor(Function() ui.Main.Btn_Menu.ImageKey = "Menu.png" AndAlso ui.Main.SBLbl_Status.ForeColor <> Color.Red, 30, "the menu button")
            ui.Run(Sub() ui.Main.Btn_Menu.PerformClick())
            ui.Calls("PictBoxs_Click", ui.Run(Function() ui.Main.PictureBox1), EventArgs.Empty)
            ' Opening the recording that was already converted starts no background work: the
            ' worker is idle right after the click.
            Assert.False(ui.Run(Function() ui.Main.BgWorker1.IsBusy))
            WaitPlaying(ui)
            Assert.Equal(4.0, ui.Run(Function() Graph(ui).Duration), 3)

            ' the card's recordings gone before another is opened: the conversion says so, and the menu comes back
            ui.WaitFor(Function() ui.Main.Btn_Menu.ImageKey = "Menu.png" AndAlso ui.Main.SBLbl_Status.ForeColor <> Color.Red, 30, "the menu button")
            ui.Run(Sub() ui.Main.Btn_Menu.PerformClick())
            ' Deleting the .dat files in card folder 0 leaves the list showing recordings whose
            ' data is gone.
            For Each f As String In Directory.GetFiles(ui.Card & "0", "*.dat")
                File.Delete(f)
            Next
            ui.Calls("PictBoxs_Click", ui.Run(Function() ui.Main.PictureBox2), EventArgs.Empty)
            ' Opening another recording then fails, and the message box it shows is answered with
            ' OK.
            Ui.Answer("データを作成できません", DialogResult.OK)
            ' The wait image has to be hidden before the menu can come back.
            ui.WaitFor(Function() Not ui.Main.PicWait.Visible AndAlso ui.Main.SBLbl_Status.ForeColor <> Color.Red, 10, "the wait image to go")
            ui.Run(Sub() ui.Main.Btn_Menu.PerformClick())
            ' A left of 0 puts the menu panel back in view.
            Assert.Equal(0, ui.Run(Function() ui.Main.Pnl_Menu.Left))
        End Using
    End Sub

    <Fact>
    Public Sub SensorPanelAndGraph_FollowTheRecording()
        Using ui As Ui = Open(New SdCard.CardOptions)
            ' The sensor panel fills in after playback starts; its first line gives the track as
            ' one of one.
            ui.WaitFor(Function() ui.Main.LblDsp.Text.StartsWith("Track No.  1  /  1"), 30, "the sensor panel")
            ' The first click on play pauses, so the panel holds still while its lines are read.
            ui.Run(Sub() ui.Main.Btn_Play.PerformClick())
            ui.Run(Sub()
                       Dim m As Frm_Main = ui.Main
                       Assert.StartsWith("Track No.  1  /  1", m.LblDsp.Text)
                       Assert.Matches("2024/06/01  09:30:0\d", m.LblDsp.Text)
                       Assert.Matches("緯度: N  35\.\d\d\.\d{4}", m.LblDsp.Text)
                       Assert.Matches("経度: E 139\.\d\d\.\d{4}", m.LblDsp.Text)
                       Assert.Matches("前後\(X\): \d\.\d\d G", m.LblDsp.Text)
                       Assert.Matches("^ +\d+ km/h $", m.LblDspSpd.Text)
                       Assert.Equal("ノーマル", m.lblRecMode.Text)
                       Assert.True(m.PicBrk.Visible And m.PicLev_X.Visible And m.PicLev_Z.Visible)
                       Assert.False(m.PicSpeak.Visible)
                       ' X, Y and Z, lines 7 to 9, beside their bars and inside the panel.
                       For Each line As Integer In {7, 8, 9}
                           Dim bar As PictureBox = {m.PicLev_X, m.PicLev_Y, m.PicLev_Z}(line - 7)
                           ' Each bar's vertical centre must fall between the bottom of the line
                           ' above its own line and the bottom of its own line.
                           Assert.InRange(bar.Top + bar.Height \ 2, LineBottom(m, line - 1), LineBottom(m, line))
                       Next
                       ' The Z line, the ninth, must end inside the panel's height.
                       Assert.True(LineBottom(m, 9) <= m.PnlDsp.Height, "the Z line is cut")
                   End Sub)

            ' The graph: frame, position line and the shock mark ("Ｇ" in orange-red below the grid).
            Dim bmp As Bitmap = ui.Run(Function()
                                           ' The graph is drawn into a bitmap of its own size so
                                           ' that its pixels can be scanned.
                                           Dim b As New Bitmap(ui.Main.PicGraph.Width, ui.Main.PicGraph.Height)
                                           ui.Main.PicGraph.DrawToBitmap(b, New Rectangle(Point.Empty, b.Size))
                                           Return b
                                       End Function)
            Dim orangeRed As Boolean = False
            ' The scan skips the top 112 rows and the left 30 columns and looks for any pixel with
            ' strong red, middling green and little blue.
            For y As Integer = 112 To bmp.Height - 1
                For x As Integer = 30 To bmp.Width - 1
                    Dim c As Color = bmp.GetPixel(x, y)
                    If c.R > 200 AndAlso c.G > 40 AndAlso c.G < 100 AndAlso c.B < 40 Then orangeRed = True
                Next
            Next
            Assert.True(orangeRed, "no shock mark")

            ' Clicks left of the graph toggle a channel, clicks on it seek.
            Dim click = Sub(x As Integer, y As Integer) ui.Calls("PicGraph_MouseDown", ui.Main.PicGraph, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
            Dim dsp As Func(Of Frm_Main.MainDspData) = Function() CType(ui.Field("DspSet"), Frm_Main.MainDspData)
            ' Left of the graph, a click at y 75 clears the X channel and a click at y 105 sets
            ' the combined channel.
            click(10, 75)
            Assert.False(dsp().blnG_X)
            click(10, 105)
            Assert.True(dsp().blnG_C)
            Dim stepPx As Single = CSng(ui.Field("fltGrStep"))
            ' The plot starts at x 30, and fltGrStep is the pixel width of one unit of position:
            ' with a step of 20, x 70 seeks to 2, checked to one decimal.
            click(CInt(30 + 2 * stepPx), 50)
            Assert.Equal(2.0, Position(ui), 1)
        End Using
    End Sub

    <Fact>
    Public Sub Controls_PlayPauseReplaySlowMotionSliderAndTracks()
        ' 10 files of 2 s: segment 0 holds 8 of them (16 s), segment 1 the last 2 (4 s).
        Using ui As Ui = Open(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 10})
            ui.WaitFor(Function() mdlAvi.Sys.intMkComp(0) = 1, 60, "conversion")
            ui.Run(Sub() ui.Main.Btn_Play.PerformClick())
            ' The first click pauses and shows Play.png, and the second resumes.
            Assert.Equal(FilterGraphManager.GraphState.Pause, ui.Run(Function() Graph(ui).State))
            Assert.Equal("Play.png", ui.Run(Function() ui.Main.Btn_Play.ImageKey))
            ui.Run(Sub() ui.Main.Btn_Play.PerformClick())
            Assert.Equal(FilterGraphManager.GraphState.Play, ui.Run(Function() Graph(ui).State))

            ' The slider seeks.
            ui.Run(Sub()
                       ui.Main.TBar_Position.Value = 1000
                       ' Setting Value does not raise Scroll, so the scroll handler is called
                       ' directly to seek.
                       ui.Calls("TBar_Position_Scroll", ui.Main.TBar_Position, EventArgs.Empty)
                   End Sub)
            Assert.InRange(Position(ui), 10.0, 10.5)

            ' Slow forward and slow back move 0.5 s each second.
            ui.Run(Sub() ui.Main.Btn_FSlw.PerformClick())
            Dim p0 As Double = Position(ui)
            ' 2.6 s at half speed should move about 1.3; the range 0.9 to 1.6 allows for timing.
            Thread.Sleep(2600)
            Assert.Equal("コマ送り中", ui.Run(Function() ui.Main.SBLbl_Status.Text))
            Assert.InRange(Position(ui) - p0, 0.9, 1.6)
            ui.Run(Sub() ui.Main.Btn_BSlw.PerformClick())
            p0 = Position(ui)
            Thread.Sleep(2600)
            Assert.Equal("コマ戻し中", ui.Run(Function() ui.Main.SBLbl_Status.Text))
            Assert.InRange(p0 - Position(ui), 0.9, 1.6)
            ' A second click on slow back ends it before the jump near the end.
            ui.Run(Sub() ui.Main.Btn_BSlw.PerformClick())

            ' Near the end of segment 0 the next one follows by itself.
            ui.Run(Sub() Graph(ui).CurrentPosition = Graph(ui).Duration - 2)
            ' Two before the end of segment 0, the program loads segment 1 on its own, and
            ' mstrFileName then reads "1".
            ui.WaitFor(Function() CStr(ui.Field("mstrFileName")) = "1", 30, "segment 1")
            Assert.Equal(4.0, ui.Run(Function() Graph(ui).Duration), 3)
            ' intTotalTime still reads 16, the length of segment 0's eight files of 2 s.
            Assert.Equal(16, CInt(ui.Field("intTotalTime")))
            ' Segment 1's map page is written once that segment is shown.
            Assert.True(File.Exists(SavePath() & "20240601090000_1.html"))

            ' Previous track, next track, and replay from the start.
            ui.WaitFor(Function() ui.Main.Btn_Back.ImageKey = "Back_ch.png", 30, "the back button")
            ' Back returns to segment 0 once its button shows Back_ch.png, and forward then goes
            ' to segment 1.
            ui.Run(Sub() ui.Main.Btn_Back.PerformClick())
            Assert.Equal("0", CStr(ui.Field("mstrFileName")))
            ui.WaitFor(Function() ui.Main.Btn_Fore.ImageKey = "Forw_ch.png", 30, "the forward button")
            ui.Run(Sub() ui.Main.Btn_Fore.PerformClick())
            Assert.Equal("1", CStr(ui.Field("mstrFileName")))
            ui.WaitFor(Function() ui.Main.Btn_Stop.ImageKey = "Return.png", 30, "the replay button")
            ' Replay, shown as Return.png on the stop button, goes back to segment 0 within its
            ' first second and keeps playing.
            ui.Run(Sub() ui.Main.Btn_Stop.PerformClick())
            Assert.Equal("0", CStr(ui.Field("mstrFileName")))
            Assert.InRange(Position(ui), 0.0, 1.0)
            Assert.Equal(FilterGraphManager.GraphState.Play, ui.Run(Function() Graph(ui).State))
        End Using
    End Sub

    <Fact>
    Public Sub Map_PageWrittenFromGpsRows_CloseButtonReturnsToOpeningPage()
        Using ui As Ui = Open(New SdCard.CardOptions)
            Dim page As String = SavePath() & "20240601093000_0.html"
            Dim html As String = File.ReadAllText(page)
            ' The page lists longitude then latitude, with a comma after the last pair before the
            ' closing bracket.
            Assert.Matches("139\.\d{6},35\.\d{6},\r\n\];", html)
            Assert.Contains("onload=""onLoad()""", html)
            ' The html2 file holds only rows of longitude, latitude and 10.
            Assert.Matches("^(139\.\d{6},35\.\d{6},10\r\n)+$", File.ReadAllText(page & "2"))
            ' The script the page loads sits beside it in the save folder.
            Assert.Contains("function onCt_Up()", File.ReadAllText(SavePath() & "isfv.js"))

            ' Showing the map page brings the close button; it brings back the opening page.
            ui.Run(Sub() ui.Main.WebBrowser1.Navigate(page))
            ' Showing the page brings up the close button, and clicking it returns the browser to
            ' ApTemp/isfv_op.html with the button hidden.
            ui.WaitFor(Function() ui.Main.PicGmpClose.Visible, 10, "the close-map button")
            ui.Calls("PicGmpClose_Click", ui.Main.PicGmpClose, EventArgs.Empty)
            ui.Run(Sub()
                       Assert.EndsWith("ApTemp/isfv_op.html", ui.Main.WebBrowser1.Url.LocalPath)
                       Assert.False(ui.Main.PicGmpClose.Visible)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub JpegExport_SavesTheFrameShownOnTheDesktop()
        Using ui As Ui = Open(New SdCard.CardOptions)
            ' Pausing first makes the saved frame the one on screen.
            ui.Run(Sub() ui.Main.Btn_Play.PerformClick())
            Dim before As DateTime = DateTime.Now
            ui.Run(Sub() ui.Main.Btn_MkJpg.PerformClick())
            ' Exactly one JPEG may appear on the desktop, since Single throws otherwise, and its
            ' name is two groups of six digits.
            Dim saved As String = Directory.GetFiles(Desktop(), "*.jpg").Single()
            Assert.Matches("^\d{6}_\d{6}\.jpg$", Path.GetFileName(saved))
            Using img As New Bitmap(saved), frame As New Bitmap(640, 480)
                Assert.Equal(New Size(640, 480), img.Size)
                ' The background of recording 3's frames, away from the text.
                Dim c As Color = img.GetPixel(600, 40)
                ' The pixel's red must exceed both green and blue by more than 40.
                Assert.True(c.R > c.G + 40 AndAlso c.R > c.B + 40, "not the frame shown: " & c.ToString())
            End Using
            File.Delete(saved)
        End Using
    End Sub

    <Fact>
    Public Sub AviExport_JoinsSegmentsWithSrtAndKml()
        Using ui As Ui = Open(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 10})
            ui.WaitFor(Function() mdlAvi.Sys.intMkComp(0) = 1, 60, "conversion")
            ui.Run(Sub() ui.Main.Btn_Play.PerformClick())
            ' BeginInvoke posts the click without waiting for it, because the export blocks on its
            ' folder dialog and its closing message box, which the test answers next.
            ui.Main.BeginInvoke(Sub() ui.Main.BtnMkData.PerformClick())
            ChooseDesktop()
            Ui.Answer("ファイル作成終了しました", DialogResult.OK)
            Dim avi As String = Directory.GetFiles(Desktop(), "20240601090000_*.avi").Single()
            Dim bytes() As Byte = File.ReadAllBytes(avi)
            ' Both segments are joined into one AVI of 100 frames, and the RIFF size at offset 4
            ' is the file length less 8.
            Assert.Equal(100, BitConverter.ToInt32(bytes, 48))
            Assert.Equal(bytes.Length - 8, BitConverter.ToInt32(bytes, 4))
            ' Subtitle and KML files share the AVI's name and are read as Shift_JIS.
            Dim srt As String = File.ReadAllText(Path.ChangeExtension(avi, ".srt"), Text.Encoding.GetEncoding("shift_jis"))
            ' The subtitles hold an entry spanning the one second from 19 to 20.
            Assert.Contains("00:00:19.000 --> 00:00:20.000", srt)
            Assert.Contains("Speed:", srt)
            Dim kml As String = File.ReadAllText(Path.ChangeExtension(avi, ".kml"), Text.Encoding.GetEncoding("shift_jis"))
            ' The KML coordinates follow the map rows: longitude, latitude, 10.
            Assert.Matches("<coordinates>\s*139\.\d{6},35\.\d{6},10", kml)
            Assert.EndsWith("</kml>", kml)
            ' Every file on the desktop is deleted after the checks.
            For Each f As String In Directory.GetFiles(Desktop())
                File.Delete(f)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub CsvExport_WritesTravelRecords_BrokenTravelDataShowsError()
        Using ui As New Ui()
            ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
            ' From the menu, with no recording open, the same button writes a CSV of travel
            ' records: a header and five rows.
            ui.Main.BeginInvoke(Sub() ui.Main.BtnMkData.PerformClick())
            ChooseDesktop()
            Ui.Answer("ファイル作成終了しました", DialogResult.OK)
            Dim csv As String = Directory.GetFiles(Desktop(), "*.csv").Single()
            Dim rows() As String = File.ReadAllLines(csv, Text.Encoding.GetEncoding("shift_jis"))
            Assert.StartsWith("ACC On時刻,ACC Off時刻,走行距離(Km)", rows(0))
            Assert.Equal(6, rows.Length)
            File.Delete(csv)
        End Using
        ' With the travel block's sum broken, the export shows an error instead.
        Using ui As New Ui(New SdCard.CardOptions With {.BrokenSum = "travel"})
            ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
            ui.Main.BeginInvoke(Sub() ui.Main.BtnMkData.PerformClick())
            ChooseDesktop()
            Ui.Answer("運行データの異常を検出しました", DialogResult.OK)
            ' No further box stays open after the error, and no CSV is written.
            Assert.Null(Ui.OpenBox(2))
            Assert.Empty(Directory.GetFiles(Desktop(), "*.csv"))
        End Using
    End Sub

    <Fact>
    Public Sub BackToMenu_StopsPlayers_WaitsForARunningConversion()
        Using ui As Ui = Open(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 10})
            ' Right after this ten-file recording opens, the status text is red.
            Assert.Equal(Color.Red, ui.Run(Function() ui.Main.SBLbl_Status.ForeColor))
            ' The click is posted because it brings up a message box that must be answered before
            ' the menu comes back.
            ui.Main.BeginInvoke(Sub() ui.Main.Btn_Menu.PerformClick())
            Ui.Answer("データ読込み中です", DialogResult.OK)
            ui.WaitFor(Function() ui.Main.Pnl_Menu.Left = 0, 60, "the menu")
            ui.Run(Sub()
                       ' Back at the menu, both graphs are emptied, the export button shows
                       ' csv.png again, the slider reads 0, and the worker is idle.
                       Assert.Equal(0.0, CType(Ui.Member(ui.Main, "mGrp"), FilterGraphManager).Duration)
                       Assert.Equal(0.0, CType(Ui.Member(ui.Main, "mGrp2"), FilterGraphManager).Duration)
                       Assert.Equal("csv.png", ui.Main.BtnMkData.ImageKey)
                       Assert.Equal(0, ui.Main.TBar_Position.Value)
                   End Sub)
            Assert.False(ui.Run(Function() ui.Main.BgWorker1.IsBusy))
        End Using
    End Sub

End Class
