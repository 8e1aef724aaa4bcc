''' <summary>
''' Jobs 1, 12 and 13: the main window, About and Exit.
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub StartsDisconnectedListingPortsAndKeepsSettings()
        WithForm(
            Sub(Main, Boxes)
                ' On start, the status bar shows Disconnected and Release is disabled.
                Assert.Equal("Disconnected", StatusAfter(Main, "Disconnected"))
                Assert.Equal("Connect", Main.btnConnect.Text)
                Assert.False(Main.btnRelease.Enabled)
                ' The port list holds exactly the ports that Comms reports.
                Assert.Equal(Comms.CommsPortsGet(), Main.cbCommPort.Items.Cast(Of String).ToArray())

                ' Flipping the box writes the setting at once, and while it is checked the port
                ' list is disabled. It is left unchecked for later tests.
                Main.cbAutoComm.Checked = Not LiftTest.My.Settings.AutoCommPort
                Assert.Equal(Main.cbAutoComm.Checked, LiftTest.My.Settings.AutoCommPort)
                Assert.Equal(Not Main.cbAutoComm.Checked, Main.cbCommPort.Enabled)
                Main.cbAutoComm.Checked = False
            End Sub)

        ' What the first run saves comes back, a setting read at its default included. The test
        ' host's settings file is found by a mark saved in it, and removed to make a first run.
        Dim Saved As New LiftTest.My.MySettings()
        ' A new GUID marks this test host's file, so Single finds that one user.config, and it
        ' throws if none or several contain it.
        Dim Mark As String = Guid.NewGuid().ToString()
        Saved.CommPort = Mark
        Saved.Save()
        Dim Store As New DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))
        Store.GetFiles("user.config", SearchOption.AllDirectories).Single(Function(F) File.ReadAllText(F.FullName).Contains(Mark)).Delete()
        ' With the file gone, a new instance reads the defaults, kg for Units.
        Saved = New LiftTest.My.MySettings()
        Assert.Equal("kg", Saved.Units)
        Saved.CommPort = "/dev/ttyUSB0"
        Saved.Save()
        ' A fresh instance loads the saved port and still gives the default Units.
        Dim Loaded As New LiftTest.My.MySettings()
        Assert.Equal("/dev/ttyUSB0", Loaded.CommPort)
        Assert.Equal("kg", Loaded.Units)
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductAndVersion()
        ' This is set on the form's thread and read only after WithForm has joined that thread.
        Dim Shown As String = ""
        WithForm(
            Sub(Main, Boxes)
                Boxes.Reply(New Action(Of Form)(
                    Sub(About)
                        Dim Box = CType(About, LiftTest.AboutBox1)
                        Shown = Box.lblProductName.Text & " " & Box.lblVersion.Text
                        Box.OKButton.PerformClick()
                    End Sub))
                Main.AboutToolStripMenuItem.PerformClick()
            End Sub)
        Assert.Equal("LiftTest Version 1.0.0.0", Shown)
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindowAndThePort()
        Using Stand As New Unit()
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    ' Exit disposes the form and also closes the port.
                    Main.ExitToolStripMenuItem.PerformClick()
                    Assert.True(Main.IsDisposed)
                    Assert.False(Comms.CommsIsOpen())
                End Sub)
        End Using
    End Sub

End Class
