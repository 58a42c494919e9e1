Option Strict On
Option Explicit On

Module mdlAvi
#Region "定数"

    ''' <summary>
    ''' Offsets into the system-area buffer used by PrSubSetSysData_All. The first chapter and the
    ''' chapter count are Int16 values at 20 and 22. Byte 24 starts a bitmap with one bit per
    ''' chapter. Each chapter owns a 4-byte slot at 108 + chapter * 4 holding its start and end file
    ''' numbers as Int16 values. The bitmap at 508 has one bit per file number.
    ''' </summary>
    Private Const DEF_AOF_FLMAX As Integer = 4
    Private Const DEF_AOF_CPOLD As Integer = 20
    Private Const DEF_AOF_CPCNT As Integer = 22
    Private Const DEF_AOF_CPPMT As Integer = 24
    Private Const DEF_AOF_FNOST As Integer = 108
    Private Const DEF_AOF_FNOED As Integer = 110
    Private Const DEF_AOF_ALUSE As Integer = 508


    ''' <summary>
    ''' Field offsets of one chapter record in a table read by PrSubSetSysData_Trg. The base is
    ''' DEF_SOF_START for the first table and 2560 for the second, and each record starts at base +
    ''' chapter * DEF_EOF_JPGTR (112 bytes). Each trio is start, event and end: Int16 file numbers,
    ''' then Int32 data offsets, then Int32 index offsets. DEF_SOF_DTMAX is the chapter wrap limit
    ''' for the first table and also the minimum frame count a single-file chapter needs in
    ''' PrSubSetSysData_All.
    ''' </summary>
    Private Const DEF_SOF_START As Integer = 1024
    Private Const DEF_SOF_CPOLD As Integer = 4
    Private Const DEF_SOF_CPCNT As Integer = 6
    Private Const DEF_SOF_FNOST As Integer = 78
    Private Const DEF_SOF_FNOTR As Integer = DEF_SOF_FNOST + 2
    Private Const DEF_SOF_FNOED As Integer = DEF_SOF_FNOST + 4
    Private Const DEF_SOF_FOFST As Integer = DEF_SOF_FNOED + 2
    Private Const DEF_SOF_FOFTR As Integer = DEF_SOF_FOFST + 4
    Private Const DEF_SOF_FOFED As Integer = DEF_SOF_FOFST + 8
    Private Const DEF_SOF_IOFST As Integer = DEF_SOF_FOFED + 4
    Private Const DEF_SOF_IOFTR As Integer = DEF_SOF_IOFST + 4
    Private Const DEF_SOF_IOFED As Integer = DEF_SOF_IOFST + 8
    Private Const DEF_SOF_DTMAX As Integer = 10

    ''' <summary>
    ''' The same record layout, extended with Int32 JPEG sizes and Int64 start, event and end times
    ''' at 120, 128 and 136. DEF_EOF_DTMAX is the chapter wrap limit for the second table. In
    ''' PuSubGetJpgComment it is also the minimum number of seconds before event-centred sampling
    ''' applies.
    ''' </summary>
    Private Const DEF_EOF_START As Integer = 1536
    Private Const DEF_EOF_CPOLD As Integer = 4
    Private Const DEF_EOF_CPCNT As Integer = 6
    Private Const DEF_EOF_FNOST As Integer = 78
    Private Const DEF_EOF_FNOTR As Integer = DEF_EOF_FNOST + 2
    Private Const DEF_EOF_FNOED As Integer = DEF_EOF_FNOST + 4
    Private Const DEF_EOF_FOFST As Integer = DEF_EOF_FNOED + 2
    Private Const DEF_EOF_FOFTR As Integer = DEF_EOF_FOFST + 4
    Private Const DEF_EOF_FOFED As Integer = DEF_EOF_FOFST + 8
    Private Const DEF_EOF_IOFST As Integer = DEF_EOF_FOFED + 4
    Private Const DEF_EOF_IOFTR As Integer = DEF_EOF_IOFST + 4
    Private Const DEF_EOF_IOFED As Integer = DEF_EOF_IOFST + 8
    Private Const DEF_EOF_JPGST As Integer = DEF_EOF_IOFED + 4
    Private Const DEF_EOF_JPGTR As Integer = DEF_EOF_JPGST + 4
    Private Const DEF_EOF_JPGED As Integer = DEF_EOF_JPGST + 8
    Private Const DEF_EOF_JPEST As Integer = DEF_EOF_JPGED + 4
    Private Const DEF_EOF_JPETR As Integer = DEF_EOF_JPEST + 8
    Private Const DEF_EOF_JPEED As Integer = DEF_EOF_JPEST + 16
    Private Const DEF_EOF_DTMAX As Integer = 30

    Private Const DEF_POF_START As Integer = 3584
    Private Const DEF_POF_ONOFF As Integer = &H19
    Private Const DEF_POF_WORD1 As Integer = &H76
    Private Const DEF_POF_WORD2 As Integer = &HDB
    Private Const DEF_POF_WORD3 As Integer = &H1BC
    Private Const DEF_POF_WORD4 As Integer = &H1C7
    Private Const DEF_POF_SUMAD As Integer = &H1F8
    Private Const DEF_POF_CKSUM As Integer = &H1FC

    Private Const DEF_DOF_START As Integer = 4096
    Private Const DEF_DOF_DTOLD As Integer = 4
    Private Const DEF_DOF_DTCNT As Integer = 6
    Private Const DEF_DOF_AONTM As Integer = 8
    Private Const DEF_DOF_AOFTM As Integer = 18
    Private Const DEF_DOF_ODOMET As Integer = 28
    Private Const DEF_DOF_IDLTIM As Integer = 32
    Private Const DEF_DOF_OVRTIM As Integer = 36
    Private Const DEF_DOF_OVRCNT As Integer = 40
    Private Const DEF_DOF_DSPCNT As Integer = 42
    Private Const DEF_DOF_EVTCNT As Integer = 44
    Private Const DEF_DOF_SWTCNT As Integer = 46
    Private Const DEF_DOF_EOKFLG As Integer = 56008
    Private Const DEF_DOF_DTSIZE As Integer = 56

    Private Const DEF_UOF_PSTART As Integer = 512


    ''' <summary>
    ''' Every .dat file begins with a 512-byte header, and the recorded AVI data follows it; the HOF
    ''' offsets below index into that header. In PrFncReadSysData a system file of exactly this
    ''' length is read as header-only.
    ''' </summary>
    Private Const DEF_LEN_HEADER As Integer = 512

    ''' <summary>
    ''' PREVNO and NEXTNO are Int16 file numbers that link .dat files into a chain in both
    ''' directions. AVISIZ through MOVSIZ are 4-byte values that PrFncSetHeader copies into the
    ''' matching DEF_AVH fields. JPGSTA and JPGSIZ locate a JPEG for PuFncGetJpg, and JPGSET and
    ''' JPGEET are Int64 times read by PuSubMkAvi_ini.
    ''' </summary>
    Private Const DEF_HOF_PREVNO As Integer = 16
    Private Const DEF_HOF_NEXTNO As Integer = 18
    Private Const DEF_HOF_AVISIZ As Integer = 60
    Private Const DEF_HOF_1FPUS1 As Integer = 64
    Private Const DEF_HOF_1SBMAX As Integer = 68
    Private Const DEF_HOF_ALLFRC As Integer = 72
    Private Const DEF_HOF_STREAM As Integer = 76
    Private Const DEF_HOF_BUFSIZ As Integer = 80
    Private Const DEF_HOF_MOVSIZ As Integer = 84
    Private Const DEF_HOF_JPGSTA As Integer = 88
    Private Const DEF_HOF_JPGSIZ As Integer = 100
    Private Const DEF_HOF_JPGTIM As Integer = 114
    Private Const DEF_HOF_JPGSET As Integer = 144
    Private Const DEF_HOF_JPGEET As Integer = 152

    Private Const DEF_HOF_RECMOD As Integer = 171

    Private Const DEF_HOF_GMAX_X As Integer = 208
    Private Const DEF_HOF_GMAX_Y As Integer = 209
    Private Const DEF_HOF_GMAX_Z As Integer = 210
    Private Const DEF_HOF_SAFCNT As Integer = 211
    Private Const DEF_HOF_SHOCNT As Integer = 212
    Private Const DEF_HOF_SWTCNT As Integer = 213
    ''' <summary>
    ''' Offsets of single-byte counters inside one 100-byte per-frame record, read by
    ''' PrSubSetJpgComm_Data.
    ''' </summary>
    Private Const DEF_JCM_SAFCTD As Integer = 96
    Private Const DEF_JCM_SHOCTD As Integer = 97
    Private Const DEF_JCM_SWTCTD As Integer = 98


    ''' <summary>
    ''' Offsets inside one 100-byte per-frame record of the extracted .dat file. They cover the
    ''' Int32 time at 8, the latitude and longitude groups at 28 and 40 (each with a flag byte four
    ''' bytes earlier), direction at 68, and acceleration bytes at 72 to 74. The date block is at 78
    ''' with its flag at 76. The groups at 88 and 92 are filled by PrFncSearch_00dc from separate
    ''' places in each frame.
    ''' </summary>
    Private Const DEF_JCM_ENCTIM As Integer = 8
    Private Const DEF_JCM_GPSIDO As Integer = 28
    Private Const DEF_JCM_GPSKEI As Integer = 40
    Private Const DEF_JCM_GPSDIR As Integer = 68
    Private Const DEF_JCM_GPSSPD As Integer = 70
    Private Const DEF_JCM_ACSENX As Integer = 72
    Private Const DEF_JCM_ACSENY As Integer = 73
    Private Const DEF_JCM_ACSENZ As Integer = 74
    Private Const DEF_JCM_RECTIM As Integer = 78
    Private Const DEF_JCM_EXTINP As Integer = 88
    Private Const DEF_JCM_DSPSPD As Integer = 92

    ''' <summary>
    ''' Offsets inside the 512-byte AVI header template. The RIFF size at 4 and the movi list size
    ''' at 504 are patched after the body is assembled, and index offsets count from byte 508. The
    ''' frame time, the frame count and the buffer size are each stored twice, and both copies are
    ''' written together.
    ''' </summary>
    Private Const DEF_LEN_AVIHEAD As Integer = 508
    Private Const DEF_AVH_AVISIZ As Integer = 4
    Private Const DEF_AVH_HDRLSZ As Integer = 16
    Private Const DEF_AVH_1FPUS1 As Integer = 32
    Private Const DEF_AVH_1FPUS2 As Integer = 128
    Private Const DEF_AVH_1SBMAX As Integer = 36
    Private Const DEF_AVH_ALLFRC As Integer = 48
    Private Const DEF_AVH_ALLFRC2 As Integer = 140
    Private Const DEF_AVH_STREAM As Integer = 56
    Private Const DEF_AVH_BUFSZ1 As Integer = 60
    Private Const DEF_AVH_BUFSZ2 As Integer = 144
    Private Const DEF_AVH_MOVSIZ As Integer = 504

    ''' <summary>
    ''' Capacities of the working buffers. While building, bytAvi is preallocated at 64 MB and
    ''' bytIdx1 at 4 MB. The export routines use a 32 MB index buffer and keep only the 512-byte
    ''' header in bytAvi.
    ''' </summary>
    Private Const DEF_AVI_FILE_SIZE As Integer = &H4000000 '64MB
    Private Const DEF_AVI_HEAD_SIZE As Integer = 512
    Private Const DEF_AVI_IDX1_SIZE As Integer = &H400000 '4MB
    Private Const DEF_AVI_EXFILE_SIZE As Long = &H4000000 '64MB
    Private Const DEF_AVI_EXHEAD_SIZE As Integer = &H200 '512 Byte
    Private Const DEF_AVI_EXIDX1_SIZE As Integer = &H2000000 '32MB
    ''' <summary>
    ''' Subfolders of Sys.strAppDir. The trailing backslash is needed because paths are built by
    ''' plain string concatenation.
    ''' </summary>
    Public Const DEF_DIR_TMP As String = "ApTemp\"
    Public Const DEF_DIR_SDTMP As String = "SdTemp\"

#End Region

#Region "構造体"

    ''' <summary>
    ''' Global state filled by PuSubReadSystemFile; the chapter arrays share one index. Only the
    ''' trigger-table reader fills structOfsAdr, structIdxAdr and structJpgSiz. The whole-area
    ''' reader sets them to Nothing, and PuSubMkAvi uses that Nothing to choose between the plain
    ''' and trigger extraction paths.
    ''' </summary>
    Public Structure SystemData
        Dim strRootDir As String  '' データディレクトリ
        Dim strAppDir As String   '' アプリケーションディレクトリ

        Dim intMaxFileNo As Integer   '' データファイルの最大数
        Dim intFirstChapter As Integer '' 先頭チャプター番号
        Dim intCountChapter As Integer   '' チャプター数

        Dim structFileNo() As SysFileNo    '' ファイル一覧テーブル
        Dim structOfsAdr() As SysFileNo
        Dim structIdxAdr() As SysFileNo
        Dim structJpgSiz() As SysFileNo

        Dim structEncTime() As SysEncTime
        Dim intMkComp() As Integer
        Dim intMkSaveNo() As Integer
        Dim strAllTitle() As String

        ''' <summary>
        ''' Working state for the chapter being converted: PuSubMkAvi_ini sets it and each
        ''' PuSubMkAvi call moves it forward.
        ''' </summary>
        Dim MkAvi As DatData
    End Structure

    ''' <summary>
    ''' A generic start/event/end triple, reused for file numbers, byte offsets, index positions and
    ''' JPEG sizes.
    ''' </summary>
    Public Structure SysFileNo
        Dim intStartNo As Integer
        Dim intEvtNo As Integer
        Dim intEndNo As Integer
    End Structure

    ''' <summary>
    ''' Times of one chapter. The whole-area reader stores -1 as both start and end to mean unknown,
    ''' which makes PuSubMkAvi_ini read the times from the files. lngDevTim is end minus start and
    ''' lngEDevTim is event minus start; PuSubGetJpgComment divides lngEDevTim by 1000 to get
    ''' seconds.
    ''' </summary>
    Public Structure SysEncTime
        Dim lngStartEnc As Long  '' スタート時刻
        Dim lngEndEnc As Long    '' エンド時刻

        Dim lngDevTim As Long    '' 秒単位時間（ブランクあり）
        Dim lngEvntEnc As Long   '' イベント時刻

        Dim lngEDevTim As Long   '' cc単位時間（ブランクあり）
    End Structure

    ''' <summary>
    ''' intArrayNo selects the chapter for the export and comment routines. intNextNo is the next
    ''' .dat file number to consume and intEndNo the last one. dblFramerate is 1,000,000 divided by
    ''' the header's per-frame time, and intFramerate is the same value rounded to an integer.
    ''' </summary>
    Public Structure DatData
        Dim intArrayNo As Integer   '' データ中の配列位置
        Dim intNextNo As Integer    '' 処理済データ
        Dim intEndNo As Integer     '' データ最終番号
        Dim intSaveNo As Integer    '' データ捜査番号

        Dim strSavePath As String   '' 書き込みフォルダー

        Dim intFramerate As Integer   '' フレームレート
        Dim lngDevTime As Long        '' 時間差
        Dim intRecMode As Integer     '' 録画モード
        Dim intOverWrite As Integer   '' 録画上書き情報
        Dim dblFramerate As Double    '' フレームレート
    End Structure

    Public Sys As SystemData

    ''' <summary>
    ''' One decoded sample of per-frame data, filled by PrSubSetJpgComm_Data. The str fields hold
    ''' display text, and the _G fields hold raw numbers or decimal coordinates.
    ''' </summary>
    Public Structure JpgComment
        Dim strTime As String  '' ＳＶＲデータ時間
        Dim strDate As String  ''　システム時計データー
        Dim strGpsido As String  '' 緯度
        Dim strGpskei As String  '' 経度
        Dim strSenX As String
        Dim strSenY As String
        Dim strSenZ As String
        Dim strAtti As String   '' 進行方向
        Dim strSpeed As String  '' 速度
        Dim strGpsido_G As String
        Dim strGpskei_G As String
        Dim strRecMode As String  '' 録画モード
        Dim intSenX_G As Integer
        Dim intSenY_G As Integer
        Dim intSenZ_G As Integer
        Dim intSenC_G As Integer
        Dim intSfEvCnt As Integer    '' センサーイベント回数
        Dim intShckCnt As Integer    '' ショック許容回数
        Dim intSwEvCnt As Integer    '' イベント許容回数
        Dim intBrkOnOff As Integer	 ''		ブレーキＳＷ
    End Structure

    ''' <summary>
    ''' PuSubGetJpgComment calls UBound on this array before resizing it, so it must already be
    ''' allocated when that method first runs.
    ''' </summary>
    Public JpgComm() As JpgComment

    ''' <summary>
    ''' HdGraph holds the largest acceleration byte per axis over all files merged into one AVI, and
    ''' that value is written to the .bas file. HdGraph_OUT receives those bytes back from
    ''' PuSubReadSubData.
    ''' </summary>
    Public HdGraph As GraphData
    Public Structure GraphData
        Dim intGMax_X As Integer
        Dim intGMax_Y As Integer
        Dim intGMax_Z As Integer
    End Structure

    Public HdGraph_OUT As GraphData

    Public Structure SetUp
        Dim blnPwInOK As Boolean
        Dim PassKey As UInteger   '' パスワード

        Dim PWOnOff As Byte
        Dim PWord01 As Byte
        Dim PWord02 As Byte
        Dim PWord03 As Byte
        Dim PWord04 As Byte
    End Structure

    Public SetUp_PW As SetUp
    Public SetUp_PW_Set As SetUp
    Public intPWNGCnt As Integer
    Public intDspAbort As Integer
    Public intPicGrpMax As Integer
#End Region


#Region "システムインフォメーション"

    ''' <summary>
    ''' pintID 0 parses the whole-area chapter table. Any other value parses a trigger table: 1
    ''' selects the table at DEF_SOF_START and other values the table at 2560. In every case the
    ''' data comes from range 0 of the system file, bytes 0 to 6143, which holds both tables.
    ''' </summary>
    Public Sub PuSubReadSystemFile(ByVal pintID As Integer)
        Dim bytFile() As Byte
        bytFile = PrFncReadSysData(0)
        If pintID = 0 Then
            Call PrSubSetSysData_All(bytFile)
        Else
            Call PrSubSetSysData_Trg(bytFile, pintID)
        End If
    End Sub

    ' **************************************************
    ' *    機能 : ＳＤカードの読み込み
    ' *    引数 : [ I] pID : データ値
    ' *    戻値 : 0*    機能説明 : システムエリアの読み込みを行う
    ' **************************************************
    Public intSystemFileNo As Integer
    Private Function PrFncReadSysData(ByVal pID As Integer) As Byte()
        Dim bytData() As Byte
        Dim bytWork() As Byte
        Dim intStart As Integer
        Dim intEnd As Integer
        Dim strFileName As String

        ' intSystemFileNo 0 selects system.sys and any other value selects backup.sys. Both are
        ' looked up directly under Sys.strRootDir, so that path must end with a separator.
        If intSystemFileNo = 0 Then
            strFileName = "system.sys"
        Else
            strFileName = "backup.sys"
        End If

        ' Any exception while reading ends the whole application through End, so callers never
        ' receive a read failure.
        Try
            bytData = IO.File.ReadAllBytes(Sys.strRootDir & strFileName)
        Catch ex As Exception
            End
        End Try

        Select Case pID
            Case 0, 1, 2
                intStart = 0
                intEnd = 6143
                ' A file exactly DEF_LEN_HEADER bytes long ends the range at 512, so only that
                ' file's own bytes are copied.
                If bytData.Length = DEF_LEN_HEADER Then intEnd = DEF_LEN_HEADER
            Case 3
                intStart = 6144
                intEnd = 6655
            Case 4
                intStart = 6656
                intEnd = 62975
        End Select

        ' The returned array has intEnd - intStart + 1 elements and receives intEnd - intStart
        ' bytes starting at intStart. A pID outside 0 to 4 leaves both bounds at 0 and yields a
        ' one-element array.
        ReDim bytWork(intEnd - intStart)
        Buffer.BlockCopy(bytData, intStart, bytWork, 0, intEnd - intStart)

        PrFncReadSysData = bytWork
        bytData = Nothing
    End Function

    ''' <summary>
    ''' Walks the chapters in ring order from intFirstChapter, wrapping from 99 to 0. A chapter is
    ''' kept when its permit bit is clear and it has an in-use file. Kept chapters are packed from
    ''' index 0 at intAdr, so array index and chapter number differ once any chapter is dropped. The
    ''' arrays are first sized to the chapter count and trimmed to the kept count at the end.
    ''' </summary>
    Private Sub PrSubSetSysData_All(ByVal pbytData() As Byte)
        Dim intStart As Integer   '' start xxx_No
        Dim intEnd As Integer     '' end xxx_No
        Dim intAdr As Integer
        Dim intAll As Integer     '' total data number
        Dim intWork As Integer
        Dim i As Integer          '' chapter loop xx
        Dim j As Integer          '' chapter No

        ' The Int32 at 4 is the highest file number; a chapter whose range runs past it continues
        ' from 0.
        Sys.intMaxFileNo = BitConverter.ToInt32(pbytData, 4)
        Sys.intFirstChapter = BitConverter.ToInt16(pbytData, DEF_AOF_CPOLD)
        Sys.intCountChapter = BitConverter.ToInt16(pbytData, DEF_AOF_CPCNT)

        ReDim Sys.structFileNo(Sys.intCountChapter - 1)
        ReDim Sys.structEncTime(Sys.intCountChapter - 1)
        ReDim Sys.intMkComp(Sys.intCountChapter - 1)
        ReDim Sys.intMkSaveNo(Sys.intCountChapter - 1)
        Sys.structOfsAdr = Nothing
        Sys.structIdxAdr = Nothing
        Sys.structJpgSiz = Nothing

        ' j is the chapter number in the ring, i only counts iterations, and intAdr is the next
        ' free array slot.
        j = Sys.intFirstChapter
        intAdr = 0
        For i = 0 To Sys.intCountChapter - 1
            Dim strDirectory As String
            Dim aryPath() As String
            '        [i] : 配列番号
            If PrFncChkPlyPmit(pbytData, j) = 0 Then

                '        [j] : チャプター番号
                intStart = BitConverter.ToInt16(pbytData, DEF_AOF_FNOST + j * 4)
                intEnd = BitConverter.ToInt16(pbytData, DEF_AOF_FNOED + j * 4)
                intAll = 0

                ' A start above the end means the chapter's files wrap: scanning goes up to the
                ' highest file number and continues from 0. Example: start 998 and end 3 with
                ' highest 999 visits 998, 999, 0, 1, 2, 3.
                If intStart > intEnd Then
                    intAll = BitConverter.ToInt32(pbytData, 4)
                Else
                    ' A chapter held in a single file is dropped when that file has fewer than
                    ' DEF_SOF_DTMAX frames. The path is root\<number \ 100>\<number mod 100>.dat
                    ' without zero padding, so file 1205 is root\12\5.dat.
                    If intStart = intEnd Then
                        strDirectory = Sys.strRootDir
                        ReDim aryPath(4)
                        aryPath(0) = strDirectory
                        aryPath(1) = CStr(Int(intStart / 100))
                        aryPath(2) = "\"
                        aryPath(3) = CStr(intStart Mod 100)
                        aryPath(4) = ".dat"
                        strDirectory = String.Concat(aryPath)

                        If PuFncGetAllFrame(strDirectory) < DEF_SOF_DTMAX Then
                            ' Continue For skips the ring step at the end of the loop, so the
                            ' chapter number has to be advanced here.
                            If j = 99 Then j = 0 Else j += 1
                            Continue For
                        End If
                    End If
                End If

                intWork = intStart
                Sys.structFileNo(intAdr).intStartNo = intWork

                ' Scans forward from the chapter start for the first file whose in-use bit is set,
                ' records it as the start and keeps the table's end number. Example: start 5 and
                ' end 8, with bits 5 and 6 clear and bit 7 set, gives start 7 and end 8. If the
                ' scan reaches the end number without a set bit, the chapter is not recorded.
                Do While True
                    If PrFncChkAllUse(pbytData, intWork) = 1 Then

                        Sys.structFileNo(intAdr).intStartNo = intWork
                        Sys.structFileNo(intAdr).intEndNo = BitConverter.ToInt16(pbytData, DEF_AOF_FNOED + j * 4)
                        Sys.structFileNo(intAdr).intEvtNo = 0
                        ' Both times at -1 tell PuSubMkAvi_ini to derive them from the .dat
                        ' headers.
                        Sys.structEncTime(intAdr).lngStartEnc = -1     '' 秒単位時間（ブランクあり）
                        Sys.structEncTime(intAdr).lngEndEnc = -1       '' cc単位時間（ブランクあり）
                        Sys.structEncTime(intAdr).lngDevTim = 0
                        Sys.intMkComp(intAdr) = 0
                        Sys.intMkSaveNo(intAdr) = 0

                        intAdr += 1
                        Exit Do
                    ElseIf (intWork = intEnd) Then
                        Exit Do
                    Else
                        If intAll = 0 Then
                            intWork += 1
                        Else
                            If intWork < intAll Then
                                intWork += 1
                            Else
                                intWork = 0
                            End If
                        End If
                    End If
                Loop
            End If
            If j = 99 Then j = 0 Else j += 1
        Next
        ' When no chapter is kept, intAdr is 0 and these become empty arrays. structEncTime keeps
        ' its full length, and only its first intAdr entries belong to kept chapters.
        ReDim Preserve Sys.structFileNo(intAdr - 1)
        ReDim Preserve Sys.intMkComp(intAdr - 1)
        ReDim Preserve Sys.intMkSaveNo(intAdr - 1)

        ' Titles start as Nothing. PuSubMkAvi_ini and PuSubMkAvi build folder and file names from
        ' them, so they must be assigned before those routines run.
        ReDim Sys.strAllTitle(intAdr - 1)
    End Sub

    '------------------------
    Private Function PrFncChkPlyPmit(ByVal pbytData() As Byte, ByVal pintNo As Integer) As Integer
        Dim bytData As Byte
        Dim intData As Integer
        Dim intEdat As Integer

        ' Reads bit pintNo of the bitmap at DEF_AOF_CPPMT, counting from bit 0 of its first byte;
        ' chapter 13 is bit 5 of byte 25. Returns 1 when the bit is set, and PrSubSetSysData_All
        ' keeps only chapters that return 0.
        intData = pintNo \ 8
        intEdat = pintNo - (intData * 8)
        bytData = pbytData(DEF_AOF_CPPMT + intData)

        If (bytData And (1 << intEdat)) = 0 Then
            PrFncChkPlyPmit = 0
        Else
            PrFncChkPlyPmit = 1
        End If
    End Function

    '------------------------
    Private Function PrFncChkAllUse(ByVal pbytData() As Byte, ByVal pintNo As Integer) As Integer
        Dim bytData As Byte
        Dim intData As Integer
        Dim intEdat As Integer

        ' The same bit lookup against the bitmap at DEF_AOF_ALUSE: file 1234 is bit 2 of byte 508
        ' + 154 = 662. Returns 1 when the file's bit is set.
        intData = pintNo \ 8
        intEdat = pintNo - (intData * 8)
        bytData = pbytData(DEF_AOF_ALUSE + intData)

        If (bytData And (1 << intEdat)) = 0 Then
            PrFncChkAllUse = 0
        Else
            PrFncChkAllUse = 1
        End If
    End Function

    ''' <summary>
    ''' Reads every chapter of a trigger table without filtering, so array index i is the position
    ''' in ring order from intFirstChapter. Each chapter's fields start at table base + 78 + chapter
    ''' * 112. For the table at 1024, chapter 2 has its start file number at 1024 + 78 + 224 = 1326.
    ''' </summary>
    Private Sub PrSubSetSysData_Trg(ByVal pbytData() As Byte, ByVal pintID As Integer)
        Dim intStart As Integer
        Dim intMaxNo As Integer
        Dim intStD As Integer
        Dim i As Integer

        If pintID = 1 Then
            intStD = DEF_SOF_START
        Else
            intStD = 2560
        End If

        ' intMaxFileNo 0 marks trigger data; PuSubGetJpgComment tests it to choose event-centred
        ' sampling.
        Sys.intMaxFileNo = 0
        Sys.intFirstChapter = BitConverter.ToInt16(pbytData, intStD + DEF_SOF_CPOLD)
        Sys.intCountChapter = BitConverter.ToInt16(pbytData, intStD + DEF_SOF_CPCNT)

        ReDim Sys.structFileNo(Sys.intCountChapter - 1)
        ReDim Sys.structOfsAdr(Sys.intCountChapter - 1)
        ReDim Sys.structIdxAdr(Sys.intCountChapter - 1)
        ReDim Sys.structJpgSiz(Sys.intCountChapter - 1)

        ReDim Sys.strAllTitle(Sys.intCountChapter - 1)

        ReDim Sys.structEncTime(Sys.intCountChapter - 1)       '' 秒単位時間（ブランクあり）
        ReDim Sys.intMkComp(Sys.intCountChapter - 1)
        ReDim Sys.intMkSaveNo(Sys.intCountChapter - 1)

        intStart = Sys.intFirstChapter
        ' Chapter numbers wrap to 0 after 9 for the first table and after 29 for the second.
        If pintID = 1 Then
            intMaxNo = DEF_SOF_DTMAX - 1
        Else
            intMaxNo = DEF_EOF_DTMAX - 1
        End If

        For i = 0 To Sys.intCountChapter - 1
            Sys.structFileNo(i).intStartNo = BitConverter.ToInt16(pbytData, intStD + DEF_SOF_FNOST + intStart * DEF_EOF_JPGTR)
            Sys.structFileNo(i).intEvtNo = BitConverter.ToInt16(pbytData, intStD + DEF_SOF_FNOTR + intStart * DEF_EOF_JPGTR)
            Sys.structFileNo(i).intEndNo = BitConverter.ToInt16(pbytData, intStD + DEF_SOF_FNOED + intStart * DEF_EOF_JPGTR)

            Sys.structOfsAdr(i).intStartNo = BitConverter.ToInt32(pbytData, intStD + DEF_SOF_FOFST + intStart * DEF_EOF_JPGTR)
            Sys.structOfsAdr(i).intEvtNo = BitConverter.ToInt32(pbytData, intStD + DEF_SOF_FOFTR + intStart * DEF_EOF_JPGTR)
            Sys.structOfsAdr(i).intEndNo = BitConverter.ToInt32(pbytData, intStD + DEF_SOF_FOFED + intStart * DEF_EOF_JPGTR)

            Sys.structIdxAdr(i).intStartNo = BitConverter.ToInt32(pbytData, intStD + DEF_SOF_IOFST + intStart * DEF_EOF_JPGTR)
            Sys.structIdxAdr(i).intEvtNo = BitConverter.ToInt32(pbytData, intStD + DEF_SOF_IOFTR + intStart * DEF_EOF_JPGTR)
            Sys.structIdxAdr(i).intEndNo = BitConverter.ToInt32(pbytData, intStD + DEF_SOF_IOFED + intStart * DEF_EOF_JPGTR)

            Sys.structJpgSiz(i).intStartNo = BitConverter.ToInt32(pbytData, intStD + DEF_EOF_JPGST + intStart * DEF_EOF_JPGTR)
            Sys.structJpgSiz(i).intEvtNo = BitConverter.ToInt32(pbytData, intStD + DEF_EOF_JPGTR + intStart * DEF_EOF_JPGTR)
            Sys.structJpgSiz(i).intEndNo = BitConverter.ToInt32(pbytData, intStD + DEF_EOF_JPGED + intStart * DEF_EOF_JPGTR)

            Sys.structEncTime(i).lngStartEnc = BitConverter.ToInt64(pbytData, intStD + DEF_EOF_JPEST + intStart * DEF_EOF_JPGTR) '' 秒単位時間（ブランクあり）
            Sys.structEncTime(i).lngEndEnc = BitConverter.ToInt64(pbytData, intStD + DEF_EOF_JPEED + intStart * DEF_EOF_JPGTR)    '' cc単位時間（ブランクあり）
            ' Both durations are measured from the chapter start; lngEDevTim places the event
            ' inside the chapter.
            Sys.structEncTime(i).lngDevTim = Sys.structEncTime(i).lngEndEnc - Sys.structEncTime(i).lngStartEnc
            Sys.structEncTime(i).lngEvntEnc = BitConverter.ToInt64(pbytData, intStD + DEF_EOF_JPETR + intStart * DEF_EOF_JPGTR)
            Sys.structEncTime(i).lngEDevTim = Sys.structEncTime(i).lngEvntEnc - Sys.structEncTime(i).lngStartEnc

            Sys.intMkComp(i) = 0
            Sys.intMkSaveNo(i) = 0
            If intStart = intMaxNo Then
                intStart = 0
            Else
                intStart += 1
            End If
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Reads the first 1 MB plus one byte of a .dat file and takes the JPEG whose Int32 size is at
    ''' 100, starting 516 bytes past the Int32 value at 88. Writes it to ApTemp under a timestamp
    ''' name and returns that name without extension. Any read exception ends the application.
    ''' </summary>
    Public Function PuFncGetJpg(ByVal pPath As String) As String
        Dim bytData() As Byte = Nothing
        Dim bytJpg() As Byte
        Dim intCount As Integer
        Dim strDateTime As String = Nothing

        Try
            Dim fsRead As New IO.FileStream(pPath, IO.FileMode.Open, IO.FileAccess.Read)

            ReDim bytData(&H100000)
            fsRead.Read(bytData, 0, bytData.Length)
            fsRead.Close()
        Catch ex As Exception
            End
        End Try

        intCount = II4Int(bytData, DEF_HOF_JPGSIZ)
        ReDim bytJpg(intCount)

        intCount = II4Int(bytData, DEF_HOF_JPGSTA)
        Buffer.BlockCopy(bytData, intCount + DEF_LEN_HEADER + 4, bytJpg, 0, UBound(bytJpg))
        ' A flag of 2 at byte 112 marks a valid date. The Int16 year at 114 and the five bytes
        ' after it, each padded to two digits by Dec2, give a 14-character name. Without the flag,
        ' names count up from 00000000000000 until Dir returns an empty string (equal to Nothing),
        ' so existing files are not overwritten.
        If bytData(DEF_HOF_JPGTIM - 2) = &H2 Then
            strDateTime = CStr(BitConverter.ToInt16(bytData, DEF_HOF_JPGTIM))
            For intCount = 0 To 4
                strDateTime = strDateTime & Dec2(bytData(DEF_HOF_JPGTIM + 2 + intCount))
            Next
        Else
            strDateTime = "00000000000000"
            Do
                If Dir(Sys.strAppDir & DEF_DIR_TMP & strDateTime & ".jpg", FileAttribute.Normal) = Nothing Then
                    Exit Do
                Else
                    ' Val parses the 14 digits as a number, 1 is added, and Right pads the result
                    ' back to 14 digits: 00000000000009 becomes 00000000000010.
                    strDateTime = Right("00000000000000" & CStr(Val(strDateTime) + 1), 14)
                End If
            Loop
        End If

        IO.File.WriteAllBytes(Sys.strAppDir & DEF_DIR_TMP & strDateTime & ".jpg", bytJpg)
        PuFncGetJpg = strDateTime

        strDateTime = Nothing
        bytData = Nothing
        bytJpg = Nothing
    End Function

    ' **************************************************
    ' *    機能 : データ再生画面での切り出し
    ' *    引数 : [ I] pPath : 実行ファイルのパス
    ' *    戻値 :
    ' *    機能説明 :
    ' **************************************************
    Public Function PuFncGetJpg_Trg(ByVal pPath As String, ByVal pNo As Integer) As String
        ' pNo indexes the tables filled by the trigger reader, so this routine works only after
        ' PuSubReadSystemFile was called with a nonzero ID. Naming and collision handling are the
        ' same as in PuFncGetJpg.
        Dim bytData() As Byte
        Dim bytJpg() As Byte
        Dim intCount As Integer
        Dim strDateTime As String = Nothing

        bytData = Nothing
        Try
            bytData = IO.File.ReadAllBytes(pPath)
        Catch ex As Exception
            End
        End Try

        ' The JPEG is the chapter's event frame. Its size is structJpgSiz(pNo).intEvtNo, and its
        ' data starts at structOfsAdr(pNo).intEvtNo + 508 + 8, which skips the chunk id and size.
        ' The date flag and date fields are read inside the JPEG bytes at &H64, &H66 and &H68, not
        ' from the file header.
        ReDim bytJpg(Sys.structJpgSiz(pNo).intEvtNo)

        intCount = BitConverter.ToInt32(bytData, &H58)
        Buffer.BlockCopy(bytData, Sys.structOfsAdr(pNo).intEvtNo + DEF_LEN_AVIHEAD + 8, bytJpg, 0, UBound(bytJpg))
        If bytJpg(&H64) = &H2 Then
            strDateTime = CStr(BitConverter.ToInt16(bytJpg, &H66))
            For intCount = 0 To 4
                strDateTime = strDateTime & Dec2(bytJpg(&H68 + intCount))
            Next
        Else
            strDateTime = "00000000000000"
            Do
                If Dir(Sys.strAppDir & DEF_DIR_TMP & strDateTime & ".jpg", FileAttribute.Normal) = Nothing Then
                    Exit Do
                Else
                    strDateTime = Right("00000000000000" & CStr(Val(strDateTime) + 1), 14)
                End If
            Loop
        End If

        IO.File.WriteAllBytes(Sys.strAppDir & DEF_DIR_TMP & strDateTime & ".jpg", bytJpg)
        PuFncGetJpg_Trg = strDateTime

        strDateTime = Nothing
        bytData = Nothing
        bytJpg = Nothing
    End Function

    ''' <summary>
    ''' Reads only the first 81 bytes of a .dat file and returns the Int32 frame count at
    ''' DEF_HOF_ALLFRC. A read exception ends the application.
    ''' </summary>
    Public Function PuFncGetAllFrame(ByVal pPath As String) As Integer
        Dim bytData() As Byte
        Dim intAll As Integer = 0

        Try
            Dim fsRead As New IO.FileStream(pPath, IO.FileMode.Open, IO.FileAccess.Read)

            ReDim bytData(DEF_HOF_BUFSIZ)
            fsRead.Read(bytData, 0, bytData.Length)
            fsRead.Close()
        Catch ex As Exception
            End
        End Try

        intAll = BitConverter.ToInt32(bytData, DEF_HOF_ALLFRC)

        bytData = Nothing

        PuFncGetAllFrame = intAll
    End Function
#Region "ユーティリティー"

    Private Function II4Int(ByVal pArr() As Byte, ByVal pIndex As Integer) As Integer
        II4Int = BitConverter.ToInt32(pArr, pIndex)

    End Function

    ''' <summary>
    ''' Writes pVal as four little-endian bytes at pIndex, the byte order BitConverter reads back
    ''' elsewhere in this module. Every caller here discards the returned hex text.
    ''' </summary>
    Private Function ML2IArr(ByVal pVal As Integer, ByRef pArr() As Byte, ByVal pIndex As Integer) As String
        Dim bytArr() As Byte = New Byte() {}
        bytArr = BitConverter.GetBytes(pVal)
        Buffer.BlockCopy(bytArr, 0, pArr, pIndex, 4)
        ML2IArr = BitConverter.ToString(bytArr)

    End Function

    ''' <summary>
    ''' Formats a byte as two decimal digits: 7 gives "07", and values of 100 or more keep only
    ''' their last two digits, so 123 gives "23".
    ''' </summary>
    Private Function Dec2(ByVal pVal As Byte) As String
        Dec2 = Right(("0" & CStr(pVal)), 2)
    End Function

#End Region

#Region "AVIファイル生成 "

    ''' <summary>
    ''' Prepares Sys.MkAvi for chapter pintcnt: creates SdTemp\&lt;title&gt;, sets the file range
    ''' and resets the save number. Only chapters whose times are still -1, which come from the
    ''' whole-area reader, get their duration worked out here. File errors are rethrown to the
    ''' caller.
    ''' </summary>
    Public Sub PuSubMkAvi_ini(ByVal pintcnt As Integer)
        Dim bytData() As Byte
        Dim intEndNo As Integer
        Dim lngStartEnc As Long
        Dim lngEndEnc As Long
        Dim strRdPath As String
        Dim strDirectory As String

        'Directry作成
        strDirectory = Sys.strAppDir & DEF_DIR_SDTMP & Sys.strAllTitle(pintcnt)
        Call PuSubMkDir(strDirectory)
        Sys.MkAvi.strSavePath = strDirectory & "\"

        Sys.MkAvi.intNextNo = Sys.structFileNo(pintcnt).intStartNo
        Sys.MkAvi.intEndNo = Sys.structFileNo(pintcnt).intEndNo
        Sys.MkAvi.intSaveNo = 0

        Try
            If (Sys.structEncTime(pintcnt).lngStartEnc = -1) And (Sys.structEncTime(pintcnt).lngEndEnc = -1) Then
                strRdPath = Sys.strRootDir & CStr(Int(Sys.MkAvi.intNextNo / 100)) & "\" & CStr(Sys.MkAvi.intNextNo Mod 100) & ".dat"
                bytData = IO.File.ReadAllBytes(strRdPath)
                lngStartEnc = BitConverter.ToInt64(bytData, DEF_HOF_JPGSET)

                bytData = Nothing
                ' A last file whose end time is 0 is replaced by its predecessor through the Int16
                ' link at DEF_HOF_PREVNO, until a file with a nonzero end time is found. intEndNo
                ' moves back with it, so PuSubMkAvi stops there. Example: file 50 has end time 0
                ' and PREVNO 49, and file 49 has a time, so intEndNo becomes 49.
                Do While True
                    strRdPath = Sys.strRootDir & CStr(Int(Sys.MkAvi.intEndNo / 100)) & "\" & CStr(Sys.MkAvi.intEndNo Mod 100) & ".dat"
                    bytData = IO.File.ReadAllBytes(strRdPath)
                    lngEndEnc = BitConverter.ToInt64(bytData, DEF_HOF_JPGEET)
                    intEndNo = BitConverter.ToInt16(bytData, DEF_HOF_PREVNO)
                    bytData = Nothing
                    If lngEndEnc = 0 Then
                        Sys.MkAvi.intEndNo = intEndNo
                        Continue Do
                    Else
                        Exit Do
                    End If
                Loop

                ' The duration is stored in structEncTime as well, so later lookups do not repeat
                ' the file reads.
                Sys.MkAvi.lngDevTime = lngEndEnc - lngStartEnc
                Sys.structEncTime(pintcnt).lngDevTim = Sys.MkAvi.lngDevTime
                Debug.Print("lngDevTime : " & CStr(Sys.MkAvi.lngDevTime))

                ' A nonzero start time sets intOverWrite to 1; PrSubMkSubData stores this flag in
                ' byte 4 of the .bas file.
                If lngStartEnc <> 0 Then
                    Sys.MkAvi.intOverWrite = 1
                Else
                    Sys.MkAvi.intOverWrite = 0
                End If

            End If
        Catch ex As Exception
            Throw
        End Try

        bytData = Nothing
    End Sub

    ''' <summary>
    ''' Builds one AVI from at most eight chained .dat files, starting at Sys.MkAvi.intNextNo. The
    ''' header is created or merged into bytAvi, movi data and idx1 entries are appended, and
    ''' per-frame records go to &lt;title&gt;.dat. The AVI and the renamed .dat and .bas files are
    ''' saved as &lt;title&gt;_&lt;intSaveNo&gt;. When the chapter's last file is consumed,
    ''' intMkComp is set; otherwise intNextNo points at the next unprocessed file.
    ''' </summary>
    Public Sub PuSubMkAvi(ByVal pintCnt As Integer)
        Dim bytData() As Byte
        Dim strPath00 As String
        Dim strPath01 As String
        Dim strPath02 As String
        Dim i As Integer

        ' Body data starts right after the 512-byte header, and the index buffer starts empty.
        ' Both counters are module fields shared with the helper routines.
        intAvi_Next_Offset = DEF_AVI_HEAD_SIZE
        intIdx_Next_Offset = 0

        strPath00 = Sys.strRootDir & CStr(Int(Sys.MkAvi.intNextNo / 100)) & "\" & CStr(Sys.MkAvi.intNextNo Mod 100) & ".dat"
        strPath01 = Sys.MkAvi.strSavePath & Sys.strAllTitle(pintCnt) & ".dat"
        strPath02 = Sys.MkAvi.strSavePath & Sys.strAllTitle(pintCnt)

        For i = 0 To 7
            bytData = Nothing
            Try
                bytData = IO.File.ReadAllBytes(strPath00)
            Catch ex As Exception
                Throw
            End Try

            ' A -1 result comes from a file after the first that has a zero frame count. Such a
            ' file adds nothing, and if its next link is also 0 it is treated as the end of the
            ' chain.
            If PrFncSetHeader(bytData, bytAvi) = -1 Then
                If BitConverter.ToInt32(bytData, DEF_HOF_ALLFRC) = 0 Then
                    If BitConverter.ToInt16(bytData, DEF_HOF_NEXTNO) = 0 Then
                        Sys.MkAvi.intEndNo = Sys.MkAvi.intNextNo
                    End If
                End If
            Else
                '  ＳＤ再生機能追加処理
                If Sys.structOfsAdr Is Nothing Then
                    ' The system-area reader leaves structOfsAdr as Nothing, so those chapters
                    ' copy whole files. Trigger chapters use the _Trg variants, which trim the
                    ' first and last file to the chapter's index range. Passing i as the mode
                    ' makes the first file create <title>.dat and the later files append to it.
                    Call PrSubSetMovidx(bytData, bytAvi, bytIdx1)
                    Call PrSubSetJpgComment(bytData, strPath01, i)
                Else
                    Call PrSubSetMovidx_Trg(bytData, pintCnt)
                    Call PrSubSetJpgComment_Trg(bytData, strPath01, i, pintCnt)
                End If
            End If

            ' Completion is detected by file number, so intEndNo must be reachable through the
            ' NEXTNO chain; otherwise the loop always runs all eight files.
            If Sys.MkAvi.intEndNo = Sys.MkAvi.intNextNo Then
                Sys.intMkComp(pintCnt) = 1
                Sys.intMkSaveNo(pintCnt) = Sys.MkAvi.intSaveNo
                Exit For
            End If

            Sys.MkAvi.intNextNo = BitConverter.ToInt16(bytData, DEF_HOF_NEXTNO)
            strPath00 = Sys.strRootDir & CStr(Int(Sys.MkAvi.intNextNo / 100)) & "\" & CStr(Sys.MkAvi.intNextNo Mod 100) & ".dat"
        Next

        ' The .bas file is written beside strPath01 with the same stem, which is the strPath02 &
        ' ".bas" file moved below.
        Call PrSubMkSubData(strPath01)

        bytData = Nothing

        ' The idx1 chunk is placed right after the last movi chunk, then bytAvi is cut to the used
        ' length. Example: a body ending at 600000 with a 4008-byte index gives a movi size of
        ' 600000 - 508 = 599492 and a RIFF size of 600000 + 4008 - 8 = 604000.
        Buffer.BlockCopy(bytIdx1, 0, bytAvi, intAvi_Next_Offset, intIdx_Next_Offset)
        Erase bytIdx1
        If (DEF_AVI_FILE_SIZE - 1) > (intAvi_Next_Offset + intIdx_Next_Offset) Then
            Dim bytTmp() As Byte
            ReDim bytTmp(((intAvi_Next_Offset + intIdx_Next_Offset) - 1))
            Buffer.BlockCopy(bytAvi, 0, bytTmp, 0, intAvi_Next_Offset + intIdx_Next_Offset)
            bytAvi = bytTmp
            bytTmp = Nothing
        End If

        Call ML2IArr(intAvi_Next_Offset - DEF_LEN_AVIHEAD, bytAvi, DEF_AVH_MOVSIZ)
        Call ML2IArr(intAvi_Next_Offset + intIdx_Next_Offset - 8, bytAvi, DEF_AVH_AVISIZ)

        strPath00 = Sys.MkAvi.strSavePath & Sys.strAllTitle(pintCnt) & "_" & CStr(Sys.MkAvi.intSaveNo)
        IO.File.WriteAllBytes(strPath00 & ".avi", bytAvi)

        Threading.Thread.Sleep(1)

        ' File.Move throws when the target exists, so earlier outputs with the same save number
        ' are deleted first.
        If IO.File.Exists(strPath00 & ".dat") Then
            My.Computer.FileSystem.DeleteFile(strPath00 & ".dat")
        End If
        IO.File.Move(strPath01, strPath00 & ".dat")

        If IO.File.Exists(strPath00 & ".bas") Then
            My.Computer.FileSystem.DeleteFile(strPath00 & ".bas")
        End If
        IO.File.Move(strPath02 & ".bas", strPath00 & ".bas")

        bytAvi = Nothing
        bytData = Nothing
        bytIdx1 = Nothing
    End Sub

    ''' <summary>
    ''' On the first file (pAvi is Nothing) it allocates the 64 MB output, copies the 512-byte
    ''' AviHeader resource and overlays the stream parameters from the .dat header. On later files
    ''' it adds frame counts and keeps the larger bytes-per-second, buffer size and G maxima.
    ''' Returns the file's Int16 NEXTNO link, or -1 for a later file with zero frames, which is left
    ''' out of the merge.
    ''' </summary>
    Private Function PrFncSetHeader(ByVal pArr() As Byte, ByRef pAvi() As Byte) As Integer
        Dim bytAviHead() As Byte
        Dim bytJunk(4) As Byte
        Dim intTmp1 As Integer
        Dim intTmp2 As Integer

        PrFncSetHeader = -1
        If pAvi Is Nothing Then
            ReDim pAvi(DEF_AVI_FILE_SIZE - 1)

            bytAviHead = My.Resources.AviHeader

            Buffer.BlockCopy(bytAviHead, 0, pAvi, 0, DEF_LEN_HEADER)
            Buffer.BlockCopy(pArr, DEF_HOF_AVISIZ, pAvi, DEF_AVH_AVISIZ, 4)
            Buffer.BlockCopy(pArr, DEF_HOF_1FPUS1, pAvi, DEF_AVH_1FPUS1, 4)
            Buffer.BlockCopy(pArr, DEF_HOF_1FPUS1, pAvi, DEF_AVH_1FPUS2, 4)

            Buffer.BlockCopy(pArr, DEF_HOF_1SBMAX, pAvi, DEF_AVH_1SBMAX, 4)

            Buffer.BlockCopy(pArr, DEF_HOF_ALLFRC, pAvi, DEF_AVH_ALLFRC, 4)
            Buffer.BlockCopy(pArr, DEF_HOF_ALLFRC, pAvi, DEF_AVH_ALLFRC2, 4)

            Buffer.BlockCopy(pArr, DEF_HOF_STREAM, pAvi, DEF_AVH_STREAM, 4)

            Buffer.BlockCopy(pArr, DEF_HOF_BUFSIZ, pAvi, DEF_AVH_BUFSZ1, 4)
            Buffer.BlockCopy(pArr, DEF_HOF_BUFSIZ, pAvi, DEF_AVH_BUFSZ2, 4)

            Buffer.BlockCopy(pArr, DEF_HOF_MOVSIZ, pAvi, DEF_AVH_MOVSIZ, 4)

            ' When header byte 170 is 0 (which also leaves the &H4 voice bit of intRecMode clear),
            ' the hdrl list is shortened to &HC0 bytes. The list content starts at byte 20, so it
            ' now ends at 20 + 192 = &HD4, where a JUNK chunk of size &H118 (280) is placed. Its
            ' data runs from &HDC (220) to 500, just before the movi size field at 504.
            If pArr(170) = 0 Then
                pAvi(DEF_AVH_HDRLSZ) = &HC0
                pAvi(DEF_AVH_HDRLSZ + 1) = &H0

                For i As Integer = &HD4 To &H13F
                    pAvi(i) = 0
                Next

                bytJunk = System.Text.Encoding.GetEncoding("Shift_JIS").GetBytes("JUNK")
                Buffer.BlockCopy(bytJunk, 0, pAvi, &HD4, 4)

                pAvi(&HD8) = &H18
                pAvi(&HD9) = 1
            End If

            ' フレームレート固定
            Sys.MkAvi.intFramerate = CInt(1000000 / BitConverter.ToInt32(pArr, DEF_HOF_1FPUS1))

            ' 記録モード 通常 or 高画質 
            Sys.MkAvi.intRecMode = CInt(pArr(DEF_HOF_RECMOD) + (pArr(170) * &H4))

            ' The header's per-frame time divides 1,000,000: 66666 gives 15.00015 here and 15 as
            ' intFramerate. intRecMode is byte 171 plus four times byte 170; its low two bits and
            ' bit &H4 are decoded in PrSubSetJpgComm_Data.
            Sys.MkAvi.dblFramerate = 1000000 / BitConverter.ToInt32(pArr, DEF_HOF_1FPUS1)

            'グラフ上限初期化
            HdGraph.intGMax_X = pArr(DEF_HOF_GMAX_X)
            ' The first file seeds the running maxima, which later files can only raise.
            HdGraph.intGMax_Y = pArr(DEF_HOF_GMAX_Y)
            HdGraph.intGMax_Z = pArr(DEF_HOF_GMAX_Z)

        Else
            ' A later file with no frames returns -1 at once and leaves the header untouched.
            If BitConverter.ToInt32(pArr, DEF_HOF_ALLFRC) = 0 Then
                Return PrFncSetHeader
            End If

            ' Example: a header holding 300 frames merged with a file of 150 gives 450 in both
            ' frame-count fields.
            intTmp1 = BitConverter.ToInt32(pArr, DEF_HOF_ALLFRC)
            intTmp2 = BitConverter.ToInt32(pAvi, DEF_AVH_ALLFRC)
            Call ML2IArr((intTmp1 + intTmp2), pAvi, DEF_AVH_ALLFRC)
            Call ML2IArr((intTmp1 + intTmp2), pAvi, DEF_AVH_ALLFRC2)

            intTmp1 = BitConverter.ToInt32(pArr, DEF_HOF_1SBMAX)
            intTmp2 = BitConverter.ToInt32(pAvi, DEF_AVH_1SBMAX)
            If intTmp1 > intTmp2 Then
                Call ML2IArr(intTmp1, pAvi, DEF_AVH_1SBMAX)
            End If

            intTmp1 = BitConverter.ToInt32(pArr, DEF_HOF_BUFSIZ)
            intTmp2 = BitConverter.ToInt32(pAvi, DEF_AVH_BUFSZ1)
            If intTmp1 > intTmp2 Then
                Call ML2IArr(intTmp1, pAvi, DEF_AVH_BUFSZ1)
                Call ML2IArr(intTmp1, pAvi, DEF_AVH_BUFSZ2)
            End If

            'グラフ上限セット
            If pArr(DEF_HOF_GMAX_X) > HdGraph.intGMax_X Then
                HdGraph.intGMax_X = pArr(DEF_HOF_GMAX_X)
            End If
            If pArr(DEF_HOF_GMAX_Y) > HdGraph.intGMax_Y Then
                HdGraph.intGMax_Y = pArr(DEF_HOF_GMAX_Y)
            End If
            If pArr(DEF_HOF_GMAX_Z) > HdGraph.intGMax_Z Then
                HdGraph.intGMax_Z = pArr(DEF_HOF_GMAX_Z)
            End If

        End If
        PrFncSetHeader = BitConverter.ToInt16(pArr, DEF_HOF_NEXTNO)
    End Function

    ''' <summary>
    ''' Appends one whole .dat file. Its data from byte 512 through the end of the last indexed
    ''' chunk goes into bytAvi, and its idx1 entries go into bytIdx1 with offsets rebased onto the
    ''' combined movi list. The idx1 chunk starts at MOVSIZ + 508 and its size follows the 4-byte
    ''' id. Each entry is 16 bytes, with the chunk offset at +8 and the size at +12.
    ''' </summary>
    Private Sub PrSubSetMovidx(ByVal pArr() As Byte, ByRef pAvi() As Byte, ByRef pIdx() As Byte)
        Dim intMoviOfs As Integer
        Dim intMoviEnd As Integer
        Dim intMoviSiz As Integer
        Dim intMoviEdb As Integer
        Dim intMoviEds As Integer
        Dim intMoviEdj As Integer

        If bytIdx1 Is Nothing Then ReDim bytIdx1(((DEF_AVI_IDX1_SIZE) - 1))

        intMoviSiz = BitConverter.ToInt32(pArr, DEF_HOF_MOVSIZ)
        intMoviOfs = (intMoviSiz + DEF_LEN_HEADER) - 4
        intMoviEnd = BitConverter.ToInt32(pArr, (intMoviOfs + 4))
        intMoviEds = (intMoviOfs + intMoviEnd) + 8
        ' intMoviEdb ends as the position just past the last indexed chunk: last offset + 508 +
        ' size + 8. Example: last offset 1000 and size 2000 give 3516, so 3004 bytes are copied
        ' from byte 512.
        intMoviEdb = BitConverter.ToInt32(pArr, (intMoviEds - 8)) + DEF_LEN_HEADER - 4
        intMoviEdj = BitConverter.ToInt32(pArr, (intMoviEds - 4)) + 8
        intMoviEdb = intMoviEdb + intMoviEdj


        Buffer.BlockCopy(pArr, DEF_LEN_HEADER, pAvi, intAvi_Next_Offset, (intMoviEdb - DEF_LEN_HEADER))
        intAvi_Next_Offset = intAvi_Next_Offset + (intMoviEdb - DEF_LEN_HEADER)

        ' The first file contributes the idx1 header and its entries unchanged. Later files
        ' contribute entries only, and each new offset becomes the previous entry's offset plus
        ' its size plus 8, so chunks are taken as lying back to back: an entry at 5000 with size
        ' 3000 makes the next one 8008. The idx1 size at byte 4 is then set to the total length
        ' minus 8.
        If intIdx_Next_Offset = 0 Then
            Buffer.BlockCopy(pArr, intMoviOfs, pIdx, intIdx_Next_Offset, (intMoviEnd + 8))
            intIdx_Next_Offset = intMoviEnd + 8
        Else
            Buffer.BlockCopy(pArr, (intMoviOfs + 8), pIdx, intIdx_Next_Offset, intMoviEnd)
            For intMoviEdb = 0 To CInt(intMoviEnd / 16) - 1
                Dim intWork As Integer

                intWork = CInt(BitConverter.ToInt32(bytIdx1, ((intIdx_Next_Offset - 8) + (16 * intMoviEdb))) + BitConverter.ToInt32(bytIdx1, ((intIdx_Next_Offset - 4) + (16 * intMoviEdb))) + 8)
                Call ML2IArr(intWork, bytIdx1, (intIdx_Next_Offset + 8 + (16 * intMoviEdb)))
            Next
            intIdx_Next_Offset = intIdx_Next_Offset + intMoviEnd
            Call ML2IArr(intIdx_Next_Offset - 8, bytIdx1, 4)
        End If
    End Sub

    ''' <summary>
    ''' Trigger variant of PrSubSetMovidx. On the chapter's first file, copying starts at the chunk
    ''' whose index offset is structOfsAdr.intStartNo. On its last file, the index stops after the
    ''' entry at structIdxAdr.intEndNo. structIdxAdr values are positions in the idx1 entry list, so
    ''' 8 skips the idx1 header and 16 includes the final entry. Middle files are copied whole.
    ''' </summary>
    Private Sub PrSubSetMovidx_Trg(ByVal pArr() As Byte, ByVal pNo As Integer)
        Dim intMoviOfs As Integer
        Dim intMoviEnd As Integer
        Dim intMoviSiz As Integer
        Dim intMoviEdb As Integer
        Dim intMoviEds As Integer
        Dim intMoviEdj As Integer
        Dim intMoviSdp As Integer
        Dim intIdxSdp As Integer
        Dim intIdxEdp As Integer


        If bytIdx1 Is Nothing Then ReDim bytIdx1(((DEF_AVI_IDX1_SIZE) - 1))

        intMoviSiz = BitConverter.ToInt32(pArr, DEF_HOF_MOVSIZ)

        If Sys.MkAvi.intNextNo = Sys.structFileNo(pNo).intStartNo Then
            intMoviSdp = Sys.structIdxAdr(pNo).intStartNo + 8
        Else
            intMoviSdp = 0
        End If

        If Sys.MkAvi.intNextNo = Sys.structFileNo(pNo).intEndNo Then
            intIdxEdp = Sys.structIdxAdr(pNo).intEndNo + 8 + 16
        Else
            intIdxEdp = 0
        End If

        intMoviOfs = (intMoviSiz + DEF_LEN_HEADER) - 4
        intMoviEnd = BitConverter.ToInt32(pArr, (intMoviOfs + 4))
        intIdxSdp = intMoviOfs + intMoviSdp

        If intIdxEdp <> 0 Then
            intMoviEds = intMoviOfs + intIdxEdp
        Else
            intMoviEds = (intMoviOfs + intMoviEnd) + 8
        End If

        ' Without a start trim, the body runs from byte 512 to the end of the last kept chunk
        ' (offset + size + 4 bytes). With a start trim, it begins at 508 +
        ' structOfsAdr.intStartNo, the first kept chunk, and its length is last offset + size + 8
        ' minus that start offset.
        If intMoviSdp = 0 Then
            intMoviEdb = (BitConverter.ToInt32(pArr, (intMoviEds - 8)) + BitConverter.ToInt32(pArr, (intMoviEds - 4))) + 8 - 4
            intMoviEdj = DEF_LEN_HEADER

        Else
            intMoviEdb = BitConverter.ToInt32(pArr, (intMoviEds - 8)) + BitConverter.ToInt32(pArr, (intMoviEds - 4)) - Sys.structOfsAdr(pNo).intStartNo + 8
            intMoviEdj = (Sys.structOfsAdr(pNo).intStartNo + DEF_LEN_HEADER) - 4
        End If

        Buffer.BlockCopy(pArr, intMoviEdj, bytAvi, intAvi_Next_Offset, intMoviEdb)
        intAvi_Next_Offset += intMoviEdb

        ' When this file opens the output, the idx1 header and the kept entries are copied. If the
        ' file also starts the chapter, offsets are rebased: the first kept chunk gets offset 4,
        ' and each later entry loses structOfsAdr.intStartNo - 4. With a start of 20004, an entry
        ' at 30004 becomes 10004.
        If intIdx_Next_Offset = 0 Then
            Buffer.BlockCopy(pArr, intMoviOfs, bytIdx1, intIdx_Next_Offset, 8)
            Buffer.BlockCopy(pArr, intIdxSdp, bytIdx1, (intIdx_Next_Offset + 8), (intMoviEds - intIdxSdp))

            If intMoviSdp = 0 Then
                intIdx_Next_Offset = intMoviEnd + 8
            Else
                Dim intWork As Integer
                Dim intCount As Integer
                intWork = Sys.structOfsAdr(pNo).intStartNo - 4
                intCount = 4
                Call ML2IArr(intCount, bytIdx1, 16)
                For intMoviOfs = 1 To CInt((intMoviEds - intIdxSdp) / 16) - 1
                    intCount = CInt(BitConverter.ToInt32(bytIdx1, (intIdx_Next_Offset + 16 + (16 * intMoviOfs))) - intWork)
                    Call ML2IArr(intCount, bytIdx1, (intIdx_Next_Offset + 16 + (16 * intMoviOfs)))

                Next
                intIdx_Next_Offset = (intMoviEds - intIdxSdp) + 8
                Call ML2IArr(intIdx_Next_Offset - 8, bytIdx1, 4)
            End If
        Else
            ' When appending to an existing index, a start-trimmed file copies from its first kept
            ' entry; otherwise the 8-byte idx1 header is skipped. Offsets are then chained from
            ' the previous entry as in PrSubSetMovidx.
            If intMoviSdp <> 0 Then
                Buffer.BlockCopy(pArr, intIdxSdp, bytIdx1, intIdx_Next_Offset, (intMoviEds - intIdxSdp))
            Else
                Buffer.BlockCopy(pArr, (intIdxSdp + 8), bytIdx1, intIdx_Next_Offset, ((intMoviEds - intIdxSdp) - 8))
            End If

            For intMoviOfs = 0 To CInt(((intMoviEds - intIdxSdp) - 8) / 16) - 1
                Dim intWork As Integer

                intWork = CInt(BitConverter.ToInt32(bytIdx1, ((intIdx_Next_Offset - 8) + (16 * intMoviOfs))) + BitConverter.ToInt32(bytIdx1, ((intIdx_Next_Offset - 4) + (16 * intMoviOfs))) + 8)
                Call ML2IArr(intWork, bytIdx1, (intIdx_Next_Offset + 8 + (16 * intMoviOfs)))
            Next
            intIdx_Next_Offset += (intMoviEds - intIdxSdp) - 8
            Call ML2IArr(intIdx_Next_Offset - 8, bytIdx1, 4)
        End If

    End Sub

    ''' <summary>
    ''' Passes this file's idx1 entry list, after its 8-byte header, to PrFncSearch_00dc, which
    ''' writes per-frame records to pPath. pMode 0 creates the file and other values append.
    ''' </summary>
    Private Sub PrSubSetJpgComment(ByVal pArr() As Byte, ByVal pPath As String, ByVal pMode As Integer)
        Dim intMoviOfs As Integer
        Dim intMoviEnd As Integer
        Dim intMoviSiz As Integer
        Dim intMoviEds As Integer
        Dim strExifData As String = Nothing

        intMoviSiz = II4Int(pArr, DEF_HOF_MOVSIZ)
        intMoviOfs = (intMoviSiz + DEF_LEN_HEADER) - 4
        intMoviEnd = II4Int(pArr, intMoviOfs + 4)
        intMoviEds = (intMoviOfs + intMoviEnd) + 8

        strExifData = PrFncSearch_00dc(pArr, pPath, pMode, intMoviOfs + 8, intMoviEds)

    End Sub

    ''' <summary>
    ''' Same as PrSubSetJpgComment, but on the chapter's first and last file it is limited to the
    ''' index range given by structIdxAdr, matching PrSubSetMovidx_Trg.
    ''' </summary>
    Private Sub PrSubSetJpgComment_Trg(ByVal pArr() As Byte, ByVal pPath As String, ByVal pMode As Integer, ByVal pNo As Integer)
        Dim intMoviOfs As Integer
        Dim intMoviEnd As Integer
        Dim intMoviSiz As Integer
        Dim intMoviSdp As Integer
        Dim intIdxSdp As Integer
        Dim intIdxEdp As Integer
        Dim intMoviEds As Integer
        Dim strExifData As String = Nothing

        intMoviSiz = BitConverter.ToInt32(pArr, DEF_HOF_MOVSIZ)

        intMoviSdp = 0
        intIdxEdp = 0

        If Sys.MkAvi.intNextNo = Sys.structFileNo(pNo).intStartNo Then
            intMoviSdp = Sys.structIdxAdr(pNo).intStartNo
        End If
        If Sys.MkAvi.intNextNo = Sys.structFileNo(pNo).intEndNo Then
            intIdxEdp = Sys.structIdxAdr(pNo).intEndNo + 8 + 16
        End If

        intMoviOfs = (intMoviSiz + DEF_LEN_HEADER) - 4
        intMoviEnd = BitConverter.ToInt32(pArr, intMoviOfs + 4)
        intIdxSdp = intMoviOfs + intMoviSdp + 8

        If intIdxEdp <> 0 Then
            intMoviEds = intMoviOfs + intIdxEdp
        Else
            intMoviEds = (intMoviOfs + intMoviEnd) + 8
        End If

        strExifData = PrFncSearch_00dc(pArr, pPath, pMode, intIdxSdp, intMoviEds)

    End Sub

    ''' <summary>
    ''' Walks 16-byte idx1 entries from pStart to pEnd and writes a 100-byte record for each "00dc"
    ''' video chunk. The record takes 88 bytes starting 24 past the chunk data, then four bytes each
    ''' from &amp;H124, &amp;H140 and &amp;H180 further on. These land at record bytes 88, 92 and
    ''' 96, the offsets PrSubSetJpgComm_Data reads as DEF_JCM_EXTINP, DEF_JCM_DSPSPD and the
    ''' counters. The return value is always Nothing.
    ''' </summary>
    Private Function PrFncSearch_00dc(ByVal pArr() As Byte, ByVal pPath As String, ByVal pMode As Integer, ByVal pStart As Integer, ByVal pEnd As Integer) As String
        Dim fmode As IO.FileMode
        Dim intTmp As Integer
        Dim intlp2 As Integer
        Dim intMoviLp As Integer
        Dim strExifData As String = Nothing
        Dim strChunkId As String

        If pMode = 0 Then
            fmode = IO.FileMode.Create
        Else
            fmode = IO.FileMode.Append
        End If

        Dim fs As New IO.FileStream(pPath, fmode, IO.FileAccess.Write)

        intMoviLp = pStart
        ' The end test comes after each entry, so one entry is examined even when pStart is
        ' already at or past pEnd.
        Do While True
            strChunkId = Nothing
            For intlp2 = 0 To 3
                strChunkId = strChunkId & Chr(pArr(intMoviLp + intlp2))
            Next
            If strChunkId = "00dc" Then
                intTmp = BitConverter.ToInt32(pArr, (intMoviLp + 8))
                intTmp += (DEF_LEN_HEADER + 4) + 24
                fs.Write(pArr, intTmp, 88)
                fs.Write(pArr, intTmp + &H124, 4)
                fs.Write(pArr, intTmp + &H140, 4)
                fs.Write(pArr, intTmp + &H180, 4)
            End If
            intMoviLp += &H10
            If intMoviLp >= pEnd Then
                Exit Do
            End If
        Loop
        fs.Close()

        Return strExifData

    End Function

    ''' <summary>
    ''' The CSV path is pPath up to its first ".dat", so pPath must contain that text. Mode 0
    ''' overwrites and other modes append, both in Shift_JIS.
    ''' </summary>
    Private Sub PrSubMkJpgCommCsv(ByVal pPath As String, ByVal pMode As Integer, ByVal pstr As String)
        Dim strCsvPath As String
        Dim intExIdx As Integer
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")

        intExIdx = pPath.IndexOf(".dat")
        strCsvPath = pPath.Substring(0, intExIdx)
        strCsvPath &= ".csv"

        If pMode = 0 Then
            IO.File.WriteAllText(strCsvPath, pstr, enc)
        Else
            IO.File.AppendAllText(strCsvPath, pstr, enc)

        End If

        strCsvPath = Nothing

    End Sub

    ''' <summary>
    ''' Writes the 14-byte .bas side file with the stem of pPath up to its first ".dat". Bytes 0 to
    ''' 4 are record mode, the X, Y and Z maxima and the overwrite flag; byte 5 is zero; bytes 6 to
    ''' 13 hold dblFramerate as a Double. PuSubReadSubData reads the same layout.
    ''' </summary>
    Private Sub PrSubMkSubData(ByVal pPath As String)
        Dim bytWrtDat(13) As Byte
        Dim strPath As String
        Dim intExIdx As Integer
        Dim bytFps() As Byte

        intExIdx = pPath.IndexOf(".dat")
        strPath = pPath.Substring(0, intExIdx)
        strPath &= ".bas"

        ' 記録モード　通常or高画質 (0 - 3)
        bytWrtDat(0) = CByte(Sys.MkAvi.intRecMode)
        ' 加速度符号化定数　前後(x軸)
        bytWrtDat(1) = CByte(HdGraph.intGMax_X)
        ' 加速度符号化定数　左右(Y軸)
        bytWrtDat(2) = CByte(HdGraph.intGMax_Y)
        ' 加速度符号化定数　上下(Z軸)
        bytWrtDat(3) = CByte(HdGraph.intGMax_Z)
        ' 録画上書き情報
        bytWrtDat(4) = CByte(Sys.MkAvi.intOverWrite)
        ' 予備
        bytWrtDat(5) = &H0

        ' 平均フレームレートfps
        bytFps = BitConverter.GetBytes(Sys.MkAvi.dblFramerate)
        Buffer.BlockCopy(bytFps, 0, bytWrtDat, 6, bytFps.Length)


        IO.File.WriteAllBytes(strPath, bytWrtDat)

        bytWrtDat = Nothing
        bytFps = Nothing

    End Sub

    ''' <summary>
    ''' Reads a file written by PrSubMkSubData. The maxima go to HdGraph_OUT, which leaves the
    ''' build-time HdGraph unchanged.
    ''' </summary>
    Public Sub PuSubReadSubData(ByVal pPath As String)
        Dim strPath As String
        Dim bytWork As Byte()

        strPath = pPath

        bytWork = IO.File.ReadAllBytes(strPath)

        Sys.MkAvi.intRecMode = bytWork(0)
        HdGraph_OUT.intGMax_X = bytWork(1)
        HdGraph_OUT.intGMax_Y = bytWork(2)
        HdGraph_OUT.intGMax_Z = bytWork(3)
        Sys.MkAvi.intOverWrite = bytWork(4)
        Sys.MkAvi.dblFramerate = BitConverter.ToDouble(bytWork, 6)

        bytWork = Nothing
    End Sub


    '-------------------------
    Public Sub PuSubGetJpgComment(ByVal pPath As String)
        Dim bytWork() As Byte
        Dim intDatLen As Integer
        Dim intDatTtl As Integer
        Dim intDatTgt As Integer
        Dim intDatRat As Integer
        Dim intStart1 As Integer
        Dim intStart2 As Integer
        Dim intSpace As Integer
        Dim intGap As Integer
        Dim intDCount As Integer
        Dim dblJSec As Double       '' 秒単位時間（JPG時刻データ利用）
        Dim lngJtim As Long         '' cc単位時間（JPG時刻データ利用）

        ' Samples a per-frame .dat of 100-byte records twice per second into JpgComm: once at the
        ' first frame of each second and once about half a second later. intDatTtl is the length
        ' in seconds: 45000 bytes at 15 fps is 450 frames, or 30 seconds, so JpgComm gets upper
        ' bound 64 unless it is already larger. Errors are written to Trace with the count
        ' reached, not thrown.
        bytWork = IO.File.ReadAllBytes(pPath)

        intDatLen = bytWork.Length    '' 秒単位データ量
        intDatRat = Sys.MkAvi.intFramerate  '' 秒単位フレームレート
        intDatTgt = Sys.MkAvi.intArrayNo    '' データ中の配列位置
        intDatTtl = CInt(Fix(intDatLen / 100 / Sys.MkAvi.dblFramerate))

        lngJtim = 0
        dblJSec = 0.0#
        ' Trigger data (intMaxFileNo 0) lasting at least DEF_EOF_DTMAX seconds is sampled around
        ' the event second, lngEDevTim / 1000.
        If Sys.intMaxFileNo = 0 Then
            If intDatTtl >= DEF_EOF_DTMAX Then
                lngJtim = Sys.structEncTime(intDatTgt).lngEDevTim
                dblJSec = Sys.structEncTime(intDatTgt).lngEDevTim / 1000
            End If
        End If

        intDCount = UBound(JpgComm)
        ' An existing array larger than needed keeps its size but is cleared and refilled.
        If intDCount >= 1 Then
            JpgComm = Nothing
            If intDCount > ((intDatTtl * 2) + 4) Then
                ReDim JpgComm(intDCount)
            Else
                ReDim JpgComm(((intDatTtl * 2) + 4))
            End If

        Else
            ReDim JpgComm(((intDatTtl * 2) + 4))

        End If
        Debug.Print("Size: 0 - " & CStr(UBound(JpgComm)))


        Try
            intSpace = 0
            intDCount = 0
            intStart1 = 0
            Do While True
                If intDCount > UBound(JpgComm) Then Exit Do

                ' データ中のブランクの長さ
                If lngJtim = 0 Then
                    ' In plain mode, second n starts at record floor(fps * n). In event mode it
                    ' starts at record ceil(fps * (event second - 20 + n)), clamped at 0, so
                    ' sample 20 falls on the event. At 15 fps with the event at 25.0 s, n = 0
                    ' gives record 75 (byte 7500) and n = 20 gives record 375.
                    intStart1 = CInt(100 * Fix(Sys.MkAvi.dblFramerate * intSpace))
                Else
                    If intSpace <= 20 Then
                        intStart1 = CInt(100 * Math.Ceiling(Sys.MkAvi.dblFramerate * (dblJSec - (20 - intSpace))))
                        If intStart1 <= 0 Then
                            intStart1 = 0
                        End If
                    Else
                        intStart1 = CInt(100 * Math.Ceiling(Sys.MkAvi.dblFramerate * (dblJSec + (intSpace - 20))))
                    End If
                End If

                ' The last full record begins at intDatLen - 100; the loop also stops once JpgComm
                ' is full.
                If intStart1 > intDatLen - 100 Then Exit Do
                Debug.Print("intStart1 = " & CStr(intStart1))
                Call PrSubSetJpgComm_Data(intDCount, bytWork, intStart1)

                intDCount = intDCount + 1
                intSpace = intSpace + 1

                ' The second sample lies half-way, in whole frames, to the next second's start. At
                ' 15 fps from record 0, the next second starts at byte 1500 and 1500 \ 200 = 7, so
                ' the sample is record 7 (byte 700).
                intGap = (CInt(100 * Fix(Sys.MkAvi.dblFramerate * intSpace)) - intStart1) \ 200

                intStart2 = intStart1 + (intGap * 100)
                If intStart2 > intDatLen - 100 Then intStart2 = intStart1 : Exit Do

                Debug.Print("intStart2 = " & CStr(intStart2))
                Call PrSubSetJpgComm_Data(intDCount, bytWork, intStart2)
                intDCount = intDCount + 1
                Threading.Thread.Sleep(10)


            Loop
            ' Remaining entries are padded with copies of the last mid-second sample. If that
            ' sample fell past the end, the last first-of-second sample is used instead, and
            ' record 0 if no sample was taken.
            If intDCount < UBound(JpgComm) Then
                For intStart1 = intDCount To UBound(JpgComm)
                    Debug.Print("補正実施 : " & CStr(intStart2))
                    Call PrSubSetJpgComm_Data(intStart1, bytWork, intStart2)
                Next
            End If


            bytWork = Nothing

        Catch ex As Exception
            Trace.WriteLine("PuSubGetJpgComment　NG->" & intDCount)
        End Try
    End Sub

    ''' <summary>
    ''' Decodes the 100-byte record at pintstart into JpgComm(pintCnt). Each of the three Try blocks
    ''' logs its own failure, so a bad field leaves only its group unset.
    ''' </summary>
    Private Sub PrSubSetJpgComm_Data(ByVal pintCnt As Integer, ByVal pbytdata() As Byte, ByVal pintstart As Integer)
        Dim intCount As Integer
        intCount = pintCnt
        Try
            'データ取得--------------------------------------------------------------------------
            If pbytdata(pintstart + DEF_JCM_RECTIM - 2) = &H2 Then
                ' Byte 76 equal to 2 marks a valid date: the Int16 year at 78 is followed by
                ' month, day, hour, minute and second bytes.
                JpgComm(intCount).strDate = BitConverter.ToInt16(pbytdata, pintstart + DEF_JCM_RECTIM).ToString("0000") & _
                    "/" & pbytdata(pintstart + DEF_JCM_RECTIM + 2).ToString("00") & "/" & _
                    pbytdata(pintstart + DEF_JCM_RECTIM + 3).ToString("00") & "  " & _
                    pbytdata(pintstart + DEF_JCM_RECTIM + 4).ToString("00") & ":" & _
                    pbytdata(pintstart + DEF_JCM_RECTIM + 5).ToString("00") & ":" & _
                    pbytdata(pintstart + DEF_JCM_RECTIM + 6).ToString("00")
            Else
                JpgComm(intCount).strDate = "----/--/--/ --:--:--"
            End If
            '--------------------------------------------------------------------------------------------------

            'データ取得--------------------------------------------------------------------------
            If pbytdata((pintstart + DEF_JCM_GPSIDO) - 4) = 1 Then
                ' Byte 24 equal to 1 marks valid GPS. Each coordinate is an Int32 divided by 100
                ' and shown with two decimals, followed by an Int32 fraction and a hemisphere
                ' letter 8 bytes past the start of the group.
                JpgComm(intCount).strGpsido = "緯度: " & Chr(pbytdata(pintstart + DEF_JCM_GPSIDO + 8)).ToString & _
                    "  " & CSng(BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSIDO) / 100).ToString("#00.00") & _
                    "." & BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSIDO + 4).ToString("0000")
                JpgComm(intCount).strGpskei = "経度: " & Chr(pbytdata(pintstart + DEF_JCM_GPSKEI + 8)).ToString & _
                    " " & CSng(BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSKEI) / 100).ToString("000.00") & _
                    "." & BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSKEI + 4).ToString("0000")
            Else
                JpgComm(intCount).strGpsido = "緯度: 0.00.0000"
                JpgComm(intCount).strGpskei = "経度: 0.00.0000"
            End If
            '--------------------------------------------------------------------------------------------------
        Catch ex As Exception
            Trace.WriteLine(CStr(pintCnt) & " 現在時刻・緯度経度　NG")
        End Try

        Try
            'データ取得--------------------------------------------------------------------------
            JpgComm(intCount).strSenX = "前後(X): " & (CSng(pbytdata(pintstart + DEF_JCM_ACSENX) / 100)).ToString("0.00") & " G"
            ' The acceleration bytes are shown divided by 100, so 150 appears as 1.50 G.
            JpgComm(intCount).strSenY = "左右(Y): " & (CSng(pbytdata(pintstart + DEF_JCM_ACSENY) / 100)).ToString("0.00") & " G"
            JpgComm(intCount).strSenZ = "上下(Z): " & (CSng(pbytdata(pintstart + DEF_JCM_ACSENZ) / 100)).ToString("0.00") & " G"

            ' Direction is shown only when the byte at 64 is nonzero; the Int16 value is at 68.
            If pbytdata((pintstart + DEF_JCM_GPSDIR) - 4) >= 1 Then
                JpgComm(intCount).strAtti = "　進行方向: " & BitConverter.ToInt16(pbytdata, pintstart + DEF_JCM_GPSDIR).ToString("#00") & " 度"
            Else
                JpgComm(intCount).strAtti = " --- 度"
            End If
            '--------------------------------------------------------------------------------------------------

            'データ取得--------------------------------------------------------------------------
            If pbytdata(pintstart + DEF_JCM_DSPSPD) >= 1 Then
                ' The speed flag byte at 92 must be nonzero; the Int16 speed follows at 94.
                JpgComm(intCount).strSpeed = String.Format(" {0, 4} km/h ", BitConverter.ToInt16(pbytdata, pintstart + DEF_JCM_DSPSPD + 2).ToString("###0"))
            Else
                JpgComm(intCount).strSpeed = " --- km/h"
            End If
            '--------------------------------------------------------------------------------------------------

            'データ取得--------------------------------------------------------------------------
            If (Sys.MkAvi.intRecMode And &H3) = &H0 Then
                ' The low two bits of intRecMode select LONG (0), NORMAL (1) or FINE (2 or 3), and
                ' bit &H4 adds Voice: intRecMode 5 gives "NORMAL / Voice".
                JpgComm(intCount).strRecMode = "LONG"
            Else
                If (Sys.MkAvi.intRecMode And &H3) = &H1 Then
                    JpgComm(intCount).strRecMode = "NORMAL"
                Else
                    JpgComm(intCount).strRecMode = "FINE"
                End If
            End If
            If (Sys.MkAvi.intRecMode And &H4) = &H4 Then
                JpgComm(intCount).strRecMode = JpgComm(intCount).strRecMode & " / Voice"
            Else
                JpgComm(intCount).strRecMode = JpgComm(intCount).strRecMode & " / No Voice"
            End If

            ' intBrkOnOff is 1 when bit 0 of byte 88 is clear.
            JpgComm(intCount).intBrkOnOff = 0
            If (pbytdata((pintstart + DEF_JCM_EXTINP)) And 1) = 0 Then JpgComm(intCount).intBrkOnOff = 1

        Catch ex As Exception
            Trace.WriteLine(CStr(pintCnt) & " Step2　NG")
        End Try

        ' strTime is the Int32 at 8 divided by 1000 and shown with three decimals, so 12345
        ' appears as " 12.345".
        Try
            'データ取得--------------------------------------------------------------------------
            JpgComm(intCount).strTime = " " & ((CDbl(BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_ENCTIM) / 1000)).ToString("###0.000"))
            JpgComm(intCount).intSenX_G = CInt(pbytdata(pintstart + DEF_JCM_ACSENX))
            JpgComm(intCount).intSenY_G = CInt(pbytdata(pintstart + DEF_JCM_ACSENY))
            JpgComm(intCount).intSenZ_G = CInt(pbytdata(pintstart + DEF_JCM_ACSENZ))

            ' intSenC_G is the magnitude of the three raw axis bytes, rounded: 30, 40 and 0 give
            ' 50.
            JpgComm(intCount).intSenC_G = CInt(Math.Sqrt(CDbl(JpgComm(intCount).intSenX_G * _
                                         JpgComm(intCount).intSenX_G + _
                                         JpgComm(intCount).intSenY_G * _
                                         JpgComm(intCount).intSenY_G + _
                                         JpgComm(intCount).intSenZ_G * _
                                         JpgComm(intCount).intSenZ_G)))

            JpgComm(intCount).intSfEvCnt = CInt(pbytData(pintStart + DEF_JCM_SAFCTD))
            JpgComm(intCount).intShckCnt = CInt(pbytData(pintStart + DEF_JCM_SHOCTD))
            JpgComm(intCount).intSwEvCnt = CInt(pbytData(pintStart + DEF_JCM_SWTCTD))

            ' The GPS flag at byte 24 also controls the decimal forms; without it both are
            ' "0.000000".
            If pbytdata((pintstart + DEF_JCM_GPSIDO) - 4) = 1 Then
                JpgComm(intCount).strGpsido_G = PrFncConvGpsData( _
                    CSng(BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSIDO) / 100).ToString("#00.00"), _
                    BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSIDO + 4).ToString("0000"))

                JpgComm(intCount).strGpskei_G = PrFncConvGpsData( _
                    CSng(BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSKEI) / 100).ToString("000.00"), _
                    BitConverter.ToInt32(pbytdata, pintstart + DEF_JCM_GPSKEI + 4).ToString("0000"))
            Else
                JpgComm(intCount).strGpsido_G = "0.000000"
                JpgComm(intCount).strGpskei_G = "0.000000"
            End If
            '--------------------------------------------------------------------------------------------------

        Catch ex As Exception
            Trace.WriteLine(CStr(pintCnt) & " Step3　NG")
        End Try
    End Sub

    ''' <summary>
    ''' Converts a coordinate text pair into decimal degrees: pData1 is degrees.minutes and pData2
    ''' is read as hundredths of a second. Example: "35.40" and "1234" give 35 + (40 * 60 + 12.34) /
    ''' 3600 = 35.670094. Both branches use the same formula. On error, the value reached so far is
    ''' returned, or 0 if none.
    ''' </summary>
    Private Function PrFncConvGpsData(ByVal pData1 As String, ByVal pData2 As String) As String
        Dim dblGpsTemp As Double
        Dim intGpsDo As Integer
        Dim intGpsHun As Integer
        Dim dblGpsByo As Double
        Try
            intGpsDo = CInt(Fix(Val(pData1)))
            intGpsHun = CInt(((Val(pData1) - intGpsDo) * 100))
            dblGpsByo = CDbl(Val(pData2) / 100)
            If intGpsDo < 100 Then
                '緯度
                dblGpsTemp = intGpsDo + ((intGpsHun * 60 + dblGpsByo) / 3600)
            Else
                dblGpsTemp = intGpsDo + ((intGpsHun * 60 + dblGpsByo) / 3600)
            End If
            PrFncConvGpsData = dblGpsTemp.ToString("0.000000")

        Catch ex As Exception
            PrFncConvGpsData = dblGpsTemp.ToString("0.000000")
            Trace.WriteLine("PrFncConvGpsData　NG")
        End Try
    End Function

