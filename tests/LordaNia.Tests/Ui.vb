Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's forms from a test: runs the message loop, answers dialogs from inside
''' the modal loop that shows them, and starts the stand-in server.
''' </summary>
Public Module Ui

    Public Function PumpUntil(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 5000) As Boolean
        Dim untilTime As Date = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            If cond() Then Return True
            Thread.Sleep(10)
        Loop While Date.Now < untilTime
        Return cond()
    End Function

    ''' <summary>
    ''' Calls act once with the first shown form that fits, from a timer that also ticks inside
    ''' ShowDialog and MsgBox loops.
    ''' </summary>
    Public Sub WhenShown(ByVal fits As Func(Of Form, Boolean), ByVal act As Action(Of Form))
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If f.Visible AndAlso fits(f) Then
                                        tm.Stop()
                                        tm.Dispose()
                                        act(f)
                                        Exit For
                                    End If
                                Next
                            End Sub
        tm.Start()
    End Sub

    Public Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        WhenShown(Function(f) TypeOf f Is T, Sub(f) act(CType(f, T)))
    End Sub

    ''' <summary>
    ''' Answers the next message box by its button's text and hands its message to seen.
    ''' </summary>
    Public Sub AnswerMessage(ByVal button As String, Optional ByVal seen As Action(Of String) = Nothing)
        WhenShown(Function(f) f.GetType.Name = "MessageBoxForm",
                  Sub(f)
                      If seen IsNot Nothing Then seen(MessageText(f))
                      For Each c As Control In f.Controls
                          If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = button Then CType(c, Button).PerformClick() : Exit Sub
                      Next
                  End Sub)
    End Sub

    Private Function MessageText(ByVal f As Form) As String
        Dim field = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If field Is Nothing Then Return ""
        Return CStr(field.GetValue(f))
    End Function

    ' Raises a control's mouse event (what: Down, Move or Up) with the left button at x, y.
    Public Sub Mouse(ByVal c As Control, ByVal what As String, ByVal x As Integer, ByVal y As Integer)
        Raise(c, "OnMouse" & what, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub

    Public Sub Tap(ByVal c As Control, ByVal x As Integer, ByVal y As Integer)
        Mouse(c, "Down", x, y)
        Mouse(c, "Up", x, y)
    End Sub

    ' Presses at x1, y1, moves to x2, y2 and releases there.
    Public Sub Drag(ByVal c As Control, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        Mouse(c, "Down", x1, y1)
        Mouse(c, "Move", x2, y2)
        Mouse(c, "Up", x2, y2)
    End Sub

    Public Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ' Reads a private field of a form.
    Public Function Field(ByVal o As Object, ByVal name As String) As Object
        Return o.GetType.GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o)
    End Function

    Public Sub Key(ByVal c As Control, ByVal k As Keys)
        Raise(c, "OnKeyDown", New KeyEventArgs(k))
    End Sub

    ''' <summary>
    ''' Starts the program in a process of its own, as a user does, for the tests that end it with
    ''' End; xdotool then clicks in its windows.
    ''' </summary>
    Public Function StartProcess() As Process
        Return Process.Start(New ProcessStartInfo("mono", "LordaNia.exe") With {
            .WorkingDirectory = IO.Path.GetDirectoryName(IniFile), .UseShellExecute = False})
    End Function

    Public Function Xdo(ByVal args As String) As String
        Dim x As Process = Process.Start(New ProcessStartInfo("timeout", "20 xdotool " & args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim output As String = x.StandardOutput.ReadToEnd
        x.WaitForExit(15000)
        Return output
    End Function

    ' Clicks at x, y in the newest window whose title fits name.
    Public Sub Click(ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        Dim windows As String() = Xdo("search --sync --name """ & name & """").Trim.Split(CChar(vbLf))
        Xdo("mousemove --window " & windows(windows.Length - 1) & " " & x & " " & y & " mousedown 1 sleep 0.3 mouseup 1")
    End Sub

    Public ReadOnly Property IniFile As String
        Get
            Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WDPRemoteStartupPDA).Assembly.Location), "WdpPda.ini")
        End Get
    End Property

    ''' <summary>
    ''' Shows the start form as the program's first start does: the licence agreement comes first,
    ''' and this test accepts it through its menu.
    ''' </summary>
    Public Function StartProgram(Optional ByVal fresh As Boolean = True) As WDPRemoteStartupPDA
        If fresh AndAlso IO.File.Exists(IniFile) Then IO.File.Delete(IniFile)
        If fresh Then WhenShown(Of Eula)(Sub(e) e.mnuOK.PerformClick())
        Dim f As New WDPRemoteStartupPDA
        f.Show()
        PumpUntil(Function() f.Visible)
        Return f
    End Function

    ''' <summary>
    ''' Starts the program against the stand-in server, connects as a user does and runs body
    ''' while the control screen is open; the control screen is closed afterwards.
    ''' </summary>
    Public Sub WithControlScreen(ByVal planMode As Boolean, ByVal body As Action(Of WDPRemoteControlPDA, StandIn), Optional ByVal fresh As Boolean = True)
        Using server As New StandIn
            Dim f As WDPRemoteStartupPDA = StartProgram(fresh)
            PlanEnabled = planMode
            f.txtIPWDP.Text = "127.0.0.1"
            f.txtWDPPort.Text = server.Port.ToString
            Dim failure As Exception = Nothing
            WhenShown(Of WDPRemoteControlPDA)(Sub(c)
                                                  Try
                                                      server.Got(">> [Reply LokList ")
                                                      PumpUntil(Function() c.cmbLoks.SelectedItem IsNot Nothing AndAlso Not c.prgWindow.Visible)
                                                      body(c, server)
                                                  Catch ex As Exception
                                                      failure = ex
                                                  End Try
                                                  If Not c.IsDisposed Then c.Close()
                                              End Sub)
            f.cmdConnect.PerformClick()
            If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
        End Using
    End Sub

End Module

''' <summary>
''' The stand-in server of stubs/Server in a process of its own on a free loopback port. Its log
''' tells what it received ("<< ") and sent (">> "); lines written to it stand for events at the
''' server's side.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Private ReadOnly Server As Process
    Private ReadOnly Log As New StringBuilder
    Public ReadOnly Port As Integer

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim exe As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(IniFile), "../../../../../stubs/Server/bin/Debug/net48/LordaNiaServer.exe"))
        Server = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & Port) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        AddHandler Server.OutputDataReceived, Sub(s, e)
                                                  SyncLock Log
                                                      Log.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        Server.BeginOutputReadLine()
        Got("-- ")
    End Sub

    Public Function Received() As String
        SyncLock Log
            Return Log.ToString
        End SyncLock
    End Function

    ''' <summary>
    ''' Waits for text in the server's log, running the program's message loop meanwhile.
    ''' </summary>
    Public Function Got(ByVal text As String, Optional ByVal ms As Integer = 8000) As Boolean
        Return PumpUntil(Function() Received.Contains(text), ms)
    End Function

    Public Sub Clear()
        SyncLock Log
            Log.Clear()
        End SyncLock
    End Sub

    Public Sub Type(ByVal line As String)
        Server.StandardInput.WriteLine(line)
        Server.StandardInput.Flush()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Server.HasExited Then Server.Kill()
    End Sub
End Class

