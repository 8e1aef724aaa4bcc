Imports System.Reflection

''' <summary>
''' Jobs 2 to 5 against the stand-in unit: Connect, its errors, Auto, Disconnect and the
''' one-minute check, Release and Reconnect.
''' </summary>
Public Class ConnectTests

    Const CONNECTED As String = "Connected to version 01.23"

    Shared Sub Settings(ByVal Auto As Boolean, ByVal Port As String)
        LiftTest.My.Settings.AutoCommPort = Auto
        LiftTest.My.Settings.CommPort = Port
        LiftTest.My.Settings.Units = "kg"
    End Sub

    Shared Function Column(ByVal Grid As DataGridView, ByVal Name As String) As String()
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(R) CStr(R.Cells(Name).Value)).ToArray()
    End Function

    <Fact>
    Public Sub ConnectsOnTheChosenPortAndShowsTheUnit()
        Settings(False, Unit.PORT)
        ' A two-record log file, whose records show up below as one Day and one Overspeed event.
        Using Stand As New Unit("--log " & Unit.LogFile({1, &H15, 3, &H24}, {2, &H16, 3, &H24}))
            WithForm(
                Sub(Main, Boxes)
                    Assert.Equal(Unit.PORT, Main.cbCommPort.SelectedItem)
                    Main.btnConnect.PerformClick()

                    Assert.Equal(CONNECTED, StatusAfter(Main, CONNECTED))
                    Assert.Equal("2 records uploaded", StatusAfter(Main, "2 records uploaded"))
                    Assert.Equal("Disconnect", Main.btnConnect.Text)
                    Assert.True(Main.btnRelease.Enabled)
                    Assert.Equal("200", Main.cbSWL.SelectedItem)
                    Assert.Equal(#6/1/2027#, Main.dtWarning.Value.Date)
                    Assert.Equal(#12/1/2027#, Main.dtService.Value.Date)
                    Assert.Equal(#1/15/2026#, Main.dtLastService.Value.Date)
                    Assert.Equal({"0", "50", "110", "165", "220", "250"}, Column(Main.dgWeights, "Weight"))
                    Assert.Equal("Not Set", Main.dgWeights.Rows(5).Cells("AtoD").Value)
                    Assert.Equal({"Day", "Overspeed"}, Column(Main.dgEvents, "Type"))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub TellsNoUnitFromAUnitLeftInRunMode()
        Settings(False, Unit.PORT)
        For Each Test In {New String() {"--off", ""}, New String() {"", "run"}}
            Using Stand As New Unit(Test(0))
                If Test(1) <> "" Then Stand.Send(Test(1))
                WithForm(
                    Sub(Main, Boxes)
                        Main.btnConnect.PerformClick()
                        Assert.Equal("Disconnected", StatusAfter(Main, "Disconnected"))
                        Assert.False(Comms.CommsIsOpen())
                        Assert.StartsWith(If(Test(1) = "run", "Unit is in RUN mode", "No unit detected"), Boxes.Seen.Single())
                    End Sub)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ListsAPortOnDropDownAndTellsWhenItWillNotOpen()
        Settings(False, "")
        WithForm(
            Sub(Main, Boxes)
                Assert.DoesNotContain(Unit.PORT, Main.cbCommPort.Items.Cast(Of String))
                Using Stand As New Unit()
                    Main.cbCommPort.DroppedDown = True
                    Main.cbCommPort.DroppedDown = False
                    Main.cbCommPort.SelectedItem = Unit.PORT
                End Using
                Assert.Equal(Unit.PORT, LiftTest.My.Settings.CommPort)
                Main.btnConnect.PerformClick()
                Assert.Equal({"Problem opening " & Unit.PORT}, Boxes.Seen)
                Assert.Equal("Connect", Main.btnConnect.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub AutoFindsTheUnitOrSaysNoDevice()
        Settings(True, "")
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    ' With Auto on, the port box is disabled; Connect searches the ports and
                    ' selects the one that answers.
                    Assert.False(Main.cbCommPort.Enabled)
                    Main.btnConnect.PerformClick()
                    Assert.Equal(CONNECTED, StatusAfter(Main, CONNECTED))
                    Assert.Equal(Unit.PORT, Main.cbCommPort.SelectedItem)
                    Main.btnConnect.PerformClick()

                    Stand.Dispose()
                    Main.btnConnect.PerformClick()
                    Assert.Equal({"No device detected"}, Boxes.Seen)
                End Sub)
        End Using
        LiftTest.My.Settings.AutoCommPort = False
    End Sub

    <Fact>
    Public Sub DisconnectsByHandAndWhenTheUnitStopsAnswering()
        Settings(False, Unit.PORT)
        ' Not in a Using block, because the unit is disposed partway through the test.
        Dim Stand As New Unit()
        WithForm(
            Sub(Main, Boxes)
                Main.btnConnect.PerformClick()
                Assert.Equal(CONNECTED, StatusAfter(Main, CONNECTED))
                Main.btnConnect.PerformClick()
                Assert.Equal("Disconnected", StatusAfter(Main, "Disconnected"))
                Assert.False(Comms.CommsIsOpen())

                Main.btnConnect.PerformClick()
                Assert.Equal(CONNECTED, StatusAfter(Main, CONNECTED))
                Stand.Dispose()
                ' The minute is cut to its last ticks; the check itself runs as it does each minute.
                GetType(LiftTest.Form1).GetField("ConnectionTimer", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Main, 3)
                Assert.Equal("Disconnected", StatusAfter(Main, "Disconnected"))
                Assert.Equal("Connect", Main.btnConnect.Text)
                Assert.False(Comms.CommsIsOpen())
                ' A failed minute check disconnects without showing any box.
                Assert.Empty(Boxes.Seen)
            End Sub)
    End Sub

    <Fact>
    Public Sub ReleaseShowsTheLiveReadingThenReconnects()
        Settings(False, Unit.PORT)
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    Main.btnConnect.PerformClick()
                    Assert.Equal(CONNECTED, StatusAfter(Main, CONNECTED))
                    Main.btnRelease.PerformClick()
                    Assert.Equal("Run Mode", StatusAfter(Main, "Run Mode"))
                    Assert.Contains("cmd 3 addr 0011", Stand.Output())
                    Assert.True(WaitFor(Function() Main.lblAtoD.Text = "A/D = 50"), Main.lblAtoD.Text)
                    Stand.Send("load 100")
                    ' The label shows the 10-bit reading, 50 + 2 × 100 = 250, not the frame word
                    ' of 250 × 64 = 16000.
                    Assert.True(WaitFor(Function() Main.lblAtoD.Text = "A/D = 250"), Main.lblAtoD.Text)
                    Assert.Equal("Reconnect", Main.btnConnect.Text)

                    Stand.Send("setup")
                    Main.btnConnect.PerformClick()
                    Assert.Equal(CONNECTED, StatusAfter(Main, CONNECTED))
                    Assert.Equal("Disconnect", Main.btnConnect.Text)
                    ' Reconnecting clears the live reading.
                    Assert.Equal("", Main.lblAtoD.Text)
                End Sub)
        End Using
    End Sub

End Class
