''' <summary>
''' Jobs 1, 11 and 12 without a unit: the main window, Options and About.
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub StartsDisconnectedListingPortsAndKeepsSettings()
        LiftTest.My.Settings.Units = "kg"
        WithForm(
            Sub(Main)
                Assert.Equal("Disconnected", StatusAfter(Main, "Disconnected"))
                Assert.Equal("Connect", Main.btnConnect.Text)
                Assert.False(Main.btnRelease.Enabled)
                Assert.Equal(Comms.CommsPortsGet(), Main.cbCommPort.Items.Cast(Of String).ToArray())

                Main.cbAutoComm.Checked = Not LiftTest.My.Settings.AutoCommPort
                Assert.Equal(Main.cbAutoComm.Checked, LiftTest.My.Settings.AutoCommPort)
                Assert.Equal(Not Main.cbAutoComm.Checked, Main.cbCommPort.Enabled)
                Main.cbAutoComm.Checked = False
            End Sub)

        ' What the first run saves comes back, a setting read at its default included.
        Dim Saved As New LiftTest.My.MySettings()
        Saved.Save()
        Dim Store As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))
        Store.GetFiles("user.config", SearchOption.AllDirectories).OrderBy(Function(F) F.LastWriteTimeUtc).Last().Delete()
        Saved = New LiftTest.My.MySettings()
        Assert.Equal("kg", Saved.Units)
        Saved.CommPort = "/dev/ttyUSB0"
        Saved.Save()
        Dim Loaded As New LiftTest.My.MySettings()
        Assert.Equal("/dev/ttyUSB0", Loaded.CommPort)
        Assert.Equal("kg", Loaded.Units)
    End Sub

    <Fact>
    Public Sub OptionsChangesTheUnitsShown()
        LiftTest.My.Settings.Units = "kg"
        WithForm(
            Sub(Main)
                Using Boxes As New Dialogs(New Action(Of Form)(
                    Sub(Options)
                        CType(Options, LiftTest.dlgOptions).cbUnits.SelectedItem = "lb"
                        CType(Options, LiftTest.dlgOptions).OK_Button.PerformClick()
                    End Sub))
                    Main.OptionsToolStripMenuItem.PerformClick()
                End Using
                Assert.Equal("lb", LiftTest.My.Settings.Units)
                Assert.Equal("lb", Main.lblSwlUnits.Text)

                Using Boxes As New Dialogs(New Action(Of Form)(
                    Sub(Options)
                        CType(Options, LiftTest.dlgOptions).cbUnits.SelectedItem = "kg"
                        CType(Options, LiftTest.dlgOptions).Cancel_Button.PerformClick()
                    End Sub))
                    Main.OptionsToolStripMenuItem.PerformClick()
                End Using
                Assert.Equal("lb", LiftTest.My.Settings.Units)
            End Sub)
        LiftTest.My.Settings.Units = "kg"
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductAndVersion()
        Dim Shown As String = ""
        WithForm(
            Sub(Main)
                Using Boxes As New Dialogs(New Action(Of Form)(
                    Sub(About)
                        Dim Box = CType(About, LiftTest.AboutBox1)
                        Shown = Box.lblProductName.Text & " " & Box.lblVersion.Text
                        Box.OKButton.PerformClick()
                    End Sub))
                    Main.AboutToolStripMenuItem.PerformClick()
                End Using
            End Sub)
        Assert.Equal("LiftTest Version 1.0.0.0", Shown)
    End Sub

End Class
