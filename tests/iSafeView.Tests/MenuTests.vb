Imports iSafeView

''' <summary>The recording list and its categories.</summary>
<Collection("ui")>
Public Class MenuTests

    ''' <summary>
    ''' Collects the captions of the six thumbnail labels in slot order, Label1 first, so a test can
    ''' compare a whole page of the list with one assertion.
    ''' </summary>
    Private Shared Function LabelTexts(ui As Ui) As String()
        Return ui.Run(Function() {ui.Main.Label1, ui.Main.Label2, ui.Main.Label3, ui.Main.Label4, ui.Main.Label5, ui.Main.Label6}.Select(Function(l) l.Text).ToArray())
    End Function

    <Fact>
    Public Sub List_ShowsSixThumbnailsNewestFirst_ScrollBarAndWheelPage()
        ' Eight recordings are more than one page of six, so the scroll bar is shown and the wheel
        ' has a second page to reach.
        Using ui As New Ui(New SdCard.CardOptions With {.Recordings = 8})
            ' The form's status field reads 0 once the menu is up; the labels are read only after
            ' that.
            ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
            Dim labels() As String = LabelTexts(ui)
            ' Newest first: each label is 15 minutes older than the one before it.
            Assert.Equal({"2024/06/01  10:45:00", "2024/06/01  10:30:00", "2024/06/01  10:15:00",
                          "2024/06/01  10:00:00", "2024/06/01  09:45:00", "2024/06/01  09:30:00"}, labels)
            ' Building the list leaves the newest recording's thumbnail in ApTemp, named by the
            ' same timestamp digits as its label.
            Assert.True(File.Exists(mdlFileCtrl.PuFncAppPath() & "ApTemp/20240601104500.jpg"))
            Assert.Equal(New Size(640, 480), ui.Run(Function() ui.Main.PictureBox1.Image.Size))
            Assert.True(ui.Run(Function() ui.Main.VScrBar.Visible))

            ' The wheel pages by 6, held at Maximum - 5: 8 recordings give pages starting at 0 and 2.
            Dim wheel = Sub(delta As Integer) ui.Calls("Frm_Main_MouseWheel", ui.Main, New MouseEventArgs(MouseButtons.None, 0, 0, 0, delta))
            wheel(-120)
            ' A page of 6 from 0 would pass the held limit, so one notch down stops at 2: the
            ' first label is then the third-newest recording and the sixth is the oldest.
            Assert.Equal(2, ui.Run(Function() ui.Main.VScrBar.Value))
            labels = LabelTexts(ui)
            Assert.Equal("2024/06/01  10:15:00", labels(0))
            Assert.Equal("2024/06/01  09:00:00", labels(5))
            ' One notch up returns to the first page, newest recording first again.
            wheel(120)
            Assert.Equal("2024/06/01  10:45:00", LabelTexts(ui)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Categories_ReloadTheListFromTheirTables()
        Using ui As New Ui()
            ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
            ' The second category holds a single recording, so only the first label has text and
            ' only the first picture box gets an image.
            ui.Run(Sub() ui.Main.RadioButton2.PerformClick())
            Assert.Equal({"2024/06/01  09:15:01", "", "", "", "", ""}, LabelTexts(ui))
            ' The forward button carries a different image while this category is listed, and it
            ' gets Forw_ch.png back once the first category is chosen again.
            Assert.Equal("Forw_ch30.png", ui.Run(Function() ui.Main.Btn_Fore.ImageKey))
            Assert.NotNull(ui.Run(Function() ui.Main.PictureBox1.Image))
            Assert.Null(ui.Run(Function() ui.Main.PictureBox2.Image))

            ui.Run(Sub() ui.Main.RadioButton3.PerformClick())
            Assert.Equal({"2024/06/01  09:30:02", "", "", "", "", ""}, LabelTexts(ui))

            ' Choosing the first category reloads the full list: the third label lies 30 minutes
            ' before the first.
            ui.Run(Sub() ui.Main.RadioButton1.PerformClick())
            Assert.Equal("2024/06/01  09:30:00", LabelTexts(ui)(0))
            Assert.Equal("2024/06/01  09:00:00", LabelTexts(ui)(2))
            Assert.Equal("Forw_ch.png", ui.Run(Function() ui.Main.Btn_Fore.ImageKey))
        End Using
    End Sub

End Class
