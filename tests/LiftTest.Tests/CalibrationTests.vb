''' <summary>
''' Job 14: the calibration steps, driven on the page that Form1 takes off its tab strip.
''' </summary>
Public Class CalibrationTests

    ''' <summary>
    ''' Reads Count words spaced two bytes apart from byte Index through ParameterTests.Word; Index
    ''' 26 and Count 18 cover bytes 26 to 61, six rows of weight, multiplier and A/D.
    ''' </summary>
    Shared Function Words(ByVal Record() As Byte, ByVal Index As Integer, ByVal Count As Integer) As Integer()
        Return Enumerable.Range(0, Count).Select(Function(I) ParameterTests.Word(Record, Index + I * 2)).ToArray()
    End Function

    ''' <summary>
    ''' Clicks Calibrate and waits up to Seconds for the prompt box to start with Prompt; on failure
    ''' the message is what the box holds. Steps that wait on the unit's mode or load get 10
    ''' seconds.
    ''' </summary>
    Shared Sub NextStep(ByVal Main As LiftTest.Form1, ByVal Prompt As String, Optional ByVal Seconds As Double = 1)
        Main.btnCalibrate.PerformClick()
        Assert.True(WaitFor(Function() Main.tbCalibrate.Text.StartsWith(Prompt), Seconds), Main.tbCalibrate.Text)
    End Sub

    <Fact>
    Public Sub CalibratesFromItsReadingsAndCancelPutsTheOverloadBack()
        ' Units are set first because the prompts matched below name the weight as "110kg".
        LiftTest.My.Settings.Units = "kg"
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    ' The calibration page starts off the tab strip, so the test adds it back
                    ' itself after connecting.
                    Assert.DoesNotContain(Main.TabCalibration, Main.TabControl1.TabPages.Cast(Of TabPage))
                    Unit.Connect(Main)
                    Main.TabControl1.TabPages.Add(Main.TabCalibration)
                    Main.TabControl1.SelectedTab = Main.TabCalibration

                    Main.cbSWL.SelectedItem = "100"
                    Main.cbWeight.SelectedItem = "110"
                    NextStep(Main, "Please remove any weight, put unit into RUN mode")
                    Stand.Send("run")
                    NextStep(Main, "Please attach the calibration weight 110kg", 10)
                    Stand.Send("load 110")
                    NextStep(Main, "Please put the unit back into SETUP mode", 10)
                    Stand.Send("setup")
                    NextStep(Main, "Click NEXT (or press ENTER) to send")
                    NextStep(Main, "Click START")

                    ' Zero 50 and 110 kg at 270 give 32768 * 110 / 220; the other rows follow.
                    Dim Record() As Byte = Stand.Written(16)(&H7800)
                    Assert.Equal({50, 16384, 100}, Words(Record, 0, 3))
                    Assert.Equal({0, 16384, 50,
                                  50, 16384, 150, 110, 16384, 270, 165, 16384, 380, 220, 16384, 490, 250, 16384, 550},
                                 Words(Record, 26, 18))
                    Assert.Equal("Zero Offset = 50", Main.lblZeroOffset.Text)
                    Assert.Equal(&H400, ParameterTests.Word(Record, 12))

                    ' Overload on: the trip point is the A/D of the row at 110% of the SWL, 110 kg.
                    Main.TabControl1.SelectedTab = Main.TabDetails
                    Main.cbOverloadEnable.Checked = True
                    Main.btnSwlSet.PerformClick()
                    ' 110% of SWL 100 is 110 kg, and that row's A/D is 270, which becomes the
                    ' written trip point.
                    Assert.Equal(270, ParameterTests.Word(Stand.Written(16)(&H7800), 12))
                    Assert.Equal("Overload = 270", Main.lblOverload.Text)

                    ' Starting again takes the overload off; Cancel puts it back.
                    Main.TabControl1.SelectedTab = Main.TabCalibration
                    Main.cbWeight.SelectedItem = "110"
                    ' The two queued answers go, in order, to the two message boxes that are
                    ' checked at the end.
                    Boxes.Reply(DialogResult.No, DialogResult.Yes)
                    NextStep(Main, "Please remove any weight")
                    ' Starting a new calibration writes the trip point back to 0x400 before the
                    ' first prompt.
                    Assert.Equal(&H400, ParameterTests.Word(Stand.Written(16)(&H7800), 12))
                    Main.btnCalCancel.PerformClick()
                    Assert.StartsWith("Calibration cancelled", Main.tbCalibrate.Text)
                    Stand.Send("setup")
                    NextStep(Main, "Click START")
                    ' After Cancel, the trip point 270 has been written back by the time START is
                    ' prompted.
                    Assert.Equal(270, ParameterTests.Word(Stand.Written(16)(&H7800), 12))
                    ' Boxes.Seen lists every message box shown, in order, so any extra box fails
                    ' here.
                    Assert.Equal({"Do you want to clear any existing calibration data and re-calibrate?", "Cancel calibration?"}, Boxes.Seen)
                End Sub)
        End Using
    End Sub

End Class
