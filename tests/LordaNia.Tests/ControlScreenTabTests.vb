Imports System.Reflection

' The control screen's key, plan, feedback and task tabs, server messages and exit, through the real
' forms and dialogs against the stand-in server, whose layout (stubs/Server) gives the articles,
' train-number fields, routes and contacts used here.
Public Class ControlScreenTabTests

#Region "Key list (plan mode off)"
    <Fact>
    Public Sub KeyTabListsTheArticlesAndAKeySwitchesOne()
        WithControlScreen(False, Sub(c, server)
            TabAt(c, 0.4)
            Assert.True(c.tabKeyB.Visible)
            ' The default order is the server's article order; entry 0 of MaListAktuell is empty,
            ' so W1 is entry 1 and sits in row 0.
            Assert.Equal("W1,W2,W3,S1,S2,S3,V1,V2,K1,G1,P1,L1", KeyNames(c))
            Dim w1 As Magnetartikel = c.MaListAktuell(1)
            PressKey(c, 0)
            Assert.True(server.Got("<< [Command MaUp 9;3]"))
            ' The tap sends MaUp and then MaDown, and the server answers with the MaCmd event that
            ' sets the article's state; carriage returns are stripped so the two lines match with
            ' a plain line feed.
            Assert.Contains("<< [Command MaDown 9;3]" & vbLf & ">> [Event MaCmd 9;3;1]", server.Received.Replace(vbCr, ""))
            ' The event arrives asynchronously, so the state is polled until W1 reports position
            ' 1.
            Assert.True(PumpUntil(Function() w1.StAkt = 1))
        End Sub)
    End Sub

    <Fact>
    Public Sub KeySearchFiltersTheListAndClosesAgain()
        WithControlScreen(False, Sub(c, server)
            TabAt(c, 0.4)
            c.cmdSuche.PerformClick()
            Assert.True(c.txtSucheKeyB.Visible)
            c.txtSucheKeyB.Text = "sig"
            Assert.Equal("S2", KeyNames(c))
            ' A lone bracket is special in patterns; it must simply match nothing, and any
            ' exception here would fail the test.
            c.txtSucheKeyB.Text = "["
            Assert.Equal("", KeyNames(c))
            c.txtSucheKeyB.Text = "vor"
            Assert.Equal("V1,V2", KeyNames(c))
            ' Row 1 of the filtered list V1,V2 is V2, so its key sends its own plan coordinates.
            PressKey(c, 1)
            Assert.True(server.Got("<< [Command MaDown 17;3]"))
            c.cmdSuche.PerformClick()
            Assert.False(c.txtSucheKeyB.Visible)
            ' Closing the search restores all twelve articles; one is subtracted for the empty
            ' entry 0.
            Assert.Equal(12, c.MaListAktuell.Length - 1)
        End Sub)
    End Sub

    <Fact>
    Public Sub BothSortItemsReorderTheKeys()
        WithControlScreen(False, Sub(c, server)
            TabAt(c, 0.4)
            c.cmdSort2.PerformClick()
            Assert.Equal("G1,K1,L1,P1,S1,S2,S3,V1,V2,W1,W2,W3", KeyNames(c))
            ' The two sort items act as radio choices, so exactly one of them is checked.
            Assert.True(c.cmdSort2.Checked And Not c.cmdSort1.Checked)
            c.cmdSort1.PerformClick()
            Assert.Equal("W1,W2,W3,S1,S2,S3,V1,V2,K1,G1,P1,L1", KeyNames(c))
        End Sub)
    End Sub

    <Fact>
    Public Sub KeyListScrollsByScrollbarAndByDrag()
        WithControlScreen(False, Sub(c, server)
            TabAt(c, 0.4)
            ' With the list scrolled four rows, row 0 shows the fifth article, S2.
            c.VScrollBar1.Value = 4
            PressKey(c, 0)
            Assert.True(server.Got("<< [Command MaDown 8;3]"))
            ' Dragging two rows down, left of the keys, brings the list two rows back.
            Dim y As Integer = CInt(RowHeight(c))
            ' The drag covers 2.1 rows, so rounding cannot leave it short of two whole rows; it
            ' starts at x 50, away from the keys, so no key is pressed.
            Drag(c.picKeyB, 50, y, 50, CInt(y + 2.1 * RowHeight(c)))
            Assert.Equal(2, c.VScrollBar1.Value)
            PressKey(c, 0)
            ' At scroll value 2, row 0 shows the third article, W3.
            Assert.True(server.Got("<< [Command MaDown 14;6]"))
        End Sub)
    End Sub
#End Region

