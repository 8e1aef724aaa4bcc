''' <summary>
''' Job 10's file side: the Intel HEX reader and the CRC put into the firmware header.
''' </summary>
Public Class FirmwareTests

    Shared Function HexFile(ByVal ParamArray Lines() As String) As String
        Dim Name As String = Path.GetTempFileName()
        File.WriteAllLines(Name, Lines)
        Return Name
    End Function

    <Fact>
    Public Sub ReadsDataAndExtendedAddressRecordsUntilTheEnd()
        Dim Name = HexFile(":0408000001023F4072",
                           ":020000040001F9",
                           ":02081000AABB81",
                           ":00000001FF",
                           ":01090000AA4C")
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
        Dim Name = HexFile(":0407FE00112233444D", ":04081000AABB")
        HexIo.ReadHexFile(Name, &H800)

        Assert.Equal(&HFF, HexIo.CodeBuffer(&H7FE))
        Assert.Equal(New Byte() {&H33, &H44}, HexIo.CodeBuffer.Skip(&H800).Take(2).ToArray())
        Assert.Equal(New Byte() {&HAA, &HBB, &HFF}, HexIo.CodeBuffer.Skip(&H810).Take(3).ToArray())
        Assert.Equal(&H7FEL, HexIo.CodeMin)
    End Sub

    <Fact>
    Public Sub CrcIsCcittFromAllOnes()
        Dim Check = Text.Encoding.ASCII.GetBytes("123456789")
        Assert.Equal(&H29B1, Firmware.CrcCalc(Check, &HFFFF, 0, Check.Length))
        Assert.Equal(&H1234, Firmware.CrcCalc(Check, &H11234, 5, 5))
    End Sub

End Class
