' Stand-in for the lift unit, a device that is not here: a console program on the far end of a
' serial line (a pty made by unit.sh) that answers the service tool as ../shared/protocol.md sets
' out. It keeps a parameter record, control and drive flash, an event log and a load, writes one
' line per request to its output, and takes the operator's switch and weights on its console:
'   run | setup | load N (kg) | quit
' Usage: mono LiftUnit.exe PORT [LOG.BIN]   (LOG.BIN: 32-byte records, as the tool exports them)
Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Module LiftUnit

    Const VERSION As Integer = &H123
    Const FLASH_START As Integer = &H800
    Const FLASH_END As Integer = &H8000
    Const RECORD As Integer = &H7800
    Const BLOCK As Integer = 64
    Const LOG_RECORD As Integer = 32

    Dim Port As SerialPort
    Dim Control(FLASH_END - 1) As Byte
    Dim Drive(FLASH_END - 1) As Byte
    Dim EventLog As Byte() = {}
    Dim Running As Boolean
    Dim Load As Integer

    Sub Main(ByVal Args As String())

        For I As Integer = 0 To FLASH_END - 1
            Control(I) = &HFF
            Drive(I) = &HFF
        Next
        DefaultRecord()
        If Args.Length > 1 Then EventLog = File.ReadAllBytes(Args(1))

        Port = New SerialPort(Args(0), 31250, Parity.None, 8, StopBits.One)
        Port.Open()
        Dim Server As New Thread(AddressOf Serve)
        Server.IsBackground = True
        Server.Start()
        Console.WriteLine("ready on " & Args(0) & ", version " & Hex(VERSION) & ", " & (EventLog.Length \ LOG_RECORD) & " log records, SETUP mode")

        Dim Line As String = Console.ReadLine()
        While Line IsNot Nothing AndAlso Line.Trim() <> "quit"
            Dim Words() As String = Line.Trim().Split(" "c)
            Select Case Words(0)
                Case "run"
                    Running = True
                    Console.WriteLine("RUN mode")
                Case "setup"
                    Running = False
                    Console.WriteLine("SETUP mode")
                Case "load"
                    Load = Val(Words.Last())
                    Console.WriteLine("load " & Load & " kg, A/D " & Reading())
                Case ""
                Case Else
                    Console.WriteLine("? run, setup, load N or quit")
            End Select
            Line = Console.ReadLine()
        End While
        Console.WriteLine("quit")

    End Sub

    ''' <summary>
    ''' SWL 200 kg, dates, no PIN, overload off, the default table weights not calibrated.
    ''' </summary>
    Sub DefaultRecord()
        Dim Words() As Integer = {0, &HFFFF, 200}
        For I As Integer = 0 To Words.Length - 1
            SetWord(RECORD + I * 2, Words(I))
        Next
        SetBytes(RECORD + 6, &H27, &H6, &H1)     ' warning date 01/06/27, BCD year, month, day
        SetBytes(RECORD + 9, &H27, &H12, &H1)    ' service date 01/12/27
        SetWord(RECORD + 12, &H400)              ' trip point: overload off
        SetBytes(RECORD + 14, &H26, &H1, &H15)   ' last service 15/01/26
        SetWord(RECORD + 17, &HFFFF)             ' no PIN
        SetWord(RECORD + 26, 0)                  ' zero row: weight 0, multiplier, zero offset
        SetWord(RECORD + 30, 0)
        Dim Weights() As Integer = {50, 110, 165, 220, 250}
        For I As Integer = 0 To 4
            SetWord(RECORD + 32 + I * 6, Weights(I))
        Next
    End Sub

    Sub SetWord(ByVal Addr As Integer, ByVal Value As Integer)
        Control(Addr) = Value And &HFF
        Control(Addr + 1) = (Value >> 8) And &HFF
    End Sub

    Sub SetBytes(ByVal Addr As Integer, ByVal ParamArray Values() As Byte)
        Values.CopyTo(Control, Addr)
    End Sub

    ''' <summary>
    ''' The 10-bit A/D reading: 50 with nothing on the hook and 2 more for each kg.
    ''' </summary>
    Function Reading() As Integer
        Return Math.Min(50 + 2 * Load, &H3FF)
    End Function

    Function SumOf(ByVal Frame As IEnumerable(Of Byte)) As Integer
        Return Frame.Sum(Function(B) CInt(B)) And &HFF
    End Function

    ' Writes the frame and the sum that makes all its bytes add up to 0.
    Sub Send(ByVal Frame() As Byte)
        Dim Out() As Byte = Frame.Concat({CByte((256 - SumOf(Frame)) And &HFF)}).ToArray()
        Port.Write(Out, 0, Out.Length)
    End Sub

    Sub Serve()
        While True
            Try
                If Running Then
                    ' RUN mode: the A/D frame about every 20 ms, and no requests answered.
                    Dim Word As Integer = Reading() * 64
                    Send({&HAA, CByte(Word And &HFF), CByte(Word >> 8)})
                    Port.DiscardInBuffer()
                    Thread.Sleep(20)
                Else
                    Dim Request() As Byte = ReadRequest()
                    If Request IsNot Nothing AndAlso Not Running Then Answer(Request)
                End If
            Catch ex As Exception
                Console.WriteLine("line error: " & ex.Message)
                Thread.Sleep(100)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Cmd, AddrLo, AddrHi, Len, Data, Sum; Nothing when none comes or it stops part way.
    ''' </summary>
    Function ReadRequest() As Byte()
        Dim Frame As New List(Of Byte)
        Try
            Port.ReadTimeout = 50
            Frame.Add(Port.ReadByte())
            Port.ReadTimeout = 500
            While Frame.Count < 4 OrElse Frame.Count < Frame(3) + 5
                Frame.Add(Port.ReadByte())
            End While
            Return Frame.ToArray()
        Catch ex As TimeoutException
            If Frame.Count > 0 Then Console.WriteLine("incomplete request dropped: " & BitConverter.ToString(Frame.ToArray()))
            Return Nothing
        End Try
    End Function

    Sub Answer(ByVal Request() As Byte)
        Dim Cmd As Byte = Request(0)
        Dim Addr As Integer = Request(1) + Request(2) * 256
        Dim Data() As Byte = Request.Skip(4).Take(Request(3)).ToArray()
        Dim Status As Byte = 255
        Dim Word As Integer = &HFFFF
        Dim Out() As Byte = {}

        If SumOf(Request) = 0 Then
            Select Case Cmd
                Case 1
                    Status = 1
                    Word = VERSION
                Case 3
                    Status = 0
                    Word = 0
                Case 16, 32
                    Dim Flash() As Byte = If(Cmd = 16, Control, Drive)
                    If Addr >= FLASH_START AndAlso Addr + BLOCK <= FLASH_END Then
                        If Data.Length = 0 Then
                            Status = 0
                            Word = 0
                            Out = Flash.Skip(Addr).Take(BLOCK).ToArray()
                        ElseIf Data.Length = BLOCK Then
                            Data.CopyTo(Flash, Addr)
                            Status = 0
                            Word = 0
                        End If
                    End If
                Case 19
                    Status = 0
                    Word = 0
                    Out = EventLog.Skip(Addr * LOG_RECORD).Take(LOG_RECORD).ToArray()
                    If Out.Length < LOG_RECORD Then Out = Enumerable.Repeat(CByte(&HFF), LOG_RECORD).ToArray()
            End Select
        End If

        Send({Status, CByte(Word And &HFF), CByte(Word >> 8), CByte(Out.Length)}.Concat(Out).ToArray())
        Console.WriteLine("cmd " & Cmd & " addr " & Addr.ToString("X4") & " data " & BitConverter.ToString(Data).Replace("-", "") &
                          " -> status " & Status & " word " & Word.ToString("X4") & " len " & Out.Length)
        If Cmd = 3 AndAlso Status = 0 Then
            Running = True
            Console.WriteLine("RUN mode")
        End If
    End Sub

End Module
