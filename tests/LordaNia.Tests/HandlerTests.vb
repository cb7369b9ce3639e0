' The control screen's own handlers (turning, address pad, options, automatic, slider, tasks,
' locomotive search), through the real form against the stand-in server.
Public Class HandlerTests

    ''' <summary>
    ''' Resizing the client area to wider than tall switches the form to landscape, which is read
    ''' from the private LandScape field: the tab strip moves to the right edge, and the function
    ''' keys are rearranged around the tachometer. Shrinking back to portrait must put F1 exactly
    ''' where it started.
    ''' </summary>
    <Fact>
    Public Sub ScreenTurnsToLandscapeAndBack()
        WithControlScreen(False, Sub(c, server)
                                     ' F1's portrait position is taken before any turning, so that
                                     ' it can be compared after the round trip.
                                     Dim f1 As Point = c.F1.Location
                                     ' Waiting until F3's Tag reads "3" makes sure the keys are
                                     ' set up before the layout changes. PumpUntil keeps the
                                     ' message loop running meanwhile.
                                     PumpUntil(Function() CStr(c.F3.Tag) = "3")
                                     c.ClientSize = New Size(320, 240)
                                     Assert.True(CBool(Field(c, "LandScape")))
                                     ' At 320 by 240 the tab panel keeps its width, spans the full
                                     ' height and sits flush right, so its left edge is 320 minus
                                     ' its width. The tab page gets the rest of the area.
                                     Assert.Equal(New Rectangle(320 - c.panelTab.Width, 0, c.panelTab.Width, 240), c.panelTab.Bounds)
                                     Assert.Equal(New Size(320 - c.panelTab.Width, 240), c.tabLok.Size)
                                     ' The first row has F1 to F4 on one top edge, running left to
                                     ' right and ending before picTacho. The FDF keys start to its
                                     ' right, and F5 lies on a lower row.
                                     Assert.True(c.F1.Top = c.F4.Top And c.F1.Left < c.F2.Left And c.F3.Left < c.F4.Left And c.F4.Right <= c.picTacho.Left)
                                     Assert.True(c.FDF1.Left >= c.picTacho.Right And c.FDF1.Left < c.FDF4.Left And c.F5.Top > c.F1.Top)
                                     ' The tap zone of the third key from the left is F3's.
                                     server.Clear()
                                     ' The mouse-down goes to picBackGround, not to F3, through
                                     ' Control's protected OnMouseDown called by reflection, so
                                     ' the background's own hit test decides which key was
                                     ' pressed.
                                     Mouse(c.picBackGround, "Down", c.F3.Left + 2, c.F3.Top + 2)
                                     ' Got pumps messages for up to 8 seconds until the server log
                                     ' shows this received text. The text stops after the second
                                     ' number, so any arguments that follow are accepted.
                                     Assert.True(server.Got("<< [Command LokFunction 1;3;"))
                                     ' Four modules on the feedback tab.
                                     Tap(c.panelTab, c.panelTab.Width \ 2, CInt(c.panelTab.Height * 0.6))
                                     Assert.True(server.Got("<< [Command RMKSelect 1;4]"))
                                     ' 240 by 268 is taller than wide again, so the form returns
                                     ' to portrait, and the tab panel ends at the bottom of the
                                     ' client area.
                                     c.ClientSize = New Size(240, 268)
                                     Assert.False(CBool(Field(c, "LandScape")))
                                     Assert.Equal(f1, c.F1.Location)
                                     Assert.Equal(268, c.panelTab.Bottom)
                                 End Sub)
    End Sub

    ''' <summary>
    ''' Three digit keys go to the form through OnKeyDown and open picDigiNr. Without Enter, the pad
    ''' hides by itself and the list entry with ID 2 becomes selected.
    ''' </summary>
    <Fact>
    Public Sub AddressPadClosesByItselfAndSelects()
        WithControlScreen(False, Sub(c, server)
                                     Key(c, Keys.D1)
                                     Key(c, Keys.D0)
                                     Key(c, Keys.D1)
                                     Assert.True(c.picDigiNr.Visible)
                                     ' The wait is raised above the default 5000 ms because
                                     ' nothing here closes the pad; it has to close on its own.
                                     Assert.True(PumpUntil(Function() Not c.picDigiNr.Visible, 6000))
                                     Assert.Equal(2L, CType(c.cmbLoks.SelectedItem, ListElement).ID)
                                 End Sub)
    End Sub

    ''' <summary>
    ''' Three nines and Enter leave the selection unchanged. Typing 1 and 8 shows the series "BR
    ''' 218" before Enter, and Enter then selects ID 1.
    ''' </summary>
    <Fact>
    Public Sub AddressPadFindsTheFirstLocomotiveAndNoneForAnUnknownAddress()
        WithControlScreen(False, Sub(c, server)
                                     ' Index 1 holds ID 2 in this list, so after the unknown
                                     ' address the same ID shows that nothing was selected.
                                     c.cmbLoks.SelectedIndex = 1
                                     For Each k As Keys In {Keys.D9, Keys.D9, Keys.D9, Keys.Enter}
                                         Key(c, k)
                                     Next
                                     Assert.Equal(2L, CType(c.cmbLoks.SelectedItem, ListElement).ID)
                                     Key(c, Keys.D1)
                                     Key(c, Keys.D8)
                                     ' The partial digits already show a matching series while the
                                     ' pad is still open.
                                     Assert.Equal("BR 218", c.lblSuchBaureihe.Text)
                                     Key(c, Keys.Enter)
                                     Assert.Equal(1L, CType(c.cmbLoks.SelectedItem, ListElement).ID)
                                 End Sub)
    End Sub

    ''' <summary>
    ''' In portrait, a tap at 60 percent of the width and half the height asks for the feedback
    ''' window with 8. Turning to landscape asks for it again with 4, so the request follows the
    ''' layout.
    ''' </summary>
    <Fact>
    Public Sub TurningFitsTheTabsAndAsksTheFeedbackWindowAgain()
        WithControlScreen(False, Sub(c, server)
                                     Tap(c.panelTab, CInt(c.panelTab.Width * 0.6), c.panelTab.Height \ 2)
                                     Assert.True(server.Got("<< [Command RMKSelect 1;8]"))
                                     c.ClientSize = New Size(320, 220)
                                     Assert.True(server.Got("<< [Command RMKSelect 1;4]"))
                                     ' picRMK is resized to the tab page. On row 5, the pixels 3
                                     ' in from either side share one colour, which shows the
                                     ' background was painted across the new width.
                                     Assert.Equal(c.tabRMK.Size, c.picRMK.Size)
                                     ' The background reaches the right edge too.
                                     Dim rmk As Bitmap = CType(c.picRMK.Image, Bitmap)
                                     Assert.Equal(rmk.GetPixel(3, 5), rmk.GetPixel(rmk.Width - 3, 5))
                                     ' A tap at 20 percent of the strip's height returns to the
                                     ' locomotive tab. There the background picture and the combo
                                     ' box take the page's full width.
                                     Tap(c.panelTab, c.panelTab.Width \ 2, CInt(c.panelTab.Height * 0.2))
                                     Assert.Equal(c.tabLok.Size, c.picBackGround.Size)
                                     Assert.Equal(c.tabLok.Width, c.cmbLoks.Width)
                                     ' Or evaluates both sides, so this holds only when the slider
                                     ' is hidden and picHalt is shown in landscape.
                                     Assert.False(c.picSlider.Visible Or Not c.picHalt.Visible)
                                     c.ClientSize = New Size(240, 268)
                                     Assert.True(c.picSlider.Visible)
                                 End Sub)
    End Sub

    ''' <summary>
    ''' Clicking both options sets the vibraOn and BlockStandBy flags and their checkmarks. Raising
    ''' F1's click and changing the locomotive must still lead to measuring points arriving from the
    ''' server.
    ''' </summary>
    <Fact>
    Public Sub VibrationAndStandbyOptionsToggleAreSavedAndHold()
        WithControlScreen(False, Sub(c, server)
                                     c.cmdVibra.PerformClick()
                                     c.mnuStandBy.PerformClick()
                                     Assert.True(vibraOn And c.cmdVibra.Checked And BlockStandBy And c.mnuStandBy.Checked)
                                     ' With the standby blocked and the vibration on, the screen still reads the server.
                                     Raise(c.F1, "OnClick", EventArgs.Empty)
                                     c.cmbLoks.SelectedIndex = 1
                                     Assert.True(PumpUntil(Function() CType(c.cmbLoks.SelectedItem, ListElement).MessPoints_Forward(28) > 0))
                                 End Sub)
        Dim ini As String() = IO.File.ReadAllLines(IniFile)
        Assert.Equal("1", ini(3))
        Assert.Equal("1", ini(7))
    End Sub

    ''' <summary>
    ''' The menu item is polled with PumpUntil rather than checked right after each click, so its
    ''' text may change only once the program has handled later messages. Start and stop each send
    ''' their own command.
    ''' </summary>
    <Fact>
    Public Sub AutomaticIsStartedAndStopped()
        WithControlScreen(False, Sub(c, server)
                                     Assert.True(PumpUntil(Function() c.mnuAutomatic.Enabled And c.mnuAutomatic.Text = "Start automatic"))
                                     c.mnuAutomatic.PerformClick()
                                     Assert.True(server.Got("<< [Command AutomatikStart]"))
                                     Assert.True(PumpUntil(Function() c.mnuAutomatic.Text = "Stop automatic"))
                                     c.mnuAutomatic.PerformClick()
                                     Assert.True(server.Got("<< [Command AutomatikStop]"))
                                     Assert.True(PumpUntil(Function() c.mnuAutomatic.Text = "Start automatic"))
                                 End Sub)
    End Sub

    ''' <summary>
    ''' A mouse-down at x 0 or at x w-1 drives the slider to one end or the other. Its painting,
    ''' redirected into a bitmap, must show white near that end and not near the other.
    ''' </summary>
    <Fact>
    Public Sub SliderKnobFollowsTheSpeed()
        WithControlScreen(False, Sub(c, server)
                                     Dim w As Integer = c.picSlider.Width, h As Integer = c.picSlider.Height
                                     For Each speed As Integer In {0, 1000}
                                         Mouse(c.picSlider, "Down", If(speed = 0, 0, w - 1), 2)
                                         ' Painting into a bitmap cleared to black gives pixels
                                         ' that can be read back without the screen. Any pixel the
                                         ' knob doesn't cover stays non-white.
                                         Using bmp As New Bitmap(w, h), g As Graphics = Graphics.FromImage(bmp)
                                             g.Clear(Color.Black)
                                             Raise(c.picSlider, "OnPaint", New PaintEventArgs(g, New Rectangle(0, 0, w, h)))
                                             ' The white pixel is checked at x 1 for the left end
                                             ' and at w-5 for the right end, and the opposite spot
                                             ' is checked for not being white.
                                             Assert.Equal(Color.White.ToArgb, bmp.GetPixel(If(speed = 0, 1, w - 5), h \ 2).ToArgb)
                                             Assert.NotEqual(Color.White.ToArgb, bmp.GetPixel(If(speed = 0, w - 5, 1), h \ 2).ToArgb)
                                         End Using
                                     Next
                                 End Sub)
    End Sub

    ''' <summary>
    ''' server.Type writes a line to the server's input, which stands for an event on the server's
    ''' side. The program must add the task until the list holds two items.
    ''' </summary>
    <Fact>
    Public Sub TaskListFillsItsTab()
        WithControlScreen(False, Sub(c, server)
                                     server.Type("task add Refuel the shunter")
                                     Assert.True(PumpUntil(Function() c.lstTask.Items.Count = 2))
                                     c.tabTask.Size = New Size(200, 150)
                                     ' After the tab is resized to 200 by 150, lstTask must fill
                                     ' its client rectangle, and its two columns together must
                                     ' take exactly the 200 pixels of width.
                                     Assert.Equal(c.tabTask.ClientRectangle, c.lstTask.Bounds)
                                     Assert.Equal(200, c.lstTask.Columns(0).Width + c.lstTask.Columns(1).Width)
                                 End Sub)
    End Sub

    ''' <summary>
    ''' cmdSuche shows txtSucheLok, and each change of its text selects at once. "v" gives ID 3, and
    ''' "10" gives ID 2.
    ''' </summary>
    <Fact>
    Public Sub LocomotiveSearchSelectsAsYouTypeAndClosesOnEnter()
        WithControlScreen(False, Sub(c, server)
                                     c.cmdSuche.PerformClick()
                                     Assert.True(c.txtSucheLok.Visible)
                                     c.txtSucheLok.Text = "v"
                                     Assert.Equal(3L, CType(c.cmbLoks.SelectedItem, ListElement).ID)
                                     c.txtSucheLok.Text = "10"
                                     Assert.Equal(2L, CType(c.cmbLoks.SelectedItem, ListElement).ID)
                                     ' A text that fits no locomotive keeps the last selection
                                     ' instead of clearing it.
                                     c.txtSucheLok.Text = "["
                                     Assert.Equal(2L, CType(c.cmbLoks.SelectedItem, ListElement).ID)
                                     ' Chr(13) through OnKeyPress stands for Enter and hides the
                                     ' search box.
                                     Raise(c.txtSucheLok, "OnKeyPress", New KeyPressEventArgs(Chr(13)))
                                     Assert.False(c.txtSucheLok.Visible)
                                 End Sub)
    End Sub

End Class
