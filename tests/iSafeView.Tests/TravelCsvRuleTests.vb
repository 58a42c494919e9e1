Imports System.Text
Imports System.Threading
Imports iSafeView

''' <summary>The travel records as CSV (Frm_Main PrFncMkCsvTravel, PrSubWrTravelData, PrFncChkTravelPmit).</summary>
<Collection("ui")>
Public Class TravelCsvRuleTests

    Private Const Header As String = "ACC On時刻,ACC Off時刻,走行距離(Km),アイドリング時間,速度超過時間,速度超過回数,安全運転報知回数,衝撃トリガ回数,SWトリガ回数"
    Private Const T As Integer = 6656            ' travel block; records of 56 bytes from T + 8, ring of 1000

    ' The card's five records, from record 998 (SdCard PutTravel); record 0 is marked invalid.
    Private Shared ReadOnly Rows As String() = {
        "2024/05/28  08:30:00,2024/05/28  17:45:00,12.345,00:02:05,00:00:00,0,1,0,0",
        "2024/05/29  08:30:00,2024/05/29  17:45:01,24.690,00:04:10,00:01:00,1,2,1,1",
        "2024/05/30  08:30:00,,,,,,,,",
        "2024/05/31  08:30:00,2024/05/31  17:45:03,49.380,00:08:20,1:02:05,3,4,1,0",
        "2024/06/01  08:30:00,2024/06/01  17:45:04,61.725,00:10:25,00:04:00,4,5,0,1"}

    Private Shared Function Lines(path As String) As String()
        Dim text As String = File.ReadAllText(path, Encoding.GetEncoding("shift_jis"))
        Assert.EndsWith(vbCrLf, text)
        Return text.Substring(0, text.Length - 2).Split({vbCrLf}, StringSplitOptions.None)
    End Function

    Private Shared Sub Count(b As Byte(), n As Byte)
        b(T + 6) = n
        RuleCard.SealTravel(b)
    End Sub

    ''' <summary>PrFncMkCsvTravel on a thread of its own, so that a message box (the travel data
    ''' judged broken) fails the test instead of waiting for ever.</summary>
    Private Shared Function Make(f As Frm_Main, csv As String) As Boolean
        Dim result As Boolean, err As Exception = Nothing
        Dim worker As New Thread(Sub()
                                     Try
                                         result = CBool(RuleCard.Invoke(f, "PrFncMkCsvTravel", csv))
                                     Catch ex As Exception
                                         err = ex
                                     End Try
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
        If Not worker.Join(20000) Then Assert.True(False, "message box: " & Ui.Answer("", DialogResult.OK))
        If err IsNot Nothing Then Throw err
        Return result
    End Function

    <Fact>
    Public Sub Csv_RingFromFirstRecordCountRowsAndBackup()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 1, .FramesPerFile = 1})
            Dim f As Frm_Main = RuleCard.Bare(Of Frm_Main)()
            Dim csv As String = c.App & "travel.csv"
            Dim run = Function() Make(f, csv)
            Assert.True(run())
            Assert.Equal({Header}.Concat(Rows), Lines(csv))             ' 998, 999, wraps to 0 (invalid), 1, 2

            ' the count decides the rows; a date without flag 2 has no time; 0 records write no file
            Dim sys As Byte() = c.Read("system.sys")
            c.Patch("system.sys", Sub(b)
                                      b(T + 6) = 2
                                      b(T + 8 + 998 * 56) = 0         ' record 998: ON time
                                      b(T + 18 + 999 * 56) = 1        ' record 999: OFF time
                                      RuleCard.PutI16(b, T + 28 + 999 * 56, 7005)   ' record 999: 7005 m
                                      RuleCard.SealTravel(b)
                                  End Sub)
            Assert.True(run())
            Assert.Equal({Header, Rows(0).Replace("2024/05/28  08:30:00", "時刻情報がありません"),
                          Rows(1).Replace("2024/05/29  17:45:01", "時刻情報がありません").Replace("24.690", "7.005")}, Lines(csv))
            File.Delete(csv)
            c.Patch("system.sys", Sub(b) Count(b, 0))
            Assert.True(run())
            Assert.False(File.Exists(csv))

            ' system.sys's travel sum broken: backup.sys's block (here one record) is written
            c.Write("system.sys", sys)
            c.Patch("system.sys", Sub(b) b(T + 56316) = b(T + 56316) Xor CByte(1))
            c.Patch("backup.sys", Sub(b) Count(b, 1))
            Assert.True(run())
            Assert.Equal({Header, Rows(0)}, Lines(csv))
            ' (both broken shows a message box: left to PlaybackTests' CSV export test)
        End Using
    End Sub

End Class
