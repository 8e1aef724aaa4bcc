Imports System.Text.RegularExpressions

''' <summary>
''' The stand-in lift unit on /dev/ttyUSB0, started for a test with stubs/unit.sh as a user starts
''' it, and stopped when disposed.
''' </summary>
Public Class Unit
    Implements IDisposable

    Public Const PORT As String = "/dev/ttyUSB0"
    Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../.."))
    Shared ReadOnly Folder As String = "/tmp/lift-unit"
    ReadOnly Script As Process

    ''' <summary>
    ''' Options are unit.sh's: "--log FILE.BIN", or "--off" for the port with the unit switched off.
    ''' </summary>
    Public Sub New(Optional ByVal Options As String = "")
        File.Delete(Folder & "/output")
        Script = Process.Start(New ProcessStartInfo("bash", Path.Combine(Root, "stubs/unit.sh") & " " & Options & " sleep 600") With {.UseShellExecute = False})
        Assert.True(WaitFor(Function() Output.Contains("ready") AndAlso File.Exists(PORT), 60), "the stand-in unit did not start")
    End Sub

    ''' <summary>
    ''' Its output: one line per request, and one per console command.
    ''' </summary>
    Public Function Output() As String
        Try
            Return File.ReadAllText(Folder & "/output")
        Catch ex As IOException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Types a line on its console (run, setup, load N) and waits until it has answered.
    ''' </summary>
    Public Sub Send(ByVal Command As String)
        Dim Lines As Integer = Output().Split(vbLf).Length
        Using Console As New FileStream(Folder & "/console", FileMode.Open, FileAccess.Write)
            Dim Bytes = Text.Encoding.ASCII.GetBytes(Command & vbLf)
            Console.Write(Bytes, 0, Bytes.Length)
        End Using
        Assert.True(WaitFor(Function() Output().Split(vbLf).Length > Lines), "the stand-in did not take " & Command)
    End Sub

    ''' <summary>
    ''' The blocks it stored for a write command (16 control, 32 drive), by address.
    ''' </summary>
    Public Function Written(ByVal Cmd As Integer) As Dictionary(Of Integer, Byte())
        Dim Blocks As New Dictionary(Of Integer, Byte())
        For Each Line As Match In Regex.Matches(Output(), "cmd " & Cmd & " addr (\w{4}) data (\w+) -> status 0 ")
            Blocks(Convert.ToInt32(Line.Groups(1).Value, 16)) =
                Enumerable.Range(0, 64).Select(Function(I) Convert.ToByte(Line.Groups(2).Value.Substring(I * 2, 2), 16)).ToArray()
        Next
        Return Blocks
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Script.HasExited Then Return
        Process.Start("kill", Script.Id.ToString()).WaitForExit()
        Script.WaitForExit(20000)
        WaitFor(Function() Not File.Exists(PORT))
    End Sub

    ''' <summary>
    ''' Picks the stand-in's port on Form1 and connects, as a user does.
    ''' </summary>
    Public Shared Sub Connect(ByVal Main As LiftTest.Form1)
        LiftTest.My.Settings.AutoCommPort = False
        Main.cbCommPort.SelectedItem = PORT
        Main.btnConnect.PerformClick()
        Assert.Equal("Disconnect", Main.btnConnect.Text)
    End Sub

    ''' <summary>
    ''' A .BIN event log of 32-byte records: each given record's bytes, the rest zero.
    ''' </summary>
    Public Shared Function LogFile(ByVal ParamArray Records()() As Byte) As String
        Dim Name As String = Path.GetTempFileName()
        File.WriteAllBytes(Name, Records.SelectMany(Function(R) R.Concat(New Byte(31 - R.Length) {})).ToArray())
        Return Name
    End Function

End Class
