Imports iSafeView

''' <summary>The sensor panel's strings from a segment's .dat records (mdlAvi.PuSubGetJpgComment,
''' PrSubSetJpgComm_Data) and the GPS conversion (PrFncConvGpsData).</summary>
<Collection("ui")>
Public Class SensorRuleTests

    ''' <summary>A 100-byte record; a valid one has every flag set, an invalid one none.</summary>
    Private Shared Function Record(enc As Integer, valid As Boolean) As Byte()
        Dim r(99) As Byte
        Dim put = Sub(at As Integer, v As Integer) BitConverter.GetBytes(v).CopyTo(r, at)
        put(8, enc)
        r(88) = 1                                                          ' brake off (bit 0 set)
        If valid Then
            r(24) = 1 : put(28, 3540) : put(32, 5316) : r(36) = AscW("N"c)    ' 35 deg 40 min 53.16 s N
            put(40, 13946) : put(44, 1234) : r(48) = AscW("E"c)              ' 139 deg 46 min 12.34 s E
            r(64) = 1 : put(68, 45)                                          ' direction
            r(72) = 24 : r(73) = 5 : r(74) = 101                             ' G * 100
            r(76) = 2 : put(78, 2024) : r(80) = 6 : r(81) = 1 : r(82) = 9 : r(83) = 15 : r(84) = 7
            r(88) = 0                                                        ' brake on
            r(92) = 1 : put(94, 42)                                          ' km/h
            r(96) = 1 : r(97) = 2 : r(98) = 3                                ' safe-driving, shock, switch counts
        End If
        Return r
    End Function

    <Fact>
    Public Sub JpgComment_TwoSamplesASecondAndTheirStrings()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 1, .FramesPerFile = 1})
            Dim path As String = c.App & "SdTemp/s.dat"
            File.WriteAllBytes(path, Enumerable.Range(0, 20).SelectMany(Function(i) Record(200 * i, i <> 2)).ToArray())
            mdlAvi.Sys.intMaxFileNo = 1
            mdlAvi.Sys.MkAvi = New mdlAvi.DatData With {.intFramerate = 5, .dblFramerate = 5, .intRecMode = 1 + 4}
            mdlAvi.JpgComm = New mdlAvi.JpgComment(0) {}
            mdlAvi.PuSubGetJpgComment(path)

            ' 4 s of records at 5 fps: records 0, 2, 5, 7, 10, 12, 15, 17, then the last one repeated
            Assert.Equal({" 0.000", " 0.400", " 1.000", " 1.400", " 2.000", " 2.400", " 3.000", " 3.400",
                          " 3.400", " 3.400", " 3.400", " 3.400", " 3.400"}, mdlAvi.JpgComm.Select(Function(j) j.strTime))
            With mdlAvi.JpgComm(0)
                Assert.Equal("2024/06/01  09:15:07", .strDate)
                Assert.Equal("緯度: N  35.40.5316", .strGpsido)
                Assert.Equal("経度: E 139.46.1234", .strGpskei)
                Assert.Equal({"35.681433", "139.770094"}, {.strGpsido_G, .strGpskei_G})
                Assert.Equal({"前後(X): 0.24 G", "左右(Y): 0.05 G", "上下(Z): 1.01 G"}, {.strSenX, .strSenY, .strSenZ})
                Assert.Equal({24, 5, 101, 104}, {.intSenX_G, .intSenY_G, .intSenZ_G, .intSenC_G})
                Assert.Equal("　進行方向: 45 度", .strAtti)
                Assert.Equal("   42 km/h ", .strSpeed)
                Assert.Equal(1, .intBrkOnOff)
                Assert.Equal({1, 2, 3}, {.intSfEvCnt, .intShckCnt, .intSwEvCnt})
                Assert.Equal("NORMAL / Voice", .strRecMode)
            End With
            With mdlAvi.JpgComm(1)                     ' record 2: no date, GPS, direction or speed
                Assert.Equal("----/--/--/ --:--:--", .strDate)
                Assert.Equal({"緯度: 0.00.0000", "経度: 0.00.0000"}, {.strGpsido, .strGpskei})
                Assert.Equal({"0.000000", "0.000000"}, {.strGpsido_G, .strGpskei_G})
                Assert.Equal({" --- 度", " --- km/h"}, {.strAtti, .strSpeed})
                Assert.Equal(0, .intBrkOnOff)
            End With

            ' recording mode: low two bits LONG / NORMAL / FINE, bit 2 voice
            For Each m As Object() In {New Object() {0, "LONG / No Voice"}, New Object() {2, "FINE / No Voice"}, New Object() {7, "FINE / Voice"}}
                mdlAvi.Sys.MkAvi.intRecMode = CInt(m(0))
                RuleCard.InModule("PrSubSetJpgComm_Data", 0, Record(0, True), 0)
                Assert.Equal(CStr(m(1)), mdlAvi.JpgComm(0).strRecMode)
            Next
        End Using
    End Sub

End Class
