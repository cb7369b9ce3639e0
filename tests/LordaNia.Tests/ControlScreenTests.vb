' The control screen's connection and locomotive tab against the stand-in server, through the real
' forms.
Public Class ControlScreenTests

    <Fact>
    Public Sub HandshakeShowsTheServerAndAsksItsState()
        WithControlScreen(False, Sub(c, server)
                                     Assert.StartsWith("Connected to: LordaNiaServer stand-in at 127.0.0.1", c.ToolStripStatusLabel1.Text)
                                     ' After connecting, the client reports OS, version and device
                                     ' and then asks for icons, system status, automation state
                                     ' and task support.
                                     For Each line As String In {"<< [Info OS ", "<< [Info Version ", "<< [Info DeviceID ", "<< [Command FuncIcons]", "<< [Command SysStatus]", "<< [Command AutomatikState]", "<< [Command TaskEnable]"}
                                         Assert.True(server.Got(line), line)
                                     Next
                                 End Sub)
    End Sub

    Private Function Lok(ByVal c As WDPRemoteControlPDA) As ListElement
        Return CType(c.cmbLoks.SelectedItem, ListElement)
    End Function

    Private Function Order(ByVal c As WDPRemoteControlPDA) As String
        Dim ids As New List(Of String)
        ' IDs are read in display order, so the string shows the effect of each sort.
        For Each l As ListElement In c.cmbLoks.Items
            ids.Add(l.ID.ToString)
        Next
        Return String.Join(",", ids)
    End Function

    <Fact>
    Public Sub LocomotiveListLoadsSortsAndGrows()
        WithControlScreen(False, Sub(c, server)
                                     Assert.Equal("1,2,3,4", Order(c))
                                     ' Once the locomotive info arrives, the first entry's display
                                     ' text stops being its bare name.
                                     Assert.True(PumpUntil(Function() c.cmbLoks.Items(0).ToString <> CType(c.cmbLoks.Items(0), ListElement).Name))
                                     c.cmdSortAdresse.PerformClick()
                                     ' Sorting by address gives 1,3,2,4 and by series 2,1,4,3.
                                     ' Sorting by description gives 1,2,3,4 again, so the list is
                                     ' put back into series order before sorting by ID, to make
                                     ' the ID sort visible.
                                     Assert.Equal("1,3,2,4", Order(c))
                                     c.cmdSortBaureihe.PerformClick()
                                     Assert.Equal("2,1,4,3", Order(c))
                                     c.cmdSortBeschreibung.PerformClick()
                                     Assert.Equal("1,2,3,4", Order(c))
                                     c.cmdSortBaureihe.PerformClick()
                                     c.cmdSortID.PerformClick()
                                     Assert.Equal("1,2,3,4", Order(c))
                                     ' A locomotive added on the server shows up in the list
                                     ' without a restart.
                                     server.Type("lokadd BR 50 50")
                                     Assert.True(PumpUntil(Function() c.cmbLoks.Items.Count = 5))
                                 End Sub)
    End Sub

    <Fact>
    Public Sub SelectingAsksInfoAndStateAndIsKeptForTheNextStart()
        WithControlScreen(False, Sub(c, server)
                                     server.Clear()
                                     ' Index 1 is locomotive 2; selecting it asks for both its
                                     ' info and its state.
                                     c.cmbLoks.SelectedIndex = 1
                                     Assert.True(server.Got("<< [Command LokInfo 2]"))
                                     Assert.True(server.Got("<< [Command LokState 2]"))
                                     Key(c, Keys.Down)
                                     Assert.True(server.Got("<< [Command LokInfo 3]"))
                                     ' Up twice from 3 leads back to 1.
                                     Key(c, Keys.Up)
                                     Key(c, Keys.Up)
                                     Assert.Equal(1L, Lok(c).ID)
                                     ' Address 60 on the address pad, then Enter.
                                     Key(c, Keys.D6)
                                     Key(c, Keys.D0)
                                     Assert.True(c.picDigiNr.Visible)
                                     Assert.Equal("60", c.lblDigiNr.Text)
                                     Key(c, Keys.Enter)
                                     Assert.False(c.picDigiNr.Visible)
                                     Assert.Equal(3L, Lok(c).ID)
                                 End Sub)
        ' The chosen ID is saved when the screen closes. The next start, called with False,
        ' selects it again.
        Assert.Equal(3L, LastID)
        WithControlScreen(False, Sub(c, server) Assert.Equal(3L, Lok(c).ID), False)
    End Sub

    <Fact>
    Public Sub SpeedIsSentFromTachoSliderKeysAndHalt()
        WithControlScreen(False, Sub(c, server)
                                     server.Clear()
                                     Tap(c.picTacho, c.picTacho.Width \ 2, 8)
                                     ' A tap near the top of the dial sends some speed; only the
                                     ' command's start is checked.
                                     Assert.True(server.Got("<< [Command LokSpeed 1;"))
                                     Tap(c.picSlider, c.picSlider.Width \ 2, 5)
                                     ' A tap at the slider's top centre sends 500; the Right key
                                     ' raises it by 25, to 525.
                                     Assert.True(server.Got("<< [Command LokSpeed 1;500]"))
                                     Key(c, Keys.Right)
                                     Assert.True(server.Got("<< [Command LokSpeed 1;525]"))
                                     ' The server's LokState moves the actual speed, the bar and the km/h label.
                                     Assert.True(PumpUntil(Function() CInt(Field(c, "IstG")) > 0 And c.lblKMH.Text <> "0"))
                                     ' The cover over the actual-speed bar shrinks as the speed
                                     ' rises, so it ends narrower than the indicator.
                                     Assert.True(c.picDeckIst.Width < c.HIndicatorIst.Width - 2)
                                     Raise(c.picHalt, "OnClick", EventArgs.Empty)
                                     Assert.True(server.Got("<< [Command LokSpeed 1;0]"))
                                     ' With no locomotive selected, a tap on the dial shows 0.
                                     c.cmbLoks.SelectedIndex = -1
                                     Tap(c.picTacho, c.picTacho.Width \ 2, 8)
                                     Assert.Equal("0", c.lblKMH.Text)
                                 End Sub)
    End Sub

    <Fact>
    Public Sub DirectionKeyTurnsTheLocomotive()
        WithControlScreen(False, Sub(c, server)
                                     ' The direction key shows the forward image until a press
                                     ' turns the locomotive and the server's answer swaps it.
                                     Assert.True(PumpUntil(Function() c.PicRichtung.Image Is c.PicVor.Image))
                                     Mouse(c.PicRichtung, "Down", 2, 2)
                                     Assert.True(server.Got("<< [Command LokDirection 1]"))
                                     Assert.True(PumpUntil(Function() c.PicRichtung.Image Is c.picRueck.Image))
                                     Assert.False(Lok(c).LokRichtung)
                                 End Sub)
    End Sub

    <Fact>
    Public Sub FunctionKeysAndTheirTapZonesSwitchFunctions()
        WithControlScreen(False, Sub(c, server)
                                     Assert.True(PumpUntil(Function() CStr(c.F1.Tag) = "1" And c.F1.Visible))
                                     Assert.NotNull(c.F1.Image)
                                     server.Clear()
                                     Raise(c.F1, "OnClick", EventArgs.Empty)
                                     Assert.True(server.Got("<< [Command LokFunction 1;1;1]"))
                                     ' A tap beside the key, on the background, switches it back.
                                     Mouse(c.picBackGround, "Down", 1, c.F1.Top + 2)
                                     Assert.True(server.Got("<< [Command LokFunction 1;1;0]"))
                                     Dim fd As PictureBox = Nothing
                                     For Each p As Control In c.tabLok.Controls
                                         ' The other function key is found by its Tag, 101, since
                                         ' it has no field of its own.
                                         If CStr(p.Tag) = "101" Then fd = CType(p, PictureBox)
                                     Next
                                     Raise(fd, "OnClick", EventArgs.Empty)
                                     Assert.True(server.Got("<< [Command FDFunction 1;1;1]"))
                                     ' The server's LokState sets the states.
                                     c.cmbLoks.SelectedIndex = 1
                                     c.cmbLoks.SelectedIndex = 0
                                     Assert.True(PumpUntil(Function() Lok(c).LokFunktionen(1) = "0" And Lok(c).FDFunktionen(1) = "1"))
                                 End Sub)
    End Sub

    <Fact>
    Public Sub StatusIconSendsStopAndGo()
        WithControlScreen(False, Sub(c, server)
                                     Assert.True(PumpUntil(Function() CBool(Field(c, "SysStatus"))))
                                     ' The status icon sits at the strip's left edge. Each tap
                                     ' sends Stop or Go according to SysStatus, and the flag
                                     ' follows the server's answer.
                                     Tap(c.panelTab, 3, c.panelTab.Height \ 2)
                                     Assert.True(server.Got("<< [Command Stop]"))
                                     Assert.True(PumpUntil(Function() Not CBool(Field(c, "SysStatus"))))
                                     Tap(c.panelTab, 3, c.panelTab.Height \ 2)
                                     Assert.True(server.Got("<< [Command Go]"))
                                     Assert.True(PumpUntil(Function() CBool(Field(c, "SysStatus"))))
                                 End Sub)
    End Sub

End Class
