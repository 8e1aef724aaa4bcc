Imports System.Xml

''' <summary>
''' Jobs 7 to 9: the event log read from the stand-in, its views, Export and Import.
''' </summary>
Public Class EventTests

    ''' <summary>
    ''' Two days (15 and 16 March 2024), an overspeed, a clock change and a service change.
    ''' </summary>
    Public Shared ReadOnly Records As Byte()() = {
        New Byte() {1, &H15, 3, &H24, 12, 0, &H2C, 1, &H88, &H13, 0, 180, 0, &H84, 3, 0, 125, 0, 1, 2, 0, 1, 250, 0, 14, 1, 30, 0},
        New Byte() {1, &H16, 3, &H24, 8, 0, 100, 0, &H10, &H27, 0, 200, 0, 100, 0, 0, 140, 0, 0, 0, 1, 0, 240, 0, 10, 1, 0, 0},
        New Byte() {2, &H16, 3, &H24, &H10, &H45, 0, &HD2},
        New Byte() {3, &H17, 3, &H24, 9, &H30, &H24, 3, &H18, &H10, 5},
        New Byte() {4, &H18, 3, &H24, &H25, 6, 1, &H25, 5, 1}}

    ''' <summary>
    ''' Selecting the type refreshes dgEvents, and each row becomes its cell texts joined by commas.
    ''' </summary>
    Shared Function Rows(ByVal Main As LiftTest.Form1, ByVal Show As String) As String()
        Main.cbEventType.SelectedItem = Show
        Return Main.dgEvents.Rows.Cast(Of DataGridViewRow).
            Select(Function(R) String.Join(",", R.Cells.Cast(Of DataGridViewCell).Select(Function(C) C.Value.ToString()))).ToArray()
    End Function

    ''' <summary>
    ''' In the Day view, the " Totals" row adds some columns, such as 12 + 8 = 20 and 5000 + 10000 =
    ''' 15000. It takes the larger value in others, such as 180 and 200 giving 200, and the smaller
    ''' in the first decimal column, where 12.5 and 12 give 12.
    ''' </summary>
    Shared Sub ShowsTheLog(ByVal Main As LiftTest.Form1)
        Assert.Equal({"Day,15 Mar 2024", "Day,16 Mar 2024", "Overspeed,16 Mar 2024", "Clock Adjust,17 Mar 2024", "Service,18 Mar 2024"}, Rows(Main, "All"))
        Assert.Equal({"15 Mar 2024,12,300,5000,180,900,12,1,2,0,1,12.5,13.5,60",
                      "16 Mar 2024,8,100,10000,200,100,14,0,0,1,0,12,13.3,0",
                      " Totals,20,400,15000,200,1000,14,1,2,1,1,12,13.5,60"}, Rows(Main, "Day"))
        Assert.Equal({"16 Mar 2024,10:45,210"}, Rows(Main, "Overspeed"))
        Assert.Equal({"17 Mar 2024,09:30,18 Mar 2024,10:05"}, Rows(Main, "Clock Adjust"))
        Assert.Equal({"18 Mar 2024,01 Jun 2025,01 May 2025"}, Rows(Main, "Service"))
    End Sub

    <Fact>
    Public Sub ConnectAndUpdateReadTheLogIntoEachView()
        Using Stand As New Unit("--log " & Unit.LogFile(Records))
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    ShowsTheLog(Main)

                    Main.TabControl1.SelectedTab = Main.TabEvents
                    Main.btnEvUpdate.PerformClick()
                    Assert.Equal(2, Text.RegularExpressions.Regex.Matches(Stand.Output(), "cmd 19 addr 0005 ").Count)
                    ShowsTheLog(Main)
                    Assert.Empty(Boxes.Seen)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ExportsTheViewAsCsvAllTablesAsXmlAndTheRecordsAsBin()
        Dim Log As String = Unit.LogFile(Records)
        ' A unique temp path without an extension; the three exported files differ only in
        ' extension.
        Dim Saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Using Stand As New Unit("--log " & Log)
            WithForm(
                Sub(Main, Boxes)
                    Unit.Connect(Main)
                    Main.TabControl1.SelectedTab = Main.TabEvents
                    Main.cbEventType.SelectedItem = "Clock Adjust"
                    Boxes.Reply(Saved & ".csv", Saved & ".xml", Saved & ".bin")
                    ' Each click takes the next queued name. The checks below show that .csv gets
                    ' the shown view, .xml every table, and .bin the raw records.
                    For I As Integer = 1 To 3
                        Main.btnEvExport.PerformClick()
                    Next
                    Assert.Empty(Boxes.Seen)
                End Sub)
        End Using

        ' The CSV quotes the header and time fields but leaves the dates bare.
        Assert.Equal({"""Date"",""Time"",""New Date"",""New Time""", "17 Mar 2024,""09:30"",18 Mar 2024,""10:05"""}, File.ReadAllLines(Saved & ".csv"))
        Dim Xml As New XmlDocument()
        Xml.Load(Saved & ".xml")
        Assert.NotNull(Xml.SelectSingleNode("//*[local-name()='schema']"))
        ' Skip(1) passes the schema. Then come five Events rows and three Day rows, matching the
        ' Day view with its totals row, followed by one each of Overspeed, Clock and Service.
        Assert.Equal({"Events", "Events", "Events", "Events", "Events", "Day", "Day", "Day", "Overspeed", "Clock", "Service"},
                     Xml.DocumentElement.ChildNodes.Cast(Of XmlNode).Skip(1).Select(Function(N) N.Name))
        Assert.Equal(File.ReadAllBytes(Log), File.ReadAllBytes(Saved & ".bin"))
    End Sub

    <Fact>
    Public Sub ImportsABinWhileDisconnected()
        WithForm(
            Sub(Main, Boxes)
                Main.TabControl1.SelectedTab = Main.TabEvents
                ' Import stays enabled with no unit connected, and the queued answer is the log
                ' file to open.
                Assert.True(Main.btnEvImport.Enabled)
                Boxes.Reply(Unit.LogFile(Records))
                Main.btnEvImport.PerformClick()
                ShowsTheLog(Main)
                Assert.Empty(Boxes.Seen)
            End Sub)
    End Sub

End Class
