Imports iSafeView

''' <summary>setup.dat written by the settings form (FrmConfig.PrFncWriteSetupData, _DeskTop,
''' PuFncAddSum) and read back by the card check (Frm_Main.PrFncIniChkSetupData).</summary>
<Collection("ui")>
Public Class SetupWriteRuleTests

    ''' <summary>setup.dat's two blocks, the first with a changed setting, both with their sums cleared.</summary>
    Private Shared Function Blocks(c As RuleCard, volume As Byte) As Byte()()
        ' Splits the 1024-byte file at 512 into the two blocks that PrFncWriteSetupData takes. The
        ' sum fields are cleared so that passing proves the writer computed them.
        Dim s As Byte() = c.Read("setup.dat")
        Dim b As Byte()() = {s.Take(512).ToArray(), s.Skip(512).ToArray()}
        b(0)(465) = volume
        ' Clears bytes 508 to 511, the first block's sum.
        Array.Clear(b(0), 508, 4)
        Array.Clear(b(1), 508, 4)
        Return b
    End Function

    ''' <summary>Asserts that the card's setup.dat holds the volume, both sums, and passes the card check
    ''' with the password 1234.</summary>
    Private Shared Sub AssertPasses(c As RuleCard, volume As Byte)
        Dim s As Byte() = c.Read("setup.dat")
        Assert.Equal(1024, s.Length)
        Assert.Equal(volume, s(465))
        ' The first sum covers offsets 0 to 507 and is stored at 508; the second covers 512 to
        ' 1019 and is stored at 1020, the file's last four bytes.
        Assert.Equal(SdCard.Card.AddSum(s, 0, 508), BitConverter.ToUInt32(s, 508))
        Assert.Equal(SdCard.Card.AddSum(s, 512, 1020), BitConverter.ToUInt32(s, 1020))
        ' A new SetUp_PW first, so the values checked below can only come from this check's read
        ' of the file.
        mdlAvi.SetUp_PW = New mdlAvi.SetUp()
        Assert.True(CBool(RuleCard.Invoke(RuleCard.Bare(Of Frm_Main)(), "PrFncIniChkSetupData", 0, SdCard.Card.Key)))
        With mdlAvi.SetUp_PW
            ' The card was made with password 1234, so the check must yield the flag &H55 and the
            ' digits 1, 2, 3, 4.
            Assert.Equal({&H55, 1, 2, 3, 4}, {CInt(.PWOnOff), .PWord01, .PWord02, .PWord03, .PWord04})
        End With
    End Sub

    <Fact>
    Public Sub WriteSetupData_SumsEachBlockOrFailsWithoutTheFile()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 1, .FramesPerFile = 1, .Password = "1234"})
            Dim cfg As FrmConfig = RuleCard.Bare(Of FrmConfig)()
            Dim b As Byte()() = Blocks(c, 7)
            Assert.True(CBool(RuleCard.Invoke(cfg, "PrFncWriteSetupData", b(0), b(1))))
            AssertPasses(c, 7)
            ' A successful write leaves setup.dat read-only.
            Assert.True(File.GetAttributes(c.Root & "setup.dat").HasFlag(FileAttributes.ReadOnly))
            ' The second write shows that the read-only attribute does not block a later write.
            b = Blocks(c, 3)                                         ' again, over the read-only file
            Assert.True(CBool(RuleCard.Invoke(cfg, "PrFncWriteSetupData", b(0), b(1))))
            AssertPasses(c, 3)

            File.Delete(c.Root & "setup.dat")                       ' card gone: False, nothing written
            ' With the file deleted, the write returns False and creates nothing.
            Assert.False(CBool(RuleCard.Invoke(cfg, "PrFncWriteSetupData", b(0), b(1))))
            Assert.False(File.Exists(c.Root & "setup.dat"))
        End Using
    End Sub

    <Fact>
    Public Sub WriteSetupDataDeskTop_WritesACopyTheCardAccepts()
        Dim desk As String = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        Assert.False(String.IsNullOrEmpty(desk))
        ' made records whether the test created the desktop folder. saved keeps any setup.dat
        ' already there, and the Finally puts it back.
        Dim made As Boolean = Not Directory.Exists(desk)
        Directory.CreateDirectory(desk)
        Dim target As String = Path.Combine(desk, "setup.dat")
        Dim saved As Byte() = If(File.Exists(target), File.ReadAllBytes(target), Nothing)
        Try
            Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 1, .FramesPerFile = 1, .Password = "1234"})
                Dim cfg As FrmConfig = RuleCard.Bare(Of FrmConfig)()
                Dim b As Byte()() = Blocks(c, 6)
                ' The desktop writer is given a second block that is already summed, while the
                ' first stays cleared. AssertPasses still requires both sums.
                RuleCard.Seal(b(1), 0, 508)                              ' the caller has summed the second block
                ' With the card's file deleted, the check can pass only on the desktop copy copied
                ' in.
                File.Delete(c.Root & "setup.dat")
                Assert.True(CBool(RuleCard.Invoke(cfg, "PrFncWriteSetupData_DeskTop", b(0), b(1))))
                File.Copy(target, c.Root & "setup.dat")
                AssertPasses(c, 6)
            End Using
        Finally
            ' Attributes are reset before the delete, then any saved file and the folder state are
            ' restored.
            If File.Exists(target) Then File.SetAttributes(target, FileAttributes.Normal) : File.Delete(target)
            If saved IsNot Nothing Then File.WriteAllBytes(target, saved)
            If made Then Directory.Delete(desk)
        End Try
    End Sub

End Class
