Imports iSafeView

''' <summary>Conversion of a recording into AVI segments as BgWorker1_DoWork runs it
''' (mdlAvi.PuSubMkAvi_ini, PuSubMkAvi, PuSubReadSubData), and of an event clip.</summary>
<Collection("ui")>
Public Class ConversionRuleTests

    Private Shared Function I32(b As Byte(), at As Integer) As Integer
        Return BitConverter.ToInt32(b, at)
    End Function

    ''' <summary>Checks a written segment against the frames it should hold (their encoder times, 200 ms
    ''' apart from firstFrame) and returns its idx1: RIFF and movi sizes, every idx1 entry on a '00dc'
    ''' chunk of its size, the frames in order, and the .dat record of each frame lifted from its JPEG.</summary>
    Private Shared Function CheckSegment(path As String, firstFrame As Integer, frames As Integer) As Integer()()
        Dim avi As Byte() = File.ReadAllBytes(path & ".avi")
        Assert.Equal(avi.Length - 8, I32(avi, 4))
        Assert.Equal("movi", Text.Encoding.ASCII.GetString(avi, 508, 4))
        Dim idx As Integer()() = RuleCard.Index(avi, 504)            ' idx1 right after the movi list
        Assert.Equal(frames, idx.Length)
        Dim dat As Byte() = File.ReadAllBytes(path & ".dat")
        Assert.Equal(100 * frames, dat.Length)
        For j As Integer = 0 To frames - 1
            Assert.Equal("00dc", Text.Encoding.ASCII.GetString(avi, 508 + idx(j)(0), 4))
            Assert.Equal(idx(j)(1), I32(avi, 508 + idx(j)(0) + 4))
            Dim jpg As Byte() = RuleCard.Jpeg(avi, idx(j)(0))
            Assert.Equal(200 * (firstFrame + j), I32(jpg, 24 + 8))
            Dim rec As IEnumerable(Of Byte) = jpg.Skip(24).Take(88)
            For Each tail As Integer In {&H124, &H140, &H180}
                rec = rec.Concat(jpg.Skip(24 + tail).Take(4))
            Next
            Assert.Equal(rec, dat.Skip(100 * j).Take(100))
        Next
        Return idx
    End Function

    <Fact>
    Public Sub Recording_TwoSegmentsHeaderIndexSensorDataAndBas()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 10, .FramesPerFile = 3})
            ' file 9 was left without an end time (the last file is then 8), and file 0 starts at 400 ms
            c.Patch(c.Rec(9), Sub(b) Array.Clear(b, 152, 8))
            c.Patch(c.Rec(0), Sub(b) RuleCard.PutI16(b, 144, 400))
            Dim hdr As Byte()() = Enumerable.Range(0, 10).Select(Function(n) File.ReadAllBytes(c.Rec(n)).Take(512).ToArray()).ToArray()

            RuleCard.ResetConversion()
            mdlAvi.PuSubReadSystemFile(0)
            mdlAvi.Sys.strAllTitle(0) = "T"
            mdlAvi.Sys.MkAvi.intArrayNo = 0
            mdlAvi.PuSubMkAvi_ini(0)
            With mdlAvi.Sys.MkAvi
                Assert.Equal({0, 8, 0}, {.intNextNo, .intEndNo, .intSaveNo})
                Assert.Equal(9L * 200 * 3 - 400, .lngDevTime)                 ' end of file 8 - start of file 0
                Assert.Equal(.lngDevTime, mdlAvi.Sys.structEncTime(0).lngDevTim)
                Assert.Equal(1, .intOverWrite)                                ' the start was overwritten
            End With

            ' segments of 8 files: 0..7, then 8 (the last)
            For seg As Integer = 0 To 1
                mdlAvi.PuSubMkAvi(0)
                Assert.Equal(seg, mdlAvi.Sys.intMkComp(0))
                Dim files As Byte()() = hdr.Skip(8 * seg).Take(If(seg = 0, 8, 1)).ToArray()
                Dim path As String = c.App & "SdTemp/T/T_" & seg
                CheckSegment(path, 24 * seg, 3 * files.Length)
                Dim avi As Byte() = File.ReadAllBytes(path & ".avi")
                Assert.Equal({3 * files.Length, 3 * files.Length}, {I32(avi, 48), I32(avi, 140)})   ' total frames
                Assert.Equal({200000, 200000}, {I32(avi, 32), I32(avi, 128)})                     ' us per frame
                Dim buf As Integer = files.Max(Function(h) I32(h, 80))
                Assert.Equal({buf, buf}, {I32(avi, 60), I32(avi, 144)})                           ' largest buffer

                ' .bas: recording mode, G maxima of the segment's files, overwrite flag, frame rate
                mdlAvi.Sys.MkAvi.intRecMode = 99
                mdlAvi.Sys.MkAvi.intOverWrite = 99
                mdlAvi.Sys.MkAvi.dblFramerate = 0
                mdlAvi.HdGraph_OUT = New mdlAvi.GraphData()
                mdlAvi.PuSubReadSubData(path & ".bas")
                Assert.Equal({CInt(SdCard.Card.RecordingMode), 1}, {mdlAvi.Sys.MkAvi.intRecMode, mdlAvi.Sys.MkAvi.intOverWrite})
                Assert.Equal(5.0, mdlAvi.Sys.MkAvi.dblFramerate)
                Assert.Equal(Enumerable.Range(208, 3).Select(Function(a) files.Max(Function(h) CInt(h(a)))),
                             {mdlAvi.HdGraph_OUT.intGMax_X, mdlAvi.HdGraph_OUT.intGMax_Y, mdlAvi.HdGraph_OUT.intGMax_Z})
                mdlAvi.Sys.MkAvi.intSaveNo += 1           ' as the worker does between segments
            Next
            Assert.Equal(1, mdlAvi.Sys.intMkSaveNo(0))
        End Using
    End Sub

    <Fact>
    Public Sub EventClip_FromStartFrameToEndFrameAcrossFiles()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 2, .FilesPerRecording = 2, .FramesPerFile = 10})
            RuleCard.ResetConversion()
            mdlAvi.PuSubReadSystemFile(1)          ' switch event in recording 1: frames 1..11, files 2 and 3
            mdlAvi.Sys.strAllTitle(0) = "E"
            mdlAvi.Sys.MkAvi.intArrayNo = 0
            mdlAvi.PuSubMkAvi_ini(0)
            Assert.Equal({2, 3}, {mdlAvi.Sys.MkAvi.intNextNo, mdlAvi.Sys.MkAvi.intEndNo})
            mdlAvi.PuSubMkAvi(0)
            Assert.Equal(1, mdlAvi.Sys.intMkComp(0))
            CheckSegment(c.App & "SdTemp/E/E_0", 1, 11)
        End Using
    End Sub

End Class
