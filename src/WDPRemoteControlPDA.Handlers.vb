Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

    Private Sub picHalt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picHalt.Click, picHalt2.Click
        TrackSpeed = 0
        SetTrackSpeed()
    End Sub

    Private Sub PicRichtung_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PicRichtung.MouseDown
        If cmbLoks.SelectedItem Is Nothing Then Exit Sub
        Send("[Command LokDirection " & Format(CType(cmbLoks.SelectedItem, ListElement).ID) & "]")
    End Sub

    ''' <summary>
    ''' The slider spans the tab's width: its left end is speed 0 and its right end 1000, the
    ''' scale of SollG. Like the tacho, pressing and dragging only show the new speed; releasing
    ''' sends it.
    ''' </summary>
    Private Sub picSlider_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left And Not cmbLoks.SelectedItem Is Nothing Then
            SollG = Math.Min(1000, Math.Max(0, e.X * 1000 \ picSlider.Width))
            SetTacho(SollG, IstG)
            HIndicatorSoll.Refresh()
            picSlider.Refresh()
        End If
    End Sub

    Private Sub picSlider_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseMove
        picSlider_MouseDown(sender, e)
    End Sub

    Private Sub picSlider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picSlider.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            picSlider_MouseDown(sender, e)
            TrackSpeed = SollG
            SetTrackSpeed()
        End If
    End Sub

    ''' <summary>
    ''' In the track plan a press starts a drag that tabKeyB_MouseMove follows and tabKeyB_MouseUp
    ''' ends. In the key list a press in the key column presses that row's article, released in
    ''' tabKeyB_MouseUp; a press elsewhere starts dragging the list.
    ''' </summary>
    Private Sub tabKeyB_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tabKeyB.MouseDown
        If PlanEnabled Then
            StartX = e.X
            StartY = e.Y
            ScrollX = e.X \ ZoomFaktor
            ScrollY = e.Y \ ZoomFaktor
            Scrolling = True
        ElseIf e.X < tabKeyB.Width - VScrollBar1.Width - 2.5 * My.Resources.schalt.Width * TransformFactor / OrigDPI Then
            KeyBScroll = True
            KeyBStartY = e.Y
        Else
            ' Same rows as RefreshKeyB draws.
            Dim Lines As Integer = tabKeyB.Height / 28 * (OrigDPI / TransformFactor)
            Dim Index As Integer = Int(e.Y / (tabKeyB.Height / Lines)) + ScrollValue()
            If Index > UBound(MaListAktuell) OrElse MaListAktuell(Index) Is Nothing Then Exit Sub
            Tastatur.Vibrate(50)
            MaSchaltIndex = Index
            MaListAktuell(Index).Down = True
            ReDrawMaSchalt(Index)
            Send("[Command MaDown " & Format(MaListAktuell(Index).x, "") & ";" & Format(MaListAktuell(Index).y, "") & "]")
        End If
    End Sub

    ''' <summary>
    ''' Shows function Nr of the locomotive on the button that carries Nr in its Tag: below 100 a
    ''' locomotive function, from 100 on the FD function Nr - 100.
    ''' </summary>
    Private Sub SetFunktionIcon(ByVal Lok As ListElement, ByVal Nr As Integer)
        Dim Icon As Integer
        Dim Zustand As String
        If Nr < 100 Then
            Icon = Lok.IconIndex(Nr)
            Zustand = Lok.LokFunktionen(Nr)
        Else
            Icon = Lok.FDIconIndex(Nr - 100)
            Zustand = Lok.FDFunktionen(Nr - 100)
        End If
        For Index As Integer = 0 To 33
            If CStr(FunktionsSchalter(Index).Tag) = Format(Nr, "") Then
                FunktionsSchalter(Index).Image = GetSymbolPicture(Icon, IIf(Zustand = "1", 1, 0))
                FunktionsSchalter(Index).Visible = True
            End If
        Next
    End Sub

    Private Sub F_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim Nr As Integer = Val(CType(sender, PictureBox).Tag)
        If Nr < 0 Then Exit Sub
        If Nr >= 100 Then Nr -= 100
        Using Schrift As New Font("Arial", 6, FontStyle.Regular), Pinsel As New SolidBrush(Color.White)
            e.Graphics.DrawString(Format(Nr), Schrift, Pinsel, 0, 0)
        End Using
    End Sub

    Private Sub AddTask(ByVal ID As Long, ByVal Text1 As String, ByVal Text2 As String)
        Dim Eintrag As New ListViewItem(Text1)
        Eintrag.SubItems.Add(Text2)
        Eintrag.Tag = ID
        lstTask.Items.Add(Eintrag)
    End Sub

    Private Sub RemoveTask(ByVal ID As Long)
        For Index As Integer = lstTask.Items.Count - 1 To 0 Step -1
            If CLng(lstTask.Items(Index).Tag) = ID Then lstTask.Items.RemoveAt(Index)
        Next
    End Sub

    ' Designer places of the function keys, taken back in portrait.
    Private KeyPlaces As Dictionary(Of Control, Rectangle)

    ''' <summary>
    ''' Portrait puts the tab strip along the bottom, landscape along the right side. In landscape
    ''' the function keys stand four to a row on each side of the tacho, as SimFKlickLand reads
    ''' them: F1..F4 from the outside in on the left, FDF1..FDF4 from the inside out on the right.
    ''' </summary>
    Private Sub WDPRemoteControlPDA_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Shown
        ' Before Load has filled FunktionsSchalter there is nothing to place.
        If FunktionsSchalter(0) Is Nothing Then Exit Sub
        Dim Gedreht As Boolean = LandScape <> (Me.ClientSize.Width > Me.ClientSize.Height)
        LandScape = Me.ClientSize.Width > Me.ClientSize.Height
        Dim Strip As Integer = Math.Min(panelTab.Width, panelTab.Height)
        If LandScape Then
            panelTab.SetBounds(Me.ClientSize.Width - Strip, 0, Strip, Me.ClientSize.Height)
        Else
            panelTab.SetBounds(0, Me.ClientSize.Height - Strip, Me.ClientSize.Width, Strip)
        End If
        For Each Tab As Panel In New Panel() {tabLok, tabKeyB, tabRMK, tabTask}
            Tab.SetBounds(0, 0, Me.ClientSize.Width - IIf(LandScape, Strip, 0), Me.ClientSize.Height - IIf(LandScape, 0, Strip))
        Next
        If KeyPlaces Is Nothing Then
            KeyPlaces = New Dictionary(Of Control, Rectangle)
            For Index As Integer = 0 To 33
                KeyPlaces(FunktionsSchalter(Index)) = FunktionsSchalter(Index).Bounds
            Next
        End If
        For Each Key As KeyValuePair(Of Control, Rectangle) In KeyPlaces
            Key.Key.Bounds = Key.Value
        Next
        ' Gap between two rows of keys.
        FAbStand = F3.Top - F1.Top - F1.Height
        If LandScape Then
            Dim Breite As Integer = picTacho.Left \ 4
            For Index As Integer = 1 To 16
                Dim Zeile As Integer = (Index - 1) \ 4
                Dim Spalte As Integer = (Index - 1) Mod 4
                FunktionsSchalter(Index).SetBounds(Spalte * Breite, KeyPlaces(FunktionsSchalter(1 + Zeile * 2)).Y, Breite - 1, F1.Height)
                FunktionsSchalter(Index + 16).SetBounds(picTacho.Right + Spalte * Breite, KeyPlaces(FunktionsSchalter(1 + Zeile * 2)).Y, Breite - 1, F1.Height)
            Next
        End If
        ' In landscape a control that does not fit the tab's height is hidden.
        For Each Teil As Control In New Control() {picSlider, picHalt}
            Teil.Visible = Not LandScape Or Teil.Bottom <= tabLok.Height
        Next
        ' The feedback tab shows another number of modules now, so it asks for its window again.
        If Gedreht And CurrentTab = 2 Then SetVisibleTab(2)
    End Sub

    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        Tastatur.Hide()
    End Sub

    ''' <summary>
    ''' The address pad closes by itself three seconds after the last digit and selects its match,
    ''' as Enter does.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If Not picDigiNr.Visible Then Exit Sub
        AuswahlOpen += 1
        If AuswahlOpen * Timer2.Interval >= 3000 Then
            WDPRemoteControlPDA_KeyDown(Me, New KeyEventArgs(Keys.Enter))
        End If
    End Sub

    Private Sub cmdVibra_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdVibra.Click
        vibraOn = Not vibraOn
        cmdVibra.Checked = vibraOn
    End Sub

    Private Sub mnuStandBy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStandBy.Click
        BlockStandBy = Not BlockStandBy
        mnuStandBy.Checked = BlockStandBy
    End Sub

    Private Sub mnuAutomatic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAutomatic.Click
        If AutomatikState = 1 Then
            Send("[Command AutomatikStart]")
        ElseIf AutomatikState = 2 Then
            Send("[Command AutomatikStop]")
        End If
    End Sub

    ''' <summary>
    ''' The knob stands where SollG is: 0 at the left end, 1000 at the right.
    ''' </summary>
    Private Sub picSlider_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picSlider.Paint
        Dim Knopf As Integer = picSlider.Height \ 2
        Using Pinsel As New SolidBrush(Color.White)
            e.Graphics.FillRectangle(Pinsel, SollG * (picSlider.Width - Knopf) \ 1000, 0, Knopf, picSlider.Height)
        End Using
    End Sub

    Private Sub tabTask_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabTask.Resize
        lstTask.SetBounds(0, 0, tabTask.Width, tabTask.Height)
        ColumnHeader1.Width = tabTask.Width \ 2
        ColumnHeader2.Width = tabTask.Width - ColumnHeader1.Width
    End Sub

    Private Sub txtSucheLok_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSucheLok.KeyPress
        If txtSucheLok.Visible And e.KeyChar = Chr(13) Then CommandSearchToggle(0)
    End Sub

    Private Sub txtSucheLok_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSucheLok.LostFocus
        If txtSucheLok.Visible Then txtSucheLok.Focus()
    End Sub

    ''' <summary>
    ''' Selects the first locomotive whose text starts with the search, or has it right after a
    ''' space, as the article search matches.
    ''' </summary>
    Private Sub txtSucheLok_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSucheLok.TextChanged
        If txtSucheLok.Text = "" Or LokListe Is Nothing Then Exit Sub
        For Index As Integer = 0 To UBound(LokListe)
            If UCase(LokListe(Index).ToString) Like UCase(txtSucheLok.Text).Replace("[", "[[]") & "*" Or UCase(LokListe(Index).ToString) Like "* " & UCase(txtSucheLok.Text).Replace("[", "[[]") & "*" Then
                cmbLoks.SelectedIndex = Index
                Exit For
            End If
        Next
    End Sub

End Class
