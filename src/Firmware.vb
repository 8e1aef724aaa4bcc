' Prepares a firmware image and sends it to a device in 64-byte pages. DownloadArea loads the hex
' file into the shared CodeBuffer and reads its header at 0x800. It then uses CrcCalc to compute a
' CRC over the code and patches it into the header. After the user confirms, it writes each page
' with CommsTxRecord, checks it with CommsRxRecord, and uses BlockUsed to skip blank pages.
Imports System.IO.Ports

Module Firmware

    ''' <summary>
    ''' This is a CRC-16 with polynomial 0x1021, most significant bit first, over StartAddr up to
    ''' but excluding EndAddr.
    ''' </summary>
    Public Function CrcCalc(ByRef CodeBuffer As Byte(), Initial As Integer, StartAddr As Integer, EndAddr As Integer) As Integer
        Dim CRC As Integer
        Dim Addr As Integer
        Dim Bit As Integer
        Dim Data As Integer

        CRC = Initial And &HFFFF
        For Addr = StartAddr To EndAddr - 1
            Data = CType(CodeBuffer(Addr), Integer)
            For Bit = 0 To 7
                ' Data << 8 moves the next data bit to bit 15, so this tests that bit XORed with
                ' the CRC's top bit.
                If ((CRC Xor (Data << 8)) And &H8000) Then
                    CRC = CRC << 1
                    CRC = CRC Xor &H1021
                Else
                    CRC = CRC << 1
                End If
                CRC = CRC And &HFFFF
                Data = Data << 1
                Data = Data And &HFF
            Next
        Next
        Return (CRC)

    End Function

    ''' <summary>
    ''' A page counts as used if any of its 64 bytes from Addr is not the blank value 0xFF.
    ''' </summary>
    Public Function BlockUsed(Addr As UInt16) As Boolean
        Dim Lp As Integer

        For Lp = 0 To 63
            If CodeBuffer(Addr + Lp) <> 255 Then
                Return (True)
            End If
        Next Lp
        Return (False)

    End Function

    Public Sub DownloadArea(Filename As String, WriteCmd As Byte)
        Dim Addr As Integer
        Dim Pointer As Integer
        Dim MajorVerN As Byte
        Dim MinorVerN As Byte
        Dim Name As String
        Dim DataRx As Byte()
        Dim ErrorByte As Byte
        Dim ErrorWord As UInt16
        Dim Again As Integer
        Dim CodeEnd As UInt16
        Dim Crc As UInt16

        ReadHexFile(Filename, &H800)
        Name = ""
        MajorVerN = CodeBuffer(&H801)
        MinorVerN = CodeBuffer(&H800)
        ' Bytes 0x802 (low) and 0x803 (high) hold the code length, and code starts at 0x840, so
        ' 0x00,0x10 gives CodeEnd 0x1840.
        CodeEnd = CodeBuffer(&H803)
        CodeEnd <<= 8
        CodeEnd += CodeBuffer(&H802)
        CodeEnd += &H840
        Crc = CrcCalc(CodeBuffer, &HFFFF, &H840, CodeEnd)
        ' The CRC covers only the code from 0x840, so storing it in the header doesn't change it.
        CodeBuffer(&H804) = Crc And &HFF
        CodeBuffer(&H805) = Crc \ 256
        For Pointer = 0 To 31
            If CodeBuffer(&H820 + Pointer) = 0 Then
                Exit For
            End If
            Name += Chr(CodeBuffer(&H820 + Pointer))
        Next Pointer
        If CodeMax >= &H7800 Then CodeMax = &H7800
        ' The minor version shows as two hex digits, so major 1 and minor 0x25 read "V1.25".
        If MsgBox("Read " & Name & " V" & Format(MajorVerN, "X") & "." & Format(MinorVerN \ 16, "X") & Format(MinorVerN And &HF, "X") & " download ?", vbYesNo) = vbYes Then
            For Addr = &H800 To CodeMax - 1 Step &H40
                Again = 5
                ErrorByte = 255
                ' ErrorByte starts at 255 so each page is tried at least once. A page gets up to 5
                ' attempts, and an ErrorWord with bit 15 set also counts as a failure.
                Do While (Again > 0) AndAlso ((ErrorByte <> 0) OrElse (ErrorWord >= &H8000))
                    If BlockUsed(Addr) OrElse (Addr < CodeEnd) Then
                        Dim WriteBuffer(63) As Byte
                        Form1.ShowStatus("Downloading - " & Format(Addr, "X"))
                        Array.Copy(CodeBuffer, Addr, WriteBuffer, 0, &H40)
                        CommsTxRecord(WriteCmd, Addr, WriteBuffer)       ' Write firmware to page (state machine)
                        DataRx = CommsRxRecord(ErrorByte, ErrorWord)
                        If (ErrorByte <> 0) OrElse (ErrorWord >= &H8000) Then
                            Again = Again - 1
                        End If
                    Else
                        ' Blank pages past CodeEnd are skipped by marking them successful without
                        ' sending them.
                        ErrorByte = 0
                        ErrorWord = 0
                    End If
                Loop
                If Again <= 0 Then
                    Form1.ShowStatus("Download failed @ " & Format(Addr, "X"))
                    Exit Sub
                End If
            Next Addr
        End If
        Form1.ShowStatus("Download completed")

    End Sub

End Module
