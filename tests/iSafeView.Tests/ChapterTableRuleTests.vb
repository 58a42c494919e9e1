Imports iSafeView

''' <summary>The chapter and event tables of system.sys (mdlAvi.PuSubReadSystemFile) and the event
''' thumbnail (mdlAvi.PuFncGetJpg_Trg).</summary>
<Collection("ui")>
Public Class ChapterTableRuleTests

    <Fact>
    Public Sub AllData_ChapterPerRecordingSkippingUnplayableAndShort()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 4, .FilesPerRecording = 2, .FramesPerFile = 1})
            c.Patch("system.sys", Sub(b)
                                      b(508) = CByte(b(508) And Not 1)   ' file 0 not in use: chapter 0 starts at file 1
                                      b(24) = 2                          ' chapter 1 not playable
                                      RuleCard.PutI16(b, 110 + 2 * 4, 4) ' chapter 2: one file (4) of 9 frames
                                      RuleCard.PutI16(b, 110 + 3 * 4, 6) ' chapter 3: one file (6) of 10 frames
                                  End Sub)
            For Each fr As Integer() In {New Integer() {4, 9}, New Integer() {6, 10}}
                Dim n As Integer = fr(0), frames As Integer = fr(1)
                c.Patch(c.Rec(n), Sub(b) b(72) = CByte(frames))
            Next

            mdlAvi.PuSubReadSystemFile(0)
            With mdlAvi.Sys
                Assert.Equal(7, .intMaxFileNo)
                Assert.Equal(4, .intCountChapter)
                Assert.Equal({"1-1", "6-6"}, .structFileNo.Select(Function(x) x.intStartNo & "-" & x.intEndNo).ToArray())
                Assert.Equal(2, .strAllTitle.Length)
                Assert.Equal(-1L, .structEncTime(1).lngStartEnc)    ' times still to be read from the files
                Assert.Equal(-1L, .structEncTime(1).lngEndEnc)
                Assert.Null(.structOfsAdr)                         ' not an event table
            End With
        End Using
    End Sub

    <Fact>
    Public Sub SwitchAndShockTables_EntriesRingAndThumbnail()
        Using c As New RuleCard()     ' 3 recordings of 2 files of 10 frames: switch in 1, shock in 2
            ' {table id, table start, last slot of its ring, frame numbers of start/event/end in the recording, first file}
            For Each t As Integer() In {New Integer() {1, 1024, 9, 1, 6, 11, 2}, New Integer() {2, 2560, 29, 8, 13, 18, 4}}
                Dim id As Integer = t(0), at As Integer = t(1), slot As Integer = t(2)
                Dim g As Integer() = {t(3), t(4), t(5)}
                Dim fno As Integer() = g.Select(Function(x) t(6) + x \ 10).ToArray()
                Dim idx As Integer()() = g.Select(Function(x, i) RuleCard.Index(File.ReadAllBytes(c.Rec(fno(i))), 84)(x Mod 10)).ToArray()
                Dim expect = Sub(i As Integer)
                                 With mdlAvi.Sys
                                     Assert.Equal(fno, {.structFileNo(i).intStartNo, .structFileNo(i).intEvtNo, .structFileNo(i).intEndNo})
                                     Assert.Equal(idx.Select(Function(x) x(0)), {.structOfsAdr(i).intStartNo, .structOfsAdr(i).intEvtNo, .structOfsAdr(i).intEndNo})
                                     Assert.Equal(g.Select(Function(x) 16 * (x Mod 10)), {.structIdxAdr(i).intStartNo, .structIdxAdr(i).intEvtNo, .structIdxAdr(i).intEndNo})
                                     Assert.Equal(idx.Select(Function(x) x(1)), {.structJpgSiz(i).intStartNo, .structJpgSiz(i).intEvtNo, .structJpgSiz(i).intEndNo})
                                     With .structEncTime(i)
                                         Assert.Equal({200L * g(0), 200L * g(1), 200L * g(2) + 200}, {.lngStartEnc, .lngEvntEnc, .lngEndEnc})
                                         Assert.Equal({200L * (g(2) + 1 - g(0)), 200L * (g(1) - g(0))}, {.lngDevTim, .lngEDevTim})
                                     End With
                                 End With
                             End Sub
                mdlAvi.PuSubReadSystemFile(id)
                Assert.Equal({0, 1}, {mdlAvi.Sys.intMaxFileNo, mdlAvi.Sys.intCountChapter})
                expect(0)

                If id = 1 Then   ' the thumbnail: the event frame, titled with its own date
                    Dim title As String = mdlAvi.PuFncGetJpg_Trg(c.Rec(fno(1)), 0)
                    Assert.Equal(SdCard.Card.RecordingDate(1).AddMilliseconds(200 * g(1)).ToString("yyyyMMddHHmmss"), title)
                    Dim jpg As Byte() = RuleCard.Jpeg(File.ReadAllBytes(c.Rec(fno(1))), idx(1)(0))
                    Assert.Equal(jpg, File.ReadAllBytes(c.App & "ApTemp/" & title & ".jpg").Take(jpg.Length))
                End If

                ' entries 112 bytes apart in a ring of 10 (switch) or 30 (shock): the last slot, then slot 0
                c.Patch("system.sys", Sub(b)
                                          Buffer.BlockCopy(b, at + 78, b, at + 112 * slot + 78, 144 - 78)
                                          RuleCard.PutI16(b, at + 4, CShort(slot))
                                          RuleCard.PutI16(b, at + 6, 2)
                                      End Sub)
                mdlAvi.PuSubReadSystemFile(id)
                Assert.Equal(2, mdlAvi.Sys.intCountChapter)
                expect(0)
                expect(1)
            Next
        End Using
    End Sub

End Class
