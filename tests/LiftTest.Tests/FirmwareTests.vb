''' <summary>
''' Job 10: the Intel HEX reader, the CRC put into the firmware header, and the download of
''' control and drive firmware to the stand-in.
''' </summary>
Public Class FirmwareTests

    Shared Function HexFile(ByVal ParamArray Lines() As String) As String
        Dim Name As String = Path.GetTempFileName()
        File.WriteAllLines(Name, Lines)
        Return Name
    End Function

    <Fact>
    Public Sub ReadsDataAndExtendedAddressRecordsUntilTheEnd()
        ' Each record is a colon, byte count, 16-bit address, type, data and a checksum that
        ' brings the byte sum to zero: 04+08+01+02+3F+40 is 0x8E, and 0x100-0x8E is 0x72. The type
        ' 04 record sets the upper address to 0x0001, so 0x0810 lands at 0x10810.
        Dim Name = HexFile(":0408000001023F4072",
                           ":020000040001F9",
                           ":02081000AABB81",
                           ":00000001FF",
                           ":01090000AA4C")
        ' The second argument is the low address, and the next test shows that bytes below it are
        ' not stored.
        HexIo.ReadHexFile(Name, &H800)

        Assert.Equal(New Byte() {1, 2, &H3F, &H40}, HexIo.CodeBuffer.Skip(&H800).Take(4).ToArray())
        Assert.Equal(&HAA, HexIo.CodeBuffer(&H10810))
        Assert.Equal(&HBB, HexIo.CodeBuffer(&H10811))
        Assert.Equal(&H800L, HexIo.CodeMin)
        Assert.Equal(&H10811L, HexIo.CodeMax)
        ' Unwritten bytes stay erased, and nothing after the end record is read.
        Assert.Equal(&HFF, HexIo.CodeBuffer(&H804))
        Assert.Equal(&HFF, HexIo.CodeBuffer(&H900))
    End Sub

    <Fact>
    Public Sub SkipsBytesBelowTheLowAddressAndShortLines()
        ' The first record puts 11 22 at 0x7FE and 0x7FF, below the low address, and 33 44 at
        ' 0x800. The second record claims four bytes but carries two and has no checksum.
        Dim Name = HexFile(":0407FE00112233444D", ":04081000AABB")
        HexIo.ReadHexFile(Name, &H800)

        Assert.Equal(&HFF, HexIo.CodeBuffer(&H7FE))
        Assert.Equal(New Byte() {&H33, &H44}, HexIo.CodeBuffer.Skip(&H800).Take(2).ToArray())
        ' The short line still stores the bytes it has and leaves 0x812 erased.
        Assert.Equal(New Byte() {&HAA, &HBB, &HFF}, HexIo.CodeBuffer.Skip(&H810).Take(3).ToArray())
        ' CodeMin follows the record's start, 0x7FE, even though its first two bytes were not
        ' stored.
        Assert.Equal(&H7FEL, HexIo.CodeMin)
    End Sub

    <Fact>
    Public Sub CrcIsCcittFromAllOnes()
        Dim Check = Text.Encoding.ASCII.GetBytes("123456789")
        Assert.Equal(&H29B1, Firmware.CrcCalc(Check, &HFFFF, 0, Check.Length))
        ' When start and end are equal, nothing is summed, so the seed 0x11234 comes back cut to
        ' 16 bits.
        Assert.Equal(&H1234, Firmware.CrcCalc(Check, &H11234, 5, 5))
    End Sub

    ''' <summary>
    ''' Data records of 16 bytes for Code from Addr, with their checksums.
    ''' </summary>
    Shared Function DataRecords(ByVal Addr As Integer, ByVal Code() As Byte) As IEnumerable(Of String)
        ' Each 16 bytes, rounded up, make one type 0 record, so the 0x80 code bytes give eight
        ' records. The checksum is 256 minus the byte sum mod 256: the header gives 04 08 00 00 23
        ' 01 80 00, which sums to 0xB0, so its checksum is 0x50.
        Return Enumerable.Range(0, (Code.Length + 15) \ 16).Select(
            Function(I)
                Dim Fields = {CByte(Math.Min(16, Code.Length - I * 16)), CByte((Addr + I * 16) >> 8), CByte((Addr + I * 16) And &HFF), CByte(0)}.
                    Concat(Code.Skip(I * 16).Take(16)).ToArray()
                Return ":" & String.Concat(Fields.Select(Function(B) B.ToString("X2"))) & ((256 - Fields.Sum(Function(B) CInt(B)) Mod 256) Mod 256).ToString("X2")
            End Function)
    End Function

    ''' <summary>
    ''' Version 1.23, 0x80 bytes of code from 0x840, the name at 0x820, and one more block at 0x1000.
    ''' </summary>
    Shared ReadOnly Header As Byte() = {&H23, 1, &H80, 0}
    Shared ReadOnly Code As Byte() = Enumerable.Range(0, &H80).Select(Function(I) CByte(I * 7 And &HFF)).ToArray()

    Shared Function FirmwareFile() As String
        Return HexFile(DataRecords(&H800, Header).
                       Concat(DataRecords(&H820, Text.Encoding.ASCII.GetBytes("TESTFW" & vbNullChar))).
                       Concat(DataRecords(&H840, Code)).
                       Concat(DataRecords(&H1000, {1, 2, 3})).
                       Concat({":00000001FF"}).ToArray())
    End Function

    <Fact>
    Public Sub DownloadsControlAndDriveFirmwareWithItsCrc()
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    For Each Menu In {Main.mnuUpdateControl, Main.mnuUpdateDrive}
                        ' This queues the file name for the open dialog and Yes for the
                        ' confirmation box, once for each menu.
                        Boxes.Reply(FirmwareFile(), DialogResult.Yes)
                        Menu.PerformClick()
                        Assert.Equal("Download completed", StatusAfter(Main, "Download completed"))
                    Next
                    ' The confirmation takes the name from 0x820 and the version 1.23 from the
                    ' first two header bytes.
                    Assert.Equal({"Read TESTFW V1.23 download ?", "Read TESTFW V1.23 download ?"}, Boxes.Seen)
                End Sub)

            ' The CRC covers only the 0x80 code bytes that the header's length names.
            Dim Crc = Firmware.CrcCalc(Code, &HFFFF, 0, Code.Length)
            For Each Cmd In {16, 32}
                Dim Blocks = Stand.Written(Cmd)
                ' The unit stores 64-byte blocks, so 0x800 holds both the header and the name, and
                ' the code spans 0x840 and 0x880.
                Assert.Equal({&H800, &H840, &H880, &H1000}, Blocks.Keys.OrderBy(Function(A) A))
                ' The CRC follows the header, low byte first.
                Assert.Equal(Header.Concat({CByte(Crc And &HFF), CByte(Crc >> 8)}), Blocks(&H800).Take(6))
                Assert.Equal("TESTFW", Text.Encoding.ASCII.GetString(Blocks(&H800), &H20, 6))
                Assert.Equal(Code, Blocks(&H840).Concat(Blocks(&H880)))
                ' Bytes that the file left unwritten go out as erased 0xFF.
                Assert.Equal(New Byte() {1, 2, 3, &HFF}, Blocks(&H1000).Take(4))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DownloadFailsWhenTheUnitStopsAnswering()
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    Stand.Send("run")
                    Boxes.Reply(FirmwareFile(), DialogResult.Yes)
                    Main.mnuUpdateControl.PerformClick()
                    ' After run, the download fails at its first block, and the status shows that
                    ' address in hex.
                    Assert.Equal("Download failed @ 800", StatusAfter(Main, "Download failed @ 800", 20))
                End Sub)
            Assert.Empty(Stand.Written(16))
        End Using
    End Sub

End Class
