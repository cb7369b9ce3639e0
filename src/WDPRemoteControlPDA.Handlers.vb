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
        ElseIf e.X < tabKeyB.Width - VScrollBar1.Width - 2.5 * My.Resources.schalt.Width * TransformFactor / 96 Then
            KeyBScroll = True
            KeyBStartY = e.Y
        Else
            ' Same rows as RefreshKeyB draws.
            Dim LineHeight As Integer = tabKeyB.Height / 28 * (96 / TransformFactor)
            Dim Index As Integer = Int(e.Y / (tabKeyB.Height / LineHeight)) + ScrollValue()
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

End Class
