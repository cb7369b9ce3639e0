' Turns taps on the remote-control form into the same actions as its buttons, by checking tap
' coordinates against the positions of other controls. Taps on the background picture go to the
' function-key buttons on either side of picTacho, to the F0, direction and halt controls within
' its width, or on to the slider. The tab strip picks a panel, shows status or exits, depending on
' where along its length the tap lands. SetVisibleTab keeps one of four panels visible and sends
' an RMKSelect command for it. The RMK panel pages or drags through a window of Modulzahl modules
' inside 1 to 248. All drawn sizes scale by TransformFactor over OrigDPI.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

    Private Sub picBackGround_MouseDown(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackGround.MouseDown
        ' Only taps at or below the top of picTacho are handled. The lower limit of the key area
        ' is the bottom of picHalt while it is visible, otherwise the bottom of PicRichtung. Taps
        ' below that limit go to the slider when it is shown.
        If e.Y >= picTacho.Top Then
            ' Taps to the left or right of picTacho pick a function key, and taps within its width
            ' go to halt, F0, FDF0 or the direction control. Halt fires when picHalt is visible
            ' and the tap is both below F0 and past the midpoint of the gap between PicRichtung's
            ' bottom and picHalt's top.
            If ((picHalt.Visible And e.Y < picHalt.Bottom And (e.X < picTacho.Left Or e.X > picTacho.Right)) Or _
                (Not picHalt.Visible And e.Y < PicRichtung.Bottom And (e.X < picTacho.Left Or e.X > picTacho.Right))) Then
                'Look for F-Buttons
                If Not LandScape Then
                    ' Each row band ends half of FAbStand below that row, so a tap in the gap
                    ' between rows goes to the nearer row. Every band adds F1.Height, so all rows
                    ' are taken as equally tall. Bands are tested from the top down, so a tap
                    ' above the F1 row still counts as that row. In portrait the F13 and F15 rows
                    ' count only while picHalt is visible. Landscape uses four rows of four keys
                    ' through SimFKlickLand.
                    If e.Y < F1.Top + F1.Height + FAbStand / 2 Then
                        'F1,F2,F1d,F2d
                        SimFKlick(e, F1, F2, FDF1, FDF2)
                    ElseIf e.Y < F3.Top + F1.Height + FAbStand / 2 Then
                        'F3,F4,F3d,F4d
                        SimFKlick(e, F3, F4, FDF3, FDF4)
                    ElseIf e.Y < F5.Top + F1.Height + FAbStand / 2 Then
                        'F5,F6,F5d,F6d
                        SimFKlick(e, F5, F6, FDF5, FDF6)
                    ElseIf e.Y < F7.Top + F1.Height + FAbStand / 2 Then
                        'F7,F8,F7d,F8d
                        SimFKlick(e, F7, F8, FDF7, FDF8)
                    ElseIf e.Y < F9.Top + F1.Height + FAbStand / 2 Then
                        'F9,F10,F9d,F10d
                        SimFKlick(e, F9, F10, FDF9, FDF10)
                    ElseIf e.Y < F11.Top + F1.Height + FAbStand / 2 Then
                        'F11,F12,F11d,F12d
                        SimFKlick(e, F11, F12, FDF11, FDF12)
                    ElseIf picHalt.Visible And e.Y < F13.Top + F1.Height + FAbStand / 2 Then
                        'F13,F14,F13d,F14d
                        SimFKlick(e, F13, F14, FDF13, FDF14)
                    ElseIf picHalt.Visible And e.Y < F15.Top + F1.Height + FAbStand / 2 Then
                        'F15,F16,F15d,F16d
                        SimFKlick(e, F15, F16, FDF15, FDF16)
                    End If
                Else
                    'Landscape
                    If e.Y < F1.Top + F1.Height + FAbStand / 2 Then
                        'F1-F4,F1d-F4d
                        SimFKlickLand(e, F1, F2, F3, F4, FDF1, FDF2, FDF3, FDF4)
                    ElseIf e.Y < F5.Top + F1.Height + FAbStand / 2 Then
                        'F5-F8,F5d-F8d
                        SimFKlickLand(e, F5, F6, F7, F8, FDF5, FDF6, FDF7, FDF8)
                    ElseIf e.Y < F9.Top + F1.Height + FAbStand / 2 Then
                        'F9-F12,F9d-F12d
                        SimFKlickLand(e, F9, F10, F11, F12, FDF9, FDF10, FDF11, FDF12)
                    ElseIf e.Y < F13.Top + F1.Height + FAbStand / 2 Then
                        'F13-F16,F13d-F16d
                        SimFKlickLand(e, F13, F14, F15, F16, FDF13, FDF14, FDF15, FDF16)
                    End If
                End If
            ElseIf (picHalt.Visible And e.Y < picHalt.Top + picHalt.Height And (e.X >= picTacho.Left And e.X < picTacho.Left + picTacho.Width)) Or _
                (Not picHalt.Visible And e.Y < PicRichtung.Top + PicRichtung.Height And (e.X >= picTacho.Left And e.X < picTacho.Left + picTacho.Width)) Then
                'Look for other Keys
                If picHalt.Visible AndAlso (e.Y > picHalt.Top - (picHalt.Top - PicRichtung.Top - PicRichtung.Height) / 2 And e.Y > F0.Top + F0.Height) Then
                    'Halt
                    picHalt_Click(sender, New EventArgs())
                End If
                'PicRichtung
                If e.Y < PicRichtung.Bottom And e.Y > HIndicatorIst.Bottom Then
                    ' This direction row lies between HIndicatorIst's bottom and PicRichtung's
                    ' bottom. Each boundary sits halfway into the gap between F0's right edge and
                    ' PicRichtung's left edge, and the same half gap extends past PicRichtung's
                    ' right edge. Example: F0 ends at 60 and PicRichtung spans 80 to 140, so F0
                    ' takes X below 70, direction takes X below 150, and FDF0 takes the rest.
                    If Not picHalt2.Visible Then
                        If e.X < PicRichtung.Left - (PicRichtung.Left - F0.Left - F0.Width) / 2 Then
                            F_Click(F0, New EventArgs())
                        ElseIf e.X < PicRichtung.Right + (PicRichtung.Left - F0.Left - F0.Width) / 2 Then
                            ' The background's event args are passed on unchanged, so
                            ' PicRichtung_MouseDown gets coordinates relative to picBackGround.
                            PicRichtung_MouseDown(sender, e)
                        Else
                            F_Click(FDF0, New EventArgs())
                        End If
                    Else
                        ' While picHalt2 is shown, a halt zone reaching picHalt2.Right plus the
                        ' same half gap sits between the direction zone and FDF0.
                        If e.X < PicRichtung.Left - (PicRichtung.Left - F0.Left - F0.Width) / 2 Then
                            F_Click(F0, New EventArgs())
                        ElseIf e.X < PicRichtung.Right + (PicRichtung.Left - F0.Left - F0.Width) / 2 Then
                            PicRichtung_MouseDown(sender, e)
                        ElseIf e.X < picHalt2.Right + (PicRichtung.Left - F0.Left - F0.Width) / 2 Then
                            picHalt_Click(sender, New EventArgs())
                        Else
                            F_Click(FDF0, New EventArgs())
                        End If
                    End If
                End If
            ElseIf picSlider.Visible And e.Y > picSlider.Top Then
                ' As with the direction control, the coordinates stay relative to picBackGround.
                ' The move and up handlers forward under the same test, so a slider gesture below
                ' picSlider.Top gets down, move and up.
                picSlider_MouseDown(sender, e)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Splits the left margin (0 to picTacho.Left) into halves for a and b. A strip of the same
    ''' width right of picTacho is split into c (inner) and d (outer), mirroring the left side.
    ''' Example: picTacho spans 80 to 400, so a takes X below 40, b takes 40 to 79, c takes 401 to
    ''' 440 and d takes X beyond 440. X exactly 400 hits nothing.
    ''' </summary>
    Private Sub SimFKlick(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal a As PictureBox, ByVal b As PictureBox, ByVal c As PictureBox, ByVal d As PictureBox)
        If e.X < picTacho.Left / 2 Then
            'Up
            F_Click(a, New EventArgs())
        ElseIf e.X < picTacho.Left Then
            'Down
            F_Click(b, New EventArgs())
        ElseIf e.X > picTacho.Right + picTacho.Left / 2 Then
            'DUp
            F_Click(d, New EventArgs())
        ElseIf e.X > picTacho.Right Then
            'DDown
            F_Click(c, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' Uses quarters in the same way: a to d run left to right across the left margin, and e to h
    ''' run outwards from picTacho's right edge. The outer right zones are tested first, so each
    ''' test needs only one bound. Example with picTacho from 80 to 400: a below 20, b below 40, c
    ''' below 60, d below 80, then e from 401 to 420, f to 440, g to 460 and h beyond 460.
    ''' </summary>
    Private Sub SimFKlickLand(ByVal e1 As MouseEventArgs, ByVal a As PictureBox, ByVal b As PictureBox, ByVal c As PictureBox, ByVal d As PictureBox, ByVal e As PictureBox, ByVal f As PictureBox, ByVal g As PictureBox, ByVal h As PictureBox)
        If e1.X < picTacho.Left / 4 Then
            F_Click(a, New EventArgs())
        ElseIf e1.X < picTacho.Left / 2 Then
            F_Click(b, New EventArgs())
        ElseIf e1.X < picTacho.Left / 4 * 3 Then
            F_Click(c, New EventArgs())
        ElseIf e1.X < picTacho.Left Then
            F_Click(d, New EventArgs())
        ElseIf e1.X > picTacho.Right + picTacho.Left / 4 * 3 Then
            F_Click(h, New EventArgs())
        ElseIf e1.X > picTacho.Right + picTacho.Left / 2 Then
            F_Click(g, New EventArgs())
        ElseIf e1.X > picTacho.Right + picTacho.Left / 4 * 1 Then
            F_Click(f, New EventArgs())
        ElseIf e1.X > picTacho.Right Then
            F_Click(e, New EventArgs())
        End If
    End Sub
    Private Sub picBackGround_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackGround.MouseMove
        If picSlider.Visible And e.Y > picSlider.Top Then
            picSlider_MouseMove(sender, e)
        End If
    End Sub

    Private Sub picBackGround_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackGround.MouseUp
        If picSlider.Visible And e.Y > picSlider.Top Then
            picSlider_MouseUp(sender, e)
        End If
    End Sub


    Private Sub panelTab_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles panelTab.GotFocus

    End Sub
    ''' <summary>
    ''' Uses X in portrait and Y in landscape, as a fraction of the strip's length: under 15% is
    ''' status, under 30% Lok, under 50% KeyB, under 70% RMK, under 85% Task, and the rest exit.
    ''' Example: width 240 gives boundaries at 36, 72, 120, 168 and 204. Each tab band holds the
    ''' centre of its icon, which panelTab_Paint draws at one to four fifths.
    ''' </summary>
    Private Sub panelTab_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles panelTab.MouseDown
        Tastatur.Vibrate(50)
        Dim relpos As Integer
        Dim relLength As Integer
        If Not LandScape Then
            relpos = e.X
            relLength = panelTab.Width
        Else
            relpos = e.Y
            relLength = panelTab.Height

        End If
        ' In VB, "/" is floating-point division, so these fractions are not truncated to integers.
        If relpos < relLength / 10 * 3 / 2 Then
            'Status
            picSys_Click(sender, New EventArgs())
        ElseIf relpos < relLength / 10 * 3 Then
            'Lok
            SetVisibleTab(0)
        ElseIf relpos < relLength / 10 * 5 Then
            'KeyB
            SetVisibleTab(1)
        ElseIf relpos < relLength / 10 * 7 Then
            'RMK
            SetVisibleTab(2)
        ElseIf relpos < relLength / 10 * 17 / 2 Then
            'Task
            SetVisibleTab(3)
        Else
            'Exit
            picExit_Click(sender, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' First runs CommandSearchToggle for the tab being left if its search box is showing. This
    ''' relies on CurrentTab still holding the old tab, so it is updated only at the end. Exactly
    ''' one of the four panels ends up visible. Any value other than 0, 1 or 2 selects Task, and
    ''' that branch leaves cmdSuche's text unchanged.
    ''' </summary>
    Private Sub SetVisibleTab(ByVal i As Byte)
        If CurrentTab = 0 And txtSucheLok.Visible Then
            CommandSearchToggle(0)
        End If
        If CurrentTab = 1 And txtSucheKeyB.Visible Then
            CommandSearchToggle(1)
        End If
        If CurrentTab = 2 And txtSucheRMK.Visible Then
            CommandSearchToggle(2)
        End If
        If i = 0 Then
            tabKeyB.Visible = False
            tabRMK.Visible = False
            tabLok.Visible = True
            tabTask.Visible = False
            ' The non-RMK tabs send RMKSelect with 0;0, while the RMK tab sends the current
            ' StartModul and Modulzahl.
            Send("[Command RMKSelect 0;0]")
            TextBox1.Text = ""
            TextBox1.Focus()
            cmdSuche.Text = GetLocalizedString("Suche", "Search")

        ElseIf i = 1 Then
            tabLok.Visible = False
            tabRMK.Visible = False
            tabKeyB.Visible = True
            tabTask.Visible = False
            Send("[Command RMKSelect 0;0]")
            ' The shared cmdSuche button reads Zoom on the KeyB tab only when PlanEnabled is set,
            ' and Search otherwise.
            If PlanEnabled Then

                cmdSuche.Text = GetLocalizedString("Zoom", "Zoom")
            Else

                cmdSuche.Text = GetLocalizedString("Suche", "Search")
            End If
            RefreshKeyB()
            VScrollBar1.Focus()
        ElseIf i = 2 Then
            tabKeyB.Visible = False
            tabLok.Visible = False
            tabRMK.Visible = True
            tabTask.Visible = False
            picRMK.Focus()
            cmdSuche.Text = GetLocalizedString("Suche", "Search")
            Send("[Command RMKSelect " + Format(StartModul, "") + ";" + Format(Modulzahl, "") + "]")

        Else
            tabKeyB.Visible = False
            tabLok.Visible = False
            tabRMK.Visible = False
            tabTask.Visible = True
            Send("[Command RMKSelect 0;0]")
        End If
        CurrentTab = i
    End Sub

    ''' <summary>
    ''' Magenta is the colour key, so magenta pixels in the resource bitmaps are not drawn. Portrait
    ''' puts status 10 pixels from the left, centres Lok, KeyB, RMK and Task at one to four fifths
    ''' of the width, and places a scaled 24-by-24 exit icon 5 pixels from the right edge. Landscape
    ''' uses the same layout down the height.
    ''' </summary>
    Private Sub panelTab_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles panelTab.Paint
        Dim iAttributes As New Imaging.ImageAttributes()
        Dim mBitmap As System.Drawing.Bitmap
        iAttributes.SetColorKey(Color.Magenta, Color.Magenta)

        If SysStatus = True Then
            mBitmap = My.Resources.Go
        Else
            mBitmap = My.Resources.Stop3
        End If
        ' TransformFactor never returns less than OrigDPI, so Scale is at least 1 and icons are
        ' never shrunk.
        Dim Scale As Single = TransformFactor() / OrigDPI
        If Not LandScape Then
            'SysStatus
            e.Graphics.DrawImage(mBitmap, New Rectangle(10, CInt(panelTab.Height / 2 - mBitmap.Height / 2 * Scale), mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'Icon_Exit
            mBitmap = My.Resources.icon_exit
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width - 5 - 24 * Scale, panelTab.Height / 2 - 12 * Scale, 24 * Scale, 24 * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'Lok
            mBitmap = My.Resources.lok
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 5 - mBitmap.Width / 2 * Scale, panelTab.Height / 2 - mBitmap.Height / 2 * Scale, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'KeyB
            mBitmap = My.Resources.mahoriz
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 5 * 2 - (mBitmap.Width * Scale) / 2, panelTab.Height / 2 - (mBitmap.Height * Scale) / 2, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'RMK
            mBitmap = My.Resources.rmk
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 5 * 3 - (mBitmap.Width * Scale) / 2, panelTab.Height / 2 - (mBitmap.Height * Scale) / 2, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            ' With tasks pending, a red rectangle one pixel larger on every side is filled first
            ' and the task icon is drawn over it. The red then shows as a border and through any
            ' magenta-keyed pixels. Its size is taken from mBitmap, which at this point still
            ' holds the RMK bitmap.
            If Me.lstTask.Items.Count > 0 Then
                e.Graphics.FillRectangle(New SolidBrush(Color.Red), CSng(panelTab.Width / 5 * 4 - (mBitmap.Width * Scale) / 2 - 1), CSng(panelTab.Height / 2 - (mBitmap.Height * Scale) / 2 - 1), CSng(mBitmap.Width * Scale + 2), CSng(mBitmap.Height * Scale + 2))
            End If

            'Task
            mBitmap = My.Resources.task
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 5 * 4 - (mBitmap.Width * Scale) / 2, panelTab.Height / 2 - (mBitmap.Height * Scale) / 2, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
        Else
            'Landscape
            'SysStatus
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 2 - mBitmap.Width / 2 * Scale, 10, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'Icon_Exit
            mBitmap = My.Resources.icon_exit
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 2 - 12 * Scale, panelTab.Height - 5 - 24 * Scale, 24 * Scale, 24 * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'Lok
            mBitmap = My.Resources.lok
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 2 - mBitmap.Width / 2 * Scale, panelTab.Height / 5 - mBitmap.Height / 2 * Scale, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'KeyB
            mBitmap = My.Resources.mavert
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 2 - mBitmap.Width / 2 * Scale, panelTab.Height / 5 * 2 - mBitmap.Height / 2 * Scale, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            'RMK
            mBitmap = My.Resources.rmk
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 2 - mBitmap.Width / 2 * Scale, panelTab.Height / 5 * 3 - mBitmap.Height / 2 * Scale, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
            ' Same pending-task marker as in portrait, placed at four fifths of the height.
            If Me.lstTask.Items.Count > 0 Then
                e.Graphics.FillRectangle(New SolidBrush(Color.Red), CSng(panelTab.Width / 2 - mBitmap.Width / 2 * Scale - 1), CSng(panelTab.Height / 5 * 4 - mBitmap.Height / 2 * Scale - 1), CSng(mBitmap.Width * Scale + 2), CSng(mBitmap.Height * Scale + 2))
            End If

            'Task
            mBitmap = My.Resources.task
            e.Graphics.DrawImage(mBitmap, New Rectangle(panelTab.Width / 2 - mBitmap.Width / 2 * Scale, panelTab.Height / 5 * 4 - mBitmap.Height / 2 * Scale, mBitmap.Width * Scale, mBitmap.Height * Scale), 0, 0, mBitmap.Width, mBitmap.Height, GraphicsUnit.Pixel, iAttributes)
        End If

    End Sub

    ''' <summary>
    ''' Acts only while RMKSCroll is set by tabRMK_MouseDown. Horizontal travel counts in whole
    ''' half-widths, each worth Modulzahl modules. Only when that count is zero does vertical travel
    ''' count, at one module per eighth of the height. Dragging right or down lowers StartModul.
    ''' </summary>
    Private Sub picRMK_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picRMK.MouseMove
        ' Any exception is discarded. This includes the division by zero that occurs when picRMK
        ' is under 2 pixels wide or 8 high.
        Try
            If RMKSCroll Then
                Dim tmp As Integer
                Dim tmp2 As Integer
                tmp = e.X - RMKStartX
                ' Integer division truncates toward zero. Example: width 240 and Modulzahl 4,
                ' dragging from X 200 to 70, gives -130 \ 120 = -1, then tmp -4, so StartModul 21
                ' becomes 25.
                tmp = tmp \ (picRMK.Width \ 2)
                tmp = tmp * Modulzahl
                If tmp = 0 Then
                    tmp = e.Y - RMKStartY
                    tmp = tmp \ (picRMK.Height \ 8)
                End If
                If tmp <> 0 Then
                    tmp2 = StartModul - tmp
                    ' The clamp keeps the whole window of Modulzahl modules within 1 to 248. With
                    ' Modulzahl 8, for example, the start can be no higher than 241.
                    If tmp2 < 1 Then tmp2 = 1
                    If tmp2 > 248 - Modulzahl + 1 Then tmp2 = 248 - Modulzahl + 1
                    ' The anchor moves only when StartModul actually changes. While pinned at a
                    ' limit, travel keeps accumulating from the old anchor.
                    If tmp2 <> StartModul Then
                        StartModul = tmp2
                        Send("[Command RMKSelect " + Format(StartModul, "") + ";" + Format(Modulzahl, "") + "]")
                        ReDrawRMK()
                        RMKStartX = e.X
                        RMKStartY = e.Y

                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A tap in the header strip (20 pixels times the scale) pages by a whole window: the left half
    ''' goes back and the right half goes forward, clamped to 1 and 248 - Modulzahl + 1. Example
    ''' with Modulzahl 8: paging back from 5 lands on 1, and paging forward from 237 lands on 241. A
    ''' tap below the strip starts a drag for picRMK_MouseMove, with this point as the anchor.
    ''' </summary>
    Private Sub tabRMK_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tabRMK.MouseDown
        Try


            If e.Y <= 20 * TransformFactor() / OrigDPI Then
                If e.X < tabRMK.Width / 2 Then
                    If StartModul - Modulzahl > 0 Then
                        StartModul = StartModul - Modulzahl
                    Else
                        StartModul = 1
                    End If

                Else
                    If StartModul + Modulzahl <= 248 - Modulzahl + 1 Then
                        StartModul = StartModul + Modulzahl
                    Else
                        StartModul = 248 - Modulzahl + 1
                    End If

                End If
                Tastatur.Vibrate(50)
                Send("[Command RMKSelect " + Format(StartModul, "") + ";" + Format(Modulzahl, "") + "]")
                ReDrawRMK()

            Else
                RMKSCroll = True
                RMKStartX = e.X
                RMKStartY = e.Y

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the form's auto-scale height with OrigDPI as the floor. Callers divide by OrigDPI, so the
    ''' scale is never below 1. Example: 192 gives 2.0, and 72 gives 1.0.
    ''' </summary>
    Private Function TransformFactor() As Single

        Dim thisHeight As Single

        thisHeight = Me.CurrentAutoScaleDimensions.Height
        If thisHeight < OrigDPI Then
            thisHeight = OrigDPI
        End If
        Return thisHeight
    End Function
End Class