#End Region

#Region "ＡＶＩファイル切り出し・作成"
    ''' <summary>
    ''' Buffers and write positions shared by PuSubMkAvi, PuSubMkAvi_Export and their helpers.
    ''' intAvi_Next_Offset is the next body position in the output, and intIdx_Next_Offset is the
    ''' number of bytes used in bytIdx1. Both top-level routines reset the positions on entry and
    ''' release the buffers at the end.
    ''' </summary>
    Private bytAvi() As Byte
    Private bytIdx1() As Byte
    Private intAvi_Next_Offset As Integer
    Private intIdx_Next_Offset As Integer
    ''' <summary>
    ''' Joins the saved AVIs &lt;title&gt;_&lt;n&gt;.avi, from pintStart up to pintEnd and at most
    ''' nine files, into one file named after pstrSaveFName. A first pass reads each file to merge
    ''' header fields and index entries, counting body length only. A second pass copies each body
    ''' straight from its file into the output, so the bodies are never held in memory together.
    ''' </summary>
    Public Sub PuSubMkAvi_Export(ByVal pstrSavePath As String, ByVal pstrSaveFName As String, ByVal pintStart As Integer, ByVal pintEnd As Integer)
        Dim bytData() As Byte
        Dim fs As IO.FileStream
        Dim strPath As String
        Dim i As Integer
        Dim j As Integer

        intAvi_Next_Offset = DEF_AVI_EXHEAD_SIZE
        intIdx_Next_Offset = 0

        strPath = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & pintStart.ToString & ".avi"
        ReDim bytAvi(DEF_AVI_EXHEAD_SIZE - 1)

        j = 0
        For i = 0 To 8
            bytData = Nothing
            bytData = IO.File.ReadAllBytes(strPath)
            If i = 0 Then
                Buffer.BlockCopy(bytData, 0, bytAvi, 0, DEF_AVI_EXHEAD_SIZE)
            Else
                Call PrFncSetHeader_Export(bytData, bytAvi)
            End If
            Call PrSubSetMovidx_Export(bytData, bytAvi, bytIdx1)

            ' j counts the existing files after the first; the walk stops at pintEnd or at the
            ' first missing number.
            If (pintStart + i) >= pintEnd Then Exit For
            strPath = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & (pintStart + j + 1).ToString & ".avi"
            If Exists(strPath) = False Then Exit For
            j += 1
        Next
        bytData = Nothing
        Call ML2IArr(intAvi_Next_Offset - DEF_LEN_AVIHEAD, bytAvi, DEF_AVH_MOVSIZ)
        Call ML2IArr(intAvi_Next_Offset + intIdx_Next_Offset - 8, bytAvi, DEF_AVH_AVISIZ)

        strPath = pstrSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & pstrSaveFName

        ' The output is deleted first, so opening it in Append mode starts a new file.
        If Exists(strPath) Then
            My.Computer.FileSystem.DeleteFile(strPath)
        End If
        fs = New IO.FileStream(strPath, IO.FileMode.Append, IO.FileAccess.Write)

        fs.Write(bytAvi, 0, DEF_AVI_EXHEAD_SIZE)
        For i = 0 To j
            bytData = Nothing
            strPath = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & (pintStart + i).ToString & ".avi"
            bytData = IO.File.ReadAllBytes(strPath)
            ' A body is the bytes from 512 to the end of the movi list; MOVSIZ counts from byte
            ' 508, so its length is MOVSIZ - 4.
            fs.Write(bytData, DEF_AVI_EXHEAD_SIZE, (BitConverter.ToInt32(bytData, DEF_AVH_MOVSIZ) - 4))
        Next
        Dim bytTmp() As Byte
        ' The index buffer is cut to its used length before it is written after the bodies.
        ReDim bytTmp(intIdx_Next_Offset - 1)
        Buffer.BlockCopy(bytIdx1, 0, bytTmp, 0, intIdx_Next_Offset)

        bytIdx1 = bytTmp
        bytTmp = Nothing

        fs.Write(bytIdx1, 0, (bytIdx1.Length))
        fs.Close()

        bytData = Nothing
        bytIdx1 = Nothing
        bytAvi = Nothing
    End Sub

    ''' <summary>
    ''' Merges a saved AVI's main header into pAvi: frame counts are added, and bytes-per-second and
    ''' buffer size take the larger value. Always returns 1.
    ''' </summary>
    Private Function PrFncSetHeader_Export(ByVal pArr() As Byte, ByRef pAvi() As Byte) As Integer
        Dim intTmp1 As Integer
        Dim intTmp2 As Integer

        PrFncSetHeader_Export = -1

        intTmp1 = BitConverter.ToInt32(pArr, DEF_AVH_ALLFRC)
        intTmp2 = BitConverter.ToInt32(pAvi, DEF_AVH_ALLFRC)
        Call ML2IArr((intTmp1 + intTmp2), pAvi, DEF_AVH_ALLFRC)
        Call ML2IArr((intTmp1 + intTmp2), pAvi, DEF_AVH_ALLFRC2)

        intTmp1 = BitConverter.ToInt32(pArr, DEF_AVH_1SBMAX)
        intTmp2 = BitConverter.ToInt32(pAvi, DEF_AVH_1SBMAX)
        If intTmp1 > intTmp2 Then
            Call ML2IArr(intTmp1, pAvi, DEF_AVH_1SBMAX)
        End If

        intTmp1 = BitConverter.ToInt32(pArr, DEF_AVH_BUFSZ1)
        intTmp2 = BitConverter.ToInt32(pAvi, DEF_AVH_BUFSZ1)
        If intTmp1 > intTmp2 Then
            Call ML2IArr(intTmp1, pAvi, DEF_AVH_BUFSZ1)
            Call ML2IArr(intTmp1, pAvi, DEF_AVH_BUFSZ2)
        End If

        PrFncSetHeader_Export = 1
    End Function

    ''' <summary>
    ''' Index-only version of PrSubSetMovidx for saved AVIs. MOVSIZ is read at byte 504 of the AVI
    ''' header, so idx1 starts at MOVSIZ + 508, just after the body. The body length is added to
    ''' intAvi_Next_Offset but not copied, because PuSubMkAvi_Export writes the body later.
    ''' </summary>
    Private Sub PrSubSetMovidx_Export(ByVal pArr() As Byte, ByRef pAvi() As Byte, ByRef pIdx() As Byte)
        Dim intMoviOfs As Integer
        Dim intMoviEnd As Integer
        Dim intMoviSiz As Integer
        Dim intMoviEdb As Integer
        Dim intMoviEds As Integer
        Dim intMoviEdj As Integer

        If bytIdx1 Is Nothing Then
            ReDim bytIdx1(DEF_AVI_EXIDX1_SIZE - 1)
        End If

        intMoviSiz = BitConverter.ToInt32(pArr, DEF_AVH_MOVSIZ)
        intMoviOfs = (intMoviSiz + DEF_LEN_HEADER) - 4
        intMoviEnd = BitConverter.ToInt32(pArr, intMoviOfs + 4)
        intMoviEds = (intMoviOfs + intMoviEnd) + 8

        intMoviEdb = BitConverter.ToInt32(pArr, (intMoviEds - 8)) + DEF_LEN_HEADER - 4
        intMoviEdj = BitConverter.ToInt32(pArr, (intMoviEds - 4)) + 8
        intMoviEdb = intMoviEdb + intMoviEdj

        intAvi_Next_Offset = intAvi_Next_Offset + (intMoviEdb - DEF_LEN_HEADER)

        If intIdx_Next_Offset = 0 Then
            Buffer.BlockCopy(pArr, intMoviOfs, pIdx, intIdx_Next_Offset, (intMoviEnd + 8))
            intIdx_Next_Offset = intMoviEnd + 8
        Else
            Buffer.BlockCopy(pArr, (intMoviOfs + 8), pIdx, intIdx_Next_Offset, intMoviEnd)
            For intMoviEdb = 0 To CInt(intMoviEnd / 16) - 1
                Dim intWork As Integer

                intWork = CInt(BitConverter.ToInt32(bytIdx1, ((intIdx_Next_Offset - 8) + (&H10 * intMoviEdb))) + BitConverter.ToInt32(bytIdx1, ((intIdx_Next_Offset - 4) + (16 * intMoviEdb))) + 8)
                Call ML2IArr(intWork, bytIdx1, ((intIdx_Next_Offset + 8) + (16 * intMoviEdb)))

            Next
            intIdx_Next_Offset = intIdx_Next_Offset + intMoviEnd
            Call ML2IArr(intIdx_Next_Offset - 8, bytIdx1, 4)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only for an existing path that is not a directory; any error from GetAttr, such
    ''' as a missing path, gives False.
    ''' </summary>
    Private Function Exists(ByVal strPathName As String) As Boolean
        Exists = False
        On Error GoTo L0
        If (GetAttr(strPathName) And FileAttribute.Directory) = FileAttribute.Directory Then
            Exit Function
        End If
        Exists = True
        Exit Function
L0:
        Exit Function
    End Function

#End Region

#Region "GPSMapファイル作成"
    ''' <summary>
    ''' Turns the coordinate lines written by PuFncMkAviKmlData into a KML document. The gmap_kml
    ''' resource text is placed before them and the closing tags after them, and the file is
    ''' rewritten in Shift_JIS. A missing file is left alone.
    ''' </summary>
    Private Sub PrSubMkGmapKML(ByVal pstrPath As String)
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim strWork As String

        strWork = My.Resources.gmap_kml
        If (IO.File.Exists(pstrPath) = True) Then
            strWork &= IO.File.ReadAllText(pstrPath)
        Else
            Return
        End If

        strWork &= "</coordinates>" & vbCrLf & _
                   "</LineString>" & vbCrLf & _
                   "</Placemark>" & vbCrLf & _
                   "</Document>" & vbCrLf & _
                   "</kml>"
        IO.File.WriteAllText(pstrPath, strWork, enc)
        strWork = Nothing
        enc = Nothing
    End Sub

    ' **************************************************
    ' *    機能 : avi切り出し時データ作成
    ' *    引数 : [ I] pPath :
    ' *    戻値 :
    ' *    機能説明 : 基本はＪＰＥＧエクサイフからとる。
    ' **************************************************
    Public Function PuFncMkAviKmlData(ByVal pPath As String, ByVal pSrtPath As String, ByVal pKmlPath As String, ByVal pTime As Integer, ByVal pMode As Integer) As Integer
        Dim bytTmp() As Byte
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")

        Dim intDatLen As Integer
        Dim intDatRat As Integer
        Dim intDatTtl As Integer
        Dim intCount As Integer
        Dim intStart1 As Integer

        Dim intTime As Integer      '' 時刻（秒）
        Dim strTime As String       '' 時刻（年月日時分秒）
        Dim strTime_H As String
        Dim strTime_M As String
        Dim strTime_S As String

        Dim strGpsido As String  '' 緯度
        Dim strGpskei As String  '' 経度

        Dim strDate As String  ''　システム時計データー
        Dim strSpeed As String  '' 速度
        Dim strSenX As String
        Dim strSenY As String
        Dim strSenZ As String
        Dim strStartTime As String

        Dim strWork As String
        Dim strWork2 As String

        ' Reads a per-frame .dat and takes one 100-byte record per second. For each it writes a
        ' subtitle entry (time range, date, speed and acceleration) to pSrtPath, and a
        ' "longitude,latitude,10" line to pKmlPath when GPS is valid. pTime is the second count to
        ' start from, and the return value is the count after this file, so several files form one
        ' timeline. pMode 0 overwrites both files and other values append.
        bytTmp = IO.File.ReadAllBytes(pPath)

        intDatLen = bytTmp.Length    '' 秒単位データ量
        intDatRat = Sys.MkAvi.intFramerate  '' 秒単位フレームレート
        intDatTtl = CInt(Fix(intDatLen / 100 / Sys.MkAvi.dblFramerate))

        intTime = pTime
        strTime_H = (intTime \ 3600).ToString("00")
        strTime_M = ((intTime Mod 3600) \ 60).ToString("00")
        ' Seconds are formatted with "00.000", so a start of 65 seconds reads 00:01:05.000.
        strTime_S = (intTime Mod 60).ToString("00.000")

        strTime = strTime_H & ":" & strTime_M & ":" & strTime_S

        strWork = Nothing
        strWork2 = Nothing

        '    データ中のブランクの長さ
        intCount = 0
        intStart1 = 0
        Do While True
            ' The record for second n is floor(fps * n), so at 15 fps second 2 reads byte 3000.
            intStart1 = CInt(100 * Fix(Sys.MkAvi.dblFramerate * intCount))
            'JPG画像サイズ＜＝データ長さの場合処理終了
            If intStart1 > intDatLen - 100 Then Exit Do

            ' バイナリデーターから変換
            If bytTmp(intStart1 + DEF_JCM_RECTIM - 2) = 2 Then
                strDate = BitConverter.ToInt16(bytTmp, intStart1 + DEF_JCM_RECTIM).ToString("0000") & "/" & _
                  bytTmp(intStart1 + DEF_JCM_RECTIM + 2).ToString("00") & "/" & _
                  bytTmp(intStart1 + DEF_JCM_RECTIM + 3).ToString("00") & "  " & _
                  bytTmp(intStart1 + DEF_JCM_RECTIM + 4).ToString("00") & ":" & _
                  bytTmp(intStart1 + DEF_JCM_RECTIM + 5).ToString("00") & ":" & _
                  bytTmp(intStart1 + DEF_JCM_RECTIM + 6).ToString("00")
            Else
                strDate = "----/--/--/ --:--:--"
            End If

            'データ取得--------------------------------------------------------------------------
            If bytTmp(intStart1 + DEF_JCM_DSPSPD) >= 1 Then
                strSpeed = "Speed: " & String.Format(" {0, 4} km/h ", BitConverter.ToInt16(bytTmp, intStart1 + DEF_JCM_DSPSPD + 2).ToString("###0"))
            Else
                strSpeed = "Speed:  --- km/h"
            End If
            strSenX = "X: " & (CSng(bytTmp(intStart1 + DEF_JCM_ACSENX) / 100)).ToString("0.00") & " G"
            strSenY = "Y: " & (CSng(bytTmp(intStart1 + DEF_JCM_ACSENY) / 100)).ToString("0.00") & " G"
            strSenZ = "Z: " & (CSng(bytTmp(intStart1 + DEF_JCM_ACSENZ) / 100)).ToString("0.00") & " G"

            strStartTime = strTime

            ' The entry number written is the second count after the increment, so numbering
            ' starts at pTime + 1.
            intTime += 1

            strTime_H = (intTime \ 3600).ToString("00")
            strTime_M = ((intTime Mod 3600) \ 60).ToString("00")
            strTime_S = (intTime Mod 60).ToString("00.000")

            strTime = strTime_H & ":" & strTime_M & ":" & strTime_S

            strWork = _
                strWork & intTime.ToString & vbCrLf & _
                        strStartTime & " --> " & strTime & vbCrLf & _
                        strDate & vbCrLf & _
                        strSpeed & vbCrLf & _
                        strSenX & "  " & strSenY & "  " & strSenZ & vbCrLf & vbCrLf

            If bytTmp((intStart1 + DEF_JCM_GPSIDO) - 4) = 1 Then
                strGpsido = PrFncConvGpsData( _
                    CSng(BitConverter.ToInt32(bytTmp, intStart1 + DEF_JCM_GPSIDO) / 100).ToString("#00.00"), _
                    BitConverter.ToInt32(bytTmp, intStart1 + DEF_JCM_GPSIDO + 4).ToString("0000"))

                strGpskei = PrFncConvGpsData( _
                    CSng(BitConverter.ToInt32(bytTmp, intStart1 + DEF_JCM_GPSKEI) / 100).ToString("000.00"), _
                    BitConverter.ToInt32(bytTmp, intStart1 + DEF_JCM_GPSKEI + 4).ToString("0000"))

                strWork2 = strWork2 & strGpskei & "," & strGpsido & ",10" & vbCrLf
            End If
            intCount += 1
            ' DoEvents lets the UI keep processing messages during a long file.
            My.Application.DoEvents()
        Loop

        If pMode = 0 Then
            IO.File.WriteAllText(pSrtPath, strWork, enc)
            IO.File.WriteAllText(pKmlPath, strWork2, enc)
        Else
            IO.File.AppendAllText(pSrtPath, strWork, enc)
            IO.File.AppendAllText(pKmlPath, strWork2, enc)
        End If
        bytTmp = Nothing
        strWork = Nothing
        strStartTime = Nothing
        strTime = Nothing
        strWork2 = Nothing

        PuFncMkAviKmlData = intTime
    End Function

    ' **************************************************
    ' *    機能 : 切り出し
    ' *    引数 : [ I] pstrSavePath :
    ' *    戻値 :
    ' *    機能説明 :
    ' **************************************************
    Public Sub PuSubMkAvi_Export2(ByVal pstrSavePath As String, ByVal pstrSaveFName As String, ByVal pintStart As Integer, ByVal pintEnd As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim intTime As Integer

        Dim strDatPath As String
        Dim strSrtPath As String
        Dim strKmlPath As String

        ' datパス
        strDatPath = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & pintStart.ToString & ".dat"
        ' srtパス
        strSrtPath = pstrSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & pstrSaveFName & ".srt"
        ' kmlパス
        strKmlPath = pstrSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & pstrSaveFName & ".kml"

        ' Produces the subtitle and KML files for the same run of saved files as
        ' PuSubMkAvi_Export, walking <title>_<n>.dat from pintStart. The second count returned for
        ' one file is the start of the next, and passing j as the mode makes the first file create
        ' the outputs. The KML document is closed once, after the last file.
        i = 0
        intTime = 0
        For j = 0 To 8
            ' datファイル読み込み 返り値
            intTime = PuFncMkAviKmlData(strDatPath, strSrtPath, strKmlPath, intTime, j)

            ' The walk stops at pintEnd or at the first missing file, the same rule
            ' PuSubMkAvi_Export uses for the AVIs.
            If (pintStart + j) >= pintEnd Then Exit For

            strDatPath = Sys.MkAvi.strSavePath & Sys.strAllTitle(Sys.MkAvi.intArrayNo) & "_" & (pintStart + i + 1).ToString & ".dat"
            If Exists(strDatPath) = False Then
                Exit For
            End If
            i += 1
        Next

        Call PrSubMkGmapKML(strKmlPath)

        strDatPath = Nothing
        strSrtPath = Nothing
        strKmlPath = Nothing
    End Sub

#End Region

End Module
