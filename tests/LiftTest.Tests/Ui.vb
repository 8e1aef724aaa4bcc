Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a job through the program's own Form1, the default instance that My.Application shows,
''' on a thread of its own with the dialogs it opens answered, and pumps its messages while
''' waiting.
''' </summary>
Public Module Ui

    Public Sub WithForm(ByVal Job As Action(Of LiftTest.Form1, Dialogs))
        Dim Failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim Runner As New Thread(
            Sub()
                Try
                    Dim Main As LiftTest.Form1 = LiftTest.My.Forms.Form1
                    Using Boxes As New Dialogs()
                        Main.Show()
                        Try
                            Job(Main, Boxes)
                        Finally
                            If Not Main.IsDisposed Then Main.Close()
                            Pump(100)
                        End Try
                    End Using
                Catch ex As Exception
                    Failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                End Try
            End Sub)
        Runner.SetApartmentState(ApartmentState.STA)
        Runner.Start()
        Runner.Join()
        If Failure IsNot Nothing Then Failure.Throw()
    End Sub

    Public Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Double = 5) As Boolean
        Dim Clock = Stopwatch.StartNew()
        While Not Condition()
            If Clock.Elapsed.TotalSeconds > Seconds Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return True
    End Function

    Public Sub Pump(ByVal Milliseconds As Integer)
        WaitFor(Function() False, Milliseconds / 1000)
    End Sub

    ''' <summary>
    ''' The status bar once Form1's timer has shown what it queued.
    ''' </summary>
    Public Function StatusAfter(ByVal Main As LiftTest.Form1, ByVal Text As String, Optional ByVal Seconds As Double = 5) As String
        WaitFor(Function() Main.ToolStripStatusLabel1.Text = Text, Seconds)
        Return Main.ToolStripStatusLabel1.Text
    End Function

End Module

''' <summary>
''' Answers, from a WinForms timer, the dialogs that a job opens: each message box with the next
''' DialogResult queued (OK when none is), each file dialog with the next file name queued, and
''' any other dialog with the next Action queued. Seen holds every message box's text, and a
''' line for a dialog that could not be answered.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Seen As New List(Of String)
    ReadOnly Replies As New Queue(Of Object)
    ReadOnly Answered As New HashSet(Of Form)
    ReadOnly Ticker As New Windows.Forms.Timer With {.Interval = 50}

    Public Sub New()
        AddHandler Ticker.Tick, AddressOf Answer
        Ticker.Start()
    End Sub

    Public Sub Reply(ByVal ParamArray Answers() As Object)
        For Each Given In Answers
            Replies.Enqueue(Given)
        Next
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each Open As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not Open.Visible OrElse TypeOf Open Is LiftTest.Form1 OrElse Not Answered.Add(Open) Then Continue For
            Dim Reply As Object = If(Replies.Count > 0, Replies.Dequeue(), DialogResult.OK)
            Try
                Select Case Open.GetType().Name
                    Case "MessageBoxForm"
                        Seen.Add(Open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Open))
                        Open.DialogResult = Reply
                    Case "DialogForm"
                        Controls(Open).OfType(Of ComboBox).First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = Reply
                        Controls(Open).OfType(Of Button).First(Function(B) B.Text.Contains("Open") OrElse B.Text.Contains("Save")).PerformClick()
                    Case Else
                        CType(Reply, Action(Of Form))(Open)
                End Select
            Catch ex As Exception
                Seen.Add("Not answered: " & Open.Text & " - " & ex.Message)
                Open.Close()
            End Try
            Exit For
        Next
    End Sub

    Private Shared Function Controls(ByVal Parent As Control) As IEnumerable(Of Control)
        Return Parent.Controls.Cast(Of Control).SelectMany(Function(C) {C}.Concat(Controls(C)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub

End Class
