Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' The serial line to the lift unit, as ../shared/protocol.md sets it out: one request and one
''' reply in SETUP mode, and the A/D frames the unit streams in RUN mode.
''' </summary>
Module Comms

    ''' <summary>
    ''' Not 0 while the RUN-mode A/D stream is listened to.
    ''' </summary>
    Public RunMode As Integer
    ''' <summary>
    ''' True while good A/D frames keep coming.
    ''' </summary>
    Public InSync As Boolean
    ''' <summary>
    ''' The raw word of the last good A/D frame: the 10-bit reading times 64.
    ''' </summary>
    Public AtoD As UInt16

    Const REPLY_TIMEOUT As Integer = 500 ' ms for a whole reply
    Const SYNC_TIMEOUT As Integer = 500 ' ms without a good A/D frame
    Const ATOD_FRAME As Byte = &HAA

    Dim Port As SerialPort
    ' SerialPort raises no DataReceived under Mono, so RUN mode is read on a thread of our own.
    Dim Listener As Thread
    Dim Listening As Boolean
    Dim PortLock As New Object

    Public Function CommsPortsGet() As String()
        Return SerialPort.GetPortNames()
    End Function

    Public Function CommsOpen(ByVal PortName As String, ByVal Baud As Integer) As Boolean

        CommsClose()

        Try
            Port = New SerialPort(PortName, Baud, Parity.None, 8, StopBits.One)
            Port.Handshake = Handshake.None
            Port.Open()
        Catch ex As Exception
            Port = Nothing
            Return False
        End Try

        Listening = True
        Listener = New Thread(AddressOf Listen)
        Listener.IsBackground = True
        Listener.Start()
        Return True

    End Function

    Public Function CommsIsOpen() As Boolean
        Return Port IsNot Nothing AndAlso Port.IsOpen
    End Function

    Public Sub CommsClose()

        Listening = False
        If Listener IsNot Nothing Then
            Listener.Join()
            Listener = Nothing
        End If
        InSync = False

        If Port IsNot Nothing Then
            Try
                Port.Close()
            Catch ex As Exception
            End Try
            Port = Nothing
        End If

    End Sub

    Public Sub CommsRxPurge()
        SyncLock PortLock
            Try
                Port.DiscardInBuffer()
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sends Cmd, AddrLo, AddrHi, Len, Data, Sum; Data Nothing sends Len 0.
    ''' </summary>
    Public Sub CommsTxRecord(ByVal Cmd As Byte, ByVal Addr As Integer, ByVal Data As Byte())

        Dim Length As Integer = 0
        If Data IsNot Nothing Then Length = Data.Length

        Dim Frame(Length + 4) As Byte
        Frame(0) = Cmd
        Frame(1) = Addr And &HFF
        Frame(2) = (Addr >> 8) And &HFF
        Frame(3) = Length
        If Length > 0 Then Array.Copy(Data, 0, Frame, 4, Length)
        Frame(Length + 4) = (256 - SumOf(Frame, Length + 4)) And &HFF

        SyncLock PortLock
            Try
                Port.Write(Frame, 0, Frame.Length)
            Catch ex As Exception
            End Try
        End SyncLock

    End Sub

    ''' <summary>
    ''' Waits for one reply and returns its data, with Checksum the status byte and Word the reply
    ''' word. No reply in time or a bad sum gives an empty array, Checksum 255 and Word 0xFFFF.
    ''' </summary>
    Public Function CommsRxRecord(ByRef Checksum As Byte, ByRef Word As UInt16) As Byte()

        Dim Clock As Stopwatch = Stopwatch.StartNew()
        Dim Header(3) As Byte
        Dim Sum(0) As Byte

        Checksum = 255
        Word = &HFFFF

        SyncLock PortLock
            Try
                If ReadBytes(Header, Clock) Then
                    Dim Data(Header(3) - 1) As Byte
                    If ReadBytes(Data, Clock) AndAlso ReadBytes(Sum, Clock) AndAlso
                        ((SumOf(Header, 4) + SumOf(Data, Data.Length) + Sum(0)) And &HFF) = 0 Then
                        Checksum = Header(0)
                        Word = Header(1) + (Header(2) * 256)
                        Return Data
                    End If
                End If
            Catch ex As Exception
            End Try
        End SyncLock

        Return New Byte() {}

    End Function

    Private Function SumOf(ByVal Buffer As Byte(), ByVal Count As Integer) As Integer
        Dim Sum As Integer = 0
        For I As Integer = 0 To Count - 1
            Sum += Buffer(I)
        Next
        Return Sum And &HFF
    End Function

    Private Function ReadBytes(ByVal Buffer As Byte(), ByVal Clock As Stopwatch) As Boolean
        Dim Count As Integer = 0
        While Count < Buffer.Length
            If Clock.ElapsedMilliseconds > REPLY_TIMEOUT Then Return False
            If Port.BytesToRead > 0 Then
                Count += Port.Read(Buffer, Count, Buffer.Length - Count)
            Else
                Thread.Sleep(1)
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' Reads the RUN-mode stream, AA, Lo, Hi, Sum, while RunMode is not 0.
    ''' </summary>
    Private Sub Listen()

        Dim Frame(3) As Byte
        Dim Clock As New Stopwatch

        While Listening
            SyncLock PortLock
                Try
                    If RunMode = 0 Then
                        Clock.Reset()
                    Else
                        While Port.BytesToRead > 0
                            ' The last four bytes read, oldest first.
                            Array.Copy(Frame, 1, Frame, 0, 3)
                            Frame(3) = Port.ReadByte()
                            If Frame(0) = ATOD_FRAME AndAlso SumOf(Frame, 4) = 0 Then
                                AtoD = Frame(1) + (Frame(2) * 256)
                                Clock.Restart()
                                Array.Clear(Frame, 0, 4)
                            End If
                        End While
                    End If
                Catch ex As Exception
                End Try
            End SyncLock
            InSync = RunMode <> 0 AndAlso Clock.IsRunning AndAlso Clock.ElapsedMilliseconds < SYNC_TIMEOUT
            Thread.Sleep(5)
        End While

    End Sub

End Module
