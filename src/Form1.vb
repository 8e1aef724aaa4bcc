' Drives a Windows Forms service tool that talks to a lift unit over a serial link. It finds and
' opens the port, checks the unit's version, reads and writes a 64-byte parameter record, runs a
' step-by-step weight calibration, and uploads, shows, exports and imports the unit's 32-byte
' event log. The 100 ms Timer1 tick is the heartbeat: it shows one queued status message, watches
' the connection, counts calibration timeouts and adds up A/D samples while CalStep is in a
' measuring step. Calibration data lives in WeightData, which ReadParameters fills from the
' record, Calibrate edits and SendParameters packs back; WeightGrid is a display copy of it.
' CalStepSet sets each calibration step's prompt and timer, and Calibrate acts on the user's NEXT
' for the current step. The form's fields mirror the last values read from the unit, and
' CheckParameters compares the controls with them to decide whether the set button is enabled.
Imports System.IO

Public Class Form1
    ' ============================================================ '
    '    Constants                                                 '
    ' ============================================================ '

    Const TICKS_PER_SEC As Integer = 10 ' 1 tick = 100 ms
    ''' <summary>
    ''' Counted in Timer1 ticks; at 10 ticks a second this is 600 ticks. ConnectionTimer is reloaded
    ''' with it on each successful CheckConnection and on every tick while run-mode data is in sync.
    ''' </summary>
    Const CONNECTION_TIMEOUT As Integer = (TICKS_PER_SEC * 60) ' 1 minute

    ''' <summary>
    ''' Loaded into CalTimer whenever calibration waits on the user or is cancelling, giving 6000
    ''' ticks before Timer1_Tick acts on its own.
    ''' </summary>
    Const CALIBRATION_TIMEOUT As Integer = (TICKS_PER_SEC * 600) ' 10 minutes

    ''' <summary>
    ''' Trip point value that means no overload limit. UpdateWeightRow only accepts A/D values up to
    ''' 1023, so &amp;H400 (1024) is one past any table reading, and CalculateTripPoint clamps
    ''' anything larger down to it.
    ''' </summary>
    Const TRIP_POINT_MAX As Integer = &H400

    ''' <summary>
    ''' Byte offsets into the 64-byte parameter record. Words are little-endian (GetWord/SetWord),
    ''' and dates are three BCD bytes holding year, month and day from the offset upward
    ''' (GetDate/SetDate).
    ''' </summary>
    Const IDX_ZERO_OFFSET As Integer = 0
    Const IDX_MULTIPLIER As Integer = 2
    Const IDX_SWL As Integer = 4
    Const IDX_WARNING As Integer = 6
    Const IDX_SERVICE As Integer = 9
    ''' <summary>
    ''' The trip point word sits between the service date (bytes 9 to 11) and the last service date
    ''' (bytes 14 to 16).
    ''' </summary>
    Const IDX_TRIP_POINT As Integer = 12
    Const IDX_LAST_SERVICE As Integer = 14
    ''' <summary>
    ''' Two-byte PIN at bytes 17 and 18; the value &amp;HFFFF means no PIN.
    ''' </summary>
    Const IDX_PIN As Integer = 17
    ''' <summary>
    ''' Zero row of the calibration table: weight 0, then the multiplier, then the zero offset. It
    ''' uses the same 6-byte layout as each table row (see SetZeroData) and ends exactly where
    ''' IDX_TABLE_ROWS begins.
    ''' </summary>
    Const IDX_TABLE_ZERO As Integer = 26
    ''' <summary>
    ''' Five table rows start here, SIZE_TABLE_ROW bytes each (weight, multiplier, A/D), so they
    ''' fill bytes 32 to 61. The value 32 also equals the event record length that btnEvImport_Click
    ''' reads.
    ''' </summary>
    Const IDX_TABLE_ROWS As Integer = 32
    Const SIZE_TABLE_ROW As Integer = 6

    ' ============================================================ '
    '    Properties                                                '
    ' ============================================================ '

    Dim ConnectionTimer As Integer

    ''' <summary>
    ''' Rebuilt by InitEventData on every UpdateEventData: an Events table holding every record,
    ''' plus one table for each known record type.
    ''' </summary>
    Dim EventData As DataSet
    ''' <summary>
    ''' Five calibration rows (index 0 to 4) in internal units. A/D and Multiplier are strings so
    ''' they can hold "Not Set". Most table code only runs when the table has exactly five rows.
    ''' </summary>
    Dim WeightData As DataTable
    ''' <summary>
    ''' Bound to dgWeights. UpdateWeightGrid rebuilds it from WeightData with a leading zero row,
    ''' and with weights in display units.
    ''' </summary>
    Dim WeightGrid As DataTable
    ''' <summary>
    ''' Raw 32-byte event records from UploadEvents or from an imported file; each element is a Byte
    ''' array.
    ''' </summary>
    Dim Records As ArrayList

    ''' <summary>
    ''' Values last read from the unit or set by calibration. SendParameters writes them back, and
    ''' CheckParameters compares the controls against them.
    ''' </summary>
    Dim ZeroOffset As UInt16
    Dim KgMultiplier As UInt16
    Dim TripPoint As UInt16
    Dim SWL As UInt16
    ''' <summary>
    ''' String forms of the dates. GetDate fills them as day/month/year text; until the first read
    ''' they hold the current date converted to a string.
    ''' </summary>
    Dim WarningDate As String = Now
    Dim ServiceDate As String = Now
    Dim LastServiceDate As String = "01/01/2000"
    Dim SerialNo As String = ""
    ''' <summary>
    ''' UsePin mirrors the record's PIN word: it is True unless that word reads &amp;HFFFF.
    ''' </summary>
    Dim UsePin As Boolean
    Dim PIN As Integer

    ''' <summary>
    ''' Status messages waiting to be shown. Timer1_Tick shows one per tick, so a burst of messages
    ''' appears 100 ms apart, in order.
    ''' </summary>
    Dim StatusQueue As New Queue(Of String)
    ''' <summary>
    ''' Version reported by CheckConnection. It is 0 while disconnected, which btnCalCancel_Click
    ''' treats as not connected.
    ''' </summary>
    Dim ConnectedVersion As UInt16 = 0
    ''' <summary>
    ''' Calibration step: -1 not connected, 0 idle, 1 and 3 waiting for the user, 2 and 4 measuring,
    ''' 5 measured, 6 ready to send, 10 cancelling. CalStepSet sets the step; Calibrate and
    ''' Timer1_Tick move it forward.
    ''' </summary>
    Dim CalStep As Integer = 0
    ''' <summary>
    ''' Tick countdown for the current step. Timer1_Tick stops decrementing it at 0, and -1 marks a
    ''' timeout that has already been handled.
    ''' </summary>
    Dim CalTimer As Integer
    ''' <summary>
    ''' Sum and count of raw A/D samples over one measuring step; their quotient is the average
    ''' stored in CalZero or CalPoint.
    ''' </summary>
    Dim CalValue As UInt32
    Dim CalReadings As Integer
    ''' <summary>
    ''' Raw averages, on a scale 64 times the table's: CalZero is taken with no load, and
    ''' CalPoint(n) with table row n attached. Indexes 0 to 4 are used.
    ''' </summary>
    Dim CalZero As UInt16
    Dim CalPoint(5) As UInt16
    ''' <summary>
    ''' CalWeight is the weight being asked for, and CalRow is the table row currently being
    ''' measured. CalAll is the last row to measure in an all-weights run, or 0 for a single weight.
    ''' </summary>
    Dim CalWeight As Integer
    Dim CalRow As Integer
    Dim CalAll As Integer

    ' ============================================================ '
    '    Constructor                                               '
    ' ============================================================ '

    Public Sub New()

        InitializeComponent()

        ' The saved auto-detect setting and the port list are loaded before the saved port is
        ' restored, because SelectedItem only takes a value already in the list. A port that no
        ' longer exists is ignored by the empty catch.
        cbAutoComm.Checked = My.Settings.AutoCommPort
        UpdateSerialPorts()

        If My.Settings.CommPort <> "" Then
            Try
                cbCommPort.SelectedItem = My.Settings.CommPort
            Catch ex As Exception
            End Try
        End If

        cbEventType.SelectedItem = "All"

        ' Starts from the disconnected state: closes any port and sets the button to Connect.
        ' Because CalStep is still 0, it also moves calibration to -1 and disables the device
        ' controls.
        Disconnect()

        ' WeightData and WeightGrid share a schema but hold different rows: WeightData holds the
        ' five stored rows and WeightGrid the rows on display.
        WeightData = New DataTable("Weights")
        With WeightData
            .Columns.Add("Weight", GetType(Integer))
            .Columns.Add("AtoD", GetType(String))
            .Columns.Add("Multiplier", GetType(String))
        End With

        WeightGrid = New DataTable("Weights")
        With WeightGrid
            .Columns.Add("Weight", GetType(Integer))
            .Columns.Add("AtoD", GetType(String))
            .Columns.Add("Multiplier", GetType(String))
        End With

        dgWeights.DataSource = WeightGrid

        ' Sets the unit labels and builds the unit-dependent views. The table-based updates do
        ' nothing yet, since WeightData has no rows.
        UpdateUnits()

        ' The calibration tab is taken out of the tab control at start-up.
        TabControl1.TabPages.Remove(TabCalibration)

        Me.Text = "Dordatro Pathfinder Service Tool"

    End Sub

    ' ============================================================ '
    '    Event Handlers                                            '
    ' ============================================================ '

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim AboutBox1 As New AboutBox1
        AboutBox1.ShowDialog(Me)
    End Sub


    Private Sub cbCommPort_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCommPort.SelectedIndexChanged
        ' Every selection is saved as the preferred port, including the ones FindDevice makes.
        My.Settings.CommPort = CStr(cbCommPort.SelectedItem)
    End Sub

    Private Sub cbCommPort_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCommPort.DropDown
        UpdateSerialPorts()
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click


        ' The button text holds the connection state. Connect opens a port, Reconnect (set by
        ' btnRelease_Click) reuses the port still open, and Disconnect closes it.
        If (btnConnect.Text = "Connect" Or btnConnect.Text = "Reconnect") Then

            If (btnConnect.Text = "Connect") Then
                ' With auto-detect on, FindDevice both opens the port and checks the unit.
                ' Otherwise only the chosen port is opened, and if that fails the CommsIsOpen
                ' check below skips the rest.
                If (My.Settings.AutoCommPort) Then
                    ' Try to detect the device
                    If Not FindDevice() Then
                        MsgBox("No device detected")
                        Exit Sub
                    End If
                Else
                    If Not CommsOpen(CStr(cbCommPort.SelectedItem), 31250) Then
                        MsgBox("Problem opening " & cbCommPort.SelectedItem)
                    End If
                End If

            End If

            If (CommsIsOpen()) Then
                ' Clears the SWL so values from a previous unit are not shown before
                ' ReadParameters fills them in.
                SWL = 0
                cbSWL.Items.Clear()
                cbSWL.Enabled = False
                If (CheckConnection()) Then
                    ' The high byte is the major part and the low byte the minor part, each shown
                    ' as two hex digits; version &H0102 is shown as 01.02.
                    ShowStatus("Connected to version " & HexByte(ConnectedVersion >> 8) _
                        & "." & HexByte(ConnectedVersion And &HFF))
                    ' Order matters here. ReadParameters fills the fields and the table,
                    ' ShowParameters puts them on screen, and CalStepSet(0) enables the interface
                    ' and runs CheckParameters against the fresh values.
                    ReadParameters()
                    ShowParameters()
                    Me.CalStepSet(0)
                    ' The event log is uploaded only on a fresh Connect, not on Reconnect.
                    If (btnConnect.Text = "Connect" AndAlso UploadEvents()) Then
                        UpdateEventData()
                        UpdateEventGrid()
                    End If
                    btnConnect.Text = "Disconnect"
                Else
                    ' The version request failed, so the link is switched to run mode for 2
                    ' seconds. If it then reports InSync, the unit answered in run mode; otherwise
                    ' nothing answered.
                    RunMode = -1 ' Try to start communicating in run mode
                    Threading.Thread.Sleep(2000)
                    If InSync Then
                        ErrorBox("Unit is in RUN mode, please put it into SETUP mode so that a solid RED indicator is showing and try again")
                    Else
                        ErrorBox("No unit detected, please ensure it is in SETUP mode with a solid red indicator showing before trying again")
                    End If
                    Disconnect()
                End If
            End If

        Else
            Disconnect()
        End If

    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Close the comm port if open
        CommsClose()
    End Sub

    Private Sub btnRelease_Click(sender As Object, e As EventArgs) Handles btnRelease.Click

        If (CommsIsOpen()) Then
            ' Sends the release command and then treats the unit as running. The controls are
            ' disabled and the button becomes Reconnect, so the next click re-checks the open port
            ' without reopening it.
            Release()
            DisableInterface()
            btnConnect.Text = "Reconnect"
            ShowStatus("Run Mode")
            RunMode = -1 ' Try to start communicating in run mode
        Else
            ErrorBox("You are not connected")
        End If

    End Sub


    ''' <summary>
    ''' Runs every 100 ms and is the only place where timed work happens: status display, the
    ''' connection watchdog, calibration timeouts and A/D sampling.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        If (StatusQueue.Count > 0) Then
            ToolStripStatusLabel1.Text = StatusQueue.Dequeue()
            StatusStrip1.Update()
        End If

        If CommsIsOpen() Then

            ' RunMode and InSync are combined with And. While run-mode data flows, the raw A/D is
            ' shown divided by 64 (the same scale as the table), and the watchdog is held at its
            ' full value.
            If (RunMode And InSync) Then
                lblAtoD.Text = "A/D = " & Format(AtoD \ 64, "")
                ' Reset the connection timer
                ConnectionTimer = CONNECTION_TIMEOUT
            Else
                lblAtoD.Text = ""
                ' Check we are still connected.
                If (CalStep <= 0) Then
                    ' The watchdog only counts while no calibration is running. It reaches 0 after
                    ' 600 ticks, and then CheckConnection either reloads it or the port is
                    ' disconnected.
                    ConnectionTimer -= 1
                    If (ConnectionTimer = 0) Then
                        ' Try to reconnect
                        If Not CheckConnection() Then
                            Disconnect()
                        End If
                    End If
                End If
            End If

            ' The decrement happens before the step checks, so a step that sets CalTimer to N acts
            ' on the Nth tick after that.
            If (CalTimer > 0) Then CalTimer -= 1

            Select Case CalStep
                Case 1, 3, 5
                    ' Waiting for the user
                    If (CalTimer = 0) Then
                        ' Marks the timeout as handled before moving on. TICKS_PER_SEC is 10,
                        ' which is also the cancel step's number, so CalStepSet(TICKS_PER_SEC)
                        ' cancels.
                        CalTimer = -1
                        ' Timed out, cancel calibration
                        CalStepSet(TICKS_PER_SEC)
                    End If
                ' CalStepSet loads CalTimer with 50 ticks for a measuring step. Ticks 1 to 49 each
                ' add one sample and tick 50 moves on, so each average is taken over 49 samples.
                Case 2, 4
                    ' Measuring
                    If (CalTimer = 0) Then
                        ' Go to the next step
                        CalStepSet(CalStep + 1)
                    Else
                        ' Update the measurement
                        CalValue += AtoD
                        CalReadings += 1
                    End If
                Case 10
                    ' Cancelling
                    If (CalTimer = 0) Then
                        ' The cancel wait has run out. If the unit answers in setup mode,
                        ' calibration returns to idle; otherwise the connection is dropped.
                        CalTimer = -1 ' Stop the timer from repeating the command
                        If Not CheckConnection() Then
                            Disconnect()
                        Else
                            CalStepSet(0)
                        End If
                    End If
            End Select
        Else
            ' The port was found closed, so the A/D display is cleared and the form is put into
            ' its disconnected state.
            lblAtoD.Text = ""
            Disconnect()

        End If

    End Sub

    ' ============================================================ '
    '    Methods                                                   '
    ' ============================================================ '

    ' Update the available comm ports

    Sub UpdateSerialPorts()

        ' Merges the current port names into the combo instead of rebuilding it, so an existing
        ' selection survives. Any exception leaves the list as it stands.
        Try
            Dim Ports() As String = CommsPortsGet()

            ' Add ports that aren't listed

            For Each Port In Ports

                Dim Found As Boolean = False

                For Each Existing In cbCommPort.Items
                    If Existing = Port Then
                        Found = True
                    End If
                Next

                If Not Found Then
                    cbCommPort.Items.Add(Port)
                End If

            Next

            ' Remove ports that no longer exist

            Dim Idx As Integer = 0

            ' The index only advances when the item is kept, because RemoveAt shifts the following
            ' items down into the current slot.
            While (Idx < cbCommPort.Items.Count)

                Dim Exists As Boolean = False
                For Each Port In Ports
                    If cbCommPort.Items(Idx) = Port Then
                        Exists = True
                    End If
                Next

                If Not Exists Then
                    cbCommPort.Items.RemoveAt(Idx)
                Else
                    Idx += 1
                End If

            End While

        Catch ex As Exception


        End Try

        ' With auto-detect on, FindDevice chooses the port, so the combo is locked.
        If (My.Settings.AutoCommPort) Then
            cbCommPort.Enabled = False
        Else
            cbCommPort.Enabled = True
        End If

    End Sub


    ' Returns a two-digit hex value
    Public Function HexByte(ByVal Val As Byte) As String
        ' Formats each nibble as one hex digit, high nibble first. &H2A gives "2A", and values
        ' under 16 keep their leading zero: 5 gives "05".
        HexByte = Format(Val \ 16, "X")
        HexByte += Format(Val And &HF, "X")
    End Function

    ' Returns a four-digit hex value
    Public Function HexWord(ByVal val As Integer) As String
        ' Two HexByte calls, one on the high byte and one on the low byte; &H1234 gives "1234". It
        ' is used for the PIN.
        HexWord = HexByte(val >> 8)
        HexWord += HexByte(val And &HFF)
    End Function

    ' Returns a two-digit BCD value
    Public Function BcdByte(ByVal Val As Byte) As String
        ' Shows a packed BCD byte as two decimal digits, high nibble first. Any nibble above 9 is
        ' shown as 9, so &H25 gives "25" and &H3F gives "39".
        Dim Digit As Byte
        BcdByte = ""
        Digit = Val \ 16
        If Digit > 9 Then Digit = 9
        BcdByte += Format(Digit, "")
        Digit = Val And &HF
        If Digit > 9 Then Digit = 9
        BcdByte += Format(Digit, "")
    End Function

    ' Add a status message so that it can be displayed 

    Public Sub ShowStatus(ByVal Msg As String)
        ' Only queues the message; Timer1_Tick displays it. Many calls during one long operation
        ' therefore each show for at least one tick, in order.
        StatusQueue.Enqueue(Msg)
    End Sub

    ''' <summary>
    ''' Reads a little-endian 16-bit word: the byte at Index is the low byte and the byte at Index +
    ''' 1 the high byte, so bytes &amp;H34, &amp;H12 give &amp;H1234. Index + 1 must lie inside
    ''' Buffer.
    ''' </summary>
    Function GetWord(ByVal Buffer() As Byte, ByVal Index As Integer) As UInt16
        Dim Value As Integer
        Value = Buffer(Index + 1)
        Value <<= 8
        Value += Buffer(Index)
        GetWord = Value
    End Function

    ''' <summary>
    ''' The inverse of GetWord: writes the low byte at Index and the high byte at Index + 1.
    ''' </summary>
    Sub SetWord(ByVal Buffer() As Byte, ByVal Index As Integer, ByVal Value As UInt16)

        Buffer(Index + 1) = Value >> 8
        Buffer(Index) = Value And &HFF

    End Sub

    ''' <summary>
    ''' Builds day/month/year text from three BCD bytes, stored as year at Index, month at Index + 1
    ''' and day at Index + 2. Bytes &amp;H24, &amp;H03, &amp;H15 give "15/03/24".
    ''' </summary>
    Function GetDate(ByVal Buffer() As Byte, ByVal Index As Integer) As String
        GetDate = BcdByte(Buffer(Index + 2)) & "/" & BcdByte(Buffer(Index + 1)) & "/" & BcdByte(Buffer(Index))
    End Function

    ' Convert to requested display units
    Function GetWeight(ByVal Value As Integer) As String
        ' In lb mode, the standard table and SWL weights map to fixed round figures, so they
        ' survive a round trip through WeightVal; the formula would give 626 for 284 and 501 for
        ' 227. Other values are kg × 2.205, rounded half up in integers: 300 gives (300 × 2205 +
        ' 500) \ 1000 = 662. In kg mode the number is returned as text.
        If (My.Settings.Units = "lb") Then
            Select Case Value
                Case 100
                    Return 220
                Case 150
                    Return 330
                Case 200
                    Return 440
                Case 227
                    Return 500
                Case 250
                    Return 550
                Case 284
                    Return 625
                Case Else
                    Dim LbVal As Long
                    LbVal = Value
                    LbVal *= 2205
                    LbVal += 500
                    LbVal \= 1000
                    Return Format(LbVal, "")
            End Select
        Else
            Return Format(Value, "")
        End If
    End Function

    ' Convert to internal units
    Function WeightVal(ByVal Weight As String) As Integer
        ' The inverse of GetWeight. The fixed lb figures map back exactly; 625 gives 284, where
        ' the formula would give 283. Other values are lb ÷ 2.205, rounded half up: "662" gives
        ' (662000 + 1102) \ 2205 = 300. Val reads leading digits only, so an empty or non-numeric
        ' string becomes 0.
        Dim Val As Integer = Microsoft.VisualBasic.Val(Weight)
        If (My.Settings.Units = "lb") Then

            Select Case Weight
                Case "220"
                    Return 100
                Case "330"
                    Return 150
                Case "440"
                    Return 200
                Case "500"
                    Return 227
                Case "550"
                    Return 250
                Case "625"
                    Return 284
                Case Else
                    Dim LbVal As Long
                    LbVal = Val
                    LbVal *= 1000
                    LbVal += 1102 ' 2205 / 2
                    LbVal \= 2205
                    Return Format(LbVal, "")
            End Select
        Else
            Return Val
        End If
    End Function

    ''' <summary>
    ''' Splits the text on "/" and needs exactly three parts, taken as day, month and year; any time
    ''' after the year is cut off at the first space. Each part is read as hex, so its decimal
    ''' digits become packed BCD, and only the low byte of the year is kept. For example,
    ''' "15/03/2024" stores &amp;H15, &amp;H03 and &amp;H24 at Index + 2, Index + 1 and Index.
    ''' Callers pass Date values, which become text in the current culture's format. It returns
    ''' False for any other shape or on a parse error.
    ''' </summary>
    Function SetDate(ByVal Buffer() As Byte, ByVal Index As Integer, ByVal Value As String) As Boolean

        Try

            ' The value should come in the format dd/MM/yyyy hh:mm:ss

            Dim DateList() As String = Value.Split("/")

            If DateList.Count = 3 Then

                ' Truncate the string at a space in case there is a time attached

                If DateList(2).Contains(" ") Then
                    DateList(2) = DateList(2).Substring(0, DateList(2).IndexOf(" "))
                End If

                ' Convert to BCD and store in the buffer

                Buffer(Index + 2) = Val("&H" & DateList(0)) ' Day
                Buffer(Index + 1) = Val("&H" & DateList(1)) ' Month
                Buffer(Index) = Val("&H" & DateList(2)) And &HFF ' Year

                Return True

            End If

        Catch ex As Exception

        End Try

        Return False

    End Function


    ' ============================================================ '
    '    Methods                                                   '
    ' ============================================================ '

    Sub EnableInterface()

        ' For SWL 284, UpdateSWL offers only that one choice, and its combo stays disabled. Import
        ' is disabled while connected; DisableInterface enables it again. The call to
        ' CheckParameters at the end sets the set button to match the current values.
        If (SWL <> 284) Then
            cbSWL.Enabled = True
        Else
            cbSWL.Enabled = False
        End If

        dtWarning.Enabled = True
        dtService.Enabled = True
        btnRelease.Enabled = True
        btnEvImport.Enabled = False
        btnEvUpdate.Enabled = True
        btnEvExport.Enabled = True

        btnCalibrate.Enabled = True
        mnuUpdateControl.Enabled = True
        mnuUpdateDrive.Enabled = True

        cbUsePIN.Enabled = True
        tbPIN.Enabled = True
        cbOverloadEnable.Enabled = True

        CheckParameters()

    End Sub

    ''' <summary>
    ''' Resets calibration only when it is idle (CalStep 0). During a run, CalStepSet(1) calls this
    ''' to lock the other controls while the step code manages the calibration buttons. Export stays
    ''' enabled, so a log already uploaded can still be saved after disconnecting.
    ''' </summary>
    Sub DisableInterface()

        If (CalStep = 0) Then
            CalStepSet(-1)
            btnCalibrate.Enabled = False
            btnCalCancel.Enabled = False
        End If

        btnSwlSet.Enabled = False
        cbSWL.Enabled = False
        dtWarning.Enabled = False
        dtService.Enabled = False
        btnRelease.Enabled = False
        btnEvUpdate.Enabled = False
        btnEvExport.Enabled = True
        btnEvImport.Enabled = True
        cbUsePIN.Enabled = False
        tbPIN.Enabled = False

        mnuUpdateControl.Enabled = False
        mnuUpdateDrive.Enabled = False

        cbOverloadEnable.Enabled = False

    End Sub

    ''' <summary>
    ''' Fills one WeightData row from record words. Only one row is appended per call, so rows must
    ''' be filled in order from 0. A weight of 0 or above 284 counts as erased: the row takes
    ''' DefaultWeight and both values become "Not Set". A/D values outside 0 to 1023 and multipliers
    ''' of 0 or 65535 also read as "Not Set". This matches the &amp;HFFFF that SetWeightData writes
    ''' for unset rows.
    ''' </summary>
    Public Sub UpdateWeightRow(ByVal RowNo As Integer, ByVal Weight As Integer, ByVal DefaultWeight As Integer, ByVal AtoD As Integer, ByVal Multiplier As Integer)

        Try

            If (WeightData.Rows.Count <= RowNo) Then
                Dim Row As DataRow = WeightData.NewRow
                WeightData.Rows.Add(Row)
            End If

            If Weight = 0 OrElse Weight > 284 Then
                WeightData.Rows(RowNo).Item("Weight") = DefaultWeight
            Else
                WeightData.Rows(RowNo).Item("Weight") = Weight
            End If

            If Weight = 0 OrElse Weight > 284 OrElse AtoD < 0 OrElse AtoD > 1023 Then
                WeightData.Rows(RowNo).Item("AtoD") = "Not Set"
            Else
                WeightData.Rows(RowNo).Item("AtoD") = Format(AtoD, "")
            End If

            If Weight = 0 OrElse Weight > 284 OrElse Multiplier <= 0 OrElse Multiplier = 65535 Then
                WeightData.Rows(RowNo).Item("Multiplier") = "Not Set"
            Else
                WeightData.Rows(RowNo).Item("Multiplier") = Format(Multiplier, "")
            End If


        Catch ex As Exception
            MsgBox("Error updating weight row " & Format(RowNo, "") & " - " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Copies all three columns. The source row is left as it was, so callers overwrite it
    ''' afterwards.
    ''' </summary>
    Sub MoveWeightRow(ByVal FromRow As Integer, ByVal ToRow As Integer)
        Try
            WeightData.Rows(ToRow).Item("Weight") = WeightData.Rows(FromRow).Item("Weight")
            WeightData.Rows(ToRow).Item("AtoD") = WeightData.Rows(FromRow).Item("AtoD")
            WeightData.Rows(ToRow).Item("Multiplier") = WeightData.Rows(FromRow).Item("Multiplier")
        Catch ex As Exception
            MsgBox("Error moving weight row " & Format(FromRow, "") & " to row " & Format(ToRow, "") & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a new table weight and marks its A/D and multiplier as unknown. The point must then be
    ''' calibrated again, or it is filled in by Calibrate's step 5.
    ''' </summary>
    Sub ClearWeightRow(ByVal RowNo As Integer, ByVal Weight As Integer)
        Try
            WeightData.Rows(RowNo).Item("Weight") = Weight
            WeightData.Rows(RowNo).Item("AtoD") = "Not Set"
            WeightData.Rows(RowNo).Item("Multiplier") = "Not Set"
        Catch ex As Exception
            MsgBox("Error clearing weight row " & Format(RowNo, "") & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rows 3 and 4 hold 220 and 250 for SWL 227, and 250 and 312 for SWL 284 (the same defaults
    ''' ReadParameters uses). When the layout changes, the existing 250 point is moved rather than
    ''' cleared, so its calibration survives. For example, when switching a 284 table to 227, row 4
    ''' is 312 and row 3 is 250, so row 3 moves to row 4 and row 3 is cleared to 220. Any other SWL
    ''' leaves the table unchanged.
    ''' </summary>
    Public Sub UpdateCalibrationTable(ByVal SWL As Integer)

        Try

            If SWL = 227 Then
                ' If the SWL is 227 then row 4 should be 250 and row 3 should be 220
                If WeightData.Rows(4).Item("Weight") <> 250 Then
                    If (WeightData.Rows(3).Item("Weight") = 250) Then
                        MoveWeightRow(3, 4)
                    Else
                        ClearWeightRow(4, 250)
                    End If
                    ClearWeightRow(3, 220)
                End If
            ElseIf SWL = 284 Then
                ' If the SWL is 284 then row 3 should be 250 and row 4 should be 312
                If WeightData.Rows(3).Item("Weight") <> 250 Then
                    If (WeightData.Rows(4).Item("Weight") = 250) Then
                        MoveWeightRow(4, 3)
                    Else
                        ClearWeightRow(3, 250)
                    End If
                    ClearWeightRow(4, 312)
                End If
            End If

        Catch ex As Exception
            MsgBox("Error updating calibration table: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The weight is converted to display units here; the A/D and multiplier text are copied
    ''' unchanged.
    ''' </summary>
    Public Sub AddWeightGridRow(ByVal Weight As Integer, ByVal AtoD As String, ByVal Multiplier As String)
        Try

            Dim nuRow As DataRow = WeightGrid.NewRow
            nuRow.Item("Weight") = GetWeight(Weight)
            nuRow.Item("AtoD") = AtoD
            nuRow.Item("Multiplier") = Multiplier
            WeightGrid.Rows.Add(nuRow)

        Catch ex As Exception
            MsgBox("Error adding weight grid row - " & ex.Message)

        End Try

    End Sub


    Public Sub UpdateWeightGrid()

        ' Update the calibration table

        Try

            ' Skipped until ReadParameters has loaded all five rows. The grid then gets six rows:
            ' the zero point built from ZeroOffset and KgMultiplier, followed by the five table
            ' rows.
            If WeightData IsNot Nothing AndAlso WeightData.Rows.Count = 5 Then

                WeightGrid.Clear()

                ' Add a row for the zero point

                AddWeightGridRow(0, ZeroOffset, KgMultiplier)


                For I As Integer = 0 To 4

                    AddWeightGridRow(WeightData.Rows(I).Item("Weight"), WeightData.Rows(I).Item("AtoD"), WeightData.Rows(I).Item("Multiplier"))

                Next

            End If

        Catch ex As Exception
            MsgBox("Error updating weight grid - " & ex.Message)

        End Try

    End Sub


    Public Sub UpdateCalibrationWeights()

        Try

            If (WeightData IsNot Nothing) Then

                If WeightData.Rows.Count = 5 Then

                    ' Lists the five table weights in display units, then "ALL". Calibrate
                    ' recognises "ALL" as non-numeric and treats it as a run over every row up to
                    ' the SWL.
                    cbWeight.Items.Clear()

                    For I As Integer = 0 To 4
                        cbWeight.Items.Add(GetWeight(WeightData.Rows(I).Item("Weight")))
                    Next

                    cbWeight.Items.Add("ALL")

                End If

            End If


        Catch ex As Exception
            MsgBox("Error updating calibration weights - " & ex.Message)

        End Try

    End Sub

    Public Sub UpdateSWL()

        Try

            If (WeightData IsNot Nothing) Then

                If WeightData.Rows.Count = 5 Then

                    cbSWL.Items.Clear()

                    ' An SWL of 284 gets a list containing only itself.
                    If (SWL = 284) Then

                        cbSWL.Items.Add("284")
                        cbSWL.SelectedIndex = 0

                    Else

                        cbSWL.Items.Add(GetWeight("100"))
                        cbSWL.Items.Add(GetWeight("150"))
                        cbSWL.Items.Add(GetWeight("200"))
                        cbSWL.Items.Add(GetWeight("227"))
                        Try
                            ' Tries an exact match first; if the text is not in the list, the
                            ' selection does not change.
                            cbSWL.SelectedItem = GetWeight(SWL)
                        Catch ex As Exception
                        End Try

                        If (GetWeight(SWL) <> cbSWL.SelectedItem) Then

                            ' No exact match, so the first choice not below the SWL is picked. For
                            ' an SWL of 180 kg, 100 and 150 are skipped and 200 is selected.
                            cbSWL.SelectedIndex = 0

                            While (cbSWL.SelectedItem <> GetWeight("284") AndAlso WeightVal(cbSWL.SelectedItem) < SWL)
                                cbSWL.SelectedIndex += 1
                            End While

                        End If

                    End If

                    lblCalSWL.Text = "Current SWL = " & cbSWL.SelectedItem & " " & My.Settings.Units

                End If

            End If


        Catch ex As Exception
            MsgBox("Error updating SWL - " & ex.Message)

        End Try

    End Sub


    ''' <summary>
    ''' Requests the 64-byte parameter record. Only when a reply of exactly that length arrives does
    ''' it copy the record into the form fields, WeightData and the controls; any other reply leaves
    ''' everything as it was.
    ''' </summary>
    Sub ReadParameters()

        Dim Buffer() As Byte
        Dim Checksum As Byte

        ' Read the parameters
        CommsTxRecord(16, &H7800, Nothing)

        Dim Result As UInt16

        Buffer = CommsRxRecord(Checksum, Result)

        If Buffer.Length = 64 Then

            ZeroOffset = GetWord(Buffer, IDX_ZERO_OFFSET)
            KgMultiplier = GetWord(Buffer, IDX_MULTIPLIER)
            SWL = GetWord(Buffer, IDX_SWL)
            TripPoint = GetWord(Buffer, IDX_TRIP_POINT)

            ' A trip point below the maximum means overload protection is on. Setting the checkbox
            ' raises its CheckedChanged handler, which runs CheckParameters before the rest of the
            ' record has been read, so CheckParameters runs again at the end.
            If (TripPoint < TRIP_POINT_MAX) Then
                cbOverloadEnable.Checked = True
            Else
                cbOverloadEnable.Checked = False
            End If

            ' Row offsets step by SIZE_TABLE_ROW, with the weight at +0, the multiplier at +2 and
            ' the A/D at +4. The defaults for erased rows differ only in rows 3 and 4: 250 and 312
            ' when the SWL is 284, and 220 and 250 otherwise.
            If (SWL = 284) Then

                ' Update the table

                UpdateWeightRow(0, GetWord(Buffer, IDX_TABLE_ROWS), 50, GetWord(Buffer, IDX_TABLE_ROWS + 4), GetWord(Buffer, IDX_TABLE_ROWS + 2))
                UpdateWeightRow(1, GetWord(Buffer, IDX_TABLE_ROWS + 6), 110, GetWord(Buffer, IDX_TABLE_ROWS + 10), GetWord(Buffer, IDX_TABLE_ROWS + 8))
                UpdateWeightRow(2, GetWord(Buffer, IDX_TABLE_ROWS + 12), 165, GetWord(Buffer, IDX_TABLE_ROWS + 16), GetWord(Buffer, IDX_TABLE_ROWS + 14))
                UpdateWeightRow(3, GetWord(Buffer, IDX_TABLE_ROWS + 18), 250, GetWord(Buffer, IDX_TABLE_ROWS + 22), GetWord(Buffer, IDX_TABLE_ROWS + 20))
                UpdateWeightRow(4, GetWord(Buffer, IDX_TABLE_ROWS + 24), 312, GetWord(Buffer, IDX_TABLE_ROWS + 28), GetWord(Buffer, IDX_TABLE_ROWS + 26))

            Else

                ' Update the table

                UpdateWeightRow(0, GetWord(Buffer, IDX_TABLE_ROWS), 50, GetWord(Buffer, IDX_TABLE_ROWS + 4), GetWord(Buffer, IDX_TABLE_ROWS + 2))
                UpdateWeightRow(1, GetWord(Buffer, IDX_TABLE_ROWS + 6), 110, GetWord(Buffer, IDX_TABLE_ROWS + 10), GetWord(Buffer, IDX_TABLE_ROWS + 8))
                UpdateWeightRow(2, GetWord(Buffer, IDX_TABLE_ROWS + 12), 165, GetWord(Buffer, IDX_TABLE_ROWS + 16), GetWord(Buffer, IDX_TABLE_ROWS + 14))
                UpdateWeightRow(3, GetWord(Buffer, IDX_TABLE_ROWS + 18), 220, GetWord(Buffer, IDX_TABLE_ROWS + 22), GetWord(Buffer, IDX_TABLE_ROWS + 20))
                UpdateWeightRow(4, GetWord(Buffer, IDX_TABLE_ROWS + 24), 250, GetWord(Buffer, IDX_TABLE_ROWS + 28), GetWord(Buffer, IDX_TABLE_ROWS + 26))

            End If

            ' These calls need the five rows just loaded, and UpdateSWL also needs the SWL read
            ' above.
            UpdateCalibrationWeights()
            UpdateWeightGrid()
            UpdateSWL()

            WarningDate = GetDate(Buffer, IDX_WARNING)
            ServiceDate = GetDate(Buffer, IDX_SERVICE)
            LastServiceDate = GetDate(Buffer, IDX_LAST_SERVICE)

            PIN = GetWord(Buffer, IDX_PIN)

            ' The PIN is stored so that its hex form is the four digits typed (see
            ' SendParameters); &H1234 shows as "1234".
            If (PIN <> &HFFFF) Then
                UsePin = True
                cbUsePIN.Checked = True
                tbPIN.Text = HexWord(PIN)
            Else
                UsePin = False
                cbUsePIN.Checked = False
                tbPIN.Text = ""
            End If

            CheckParameters()

        End If

    End Sub

    ''' <summary>
    ''' Writes the zero point in the table-row layout: weight 0, then KgMultiplier, then ZeroOffset
    ''' in the A/D slot.
    ''' </summary>
    Sub SetZeroData(ByVal Buffer() As Byte, ByVal Index As Integer)
        SetWord(Buffer, Index, 0)
        SetWord(Buffer, Index + 2, KgMultiplier)
        SetWord(Buffer, Index + 4, ZeroOffset)
    End Sub

    ''' <summary>
    ''' Packs WeightData row RowNo at Index. The multiplier and A/D are written only when both are
    ''' known; otherwise both become &amp;HFFFF, which UpdateWeightRow reads back as "Not Set". On
    ''' an error, a message is shown and any bytes already written stay in place.
    ''' </summary>
    Sub SetWeightData(ByVal RowNo As Integer, ByVal Buffer() As Byte, ByVal Index As Integer)

        Try

            SetWord(Buffer, Index, WeightData.Rows(RowNo).Item("Weight"))

            If WeightData.Rows(RowNo).Item("AtoD") <> "Not Set" AndAlso
                WeightData.Rows(RowNo).Item("Multiplier") <> "Not Set" Then

                SetWord(Buffer, Index + 2, Val(WeightData.Rows(RowNo).Item("Multiplier")))  ' Multiplier
                SetWord(Buffer, Index + 4, Val(WeightData.Rows(RowNo).Item("AtoD")))  ' A to D value

            Else

                SetWord(Buffer, Index + 2, &HFFFF) ' Multiplier
                SetWord(Buffer, Index + 4, &HFFFF) ' A to D value

            End If

        Catch ex As Exception
            MsgBox("Error setting weight data at row " & Format(RowNo, "") & " - " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reads, changes and writes back the parameter record, so only the trip point changes, and
    ''' sets it on the unit to TRIP_POINT_MAX. The local TripPoint hides the form field, which keeps
    ''' its value. Returns True when the value was already at the maximum, or when the write reply's
    ''' checksum is not 255.
    ''' </summary>
    Function ResetOverload() As Boolean

        Try

            Dim Buffer() As Byte
            Dim Checksum As Byte
            Dim Result As UInt16

            ' Read the parameters from the unit
            CommsTxRecord(16, &H7800, Nothing)
            Buffer = CommsRxRecord(Checksum, Result)

            If Buffer.Length = 64 Then

                Dim TripPoint As UInt16 = GetWord(Buffer, IDX_TRIP_POINT)
                If (TripPoint <> TRIP_POINT_MAX) Then
                    ' Set the trip point 
                    SetWord(Buffer, IDX_TRIP_POINT, TRIP_POINT_MAX)
                    CommsTxRecord(16, &H7800, Buffer)
                    Buffer = CommsRxRecord(Checksum, Result)
                    If Checksum = 255 Then
                        ErrorBox("Couldn't reset overload")
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If

            Else
                ErrorBox("Couldn't read parameters")
            End If

            Return False

        Catch ex As Exception
            ErrorBox("Error resetting overload - " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Does the same read, change and write as ResetOverload, but writes CalculateTripPoint's value
    ''' and also stores it in the form's TripPoint field. Calibrate's cancel step uses it to restore
    ''' the limit that ResetOverload cleared when calibration started.
    ''' </summary>
    Function SetOverload() As Boolean

        Try

            Dim Buffer() As Byte
            Dim Checksum As Byte
            Dim Result As UInt16

            ' Read the parameters from the unit
            CommsTxRecord(16, &H7800, Nothing)
            Buffer = CommsRxRecord(Checksum, Result)

            If Buffer.Length = 64 Then

                TripPoint = CalculateTripPoint()

                If (GetWord(Buffer, IDX_TRIP_POINT) <> TripPoint) Then

                    SetWord(Buffer, IDX_TRIP_POINT, TripPoint)

                    CommsTxRecord(16, &H7800, Buffer)

                    Buffer = CommsRxRecord(Checksum, Result)

                    If Checksum = 255 Then
                        ErrorBox("Couldn't set overload")
                    Else
                        Return True
                    End If

                Else
                    Return True
                End If

            Else
                ErrorBox("Couldn't read parameters")
            End If

            Return False

        Catch ex As Exception
            ErrorBox("Error setting overload - " & ex.Message)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Returns the A/D level at which the unit trips. It returns TRIP_POINT_MAX when overload is
    ''' disabled or the calculation throws; a KgMultiplier of 0 is one such case, because the result
    ''' overflows UInt16.
    ''' </summary>
    Function CalculateTripPoint() As UInt16

        CalculateTripPoint = TRIP_POINT_MAX ' i.e. Overload disabled

        Try

            Dim Result As Integer = WeightVal(cbSWL.SelectedItem)

            ' The target is the SWL plus 10%, rounded, which lands on a table weight for each SWL
            ' choice: 100 gives 110, 150 gives 165, 200 gives 220, 227 gives 250 (227 + 22.7), and
            ' 284 gives 312.
            Result += Result / 10.0
            Result = Int(Result + 0.5)

            If (cbOverloadEnable.Checked) Then

                ' First look up the point in the table

                For I As Integer = 0 To 4

                    ' Uses the measured A/D of the matching row when that row has one.
                    If Result = WeightData.Rows(I).Item("Weight") AndAlso WeightData.Rows(I).Item("AtoD") <> "Not Set" Then
                        CalculateTripPoint = Val(WeightData.Rows(I).Item("AtoD"))
                    End If

                Next

                ' No measured point, so the trip point is estimated from the zero offset and the
                ' multiplier. 36044.8 is 32768 × 1.1, so this converts 110% of the SWL into A/D
                ' counts above zero, on the same 32768 scale SendParameters uses for KgMultiplier.
                ' For SWL 200, multiplier 8192 and zero 100, it gives 36044.8 × 200 / 8192 + 100 =
                ' 880 + 100 = 980.
                If (CalculateTripPoint >= TRIP_POINT_MAX) Then
                    ' Calculate the trip point
                    CalculateTripPoint = (36044.8 * WeightVal(cbSWL.SelectedItem)) / KgMultiplier
                    CalculateTripPoint += ZeroOffset
                End If


            End If

            If (CalculateTripPoint > TRIP_POINT_MAX) Then
                CalculateTripPoint = TRIP_POINT_MAX
            End If

        Catch ex As Exception

            CalculateTripPoint = TRIP_POINT_MAX
        End Try

    End Function

    ''' <summary>
    ''' Builds a new 64-byte record from the form's state and sends it in one write; any byte not
    ''' set here is sent as zero. Returns False on a PIN or date error before sending, or when the
    ''' reply's checksum is 255.
    ''' </summary>
    Function SendParameters() As Boolean

        Dim Buffer(63) As Byte

        SetWord(Buffer, IDX_ZERO_OFFSET, ZeroOffset)

        ' The SWL is written in internal units, converted from the combo's display text.
        SetWord(Buffer, IDX_SWL, WeightVal(cbSWL.SelectedItem))

        If Me.cbUsePIN.Checked Then

            ' Check the PIN

            tbPIN.Text = tbPIN.Text.Trim
            ' The PIN must be exactly four characters, each 0 to 9. It is parsed as hex, so the
            ' digits become BCD: "1234" gives &H1234, which ReadParameters turns back into "1234"
            ' with HexWord.
            If Not tbPIN.Text.Length = 4 Then
                MsgBox("PIN should be 4 digits")
                Return False
            Else
                For Each Item In tbPIN.Text
                    If Item < "0" OrElse Item > "9" Then
                        MsgBox("PIN can only contain digits 0 to 9")
                        Return False
                    End If
                Next
                PIN = Val("&H" & tbPIN.Text)
                SetWord(Buffer, IDX_PIN, PIN)

                ' Store the service date and warning date
                ' incase the user disables PIN mode
                If Not SetDate(Buffer, IDX_WARNING, dtWarning.Value) Then
                    ' A picker value that cannot be stored is replaced with today's date and tried
                    ' once more.
                    dtWarning.Value = Now
                    If Not SetDate(Buffer, IDX_WARNING, dtWarning.Value) Then
                        MsgBox("Error setting default warning date")
                        Return False
                    End If
                End If
                If Not SetDate(Buffer, IDX_SERVICE, dtService.Value) Then
                    dtService.Value = Now
                    If Not SetDate(Buffer, IDX_SERVICE, dtService.Value) Then
                        MsgBox("Error setting default service date")
                        Return False
                    End If
                End If

            End If
        Else
            ' &HFFFF marks "no PIN". With the PIN off, both dates are required, and a bad one
            ' stops the send.
            SetWord(Buffer, IDX_PIN, &HFFFF)
            If Not SetDate(Buffer, IDX_WARNING, dtWarning.Value) Then
                MsgBox("Error setting warning date")
                Return False
            End If
            If Not SetDate(Buffer, IDX_SERVICE, dtService.Value) Then
                MsgBox("Error setting service date")
                Return False
            End If
        End If

        ' Each send stamps today's date as the last service date.
        dtLastService.Value = Now

        If Not SetDate(Buffer, IDX_LAST_SERVICE, dtLastService.Value) Then
            Return False
        End If

        Try
            ' The multiplier comes from row 0: 32768 × weight / (A/D − zero). Row 0 with weight
            ' 50, A/D "300" and zero 100 gives 32768 × 50 / 200 = 8192. An A/D of "Not Set", or
            ' one equal to the zero, throws, and the multiplier becomes 1. This must run before
            ' SetZeroData and CalculateTripPoint, since both use KgMultiplier.
            KgMultiplier = (32768 * WeightData.Rows(0).Item("Weight")) / (WeightData.Rows(0).Item("AtoD") - ZeroOffset)
        Catch ex As Exception
            KgMultiplier = 1
        End Try

        SetZeroData(Buffer, IDX_TABLE_ZERO)

        For I As Integer = 0 To 4
            SetWeightData(I, Buffer, IDX_TABLE_ROWS + (I * SIZE_TABLE_ROW))
        Next

        Dim Result As Integer = WeightVal(cbSWL.SelectedItem)
        Result += Result / 10.0
        Result = Int(Result + 0.5)

        TripPoint = CalculateTripPoint()

        SetWord(Buffer, IDX_TRIP_POINT, TripPoint)

        SetWord(Buffer, IDX_MULTIPLIER, KgMultiplier)

        ' Send the details
        CommsTxRecord(16, &H7800, Buffer)

        ' The labels are refreshed from the new values before the reply is read.
        ShowParameters()

        ' Read the result and get the checksum
        Dim Checksum As Byte
        Dim Result2 As UInt16
        Dim Result3() As Byte

        Result3 = CommsRxRecord(Checksum, Result2)

        ' A checksum of 255 is the failure reply; the returned data is not checked in any other
        ' way.
        If Checksum = 255 Then
            Return False
        End If

        Return True

    End Function


    ''' <summary>
    ''' Puts the fields on screen. The overload label marks the trip point "(Est.)" only when all
    ''' five rows have an A/D and none of them equals the trip point. The loop stops at the first
    ''' unset row or the first matching row.
    ''' </summary>
    Sub ShowParameters()

        lblZeroOffset.Text = "Zero Offset = " & Format(ZeroOffset, "")
        lblKgMultiplier.Text = "kg Multiplier = " & Format(KgMultiplier, "")

        ' Lookup the overload in the table

        If (TripPoint >= TRIP_POINT_MAX) Then
            lblOverload.Text = "Overload = Max"
        Else
            Dim Idx As Integer = 0
            While (Idx <= 4 AndAlso WeightData.Rows(Idx).Item("AtoD") <> "Not Set" AndAlso Val(WeightData.Rows(Idx).Item("AtoD")) <> TripPoint)
                Idx += 1
            End While

            If (Idx > 4) Then
                lblOverload.Text = "Overload = " & Format(TripPoint, "") & " (Est.)"
            Else
                lblOverload.Text = "Overload = " & Format(TripPoint, "")
            End If
        End If

        Try
            ' If a date fails to parse, that picker and any picker after it in this block keep
            ' their values. The last service date falls back to 01/01/2000 instead.
            dtWarning.Value = CDate(WarningDate)
            dtService.Value = CDate(ServiceDate)
        Catch ex As Exception

        End Try

        Try
            dtLastService.Value = CDate(LastServiceDate)
        Catch ex As Exception
            dtLastService.Value = CDate("01/01/2000")
        End Try

    End Sub

    ''' <summary>
    ''' Sends command 3 and reads the reply; any checksum other than 0 is reported as a failure. The
    ''' port stays open.
    ''' </summary>
    Sub Release()

        Dim Buffer(63) As Byte
        Dim Checksum As Byte
        Dim Result As UInt16

        ' Release the unit
        CommsTxRecord(3, IDX_PIN, Nothing)

        ' Read the result and check the checksum
        Buffer = CommsRxRecord(Checksum, Result)
        If Checksum <> 0 Then
            ErrorBox("Reset failed")
        End If

    End Sub

    ''' <summary>
    ''' Switches the link to setup mode and empties the receive buffer first, so bytes left over
    ''' from run-mode traffic are not read as the reply. Success needs a checksum of 1 and a
    ''' non-zero version, and it reloads the connection watchdog.
    ''' </summary>
    Function CheckConnection() As Boolean

        Dim Version As UInt16
        Dim Buffer() As Byte
        Dim Checksum As Byte

        ' Make sure we are in set-up mode
        RunMode = 0
        CommsRxPurge()


        ' Request the version number
        CommsTxRecord(1, 0, Nothing)

        ' Read the result and get the version number
        Buffer = CommsRxRecord(Checksum, Version)

        If Checksum = 1 AndAlso Version > 0 Then
            ConnectedVersion = Version
            ConnectionTimer = CONNECTION_TIMEOUT
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Leaves the form in the state the constructor starts from: port closed, version 0, button
    ''' reading Connect, and device controls disabled.
    ''' </summary>
    Sub Disconnect()

        ' Disconnect from the device
        CommsClose()

        ' Update the status
        btnConnect.Text = "Connect"
        ConnectedVersion = 0
        ShowStatus("Disconnected")

        ' Disable the interface
        DisableInterface()

    End Sub


    ''' <summary>
    ''' Tries the saved port first, then every other port, opening each one at 31250 and keeping the
    ''' first that passes CheckConnection. The saved port's entry is blanked once it fails, so the
    ''' second pass skips it. On success the port is left open and selected in the combo, whose
    ''' handler saves it as the new default. On failure, each port tried has been closed and the
    ''' result is False; an exception in the second pass also ends the search with False.
    ''' </summary>
    Function FindDevice() As Boolean

        Try

            Dim Ports() As String = CommsPortsGet()
            Dim I As Integer

            ' Look for the record port first

            For I = 0 To Ports.Count - 1
                If (Ports(I) = My.Settings.CommPort) Then
                    CommsOpen(Ports(I), 31250)
                    If (CommsIsOpen()) Then
                        Try
                            If (CheckConnection()) Then
                                cbCommPort.SelectedItem = Ports(I)
                                Return True
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    CommsClose()
                    Ports(I) = ""
                End If
            Next

            ' Look through the other ports

            For Each PortName In Ports

                If PortName <> "" Then
                    CommsOpen(PortName, 31250)
                    If (CommsIsOpen()) Then
                        If (CheckConnection()) Then
                            cbCommPort.SelectedItem = PortName
                            Return True
                        End If
                    End If
                    CommsClose()
                End If

            Next

        Catch ex As Exception

        End Try

        Return False

    End Function


    Sub ErrorBox(ByVal Msg As String)
        MsgBox(Msg, MsgBoxStyle.Exclamation, "Lift Tool")
    End Sub

    ' ============================================================ '
    '    Calibration                                               '
    ' ============================================================ '

    Sub CalStepSet(ByVal Value As Integer)

        ' Sets the step along with its prompt, buttons and timer, but does not advance anything
        ' itself. Calibrate moves forward on NEXT, and Timer1_Tick moves on from the measuring
        ' steps or cancels on a timeout. Whenever the calibrate button ends up enabled, it takes
        ' focus so that ENTER presses it.
        Me.CalStep = Value


        Select Case CalStep

            Case -1 ' Not connected

                ' Clear the calibration box
                tbCalibrate.Text = ""
                btnCalibrate.Text = "START"
                btnCalibrate.Enabled = False


            ' Going back to idle also re-enables the device controls that step 1 disabled.
            Case 0 ' Start

                tbCalibrate.Text = "Click START (or press ENTER) to start calibration."
                btnCalibrate.Text = "START"

                ' Enable the interface
                EnableInterface()

            Case 1

                ' Start calibration mode

                ' Disable the interface
                DisableInterface()
                btnCalCancel.Enabled = True

                ' Put the unit into run mode and get the user to remove the weight
                tbCalibrate.Text = "Please remove any weight, put unit into RUN mode and click NEXT (or press ENTER)."
                btnCalibrate.Text = "NEXT"
                ' Setting RunMode to -1 starts listening for run-mode A/D data; the user has 6000
                ' ticks to respond.
                RunMode = -1
                CalTimer = CALIBRATION_TIMEOUT

            Case 2, 4 ' Start measurement

                tbCalibrate.Text = "Measuring"
                ' 50 ticks of sampling (see Timer1_Tick); the button stays disabled until the next
                ' prompt.
                CalTimer = TICKS_PER_SEC * 5
                CalValue = 0
                CalReadings = 0
                btnCalibrate.Enabled = False

            Case 3

                ' This step is reached here from the zero measurement, so this average is the
                ' no-load reading. In an all-weights run, later weights return to step 3 directly
                ' from step 5 without running this code.
                If (CalRow = 0) Then
                    CalZero = CalValue / CalReadings
                End If

                tbCalibrate.Text = "Please attach the calibration weight " & GetWeight(CalWeight) & My.Settings.Units & ", wait for it to stop swinging and click NEXT (or press ENTER)."
                CalTimer = CALIBRATION_TIMEOUT
                btnCalibrate.Enabled = True


            Case 5

                ' Stores the average for the row just measured. If rows remain, it asks for the
                ' next row's weight by setting CalStep to 3 directly. After the last row, it
                ' switches the link back to setup mode and waits for NEXT, which Calibrate handles
                ' as step 5.
                CalPoint(CalRow) = CalValue / CalReadings
                CalTimer = CALIBRATION_TIMEOUT


                If (CalRow < CalAll) Then
                    CalRow += 1
                    CalStep = 3
                    CalWeight = WeightData.Rows(CalRow).Item("Weight")
                    tbCalibrate.Text = "Please attach the calibration weight " & GetWeight(CalWeight) & My.Settings.Units & ", wait for it to stop swinging and click NEXT (or press ENTER)."
                    btnCalibrate.Enabled = True
                Else
                    tbCalibrate.Text = "Please put the unit back into SETUP mode and click NEXT (or press ENTER)."
                    btnCalibrate.Enabled = True
                    ' Put the unit into setup mode
                    RunMode = 0
                End If

            Case 6

                tbCalibrate.Text = "Click NEXT (or press ENTER) to send updated values to the unit."
                CalTimer = CALIBRATION_TIMEOUT


            Case 10

                ' Abort calibration and put the unit back into setup mode
                tbCalibrate.Text = "Calibration cancelled or aborted." & vbCrLf & "Please put the unit back into SETUP mode and click NEXT (or press ENTER)."
                ' Reached on a timeout, a user cancel or an error. The prompt waits for NEXT so
                ' Calibrate can check the unit is back in setup mode; if nobody clicks within the
                ' timeout, Timer1_Tick does the same check.
                CalTimer = CALIBRATION_TIMEOUT
                btnCalibrate.Text = "NEXT"
                btnCalibrate.Enabled = True
                ' Put the unit into setup mode
                RunMode = 0

        End Select

        If (btnCalibrate.Enabled) Then btnCalibrate.Focus()

    End Sub

    ''' <summary>
    ''' Handles START or NEXT for the current step, from the button or from ENTER in the weight box.
    ''' It does nothing unless the port is open and an SWL has been read.
    ''' </summary>
    Sub Calibrate()
        If CommsIsOpen() AndAlso SWL <> 0 Then
            Select Case CalStep

                Case 0 ' Start

                    If cbSWL.SelectedIndex < 0 OrElse cbSWL.SelectedItem = "" Then
                        ErrorBox("Please select a valid SWL")

                    Else

                        Try

                            CalRow = 0
                            CalAll = 0

                            ' With no weight chosen, CalWeight is 0 and is rejected below. "ALL"
                            ' is the only non-numeric entry: CalAll becomes the first row whose
                            ' weight reaches the SWL, capped at 4, and the run starts at row 0.
                            ' With rows 50, 110, 165, 220 and 250 and an SWL of 200, rows 0 to 3
                            ' are measured.
                            If cbWeight.SelectedItem Is Nothing OrElse cbWeight.SelectedIndex < 0 Then
                                CalWeight = 0
                            ElseIf Not IsNumeric(cbWeight.SelectedItem) Then
                                ' If a calibration weight hasn't been input then we are calibrating to SWL
                                ' For this we do need to know the selected SWL
                                While WeightData.Rows(CalAll).Item("Weight") < WeightVal(cbSWL.SelectedItem) AndAlso CalAll < 4
                                    CalAll += 1
                                End While
                                CalWeight = WeightData.Rows(CalRow).Item("Weight")
                            ElseIf cbWeight.SelectedIndex >= 0 Then
                                CalWeight = WeightVal(cbWeight.SelectedItem)
                            Else
                                CalWeight = WeightVal(cbWeight.Text)
                            End If

                        Catch ex As Exception
                            CalWeight = 0
                        End Try

                        ' A single weight must lie between 50 and 110% of the SWL, rounded; for an
                        ' SWL of 200 the upper limit is 220.
                        If CalWeight < 50 OrElse
                            CalWeight > Int((WeightVal(cbSWL.SelectedItem) * 1.1) + 0.5) Then

                            ErrorBox("Please select or input a valid calibration weight")

                        Else

                            ' Existing calibration can be wiped here. Answering No keeps it, and
                            ' rows not measured in this run keep their values.
                            Dim Calibrated As Boolean = False
                            For I As Integer = 0 To 4
                                If WeightData.Rows(I).Item("AtoD") <> "Not Set" AndAlso WeightData.Rows(I).Item("Multiplier") <> "Not Set" Then
                                    Calibrated = True
                                End If
                            Next

                            If Calibrated Then
                                If MsgBox("Do you want to clear any existing calibration data and re-calibrate?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                    For I As Integer = 0 To 4
                                        WeightData.Rows(I).Item("AtoD") = "Not Set"
                                        WeightData.Rows(I).Item("Multiplier") = "Not Set"
                                    Next
                                End If
                            End If

                            ' Start calibration.
                            ' Put the unit in setup mode, stop the lift
                            ' and start to calibrate
                            ResetOverload()
                            ' ResetOverload writes the maximum trip point to the unit before it is
                            ' released for measuring. A calculated trip point is written back
                            ' later, by SendParameters in step 6 or by SetOverload in the cancel
                            ' step.
                            Release()
                            CalStepSet(1)
                        End If
                    End If

                Case 1, 3

                    ' Waits one second for run-mode data, then requires InSync before measuring;
                    ' otherwise calibration is cancelled.
                    Threading.Thread.Sleep(1000)
                    If Not InSync Then
                        RunMode = -1 ' The rotary control has been moved, revert to normal mode
                        CalStepSet(TICKS_PER_SEC)
                        ErrorBox("Unit is not in RUN mode, calibration aborted.")
                    Else
                        CalStepSet(CalStep + 1)
                    End If

                Case 5

                    ' Converts the raw zero average to table scale by dividing by 64. A zero
                    ' reading above the first measured point cancels calibration.
                    ZeroOffset = CalZero \ 64
                    If ZeroOffset > (CalPoint(0) / 64) Then
                        ErrorBox("Calibration zero error")
                        CalStepSet(TICKS_PER_SEC)
                    Else

                        Dim Multiplier As Integer

                        Dim LeastErr As Integer = &HFFFF
                        Dim BestMatch As Integer = 0
                        Dim [Error] As Integer

                        ' Single weight: the reading is stored on the table row picked by the
                        ' weight-difference loop, with multiplier 32768 × weight / (A/D − zero).
                        ' For 110 kg read at 400 with a zero of 100, this gives 32768 × 110 / 300
                        ' = 12014.
                        If CalAll = 0 Then
                            ' We are calibrating a specific weight
                            Try

                                ' First Match the calibration weight to
                                ' the value in the table
                                For I = 0 To 4
                                    [Error] = CalWeight - WeightData.Rows(I).Item("Weight")
                                    If (Math.Abs([Error]) < LeastErr) Then
                                        LeastErr = [Error]
                                        BestMatch = I
                                    End If
                                Next

                                Multiplier = Int(32768 * CalWeight / ((CalPoint(0) / 64) - ZeroOffset))

                                WeightData.Rows(BestMatch).Item("AtoD") = Format(Int(CalPoint(0) / 64), "")
                                WeightData.Rows(BestMatch).Item("Multiplier") = Format(Multiplier, "")

                            Catch ex As Exception
                                ErrorBox("Calibration Weight Error")
                                CalStepSet(TICKS_PER_SEC)
                                Exit Sub

                            End Try
                        Else
                            ' We are calibrating all weights
                            For I = 0 To CalAll

                                ' All weights: each row's multiplier is the slope to the next
                                ' measured row, and the last row uses the slope from the row
                                ' before it. Rows 50 and 110 read at 300 and 480 give 32768 × 60 /
                                ' 180 = 10922 for row 0. Two rows with the same reading make the
                                ' stored value overflow, and the catch reports it.
                                CalWeight = WeightData.Rows(I).Item("Weight")

                                Try

                                    If I = CalAll Then
                                        Multiplier = Int(32768 * (WeightData.Rows(I).Item("Weight") - WeightData.Rows(I - 1).Item("Weight")) / ((CalPoint(I) \ 64) - (CalPoint(I - 1) \ 64)))
                                    Else
                                        Multiplier = Int(32768 * (WeightData.Rows(I + 1).Item("Weight") - WeightData.Rows(I).Item("Weight")) / ((CalPoint(I + 1) \ 64) - (CalPoint(I) \ 64)))
                                    End If

                                Catch ex As Exception

                                    ErrorBox("Calibration weight error")
                                    CalStepSet(TICKS_PER_SEC)
                                    Exit Sub

                                End Try

                                WeightData.Rows(I).Item("AtoD") = Format(Int(CalPoint(I) / 64), "")
                                WeightData.Rows(I).Item("Multiplier") = Format(Multiplier, "")

                            Next
                        End If

                        ' Fills in every row still missing a value. The multiplier is the last one
                        ' seen at or before that row, or failing that, the last set one after it.
                        ' The A/D is extended from the row before (or from the zero offset for row
                        ' 0) and capped at &H3FF. For example, row 4 at 250, after row 3 at 220
                        ' with A/D 700 and multiplier 10000, gets 700 + 30 × 32768 / 10000 = 798.
                        Multiplier = &HFFFF
                        For I = 0 To 4
                            If WeightData.Rows(I).Item("Multiplier") <> "Not Set" Then
                                Multiplier = Val(WeightData.Rows(I).Item("Multiplier"))
                            End If
                            If WeightData.Rows(I).Item("AtoD") = "Not Set" OrElse
                                WeightData.Rows(I).Item("Multiplier") = "Not Set" OrElse
                                WeightData.Rows(I).Item("Multiplier") = 0 OrElse WeightData.Rows(I).Item("Multiplier") = &HFFFF Then

                                If Multiplier <= 0 OrElse Multiplier = &HFFFF Then
                                    For J = I To 4
                                        If WeightData.Rows(J).Item("Multiplier") <> "Not Set" Then
                                            Multiplier = Val(WeightData.Rows(J).Item("Multiplier"))
                                        End If
                                    Next
                                    If Multiplier <= 0 OrElse Multiplier = &HFFFF Then
                                        ErrorBox("Can't calculate multipliers")
                                        CalStepSet(TICKS_PER_SEC)
                                        Exit Sub
                                    End If
                                End If

                                WeightData.Rows(I).Item("Multiplier") = Format(Multiplier, "")

                                ' Calculate the A/D figure for each point with unknown calibration values
                                If I = 0 Then
                                    Dim AtoD As Integer = Int(ZeroOffset + (Val(WeightData.Rows(I).Item("Weight")) * 32768 / Multiplier))
                                    If AtoD > &H3FF Then AtoD = &H3FF
                                    WeightData.Rows(I).Item("AtoD") = AtoD
                                Else
                                    Dim AtoD = Int(WeightData.Rows(I - 1).Item("AtoD") + ((Val(WeightData.Rows(I).Item("Weight")) - Val(WeightData.Rows(I - 1).Item("Weight"))) * 32768 / Multiplier))
                                    If AtoD > &H3FF Then AtoD = &H3FF
                                    WeightData.Rows(I).Item("AtoD") = AtoD
                                End If

                            End If

                        Next

                        ' The unit should now be in setup mode. If it answers, the new values are
                        ' shown and then sent on the next NEXT; otherwise calibration is
                        ' cancelled.
                        If CheckConnection() Then
                            ShowParameters()
                            CalStepSet(6)
                        Else
                            CalStepSet(TICKS_PER_SEC)
                        End If

                    End If

                Case 6

                    ' Sends everything, including the recalculated trip point, rebuilds the grid
                    ' from the new table and returns to idle.
                    If CheckConnection() Then


                        If Not SendParameters() Then
                            ErrorBox("Couldn't set parameters")
                            CalStepSet(TICKS_PER_SEC)
                        Else

                            UpdateWeightGrid()

                            CalStepSet(0)

                        End If

                    Else
                        CalStepSet(TICKS_PER_SEC)
                    End If

                Case 10

                    ' Cancel: if the unit answers in setup mode, the trip point is written back
                    ' and calibration returns to idle; if it does not answer, the form
                    ' disconnects.
                    If Not CheckConnection() Then
                        ErrorBox("Unit is not in SETUP mode, disconnecting")
                        Disconnect()
                    Else
                        SetOverload()
                        UpdateWeightGrid()
                        CalStepSet(0)
                    End If

            End Select
        End If

    End Sub
    Private Sub btnCalibrate_Click(sender As Object, e As EventArgs) Handles btnCalibrate.Click

        Calibrate()

    End Sub


    Private Sub cbSWL_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSWL.SelectedIndexChanged
        ' Enables the set button only when a port is open and the choice differs from the stored
        ' SWL; CheckParameters may still turn it off later.
        If (WeightVal(cbSWL.SelectedItem) <> SWL) Then
            If CommsIsOpen() Then btnSwlSet.Enabled = True
        End If
    End Sub

    Private Sub btnCalCancel_Click(sender As Object, e As EventArgs) Handles btnCalCancel.Click

        ' When not connected, calibration is reset to -1. During a run (any step above 0), the
        ' user confirms before the cancel step; from idle, the prompts are simply reset.
        If Not CommsIsOpen() OrElse ConnectedVersion = 0 Then
            CalStepSet(-1)
        Else
            If CalStep > 0 Then
                If MsgBox("Cancel calibration?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    CalStepSet(TICKS_PER_SEC)
                End If
            Else
                CalStepSet(0)
            End If
        End If

    End Sub

    Private Sub btnSwlSet_Click(sender As Object, e As EventArgs) Handles btnSwlSet.Click


        ' Row 4's weight shows which table layout is loaded: 312 for SWL 284 and 250 otherwise. A
        ' layout change needs a confirmed UpdateCalibrationTable. The parameters are sent either
        ' way, then read back so the form shows what the unit holds.
        Dim NeedsCal As Boolean = False

        If WeightVal(cbSWL.SelectedItem) = 284 Then
            If (WeightData.Rows(4).Item("Weight") <> 312) Then
                NeedsCal = True
            End If
        Else
            If (WeightData.Rows(4).Item("Weight") <> 250) Then
                NeedsCal = True
            End If
        End If

        If NeedsCal Then
            If MsgBox("If you select this SWL the unit must be re-calibrated" & vbCrLf &
                      "Do you want to continue ?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                UpdateCalibrationTable(cbSWL.SelectedItem)

            End If
        End If

        If Not SendParameters() Then
            ErrorBox("Couldn't set parameters")
        End If

        ReadParameters()
        ShowParameters()

    End Sub

    Private Sub TabCalibration_VisibleChanged(sender As Object, e As EventArgs) Handles TabCalibration.VisibleChanged
        ' Keeps focus on the calibrate button while it is usable, so ENTER follows the prompts.
        If TabCalibration.Visible Then
            If (btnCalibrate.Enabled) Then btnCalibrate.Focus()
        End If
    End Sub

    Private Sub cbWeight_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbWeight.SelectedIndexChanged
        If (btnCalibrate.Enabled) Then btnCalibrate.Focus()
    End Sub

    Private Sub cbWeight_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cbWeight.KeyPress
        ' ENTER typed in the weight box acts as START or NEXT.
        If (e.KeyChar = vbCr) Then Calibrate()
    End Sub

    Private Sub tbCalibrate_GotFocus(sender As Object, e As EventArgs) Handles tbCalibrate.GotFocus
        If (btnCalibrate.Enabled) Then btnCalibrate.Focus()
    End Sub

    ' ============================================================ '
    '    Event Methods                                             '
    ' ============================================================ '

    Function UploadEvents() As Boolean

        ' Downloads the event log into a new Records list, one record at a time, indexed from 0. A
        ' reply whose first byte is 255 ends the log, as does reaching &H1000 (4096) records; both
        ' return True. An empty reply stops with False, and the records read so far stay in
        ' Records.
        Dim Item As Integer = 0
        Dim Finished As Boolean = False
        Dim Result() As Byte
        Dim Checksum As Byte
        Dim Value As UInt16

        If Not CommsIsOpen() Then
            Return False
        End If

        Records = New ArrayList

        While (Not Finished)

            ' Send a download request
            ShowStatus("Reading Log Record " & Format(Item, "X"))
            CommsTxRecord(19, Item, Nothing)
            Result = CommsRxRecord(Checksum, Value)

            If (Result.Length > 0) Then
                If Result(0) <> 255 And Item < &H1000 Then
                    Dim NuElement(31) As Byte
                    ' Keeps the first 32 bytes of each reply, which is the length the event
                    ' decoder and the BIN export use.
                    Array.Copy(Result, 0, NuElement, 0, 32)
                    Records.Add(NuElement)
                    Item += 1
                Else
                    ShowStatus(Format(Item, "") & " records uploaded")
                    Return True
                End If
            Else
                MsgBox("No response to request for upload")
                Finished = True
            End If

        End While

        Return False

    End Function


    Sub InitEventData()

        ' Mono's grid sizes the columns it is dropping unless they fill, and fails when the Day
        ' view sized them to their cells.
        dgEvents.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        dgEvents.DataMember = Nothing

        ' Column names for the weight totals include the current unit name, so the set is rebuilt
        ' whenever units change (see UpdateUnits).
        EventData = New DataSet()
        EventData.Tables.Add("Events")

        EventData.Tables.Add("Day")
        EventData.Tables.Add("Overspeed")
        EventData.Tables.Add("Clock")
        EventData.Tables.Add("Service")

        Dim EventTable As DataTable = EventData.Tables("Events")

        ' Declare columns

        EventTable.Columns.Add("Type", GetType(String))
        EventTable.Columns.Add("Date", GetType(String))

        EventTable = Nothing

        Dim DayTable As DataTable = EventData.Tables("Day")
        DayTable.Columns.Add("Date", GetType(String))
        DayTable.Columns.Add("Lifts", GetType(Integer))
        DayTable.Columns.Add("Lift Secs", GetType(Integer))
        DayTable.Columns.Add(My.Settings.Units & " Secs", GetType(Integer))
        DayTable.Columns.Add(My.Settings.Units & " Peak", GetType(Integer))
        DayTable.Columns.Add("Amp Secs", GetType(Integer))
        DayTable.Columns.Add("Amps Peak", GetType(Integer))
        DayTable.Columns.Add("Overload Attempts", GetType(Integer))
        DayTable.Columns.Add("Tape Twists", GetType(Integer))
        DayTable.Columns.Add("Emergency Ops", GetType(Integer))
        DayTable.Columns.Add("Emergency Lowers", GetType(Integer))
        DayTable.Columns.Add("Battery Min", GetType(Single))
        DayTable.Columns.Add("Battery Max", GetType(Single))
        DayTable.Columns.Add("Battery Low Time", GetType(Integer))
        DayTable = Nothing

        Dim OverspeedTable As DataTable = EventData.Tables("Overspeed")
        OverspeedTable.Columns.Add("Date", GetType(String))
        OverspeedTable.Columns.Add("Time", GetType(String))
        OverspeedTable.Columns.Add("Load", GetType(Integer))
        OverspeedTable = Nothing

        Dim ClockTable As DataTable = EventData.Tables("Clock")
        ClockTable.Columns.Add("Date", GetType(String))
        ClockTable.Columns.Add("Time", GetType(String))
        ClockTable.Columns.Add("New Date", GetType(String))
        ClockTable.Columns.Add("New Time", GetType(String))
        ClockTable = Nothing

        Dim ServiceTable As DataTable = EventData.Tables("Service")
        ServiceTable.Columns.Add("Date", GetType(String))
        ServiceTable.Columns.Add("New Service Date", GetType(String))
        ServiceTable.Columns.Add("New Warning Date", GetType(String))
        ServiceTable = Nothing

    End Sub


    ''' <summary>
    ''' Decodes Records into the event tables. Every record adds a row to Events, and byte 0 selects
    ''' the type: 1 is a day summary, 2 overspeed, 3 clock adjust, 4 service, and anything else is
    ''' shown as ?n?. Known types also add a row to their own table. Day records are summed into a "
    ''' Totals" row, which is added after all the days.
    ''' </summary>
    Sub UpdateEventData()

        InitEventData()

        If Records IsNot Nothing AndAlso Records.Count > 0 Then
            Dim DayRow As DataRow = EventData.Tables("Day").NewRow
            DayRow.Item("Date") = " Totals"
            DayRow.Item("Lifts") = 0
            DayRow.Item("Lift Secs") = 0
            DayRow.Item(My.Settings.Units & " Secs") = 0
            DayRow.Item(My.Settings.Units & " Peak") = 0
            DayRow.Item("Amp Secs") = 0
            DayRow.Item("Amps Peak") = 0
            DayRow.Item("Overload Attempts") = 0
            DayRow.Item("Tape Twists") = 0
            DayRow.Item("Emergency Ops") = 0
            DayRow.Item("Emergency Lowers") = 0
            ' The minimum starts high and the maximum at 0, so the first day's battery readings
            ' replace them.
            DayRow.Item("Battery Min") = 100
            DayRow.Item("Battery Max") = 0
            DayRow.Item("Battery Low Time") = 0

            For I As Integer = 0 To Me.Records.Count - 1

                Dim NuRecord As DataRow = Me.EventData.Tables("Events").NewRow


                ' Bytes 1 to 3 are BCD day, month and year. They are built as day/month/year, the
                ' order CDate reads dates in. If parsing fails, the raw string is kept.
                Dim EventTime As String = ""

                ' Convert the time and date into a date format
                EventTime &= Records(I)(1) \ 16 & (Records(I)(1) And 15) & "/" ' Day
                EventTime &= Records(I)(2) \ 16 & (Records(I)(2) And 15) & "/" ' Month
                EventTime &= Format(Records(I)(3), "X") ' Year

                Try
                    Dim Result As Date = CDate(EventTime)
                    EventTime = Format(Result, "dd MMM yyyy")

                Catch ex As Exception

                End Try

                NuRecord.Item("Date") = EventTime

                Select Case Records(I)(0)
                    Case 1
                        NuRecord.Item("Type") = "Day"

                        Dim DayRecord As DataRow = Me.EventData.Tables("Day").NewRow
                        DayRecord.Item("Date") = EventTime
                        ' Day fields are little-endian, low byte first: bytes 4 and 5 holding &H10
                        ' and &H02 give &H0210 = 528 lifts.
                        DayRecord.Item("Lifts") = Records(I)(4) + (Records(I)(5) * 256)
                        DayRow.Item("Lifts") += DayRecord.Item("Lifts")
                        DayRecord.Item("Lift Secs") = Records(I)(6) + (Records(I)(7) * 256)
                        DayRow.Item("Lift Secs") += DayRecord.Item("Lift Secs")
                        ' Weight totals pass through GetWeight, so they are in the display unit;
                        ' this 24-bit value uses bytes 8 to 10.
                        DayRecord.Item(My.Settings.Units & " Secs") = GetWeight(Records(I)(8) + (Records(I)(9) * 256) + (Records(I)(10) * 65536))
                        DayRow.Item(My.Settings.Units & " Secs") += DayRecord.Item(My.Settings.Units & " Secs")
                        DayRecord.Item(My.Settings.Units & " Peak") = GetWeight(Records(I)(11) + (Records(I)(12) * 256))
                        If DayRecord.Item(My.Settings.Units & " Peak") > DayRow.Item(My.Settings.Units & " Peak") Then
                            DayRow.Item(My.Settings.Units & " Peak") = DayRecord.Item(My.Settings.Units & " Peak")
                        End If

                        ' Amps (is this a value/10 or an actual value?) 
                        DayRecord.Item("Amp Secs") = Records(I)(13) + (Records(I)(14) * 256) + (Records(I)(15) * 65536)
                        DayRow.Item("Amp Secs") += DayRecord.Item("Amp Secs")
                        ' Peak amps are divided by 10 and the battery words by 20 (a word of 250
                        ' gives 12.5); the low battery time is doubled.
                        DayRecord.Item("Amps Peak") = (Records(I)(16) + (Records(I)(17) * 256)) / 10
                        If DayRecord.Item("Amps Peak") > DayRow.Item("Amps Peak") Then
                            DayRow.Item("Amps Peak") = DayRecord.Item("Amps Peak")
                        End If

                        DayRecord.Item("Overload Attempts") = Records(I)(18)
                        DayRow.Item("Overload Attempts") += DayRecord.Item("Overload Attempts")
                        DayRecord.Item("Tape Twists") = Records(I)(19)
                        DayRow.Item("Tape Twists") += DayRecord.Item("Tape Twists")
                        DayRecord.Item("Emergency Ops") = Records(I)(20)
                        DayRow.Item("Emergency Ops") += DayRecord.Item("Emergency Ops")
                        DayRecord.Item("Emergency Lowers") = Records(I)(21)
                        DayRow.Item("Emergency Lowers") += DayRecord.Item("Emergency Lowers")
                        DayRecord.Item("Battery Min") = (Records(I)(22) + (Records(I)(23) * 256)) / 20
                        If DayRecord.Item("Battery Min") < DayRow.Item("Battery Min") Then
                            DayRow.Item("Battery Min") = DayRecord.Item("Battery Min")
                        End If

                        DayRecord.Item("Battery Max") = (Records(I)(24) + (Records(I)(25) * 256)) / 20
                        If DayRecord.Item("Battery Max") > DayRow.Item("Battery Max") Then
                            DayRow.Item("Battery Max") = DayRecord.Item("Battery Max")
                        End If

                        DayRecord.Item("Battery Low Time") = (Records(I)(26) + (Records(I)(27) * 256)) * 2
                        DayRow.Item("Battery Low Time") += DayRecord.Item("Battery Low Time")

                        Me.EventData.Tables("Day").Rows.Add(DayRecord)

                    Case 2
                        NuRecord.Item("Type") = "Overspeed"
                        Dim Overspeed As DataRow = Me.EventData.Tables("Overspeed").NewRow
                        Overspeed.Item("Date") = EventTime
                        ' Each time is two BCD bytes, each printed as two digits with a colon
                        ' between them.
                        Overspeed.Item("Time") = Records(I)(4) \ 16 & (Records(I)(4) And 15) & ":" &
                        Records(I)(5) \ 16 & (Records(I)(5) And 15)
                        ' The load is stored high byte first here, unlike the day record fields.
                        Overspeed.Item("Load") = (Records(I)(6) * 256) + Records(I)(7)
                        Me.EventData.Tables("Overspeed").Rows.Add(Overspeed)

                    Case 3
                        NuRecord.Item("Type") = "Clock Adjust"
                        Dim ClockDate As DataRow = Me.EventData.Tables("Clock").NewRow
                        Dim ClockTime As String = ""
                        ClockDate.Item("Date") = EventTime

                        ClockDate.Item("Time") = Records(I)(4) \ 16 & (Records(I)(4) And 15) & ":" &
                        Records(I)(5) \ 16 & (Records(I)(5) And 15)

                        ' The new date takes its day from byte 8, month from byte 7 and year from
                        ' byte 6. If CDate rejects the text, the raw digits are kept.
                        ClockTime = Records(I)(8) \ 16 & (Records(I)(8) And 15) & "/" &
                        Records(I)(7) \ 16 & (Records(I)(7) And 15) & "/" &
                        Records(I)(6) \ 16 & (Records(I)(6) And 15)

                        Try
                            Dim Result As Date = CDate(ClockTime)
                            ClockDate.Item("New Date") = Format(Result, "dd MMM yyyy")

                        Catch ex As Exception
                            ClockDate.Item("New Date") = ClockTime
                        End Try

                        ClockDate.Item("New Time") = Records(I)(9) \ 16 & (Records(I)(9) And 15) & ":" &
                        Records(I)(10) \ 16 & (Records(I)(10) And 15)

                        Me.EventData.Tables("Clock").Rows.Add(ClockDate)

                    Case 4
                        NuRecord.Item("Type") = "Service"
                        Dim ServiceDate As DataRow = Me.EventData.Tables("Service").NewRow
                        ServiceDate.Item("Date") = EventTime
                        Dim ServiceEventDate As String = ""
                        ' The service date comes from bytes 6, 5 and 4, and the warning date from
                        ' bytes 9, 8 and 7, each as day/month/year.
                        ServiceEventDate = Records(I)(6) \ 16 & (Records(I)(6) And 15) & "/" ' Day
                        ServiceEventDate &= Records(I)(5) \ 16 & (Records(I)(5) And 15) & "/" ' Month
                        ServiceEventDate &= Records(I)(4) \ 16 & (Records(I)(4) And 15) ' Year

                        Try
                            Dim Result As Date = CDate(ServiceEventDate)
                            ServiceDate.Item("New Service Date") = Format(Result, "dd MMM yyyy")

                        Catch ex As Exception
                            ServiceDate.Item("New Service Date") = ServiceEventDate
                        End Try

                        ServiceEventDate = Records(I)(9) \ 16 & (Records(I)(9) And 15) & "/" ' Day
                        ServiceEventDate &= Records(I)(8) \ 16 & (Records(I)(8) And 15) & "/" ' Month
                        ServiceEventDate &= Records(I)(7) \ 16 & (Records(I)(7) And 15) ' Year

                        Try
                            Dim Result As Date = CDate(ServiceEventDate)
                            ServiceDate.Item("New Warning Date") = Format(Result, "dd MMM yyyy")

                        Catch ex As Exception
                            ServiceDate.Item("New Warning Date") = ServiceEventDate
                        End Try

                        Me.EventData.Tables("Service").Rows.Add(ServiceDate)

                    Case Else
                        NuRecord.Item("Type") = "?" & Format(Records(I)(0), "") & "?"

                End Select

                Me.EventData.Tables("Events").Rows.Add(NuRecord)

            Next

            ' The totals row is added last, so it follows the day rows in the table.
            Me.EventData.Tables("Day").Rows.Add(DayRow)

        End If

    End Sub

    Sub UpdateEventGrid()

        ' Binds the grid to the whole DataSet and picks the table from the event type combo;
        ' "All", or any other entry, shows Events. AutoSizeColumnsMode is set before DataMember
        ' for each table: Day uses DisplayedCells and the others use Fill. Nothing is bound until
        ' records exist.
        If Records IsNot Nothing AndAlso Records.Count > 0 Then

            dgEvents.DataSource = Me.EventData

            Select Case (cbEventType.SelectedItem)
                Case "Day"
                    dgEvents.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                    dgEvents.DataMember = "Day"

                Case "Overspeed"
                    dgEvents.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    dgEvents.DataMember = "Overspeed"

                Case "Clock Adjust"
                    dgEvents.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    dgEvents.DataMember = "Clock"

                Case "Service"
                    dgEvents.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    dgEvents.DataMember = "Service"

                Case Else
                    dgEvents.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
                    dgEvents.DataMember = "Events"
                    dgEvents.Columns("Type").Visible = True
            End Select

            dgEvents.AutoResizeColumns()

        End If

    End Sub

    Private Sub btnEvUpdate_Click(sender As Object, e As EventArgs) Handles btnEvUpdate.Click

        ' Uploads the log again and rebuilds the tables only when the upload completed.
        If UploadEvents() Then
            UpdateEventData()
            UpdateEventGrid()
        End If

    End Sub

    ' ============================================================ '
    '    Settings                                                  '
    ' ============================================================ '

    Sub CheckParameters()
        ' Enables the set button when any control differs from the values last read: the dates,
        ' the SWL, the overload state or trip point, PIN on or off, or the PIN digits. An
        ' exception while comparing also enables it. While disconnected, the button is disabled.
        ' In PIN mode the date pickers are hidden and the PIN box is enabled.
        Dim BtnEnable As Boolean = False

        If CommsIsOpen() Then

            Try
                If dtWarning.Value <> CDate(WarningDate) Then BtnEnable = True
                If dtService.Value <> CDate(ServiceDate) Then BtnEnable = True

                If (WeightVal(cbSWL.SelectedItem) <> SWL) Then BtnEnable = True

                If (cbOverloadEnable.Checked) Then
                    ' With overload on, the trip point the current settings would give is compared
                    ' with the stored one. With overload off, any stored limit below the maximum
                    ' needs sending.
                    If (TripPoint <> CalculateTripPoint()) Then
                        BtnEnable = True
                    End If
                Else
                    If (TripPoint < TRIP_POINT_MAX) Then
                        BtnEnable = True
                    End If
                End If
            Catch ex As Exception
                BtnEnable = True
            End Try

            ' Check the PIN configuration

            If cbUsePIN.Checked <> UsePin Then BtnEnable = True

            If (cbUsePIN.Checked) Then
                dtService.Visible = False
                dtWarning.Visible = False
                tbPIN.Enabled = True
                lblServiceDate.Visible = False
                lblWarnDate.Visible = False
                lblPIN.Enabled = True
            Else
                dtService.Visible = True
                dtWarning.Visible = True
                tbPIN.Enabled = False
                lblServiceDate.Visible = True
                lblWarnDate.Visible = True
                lblPIN.Enabled = False
            End If

            Try
                If cbUsePIN.Checked Then
                    ' The typed PIN is parsed as hex so it can be compared with the stored BCD
                    ' form.
                    If Val("&H" & tbPIN.Text) <> PIN Then
                        BtnEnable = True
                    End If
                End If
            Catch ex As Exception

            End Try

        End If


        If (BtnEnable) Then
            btnSwlSet.Enabled = True
        Else
            btnSwlSet.Enabled = False
        End If

    End Sub

    Private Sub dtWarning_ValueChanged(sender As Object, e As EventArgs) Handles dtWarning.ValueChanged
        CheckParameters()
    End Sub

    Private Sub dtService_ValueChanged(sender As Object, e As EventArgs) Handles dtService.ValueChanged
        CheckParameters()
    End Sub

    Private Sub cbEventType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbEventType.SelectedIndexChanged
        UpdateEventGrid()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnEvExport.Click

        ' BIN writes the raw 32 bytes of each record, which is the format btnEvImport_Click reads
        ' back. CSV writes what the grid currently shows (the selected event type), with headers
        ' quoted and any cell holding ':' or '/' quoted. XML writes the whole DataSet with its
        ' schema. The writers are closed after the Try, so a failure still releases the file.
        Dim SaveDialog As New SaveFileDialog
        SaveDialog.Filter = "CSV Files (*.CSV)|*.CSV|XML Files (*.XML)|*.XML|Binary Files (*.BIN)|*.BIN"

        If SaveDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            Dim DataFile As StreamWriter = Nothing
            Dim WriteStream As BinaryWriter = Nothing

            Try

                If (Path.GetExtension(SaveDialog.FileName).ToUpper = ".BIN") Then

                    WriteStream = New BinaryWriter(New FileStream(SaveDialog.FileName, FileMode.Create))

                    For I As Integer = 0 To Records.Count - 1
                        For J As Integer = 0 To 31 ' Make sure we only write 32 bytes per record
                            WriteStream.Write(Records(I)(J))
                        Next
                    Next
                    WriteStream.Close()
                Else
                    DataFile = New StreamWriter(SaveDialog.FileName)
                    If (Path.GetExtension(SaveDialog.FileName).ToUpper = ".CSV") Then
                        Dim RowOut As String

                        RowOut = ""
                        For I As Integer = 0 To dgEvents.Columns.Count - 1
                            RowOut &= """" & dgEvents.Columns(I).HeaderText & """"
                            If (I < dgEvents.Columns.Count - 1) Then
                                RowOut &= ","
                            End If
                        Next
                        DataFile.WriteLine(RowOut)

                        For Row As Integer = 0 To dgEvents.Rows.Count - 1
                            RowOut = ""
                            For Col As Integer = 0 To dgEvents.Columns.Count - 1
                                Dim Cell As String = dgEvents.Rows(Row).Cells(Col).Value
                                If Cell.Contains(":") OrElse Cell.Contains("/") Then
                                    Cell = """" & Cell & """"
                                End If
                                RowOut &= Cell
                                If (Col < dgEvents.Columns.Count - 1) Then
                                    RowOut &= ","
                                End If
                            Next
                            DataFile.WriteLine(RowOut)
                        Next
                    Else
                        EventData.WriteXml(DataFile, XmlWriteMode.WriteSchema)
                    End If
                End If

            Catch ex As Exception
                MsgBox("Problem writing " & SaveDialog.FileName & "-" & ex.Message)
            End Try

            If Not DataFile Is Nothing Then DataFile.Close()
            If Not WriteStream Is Nothing Then WriteStream.Close()

        End If

    End Sub

    Private Sub btnEvImport_Click(sender As Object, e As EventArgs) Handles btnEvImport.Click

        Dim FileOpen As New OpenFileDialog
        FileOpen.Filter = "Binary Files (*.BIN)|*.BIN"

        If FileOpen.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            Try

                ' Reads 32-byte blocks (IDX_TABLE_ROWS is 32, the record size the BIN export
                ' writes) until a read comes up short, so a trailing partial record is dropped. A
                ' new buffer is allocated after each add because Records keeps a reference to the
                ' array.
                Dim ReadStream As New BinaryReader(New FileStream(FileOpen.FileName, FileMode.Open))
                Dim Buffer(IDX_TABLE_ROWS - 1) As Byte
                Records = New ArrayList
                While (ReadStream.Read(Buffer, 0, IDX_TABLE_ROWS) = IDX_TABLE_ROWS)
                    Records.Add(Buffer)
                    Buffer = New Byte(IDX_TABLE_ROWS - 1) {}
                End While
                ReadStream.Close()

                UpdateEventData()
                UpdateEventGrid()


            Catch ex As Exception
                MsgBox("Problem reading " & FileOpen.FileName & "-" & ex.Message)
            End Try

        End If

    End Sub

    Private Sub tbSerialNo_TextChanged(sender As Object, e As EventArgs)
        CheckParameters()
    End Sub

    Private Sub mnuUpdateControl_Click_1(sender As Object, e As EventArgs) Handles mnuUpdateControl.Click
        ' Both firmware items act only while the port is open, passing the chosen HEX file and an
        ' area number to DownloadArea.
        If (CommsIsOpen()) Then

            Dim Firmware As New OpenFileDialog
            Firmware.Filter = "Hex Files (*.HEX)|*.HEX"
            Firmware.Title = "Control Firmware"

            If (Firmware.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                DownloadArea(Firmware.FileName, 16) ' Control Firmware
            End If

        End If

    End Sub

    Private Sub mnuUpdateDrive_Click(sender As Object, e As EventArgs) Handles mnuUpdateDrive.Click
        If (CommsIsOpen()) Then

            Dim Firmware As New OpenFileDialog
            Firmware.Filter = "Hex Files (*.HEX)|*.HEX"
            Firmware.Title = "Drive Firmware"

            If (Firmware.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                DownloadArea(Firmware.FileName, Form1.IDX_TABLE_ROWS) ' Drive Firmware
            End If

        End If
    End Sub


    Private Sub cbOverloadEnable_CheckedChanged(sender As Object, e As EventArgs) Handles cbOverloadEnable.CheckedChanged
        CheckParameters()
    End Sub

    Private Sub CbAutoComm_CheckedChanged(sender As Object, e As EventArgs) Handles cbAutoComm.CheckedChanged
        ' The setting is saved first so UpdateSerialPorts locks or unlocks the port combo to match
        ' it.
        My.Settings.AutoCommPort = cbAutoComm.Checked
        UpdateSerialPorts()
    End Sub

    Public Sub UpdateUnits()

        ' Refreshes everything that shows weights or unit names. The event data is rebuilt rather
        ' than just redrawn because two Day column names include the unit.
        lblCalUnits.Text = My.Settings.Units
        lblSwlUnits.Text = My.Settings.Units

        UpdateEventData()

        UpdateEventGrid()

        UpdateCalibrationWeights()

        UpdateWeightGrid()

        UpdateSWL()

    End Sub


    Private Sub OptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsToolStripMenuItem.Click

        Dim NewOptions As New dlgOptions

        Try
            NewOptions.cbUnits.SelectedItem = My.Settings.Units
        Catch ex As Exception
            NewOptions.cbUnits.SelectedItem = "kg"
        End Try

        If (NewOptions.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then


            ' Units change only when the dialog returns OK with a different choice, and then every
            ' unit-dependent view is rebuilt.
            If (My.Settings.Units <> NewOptions.cbUnits.SelectedItem) Then

                My.Settings.Units = NewOptions.cbUnits.SelectedItem
                UpdateUnits()

            End If

        End If

    End Sub

    Private Sub cbUsePIN_CheckedChanged(sender As Object, e As EventArgs) Handles cbUsePIN.CheckedChanged

        ' Turning the PIN on with an empty box fills it with the PIN last read, shown as four hex
        ' digits.
        If cbUsePIN.Checked AndAlso tbPIN.Text = "" Then
            tbPIN.Text = HexWord(PIN)
        End If

        CheckParameters()

    End Sub

    Private Sub tbPIN_TextChanged(sender As Object, e As EventArgs) Handles tbPIN.TextChanged
        CheckParameters()
    End Sub


End Class
