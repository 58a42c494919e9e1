Imports iSafeView

''' <summary>Start, card search, room check, card checks, password.</summary>
<Collection("ui")>
Public Class StartTests

    Private Shared Function SetupBytes(ui As Ui) As Byte()
        Return File.ReadAllBytes(ui.Card & "setup.dat")
    End Function

    Private Shared Sub WaitMenu(ui As Ui)
        ' intfrmMainStatus reading 0 is taken as the menu being up; 60 s allows for start-up on
        ' the card.
        ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
    End Sub

    <Fact>
    Public Sub Start_OpensWindowMakesTempFoldersAndOpeningPageThenFindsCard()
        Using ui As New Ui()
            WaitMenu(ui)
            Dim app As String = mdlFileCtrl.PuFncAppPath()
            Assert.Equal("iSafe Viewer  Ver.1.00", ui.Run(Function() ui.Main.Text))
            ' And on Booleans evaluates both sides, so each folder must exist.
            Assert.True(Directory.Exists(app & "ApTemp") And Directory.Exists(app & "SdTemp"))
            Assert.True(File.Exists(app & "ApTemp/isfv_op.png"))
            Assert.Contains("isfv_op.png", File.ReadAllText(app & "ApTemp/isfv_op.html"))
            ' The browser shows the opening page from ApTemp, which refers to the png copied
            ' beside it.
            Assert.Equal(app & "ApTemp/isfv_op.html", ui.Run(Function() ui.Main.WebBrowser1.Url.LocalPath))
            ' The program found the card at ui.Card, the folder that Ui passed in through
            ' SDCARD_ROOT.
            Assert.Equal(ui.Card, mdlAvi.Sys.strRootDir)
        End Using
    End Sub

    <Fact>
    Public Sub NoCard_OkSearchesAgain_CancelClosesWithoutAsking()
        ' noCard writes no card and clears SDCARD_ROOT. The first OK searches again and fails;
        ' Cancel ends the program.
        Using ui As New Ui(noCard:=True)
            Ui.Answer("SDカードが見つかりません", DialogResult.OK)
            Ui.Answer("SDカードが見つかりません", DialogResult.Cancel)
            Assert.True(ui.Ended(), "the program did not close")
            ' No further box appears within 2 s after the Cancel.
            Assert.Null(Ui.OpenBox(2))
        End Using
    End Sub

    <Fact>
    Public Sub CardNotSmallerThanFreeSpace_ShowsRoomMessageAndCloses()
        ' A card on the program's own drive: its capacity is at least that drive's free space.
        Using ui As New Ui(under:=Path.GetTempPath())
            ' Answer returns the box text, so the size unit in it can be checked.
            Dim text As String = Ui.Answer("空き容量が十分ではありません", DialogResult.OK)
            Assert.Contains("MB", text)
            Assert.True(ui.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub BrokenSystemFiles_ShowNotShutDownProperlyAndClose()
        ' A card written with a broken sum in its system files. After OK, the program ends.
        Using ui As New Ui(New SdCard.CardOptions With {.BrokenSum = "sys"})
            Ui.Answer("正常に終了処理されていない", DialogResult.OK)
            Assert.True(ui.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub DataClearRequest_ShowsItsOwnMessageAndCloses()
        Using ui As New Ui(New SdCard.CardOptions With {.Clear = True})
            Ui.Answer("録画データクリアまたは、出荷状態設定を検出しました", DialogResult.OK)
            Assert.True(ui.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub EmptyCard_SaysNoDataAndShowsMenuWithSettingsOnly()
        ' On an empty card, the menu still offers Btn_Config, with Pnl_Menu at 0, no thumbnail and
        ' BtnMkData hidden.
        Using ui As New Ui(New SdCard.CardOptions With {.Empty = True})
            Ui.Answer("再生するデータがありません", DialogResult.OK)
            WaitMenu(ui)
            ui.Run(Sub()
                       Assert.True(ui.Main.Btn_Config.Visible)
                       Assert.Equal(0, ui.Main.Pnl_Menu.Left)
                       Assert.Null(ui.Main.PictureBox1.Image)
                       Assert.False(ui.Main.BtnMkData.Visible)
                   End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Password_WrongDigitsClearTheBoxes_RightDigitsGoOn()
        Using ui As New Ui(New SdCard.CardOptions With {.Password = "1234"})
            Dim frm As FrmID = Ui.OpenForm(Of FrmID)()
            Assert.NotNull(frm)
            ' FrmID masks each digit with "*".
            Assert.Equal("*"c, frm.Invoke(Function() frm.TextBox1.PasswordChar))
            Ui.EnterPassword(frm, "12a4")                                  ' pasted text: OK waits for digits
            ' The boxes keep the 1 and the 4. The incomplete entry is not counted as a failure.
            Assert.Equal("14", frm.Invoke(Function() frm.TextBox1.Text & frm.TextBox4.Text))
            Assert.Equal(0, mdlAvi.intPWNGCnt)
            Ui.EnterPassword(frm, "1243")
            ' A wrong complete entry clears the boxes and raises intPWNGCnt to 1.
            Assert.Equal("", frm.Invoke(Function() frm.TextBox1.Text & frm.TextBox4.Text))
            Assert.Equal(1, mdlAvi.intPWNGCnt)
            Ui.EnterPassword(frm, "1234")
            WaitMenu(ui)
            ' The right digits set blnPwInOK, and the menu gets its thumbnail.
            Assert.True(mdlAvi.SetUp_PW.blnPwInOK)
            Assert.NotNull(ui.Run(Function() ui.Main.PictureBox1.Image))
        End Using
    End Sub

    <Fact>
    Public Sub Password_TenthFailureErasesDataAndPassword()
        Using ui As New Ui(New SdCard.CardOptions With {.Password = "1234"})
            Dim frm As FrmID = Ui.OpenForm(Of FrmID)()
            ' Nine wrong entries return through Invoke, since they show no box.
            For i As Integer = 1 To 9
                Ui.EnterPassword(frm, "0000")
            Next
            Assert.Equal(9, mdlAvi.intPWNGCnt)
            ' The tenth goes through BeginInvoke because it opens the first of three boxes,
            ' answered in order.
            frm.BeginInvoke(Sub() Ui.EnterPassword(frm, "0000"))
            Ui.Answer("録画したデータを消去し、パスワードを解除しますか", DialogResult.Yes)
            Ui.Answer("パスワードクリア設定を保存しますか", DialogResult.Yes)
            Ui.Answer("書き込みが終了しました", DialogResult.OK)
            ui.WaitFor(Function() Not ui.Main.Btn_Config.Visible AndAlso ui.Main.Pnl_Menu.Left = 0, 30, "the controls set for exit")
            Dim setup() As Byte = SetupBytes(ui)
            Assert.Equal(&H55, setup(4))
            Assert.Equal(&H55, setup(6))
            ' After the erase, bytes 4 and 6 read &H55, intPWNGCnt is -1, and no further box
            ' appears within 2 s.
            Assert.Equal(-1, mdlAvi.intPWNGCnt)
            Assert.Null(Ui.OpenBox(2))
        End Using
    End Sub

    <Fact>
    Public Sub Password_CancelStopsWithControlsSetForExit()
        Using ui As New Ui(New SdCard.CardOptions With {.Password = "1234"})
            Dim frm As FrmID = Ui.OpenForm(Of FrmID)()
            ' BeginInvoke: Cancel leads to a modal box.
            frm.BeginInvoke(Sub() frm.Btn_Cancel.PerformClick())
            Ui.Answer("パスワード入力に失敗しました", DialogResult.OK)
            ui.Run(Sub()
                       Assert.False(ui.Main.Btn_Config.Visible)
                       Assert.False(ui.Main.RadioButton1.Visible)
                       Assert.Equal(0, ui.Main.Pnl_Menu.Left)
                       Assert.Null(ui.Main.PictureBox1.Image)
                   End Sub)
            ' The controls are set for exit, but the program keeps running for at least a second.
            Assert.False(ui.Ended(1))
        End Using
    End Sub

End Class
