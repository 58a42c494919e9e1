Imports iSafeView

''' <summary>The thumbnail's title (mdlAvi.PuFncGetJpg) and its date label (Frm_Main.PrFncGetDate).</summary>
<Collection("ui")>
Public Class TitleRuleTests

    <Fact>
    Public Sub GetJpg_TitleFromHeaderDateOrCountedAndItsLabel()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 2, .FilesPerRecording = 1, .FramesPerFile = 2})
            Dim f As Frm_Main = RuleCard.Bare(Of Frm_Main)()
            ' Calls PrFncGetDate by reflection on a form that was never shown.
            Dim label = Function(s As String) CStr(RuleCard.Invoke(f, "PrFncGetDate", s))
            Dim rec As Byte() = File.ReadAllBytes(c.Rec(1))
            ' The title is taken from the recording header's date; its label adds separators and
            ' two spaces between the date and the time.
            Dim title As String = mdlAvi.PuFncGetJpg(c.Rec(1))
            Assert.Equal("20240601091500", title)
            Dim jpg As Byte() = RuleCard.Jpeg(rec, RuleCard.Index(rec, 84)(0)(0))   ' the first frame
            ' The ApTemp jpg begins with the first frame's JPEG bytes.
            Assert.Equal(jpg, File.ReadAllBytes(c.App & "ApTemp/" & title & ".jpg").Take(jpg.Length))
            Assert.Equal("2024/06/01  09:15:00", label(title))

            ' no date (flag at 112 not 2): "00000000000000", counted up past the names already in ApTemp
            c.Patch(c.Rec(0), Sub(b) b(112) = 0)
            Assert.Equal("00000000000000", mdlAvi.PuFncGetJpg(c.Rec(0)))
            ' A second call counts up to ...01 because ...00.jpg now exists in ApTemp.
            Assert.Equal("00000000000001", mdlAvi.PuFncGetJpg(c.Rec(0)))
            Assert.True(File.Exists(c.App & "ApTemp/00000000000000.jpg"))
            Assert.Equal("----/--/--/--/--/--", label("00000000000000"))
            ' A 13-digit title gets question marks in place of every digit.
            Assert.Equal("????/??/??  ??:??:??", label("2024060109150"))
        End Using
    End Sub

End Class
