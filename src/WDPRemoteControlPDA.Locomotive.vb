' Part of the remote-control form that picks a locomotive, drives its speed and functions, and
' shows its speed on a dial and two bars. Every request to the server goes through Send as a
' bracketed text command. The speed of a loco is held as G from 0 to 1000, and SpeedtoG and
' GtoSpeed convert it to and from a speed with the loco's 29 measuring points (steps 0 to 28).
' SollG, IstG and TrackSpeed are shared by the dial, the bars and the keys. SetTrackSpeed records
' each sent G in the loco's SollGSend list so that SpeedDifference can match it against reported
' speeds. LastID lets a rebuilt list reselect the previous loco.
Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sizes both plan scroll bars so that one unit is one plan cell, with Maximum being the first
    ''' cell that still fills the view. Example: 40 rows, a 200-pixel picture and ZoomFaktor 10 give
    ''' 40 + 1 - 20 = 21.
    ''' </summary>
    Private Sub setScrollBarPlan()
        ' Setting the range or Value can raise the scroll events, so the flag is held True while
        ' they are set.
        setScrollBarByCode = True

        VScrollBar1.Minimum = 0
        ' The Double result is rounded to Integer on its way into max, which keeps Maximum at 0 or
        ' above when the whole plan fits.
        VScrollBar1.Maximum = max(0, PlanZeilen + 1 - picKeyB.Height / ZoomFaktor)
        VScrollBar1.SmallChange = 1
        VScrollBar1.LargeChange = 1

        HScrollBar1.Minimum = 0
        HScrollBar1.Maximum = max(0, PlanSpalten + 1 - picKeyB.Width / ZoomFaktor)
        HScrollBar1.SmallChange = 1
        HScrollBar1.LargeChange = 1

        ' The stored offset is capped at the new Maximum, because a Value above the range throws.
        ' With LargeChange 1, Maximum itself is a reachable position.
        If offSetX < HScrollBar1.Maximum Then
            HScrollBar1.Value = offSetX
        Else
            HScrollBar1.Value = HScrollBar1.Maximum
        End If
        If offSetY < VScrollBar1.Maximum Then
            VScrollBar1.Value = offSetY
        Else
            VScrollBar1.Value = VScrollBar1.Maximum
        End If

        setScrollBarByCode = False

    End Sub

    Private Function max(ByVal v1 As Integer, ByVal v2 As Integer) As Integer
        If v1 > v2 Then Return v1 Else Return v2
    End Function

    Private Sub cmdReloadTrack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReloadTrack.Click
        reLoadTrackSymbols()
    End Sub

    ''' <summary>
    ''' Rebuilds the loco combo in the order of LokListe, so a combo index is also a LokListe index.
    ''' The sort, which uses the elements' own ordering, is skipped only when sort method 1 is
    ''' chosen and the descriptions are not loaded yet.
    ''' </summary>
    Private Sub SetLokListe()
        cmbLoks.Items.Clear()
        If Not (LokSortMethod = 1 And Not BeschreibungenLoaded) Then
            Array.Sort(LokListe)
        End If
        For Index As Integer = 0 To UBound(LokListe)
            cmbLoks.Items.Add(LokListe(Index))
        Next
        If cmbLoks.Items.Count > 0 Then
            ' Setting a selection raises SelectedIndexChanged, so rebuilding the list also
            ' requests info and state for the loco it selects.
            GetLastSelectedLok()
        End If
    End Sub

    ''' <summary>
    ''' Reselects the loco whose ID is in LastID, with 0 meaning none was chosen. When the loop ends
    ''' without Exit For, Index is UBound + 1. Example: five entries and no match leave Index at 5,
    ''' so the first entry is selected.
    ''' </summary>
    Private Sub GetLastSelectedLok()
        If LastID = 0 Then
            cmbLoks.SelectedIndex = 0
        Else
            Dim Index As Integer
            For Index = 0 To UBound(LokListe)
                If LokListe(Index).ID = LastID Then
                    cmbLoks.SelectedIndex = Index
                    Exit For
                End If
            Next
            If (Index > UBound(LokListe)) Then
                cmbLoks.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks a reported speed against the queue of speeds sent earlier. On a match, the older
    ''' entries before it are dropped and the matching entry stays. Example: queue [100, 200, 300]
    ''' and speed 200 leave [200, 300] and give False. A speed of 250, or an empty queue, clears the
    ''' queue and gives True.
    ''' </summary>
    Private Function SpeedDifference(ByVal speed As Integer, ByRef Lok As ListElement) As Boolean
        For SollGIndex As Integer = 0 To Lok.SollGSend.Count - 1
            If Lok.SollGSend(SollGIndex) = speed Then
                For Index As Integer = 0 To SollGIndex - 1
                    Lok.SollGSend.RemoveAt(0)
                Next
                Return False
            End If
        Next
        Lok.SollGSend.Clear()
        Return True
    End Function

    ''' <summary>
    ''' Asks the server for the loco list and opens the progress window with the loading text.
    ''' </summary>
    Private Sub GetLokListe()
        Send("[Command LokList]")
        SetProgressWindow(GetLocalizedString("Lade Lokomotiven...", "Loading locomotives..."), 0)
    End Sub

    Private Sub GetLokDescrList()
        Send("[Command LokDescrList]")
    End Sub

    ''' <summary>
    ''' In plan mode the track plan is requested only when gbsymbol.bmp already exists under path.
    ''' Otherwise the track symbols are fetched first. Without the plan, the solenoid device list is
    ''' requested instead.
    ''' </summary>
    Private Sub GetMaListe()
        If PlanEnabled Then
            If System.IO.File.Exists(path & "\gbsymbol.bmp") Then
                Send("[Command GPlan]")
                SetProgressWindow(GetLocalizedString("Lade Gleisplan...", "Loading track diagram..."), 0)
            Else
                reLoadTrackSymbols()
            End If
        Else
            Send("[Command MaList]")
            SetProgressWindow(GetLocalizedString("Lade Magnetartikel...", "Loading solenoid devices..."), 0)
        End If
    End Sub

    Private Sub reLoadTrackSymbols()
        ' The current zoom level is sent as part of the command, so the symbols come back at the
        ' size in use.
        Send("[Command GbSymbolsBMP " & Format(ZoomStufe) & "]")
        SetProgressWindow(GetLocalizedString("Lade Gleissymbole...", "Loading track symbols..."), 1)
    End Sub

    ''' <summary>
    ''' Writes the message as UTF-8 bytes with no length prefix, so the brackets alone mark where a
    ''' command ends. When the stream can't write, the message is dropped without notice. A write
    ''' error shows its stack trace and is not raised to the caller.
    ''' </summary>
    Sub Send(ByVal Message As String)
        If networkStream.CanWrite Then ' Schauen, ob wir was senden duerfen

            Dim sendBytes As [Byte]() = System.Text.Encoding.UTF8.GetBytes(Message)
            Try
                networkStream.Write(sendBytes, 0, sendBytes.Length)
            Catch ex As Exception
                MsgBox(ex.StackTrace.ToString())
            End Try
        End If
    End Sub

    Private Sub cmbLoks_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoks.GotFocus
        ' Errors raised while moving focus are ignored, so a focus change can't stop the form.
        On Error Resume Next
        If txtSucheLok.Visible Then
            txtSucheLok.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Asks for the loco's state, and for its function decoder state only when FDDNr is above 0.
    ''' NoFD records which case applied.
    ''' </summary>
    Private Sub RequestState()
        If cmbLoks.SelectedItem Is Nothing Then Exit Sub
        Send("[Command LokState " & Format(CType(cmbLoks.SelectedItem, ListElement).ID) & "]")
        If CType(cmbLoks.SelectedItem, ListElement).FDDNr > 0 Then
            Send("[Command FDState " & Format(CType(cmbLoks.SelectedItem, ListElement).ID) & "]")
            NoFD = False
        Else
            NoFD = True
        End If
    End Sub

    ''' <summary>
    ''' Clears everything left from the loco shown before: pending speeds (so an old entry can't
    ''' match a new report), the 34 function buttons and the 29 loco and 29 decoder function states.
    ''' It then requests the new loco's info and state and stores its ID in LastID for later
    ''' reselection.
    ''' </summary>
    Private Sub SelectLok()
        If cmbLoks.SelectedItem Is Nothing Then Exit Sub
        CType(cmbLoks.SelectedItem, ListElement).SollGSend.Clear()
        'alte Funktioneninfo löschen, wird von Server unteranderem neu übertragen
        For Index As Integer = 0 To 33
            FunktionsSchalter(Index).Visible = False
        Next
        For Index As Integer = 0 To 28
            CType(cmbLoks.SelectedItem, ListElement).LokFunktionen(Index) = ""
            CType(cmbLoks.SelectedItem, ListElement).FDFunktionen(Index) = ""
        Next
        Send("[Command LokInfo " & Format(CType(cmbLoks.SelectedItem, ListElement).ID) & "]")
        RequestState()
        LastID = CType(cmbLoks.SelectedItem, ListElement).ID
        If Not txtSucheLok.Visible Then
            TextBox1.Text = ""
            TextBox1.Focus()
        End If
    End Sub

    Private Sub cmbLoks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbLoks.SelectedIndexChanged
        SelectLok()
    End Sub

    ''' <summary>
    ''' The PictureBox Tag says which function was pressed. 0 to 99 is a loco function, and 100 and
    ''' up is decoder function Tag - 100. Example: Tag "105" toggles decoder function 5. A value of
    ''' "1" becomes "0" and any other value becomes "1". The new state is sent to the server.
    ''' </summary>
    Private Sub F_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If cmbLoks.SelectedItem Is Nothing Then Exit Sub
        Tastatur.Vibrate(50)
        Dim Nr As Integer = Val(CType(sender, PictureBox).Tag)

        ' Prüfen, aktive Lok-F oder FD-F
        If Nr < 0 Then Exit Sub
        If Nr < 100 Then
            ' Lok-F
            If CType(cmbLoks.SelectedItem, ListElement).LokFunktionen(Nr) = "1" Then
                CType(cmbLoks.SelectedItem, ListElement).LokFunktionen(Nr) = "0"
            Else
                CType(cmbLoks.SelectedItem, ListElement).LokFunktionen(Nr) = "1"
            End If
            SetFunktionIcon(CType(cmbLoks.SelectedItem, ListElement), Nr)
            Send("[Command LokFunction " & Format(CType(cmbLoks.SelectedItem, ListElement).ID) & ";" & Format(Nr) & ";" & CType(cmbLoks.SelectedItem, ListElement).LokFunktionen(Nr) & "]")
        Else
            Nr -= 100
            ' FD-F
            If CType(cmbLoks.SelectedItem, ListElement).FDFunktionen(Nr) = "1" Then
                CType(cmbLoks.SelectedItem, ListElement).FDFunktionen(Nr) = "0"
            Else
                CType(cmbLoks.SelectedItem, ListElement).FDFunktionen(Nr) = "1"
            End If
            SetFunktionIcon(CType(cmbLoks.SelectedItem, ListElement), Nr + 100)
            Send("[Command FDFunction " & Format(CType(cmbLoks.SelectedItem, ListElement).ID) & ";" & Format(Nr) & ";" & CType(cmbLoks.SelectedItem, ListElement).FDFunktionen(Nr) & "]")
        End If
    End Sub

    ''' <summary>
    ''' The G value is added to SollGSend before the command goes out, so SpeedDifference can match
    ''' a reported speed against it. The command has the form LokSpeed id;G.
    ''' </summary>
    Private Sub SetTrackSpeed()
        If cmbLoks.SelectedItem Is Nothing Then Exit Sub
        Dim TrackSpeedStr As String = Format(TrackSpeed)
        SollG = TrackSpeed
        HIndicatorSoll.Refresh()
        CType(cmbLoks.SelectedItem, ListElement).SollGSend.Add(SollG)
        Send("[Command LokSpeed " & Format(CType(cmbLoks.SelectedItem, ListElement).ID) & ";" & TrackSpeedStr & "]")
    End Sub

    ''' <summary>
    ''' Moves the target needle and the target bar to the clicked point without sending anything.
    ''' The check on the left button also filters out mouse moves when no button is held.
    ''' </summary>
    Private Sub picTacho_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picTacho.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim xG As Single = TachoKlickToG(e.X, e.Y)
            SetTacho(Val(xG), IstG)
            SollG = xG
            HIndicatorSoll.Refresh()
            picSlider.Refresh()
        End If
    End Sub

    Private Sub picTacho_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picTacho.MouseMove
        picTacho_MouseDown(sender, e)
    End Sub

    ''' <summary>
    ''' The speed is sent only when the button is released, so dragging the needle doesn't send a
    ''' command for every move.
    ''' </summary>
    Private Sub picTacho_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picTacho.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            picTacho_MouseDown(sender, e)
            TrackSpeed = SollG
            SetTrackSpeed()
        End If
    End Sub

    ''' <summary>
    ''' Turns a click into G through its angle around the dial centre. Atan gives -90 to 90 degrees,
    ''' and 180 is added for the left half. 222 minus the angle then gives a position on a
    ''' 264-degree arc, clamped to 0 to 264. Example: a click straight above the centre gives 90,
    ''' then 132, which is half of Tacho_4_4. That speed is turned into G with the selected loco's
    ''' measuring points.
    ''' </summary>
    Private Function TachoKlickToG(ByVal x As Single, ByVal Y As Single) As Single
        Dim PosX As Single = x - (picTacho.Width / 2)
        Dim PosY As Single = picTacho.Height / 2 - Y
        If PosX <> 0 Then
            TachoKlickToG = Math.Atan(PosY / PosX) * 180 / 3.1415
        Else
            TachoKlickToG = 90
        End If
        If (PosX < 0) Then TachoKlickToG += 180
        TachoKlickToG = 264 - (TachoKlickToG + 42)
        If (TachoKlickToG < 0) Then TachoKlickToG = 0
        If (TachoKlickToG > 264) Then TachoKlickToG = 264
        Dim TempSpeed As Single = TachoKlickToG * Val(Tacho_4_4) / 264
        TachoKlickToG = SpeedtoG(CType(cmbLoks.SelectedItem, ListElement), TempSpeed)
    End Function

    ''' <summary>
    ''' Both needle angles come from speed / Tacho_4_4 scaled to 0 to 120, which fTacho maps onto
    ''' the dial. The label shows "1" when the target G is above 0 but the speed rounds to 0, so a
    ''' moving target never reads 0.
    ''' </summary>
    Private Sub SetTacho(ByVal SollG As Integer, ByVal IstG As Integer)
        Dim Speed As Integer = GtoSpeed(CType(cmbLoks.SelectedItem, ListElement), IstG)
        Dim winkelIst As Double = Speed / Tacho_4_4
        winkelIst *= 120
        Speed = GtoSpeed(CType(cmbLoks.SelectedItem, ListElement), SollG)
        lblKMH.Text = Format(Speed, "0")
        If lblKMH.Text = "0" And SollG > 0 Then lblKMH.Text = "1"
        Dim winkelSoll As Double = Speed / Tacho_4_4
        winkelSoll *= 120
        fTacho(0, 120, 8, 52, 0.1, winkelIst, winkelSoll)
        picTacho.Refresh()
    End Sub

    Private Sub picTacho_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picTacho.Paint
        ' Label positions are set in a 106 by 105 layout and scaled to the box's real size. The
        ' needle end points come from the last call to fTacho.
        Dim Font As New Font("Arial", 7, FontStyle.Bold)
        Dim Brush As New SolidBrush(Color.White)
        Dim xFactor As Single = picTacho.Width / 106
        Dim yFactor As Single = picTacho.Height / 105
        e.Graphics.DrawString(Format(0), Font, Brush, 27 * xFactor, 67 * yFactor)
        e.Graphics.DrawString(Format(Tacho_1_4), Font, Brush, 18 * xFactor, 33 * yFactor)
        e.Graphics.DrawString(Format(Tacho_2_4), Font, Brush, 47 * xFactor, 13 * yFactor)
        e.Graphics.DrawString(Format(Tacho_3_4), Font, Brush, 70 * xFactor, 33 * yFactor)
        e.Graphics.DrawString(Format(Tacho_4_4), Font, Brush, 66 * xFactor, 67 * yFactor)
        Dim Stift As New Pen(Color.Red)
        Stift.Width = 2
        e.Graphics.DrawLine(Stift, VsollStart.X, VsollStart.Y, VsollEnd.X, VsollEnd.Y)
        Stift.Color = Color.Yellow
        e.Graphics.DrawLine(Stift, VistStart.X, VistStart.Y, VistEnd.X, VistEnd.Y)
        Brush.Dispose()
        Font.Dispose()
        Stift.Dispose()
    End Sub

    '
    ' Draw used for the tacho
    ' Values are given in degrees
    '
    Private Sub fTacho(ByVal dMinStart As Double, ByVal dMaxStart As Double, ByVal dMin As Double, ByVal dMax As Double, ByVal dNeedleLength As Double, ByVal dValue As Double, ByVal dValue2 As Double)
        ' The values 0 to 120 map linearly onto positions 8 to 52, at 6 degrees each, so the
        ' needles sweep from -48 to -312 degrees: 264 degrees, as in TachoKlickToG. With x = sin
        ' and y = cos on a screen whose y runs down, -48 points 42 degrees below the left
        ' horizontal. The target needle is an outer segment from 0.8 to 1 of the needle radius,
        ' and the actual needle runs from the centre to 0.8 of it.
        Dim start As Integer = 0
        Dim dmstart As Double
        Dim dm As Double

        Dim yw As Integer
        Dim xw As Integer
        Dim hr As Single
        Dim pw As Integer

        'Centre
        xw = picTacho.Width / 2
        yw = picTacho.Height / 2

        'Radius
        hr = IIf(xw > yw, yw, xw) - 5
        ' The needle radius is hr minus 10 percent. Example: a 106 by 105 box gives a centre of
        ' (53, 52), hr 47, pw 5 and a needle radius of 42.
        pw = hr * dNeedleLength

        'Calculation
        dmstart = dMaxStart - dMinStart
        dm = dMax - dMin

        'Variable
        Dim x As Single
        Dim y As Single
        Dim kx As Single
        Dim ky As Single

        Dim dNeedle As Double = dm / dmstart * dValue2 + dMin

        x = Math.Sin((start - dNeedle * 6) * GRAD_TO_RADIANS) * (hr - pw) + xw
        y = Math.Cos((start - dNeedle * 6) * GRAD_TO_RADIANS) * (hr - pw) + yw
        kx = Math.Sin((start - dNeedle * 6) * GRAD_TO_RADIANS) * (hr - pw) * 0.8 + xw
        ky = Math.Cos((start - dNeedle * 6) * GRAD_TO_RADIANS) * (hr - pw) * 0.8 + yw
        VsollStart.X = kx
        VsollStart.Y = ky
        VsollEnd.X = x
        VsollEnd.Y = y

        dNeedle = dm / dmstart * dValue + dMin

        x = Math.Sin((start - dNeedle * 6) * GRAD_TO_RADIANS) * (hr - pw) * 0.8 + xw
        y = Math.Cos((start - dNeedle * 6) * GRAD_TO_RADIANS) * (hr - pw) * 0.8 + yw
        VistStart.X = xw
        VistStart.Y = yw
        VistEnd.X = x
        VistEnd.Y = y
    End Sub

    ''' <summary>
    ''' The inverse of GtoSpeed. It finds the segment where point(i-1) &lt; speed &lt;= point(i),
    ''' interpolates inside it and scales the step by 1000 / 28. Example: points 14 = 70 and 15 = 75
    ''' with speed 72.8 give (2.8 / 5 + 14) × 1000 / 28 = 520. If no segment holds the speed, minId
    ''' stays 0.
    ''' </summary>
    Private Function SpeedtoG(ByVal AktLok As ListElement, ByVal Speed As Single) As Single
        If Speed <= 0 Then
            SpeedtoG = 0
        Else
            Dim dSpeed As Single = Speed
            Dim minId As Integer = 0
            If AktLok Is Nothing Then
                SpeedtoG = 0
                Exit Function
            End If
            If AktLok.LokRichtung Then
                ' Speeds at or above the top measuring point give the full G of 1000 right away.
                If Speed >= AktLok.MessPoints_Forward(28) Then
                    SpeedtoG = 1000
                    Exit Function
                End If
                For Index As Integer = 1 To 28
                    If (AktLok.MessPoints_Forward(Index - 1) < dSpeed) And (dSpeed <= AktLok.MessPoints_Forward(Index)) Then
                        minId = Index - 1
                        Exit For
                    End If
                Next
                Dim Diff As Single = AktLok.MessPoints_Forward(minId + 1) - AktLok.MessPoints_Forward(minId)
                SpeedtoG = (((dSpeed - AktLok.MessPoints_Forward(minId)) / Diff) + minId) * 1000 / 28
            Else
                If Speed >= AktLok.MessPoints_Backward(28) Then
                    SpeedtoG = 1000
                    Exit Function
                End If
                For Index As Integer = 1 To 28
                    If (AktLok.MessPoints_Backward(Index - 1) < dSpeed) And (dSpeed <= AktLok.MessPoints_Backward(Index)) Then
                        minId = Index - 1
                        Exit For
                    End If
                Next
                Dim Diff As Single = AktLok.MessPoints_Backward(minId + 1) - AktLok.MessPoints_Backward(minId)
                SpeedtoG = (((dSpeed - AktLok.MessPoints_Backward(minId)) / Diff) + minId) * 1000 / 28
            End If
        End If
    End Function

    ''' <summary>
    ''' G 0..1000 becomes a fractional speed step 0..28, interpolated between neighbouring measuring
    ''' points. Example: G 520 gives step 14.56, so point 14 plus 0.56 of the gap to point 15.
    ''' With no loco selected, as in SpeedtoG, the speed is 0.
    ''' </summary>
    Private Function GtoSpeed(ByVal AktLok As ListElement, ByVal G As Integer) As Single
        If AktLok Is Nothing Then Return 0
        Dim dFahrstufe As Single = CSng(G) * 28 / 1000
        If dFahrstufe < 0 Then dFahrstufe = 0
        Dim Diff As Single
        ' Step 28 has no upper neighbour, so G 1000 returns point 28 directly instead of reading
        ' index 29.
        If Int(dFahrstufe) < 28 Then
            If AktLok.LokRichtung Then
                Diff = AktLok.MessPoints_Forward(Int(dFahrstufe) + 1) - AktLok.MessPoints_Forward(Int(dFahrstufe))
                Return AktLok.MessPoints_Forward(Int(dFahrstufe)) + (Diff * (dFahrstufe - Int(dFahrstufe)))
            Else
                Diff = AktLok.MessPoints_Backward(Int(dFahrstufe) + 1) - AktLok.MessPoints_Backward(Int(dFahrstufe))
                Return AktLok.MessPoints_Backward(Int(dFahrstufe)) + (Diff * (dFahrstufe - Int(dFahrstufe)))
            End If
        Else
            If AktLok.LokRichtung Then
                Return AktLok.MessPoints_Forward(28)
            Else
                Return AktLok.MessPoints_Backward(28)
            End If
        End If
    End Function

    Private Sub picExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        ' The stream is closed before the client, the settings are saved, and End then stops the
        ' program.
        If MessageBox.Show(GetLocalizedString("", "Quit ") & Me.Text & GetLocalizedString(" beenden?", "?"), Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.No Then Exit Sub
        If Not networkStream Is Nothing Then networkStream.Close()
        If Not myTcpClient Is Nothing Then myTcpClient.Close()
        networkStream = Nothing
        myTcpClient = Nothing
        MainForm.Save()
        End
    End Sub

    Private Sub WDPRemoteControlPDA_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Tasten :
        ' FourWay, Directpad
        ' 0-9 DigitKeyboard
        ' Enter, Left, Right Fourway

        Static BaureihenIndex As Integer = -1

        ' Tasten wenn lokSuche aktiv ist
        If txtSucheLok.Visible Then Exit Sub
        ' Sind wir in der Lokliste ?
        If CurrentTab <> 0 Then Exit Sub

        ' Digital keys ?
        Dim DigitKey As Integer = -1

        Select Case e.KeyCode
            Case Windows.Forms.Keys.Up
                If cmbLoks.SelectedIndex > 0 Then cmbLoks.SelectedIndex -= 1
            Case Windows.Forms.Keys.Down
                If cmbLoks.SelectedIndex < cmbLoks.Items.Count - 1 Then cmbLoks.SelectedIndex += 1
            Case Windows.Forms.Keys.Left
                ' The arrows change G in steps of 25 and clamp it to 0 to 1000, so 40 presses
                ' cover the full range.
                If TrackSpeed >= 25 Then TrackSpeed -= 25 Else TrackSpeed = 0
                SetTrackSpeed()
            Case Windows.Forms.Keys.Right
                If TrackSpeed <= 975 Then TrackSpeed += 25 Else TrackSpeed = 1000
                SetTrackSpeed()
            Case Windows.Forms.Keys.Enter
                If Not picDigiNr.Visible Then
                    picHalt_Click(sender, e)
                Else
                    DigitKey = 10
                End If
            Case Windows.Forms.Keys.D0 To Windows.Forms.Keys.D9
                DigitKey = e.KeyCode - Windows.Forms.Keys.D0
        End Select

        ' The first digit opens the dial and clears it. Because Visible is now True, the block
        ' below handles that same digit.
        If Not picDigiNr.Visible And DigitKey > -1 And DigitKey < 10 Then
            picDigiNr.Visible = True
            TastaturAuswahl = ""
            AuswahlOpen = 0
            lblDigiNr.Text = ""
            BaureihenIndex = -1
            TextBox1.Text = ""
            TextBox1.Focus()
        ElseIf picDigiNr.Visible And DigitKey = 10 Then
            picDigiNr.Visible() = False
        End If

        ' Up to four digits are collected. A digit is added while the label is empty or ends with
        ' "-", meaning longer addresses still exist. Otherwise it starts a new number. Example
        ' with addresses 12 and 123: 1 shows "1-", 2 shows "12-" and finds loco 12, 3 shows "123",
        ' and 4 starts over at "4".
        If picDigiNr.Visible And DigitKey > -1 And DigitKey < 10 Then
            AuswahlOpen = 0
            If Len(TastaturAuswahl) < 4 Then
                If Len(lblDigiNr.Text) = 0 Then
                    TastaturAuswahl = TastaturAuswahl & Format(DigitKey)
                ElseIf Mid(lblDigiNr.Text, Len(lblDigiNr.Text)) = "-" Or Len(TastaturAuswahl) = 0 Then
                    TastaturAuswahl = TastaturAuswahl & Format(DigitKey)
                Else
                    TastaturAuswahl = Format(DigitKey)
                End If
            ElseIf Len(TastaturAuswahl) >= 4 Then
                TastaturAuswahl = Format(DigitKey)
            End If
            If Len(TastaturAuswahl) < 4 Then
                If ExistLoksInNextDecade(Val(TastaturAuswahl)) Then
                    lblDigiNr.Text = TastaturAuswahl & "-"
                Else
                    lblDigiNr.Text = TastaturAuswahl
                End If
            Else
                lblDigiNr.Text = TastaturAuswahl
            End If

            Dim ListIndex As Integer = SuchBaureihe(Val(TastaturAuswahl))
            If ListIndex <> -1 Then
                lblSuchBaureihe.Text = LokListe(ListIndex).BR
                BaureihenIndex = ListIndex
            Else
                lblSuchBaureihe.Text = ""
            End If
        End If
        ' Enter with a match selects that loco, which through SelectedIndexChanged loads it.
        ' Errors from that assignment are ignored.
        If DigitKey = 10 Then   ' Close dial
            ' -1 means no match.
            If BaureihenIndex > -1 Then
                Try
                    cmbLoks.SelectedItem = LokListe(BaureihenIndex)
                Catch ex As Exception
                End Try
            End If
            BaureihenIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Tells whether any loco address extends the typed prefix by one digit (Adresse × 10 to +9,
    ''' for prefixes below 1000) or by two digits (Adresse × 100 to +99, below 100). Example: prefix
    ''' 12 matches addresses 120 to 129 or 1200 to 1299.
    ''' </summary>
    Private Function ExistLoksInNextDecade(ByVal Adresse As Integer) As Boolean
        For Index As Integer = 0 To UBound(LokListe)
            If Adresse < 1000 Then
                If LokListe(Index).DNr >= Adresse * 10 And LokListe(Index).DNr <= Adresse * 10 + 9 Then
                    Return True
                End If
            End If
            If Adresse < 100 Then
                If LokListe(Index).DNr >= Adresse * 100 And LokListe(Index).DNr <= Adresse * 100 + 99 Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first index whose DNr equals the address, so with duplicates the first loco
    ''' wins. -1 means no match.
    ''' </summary>
    Private Function SuchBaureihe(ByVal Adresse As Integer) As Integer

        For Index As Integer = 0 To UBound(LokListe)
            If LokListe(Index).DNr = Adresse Then
                Return Index
            End If
        Next
        Return -1
    End Function

    Private Sub picSys_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sends the opposite of the current system state. SysStatus itself isn't changed here.
        If SysStatus Then
            Send("[Command Stop]")
        Else
            Send("[Command Go]")
        End If

    End Sub

    ''' <summary>
    ''' The bar is shown by covering its part to the right of SollG with picDeckSoll. Example: a
    ''' width of 102 and SollG 500 give offset 50, so the cover starts 50 pixels in and is 52 wide.
    ''' At 1000 or above the cover is hidden.
    ''' </summary>
    Private Sub HIndicatorSoll_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles HIndicatorSoll.Paint
        Dim offset As Integer = SollG * (HIndicatorSoll.Width - 2) / 1000
        If SollG < 1000 Then
            picDeckSoll.Visible = True
            picDeckSoll.Height = (HIndicatorSoll.Height - 2)
            picDeckSoll.Width = (HIndicatorSoll.Width - offset)
            picDeckSoll.Top = HIndicatorSoll.Top + 1
            picDeckSoll.Left = HIndicatorSoll.Left + offset
            picDeckSoll.Refresh()
        Else
            picDeckSoll.Visible = False
        End If
        picSlider.Refresh()
    End Sub

    ''' <summary>
    ''' Works the same way as the target bar, but for IstG with picDeckIst.
    ''' </summary>
    Private Sub HIndicatorIst_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles HIndicatorIst.Paint
        Dim offset As Integer = IstG * (HIndicatorIst.Width - 2) / 1000
        If IstG < 1000 Then
            picDeckIst.Visible = True
            picDeckIst.Height = (HIndicatorIst.Height - 2)
            picDeckIst.Width = (HIndicatorIst.Width - offset)
            picDeckIst.Top = HIndicatorIst.Top + 1
            picDeckIst.Left = HIndicatorIst.Left + offset
            picDeckIst.Refresh()
        Else
            picDeckIst.Visible = False
        End If
        picSlider.Refresh()
    End Sub

End Class
