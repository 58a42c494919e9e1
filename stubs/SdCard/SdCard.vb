' SdCard: a stand-in for a device, the drive recorder's SD card, written as the recorder writes it.
'
' It writes a card folder: system.sys and backup.sys (recording tables, event tables, travel records),
' setup.dat (settings, key, password) and the recordings 0\0.dat, 0\1.dat, ... (folder = number \ 100,
' name = number Mod 100), each a 512-byte header followed by the movi chunks and idx1 of an MJPEG AVI.
' Every offset, marker and sum is the inverse of the viewer's readers: src/mdlAvi.vb, src/Frm_Main.*.vb
' and src/FrmConfig.vb (the reader is named at each place).
'
'   mono SdCard.exe <folder> [--recordings N] [--files-per-recording F] [--frames-per-file K]
'                   [--password DDDD] [--clear] [--broken-sum [sys|system|setup|header|travel]] [--empty]
'
' Tests can call SdCard.Card.Write(folder, New SdCard.CardOptions With {...}) in-process.

Option Strict On
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

Public Class CardOptions
    Public Recordings As Integer = 3
    Public FilesPerRecording As Integer = 2
    Public FramesPerFile As Integer = 10
    ''' <summary>Four digits turn the password on; Nothing leaves it off.</summary>
    Public Password As String = Nothing
    ''' <summary>setup.dat carries a data-clear request.</summary>
    Public Clear As Boolean = False
    ''' <summary>Nothing, or one of: sys (system.sys and backup.sys), system (system.sys only), setup,
    ''' header (the last recording file), travel (the travel block of both system files).</summary>
    Public BrokenSum As String = Nothing
    ''' <summary>No recordings: the chapter count is 0.</summary>
    Public Empty As Boolean = False
End Class

Public Module Card

    Public Const Key As UInteger = &H5D1C3A27UI        ' carried by setup.dat and every recording
    Public Const FramesPerSecond As Integer = 5
    Public Const RecordingMode As Byte = 1              ' 0 LONG, 1 NORMAL, 2 FINE
    Public ReadOnly FirstRecording As New DateTime(2024, 6, 1, 9, 0, 0)
    Public Const MinutesBetweenRecordings As Integer = 15
    Public Const SystemStamp As UInteger = 2            ' backup.sys carries SystemStamp - 1

    Private Const MARKER As UInteger = &H11223344UI     ' Frm_Main: marker word
    Private Const VALID As UInteger = &H80UI            ' first word of each section/header/block: bit &H80

    ' ---- system.sys (Frm_Main PrFncChkSystemFile, PrFncIniChkSystem; mdlAvi PrSubSetSysData_All/_Trg)
    Private Const SYS_SUM1 As Integer = 1020            ' section 0..1023
    Private Const SYS_SEC2 As Integer = 1024            ' section 1024..2559, switch-event table (DEF_SOF_START)
    Private Const SYS_SUM2 As Integer = 2556
    Private Const SYS_SEC3 As Integer = 2560            ' section 2560..6143, shock-event table
    Private Const SYS_MARK3 As Integer = 6136
    Private Const SYS_SUM3 As Integer = 6140
    Private ReadOnly STAMP_AT As Integer() = {48, 1036, 6132}
    Private Const AOF_FLMAX As Integer = 4              ' highest file number of the ring
    Private Const AOF_COUNT As Integer = 8              ' highest file number to check (when the UInt32 at 12 is 0)
    Private Const AOF_CPOLD As Integer = 20             ' first chapter
    Private Const AOF_CPCNT As Integer = 22             ' chapter count
    Private Const AOF_CPPMT As Integer = 24             ' play-permit bits (0 = playable)
    Private Const AOF_FNOST As Integer = 108            ' + chapter * 4: start file
    Private Const AOF_FNOED As Integer = 110            ' + chapter * 4: end file
    Private Const AOF_ALUSE As Integer = 508            ' in-use bits per file (1 = in use)
    Private Const EOF_CPOLD As Integer = 4              ' event tables: first entry, count
    Private Const EOF_CPCNT As Integer = 6
    Private Const EOF_FNOST As Integer = 78             ' file numbers start/event/end (Int16)
    Private Const EOF_FOFST As Integer = 84             ' chunk offsets in the file (Int32 x3)
    Private Const EOF_IOFST As Integer = 96             ' idx1 entry offsets (Int32 x3)
    Private Const EOF_JPGST As Integer = 108            ' JPEG sizes (Int32 x3)
    Private Const EOF_JPEST As Integer = 120            ' encoder times (Int64 x3)
    Private Const EOF_STRIDE As Integer = 112           ' entry stride as read: intStart * DEF_EOF_JPGTR
    Private Const TRV_START As Integer = 6656           ' travel block (PrFncMkCsvTravel)
    Private Const TRV_RECS As Integer = 8               ' records of 56 bytes, ring of 1000
    Private Const TRV_SIZE As Integer = 56
    Private Const TRV_VALID As Integer = 56008          ' validity bits
    Private Const TRV_SUM As Integer = 56316
    Private Const SYS_LEN As Integer = TRV_START + 56320

    ' ---- recording header (mdlAvi DEF_HOF_*, Frm_Main PrFncIniChkAviData)
    Private Const HDR As Integer = 512
    Private Const HOF_PREVNO As Integer = 16
    Private Const HOF_NEXTNO As Integer = 18
    Private Const HOF_KEY As Integer = 24
    Private Const HOF_FILENO As Integer = 56
    Private Const HOF_AVISIZ As Integer = 60
    Private Const HOF_1FPUS As Integer = 64
    Private Const HOF_1SBMAX As Integer = 68
    Private Const HOF_ALLFRC As Integer = 72
    Private Const HOF_STREAM As Integer = 76
    Private Const HOF_BUFSIZ As Integer = 80
    Private Const HOF_MOVSIZ As Integer = 84
    Private Const HOF_JPGSTA As Integer = 88
    Private Const HOF_JPGSIZ As Integer = 100
    Private Const HOF_JPGDAT As Integer = 112            ' flag 2, Int16 year at 114, month..second 116..120
    Private Const HOF_JPGSET As Integer = 144
    Private Const HOF_JPGEET As Integer = 152
    Private Const HOF_VOICE As Integer = 170
    Private Const HOF_RECMOD As Integer = 171
    Private Const HOF_GMAX As Integer = 208              ' X, Y, Z
    Private Const HOF_MARK As Integer = 504
    Private Const HOF_SUM As Integer = 508
    Private Const MOVI_AT As Integer = 508               ' idx1 offsets count from the 'movi' fourcc here

    ' ---- sensor record in each JPEG (mdlAvi PrFncSearch_00dc, PrSubSetJpgComm_Data, PuFncGetJpg_Trg)
    Private Const JCM_BASE As Integer = 24               ' 88 bytes from JPEG + 24 ...
    Private ReadOnly JCM_TAIL As Integer() = {&H124, &H140, &H180}   ' ... then 4 bytes at + 24 + each
    Private Const JCM_ENCTIM As Integer = 8
    Private Const JCM_GPSFLG As Integer = 24
    Private Const JCM_GPSIDO As Integer = 28             ' ddmm, seconds*100, hemisphere at +8
    Private Const JCM_GPSKEI As Integer = 40
    Private Const JCM_DIRFLG As Integer = 64
    Private Const JCM_GPSDIR As Integer = 68
    Private Const JCM_ACSENX As Integer = 72             ' X, Y, Z: G * 100
    Private Const JCM_RECTIM As Integer = 76             ' flag 2, Int16 year at 78, month..second 80..84
    Private Const JCM_EXTINP As Integer = 88             ' bit 0 clear = brake on
    Private Const JCM_DSPSPD As Integer = 92             ' flag, Int16 km/h at 94
    Private Const JCM_SAFCTD As Integer = 96             ' safe-driving, shock, switch counts

    ' ---- setup.dat (Frm_Main PrFncIniChkSetupData, FrmConfig DEF_UOF_*, BtnSetPass_Click)
    Private Const UOF_PCDCLR As Integer = 4              ' &H55 = data-clear request
    Private Const UOF_BLK2 As Integer = 512

    ''' <summary>Writes a card folder with the default options.</summary>
    Public Sub Write(folder As String)
        Write(folder, New CardOptions())
    End Sub

    ''' <summary>Writes a card folder as the recorder would.</summary>
    Public Sub Write(folder As String, opt As CardOptions)
        If opt Is Nothing Then opt = New CardOptions()
        Dim recs As Integer = If(opt.Empty, 0, opt.Recordings)
        Dim fpr As Integer = opt.FilesPerRecording
        Dim k As Integer = opt.FramesPerFile
        If Not opt.Empty AndAlso (recs < 1 OrElse recs > 100) Then Throw New ArgumentException("recordings: 1 to 100")
        If fpr < 1 OrElse k < 1 OrElse recs * fpr > 1000 Then Throw New ArgumentException("files and frames: at least 1, at most 1000 files")
        If opt.Password IsNot Nothing AndAlso (opt.Password.Length <> 4 OrElse Not IsDigits(opt.Password)) Then Throw New ArgumentException("password: four digits")
        Dim broken As String = If(opt.BrokenSum, "")
        If Array.IndexOf({"", "sys", "system", "setup", "header", "travel"}, broken) < 0 Then Throw New ArgumentException("broken-sum: sys, system, setup, header or travel")

        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(Path.Combine(folder, "0"))
        Directory.CreateDirectory(Path.Combine(folder, "1"))

        Dim sys(SYS_LEN - 1) As Byte
        Dim lastFile As Integer = recs * fpr - 1
        Dim switchRec As Integer = Math.Min(1, recs - 1)
        Dim shockRec As Integer = Math.Min(2, recs - 1)

        For r As Integer = 0 To recs - 1
            Dim total As Integer = fpr * k
            Dim switchAt As Integer = If(r = switchRec, total \ 3, -1)
            Dim shockAt As Integer = If(r = shockRec, (2 * total) \ 3, -1)
            Dim frames(total - 1) As Frame
            For g As Integer = 0 To total - 1
                frames(g) = MakeFrame(r, r * fpr + g \ k, g, total, switchAt, shockAt)
            Next
            For f As Integer = 0 To fpr - 1
                Dim n As Integer = r * fpr + f
                Dim dat As Byte() = BuildRecordingFile(n, If(f = 0, -1, n - 1), n + 1, frames, f * k, k)
                If broken = "header" AndAlso n = lastFile Then dat(HOF_SUM) = dat(HOF_SUM) Xor CByte(1)
                Dim dir As String = Path.Combine(folder, (n \ 100).ToString())
                Directory.CreateDirectory(dir)
                File.WriteAllBytes(Path.Combine(dir, (n Mod 100).ToString() & ".dat"), dat)
            Next

            ' all-data chapter table: chapter r, play permitted (bit left 0), files in use
            PutI16(sys, AOF_FNOST + r * 4, r * fpr)
            PutI16(sys, AOF_FNOED + r * 4, r * fpr + fpr - 1)
            For n As Integer = r * fpr To r * fpr + fpr - 1
                sys(AOF_ALUSE + n \ 8) = sys(AOF_ALUSE + n \ 8) Or CByte(1 << (n Mod 8))
            Next
            If switchAt >= 0 Then PutEvent(sys, SYS_SEC2, frames, switchAt, k)
            If shockAt >= 0 Then PutEvent(sys, SYS_SEC3, frames, shockAt, k)
        Next

        PutU32(sys, 0, VALID)
        PutI32(sys, AOF_FLMAX, Math.Max(lastFile, 0))
        PutI32(sys, AOF_COUNT, Math.Max(lastFile, 0))
        PutU32(sys, 12, 0)
        PutI16(sys, AOF_CPOLD, 0)
        PutI16(sys, AOF_CPCNT, recs)
        PutU32(sys, SYS_SEC2, VALID)
        PutU32(sys, SYS_SEC3, VALID)
        PutU32(sys, SYS_MARK3, MARKER)
        If Not opt.Empty Then PutTravel(sys)

        Dim backup As Byte() = CType(sys.Clone(), Byte())
        SealSystem(sys, SystemStamp)
        SealSystem(backup, SystemStamp - 1UI)
        If broken = "sys" OrElse broken = "system" Then sys(SYS_SUM1) = sys(SYS_SUM1) Xor CByte(1)
        If broken = "sys" Then backup(SYS_SUM1) = backup(SYS_SUM1) Xor CByte(1)
        If broken = "travel" Then
            sys(TRV_START + TRV_SUM) = sys(TRV_START + TRV_SUM) Xor CByte(1)
            backup(TRV_START + TRV_SUM) = backup(TRV_START + TRV_SUM) Xor CByte(1)
        End If
        File.WriteAllBytes(Path.Combine(folder, "system.sys"), sys)
        File.WriteAllBytes(Path.Combine(folder, "backup.sys"), backup)

        Dim setup As Byte() = BuildSetup(opt)
        If broken = "setup" Then setup(508) = setup(508) Xor CByte(1)
        File.WriteAllBytes(Path.Combine(folder, "setup.dat"), setup)
    End Sub

    ''' <summary>The readers' sum: 32-bit words from pFrom to pTo - 4, plus 1, low 32 bits
    ''' (Frm_Main PrFncAddSum, FrmConfig PuFncAddSum).</summary>
    Public Function AddSum(data As Byte(), pFrom As Integer, pTo As Integer) As UInteger
        Dim s As Long = 0
        For i As Integer = pFrom To pTo - 4 Step 4
            s += BitConverter.ToUInt32(data, i)
        Next
        s += 1
        Return CUInt(s And &HFFFFFFFFL)
    End Function

    ''' <summary>Start date and time of recording r (its title is this as yyyyMMddHHmmss).</summary>
    Public Function RecordingDate(r As Integer) As DateTime
        Return FirstRecording.AddMinutes(r * MinutesBetweenRecordings)
    End Function

    ' ---------------------------------------------------------------- frames

    Private Class Frame
        Public Jpeg As Byte()
        Public Enc As Long            ' encoder time, ms from the start of the recording
        Public Stamp As DateTime
        Public G(2) As Byte
        Public FileNo As Integer
        Public Offset As Integer      ' chunk header, counted from the 'movi' fourcc (as in idx1)
        Public Entry As Integer       ' idx1 entry number in its file
    End Class

    Private ReadOnly Backgrounds As Color() = {Color.FromArgb(30, 60, 120), Color.FromArgb(30, 105, 60),
        Color.FromArgb(120, 50, 40), Color.FromArgb(90, 60, 120), Color.FromArgb(110, 95, 30)}

    Private Function MakeFrame(r As Integer, fileNo As Integer, g As Integer, total As Integer,
                               switchAt As Integer, shockAt As Integer) As Frame
        Dim fr As New Frame()
        fr.FileNo = fileNo
        fr.Enc = CLng(g) * 1000 \ FramesPerSecond
        fr.Stamp = RecordingDate(r).AddMilliseconds(fr.Enc)
        fr.G(0) = CByte(10 + (g * 7) Mod 15)
        fr.G(1) = CByte(5 + (g * 3) Mod 10)
        fr.G(2) = CByte(98 + g Mod 5)
        If g = shockAt Then fr.G(0) = 150 : fr.G(1) = 60 : fr.G(2) = 130

        Dim rec(99) As Byte
        PutI32(rec, JCM_ENCTIM, CInt(fr.Enc))
        If Not (r = 0 AndAlso g = 0) Then                 ' no GPS fix on the very first frame
            rec(JCM_GPSFLG) = 1
            PutGps(rec, JCM_GPSIDO, 35.681 + r * 0.01 + g * 0.00002, "N"c)
            PutGps(rec, JCM_GPSKEI, 139.767 + r * 0.01 + g * 0.00002, "E"c)
        End If
        rec(JCM_DIRFLG) = 1
        PutI16(rec, JCM_GPSDIR, (45 + g * 2) Mod 360)
        rec(JCM_ACSENX) = fr.G(0) : rec(JCM_ACSENX + 1) = fr.G(1) : rec(JCM_ACSENX + 2) = fr.G(2)
        PutDate(rec, JCM_RECTIM, fr.Stamp)
        rec(JCM_EXTINP) = CByte(If((g \ 5) Mod 4 = 3, 0, 1))
        rec(JCM_DSPSPD) = 1
        PutI16(rec, JCM_DSPSPD + 2, 30 + g Mod 20)
        rec(JCM_SAFCTD) = CByte(If(r = 0 AndAlso g >= total \ 2, 1, 0))
        rec(JCM_SAFCTD + 1) = CByte(If(shockAt >= 0 AndAlso g >= shockAt, 1, 0))
        rec(JCM_SAFCTD + 2) = CByte(If(switchAt >= 0 AndAlso g >= switchAt, 1, 0))

        fr.Jpeg = WithRecord(Render(r, fileNo, g, total, fr), rec)
        Return fr
    End Function

    ''' <summary>A 640x480 picture: recording, file and frame number, date and time, and a block that
    ''' moves along the bottom as the recording plays.</summary>
    Private Function Render(r As Integer, fileNo As Integer, g As Integer, total As Integer, fr As Frame) As Byte()
        Using bmp As New Bitmap(640, 480), gr As Graphics = Graphics.FromImage(bmp),
              big As New Font(FontFamily.GenericSansSerif, 44, FontStyle.Bold, GraphicsUnit.Pixel),
              small As New Font(FontFamily.GenericSansSerif, 28, FontStyle.Regular, GraphicsUnit.Pixel),
              ms As New MemoryStream()
            gr.Clear(Backgrounds(r Mod Backgrounds.Length))
            gr.DrawString("REC " & (r + 1) & "   FRAME " & g, big, Brushes.White, 30, 50)
            gr.DrawString("file " & (fileNo \ 100) & "\" & (fileNo Mod 100) & ".dat", small, Brushes.White, 30, 130)
            gr.DrawString(fr.Stamp.ToString("yyyy/MM/dd HH:mm:ss"), small, Brushes.White, 30, 180)
            gr.DrawString((fr.Enc / 1000.0).ToString("0.000") & " s", small, Brushes.White, 30, 230)
            Dim x As Integer = 20 + If(total > 1, (560 * g) \ (total - 1), 0)
            gr.FillRectangle(Brushes.White, x, 380, 40, 60)
            Dim enc As ImageCodecInfo = Array.Find(ImageCodecInfo.GetImageEncoders(), Function(c) c.MimeType = "image/jpeg")
            Using ps As New EncoderParameters(1)
                ps.Param(0) = New EncoderParameter(Imaging.Encoder.Quality, 60L)
                bmp.Save(ms, enc, ps)
            End Using
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>SOI, a JFIF APP0 (bytes 2..19), then an APP9 segment whose content starts at byte 24 and
    ''' holds the 100-byte sensor record where PrFncSearch_00dc lifts it out, then the encoder's tables and
    ''' scan. The segment is one byte longer when that keeps the JPEG size even (chunks carry no pad).</summary>
    Private Function WithRecord(jpg As Byte(), rec As Byte()) As Byte()
        Dim pos As Integer = 2
        Do While jpg(pos) = &HFF AndAlso jpg(pos + 1) >= &HE0 AndAlso jpg(pos + 1) <= &HEF
            pos += 2 + jpg(pos + 2) * 256 + jpg(pos + 3)
        Loop
        Dim rest As Integer = jpg.Length - pos
        Dim content As Integer = 512 - JCM_BASE
        If (JCM_BASE + content + rest) Mod 2 = 1 Then content += 1
        Dim out(JCM_BASE + content + rest - 1) As Byte
        Dim head As Byte() = {&HFF, &HD8, &HFF, &HE0, 0, 16, &H4A, &H46, &H49, &H46, 0, 1, 1, 0, 0, 1, 0, 1, 0, 0,
                              &HFF, &HE9, CByte((content + 2) >> 8), CByte((content + 2) And &HFF)}
        Buffer.BlockCopy(head, 0, out, 0, head.Length)
        Buffer.BlockCopy(rec, 0, out, JCM_BASE, 88)
        For i As Integer = 0 To 2
            Buffer.BlockCopy(rec, 88 + 4 * i, out, JCM_BASE + JCM_TAIL(i), 4)
        Next
        Buffer.BlockCopy(jpg, pos, out, JCM_BASE + content, rest)
        Return out
    End Function

    ' ---------------------------------------------------------------- recording file

    ''' <summary>Header, then '00dc' chunks from offset 512 (contiguous, even sizes), then idx1 at
    ''' 508 + movi size (mdlAvi PrFncSetHeader, PrSubSetMovidx, PuFncGetJpg).</summary>
    Private Function BuildRecordingFile(n As Integer, prevNo As Integer, nextNo As Integer,
                                        frames As Frame(), first As Integer, count As Integer) As Byte()
        Dim chunkBytes As Integer = 0
        Dim maxJpeg As Integer = 0
        Dim gmax(2) As Byte
        For i As Integer = first To first + count - 1
            chunkBytes += 8 + frames(i).Jpeg.Length
            maxJpeg = Math.Max(maxJpeg, frames(i).Jpeg.Length)
            For a As Integer = 0 To 2
                gmax(a) = Math.Max(gmax(a), frames(i).G(a))
            Next
        Next
        Dim buf(HDR + chunkBytes + 8 + 16 * count - 1) As Byte

        PutU32(buf, 0, VALID)
        PutI16(buf, HOF_PREVNO, prevNo)
        PutI16(buf, HOF_NEXTNO, nextNo)
        PutU32(buf, HOF_KEY, Key)
        PutI32(buf, HOF_FILENO, n)
        PutI32(buf, HOF_AVISIZ, buf.Length - 8)
        PutI32(buf, HOF_1FPUS, 1000000 \ FramesPerSecond)
        PutI32(buf, HOF_1SBMAX, maxJpeg * FramesPerSecond)
        PutI32(buf, HOF_ALLFRC, count)
        PutI32(buf, HOF_STREAM, 1)
        PutI32(buf, HOF_BUFSIZ, maxJpeg)
        PutI32(buf, HOF_MOVSIZ, 4 + chunkBytes)
        PutI32(buf, HOF_JPGSTA, HDR - MOVI_AT)
        PutI32(buf, HOF_JPGSIZ, frames(first).Jpeg.Length)
        PutDate(buf, HOF_JPGDAT, frames(first).Stamp)
        PutI64(buf, HOF_JPGSET, frames(first).Enc)
        PutI64(buf, HOF_JPGEET, frames(first + count - 1).Enc + 1000 \ FramesPerSecond)
        buf(HOF_VOICE) = 0
        buf(HOF_RECMOD) = RecordingMode
        Buffer.BlockCopy(gmax, 0, buf, HOF_GMAX, 3)
        PutU32(buf, HOF_MARK, MARKER)
        PutU32(buf, HOF_SUM, AddSum(buf, 0, HOF_SUM))

        Dim pos As Integer = HDR
        Dim idx As Integer = HDR + chunkBytes
        PutAscii(buf, idx, "idx1")
        PutI32(buf, idx + 4, 16 * count)
        For i As Integer = 0 To count - 1
            Dim fr As Frame = frames(first + i)
            fr.Offset = pos - MOVI_AT
            fr.Entry = i
            PutAscii(buf, pos, "00dc")
            PutI32(buf, pos + 4, fr.Jpeg.Length)
            Buffer.BlockCopy(fr.Jpeg, 0, buf, pos + 8, fr.Jpeg.Length)
            Dim e As Integer = idx + 8 + 16 * i
            PutAscii(buf, e, "00dc")
            PutI32(buf, e + 4, &H10)
            PutI32(buf, e + 8, fr.Offset)
            PutI32(buf, e + 12, fr.Jpeg.Length)
            pos += 8 + fr.Jpeg.Length
        Next
        Return buf
    End Function

    ' ---------------------------------------------------------------- system.sys

    ''' <summary>One entry (the first, count 1) of an event table: the event frame and a segment of
    ''' about one file's length around it (mdlAvi PrSubSetSysData_Trg, PrSubSetMovidx_Trg, PuFncGetJpg_Trg).</summary>
    Private Sub PutEvent(sys As Byte(), table As Integer, frames As Frame(), at As Integer, k As Integer)
        Dim half As Integer = Math.Max(1, k \ 2)
        Dim sel As Frame() = {frames(Math.Max(0, at - half)), frames(at), frames(Math.Min(frames.Length - 1, at + half))}
        PutI16(sys, table + EOF_CPOLD, 0)
        PutI16(sys, table + EOF_CPCNT, 1)
        Dim e As Integer = table + 0 * EOF_STRIDE
        For i As Integer = 0 To 2
            PutI16(sys, e + EOF_FNOST + 2 * i, sel(i).FileNo)
            PutI32(sys, e + EOF_FOFST + 4 * i, sel(i).Offset)
            PutI32(sys, e + EOF_IOFST + 4 * i, 16 * sel(i).Entry)
            PutI32(sys, e + EOF_JPGST + 4 * i, sel(i).Jpeg.Length)
            PutI64(sys, e + EOF_JPEST + 8 * i, sel(i).Enc)
        Next
        PutI64(sys, e + EOF_JPEST + 16, sel(2).Enc + 1000 \ FramesPerSecond)
    End Sub

    ''' <summary>Five travel records in the ring from record 998 (so it wraps to 0); record 0 has its
    ''' validity bit clear (Frm_Main PrSubWrTravelData, PrFncChkTravelPmit).</summary>
    Private Sub PutTravel(sys As Byte())
        Dim first As Integer = 998, count As Integer = 5
        PutI16(sys, TRV_START + 4, first)
        PutI16(sys, TRV_START + 6, count)
        For k As Integer = 0 To count - 1
            Dim i As Integer = (first + k) Mod 1000
            Dim rec As Integer = TRV_START + TRV_RECS + i * TRV_SIZE
            Dim onTime As DateTime = FirstRecording.Date.AddDays(k - count + 1).AddHours(8).AddMinutes(30)
            PutDate(sys, rec + 0, onTime)
            PutDate(sys, rec + 10, onTime.AddHours(9).AddMinutes(15).AddSeconds(k))
            PutI32(sys, rec + 20, 12345 * (k + 1))                 ' metres
            PutI32(sys, rec + 24, 125 * (k + 1))                   ' idling, s
            PutI32(sys, rec + 28, If(k = 3, 3725, 60 * k))        ' over speed, s
            PutI16(sys, rec + 32, k)                               ' over-speed count
            PutI16(sys, rec + 34, k + 1)                           ' safe-driving notices
            PutI16(sys, rec + 36, k Mod 2)                         ' shock triggers
            PutI16(sys, rec + 38, k Mod 3)                         ' switch triggers
            If i <> 0 Then sys(TRV_START + TRV_VALID + i \ 8) = sys(TRV_START + TRV_VALID + i \ 8) Or CByte(1 << (i Mod 8))
        Next
    End Sub

    Private Sub SealSystem(sys As Byte(), stamp As UInteger)
        For Each at As Integer In STAMP_AT
            PutU32(sys, at, stamp)
        Next
        PutU32(sys, SYS_SUM1, AddSum(sys, 0, SYS_SUM1))
        PutU32(sys, SYS_SUM2, AddSum(sys, SYS_SEC2, SYS_SUM2))
        PutU32(sys, SYS_SUM3, AddSum(sys, SYS_SEC3, SYS_SUM3))
        PutU32(sys, TRV_START + TRV_SUM, AddSum(sys, TRV_START, TRV_START + TRV_SUM))
    End Sub

    ' ---------------------------------------------------------------- setup.dat

    ''' <summary>Block 1: settings (FrmConfig DEF_UOF_*), marker and sum. Block 2: filler with the key and
    ''' the password folded in as BtnSetPass_Click does and PrFncIniChkSetupData undoes.</summary>
    Private Function BuildSetup(opt As CardOptions) As Byte()
        Dim s(1023) As Byte
        PutU32(s, 0, VALID)
        If opt.Clear Then s(UOF_PCDCLR) = &H55
        PutU32(s, 404, 1234567)        ' OILODO: metres since the oil change
        s(410) = 8                     ' CARPUL
        s(464) = 4                     ' SHKLEV: 0.4 G
        s(465) = 5                     ' VOLSET
        s(466) = 1                     ' SRECON: voice recording on
        s(467) = RecordingMode         ' RECMOD
        s(468) = 1                     ' SAFEST: alarm
        s(469) = 1                     ' SAFELV
        s(470) = 1                     ' ECOMOD: eco 1
        s(471) = 1                     ' GPSANA: on
        s(472) = 5                     ' OILCHG: 3000 km
        s(473) = 4                     ' 12TSET: April
        s(474) = 1                     ' LEDSET: on
        s(475) = 1                     ' ALLREC: on
        s(476) = 8                     ' CPULST: auto
        s(477) = 6                     ' SPDALM: 60 km/h
        PutU32(s, 504, MARKER)
        PutU32(s, 508, AddSum(s, 0, 508))

        Dim b As Integer = UOF_BLK2
        Dim rnd As New Random(CInt(Key And &H7FFFFFFFUI))
        For i As Integer = b To b + 511
            s(i) = CByte(rnd.Next(256))
        Next
        PutU32(s, b, VALID)
        PutU32(s, b + 500, Key Xor BitConverter.ToUInt32(s, b + 404) Xor BitConverter.ToUInt32(s, b + 200))
        Dim onOff As Byte = If(opt.Password Is Nothing, CByte(&HAA), CByte(&H55))
        s(b + 25) = onOff Xor s(b + 20) Xor s(b + 21)
        If opt.Password IsNot Nothing Then
            Dim d As Byte() = Array.ConvertAll(opt.Password.ToCharArray(), Function(c) CByte(AscW(c) - AscW("0"c)))
            s(b + 118) = d(0) Xor s(b + 302) Xor s(b + 21)
            s(b + 219) = d(1) Xor s(b + 22) Xor s(b + 21)
            s(b + 444) = d(2) Xor s(b + 110) Xor s(b + 21)
            s(b + 455) = d(3) Xor s(b + 234) Xor s(b + 21)
        End If
        PutU32(s, b + 504, MARKER)
        PutU32(s, b + 508, AddSum(s, b, b + 508))
        Return s
    End Function

    ' ---------------------------------------------------------------- little-endian helpers

    Private Sub PutI16(buf As Byte(), at As Integer, v As Integer)
        Buffer.BlockCopy(BitConverter.GetBytes(CShort(v)), 0, buf, at, 2)
    End Sub

    Private Sub PutI32(buf As Byte(), at As Integer, v As Integer)
        Buffer.BlockCopy(BitConverter.GetBytes(v), 0, buf, at, 4)
    End Sub

    Private Sub PutU32(buf As Byte(), at As Integer, v As UInteger)
        Buffer.BlockCopy(BitConverter.GetBytes(v), 0, buf, at, 4)
    End Sub

    Private Sub PutI64(buf As Byte(), at As Integer, v As Long)
        Buffer.BlockCopy(BitConverter.GetBytes(v), 0, buf, at, 8)
    End Sub

    Private Sub PutAscii(buf As Byte(), at As Integer, s As String)
        Encoding.ASCII.GetBytes(s, 0, s.Length, buf, at)
    End Sub

    ''' <summary>Flag 2, Int16 year, then month, day, hour, minute, second.</summary>
    Private Sub PutDate(buf As Byte(), at As Integer, d As DateTime)
        buf(at) = 2
        PutI16(buf, at + 2, d.Year)
        buf(at + 4) = CByte(d.Month) : buf(at + 5) = CByte(d.Day) : buf(at + 6) = CByte(d.Hour)
        buf(at + 7) = CByte(d.Minute) : buf(at + 8) = CByte(d.Second)
    End Sub

    ''' <summary>Degrees as read by PrFncConvGpsData: Int32 ddmm (degrees * 100 + minutes), Int32
    ''' seconds * 100, hemisphere letter 8 bytes on.</summary>
    Private Sub PutGps(buf As Byte(), at As Integer, degrees As Double, hemisphere As Char)
        Dim deg As Integer = CInt(Math.Floor(degrees))
        Dim minutes As Double = (degrees - deg) * 60
        Dim mins As Integer = CInt(Math.Floor(minutes))
        Dim sec100 As Integer = Math.Min(5999, CInt(Math.Floor((minutes - mins) * 6000)))
        PutI32(buf, at, deg * 100 + mins)
        PutI32(buf, at + 4, sec100)
        buf(at + 8) = CByte(AscW(hemisphere))
    End Sub

    Private Function IsDigits(s As String) As Boolean
        For Each c As Char In s
            If c < "0"c OrElse c > "9"c Then Return False
        Next
        Return True
    End Function

End Module

Module Program

    Function Main(args As String()) As Integer
        Dim opt As New CardOptions()
        Dim folder As String = Nothing
        Try
            Dim i As Integer = 0
            Do While i < args.Length
                Dim a As String = args(i)
                Select Case a
                    Case "--recordings" : i += 1 : opt.Recordings = Integer.Parse(args(i))
                    Case "--files-per-recording" : i += 1 : opt.FilesPerRecording = Integer.Parse(args(i))
                    Case "--frames-per-file" : i += 1 : opt.FramesPerFile = Integer.Parse(args(i))
                    Case "--password" : i += 1 : opt.Password = args(i)
                    Case "--clear" : opt.Clear = True
                    Case "--empty" : opt.Empty = True
                    Case "--broken-sum"
                        opt.BrokenSum = "sys"
                        If i + 1 < args.Length AndAlso Array.IndexOf({"sys", "system", "setup", "header", "travel"}, args(i + 1)) >= 0 Then
                            i += 1 : opt.BrokenSum = args(i)
                        End If
                    Case Else
                        If a.StartsWith("--") OrElse folder IsNot Nothing Then Throw New ArgumentException("unknown argument " & a)
                        folder = a
                End Select
                i += 1
            Loop
            If folder Is Nothing Then Throw New ArgumentException("no card folder given")
            Card.Write(folder, opt)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is IndexOutOfRangeException
            Console.Error.WriteLine("SdCard: " & ex.Message)
            Console.Error.WriteLine("usage: SdCard.exe <folder> [--recordings N] [--files-per-recording F] [--frames-per-file K]" &
                                    " [--password DDDD] [--clear] [--broken-sum [sys|system|setup|header|travel]] [--empty]")
            Return 2
        End Try
        Dim recs As Integer = If(opt.Empty, 0, opt.Recordings)
        Console.WriteLine("card written: " & Path.GetFullPath(folder))
        Console.WriteLine("  recordings " & recs & " x " & opt.FilesPerRecording & " files x " & opt.FramesPerFile &
                          " frames at " & Card.FramesPerSecond & " fps; key " & Card.Key.ToString("X8") &
                          "; password " & If(opt.Password, "off") & If(opt.Clear, "; data-clear request", "") &
                          If(opt.BrokenSum IsNot Nothing, "; broken sum: " & opt.BrokenSum, ""))
        Return 0
    End Function

End Module
