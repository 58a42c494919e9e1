Imports iSafeView

''' <summary>The settings dialog and its other page; the window and its end.</summary>
<Collection("ui")>
Public Class SettingsTests

    ''' <summary>
    ''' Waits up to 60 s for intfrmMainStatus to read 0, taken as the menu being up, clicks
    ''' Btn_Config, and returns the FrmConfig once Ui.OpenForm finds it loaded, shown and active;
    ''' every test here opens the dialog through this.
    ''' </summary>
    Private Shared Function OpenSettings(ui As Ui) As FrmConfig
        ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
        ' BeginInvoke, not Invoke: the click opens FrmConfig modally, and Invoke would not return
        ' until the dialog closed.
        ui.Main.BeginInvoke(Sub() ui.Main.Btn_Config.PerformClick())
        Dim cfg As FrmConfig = Ui.OpenForm(Of FrmConfig)()
        ' Ui.OpenForm gives Nothing after its 30-second wait, so a dialog that never opens fails
        ' here and not later in a caller.
        Assert.NotNull(cfg)
        Return cfg
    End Function

    ''' <summary>The current-value column (現設定値).</summary>
    Private Shared Function CurrentValues(cfg As FrmConfig) As Label()
        ' The seven labels in page order; the other pages reuse them, so their checks take only
        ' the first three or four.
        Return {cfg.lblSet01, cfg.lblSet02, cfg.lblSet03, cfg.lblSet04, cfg.lblSet05, cfg.lblSet06, cfg.lblSet07}
    End Function

    Private Shared Function Texts(cfg As FrmConfig) As String()
        ' The labels belong to the UI thread, so their texts are read through the dialog's Invoke;
        ' the result comes back as Object and is cast to String().
        Return CType(cfg.Invoke(Function() CurrentValues(cfg).Select(Function(l) l.Text).ToArray()), String())
    End Function

    ''' <summary>Whether the label draws its text: Mono's draws nothing when it is shorter than a line.</summary>
    Private Shared Function DrawsText(l As Label) As Boolean
        ' Renders the label into a bitmap of its own size and takes the top-left pixel as the
        ' background; any pixel that differs counts as drawn text. For a 10×3 label, i runs 0..29,
        ' giving x = i Mod 10 and y = i \ 10.
        Using image As New Bitmap(l.Width, l.Height)
            l.DrawToBitmap(image, New Rectangle(Point.Empty, l.Size))
            Dim back As Integer = image.GetPixel(0, 0).ToArgb()
            Return Enumerable.Range(0, l.Width * l.Height).Any(Function(i) image.GetPixel(i Mod l.Width, i \ l.Width).ToArgb() <> back)
        End Using
    End Function

    ''' <summary>Whether the label draws its text whole: not cut by its own width or its form's edge.</summary>
    Private Shared Function ShowsWhole(l As Label) As Boolean
        ' DrawsText goes first, so a blank label fails even when it fits. Example: Left 100 with
        ' PreferredWidth 80 passes only if both Right and the parent's client width are at least
        ' 180.
        Return DrawsText(l) AndAlso l.Left + l.PreferredWidth <= Math.Min(l.Right, l.Parent.ClientSize.Width)
    End Function

    Private Shared Function Setup(ui As Ui) As Byte()
        ' ui.Card already ends in "/", as Ui's constructor builds it, so the file name is appended
        ' directly.
        Return File.ReadAllBytes(ui.Card & "setup.dat")
    End Function

    ''' <summary>setup.dat's password byte as PrFncIniChkSetupData decodes it.</summary>
    Private Shared Function PasswordOnOff(setup() As Byte) As Byte
        ' XORs the byte at 537 with those at 532 and 533; the tests compare the result with &H55
        ' and &HAA. An array of 537 bytes or fewer throws.
        Return setup(537) Xor setup(532) Xor setup(533)
    End Function

    ''' <summary>
    ''' Checks the first page against a default card and that its labels are drawn whole, toggles
    ''' butSet01, visits two other pages, then closes with Yes and checks the bytes written to
    ''' setup.dat.
    ''' </summary>
    <Fact>
    Public Sub SettingsPages_ShowCardValues_CloseWritesTheChosenOnes()
        Using ui As New Ui()
            Dim cfg As FrmConfig = OpenSettings(ui)
            ' These are the values the default SdCard.CardOptions card makes the dialog show.
            Assert.Equal({"ON", "0.4 G", "ノーマル", "ON", "5", "オート", "ON"}, Texts(cfg))
            Assert.True(CBool(cfg.Invoke(Function() CurrentValues(cfg).All(AddressOf ShowsWhole))), "the current values are not drawn whole")
            Assert.Equal("ON", cfg.Invoke(Function() cfg.butSet01.Text))
            ' A single click flips the button from ON to OFF. This is the change that the close at
            ' the end is expected to write.
            cfg.Invoke(Sub() cfg.butSet01.PerformClick())
            Assert.Equal("OFF", cfg.Invoke(Function() cfg.butSet01.Text))

            ' RadioButton2's page uses only the first three labels, so only they are compared and
            ' checked for cutting.
            cfg.Invoke(Sub() cfg.RadioButton2.PerformClick())
            Assert.Equal({"3000km", "1234", " 4月"}, Texts(cfg).Take(3).ToArray())
            Assert.True(CBool(cfg.Invoke(Function() CurrentValues(cfg).Take(3).All(AddressOf ShowsWhole))), "the maintenance page is cut")
            cfg.Invoke(Sub() cfg.RadioButton3.PerformClick())
            Assert.Equal({"アラーム", "ON", " 60km/h", "エコ 1"}, Texts(cfg).Take(4).ToArray())
            ' On RadioButton3's page, lblComment must also be drawn whole, next to the first four
            ' labels.
            Assert.True(CBool(cfg.Invoke(Function() CurrentValues(cfg).Take(4).Append(cfg.lblComment).All(AddressOf ShowsWhole))), "the drive-support page is cut")

            ' BeginInvoke, because the close raises a confirmation box that Ui.Answer must answer
            ' from this thread.
            cfg.BeginInvoke(Sub() cfg.Btn_Close.PerformClick())
            ' The boxes come one after the other: the change prompt and then the write's
            ' completion box. Answer takes the newest box, so the order matters.
            Ui.Answer("設定を変更しますか", DialogResult.Yes)
            Ui.Answer("書き込みが終了しました", DialogResult.OK)
            ' The file is read only after the completion box has been answered, so the write has
            ' ended.
            Dim s() As Byte = Setup(ui)
            Assert.Equal(0, s(475))
            Assert.Equal(&H55, s(5))
            Assert.Equal(6, s(477))
            ' Runs the program's own card check over the new file with SdCard.Card.Key; True means
            ' the program accepts what it wrote.
            Assert.True(CBool(ui.Calls("PrFncIniChkSetupData", 0, SdCard.Card.Key)))
        End Using
    End Sub

    ''' <summary>
    ''' Three rounds on the fourth page: set 5678, turn the password off, then set 4321 while the
    ''' card's setup.dat is removed, so the settings go to the desktop copy.
    ''' </summary>
    <Fact>
    Public Sub OtherPage_SetsThePasswordAndTurnsItOff()
        Using ui As New Ui()
            Dim cfg As FrmConfig = OpenSettings(ui)
            cfg.Invoke(Sub() cfg.RadioButton4.PerformClick())
            ' BeginInvoke: BtnSetPass opens FrmID modally.
            cfg.BeginInvoke(Sub() cfg.BtnSetPass.PerformClick())
            Dim id As FrmID = Ui.OpenForm(Of FrmID)()
            ' Opened from settings, FrmID shows BtnOnOff, which the second round clicks.
            Assert.True(CBool(id.Invoke(Function() id.BtnOnOff.Visible)))
            Ui.EnterPassword(id, "5678")
            Ui.Answer("パスワード設定を変更しますか", DialogResult.Yes)
            Ui.Answer("書込みが終了しました", DialogResult.OK)
            Assert.True(CBool(ui.Calls("PrFncIniChkSetupData", 0, SdCard.Card.Key)))
            ' The card check above reloads mdlAvi.SetUp_PW from the file. The flag must read &H55
            ' and the digits must be the numbers 5 to 8, not characters.
            Assert.Equal({&H55, 5, 6, 7, 8}, {mdlAvi.SetUp_PW.PWOnOff, mdlAvi.SetUp_PW.PWord01, mdlAvi.SetUp_PW.PWord02, mdlAvi.SetUp_PW.PWord03, mdlAvi.SetUp_PW.PWord04}.Select(Function(b) CInt(b)))

            cfg = OpenSettings(ui)
            cfg.Invoke(Sub() cfg.RadioButton4.PerformClick())
            cfg.BeginInvoke(Sub() cfg.BtnSetPass.PerformClick())
            id = Ui.OpenForm(Of FrmID)()
            ' BtnOnOff replaces the typed digits and leads to the same two boxes.
            id.BeginInvoke(Sub() id.BtnOnOff.PerformClick())
            Ui.Answer("パスワード設定を変更しますか", DialogResult.Yes)
            Ui.Answer("書込みが終了しました", DialogResult.OK)
            ' The flag is read straight from the file. The card check after it reloads SetUp_PW.
            Assert.Equal(&HAA, PasswordOnOff(Setup(ui)))
            Assert.True(CBool(ui.Calls("PrFncIniChkSetupData", 0, SdCard.Card.Key)))

            ' setup.dat gone from the card: the desktop copy holds the settings, the new password and its flag
            cfg = OpenSettings(ui)
            cfg.Invoke(Sub() cfg.RadioButton4.PerformClick())
            cfg.BeginInvoke(Sub() cfg.BtnSetPass.PerformClick())
            id = Ui.OpenForm(Of FrmID)()
            Ui.EnterPassword(id, "4321")
            ' The confirm box must be open before the file is deleted, so the deletion falls
            ' between FrmID's OK and the Yes that starts the write.
            Assert.NotNull(Ui.OpenBox())
            File.Delete(ui.Card & "setup.dat")
            Ui.Answer("パスワード設定を変更しますか", DialogResult.Yes)
            ' With the card's file gone, the program writes the desktop copy and reports it in
            ' this box.
            Ui.Answer("デスクトップに設定したデータ", DialogResult.OK)
            Dim desk As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "setup.dat")
            ' Copies the desktop file onto the card so the check can read it; its attributes are
            ' reset to Normal before the delete.
            File.Copy(desk, ui.Card & "setup.dat")
            File.SetAttributes(desk, FileAttributes.Normal) : File.Delete(desk)
            ' Checked on the copy before the card check reloads SetUp_PW from it.
            Assert.Equal(&H55, Setup(ui)(6))
            Assert.True(CBool(ui.Calls("PrFncIniChkSetupData", 0, SdCard.Card.Key)))
            Assert.Equal({4, 3, 2, 1}, {mdlAvi.SetUp_PW.PWord01, mdlAvi.SetUp_PW.PWord02, mdlAvi.SetUp_PW.PWord03, mdlAvi.SetUp_PW.PWord04}.Select(Function(b) CInt(b)))
        End Using
    End Sub

    <Fact>
    Public Sub OtherPage_EraseAndFactoryResetWriteTheirRequests()
        ' With a password on the card, FrmID appears at start. Entering 1234 lets the menu come
        ' up, which OpenSettings waits for.
        Using ui As New Ui(New SdCard.CardOptions With {.Password = "1234"})
            Dim id As FrmID = Ui.OpenForm(Of FrmID)()
            Ui.EnterPassword(id, "1234")
            Dim cfg As FrmConfig = OpenSettings(ui)
            cfg.Invoke(Sub() cfg.RadioButton4.PerformClick())
            cfg.BeginInvoke(Sub() cfg.BtnSetDataClr.PerformClick())
            Ui.Answer("録画したデータを消去しますか", DialogResult.Yes)
            Ui.Answer("書き込みが終了しました", DialogResult.OK)
            Dim s() As Byte = Setup(ui)
            ' Erasing writes &H55 at offset 4 and zeros at offsets 5 to 7. The password byte still
            ' decodes to &H55.
            Assert.Equal({&H55, 0, 0, 0}, s.Skip(4).Take(4).Select(Function(b) CInt(b)))
            Assert.Equal(&H55, PasswordOnOff(s))
            ' Waits up to 10 s for the main form to hide Btn_Config and drop the thumbnail, as it
            ' does before exit.
            ui.WaitFor(Function() Not ui.Main.Btn_Config.Visible AndAlso ui.Main.PictureBox1.Image Is Nothing, 10, "the controls set for exit")
        End Using
        ' A fresh program on a fresh default card. Disposing the first Ui closed its form and
        ' deleted its card folder.
        Using ui As New Ui()
            Dim cfg As FrmConfig = OpenSettings(ui)
            cfg.Invoke(Sub() cfg.RadioButton4.PerformClick())
            cfg.BeginInvoke(Sub() cfg.BtnSetInit.PerformClick())
            Ui.Answer("工場出荷時の状態に戻しますか", DialogResult.Yes)
            Ui.Answer("書き込みが終了しました", DialogResult.OK)
            Dim s() As Byte = Setup(ui)
            ' Unlike the erase, the factory reset sets all four bytes at offsets 4 to 7 to &H55.
            Assert.Equal({&H55, &H55, &H55, &H55}, s.Skip(4).Take(4).Select(Function(b) CInt(b)))
            ' The reset's expected defaults: fourteen bytes from offset 464, and an Int32 of zero
            ' at offset 404 as read by BitConverter.
            Assert.Equal({4, 5, 1, 1, 0, 1, 0, 0, 0, 0, 0, 1, 8, 0}, s.Skip(464).Take(14).Select(Function(b) CInt(b)))
            Assert.Equal(0, BitConverter.ToInt32(s, 404))
            ' The reset leaves the password byte decoded as &HAA, the value that switching the
            ' password off writes.
            Assert.Equal(&HAA, PasswordOnOff(s))
        End Using
    End Sub

    ''' <summary>
    ''' Maximises or restores the window as the program sees it: no window manager here maximises a
    ''' window of fixed size, so the state Mono holds for it is set and the program's Resize runs.
    ''' </summary>
    Private Shared Sub WindowState(ui As Ui, state As FormWindowState)
        ' On the UI thread, gets Mono's internal Hwnd object for the main form's handle through
        ' reflection and sets its cached_window_state field. It then calls Frm_Main_Resize
        ' directly, so the layout code sees the new state without a real resize.
        ui.Run(Sub()
                   Dim hwndType As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.Hwnd")
                   Dim hwnd As Object = hwndType.GetMethod("ObjectFromHandle").Invoke(Nothing, {ui.Main.Handle})
                   hwndType.GetField("cached_window_state", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(hwnd, state)
                   ' The handler is called by name, with ui.Main as sender and EventArgs.Empty, as
                   ' the Resize event would call it.
                   ui.Calls("Frm_Main_Resize", ui.Main, EventArgs.Empty)
               End Sub)
    End Sub

    <Fact>
    Public Sub Window_MaximiseRestoreRelay_EscAsksBeforeClosing_CloseCleansUpAndEjects()
        ' Collects trace output. The listener is added only for the final close, so output from
        ' earlier steps is not checked.
        Dim traced As New IO.StringWriter()
        Dim listener As New TextWriterTraceListener(traced)
        Using ui As New Ui()
            ui.WaitFor(Function() CInt(ui.Field("intfrmMainStatus")) = 0, 60, "the menu")
            ' PictureBox1 is fetched on the UI thread and passed as the sender, as a real click
            ' would pass it.
            ui.Calls("PictBoxs_Click", ui.Run(Function() ui.Main.PictureBox1), EventArgs.Empty)
            ui.WaitFor(Function() ui.Main.SBLbl_Status.Text = "再生中", 60, "playing")
            WindowState(ui, FormWindowState.Maximized)
            ui.Run(Sub()
                       ' Maximised: Pnl_View covers the form's full width and its height less 76,
                       ' and the side panel, graph and browser are hidden.
                       Assert.Equal(New Rectangle(0, 0, ui.Main.Width, ui.Main.Height - 76), ui.Main.Pnl_View.Bounds)
                       ' Or on Booleans evaluates every operand, so any one visible control fails
                       ' the check.
                       Assert.False(ui.Main.PnlDsp.Visible Or ui.Main.PicGraph.Visible Or ui.Main.WebBrowser1.Visible)
                   End Sub)
            WindowState(ui, FormWindowState.Normal)
            ui.Run(Sub()
                       ' Restored: Pnl_View is back to 640×480 at (12, 6), and all three side
                       ' controls show again.
                       Assert.Equal(New Rectangle(12, 6, 640, 480), ui.Main.Pnl_View.Bounds)
                       Assert.True(ui.Main.PnlDsp.Visible And ui.Main.PicGraph.Visible And ui.Main.WebBrowser1.Visible)
                   End Sub)
            ' A status colour that is no longer red, together with Btn_Menu's image back to
            ' Menu.png, is taken as the end of the conversion. Only then is the menu button
            ' clicked.
            ui.WaitFor(Function() ui.Main.SBLbl_Status.ForeColor <> Color.Red AndAlso ui.Main.Btn_Menu.ImageKey = "Menu.png", 30, "the conversion")
            ui.Run(Sub() ui.Main.Btn_Menu.PerformClick())

            ' The app path is read while the program runs, so that the temp folders can be checked
            ' after it has ended.
            Dim app As String = mdlFileCtrl.PuFncAppPath()
            ui.Calls("Frm_Main_KeyPress", ui.Main, New KeyPressEventArgs("あ"c))       ' a kana typed: nothing happens
            ' Esc goes through BeginInvoke because its handler shows a modal box that Invoke would
            ' wait on.
            Dim esc = Sub() ui.Main.BeginInvoke(Sub() ui.Calls("Frm_Main_KeyPress", ui.Main, New KeyPressEventArgs(ChrW(27))))
            esc()
            Ui.Answer("本アプリを終了します。", DialogResult.No)
            ' After No, Ended(1) waits just one second to see that the form stays open.
            Assert.False(ui.Ended(1))
            Trace.Listeners.Add(listener)
            esc()
            Ui.Answer("本アプリを終了します。", DialogResult.Yes)
            ' After Yes, Ended waits up to 30 s for Main to be disposed.
            Assert.True(ui.Ended())
            ' Removed once the form has ended, so trace output from later tests does not reach
            ' this writer.
            Trace.Listeners.Remove(listener)
            Assert.False(Directory.Exists(app & "ApTemp") Or Directory.Exists(app & "SdTemp"))
            ' The check is case-sensitive: only the lower-case word fails it.
            Assert.DoesNotContain("error", traced.ToString())
        End Using
    End Sub

End Class
