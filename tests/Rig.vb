' Test helper: lays the serial link and runs the controller stand-in as stubs/start does, makes the
' form as the program does, and answers the dialogs that the form opens.
Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Rig
    Implements IDisposable

    Public ReadOnly Said As New List(Of String)      'what the controller stand-in printed
    Public ReadOnly Dialogs As New List(Of String)   'each dialog answered: "caption|text"
    Public ReadOnly Printed As New StringWriter      'the program's standard output
    Public Form As MainForm
    Public Reply As String = "OK"                    'the message box button to press
    Public Device As String = "DreamConn+"           'the device to pick
    Public FilePath As String                        'the file to give a file dialog
    Private ReadOnly link As Process
    Private controller As Process
    Private ReadOnly answerer As New Timer With {.Interval = 50}
    Private ReadOnly answered As New HashSet(Of Form)
    Private ReadOnly console As TextWriter = System.Console.Out

    Public Sub New(Optional padState As String = "", Optional card As String = Nothing, Optional withController As Boolean = True)
        Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory)
        File.Delete("COM7") : File.Delete("controller-link")
        link = Process.Start(New ProcessStartInfo("socat", "pty,raw,echo=0,link=COM7 pty,raw,echo=0,link=controller-link") With {.UseShellExecute = False})
        Pump(Function() File.Exists("COM7") AndAlso File.Exists("controller-link"))
        If withController Then StartController(padState, card)
        System.Console.SetOut(Printed)
        AddHandler answerer.Tick, AddressOf Answer
        answerer.Start()
    End Sub

    Private Sub StartController(padState As String, Optional card As String = Nothing)
        controller = Process.Start(New ProcessStartInfo("mono", "controller.exe controller-link COM7 " + card) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        AddHandler controller.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then SyncLock Said : Said.Add(e.Data) : End SyncLock
        controller.BeginOutputReadLine()
        Pad(padState)
    End Sub

    Public Sub StopController()
        controller.Kill()
        controller.WaitForExit()
    End Sub

    'Sets the controller's pad state and waits until it has taken it.
    Private Sub Pad(state As String)
        Dim before = SaidCount("pad:")
        controller.StandardInput.WriteLine(state)
        Assert.True(Pump(Function() SaidCount("pad:") > before), "the controller stand-in did not start")
    End Sub

    Public Function SaidLines(start As String) As List(Of String)
        SyncLock Said
            Return Said.Where(Function(l) l.StartsWith(start)).ToList()
        End SyncLock
    End Function

    Public Function SaidCount(start As String) As Integer
        Return SaidLines(start).Count
    End Function

    Public Function Open(Optional lastPort As String = "") As MainForm
        DreamConn_Utility.My.MySettings.Default.LastPort = lastPort
        Form = New MainForm()
        Form.Show()
        Pump(Function() False, 0.3)
        Return Form
    End Function

    'Connects through the Connect menu and the picker, which is answered with Device.
    Public Sub Connect()
        Form.ConnectMenuItem.PerformClick()
        Pump(Function() False, 0.3)
    End Sub

    'Opens the form and connects it; gives it once the pad has been drawn.
    Public Function OpenConnected() As MainForm
        Open()
        Connect()
        Assert.Equal("Connected", Form.ConnectMenuItem.Text)
        Assert.True(Pump(Function() Printed.ToString().Contains("Xbox360 LeftThumbY")))
        Return Form
    End Function

    'Raises a protected event method of a control (OnMouseDown, OnClick...) as Windows Forms does.
    Public Shared Sub Raise(control As Control, method As String, args As EventArgs)
        GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, {args})
    End Sub

    Public Shared Function Mouse(x As Integer, y As Integer) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
    End Function

    'Raises the serial port's DataReceived event, which Mono never raises itself.
    Public Sub RaiseDataReceived()
        GetType(IO.Ports.SerialPort).GetMethod("OnDataReceived", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing,
                                              {GetType(IO.Ports.SerialDataReceivedEventArgs)}, Nothing).Invoke(Form.ConPort, {Nothing})
    End Sub

    'Waits for the VMU explorer that the form starts, closes it, and gives its command line, each argument followed by "|".
    Public Shared Function CloseExplorer() As Task(Of String)
        Return Task.Run(Function()
                            Dim deadline = Date.Now.AddSeconds(60)
                            While Date.Now < deadline
                                For Each proc In Directory.GetDirectories("/proc").Where(Function(d) Char.IsDigit(Path.GetFileName(d)(0)))
                                    Dim line = ""
                                    Try : line = File.ReadAllText(proc + "/cmdline").Replace(vbNullChar, "|") : Catch : End Try
                                    If line.Contains("vmuexplorer.exe") Then
                                        Threading.Thread.Sleep(1000)
                                        Try : Process.GetProcessById(CInt(Path.GetFileName(proc))).Kill() : Catch : End Try 'it may have ended
                                        Return line
                                    End If
                                Next
                                Threading.Thread.Sleep(50)
                            End While
                            Return ""
                        End Function)
    End Function

    'Runs the message loop until the condition holds or the time is up; gives the condition.
    Public Shared Function Pump(condition As Func(Of Boolean), Optional seconds As Double = 15) As Boolean
        Dim deadline = Date.Now.AddSeconds(seconds)
        While Not condition() AndAlso Date.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return condition()
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        answered.RemoveWhere(Function(f) Not f.Visible) 'a dialog object shows the same form again
        For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot Form AndAlso Not answered.Contains(f)).ToList()
            answered.Add(dialog)
            Dim buttons = dialog.Controls.OfType(Of Button)()
            If dialog.GetType().Name = "MessageBoxForm" Then
                Dialogs.Add(dialog.Text + "|" + CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
                buttons.First(Function(b) b.Text = Reply OrElse buttons.Count() = 1).PerformClick()
            ElseIf dialog.Controls.OfType(Of ListBox).Any() Then
                Dialogs.Add(dialog.Text + "|" + Device)
                Dim list = dialog.Controls.OfType(Of ListBox).First()
                list.SelectedIndex = list.Items.Cast(Of String).ToList().FindIndex(Function(item) item.StartsWith(Device + " ("))
                dialog.AcceptButton.PerformClick()
            ElseIf dialog.Controls.OfType(Of ComboBox).Any() Then
                Dialogs.Add(dialog.Text + "|" + FilePath)
                dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FilePath
                dialog.AcceptButton.PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answerer.Dispose()
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Dispose()
        System.Console.SetOut(console)
        If controller IsNot Nothing AndAlso Not controller.HasExited Then StopController()
        link.Kill()
        link.WaitForExit()
    End Sub
End Class
