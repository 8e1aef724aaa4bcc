' Parses an Intel HEX text file into the module's shared buffers. Each data record is routed by
' the current extended linear address page into the code image, the ID-location array or the
' config-byte array. Each target tracks the lowest and highest address seen. The code image is
' refilled with 0xFF first, and reading stops at an end-of-file record.
Imports System.IO

Module HexIo

    Public PageAddress As Integer
    Public CodeBuffer(&H20000) As Byte
    Public CodeMin As Long
    Public CodeMax As Long
    Public IdLoc(8) As Byte
    Public IdMin As UInt16
    Public IdMax As UInt16
    Public ConfigBytes(16) As Byte
    Public ConfigMin As UInt16
    Public ConfigMax As UInt16

    ''' <summary>
    ''' Builds two uppercase hex digits, high nibble first; for example, 0xA5 gives "A5".
    ''' </summary>
    Public Function HexByte(ByVal Value As Byte) As String
        Dim H As String = ""
        H = H & Format((Value \ 16) And &HF, "X")
        H = H & Format(Value And &HF, "X")
        Return H
    End Function

    ''' <summary>
    ''' Bytes whose 16-bit record offset is below LowAddr are not stored, but they still widen
    ''' CodeMin and CodeMax.
    ''' </summary>
    Public Sub ReadHexFile(ByVal Filename As String, ByVal LowAddr As UInt16)
        Dim s As String
        Dim Rp As New StreamReader(Filename)
        Dim Tc As Integer
        Dim Ta As UInt32
        Dim Tx As Integer
        Dim n As Integer
        Dim SrcAddr As Integer

        CodeMin = &HFFFFFF
        CodeMax = &H0
        PageAddress = &H0

        ' Unwritten code addresses therefore read back as 0xFF.
        For n = 0 To &H1FFFF
            CodeBuffer(n) = &HFF
        Next

        While Not Rp.EndOfStream
            s = Rp.ReadLine()
            If s.StartsWith(":") AndAlso s.Length >= 9 Then
                ' Record layout: byte count at characters 1–2, 16-bit offset at 3–6, record type
                ' at 7–8, and data from 9 onward.
                Tc = Val("&H" & s.Substring(1, 2))
                SrcAddr = Val("&H" & s.Substring(3, 2))
                SrcAddr = SrcAddr * &H100
                SrcAddr = SrcAddr + Val("&H" & s.Substring(5, 2))
                Tx = Val("&H" & s.Substring(7, 2))
                If Tx = 0 Then
                    For n = 0 To Tc - 1
                        ' Stops early if the line is shorter than its byte count claims.
                        If n * 2 + 11 > s.Length Then Exit For
                        If PageAddress < &H20 Then
                            ' The full address is page << 16 plus offset; for example, page 1 with
                            ' offset 0x0010 gives 0x10010.
                            Ta = PageAddress
                            Ta = Ta << 16
                            Ta = Ta + SrcAddr
                            If Ta <= UBound(CodeBuffer) Then
                                If Ta < CodeMin Then CodeMin = Ta
                                If Ta > CodeMax Then CodeMax = Ta
                                If SrcAddr >= LowAddr Then CodeBuffer(Ta) = Val("&H" & s.Substring(n * 2 + 9, 2))
                            End If
                        ElseIf PageAddress = &H20 Then
                            ' ID and config bytes are indexed by the low offset alone.
                            If SrcAddr <= UBound(IdLoc) Then
                                IdLoc(SrcAddr) = Val("&H" & s.Substring(n * 2 + 9, 2))
                                If SrcAddr < IdMin Then IdMin = SrcAddr
                                If SrcAddr > IdMax Then IdMax = SrcAddr
                            End If
                        ElseIf PageAddress = &H30 Then
                            If SrcAddr <= UBound(ConfigBytes) Then
                                ConfigBytes(SrcAddr) = Val("&H" & s.Substring(n * 2 + 9, 2))
                                If SrcAddr < ConfigMin Then ConfigMin = SrcAddr
                                If SrcAddr > ConfigMax Then ConfigMax = SrcAddr
                            End If
                        End If
                        ' The offset advances per byte and never carries into PageAddress.
                        SrcAddr = SrcAddr + 1
                    Next
                ElseIf Tx = 4 AndAlso s.Length >= 13 Then
                    ' Type 4 supplies the upper 16 address bits for the records that follow.
                    PageAddress = Val("&H" & s.Substring(9, 4))
                ElseIf Tx = 1 Then
                    Rp.Close()
                    Exit Sub
                End If
            End If
        End While
        Rp.Close()
    End Sub


End Module
