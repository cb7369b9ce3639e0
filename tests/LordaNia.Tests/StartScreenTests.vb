Imports System.Net
Imports System.Net.Sockets

' What the start screen does, through the real start form.
Public Class StartScreenTests

    <Fact>
    Public Sub LicenceIsAskedOnceAndAcceptanceRemembered()
        Dim f As WDPRemoteStartupPDA = StartProgram()
        Assert.True(LicenseOK)
        f.Close()
        Assert.Equal("1", IO.File.ReadAllLines(IniFile)(8))
        Dim asked As Boolean = False
        WhenShown(Of Eula)(Sub(e)
                               asked = True
                               e.Close()
                           End Sub)
        f = StartProgram(False)
        ' The result is ignored on purpose: this wait should run out, and only then does a False
        ' asked show that no licence window came up.
        PumpUntil(Function() asked, 500)
        Assert.False(asked)
        f.Close()
    End Sub

    ''' <summary>
    ''' The program runs in its own process because rejecting ends it with End. It must exit with
    ''' code 0 and leave no ini file behind.
    ''' </summary>
    <Fact>
    Public Sub RejectingTheLicenceEndsTheProgram()
        ' The program runs in a process of its own, as a user starts it, and Reject is clicked in
        ' the licence window's menu.
        If IO.File.Exists(IniFile) Then IO.File.Delete(IniFile)
        Dim p As Process = StartProcess()
        Try
            ' Click waits for a window with this title and presses 70, 10 pixels into it.
            ' WaitForExit then gives the program 15 seconds to end.
            Click("License agreement", 70, 10)
            Assert.True(p.WaitForExit(15000))
            Assert.Equal(0, p.ExitCode)
            Assert.False(IO.File.Exists(IniFile))
        Finally
            ' Kill in Finally keeps a program that didn't end from outliving a failed assertion.
            If Not p.HasExited Then p.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsAreReadBackAtTheNextStart()
        Dim f As WDPRemoteStartupPDA = StartProgram()
        f.txtIPWDP.Text = "192.0.2.5"
        f.txtWDPPort.Text = "6001"
        LastID = 7 : BlockStandBy = True : CurrentTab = 2 : SortMethod = 1 : LokSortMethod = 3
        vibraOn = True : offSetX = 4 : offSetY = 5 : Prozent = 150 : PlanEnabled = True : myGUID = "device-1"
        f.Close()
        ' Closing must write all 14 lines, whatever the values.
        Assert.Equal(14, IO.File.ReadAllLines(IniFile).Length)
        ' These flags are cleared before the restart, so their True values afterwards can only
        ' come from reading the file.
        LastID = 0 : BlockStandBy = False : vibraOn = False : PlanEnabled = False : myGUID = ""
        f = StartProgram(False)
        Assert.Equal("192.0.2.5", f.txtIPWDP.Text)
        Assert.Equal("6001", f.txtWDPPort.Text)
        Assert.Equal({7L, 2, 1, 3, 4, 5, 150}, {LastID, CurrentTab, SortMethod, LokSortMethod, offSetX, offSetY, Prozent})
        Assert.True(BlockStandBy And vibraOn And LicenseOK And PlanEnabled)
        Assert.True(f.mnuGplanEnabled.Checked)
        Assert.Equal("device-1", myGUID)
        f.Close()
    End Sub

    <Fact>
    Public Sub StartScreenListsThisMachinesAddresses()
        Dim f As WDPRemoteStartupPDA = StartProgram()
        ' Every IPv4 address in this host's DNS entry must appear in lblIPs. Other address
        ' families are not checked.
        For Each a As IPAddress In Dns.GetHostEntry(Dns.GetHostName).AddressList
            If a.AddressFamily = AddressFamily.InterNetwork Then Assert.Contains(a.ToString, f.lblIPs.Text)
        Next
        Assert.StartsWith("IP address(es) of this device:", f.lblIPs.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub PlanModeItemTogglesAndIsSaved()
        Dim f As WDPRemoteStartupPDA = StartProgram()
        Dim before As Boolean = PlanEnabled
        f.mnuGplanEnabled.PerformClick()
        Assert.Equal(Not before, PlanEnabled)
        Assert.Equal(PlanEnabled, f.mnuGplanEnabled.Checked)
        f.Close()
        Assert.Equal(If(PlanEnabled, "1", "0"), IO.File.ReadAllLines(IniFile)(12))
    End Sub

    ''' <summary>
    ''' Four connects fail in turn: a port above 65535, an unresolvable name, a port with no
    ''' listener and an empty address. After each one, cmdConnect must still be enabled.
    ''' </summary>
    <Fact>
    Public Sub ConnectErrorsShowInTheStatusLineAndConnectStaysUsable()
        Dim f As WDPRemoteStartupPDA = StartProgram()
        f.txtIPWDP.Text = "127.0.0.1"
        f.txtWDPPort.Text = "70000"
        f.cmdConnect.PerformClick()
        Assert.Equal("Invalid port number", f.ToolStripStatusLabel1.Text)
        Assert.True(f.cmdConnect.Enabled)

        f.txtIPWDP.Text = "no-such-host.invalid"
        f.txtWDPPort.Text = "5555"
        ' The status line is cleared first, so a non-empty text shows that this attempt wrote it.
        f.ToolStripStatusLabel1.Text = ""
        f.cmdConnect.PerformClick()
        Assert.NotEqual("", f.ToolStripStatusLabel1.Text)
        Assert.True(f.cmdConnect.Enabled)

        ' Port 0 lets the system pick a free port, and stopping the listener at once leaves a port
        ' that refuses connections.
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim port As Integer = CType(closed.LocalEndpoint, IPEndPoint).Port
        closed.Stop()
        f.txtIPWDP.Text = "127.0.0.1"
        f.txtWDPPort.Text = port.ToString
        f.ToolStripStatusLabel1.Text = ""
        f.cmdConnect.PerformClick()
        Assert.NotEqual("", f.ToolStripStatusLabel1.Text)
        Assert.True(f.cmdConnect.Enabled)

        ' The port text is still the closed one here; only the button staying enabled is checked.
        f.txtIPWDP.Text = ""
        f.cmdConnect.PerformClick()
        Assert.True(f.cmdConnect.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub ConnectOpensTheControlScreenInListMode()
        OpensTheControlScreen(False)
    End Sub

    <Fact>
    Public Sub ConnectOpensTheControlScreenInPlanMode()
        OpensTheControlScreen(True)
    End Sub

    ''' <summary>
    ''' A watcher notes any message box that appears and closes it. WithControlScreen has already
    ''' waited for the LokList reply, so the check on the LokList command returns at once.
    ''' </summary>
    Private Sub OpensTheControlScreen(ByVal planMode As Boolean)
        Dim asked As Boolean = False, errors As String = ""
        WhenShown(Function(x) x.GetType.Name = "MessageBoxForm", Sub(x)
                                                                    errors = "message box"
                                                                    x.Close()
                                                                End Sub)
        WithControlScreen(planMode, Sub(c, server) asked = server.Got("<< [Command LokList]"))
        Assert.True(asked)
        Assert.Equal("", errors)
    End Sub

    ''' <summary>
    ''' StartProgram deleted the ini file on its fresh start, so its existence after closing shows
    ''' that closing wrote it.
    ''' </summary>
    <Fact>
    Public Sub CloseItemEndsTheProgramAfterSaving()
        Dim f As WDPRemoteStartupPDA = StartProgram()
        f.cmdClose.PerformClick()
        PumpUntil(Function() Not f.Visible)
        Assert.False(f.Visible)
        Assert.True(IO.File.Exists(IniFile))
    End Sub

    <Fact>
    Public Sub ExitIconEndsTheProgramAfterSaving()
        Dim f As WDPRemoteStartupPDA = StartProgram()
        ' The exit icon has no handler of its own in this test: the press goes to picBackGround
        ' five pixels inside picExit's rectangle.
        Mouse(f.picBackGround, "Down", f.picExit.Left + 5, f.picExit.Top + 5)
        PumpUntil(Function() Not f.Visible)
        Assert.False(f.Visible)
        Assert.True(IO.File.Exists(IniFile))
    End Sub

End Class
