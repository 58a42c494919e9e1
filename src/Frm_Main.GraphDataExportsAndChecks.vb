' Draws a four-channel sensor graph (X, Y, Z, C) with event markers, sets up shared control
' handlers, tooltips and button images, and exports a JPEG of the current video frame and a
' Shift_JIS CSV of trip records. The system-file checks keep whichever of system.sys and
' backup.sys passes its section checks and has the newer stamp. They record that choice in
' intSystemFileNo, then require every numbered .dat header to carry the same key as file 0. Trip
' export reads a fixed 56320-byte region, checks its trailing checksum, falls back to backup.sys
' on failure, and walks a ring of 1000 records of 56 bytes each. PrFncAddSum supplies every
' checksum compared here.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class Frm_Main
    Inherits Form

    ''' <summary>
    ''' Paints the graph onto e.Graphics. It picks a vertical scale from the largest stored axis
    ''' maximum, then draws the axis labels and a legend. For each enabled channel it then draws one
    ''' segment per horizontal step, from sample intNo to sample intNo + 2. JpgComm is read at even
    ''' indices only, so each step consumes two entries.
    ''' </summary>
    Private Sub PrSubWrGrpData(ByVal pintKind As Integer, ByVal e As PaintEventArgs)

        Dim myFont As New Font("MS UI Gothic", 9)  'フォント
        Dim intNo, intGMax As Integer, myPen As New Pen(Color.SpringGreen, 1.5)
        Dim fltScale As Single, fltWork2 As Single

        ' Ends with the largest of the X, Y and Z maxima; a tie between X and Y goes to Y, and any
        ' tie with Z goes to Z. For X=120, Y=90, Z=60 the result is 120.
        intGMax = HdGraph_OUT.intGMax_Z
        If HdGraph_OUT.intGMax_X > HdGraph_OUT.intGMax_Y Then
            If HdGraph_OUT.intGMax_X > HdGraph_OUT.intGMax_Z Then
                intGMax = HdGraph_OUT.intGMax_X
            End If
        Else
            If HdGraph_OUT.intGMax_Y > HdGraph_OUT.intGMax_Z Then
                intGMax = HdGraph_OUT.intGMax_Y
            End If
        End If
        ' Four bands choose a pixel scale and matching top and middle labels. For a maximum of 120
        ' the 100–150 band applies: the labels are 1.50 and 0.75, and a reading of 90 plots 60
        ' pixels above DEF_POSY_END (90 × 0.67 = 60.3, rounded by CInt).
        If intGMax > 150 Then
            e.Graphics.DrawString("2.00", myFont, Brushes.WhiteSmoke, 5, 5)
            e.Graphics.DrawString("1.00", myFont, Brushes.White, 5, 55)
            fltScale = 1 / 2
        ElseIf intGMax > 100 Then
            e.Graphics.DrawString("1.50", myFont, Brushes.WhiteSmoke, 5, 5)
            e.Graphics.DrawString("0.75", myFont, Brushes.White, 5, 55)
            fltScale = 0.67
        ElseIf intGMax > 50 Then
            e.Graphics.DrawString("1.00", myFont, Brushes.WhiteSmoke, 5, 5)
            e.Graphics.DrawString("0.50", myFont, Brushes.White, 5, 55)
            fltScale = 1
        Else
            e.Graphics.DrawString("0.50", myFont, Brushes.WhiteSmoke, 5, 5)
            e.Graphics.DrawString("0.25", myFont, Brushes.White, 5, 55)
            fltScale = 2
        End If

        ' Each channel gets a boxed legend label; a short coloured bar inside marks the channels
        ' currently enabled in DspSet.
        e.Graphics.DrawString("X: ", myFont, Brushes.SlateBlue, 2, 71)
        e.Graphics.DrawString("Y: ", myFont, Brushes.SlateBlue, 2, 81)
        e.Graphics.DrawString("Z: ", myFont, Brushes.SlateBlue, 2, 91)
        e.Graphics.DrawString("C: ", myFont, Brushes.SlateBlue, 2, 101)

        myPen.Brush = Brushes.WhiteSmoke
        e.Graphics.DrawRectangle(myPen, 1, 70, 27, 10)
        e.Graphics.DrawRectangle(myPen, 1, 80, 27, 10)
        e.Graphics.DrawRectangle(myPen, 1, 90, 27, 10)
        e.Graphics.DrawRectangle(myPen, 1, 100, 27, 10)

        If DspSet.blnG_X = True Then
            myPen.Brush = Brushes.Lime
            e.Graphics.DrawLine(myPen, 15, 75, 26, 75)
        End If
        If DspSet.blnG_Y = True Then
            myPen.Brush = Brushes.DeepSkyBlue
            e.Graphics.DrawLine(myPen, 15, 85, 26, 85)
        End If
        If DspSet.blnG_Z = True Then
            myPen.Brush = Brushes.Orchid
            e.Graphics.DrawLine(myPen, 15, 95, 26, 95)
        End If
        If DspSet.blnG_C = True Then
            myPen.Brush = Brushes.DarkOrange
            e.Graphics.DrawLine(myPen, 15, 105, 26, 105)
        End If

        myPen.DashStyle = Drawing2D.DashStyle.Solid

        ' intNo advances by 2 per step. The loop stops once intNo \ 2 passes the track's duration
        ' in DbDurat (when that is positive), or when intNo + 2 would fall outside JpgComm. The
        ' second check is what keeps the JpgComm(intNo + 2) reads below in range.
        intNo = 0
        For fltWork2 = DEF_POSX_START To DEF_POSX_END Step fltGrStep
            If DbDurat(mstrFileName) > 0 Then
                ' With a duration of 30, intNo values 0 through 60 are drawn (31 segments) and the
                ' loop exits at intNo = 62.
                If intNo \ 2 > CInt(DbDurat(mstrFileName)) Then
                    Exit For
                End If
                If intNo >= JpgComm.Length - 2 Then
                    Exit For
                End If
            Else
                If intNo >= JpgComm.Length - 2 Then
                    Exit For
                End If
            End If

            If DspSet.blnG_X = True Then
                e.Graphics.DrawString("X: ", myFont, Brushes.White, 2, 70)
                myPen.Brush = Brushes.Lime
                ' Screen y grows downward, so the scaled value is subtracted from DEF_POSY_END;
                ' each segment joins this step's x to the next step's x.
                e.Graphics.DrawLine(myPen, fltWork2, DEF_POSY_END - CInt(JpgComm(intNo).intSenX_G * fltScale), fltWork2 + fltGrStep, DEF_POSY_END - CInt(JpgComm(intNo + 2).intSenX_G * fltScale))
            End If
            If DspSet.blnG_Y = True Then
                e.Graphics.DrawString("Y: ", myFont, Brushes.White, 2, 80)
                myPen.Brush = Brushes.DeepSkyBlue
                e.Graphics.DrawLine(myPen, fltWork2, DEF_POSY_END - CInt(JpgComm(intNo).intSenY_G * fltScale), fltWork2 + fltGrStep, DEF_POSY_END - CInt(JpgComm(intNo + 2).intSenY_G * fltScale))
            End If

            If DspSet.blnG_Z = True Then
                e.Graphics.DrawString("Z: ", myFont, Brushes.White, 2, 90)
                myPen.Brush = Brushes.Orchid
                e.Graphics.DrawLine(myPen, fltWork2, DEF_POSY_END - CInt(JpgComm(intNo).intSenZ_G * fltScale), fltWork2 + fltGrStep, DEF_POSY_END - CInt(JpgComm(intNo + 2).intSenZ_G * fltScale))
            End If

            If DspSet.blnG_C = True Then
                e.Graphics.DrawString("C: ", myFont, Brushes.White, 2, 100)
                myPen.Brush = Brushes.DarkOrange
                e.Graphics.DrawLine(myPen, fltWork2, DEF_POSY_END - CInt(JpgComm(intNo).intSenC_G * fltScale), fltWork2 + fltGrStep, DEF_POSY_END - CInt(JpgComm(intNo + 2).intSenC_G * fltScale))
            End If

            ' Markers are drawn only on a rising edge: the count is nonzero here and was zero two
            ' entries back, or this is the first sample. A run of nonzero counts therefore yields
            ' a single marker at its start. The first argument to PrSubWrLine_Event selects the
            ' marker kind, 0, 1 or 2, as labelled.
            With JpgComm(intNo)
                If Not .intSfEvCnt = 0 Then
                    If intNo = 0 Then
                        PrSubWrLine_Event(0, fltWork2, e)  '安全運転報知
                    Else
                        If JpgComm(intNo - 2).intSfEvCnt = 0 Then
                            PrSubWrLine_Event(0, fltWork2, e)  '安全運転報知
                        End If
                    End If
                End If

                If Not .intShckCnt = 0 Then
                    If intNo = 0 Then
                        PrSubWrLine_Event(1, fltWork2, e)  '衝撃トリガ
                    Else
                        If JpgComm(intNo - 2).intShckCnt = 0 Then
                            PrSubWrLine_Event(1, fltWork2, e)  '衝撃トリガ
                        End If
                    End If
                End If

                If Not .intSwEvCnt = 0 Then
                    If intNo = 0 Then
                        PrSubWrLine_Event(2, fltWork2, e)  'SWトリガ
                    Else
                        If JpgComm(intNo - 2).intSwEvCnt = 0 Then
                            PrSubWrLine_Event(2, fltWork2, e)  'SWトリガ
                        End If
                    End If
                End If

            End With

            ' The step of 2 matches the intNo + 2 look-ahead used for each segment.
            intNo = intNo + 2
        Next

        ' After the loop, fltWork2 holds the x where drawing stopped, or the first value past
        ' DEF_POSX_END when the loop ran to the end. That places the hint at the graph's end. The
        ' hint shows only while the status label is not red and this track number is below
        ' Sys.MkAvi.intSaveNo; for track 4 it reads ≫ 6.
        If SBLbl_Status.ForeColor <> Color.Red AndAlso CInt(mstrFileName) + 1 < Sys.MkAvi.intSaveNo + 1 Then
            e.Graphics.DrawString("≫ " & (CInt(mstrFileName) + 2).ToString, myFont, Brushes.LawnGreen, fltWork2 - 5, 115)
        End If

        ' The font and pen are created on every paint, so they are released here each time.
        myFont.Dispose()
        myFont = Nothing
        myPen.Dispose()
        myPen = Nothing

    End Sub

    ''' <summary>
    ''' Clears the box through a temporary Graphics. The control does not retain this drawing, so
    ''' its next Paint draws over it.
    ''' </summary>
    Private Sub PrSubGrapClear(ByVal pPic As PictureBox)

        Dim gPic As Graphics = pPic.CreateGraphics()
        gPic.Clear(Color.Black)
        gPic.Dispose()
        gPic = Nothing

    End Sub

    ''' <summary>
    ''' Builds the control arrays used by index elsewhere and routes every picture box and radio
    ''' button to one shared click handler. Each call adds another handler per control, so this must
    ''' run only once per form instance.
    ''' </summary>
    Private Sub PrSubSetCtrls()

        Dim I As Integer

        Labels = {Label1, Label2, Label3, Label4, Label5, Label6}
        PictBoxs = {PictureBox1, PictureBox2, PictureBox3, PictureBox4, PictureBox5, PictureBox6}
        RadioButs = {RadioButton1, RadioButton2, RadioButton3}
        For I = 0 To PictBoxs.Length - 1
            AddHandler PictBoxs(I).Click, AddressOf PictBoxs_Click
        Next
        For I = 0 To RadioButs.Length - 1
            AddHandler RadioButs(I).Click, AddressOf RadioButs_Click
        Next

    End Sub

    ''' <summary>
    ''' The tooltip joins the form's components container, so it is disposed with the form. Delays
    ''' are in milliseconds: 0.8 s before the first display, 0.5 s between controls, 4 s visible.
    ''' Tips also show while the form is inactive.
    ''' </summary>
    Private Sub PrSubSetToolTip()

        ToolTip1 = New ToolTip(Me.components)
        With ToolTip1
            .InitialDelay = 800
            .ReshowDelay = 500
            .AutoPopDelay = 4000
            .ShowAlways = True

            .SetToolTip(Btn_Menu, "メニューに戻る")
            .SetToolTip(Btn_Play, "再生/停止")
            .SetToolTip(Btn_Stop, "リプレイ")
            .SetToolTip(Btn_Back, "前トラックに戻る")
            .SetToolTip(Btn_Fore, "次トラックに進む")
            .SetToolTip(Btn_MkJpg, "表示画像をJpg出力")
            .SetToolTip(BtnMkData, "データ出力")
            .SetToolTip(Btn_FSlw, "コマ送り")
            .SetToolTip(Btn_BSlw, "コマ戻し")

        End With
    End Sub

    ''' <summary>
    ''' Creates a placeholder page in ApTemp. It writes the embedded image as &lt;name&gt;.png and
    ''' an HTML page that shows it at 220 by 210 on black, with text selection blocked. The page
    ''' refers to the image by a relative name, so both files must stay in the same folder.
    ''' </summary>
    Private Sub PrSubInitGmapArea(pFileName As String)

        Dim bytInit() As Byte = My.Resources.isafe_lg

        File.WriteAllBytes(mdlFileCtrl.PuFncAppPath() + "ApTemp\" + pFileName + ".png", bytInit)
        bytInit = Nothing

        Dim strHtml As String = "<HTML><BODY onSelectStart=""return false"" bgcolor=""#000000"" >" +
                                "<IMG SRC=""" + pFileName + ".png"" WIDTH=""220"" HEIGHT=""210"" hspace=""10"" vspace=""10""></BODY ></HTML>"
        File.WriteAllText(mdlFileCtrl.PuFncAppPath() + "ApTemp\" + pFileName + ".html", strHtml)
        strHtml = Nothing

    End Sub

    ''' <summary>
    ''' Hides the playback-only controls and moves the menu panel to the left edge.
    ''' </summary>
    Private Sub PrSubSetControlForExit()

        PicWait.Visible = False
        VScrBar.Visible = False
        RadioButton1.Visible = False
        RadioButton2.Visible = False
        RadioButton3.Visible = False
        Btn_Config.Visible = False
        Btn_Switch.Visible = False
        Pnl_Menu.Left = 0

    End Sub

    ''' <summary>
    ''' Returns the start offset of track pTrNo as the sum of DbDurat(0) through DbDurat(pTrNo - 1).
    ''' Track 0, and any track past the end of DbDurat, give 0. The Double total is rounded to
    ''' Integer on return: durations 10.4 and 20.3 give 30.7, returned as 31.
    ''' </summary>
    Private Function PrFncTotalTime(ByVal pTrNo As Integer) As Integer

        Dim dblDura As Double, I As Integer

        If pTrNo = 0 Then

            Return 0

        End If

        If UBound(DbDurat, 1) < pTrNo - 1 Then

            Return 0

        End If

        dblDura = 0
        For I = 0 To pTrNo - 1
            dblDura = dblDura + DbDurat(I)
        Next
        Return dblDura

    End Function

    ''' <summary>
    ''' pFlag False selects the 30-suffixed image set and True the plain set; both sets must exist
    ''' in the buttons' ImageList under these keys.
    ''' </summary>
    Private Sub PrSubBtnImageChange(ByVal pFlag As Boolean)

        If pFlag = False Then
            Btn_Stop.ImageKey = "Return30.png"
            Btn_Back.ImageKey = "Back_ch30.png"
            Btn_BSlw.ImageKey = "BkSlow30.png"
            Btn_Play.ImageKey = "Play30.png"
            Btn_FSlw.ImageKey = "FwSlow30.png"
            Btn_Fore.ImageKey = "Forw_ch30.png"
            Btn_Menu.ImageKey = "Menu30.png"
        Else
            Btn_Stop.ImageKey = "Return.png"
            Btn_Back.ImageKey = "Back_ch.png"
            Btn_BSlw.ImageKey = "BkSlow.png"
            Btn_Play.ImageKey = "Play.png"
            Btn_FSlw.ImageKey = "FwSlow.png"
            Btn_Fore.ImageKey = "Forw_ch.png"
            Btn_Menu.ImageKey = "Menu.png"
        End If

    End Sub

    Private Sub PrSubMkJpg_Export(ByVal pGrp As DirectShowUtility.FilterGraphManager, ByVal pstrFilePath As String)

        Dim bmpFrame As Bitmap
        Dim iLen As Integer
        Dim ptrImg As IntPtr
        Dim iWidth, iHeight As Integer

        ' The first call, with a null buffer, only reports the required size in iLen; the second
        ' call fills the buffer allocated to that size.
        pGrp.IBasicVideo2.GetCurrentImage(iLen, IntPtr.Zero)
        ptrImg = Marshal.AllocHGlobal(iLen)
        pGrp.IBasicVideo2.GetCurrentImage(iLen, ptrImg)

        pGrp.IBasicVideo2.get_SourceWidth(iWidth)
        pGrp.IBasicVideo2.get_SourceHeight(iHeight)

        ' DirectShow returns the frame as a packed DIB with its rows stored bottom-up, so the
        ' Bitmap starts at the last row and uses a negative stride. For a width of 640, the stride
        ' is -2560 and the scan starts at ptrImg + iLen - 2560. This only holds for 32bpp frames
        ' whose pixel data ends the buffer.
        bmpFrame = New Bitmap(iWidth, iHeight, -(iWidth * 4), Imaging.PixelFormat.Format32bppRgb, CType(CLng(ptrImg) + (iLen - iWidth * 4), IntPtr))
        ' nBmp copies the pixels, so the saved JPEG no longer depends on the unmanaged buffer
        ' behind bmpFrame.
        Dim nBmp As New Bitmap(bmpFrame, iWidth, iHeight)
        nBmp.Save(pstrFilePath, Imaging.ImageFormat.Jpeg)

        ' bmpFrame points into ptrImg, so it must be disposed before the buffer is freed.
        bmpFrame.Dispose()
        Marshal.FreeHGlobal(ptrImg)
        nBmp.Dispose()
        bmpFrame = Nothing
        nBmp = Nothing

    End Sub

    ''' <summary>
    ''' Exports the trip records to a CSV at pcsvPath. The trip region is bytes 6656 to 62975 of
    ''' system.sys, and its last four bytes hold the checksum compared with PrFncAddSum over the
    ''' bytes before them. If system.sys fails, backup.sys is tried with the same layout. If both
    ''' fail, a warning is shown and False is returned without writing anything.
    ''' </summary>
    Private Function PrFncMkCsvTravel(ByVal pcsvPath As String) As Boolean

        Dim sjEnc As Encoding = Encoding.GetEncoding("shift_jis")
        Dim intStart, intEnd As Integer
        Dim bytSysFile(), bytProc() As Byte
        Dim FuncReturn As Boolean

        FuncReturn = False

        bytSysFile = File.ReadAllBytes(Sys.strRootDir & "system.sys")
        intStart = 6656
        intEnd = intStart + 56320
        ' ReDim takes an upper bound, so the array has one extra byte beyond the 56320 copied,
        ' left at zero.
        ReDim bytProc(intEnd - intStart)
        Buffer.BlockCopy(bytSysFile, intStart, bytProc, 0, intEnd - intStart)
        bytSysFile = Nothing

        If PrFncAddSum(bytProc, 0, 56316) <> BitConverter.ToUInt32(bytProc, 56316) Then
            bytProc = Nothing
            bytSysFile = File.ReadAllBytes(Sys.strRootDir & "backup.sys")
            ReDim bytProc(intEnd - intStart)
            Buffer.BlockCopy(bytSysFile, intStart, bytProc, 0, intEnd - intStart)
            bytSysFile = Nothing

            If PrFncAddSum(bytProc, 0, 56316) <> BitConverter.ToUInt32(bytProc, 56316) Then
                MessageBox.Show("運行データの異常を検出しました。" & vbCrLf & "本体にSDカードを挿入し、起動すると自動的に修復を行います。", "運行データ異常検出", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                bytProc = Nothing
                Return FuncReturn
            End If

        End If

        Call PrSubWrTravelData(bytProc, pcsvPath)
        FuncReturn = True
        bytProc = Nothing

        Return FuncReturn

    End Function

    ''' <summary>
    ''' Writes the CSV in Shift_JIS: a header row overwrites the file, then one row per record is
    ''' appended. The Int16 at offset 4 is the first record slot and the Int16 at offset 6 is the
    ''' record count. A count of zero returns before the file is touched. Records are 56 bytes from
    ''' offset 8 in a ring of 1000 slots, visited with wrap-around: start 998 and count 3 visit
    ''' slots 998, 999 and 0.
    ''' </summary>
    Private Sub PrSubWrTravelData(ByVal pbytDat() As Byte, ByVal pstrPath As String)

        Dim sjEnc As Encoding = Encoding.GetEncoding("shift_jis")
        Dim intCnt, intPoints, intTmp, I As Integer, strWork As String

        intPoints = BitConverter.ToInt16(pbytDat, 4)
        intCnt = BitConverter.ToInt16(pbytDat, 6)
        If intCnt = 0 Then
            Exit Sub
        End If

        Dim strOnTime, strOffTime, strDistance, strChkTime1, strChkTime2, strEvnt1, strEvnt2, strEvnt3, strEvnt4 As String
        Dim shtYear As Short, strBuf() As String, intWork As Integer

        strWork = "ACC On時刻,ACC Off時刻,走行距離(Km),アイドリング時間,速度超過時間,速度超過回数,安全運転報知回数,衝撃トリガ回数,SWトリガ回数" + vbCrLf
        File.WriteAllText(pstrPath, strWork, sjEnc)

        ' The count check comes after each write, so a negative count still produces one row.
        I = intPoints
        Do While True
            intTmp = PrFncChkTravelPmit(pbytDat, I)

            ' A record byte of 2 marks a valid timestamp: an Int16 year at +2, then month, day,
            ' hour, minute and second as single bytes at +4 to +8. These are formatted as
            ' yyyy/MM/dd, two spaces, then HH:mm:ss.
            If pbytDat(8 + I * 56) = 2 Then
                ReDim strBuf(10)
                shtYear = BitConverter.ToInt16(pbytDat, 10 + I * 56)
                strBuf(0) = shtYear.ToString("0000")
                strBuf(1) = "/"
                strBuf(2) = pbytDat(10 + I * 56 + 2).ToString("00")
                strBuf(3) = "/"
                strBuf(4) = pbytDat(10 + I * 56 + 3).ToString("00")
                strBuf(5) = "  "
                strBuf(6) = pbytDat(10 + I * 56 + 4).ToString("00")
                strBuf(7) = ":"
                strBuf(8) = pbytDat(10 + I * 56 + 5).ToString("00")
                strBuf(9) = ":"
                strBuf(10) = pbytDat(10 + I * 56 + 6).ToString("00")
                strOnTime = String.Concat(strBuf)
            Else
                strOnTime = "時刻情報がありません"
            End If

            ' The start time is read for every slot, but the other columns come only from slots
            ' whose bit is set in the validity map; otherwise they are left Nothing. The stop time
            ' uses the same layout 10 bytes further on.
            If intTmp = 1 Then
                If pbytDat(18 + I * 56) = 2 Then
                    ReDim strBuf(10)
                    shtYear = BitConverter.ToInt16(pbytDat, 20 + I * 56)
                    strBuf(0) = shtYear.ToString("0000")
                    strBuf(1) = "/"
                    strBuf(2) = pbytDat(20 + I * 56 + 2).ToString("00")
                    strBuf(3) = "/"
                    strBuf(4) = pbytDat(20 + I * 56 + 3).ToString("00")
                    strBuf(5) = "  "
                    strBuf(6) = pbytDat(20 + I * 56 + 4).ToString("00")
                    strBuf(7) = ":"
                    strBuf(8) = pbytDat(20 + I * 56 + 5).ToString("00")
                    strBuf(9) = ":"
                    strBuf(10) = pbytDat(20 + I * 56 + 6).ToString("00")
                    strOffTime = String.Concat(strBuf)
                Else
                    strOffTime = "時刻情報がありません"
                End If
                '走行距離
                intWork = BitConverter.ToInt32(pbytDat, 28 + I * 56)
                ' The Int32 is in thousandths of a kilometre: 12345 becomes 12.345 and 7 becomes
                ' 0.007.
                strDistance = (intWork \ 1000).ToString + "." + (intWork Mod 1000).ToString("000")

                'アイドリング時間
                intWork = BitConverter.ToInt32(pbytDat, 32 + I * 56)
                ' Seconds are shown as h:mm:ss. From one hour up, the hour is not zero-padded
                ' (3725 gives 1:02:05); below an hour the hour is a fixed 00 (125 gives 00:02:05).
                If intWork >= 3600 Then
                    ReDim strBuf(4)
                    strBuf(0) = (intWork \ 3600).ToString
                    strBuf(1) = ":"
                    strBuf(2) = ((intWork \ 60) Mod 60).ToString("00")
                    strBuf(3) = ":"
                    strBuf(4) = (intWork Mod 60).ToString("00")
                    strChkTime1 = String.Concat(strBuf)
                Else
                    strChkTime1 = "00:" + ((intWork \ 60) Mod 60).ToString("00") + ":" + (intWork Mod 60).ToString("00")
                End If

                'スピード超過
                intWork = BitConverter.ToInt32(pbytDat, 36 + I * 56)
                ' Same h:mm:ss formatting as the idle time, applied to the Int32 at +28.
                If intWork >= 3600 Then
                    ReDim strBuf(4)
                    strBuf(0) = (intWork \ 3600).ToString
                    strBuf(1) = ":"
                    strBuf(2) = ((intWork \ 60) Mod 60).ToString("00")
                    strBuf(3) = ":"
                    strBuf(4) = (intWork Mod 60).ToString("00")
                    strChkTime2 = String.Concat(strBuf)
                Else
                    strChkTime2 = "00:" + ((intWork \ 60) Mod 60).ToString("00") + ":" + (intWork Mod 60).ToString("00")
                End If

                ' The four Int16 counts at +32 to +38 fill the last four header columns in order.
                strEvnt1 = CStr(BitConverter.ToInt16(pbytDat, 40 + I * 56))
                strEvnt2 = CStr(BitConverter.ToInt16(pbytDat, 42 + I * 56))
                strEvnt3 = CStr(BitConverter.ToInt16(pbytDat, 44 + I * 56))
                strEvnt4 = CStr(BitConverter.ToInt16(pbytDat, 46 + I * 56))

            Else

                strOffTime = Nothing
                strDistance = Nothing
                strChkTime1 = Nothing
                strChkTime2 = Nothing
                strEvnt1 = Nothing
                strEvnt2 = Nothing
                strEvnt3 = Nothing
                strEvnt4 = Nothing
            End If

            ' String.Concat treats Nothing as empty text, so an invalid slot still yields nine
            ' comma-separated fields.
            strBuf = {strOnTime, ",", strOffTime, ",", strDistance, ",", strChkTime1, ",", strChkTime2,
                                    ",", strEvnt1, ",", strEvnt2, ",", strEvnt3, ",", strEvnt4, vbCrLf}
            strWork = String.Concat(strBuf)
            File.AppendAllText(pstrPath, strWork, sjEnc)

            intCnt = intCnt - 1
            If intCnt <= 0 Then
                Exit Sub
            End If

            ' The ring holds 1000 records, so slot 999 wraps to 0; the validity map starts right
            ' after the ring, at 56008 = 8 + 1000 × 56.
            If I >= 999 Then
                I = 0
            Else
                I += 1
            End If

        Loop

    End Sub

    ''' <summary>
    ''' 運行データ（ファイル）の有効データを示す番号のを取得
    ''' </summary>
    ''' <param name="pbytData">運行データ(BYTE()バイナリ情報)</param>
    ''' <param name="pintNo">取得バイナリデータシーケンス(Integer)</param>
    ''' <returns>0 = 対象情報なし、1=情報あり</returns>
    ''' <remarks>運行データの有効フラグ 0 = 無効、1 = 有効</remarks>
    Private Function PrFncChkTravelPmit(ByVal pbytData() As Byte, ByVal pintNo As Integer) As Integer

        Dim intPlace, intBit As Integer, bytData As Byte

        ' Bits are taken least-significant first: slot 13 reads byte 56009, bit 5 (mask 32).
        intPlace = pintNo \ 8
        intBit = pintNo - intPlace * &H8
        bytData = pbytData(56008 + intPlace)

        If (bytData And (1 << intBit)) = 0 Then
            Return 0
        Else
            Return 1
        End If

    End Function
    ''' <summary>
    ''' Chooses between system.sys and backup.sys and checks the video headers. Each file's stamp
    ''' comes from PrFncChkSystemFile, where -1 means the file failed. A single valid file is used;
    ''' when both are valid the higher stamp wins, with a tie going to system.sys. Returns False
    ''' when neither file is valid or any header check fails. Otherwise it returns True, with pKey
    ''' holding the key read from file 0.
    ''' </summary>
    Private Function PrFncIniChkSystem(ByVal pID As Integer, ByRef pKey As UInteger) As Boolean

        Dim bytSys() As Byte, intDatCount, intFNo As Integer
        Dim lngSysStamp, lngBkupStamp As Long

        Dim FncReturn As Boolean = False
        ' Reset on every call; only the empty-data branch below sets it to 1.
        intAllDataZero = 0

        intSystemFileNo = 0
        lngSysStamp = PrFncChkSystemFile("system.sys")
        lngBkupStamp = PrFncChkSystemFile("backup.sys")
        If lngSysStamp = -1 Then
            If Not lngBkupStamp = -1 Then
                intSystemFileNo = 1
            Else
                Exit Function
            End If
        Else
            If Not lngBkupStamp = -1 Then
                If lngSysStamp >= lngBkupStamp Then
                    intSystemFileNo = 0
                Else
                    intSystemFileNo = 1
                End If
            Else
                intSystemFileNo = 0
            End If
        End If

        Dim strFile As String
        If intSystemFileNo = 0 Then
            strFile = "system.sys"
        Else
            strFile = "backup.sys"
        End If

        bytSys = File.ReadAllBytes(Sys.strRootDir & strFile)
        ' A zero Int16 at offset &H16, together with a matching header checksum, means there is
        ' nothing to play. The user is warned and True is returned with intAllDataZero = 1, before
        ' any header check, so pKey is left unchanged.
        If BitConverter.ToInt16(bytSys, &H16) = 0 Then
            Dim uintSum As UInteger = PrFncAddSum(bytSys, 0, 1020)
            If uintSum = BitConverter.ToUInt32(bytSys, 1020) Then
                MessageBox.Show("再生するデータがありません。", "SDカード確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                intAllDataZero = 1
                FncReturn = True
                Return FncReturn
            End If
        End If

        ' The file count comes from offset 8 when the word at offset 12 is zero, and from offset 4
        ' otherwise.
        If BitConverter.ToUInt32(bytSys, 12) = 0 Then
            intDatCount = BitConverter.ToInt32(bytSys, 8)
        Else
            intDatCount = BitConverter.ToInt32(bytSys, 4)
        End If

        ' File 0 supplies the key, and files 1 to intDatCount must then match it; a count of zero
        ' or less checks file 0 alone.
        If PrFncIniChkAviData(0, True, pKey) = False Then
            'すべてのAVIファイルからキーコード取得
            Exit Function
        End If
        For intFNo = 1 To intDatCount
            '存在するファイル数分のキー照合
            If PrFncIniChkAviData(intFNo, False, pKey) = False Then
                Exit Function
            Else
                ' Processes pending window messages between header reads, which can span many
                ' files.
                System.Windows.Forms.Application.DoEvents()
            End If
        Next

        FncReturn = True
        bytSys = Nothing

        Return FncReturn

    End Function
    ''' <summary>
    ''' Checks one system file and returns the UInt32 stamp at offset 48 widened to Long, or -1 on
    ''' any failed check. A UInteger never becomes a negative Long, so -1 cannot be mistaken for a
    ''' stamp. The file has three sections: 0–1023, 1024–2559 and 2560–6143. Each must start with a
    ''' word that is zero or has bit &amp;H80 set, and must end with its PrFncAddSum checksum. The
    ''' later sections repeat the stamp at 1036 and 6132, and the third also needs the fixed marker
    ''' at 6136.
    ''' </summary>
    Private Function PrFncChkSystemFile(ByVal pFileName As String) As Long

        Dim bytSys() As Byte, uData, uSum As UInteger

        Dim FuncReturn As Long = -1

        ' File.ReadAllBytes raises an exception for a missing or unreadable file; only failed
        ' content checks return -1.
        bytSys = File.ReadAllBytes(Sys.strRootDir & pFileName)
        If Not ((BitConverter.ToUInt32(bytSys, 0) And &H80) = &H80) Then
            If Not BitConverter.ToUInt32(bytSys, 0) = 0 Then
                Return FuncReturn
            End If
        End If
        uData = BitConverter.ToUInt32(bytSys, 48)
        uSum = PrFncAddSum(bytSys, 0, 1020)
        If uSum <> BitConverter.ToUInt32(bytSys, 1020) Then
            Return FuncReturn
        End If

        If Not ((BitConverter.ToUInt32(bytSys, 1024) And &H80) = &H80) Then
            If Not BitConverter.ToUInt32(bytSys, 1024) = 0 Then
                Return FuncReturn
            End If
        End If

        If Not uData = BitConverter.ToUInt32(bytSys, 1036) Then
            Return FuncReturn
        End If

        uSum = PrFncAddSum(bytSys, 1024, 2556)
        If uSum <> BitConverter.ToUInt32(bytSys, 2556) Then
            Return FuncReturn
        End If


        If Not ((BitConverter.ToUInt32(bytSys, 2560) And &H80) = &H80) Then
            If Not BitConverter.ToUInt32(bytSys, 2560) = 0 Then
                Return FuncReturn
            End If
        End If

        If Not uData = BitConverter.ToUInt32(bytSys, 6132) Then
            Return FuncReturn
        End If

        uSum = &H11223344
        If uSum <> BitConverter.ToUInt32(bytSys, 6136) Then
            Return FuncReturn
        End If

        uSum = PrFncAddSum(bytSys, 2560, 6140)
        If uSum <> BitConverter.ToUInt32(bytSys, 6140) Then
            Return FuncReturn
        End If

        FuncReturn = uData
        bytSys = Nothing

        Return FuncReturn

    End Function
    ''' <summary>
    ''' Checks one video header. Bit &amp;H80 of the first word must be set; a zero word is not
    ''' accepted here. The Int32 at offset 56 must equal pFNo, and the sum must be at 508. When pFlg
    ''' is True, the key at offset 24 is captured; otherwise it must match pKey. For file 123 the
    ''' name is "23.dat" in folder Int(123 / 100).
    ''' </summary>
    Private Function PrFncIniChkAviData(ByVal pFNo As Integer, ByVal pFlg As Boolean, ByRef pKey As UInteger) As Boolean

        Dim bytAVIHda() As Byte, strPath As String, uintWork As UInteger
        Dim fStrm As FileStream

        Dim FncReturn As Boolean = False
        ' Int(pFNo / 100) floors the quotient, so files 0 to 99 sit in folder 0 and files 100 to
        ' 199 in folder 1.
        strPath = Sys.strRootDir + CStr(Int(pFNo / 100)) + "\" + CStr(pFNo Mod 100) + ".dat"
        ' Any open or read failure, such as a missing file, yields False.
        Try
            fStrm = New FileStream(strPath, FileMode.Open, FileAccess.Read)
            ' ReDim gives 513 bytes. The count returned by Read is not checked, so bytes past the
            ' end of a short file stay zero.
            ReDim bytAVIHda(512)
            fStrm.Read(bytAVIHda, 0, bytAVIHda.Length)
            fStrm.Close()
        Catch ex As Exception
            Exit Function
        End Try

        If Not ((BitConverter.ToUInt32(bytAVIHda, 0) And &H80) = &H80) Then
            Exit Function
        End If

        If Not pFNo = BitConverter.ToInt32(bytAVIHda, 56) Then
            Exit Function
        End If
        ' The fixed marker at 504 sits just before the checksum word at 508, as in the third
        ' section of the system file.
        uintWork = &H11223344
        If Not uintWork = BitConverter.ToUInt32(bytAVIHda, 504) Then
            Exit Function
        End If
        uintWork = PrFncAddSum(bytAVIHda, 0, 508)
        If Not uintWork = BitConverter.ToUInt32(bytAVIHda, 508) Then
            Exit Function
        End If
        If pFlg = True Then
            pKey = BitConverter.ToUInt32(bytAVIHda, 24)
        Else
            If Not pKey = BitConverter.ToUInt32(bytAVIHda, 24) Then
                Exit Function
            End If
        End If

        FncReturn = True
        bytAVIHda = Nothing

        Return FncReturn

    End Function


End Class
