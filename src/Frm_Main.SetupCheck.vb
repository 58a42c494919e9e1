' Reads setup.dat from the root directory, validates its two 512-byte blocks with a flag bit, a
' fixed marker and a word sum, and rebuilds a key and four password digits into SetUp_PW.
' PrFncIniChkSetupData does the reading and checking and calls PrFncAddSum once per block. It also
' sets the shared flag intAllDataClear and either checks or fills the caller's key, depending on
' intAllDataZero.
Option Strict Off
Option Explicit On 

Imports System.IO

Imports iSafeView.mdlAvi

Partial Public Class Frm_Main
    Inherits System.Windows.Forms.Form

    '**********************************************************************
    '   Private Member
    '**********************************************************************

    Public Structure MainDspData
        Public blnG_X As Boolean
        Public blnG_Y As Boolean
        Public blnG_Z As Boolean
        Public blnG_C As Boolean
    End Structure

    '**********************************************************************
    '*   Name     : PrFncIniChkSetupData
    '*   機能名称 : setup.dat の読込・チェック
    '*   引数     : pKey(In/Out)  記録データのキー
    '*   戻り値   : True = 正常（パスワード設定を SetUp_PW に読込済）
    '**********************************************************************
    Private Function PrFncIniChkSetupData(pID As Integer, ByRef pKey As UInt32) As Boolean
        Dim uintWork As UInt32
        Dim bytData() As Byte
        Dim bytwork As Byte

        PrFncIniChkSetupData = False
        ' Reset on every call, so it is 1 only when this read finds the value 85 at byte 4.
        intAllDataClear = 0

        Try
            ' Any read failure returns False.
            bytData = File.ReadAllBytes(Sys.strRootDir & "setup.dat")
        Catch ex As Exception
            Exit Function
        End Try

        ' The file must hold at least 1024 bytes, two 512-byte blocks each checked by bit 7 of its
        ' first word, the marker at offset 504 and the sum at offset 508. A shorter file returns
        ' False here.
        If bytData.Length < 1024 Then Exit Function
        If (BitConverter.ToUInt32(bytData, 0) And 128) <> 128 Then
            GoTo ExitFunc
        End If

        ' A nonzero byte 16 ends the check at once and returns False.
        If bytData(16) <> 0 Then
            GoTo ExitFunc
        ElseIf bytData(4) = 85 Then
            ' This branch skips every block check, and the result stays False.
            intAllDataClear = 1
        Else
            uintWork = &H11223344
            If uintWork <> BitConverter.ToUInt32(bytData, 504) Then
                GoTo ErrExitFunc
            End If
            ' The sum covers words 0 to 504, so the marker itself is included.
            uintWork = PrFncAddSum(bytData, 0, 508)
            If uintWork <> BitConverter.ToUInt32(bytData, 508) Then
                GoTo ErrExitFunc
            End If

            If (BitConverter.ToUInt32(bytData, 512) And 128) <> 128 Then
                GoTo ErrExitFunc
            End If

            uintWork = &H11223344
            If uintWork <> BitConverter.ToUInt32(bytData, 1016) Then
                GoTo ErrExitFunc
            End If
            uintWork = PrFncAddSum(bytData, 512, 1020)
            If uintWork <> BitConverter.ToUInt32(bytData, 1020) Then
                GoTo ErrExitFunc
            End If

            ' The key is the XOR of the words at 1012, 916 and 712. When intAllDataZero is 0, a
            ' key that differs from the caller's returns False; otherwise the key is written back
            ' through pKey.
            uintWork = BitConverter.ToUInt32(bytData, 1012)
            uintWork = uintWork Xor BitConverter.ToUInt32(bytData, 916)
            uintWork = uintWork Xor BitConverter.ToUInt32(bytData, 712)
            If intAllDataZero = 0 Then
                If pKey <> uintWork Then
                    GoTo ExitFunc
                End If
            Else
                pKey = uintWork
            End If

            SetUp_PW.PassKey = uintWork
            bytwork = bytData(537)
            bytwork = bytwork Xor bytData(532)
            ' Byte 533 is XORed into the on/off flag and into each password digit below.
            SetUp_PW.PWOnOff = bytwork Xor bytData(533)

            'sj@PassWord@1
            bytwork = bytData(630)
            bytwork = bytwork Xor bytData(814)
            bytwork = bytwork Xor bytData(533)
            ' Masking with &HF keeps each digit in 0 to 15. For example, 0x3A Xor 0x05 Xor 0x10 =
            ' 0x2F, which masks to 15.
            SetUp_PW.PWord01 = bytwork And &HF

            'sj@PassWord@2
            bytwork = bytData(731)
            bytwork = bytwork Xor bytData(534)
            bytwork = bytwork Xor bytData(533)
            SetUp_PW.PWord02 = bytwork And &HF

            'sj@PassWord@3
            bytwork = bytData(956)
            bytwork = bytwork Xor bytData(622)
            bytwork = bytwork Xor bytData(533)
            SetUp_PW.PWord03 = bytwork And &HF

            'sj@PassWord@4
            bytwork = bytData(967)
            bytwork = bytwork Xor bytData(746)
            bytwork = bytwork Xor bytData(533)
            SetUp_PW.PWord04 = bytwork And &HF

            ' This is the only place that returns True, and it is reached only after every check
            ' above has passed.
            PrFncIniChkSetupData = True

            bytData = Nothing
        End If

' Both labels share one exit, so any jump here returns the False set at the start.
ErrExitFunc:
ExitFunc:
    End Function

    '**********************************************************************
    '*   機能名称 : 特定範囲のバイトの加算値を取得する
    '*   引数     : bytData(In)  バイトデータイメージ
    '*              pFrom(In)    起点
    '*              pTo(In)      終点
    '*   戻り値   : 加算値
    '**********************************************************************
    Private Function PrFncAddSum(bytData() As Byte, pFrom As Integer, pTo As Integer) As UInt32
        Dim i As Integer
        Dim wkdat As Int64
        Dim bytwork() As Byte

        wkdat = 0
        ' Adds the 32-bit words at pFrom, pFrom+4, … up to pTo-4. With 0 and 508 that is 127
        ' words. The Int64 total cannot overflow for a 1024-byte file.
        For i = pFrom To pTo - 4 Step 4
            wkdat += BitConverter.ToUInt32(bytData, i)
        Next i

        wkdat += 1
        bytwork = BitConverter.GetBytes(wkdat)
        ' Keeps the first four bytes of the 8-byte total, which on little-endian platforms are the
        ' low 32 bits. A sum of 0xFFFFFFFF plus 1 gives 0x1_0000_0000, the added 1 makes
        ' 0x1_0000_0001, and the result is 1.
        PrFncAddSum = BitConverter.ToUInt32(bytwork, 0)
    End Function
End Class