#Region "Track plan (plan mode on)"
    <Fact>
    Public Sub SymbolSheetIsLoadedOnceWithProgressAndAgainByTheReloadItem()
        Dim sheet As String = IO.Path.Combine(IO.Path.GetDirectoryName(IniFile), "gbsymbol.bmp")
        ' With the sheet deleted next to the settings file, the first start has to fetch it from
        ' the server.
        IO.File.Delete(sheet)
        ' Samples the progress bar while the sheet comes in.
        Dim progress As New List(Of Integer)
        ' The timer is started before the screen opens because the sheet loads while the screen is
        ' starting; it samples only while the progress window shows the symbol label.
        Dim tm As New Timer With {.Interval = 10}
        AddHandler tm.Tick, Sub()
            If ControlWDP IsNot Nothing AndAlso ControlWDP.prgWindow.Visible AndAlso ControlWDP.lblProgress.Text = "Loading track symbols..." Then progress.Add(ControlWDP.ProgressBar1.Value)
        End Sub
        tm.Start()
        WithControlScreen(True, Sub(c, server)
            Dim log As String = server.Received
            Assert.Contains("<< [Command GbSymbolsBMP 16]", log)
            ' The symbols must be complete before the plan is requested.
            Assert.True(log.IndexOf(">> [Reply GbSymbolsEnd]") < log.IndexOf("<< [Command GPlan]"))
            Assert.Equal(335298, New IO.FileInfo(sheet).Length)
            ' More than three distinct values show that the bar advanced in steps rather than
            ' jumping from empty to full.
            Assert.True(progress.Distinct.Count > 3, String.Join(" ", progress.Distinct))
        End Sub)
        ' The timer is disposed before the second start so that the second screen's progress is
        ' not sampled.
        tm.Dispose()
        WithControlScreen(True, Sub(c, server)
            ' The sheet now exists on disk, so the second start asks only for the plan.
            Assert.DoesNotContain("GbSymbolsBMP", server.Received)
            Assert.Contains("<< [Command GPlan]", server.Received)
            ' The menu's reload item fetches it again, then the plan.
            server.Clear()
            c.cmdReloadTrack.PerformClick()
            Assert.True(c.prgWindow.Visible And c.lblProgress.Text = "Loading track symbols...")
            Assert.True(server.Got(">> [Reply GbSymbolsEnd]") And server.Got(">> [Reply GPlanEnd]"))
        End Sub)
    End Sub

    <Fact>
    Public Sub PlanIsLoadedAndDrawn()
        WithPlan(Sub(c, server)
            Assert.Equal("Zoom", c.cmdSuche.Text)
            ' 29 columns by 14 rows; the spot checks read back a switch code, a train-number
            ' field's text and a counter's value.
            Assert.Equal({29, 14}, {PlanSpalten, PlanZeilen})
            Assert.Equal("W", Plan(9, 3).Kenn)
            Assert.Equal("0060", Plan(20, 9).Text)
            Assert.Equal(12, Plan(28, 0).SubType)
            For Each x As Integer In {2, 4, 8, 9}
                Assert.True(Cell(c, x, 3).Distinct.Count > 1, "cell " & x & ";3 not drawn")
            Next
            ' Cell 3;8 holds a single colour, so it is empty and nothing is drawn there.
            Assert.Single(Cell(c, 3, 8).Distinct)
        End Sub)
    End Sub

    <Fact>
    Public Sub ZoomItemCyclesThroughFourSizes()
        WithPlan(Sub(c, server)
            ' Each click moves the zoom on from 100 % through 150, 200 and 50 back to 100, and a
            ' cell is 16 pixels at 100 %; for example, 150 % gives 24 pixels.
            For Each p As Integer In {150, 200, 50, 100}
                c.cmdSuche.PerformClick()
                Assert.Equal(p, Prozent)
                Assert.Equal(16 * p / 100, ZoomFaktor)
                Assert.True(Cell(c, 2, 3).Distinct.Count > 1, p & " %")
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub ScrollbarAndDragMoveThePlan()
        WithPlan(Sub(c, server)
            Dim w1 As Integer() = Cell(c, 9, 3)
            c.HScrollBar1.Value = 5
            ' The scroll bar's value is the plan's column offset. Cell compensates for the offset,
            ' so the same cell must look the same after scrolling.
            Assert.Equal(5, offSetX)
            Assert.Equal(w1, Cell(c, 9, 3))
            ' A leftward drag of 3 × 16 pixels, three cells at 100 %, moves the offset from 5 to
            ' 8. No switch command may result, so a drag is never taken as a tap.
            Drag(c.picKeyB, 200, 100, 200 - 3 * 16, 100)
            Assert.Equal(8, c.HScrollBar1.Value)
            Assert.Equal(w1, Cell(c, 9, 3))
            Assert.DoesNotContain("MaDown", server.Received)
        End Sub)
    End Sub

    <Fact>
    Public Sub ScrollingBackLeftAndUpDrawsAsAFullRedraw()
        WithPlan(Sub(c, server)
            ' At 150 % the plan scrolls both ways; it is drawn anew there, so only scrolling counts.
            c.cmdSuche.PerformClick()
            ' The first full redraw brings the picture to a known state before scrolling starts.
            Redrawn(c, True)
            c.HScrollBar1.Value = 6
            c.VScrollBar1.Value = 3
            c.HScrollBar1.Value = 2
            c.VScrollBar1.Value = 1
            ' After scrolling right and down and then back left and up, the picture built step by
            ' step must equal a fresh full redraw at offsets 2;1.
            Assert.Equal(Redrawn(c, False), Redrawn(c, True))
        End Sub)
    End Sub

    <Fact>
    Public Sub EveryZoomStepDrawsWithItsOwnFonts()
        WithPlan(Sub(c, server)
            ' Scrolled at 200 %, so that the step to 50 % moves the scroll bars.
            c.cmdSuche.PerformClick()
            c.cmdSuche.PerformClick()
            c.HScrollBar1.Value = 10
            c.cmdSuche.PerformClick()
            ' The train-number fields, whose names are drawn in the zoom's font.
            Dim fields As Func(Of Integer()) = Function() {4, 5, 6, 20, 21, 22}.SelectMany(Function(x) Cell(c, x, 3)).Concat({18, 19, 20}.SelectMany(Function(x) Cell(c, x, 6))).ToArray
            ' The six cells of row 3 and three of row 6 cover the train-number fields whose text
            ' is drawn in the zoom's font.
            Dim drawn As Integer() = fields()
            Redrawn(c, True)
            ' The picture left behind by the zoom step must match a full redraw at 50 %.
            Assert.Equal(drawn, fields())
        End Sub)
    End Sub

    <Fact>
    Public Sub PlanOpensWhereItWasLeft()
        Dim settings As String() = {"127.0.0.1", "5555", "0", "0", "1", "0", "0", "0", "1", "5", "0", "100", "1", "device-1"}
        IO.File.WriteAllLines(IniFile, settings)
        WithControlScreen(True, Sub(c, server)
            ' The saved offsets come back both in the scroll bars and in the drawing offsets
            ' offSetX and offSetY.
            Assert.Equal({5, 0}, {c.HScrollBar1.Value, c.VScrollBar1.Value})
            Assert.Equal({5, 0}, {offSetX, offSetY})
        End Sub, False)
    End Sub

    <Fact>
    Public Sub TappingASwitchSwitchesItAndItsCellIsRedrawn()
        WithPlan(Sub(c, server)
            Dim before As Integer() = Cell(c, 9, 3)
            ' The tap, not a menu, switches the article: a switch cell sends the same MaUp and
            ' MaDown commands as its key in the list.
            TapCell(c, 9, 3)
            Assert.True(server.Got("<< [Command MaUp 9;3]"))
            Assert.Contains("<< [Command MaDown 9;3]", server.Received)
            ' SubType of a switch cell follows the server's new position, and the cell's pixels
            ' change with it.
            Assert.True(PumpUntil(Function() Plan(9, 3).SubType = 1))
            Assert.NotEqual(before, Cell(c, 9, 3))
        End Sub)
    End Sub

    <Fact>
    Public Sub ContactChangeRedrawsTheTrainNumberField()
        WithPlan(Sub(c, server)
            ' Scrolling to 10 brings column 20 into view, so Cell can read the field.
            c.HScrollBar1.Value = 10
            Dim before As Integer() = Cell(c, 20, 9)
            Assert.Equal(8, Plan(20, 9).Beleg)
            server.Type("contact 1 3")
            Assert.True(server.Got(">> [Event ZnUpdate 20;9;0]"))
            Assert.True(PumpUntil(Function() Plan(20, 9).Beleg = 0))
            Assert.NotEqual(before, Cell(c, 20, 9))
        End Sub)
    End Sub
#End Region

#Region "Train-number fields"
    <Fact>
    Public Sub TrainFieldSelectsItsLocomotive()
        WithPlan(Sub(c, server)
            ' Field 19;6 carries locomotive 2, so picking the item selects it, switches to the
            ' locomotive tab and asks for its info.
            MenuAt(c, 19, 6)("Select locomotive").PerformClick()
            Assert.Equal(2L, CType(c.cmbLoks.SelectedItem, ListElement).ID)
            Assert.True(c.tabLok.Visible)
            Assert.True(server.Got("<< [Command LokInfo 2]"))
        End Sub)
    End Sub

    <Fact>
    Public Sub CurrentTrainIsTransferredAfterTheUsedQuestionAndDirectionPicture()
        WithPlan(Sub(c, server)
            Dim question As String = Nothing, present As Boolean
            ' Both handlers are registered before the click because the question and the direction
            ' picture are modal and open during it. Yes answers the question, and a press at 5;5
            ' picks the left half of the picture.
            AnswerMessage("Yes", Sub(t) question = t)
            WhenShown(Of frmZugDirSel)(Sub(d)
                present = d.lblVorhanden.Visible
                Mouse(d.picLok, "Down", 5, 5)
            End Sub)
            MenuAt(c, 21, 3)("Transfer current train").PerformClick()
            ' A lowercase "force" attempt is logged and, after the question, a second attempt with
            ' FORCE and the chosen direction 1.
            Assert.True(server.Got("<< [Command SetZugNr 21;3;1;FORCE;1]"))
            Assert.Contains("<< [Command SetZugNr 21;3;1;force]", server.Received)
            Assert.Equal("Train already used! Transfer anyway?", question)
            Assert.True(present)
            ' The train leaves field 5;3 and appears in 21;3.
            Assert.True(PumpUntil(Function() Plan(21, 3).SubType = 1 And Plan(5, 3).SubType = 0))
        End Sub)
    End Sub

    <Fact>
    Public Sub TrainOrientationIsChangedThroughTheDirectionPicture()
        WithPlan(Sub(c, server)
            ' Turn asks the picture again; the second one is answered with its left half.
            WhenShown(Of frmZugDirSel)(Sub(d)
                ' The handler for the second picture must exist before Turn is clicked, because
                ' the second picture opens inside that click.
                WhenShown(Of frmZugDirSel)(Sub(d2) Mouse(d2.picLok, "Down", 5, 5))
                d.cmdWend.PerformClick()
            End Sub)
            MenuAt(c, 5, 3)("Change train orientation").PerformClick()
            Assert.True(server.Got("<< [Command SetZugNr 5;3;1;FORCE;1]"))
            Assert.Contains("<< [Command LokDirection 1]", server.Received)
            ' The turn sends LokDirection, and the field's text then starts with the direction
            ' mark 0<.
            Assert.True(PumpUntil(Function() Plan(5, 3).Text = "0<BR 218"))
        End Sub)
    End Sub

    <Fact>
    Public Sub TrainIsDeletedFromItsField()
        WithPlan(Sub(c, server)
            MenuAt(c, 20, 9)("Delete train").PerformClick()
            Assert.True(server.Got("<< [Command DeleteZugNr 20;9]"))
            Assert.True(PumpUntil(Function() Plan(20, 9).SubType = 0))
        End Sub)
    End Sub

    <Fact>
    Public Sub BlockItemsSetTurnAndRemoveTheBlock()
        WithPlan(Sub(c, server)
            ' Item, its command, the field's text then, and an item the text before had disabled.
            For Each s As String() In {({"Block transit", "SetZNX", "X", "Change block direction"}), ({"Change block direction", "ChgZNBlockDir", "X>", "Block transit"}),
                                       ({"Block destination", "SetZNZ", "Z", "Block transit"}), ({"Remove block", "SetZNNoBlock", "", "Block destination"})}
                ' The menu is fetched anew on each pass because its items' Enabled states follow
                ' the field's current text. For example, while the text is X, Block transit is
                ' disabled.
                Dim m As Dictionary(Of String, MenuItem) = MenuAt(c, 21, 3)
                Assert.True(m(s(0)).Enabled And Not m(s(3)).Enabled, s(0))
                m(s(0)).PerformClick()
                Assert.True(server.Got("<< [Command " & s(1) & " 21;3]"))
                Assert.True(PumpUntil(Function() Plan(21, 3).Text = s(2)), s(0))
            Next
            ' Once the block is removed, the Remove block item is disabled.
            Assert.False(MenuAt(c, 21, 3)("Remove block").Enabled)
        End Sub)
    End Sub

    <Fact>
    Public Sub StartAndDestinationOpenTheRouteDialogThatSwitchesTheRoute()
        WithPlan(Sub(c, server)
            Dim shown As String = "", sorted As String = ""
            WhenShown(Of frmStartZiel)(Sub(d)
                shown = d.ListView1.Items(0).Text & ";" & d.ListView1.Items(0).SubItems(1).Text
                ' The turn button appears only after the route list has loaded, so the test waits
                ' for it before raising its click.
                PumpUntil(Function() d.cmdWend.Visible)
                Raise(d.cmdWend, "OnClick", EventArgs.Empty)
                ' The stand-in knows one route per pair; two more show the sorting.
                d.SetRoutes("2;Gleis 1 - Gleis 3|12;Umweg|1;Gleis 1 - Gleis 2")
                For Each col As Integer In {0, 0, 1}
                    ' OnColumnClick is protected, so it is invoked by reflection. Sorting compares
                    ' text: column 0 first gives 2,12,1, which is descending as text, because "2"
                    ' sorts after "12". A second click gives ascending 1,12,2. Column 1 starts
                    ' descending again by name, so Umweg (12) comes first, then 2 and 1.
                    GetType(ListView).GetMethod("OnColumnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(d.ListView1, {New ColumnClickEventArgs(col)})
                    sorted &= String.Join(",", d.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text)) & " "
                Next
                For Each i As ListViewItem In d.ListView1.Items : i.Selected = i.Text = "2" : Next
                Assert.Equal(4, d.cmbAblauf.Items.Count)
                ' Index 2 of the four sequence entries travels as the second value of SwitchRoute.
                d.cmbAblauf.SelectedIndex = 2
                d.cmdSwitch.PerformClick()
            End Sub)
            MenuAt(c, 5, 3)("Select start").PerformClick()
            MenuAt(c, 19, 6)("Select destination").PerformClick()
            Assert.True(server.Got("<< [Command SwitchRoute 2;2]"))
            Assert.Contains("<< [Command RouteList 5;3;19;6]", server.Received)
            Assert.Contains("<< [Command LokDirection 1;r]", server.Received)
            Assert.Equal("2;Gleis 1 - Gleis 3", shown)
            Assert.Equal("2,12,1 1,12,2 12,2,1 ", sorted)
            ' The route switches the article at 9;3 as it is set.
            Assert.True(PumpUntil(Function() Plan(9, 3).SubType = 1))
        End Sub)
    End Sub
#End Region

#Region "Counter, feedback modules, tasks"
    <Fact>
    Public Sub CounterCellShowsItsValueAndSetsTheNewOne()
        WithPlan(Sub(c, server)
            Dim shown As String = ""
            WhenShown(Of frmCounter)(Sub(d)
                shown = d.txtValue.Text
                d.txtValue.Text = "27"
                d.cmdOK.PerformClick()
            End Sub)
            ' Tapping a counter cell opens the value dialog pre-filled with the cell's SubType,
            ' 12.
            TapCell(c, 28, 0)
            Assert.Equal("12", shown)
            Assert.True(server.Got("<< [Command SetCounter 28;0;27]"))
            Assert.True(PumpUntil(Function() Plan(28, 0).SubType = 27))
        End Sub)
    End Sub

    <Fact>
    Public Sub FeedbackTabShowsContactsAsTheyChangeAndIsLeftWithNoModules()
        WithControlScreen(False, Sub(c, server)
            TabAt(c, 0.6)
            ' Opening the feedback tab selects a window of 8 modules starting at module 1.
            Assert.True(server.Got("<< [Command RMKSelect 1;8]"))
            Assert.True(PumpUntil(Function() Red(c, 0, 0) And Red(c, 4, 7)))
            Assert.False(Red(c, 0, 1))
            server.Type("contact 1 1")
            Assert.True(PumpUntil(Function() Red(c, 0, 1)))
            server.Clear()
            ' Leaving for the task tab deselects every module with 0;0.
            TabAt(c, 0.8)
            Assert.True(server.Got("<< [Command RMKSelect 0;0]"))
        End Sub)
    End Sub

    <Fact>
    Public Sub FeedbackWindowMovesByArrowDragAndSearch()
        WithControlScreen(False, Sub(c, server)
            TabAt(c, 0.6)
            Assert.True(PumpUntil(Function() Red(c, 0, 0)))
            ' A tap in the right quarter of the top strip moves the window forward by eight
            ' modules, from 1 to 9.
            Tap(c.picRMK, c.picRMK.Width * 3 \ 4, 5)
            Assert.True(server.Got("<< [Command RMKSelect 9;8]"))
            Assert.True(PumpUntil(Function() Not Red(c, 0, 0)))
            Dim y As Integer = c.picRMK.Height \ 2
            ' Dragging down two module rows plus a pixel moves the window back by two, to 7.
            Drag(c.picRMK, 100, y, 100, y + 2 * (c.picRMK.Height \ 8) + 1)
            Assert.True(server.Got("<< [Command RMKSelect 7;8]"))
            c.cmdSuche.PerformClick()
            Assert.True(c.txtSucheRMK.Visible)
            ' Searching for a contact moves the window so that it contains that contact.
            c.txtSucheRMK.Text = "24"
            Assert.True(server.Got("<< [Command RMKSelect 3;8]"))
            Assert.True(PumpUntil(Function() Red(c, 2, 7)))
        End Sub)
    End Sub

    <Fact>
    Public Sub TasksComeAndGoAndMarkTheTabIcon()
        WithControlScreen(False, Sub(c, server)
            TabAt(c, 0.8)
            ' One task is present at the start, and the tab icon is marked while there are any
            ' tasks.
            Assert.True(PumpUntil(Function() c.lstTask.Items.Count = 1 AndAlso Marked(c)))
            server.Type("task add Kohle holen")
            Assert.True(PumpUntil(Function() c.lstTask.Items.Count = 2))
            ' Removing task 1 removes the first entry, so the task that was added stays.
            server.Type("task remove 1")
            Assert.True(PumpUntil(Function() c.lstTask.Items.Count = 1))
            Assert.Equal("Kohle holen", c.lstTask.Items(0).Text)
            Assert.True(Marked(c))
            server.Type("task clear")
            Assert.True(PumpUntil(Function() c.lstTask.Items.Count = 0))
            Assert.False(Marked(c))
        End Sub)
    End Sub
#End Region

#Region "Server messages, disconnect, exit"
    <Fact>
    Public Sub ServerMessagesAreAnsweredWithTheChoice()
        WithControlScreen(False, Sub(c, server)
            ' Each row holds a message number, the button pressed and the code sent back: OK gives
            ' 1, No gives 2 and Cancel gives 3.
            For Each m As String() In {({"1", "OK", "1"}), ({"2", "No", "2"}), ({"3", "Cancel", "3"})}
                Dim seen As String = Nothing
                AnswerMessage(m(1), Sub(t) seen = t)
                server.Type("msg " & m(0) & " Frage " & m(0))
                Assert.True(server.Got("<< [Command MessageDone " & m(0) & ";" & m(2) & "]"), m(1))
                Assert.Equal("Frage " & m(0), seen)
            Next
        End Sub)
    End Sub

    <Fact>
    Public Sub LockedArticleAndMissingRouteShowTheirMessages()
        WithPlan(Sub(c, server)
            ' The route is switched straight away with the dialog's defaults; the article at 9;3
            ' lies within it afterwards.
            WhenShown(Of frmStartZiel)(Sub(d) d.cmdSwitch.PerformClick())
            MenuAt(c, 5, 3)("Select start").PerformClick()
            MenuAt(c, 19, 6)("Select destination").PerformClick()
            Assert.True(server.Got("-- route 2 set"))
            Dim seen As String = Nothing
            AnswerMessage("OK", Sub(t) seen = t)
            ' The server refuses with MaLock because the article lies within the active route, and
            ' the screen shows that as a message.
            TapCell(c, 9, 3)
            Assert.True(server.Got(">> [Reply MaLock]"))
            Assert.True(PumpUntil(Function() seen IsNot Nothing))
            Assert.Equal("Solenoid device within active route", seen)
            seen = Nothing
            AnswerMessage("OK", Sub(t) seen = t)
            MenuAt(c, 5, 3)("Select start").PerformClick()
            MenuAt(c, 20, 9)("Select destination").PerformClick()
            Assert.True(server.Got(">> [Reply NoRouteList]"))
            Assert.True(PumpUntil(Function() seen IsNot Nothing))
            Assert.Equal("No Route or Tour found!", seen)
        End Sub)
    End Sub

    <Fact>
    Public Sub DisconnectClosesTheScreenWithItsMessage()
        WithControlScreen(False, Sub(c, server)
            Dim seen As String = Nothing
            AnswerMessage("OK", Sub(t) seen = t)
            server.Type("disconnect")
            ' Depending on the timing, the form is either disposed or just hidden once it closes.
            Assert.True(PumpUntil(Function() c.IsDisposed OrElse Not c.Visible))
            Assert.Equal("Connection terminated by server!", seen)
        End Sub)
    End Sub

    <Fact>
    Public Sub ExitAreaNoKeepsRunningAndExitItemYesEndsAfterSaving()
        ' Yes ends the process, so the program runs in one of its own, clicked with xdotool.
        Using server As New StandIn
            ' A settings file of only the address and port is written; how many lines the file
            ' holds later shows whether the program saved its settings.
            IO.File.WriteAllLines(IniFile, {"127.0.0.1", server.Port.ToString})
            Dim p As Process = StartProcess()
            Try
                ' Clicks go to fixed window coordinates, and the sleeps give each window time to
                ' appear before it is clicked.
                Click("License agreement", 20, 10)
                Threading.Thread.Sleep(1000)
                Click("LordaNia", 123, 197)
                Assert.True(server.Got("<< [Command LokList]"))
                Threading.Thread.Sleep(1000)
                ' The exit area of the tab strip, then No in the question.
                Click("LordaNia", 228, 271)
                Threading.Thread.Sleep(1000)
                Click("LordaNia", 150, 70)
                ' After No, the process must still be running 1.5 seconds later and still
                ' connected, with the settings file unchanged at two lines.
                Assert.False(p.WaitForExit(1500))
                Assert.DoesNotContain("-- client gone", server.Received)
                Assert.Equal(2, IO.File.ReadAllLines(IniFile).Length)
                ' Menu, Exit, then Yes.
                Click("LordaNia", 20, 10)
                Threading.Thread.Sleep(500)
                Click("LordaNia", 40, 162)
                Threading.Thread.Sleep(1000)
                Click("LordaNia", 57, 70)
                Assert.True(p.WaitForExit(15000))
                Assert.True(server.Got("-- client gone"))
                Assert.Equal(14, IO.File.ReadAllLines(IniFile).Length)
            Finally
                ' Killing the process on any failure keeps it from outliving the test.
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub
#End Region

    ' The control screen in plan mode, on the plan's tab.
    Private Shared Sub WithPlan(ByVal body As Action(Of WDPRemoteControlPDA, StandIn))
        WithControlScreen(True, Sub(c, server)
            ' The share 0.4 falls on the key tab, which shows the plan when plan mode is on.
            TabAt(c, 0.4)
            body(c, server)
        End Sub)
    End Sub

    ' Taps the tab strip at a share of its width, as a user picks a tab there.
    Private Shared Sub TabAt(ByVal c As WDPRemoteControlPDA, ByVal share As Double)
        ' Shares used by the tests: 0.4 for keys or the plan, 0.6 for feedback and 0.8 for tasks.
        Tap(c.panelTab, CInt(c.panelTab.Width * share), c.panelTab.Height \ 2)
    End Sub

    ' The key list's rows as the form lays them out (28 pixels a row at 96 DPI, in whole rows).
    Private Shared Function RowHeight(ByVal c As WDPRemoteControlPDA) As Double
        ' For example, a height of 290 gives 290 / 28 ≈ 10.4, which rounds to 10 rows, each 29.0
        ' pixels high, so the rows fill the list exactly.
        Return c.tabKeyB.Height / CInt(c.tabKeyB.Height / 28)
    End Function

    Private Shared Sub PressKey(ByVal c As WDPRemoteControlPDA, ByVal row As Integer)
        ' The key is tapped 20 pixels left of the scroll bar, at the vertical centre of the row.
        ' For row 0 of 29-pixel rows, CInt(14.5) rounds half to even and gives 14.
        Dim x As Integer = c.picKeyB.Width - c.VScrollBar1.Width - 20, y As Integer = CInt((row + 0.5) * RowHeight(c))
        Tap(c.picKeyB, x, y)
    End Sub

    ' The names of the key list shown; entry 0 stays empty.
    Private Shared Function KeyNames(ByVal c As WDPRemoteControlPDA) As String
        Return String.Join(",", c.MaListAktuell.Skip(1).Select(Function(a) a.Name))
    End Function

    ' Taps a plan cell after scrolling it into view, as a user does.
    Private Shared Sub TapCell(ByVal c As WDPRemoteControlPDA, ByVal x As Integer, ByVal y As Integer)
        ' Only columns up to 12 past the offset count as visible. A column outside that range is
        ' scrolled to sit 7 from the left edge, within 0 and the bar's maximum. For example, x 20
        ' at offset 0 gives offset 13. Rows are never scrolled.
        If x < c.HScrollBar1.Value Or x > c.HScrollBar1.Value + 12 Then c.HScrollBar1.Value = Math.Max(0, Math.Min(c.HScrollBar1.Maximum, x - 7))
        ' The tap lands on the cell's centre, at (20 − 13 + 0.5) × 16 = 104 pixels at 100 %.
        Tap(c.picKeyB, CInt((x - c.HScrollBar1.Value + 0.5) * ZoomFaktor), CInt((y - c.VScrollBar1.Value + 0.5) * ZoomFaktor))
    End Sub

    ' The colours drawn for a plan cell in view.
    Private Shared Function Cell(ByVal c As WDPRemoteControlPDA, ByVal x As Integer, ByVal y As Integer) As Integer()
        Dim b As Bitmap = CType(c.picKeyB.Image, Bitmap), z As Integer = CInt(ZoomFaktor), p As New List(Of Integer)
        For i As Integer = 0 To z * z - 1
            ' The z × z pixels are read row by row: i Mod z gives the column within the cell and i
            ' \ z the row, so 100 % yields 256 values.
            p.Add(b.GetPixel((x - c.HScrollBar1.Value) * z + i Mod z, (y - c.VScrollBar1.Value) * z + i \ z).ToArgb)
        Next
        Return p.ToArray
    End Function

    ' The plan's visible picture as drawn, or after a full redraw at the same offsets.
    Private Shared Function Redrawn(ByVal c As WDPRemoteControlPDA, ByVal full As Boolean) As Integer()
        If full Then
            ' The four remembered drawing bounds are non-public; setting them to -1 before
            ' RefreshKeyB is what makes the redraw full.
            For Each name As String In {"oldXmin", "oldXmax", "oldYmin", "oldYmax"}
                c.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(c, -1)
            Next
            c.GetType.GetMethod("RefreshKeyB", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, Nothing)
        End If
        Dim b As Bitmap = CType(c.picKeyB.Image, Bitmap), p As New List(Of Integer)
        ' The whole picture is read row by row so that two readings can be compared element by
        ' element.
        For i As Integer = 0 To c.picKeyB.Width * c.picKeyB.Height - 1
            p.Add(b.GetPixel(i Mod c.picKeyB.Width, i \ c.picKeyB.Width).ToArgb)
        Next
        Return p.ToArray
    End Function

    ' Taps a train-number field and hands over its menu's items by text. ContextMenu.Show runs a
    ' loop of its own under Mono until the menu goes, so a timer closes it from inside that loop
    ' as Mono does before it clicks an item; the caller then clicks the item.
    Private Shared Function MenuAt(ByVal c As WDPRemoteControlPDA, ByVal x As Integer, ByVal y As Integer) As Dictionary(Of String, MenuItem)
        ' The timer has to be started before TapCell, whose Show call does not return until the
        ' menu closes; the timer fires within that loop.
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
            tm.Stop()
            ' Menu's Tracker and its Deactivate method are non-public, so both are reached by
            ' reflection.
            Dim tracker As Object = GetType(Menu).GetProperty("Tracker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c.ContextMenu1)
            tracker.GetType.GetMethod("Deactivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(tracker, Nothing)
        End Sub
        tm.Start()
        TapCell(c, x, y)
        tm.Dispose()
        ' Separators, whose text is "-", are dropped first; ToDictionary needs each remaining text
        ' to be unique.
        Return c.ContextMenu1.MenuItems.Cast(Of MenuItem).Where(Function(m) m.Text <> "-").ToDictionary(Function(m) m.Text)
    End Function

    ' True when contact j of row i of the feedback picture is drawn red (the left, real half).
    Private Shared Function Red(ByVal c As WDPRemoteControlPDA, ByVal i As Integer, ByVal j As Integer) As Boolean
        ' The picture's rows are its height less 20, divided by 8, and its contacts are its width
        ' less 4, divided by 9. For example, a width of 240 gives CInt(236 / 9) = 26 pixels a
        ' contact.
        Dim h As Integer = CInt((c.tabRMK.Height - 20) / 8), w As Integer = CInt((c.tabRMK.Width - 4) / 9)
        ' The sample lies 3 pixels into the right side of the contact's left half, and a quarter
        ' row down below the 22-pixel top strip. With w = 26, contact j is read at x = 18 + 26j.
        Dim p As Color = CType(c.picRMK.Image, Bitmap).GetPixel(2 + CInt(w / 2) + j * w + 3, 22 + i * h + CInt((h - 4) / 4) + 2)
        ' Red is taken as a strong red with little green, so that the real drawing is not mistaken
        ' for anti-aliased edges or other colours.
        Return p.R > 200 And p.G < 60
    End Function

    ' True when the tab strip draws the task icon marked (the red frame around it).
    Private Shared Function Marked(ByVal c As WDPRemoteControlPDA) As Boolean
        Using b As New Bitmap(c.panelTab.Width, c.panelTab.Height), g As Graphics = Graphics.FromImage(b)
            ' The strip is painted into a bitmap of its own through OnPaint, so the check does not
            ' depend on what is on screen.
            Raise(c.panelTab, "OnPaint", New PaintEventArgs(g, New Rectangle(Point.Empty, b.Size)))
            ' The pixel 9 up and 9 left of the task icon's centre, at four fifths of the width, is
            ' where the red frame's corner is drawn.
            Return b.GetPixel(c.panelTab.Width * 4 \ 5 - 9, c.panelTab.Height \ 2 - 9).ToArgb = Color.Red.ToArgb
        End Using
    End Function

End Class
