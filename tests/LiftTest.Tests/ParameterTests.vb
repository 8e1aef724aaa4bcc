''' <summary>
''' Job 6, Set All, and job 11, the units, against the stand-in's parameter record.
''' </summary>
Public Class ParameterTests

    ''' <summary>
    ''' This reads a 16-bit value low byte first, so the bytes 150, 0 give 150.
    ''' </summary>
    Public Shared Function Word(ByVal Record() As Byte, ByVal Index As Integer) As Integer
        Return Record(Index) + Record(Index + 1) * 256
    End Function

    <Fact>
    Public Sub SetAllSendsTheRecordAndShowsItReadBack()
        ' With the units set to kilograms, the chosen 150 is sent unconverted.
        LiftTest.My.Settings.Units = "kg"
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    Assert.True(Main.cbOverloadEnable.Enabled)
                    Main.cbSWL.SelectedItem = "150"
                    Main.dtWarning.Value = #3/1/2027#
                    Main.dtService.Value = #4/2/2027#
                    Main.cbOverloadEnable.Checked = True
                    Main.cbUsePIN.Checked = True
                    Main.tbPIN.Text = "1234"
                    Main.btnSwlSet.PerformClick()

                    ' The parameter record is the block written with the control command at
                    ' 0x7800.
                    Dim Record() As Byte = Stand.Written(16)(&H7800)
                    Assert.Equal(150, Word(Record, 4))
                    ' The warning and service dates take one BCD byte each for year, month and
                    ' day, so 3/1/2027 becomes 27 03 01.
                    Assert.Equal(New Byte() {&H27, 3, 1, &H27, 4, 2}, Record.Skip(6).Take(6).ToArray())
                    ' The four PIN digits are stored as the BCD word 0x1234, low byte first.
                    Assert.Equal(&H1234, Word(Record, 17))
                    ' Bytes 14 to 16 hold today as the last service date, in the same BCD form.
                    Assert.Equal(Date.Today.ToString("yyMMdd"), String.Concat(Record.Skip(14).Take(3).Select(Function(B) B.ToString("X2"))))
                    ' With no calibration the trip point can only be estimated, beyond the A/D: off.
                    Assert.Equal(&H400, Word(Record, 12))

                    ' These checks show that the form was reloaded from the record the unit read
                    ' back.
                    Assert.Equal("150", Main.cbSWL.SelectedItem)
                    Assert.Equal(#3/1/2027#, Main.dtWarning.Value.Date)
                    Assert.Equal(#4/2/2027#, Main.dtService.Value.Date)
                    Assert.Equal(Date.Today, Main.dtLastService.Value.Date)
                    Assert.True(Main.cbUsePIN.Checked)
                    Assert.Equal("1234", Main.tbPIN.Text)
                    Assert.Equal("Overload = Max", Main.lblOverload.Text)
                    ' Set is disabled again once the record has been sent, and no message box came
                    ' up.
                    Assert.False(Main.btnSwlSet.Enabled)
                    Assert.Empty(Boxes.Seen)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub APinOfOtherThanFourDigitsSendsNothing()
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    Main.cbUsePIN.Checked = True
                    Main.tbPIN.Text = "123"
                    Main.btnSwlSet.PerformClick()
                    ' A three-digit PIN brings up two message boxes and writes nothing at all.
                    Assert.Equal({"PIN should be 4 digits", "Couldn't set parameters"}, Boxes.Seen)
                    Assert.Empty(Stand.Written(16))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub OptionsShowsEveryWeightInTheUnitsChosen()
        LiftTest.My.Settings.Units = "kg"
        ' The unit starts with an event log, so the events grid has weights to convert.
        Using Stand As New Unit("--log " & Unit.LogFile(EventTests.Records))
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    Main.cbEventType.SelectedItem = "Day"
                    ' The first Options opening picks lb and OK, and the second picks kg and
                    ' Cancel.
                    Boxes.Reply(Units("lb", "OK_Button"), Units("kg", "Cancel_Button"))
                    Main.OptionsToolStripMenuItem.PerformClick()
                    Assert.Equal("lb", LiftTest.My.Settings.Units)

                    ' The SWL list, its selection, the weights grid and the event columns are all
                    ' redrawn in pounds, and the column headers carry the unit name.
                    Assert.Equal({"220", "330", "440", "500"}, Main.cbSWL.Items.Cast(Of String))
                    Assert.Equal("440", Main.cbSWL.SelectedItem)
                    Assert.Equal("lb", Main.lblSwlUnits.Text)
                    Assert.Equal({"0", "110", "243", "364", "485", "550"}, ConnectTests.Column(Main.dgWeights, "Weight"))
                    Assert.Equal({"11025", "22050", "33075"}, ConnectTests.Column(Main.dgEvents, "lb Secs"))
                    Assert.Equal({"397", "440", "440"}, ConnectTests.Column(Main.dgEvents, "lb Peak"))

                    ' Cancel keeps the units.
                    Main.OptionsToolStripMenuItem.PerformClick()
                    Assert.Equal("lb", LiftTest.My.Settings.Units)
                    Assert.Empty(Boxes.Seen)
                End Sub)
        End Using
        ' Settings outlive the test, so kg is restored for the tests that follow.
        LiftTest.My.Settings.Units = "kg"
    End Sub

    ''' <summary>
    ''' This builds the Action queued for the Options dialog. Controls(Button) finds the button by
    ''' its Name among the form's direct children only.
    ''' </summary>
    Shared Function Units(ByVal Choice As String, ByVal Button As String) As Action(Of Form)
        Return Sub(Options)
                   CType(Options, LiftTest.dlgOptions).cbUnits.SelectedItem = Choice
                   CType(Options.Controls(Button), Button).PerformClick()
               End Sub
    End Function

End Class
