Imports iSafeView

''' <summary>Frm_Main's card checks: system.sys/backup.sys, recording headers, setup.dat.</summary>
<Collection("ui")>
Public Class CardCheckRuleTests

    ''' <summary>
    ''' Writes the same UInt32 at 48, 1036 and 6132. The tests treat these as the stamp's three
    ''' copies, so a changed stamp stays consistent and only the intended check can fail.
    ''' </summary>
    Private Shared Sub Stamp(b As Byte(), v As UInteger)
        For Each at As Integer In {48, 1036, 6132}
            RuleCard.PutU32(b, at, v)
        Next
    End Sub

    ''' <summary>Sets bytes: offset, value, offset, value, ...</summary>
    Private Shared Sub Poke(b As Byte(), ParamArray pairs() As Integer)
        ' Walks the values two at a time, so an odd count makes pairs(i + 1) run past the end.
        ' CByte narrows each value, which must therefore lie in 0..255.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            b(pairs(i)) = CByte(pairs(i + 1))
        Next
    End Sub

    ''' <summary>A copy of <paramref name="orig"/>, changed, all sums sealed again, then the byte at
    ''' breakAt (if any) flipped.</summary>
    Private Shared Function Altered(orig As Byte(), change As Action(Of Byte()), seal As Action(Of Byte()), Optional breakAt As Integer = -1) As Byte()
        ' The copy keeps the card's bytes unchanged, so one read can serve as the base for many
        ' variants.
        Dim b As Byte() = CType(orig.Clone(), Byte())
        If change IsNot Nothing Then change(b)
        ' Sealing after the change keeps every sum valid, so a variant is refused only because of
        ' the field that was altered.
        seal(b)
        ' The flip comes after sealing, so the byte at breakAt no longer agrees with its sum.
        ' Pointing breakAt at a sum position corrupts the sum itself.
        If breakAt >= 0 Then b(breakAt) = b(breakAt) Xor CByte(1)
        Return b
    End Function

    <Fact>
    Public Sub ChkSystemFile_ReturnsStampOrMinusOneForEachSection()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 1, .FramesPerFile = 1})
            Dim f As Frm_Main = RuleCard.Bare(Of Frm_Main)()
            Dim orig As Byte() = c.Read("system.sys")
            ' Each variant goes to x.sys, leaving system.sys intact for the direct calls below.
            Dim check = Function(change As Action(Of Byte()), breakAt As Integer) As Long
                            c.Write("x.sys", Altered(orig, change, AddressOf RuleCard.SealSystem, breakAt))
                            Return CLng(RuleCard.Invoke(f, "PrFncChkSystemFile", "x.sys"))
                        End Function
            Assert.Equal(CLng(SdCard.Card.SystemStamp), CLng(RuleCard.Invoke(f, "PrFncChkSystemFile", "system.sys")))
            ' The card writes backup.sys with a stamp one lower than system.sys, and the function
            ' returns that stamp as it is.
            Assert.Equal(CLng(SdCard.Card.SystemStamp - 1UI), CLng(RuleCard.Invoke(f, "PrFncChkSystemFile", "backup.sys")))
            ' &HFFFFFFF0 comes back as 4294967280, not as a negative number, so the stamp is read
            ' unsigned and widened to Long.
            Assert.Equal(&HFFFFFFF0L, check(Sub(b) Stamp(b, &HFFFFFFF0UI), -1))      ' the stamp, unsigned
            ' Only the first word changes here, so the result is the card's own stamp, 2.
            Assert.Equal(2L, check(Sub(b) RuleCard.PutU32(b, 0, 0), -1))            ' a zero first word passes
            For Each first As Integer In {0, 1024, 2560}                            ' bit &H80 of each first word
                ' Writing &H7F clears bit &H80 in the first word of the section at 0, 1024 or
                ' 2560, and any one of them is refused.
                Assert.Equal(-1L, check(Sub(b) RuleCard.PutU32(b, first, &H7FUI), -1))
            Next
            For Each sumAt As Integer In {1020, 2556, 6140}                         ' each section's sum
                Assert.Equal(-1L, check(Nothing, sumAt))
            Next
            For Each at As Integer In {1036, 6132}                                  ' the stamp repeated
                Assert.Equal(-1L, check(Sub(b) RuleCard.PutU32(b, at, 3), -1))
            Next
            ' The sums are resealed here, so one flipped bit in the marker alone causes the
            ' refusal.
            Assert.Equal(-1L, check(Sub(b) b(6136) = b(6136) Xor CByte(1), -1))     ' marker &H11223344
        End Using
    End Sub

    <Fact>
    Public Sub IniChkSystem_PicksNewerValidFileAndChecksEveryHeader()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 2, .FilesPerRecording = 2, .FramesPerFile = 1})
            Dim f As Frm_Main = RuleCard.Bare(Of Frm_Main)()
            Dim sys As Byte() = c.Read("system.sys"), bak As Byte() = c.Read("backup.sys")
            ' -1 when refused, else the file picked (0 system.sys, 1 backup.sys)
            Dim pick = Function(s As Byte(), k As Byte()) As Integer
                           c.Write("system.sys", s)
                           c.Write("backup.sys", k)
                           ' 5 is neither 0 nor 1, so a returned 0 or 1 shows that the function
                           ' set intSystemFileNo itself.
                           mdlAvi.intSystemFileNo = 5
                           ' The arguments go in as an array so the second element, which the
                           ' function fills with the key, can be read back.
                           Dim args As Object() = {0, 0UI}
                           If Not CBool(RuleCard.Invoke(f, "PrFncIniChkSystem", args)) Then Return -1
                           Assert.Equal(SdCard.Card.Key, CUInt(args(1)))
                           Return mdlAvi.intSystemFileNo
                       End Function
            Dim seal As Action(Of Byte()) = AddressOf RuleCard.SealSystem
            Assert.Equal(0, pick(sys, bak))
            ' Raising backup.sys's stamp from 1 to 2 makes it equal to system.sys's, and the tie
            ' goes to system.sys.
            Assert.Equal(0, pick(sys, Altered(bak, Sub(b) Stamp(b, 2), seal)))           ' tie: system.sys
            Assert.Equal(1, pick(sys, Altered(bak, Sub(b) Stamp(b, 3), seal)))           ' backup.sys newer
            ' The flipped sum at 1020 breaks system.sys's first section, so the valid backup.sys
            ' is picked even though its stamp is lower.
            Assert.Equal(1, pick(Altered(sys, Nothing, seal, 1020), bak))                ' system.sys broken
            Assert.Equal(-1, pick(Altered(sys, Nothing, seal, 1020), Altered(bak, Nothing, seal, 2556)))

            ' every header 0..count: bit &H80, its own number, marker, sum, the key of file 0
            Dim last As String = c.Rec(3)
            ' With 2 recordings of 2 files each there are headers 0..3, so c.Rec(3) is the last
            ' one.
            Dim hdr As Byte() = File.ReadAllBytes(last)
            ' A header is one sealed block, with bytes 0..507 summed into 508.
            Dim sealHdr As Action(Of Byte()) = Sub(b) RuleCard.Seal(b, 0, 508)
            ' Each variant breaks one header rule and is written over file 3 in turn. Any one of
            ' them makes the whole check refuse both files.
            For Each broken As Byte() In {Altered(hdr, Sub(b) RuleCard.PutU32(b, 0, 0), sealHdr),
                                          Altered(hdr, Sub(b) b(56) = 2, sealHdr),
                                          Altered(hdr, Sub(b) b(504) = b(504) Xor CByte(1), sealHdr),
                                          Altered(hdr, Nothing, sealHdr, 508),
                                          Altered(hdr, Sub(b) b(24) = b(24) Xor CByte(1), sealHdr)}
                File.WriteAllBytes(last, broken)
                Assert.Equal(-1, pick(sys, bak))
            Next
            ' File 3 stays deleted from here on, and the next three cases rely on its absence.
            File.Delete(last)                                                            ' a header gone
            Assert.Equal(-1, pick(sys, bak))
            ' the highest number checked is the Int32 at 8 when the UInt32 at 12 is 0, else the one at 4
            Assert.Equal(0, pick(Altered(sys, Sub(b) b(8) = 2, seal), bak))
            ' The UInt32 at 12 is now 1, so the limit comes from offset 4, which still reaches 3.
            ' The missing header is therefore checked and fails.
            Assert.Equal(-1, pick(Altered(sys, Sub(b) Poke(b, 8, 2, 12, 1), seal), bak))
            ' With offset 4 set to 2, only headers 0..2 are checked, so system.sys passes despite
            ' file 3 being gone.
            Assert.Equal(0, pick(Altered(sys, Sub(b) Poke(b, 4, 2, 12, 1), seal), bak))
        End Using
    End Sub

    <Fact>
    Public Sub IniChkSetupData_BlocksClearRequestKeyAndPassword()
        Using c As New RuleCard(New SdCard.CardOptions With {.Recordings = 1, .FilesPerRecording = 1, .FramesPerFile = 1, .Password = "1234"})
            Dim f As Frm_Main = RuleCard.Bare(Of Frm_Main)()
            Dim orig As Byte() = c.Read("setup.dat")
            ' setup.dat holds two sealed blocks: bytes 0..507 summed at 508, and bytes 512..1019
            ' summed at 1020.
            Dim seal As Action(Of Byte()) = Sub(b)
                                                RuleCard.Seal(b, 0, 508)
                                                RuleCard.Seal(b, 512, 1020)
                                            End Sub
            Dim args As Object() = Nothing
            Dim check = Function(change As Action(Of Byte()), breakAt As Integer, key As UInteger, zero As Integer) As Boolean
                            c.Write("setup.dat", Altered(orig, change, seal, breakAt))
                            ' SetUp_PW is reset and intAllDataClear set to 7 before every call, so
                            ' the values seen afterwards come from that call alone.
                            mdlAvi.SetUp_PW = New mdlAvi.SetUp()
                            RuleCard.SetField(f, "intAllDataClear", 7)
                            ' intAllDataZero is the case of a card without data, in which a key of
                            ' 0 is replaced by the card's key instead of being compared.
                            RuleCard.SetField(f, "intAllDataZero", zero)
                            args = {0, key}
                            Return CBool(RuleCard.Invoke(f, "PrFncIniChkSetupData", args))
                        End Function
            Dim clear = Function() CInt(Ui.Member(f, "intAllDataClear"))
            Const K As UInteger = SdCard.Card.Key

            Assert.True(check(Nothing, -1, K, 0))
            Assert.Equal(0, clear())
            With mdlAvi.SetUp_PW
                Assert.Equal(K, .PassKey)
                ' The password "1234" is stored as the digits 1 to 4, with PWOnOff &H55 where the
                ' password is set.
                Assert.Equal({&H55, 1, 2, 3, 4}, {CInt(.PWOnOff), .PWord01, .PWord02, .PWord03, .PWord04})
            End With
            ' Byte 537 is stored XORed with bytes 532 and 533, so writing &HAA Xor those two bytes
            ' reads back as &HAA.
            Assert.True(check(Sub(b) b(537) = CByte(&HAA Xor b(532) Xor b(533)), -1, K, 0))   ' password off
            Assert.Equal(&HAA, CInt(mdlAvi.SetUp_PW.PWOnOff))

            ' the key must be the recordings' key, unless the card has no data: then it is handed back
            Assert.False(check(Nothing, -1, K Xor 1UI, 0))
            ' A refused key leaves PWOnOff at 0 from the fresh SetUp, so no password was loaded.
            Assert.Equal(0, CInt(mdlAvi.SetUp_PW.PWOnOff))
            Assert.True(check(Nothing, -1, 0, 1))
            ' The call is given a key of 0 and returns the card's key through args(1).
            Assert.Equal(K, CUInt(args(1)))

            ' data-clear request: False with intAllDataClear = 1, sums not looked at; byte 16 comes first
            Assert.False(check(Sub(b) b(4) = 85, 508, K, 0))
            Assert.Equal(1, clear())
            ' Byte 16 set to 1 overrides the request at byte 4, and intAllDataClear ends at 0.
            Assert.False(check(Sub(b) Poke(b, 4, 85, 16, 1), -1, K, 0))
            Assert.Equal(0, clear())

            ' each block: bit &H80 of its first word, marker, sum
            Assert.False(check(Sub(b) b(0) = &H7F, -1, K, 0))
            Assert.False(check(Sub(b) b(504) = b(504) Xor CByte(1), -1, K, 0))
            Assert.False(check(Nothing, 508, K, 0))
            Assert.False(check(Sub(b) b(512) = &H7F, -1, K, 0))
            Assert.False(check(Sub(b) b(1016) = b(1016) Xor CByte(1), -1, K, 0))
            Assert.False(check(Nothing, 1020, K, 0))
            File.Delete(c.Root & "setup.dat")                                           ' the file gone
            ' The arguments are passed inline here, so nothing is read back; a missing file alone
            ' gives False.
            Assert.False(CBool(RuleCard.Invoke(f, "PrFncIniChkSetupData", 0, K)))
        End Using
    End Sub

End Class
