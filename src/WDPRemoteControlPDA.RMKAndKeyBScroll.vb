' Paints the RMK display into picRMK's image and drives the scrollable key area on tabKeyB.
' ReDrawRMK repaints everything on each call: a row of modules, each showing eight bits of RMKReal
' and RMKWDP side by side. SetScrollBar sizes VScrollBar1 to MaListAktuell, ScrollValue clamps its
' position, and CheckMaVisible tests an entry index against the visible window. The tabKeyB mouse
' handlers branch on PlanEnabled: in plan mode a drag pans both scrollbars and a tap opens a menu
' or dialog or sends MaDown/MaUp; otherwise a drag scrolls the list and release sends MaUp. Fields
' such as LastX/LastY, Scrolling, KeyBScroll and MaSchaltIndex carry the press state from one
' handler call to the next.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices

Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Menu items reused for every popup; the MouseUp handler adds them to ContextMenu1 and sets
    ''' their Enabled state from the clicked plan cell.
    ''' </summary>
    Private switchZ, switchX, switchNOXZ, chgBlockDir, wendLokOnZNF, _
        deleteZugNr, setZugNr As MenuItem

#Region "RMK-Anzeige"
    ''' <summary>
    ''' Draws onto the bitmap held by picRMK, so the Invalidate after the Using block is what makes
    ''' the change visible; any exception is shown in a message box instead of being propagated.
    ''' </summary>
    Private Sub ReDrawRMK()
        Try
            Using g As Graphics = Graphics.FromImage(picRMK.Image)
                Dim mapRed As Bitmap
                Dim attrib As ImageAttributes
                Dim rand As Integer
                Dim skaliert As Single
                Dim ModulHeight As Integer
                Dim ModulTitle As Integer
                Dim Randzahl As Integer
                With g
                    ' Hintergrund übermalen
                    .DrawImage(picBackGround.Image, _
                        New Rectangle(0, 0, tabRMK.Width, tabRMK.Height), _
                        New Rectangle(0, 0, picBackGround.Width, picBackGround.Height), _
                        GraphicsUnit.Pixel)

                    ' Modulzahl also sets how many entries of RMKReal and RMKWDP are read, so both
                    ' arrays need at least that many elements.
                    If LandScape Then
                        Modulzahl = 4
                    Else
                        Modulzahl = 8
                    End If
                    ' skaliert turns sizes given at the original DPI into device pixels; if
                    ' TransformFactor() returns twice OrigDPI, skaliert is 2 and the top strip
                    ' Randzahl becomes 40.
                    skaliert = TransformFactor() / OrigDPI

                    Randzahl = 20 * skaliert


                    ' Assigning these floating divisions to Integer rounds them. With a height of
                    ' 300, Randzahl 20 and 8 modules, ModulHeight is 35. A width of 240 gives
                    ' ModulWidth 26 (nine columns: eight bits plus half a column of margin on each
                    ' side) and ModulLeft 13. ModulTitle becomes 8, from (35-4)/4.
                    ModulHeight = (tabRMK.Height - Randzahl) / Modulzahl
                    rand = 2
                    Dim ModulWidth As Integer = (tabRMK.Width - rand - rand) / 9
                    Dim ModulLeft As Integer = ModulWidth / 2

                    ModulTitle = (ModulHeight - rand - rand) / 4


                    ' weißer Hintergrund für Text
                    attrib = New ImageAttributes
                    ' Keying white to transparent lets the arrow bitmaps sit on the background
                    ' without a white box around them.
                    attrib.SetColorKey(Color.White, Color.White)
                    ' Oberen roten Strich malen

                    mapRed = My.Resources.left
                    ' Centres the left arrow at a quarter of the width and halfway down the top
                    ' strip, scaled by skaliert.
                    .DrawImage(mapRed, New Rectangle( _
                        (tabRMK.Width / 4) - (mapRed.Width / 2 * skaliert), _
                        (Randzahl / 2) - (mapRed.Height / 2 * skaliert), _
                        (mapRed.Width * skaliert), (mapRed.Height * skaliert)), _
                        0, 0, mapRed.Width, mapRed.Height, GraphicsUnit.Pixel, attrib)

                    mapRed = My.Resources.right
                    ' Same as the left arrow, but centred at three quarters of the width.
                    .DrawImage(mapRed, New Rectangle( _
                        (tabRMK.Width / 4 * 3) - (mapRed.Width / 2 * skaliert), _
                        (Randzahl / 2) - (mapRed.Height / 2 * skaliert), _
                        (mapRed.Width * skaliert), (mapRed.Height * skaliert)), _
                        0, 0, mapRed.Width, mapRed.Height, GraphicsUnit.Pixel, attrib)

                    Dim pW As New Pen(Color.White)

                    Dim pB As New Pen(Color.Black)
                    Dim bR As Brush = New SolidBrush(Color.Red)
                    Dim bW As Brush = New SolidBrush(Color.White)
                    Dim bB As New SolidBrush(Color.Black)
                    Dim fT As Font
                    Dim fS As StringFormat

                    Dim logfont As New LogFont
                    ' The font height is twice the title band divided by skaliert; for example,
                    ' ModulTitle 8 at skaliert 1 gives 16.
                    logfont.Height = ModulTitle / skaliert * 2
                    logfont.Quality = LogFontQuality.AntiAliased
                    logfont.Weight = LogFontWeight.Regular
                    logfont.FaceName = "Tahoma"
                    fT = FontFromLogFont(logfont)

                    fS = New StringFormat
                    fS.Alignment = StringAlignment.Center
                    fS.LineAlignment = StringAlignment.Center


                    ' Each pass draws one module's frame and its eight bit cells, offset downward
                    ' by i * ModulHeight below the top strip.
                    For i As Integer = 0 To Modulzahl - 1
                        ' RMK Gehäuse

                        .Clip = New Region(New Rectangle(rand, Randzahl + rand + i * ModulHeight, 5, 5))
                        .DrawEllipse(pW, rand, Randzahl + rand + i * ModulHeight, 10, 10)
                        .Clip = New Region(New Rectangle( _
                            tabRMK.Width - rand - 5, Randzahl + rand + _
                            i * ModulHeight, 6, 6))
                        .DrawEllipse(pW, tabRMK.Width - rand - 10, _
                            Randzahl + rand + i * ModulHeight, 10, 10)

                        .Clip = New Region(New Rectangle(rand, _
                            Randzahl + ModulHeight - rand + i * ModulHeight - 5, 5, 5))
                        .DrawEllipse(pW, rand, _
                            Randzahl + ModulHeight - rand + i * ModulHeight - 10, 10, 10)

                        .Clip = New Region(New Rectangle( _
                            tabRMK.Width - rand - 5, _
                            Randzahl + ModulHeight - rand + i * ModulHeight - 5, 6, 6))
                        .DrawEllipse(pW, tabRMK.Width - rand - 10, _
                            Randzahl + ModulHeight - rand + i * ModulHeight - 10, 10, 10)

                        ' Without this reset, the edge lines and cells below would be clipped to
                        ' the last corner square.
                        .ResetClip()

                        ' The edges stop 5 pixels short of each corner so that they meet the
                        ' quarter arcs.
                        .DrawLine(pW, rand + 5, Randzahl + rand + i * ModulHeight, _
                            tabRMK.Width - rand - 5, Randzahl + rand + i * ModulHeight)
                        .DrawLine(pW, tabRMK.Width - rand, Randzahl + rand + i * ModulHeight + 5, _
                            tabRMK.Width - rand, Randzahl + ModulHeight - rand + i * ModulHeight - 5)

                        .DrawLine(pW, tabRMK.Width - rand - 5, _
                            Randzahl + ModulHeight - rand + i * ModulHeight, _
                            rand + 5, Randzahl + ModulHeight - rand + i * ModulHeight)
                        .DrawLine(pW, rand, _
                            Randzahl + ModulHeight - rand + i * ModulHeight - 5, _
                            rand, Randzahl + rand + i * ModulHeight + 5)

                        ' j is the bit number and the cell column, so bit 0 is the leftmost cell.
                        For j As Integer = 0 To 7
                            ' A set bit paints red and a clear bit paints white. RMKReal fills the
                            ' left half of the cell and RMKWDP the right half; for example,
                            ' RMKReal(i)=5 turns the left halves of the first and third cells red.
                            If (RMKReal(i) And 2 ^ j) > 0 Then
                                .FillRectangle(bR, CSng(rand + ModulLeft + j * ModulWidth + 1), CSng(Randzahl + rand + i * ModulHeight + ModulTitle + 1), CSng(ModulWidth / 2), CSng(ModulHeight - rand - rand - ModulTitle - ModulTitle - 1))
                            Else
                                .FillRectangle(bW, CSng(rand + ModulLeft + j * ModulWidth + 1), CSng(Randzahl + rand + i * ModulHeight + ModulTitle + 1), CSng(ModulWidth / 2), CSng(ModulHeight - rand - rand - ModulTitle - ModulTitle - 1))
                            End If
                            If (RMKWDP(i) And 2 ^ j) > 0 Then
                                .FillRectangle(bR, CSng(rand + ModulLeft + j * ModulWidth + ModulWidth / 2), CSng(Randzahl + rand + i * ModulHeight + ModulTitle + 1), CSng(ModulWidth / 2), CSng(ModulHeight - rand - rand - ModulTitle - ModulTitle - 1))
                            Else
                                .FillRectangle(bW, CSng(rand + ModulLeft + j * ModulWidth + ModulWidth / 2), CSng(Randzahl + rand + i * ModulHeight + ModulTitle + 1), CSng(ModulWidth / 2), CSng(ModulHeight - rand - rand - ModulTitle - ModulTitle - 1))
                            End If

                            ' The black outline spans both halves and sits between the title bands
                            ' above and below.
                            .DrawRectangle(pB, rand + ModulLeft + j * ModulWidth, Randzahl + rand + i * ModulHeight + ModulTitle, ModulWidth, ModulHeight - rand - rand - ModulTitle - ModulTitle)
                            ' The label number continues across modules and pages: with StartModul
                            ' 1, i=2 and j=3 it reads 20. At y = top + 2*ModulTitle it lands at
                            ' the vertical centre of the cell.
                            .DrawString(Format((StartModul - 1) * 8 + i * 8 + j + 1, ""), fT, bB, rand + ModulLeft + j * ModulWidth + ModulWidth / 2, Randzahl + rand + i * ModulHeight + ModulTitle * 4 / 2 + 1, fS)

                        Next

                    Next
                    ' These objects are created inside the With block rather than in Using blocks,
                    ' so they are released here by hand.
                    bB.Dispose()
                    fT.Dispose()
                    fS.Dispose()
                    pW.Dispose()
                    pB.Dispose()
                    bR.Dispose()
                    bW.Dispose()
                    attrib.Dispose()

                End With
            End Using
            picRMK.Invalidate()
        Catch ex As Exception
            MsgBox("RMK-Draw " & ex.Message)
        End Try
    End Sub

#End Region


#Region "Scrollbar für Key-Bereich"
    ''' <summary>
    ''' On Error Resume Next continues past any statement that fails. In plan mode the scrollbars
    ''' serve panning instead, so the method leaves them untouched.
    ''' </summary>
    Private Sub SetScrollBar()
        On Error Resume Next
        If PlanEnabled Then Exit Sub
        ' ValChange is the page size in list rows; for example, a height of 280 at the original
        ' DPI gives 10.
        Dim ValChange As Double = tabKeyB.Height / 28 * (OrigDPI / TransformFactor)
        VScrollBar1.LargeChange = ValChange
        VScrollBar1.SmallChange = 1
        Dim ValMax As Integer = UBound(MaListAktuell) + 1
        If ValMax < 1 Then ValMax = 1
        ' Rounds the range up to a whole number of pages: 23 entries with page size 10 become 30,
        ' and Maximum becomes 32.
        If ValMax Mod ValChange <> 0 Then
            ValMax = (ValMax \ ValChange + 1) * ValChange
        End If
        VScrollBar1.Maximum = ValMax + 2
        ' The bar stays hidden while the list fits on one page.
        If UBound(MaListAktuell) < ValChange Then
            VScrollBar1.Visible = False
        Else
            VScrollBar1.Visible = True
        End If

        VScrollBar1.Refresh()
    End Sub

    ''' <summary>
    ''' Keeps the last page full by capping the position at UBound - ValChange + 2, with a floor of
    ''' 1. With UBound 22 and page size 10 the cap is 14, so a bar value of 20 yields 14.
    ''' </summary>
    Private Function ScrollValue() As Integer
        Dim ValChange As Integer = tabKeyB.Height / 28 * (OrigDPI / TransformFactor)
        Dim Val As Integer
        If VScrollBar1.Value <= UBound(MaListAktuell) - ValChange + 2 Then
            Val = VScrollBar1.Value
        Else
            Val = UBound(MaListAktuell) - ValChange + 2
            If Val < 1 Then Val = 1
        End If
        Return Val
    End Function

    Private Sub tabKeyB_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tabKeyB.MouseMove
        If PlanEnabled Then
            If Scrolling Then
                Dim DeltaX As Integer
                Dim DeltaY As Integer
                ' The delta is measured in plan cells, old position minus new, so dragging left
                ' raises the value; each bar is clamped to its Minimum and Maximum.
                DeltaX = ScrollX - e.X \ ZoomFaktor
                DeltaY = ScrollY - e.Y \ ZoomFaktor
                If DeltaX > 0 Then
                    If HScrollBar1.Value + DeltaX < HScrollBar1.Maximum Then
                        HScrollBar1.Value += DeltaX
                    Else
                        HScrollBar1.Value = HScrollBar1.Maximum
                    End If
                ElseIf DeltaX < 0 Then
                    If HScrollBar1.Value + DeltaX > HScrollBar1.Minimum Then
                        HScrollBar1.Value += DeltaX
                    Else
                        HScrollBar1.Value = HScrollBar1.Minimum
                    End If
                End If
                If DeltaY > 0 Then
                    If VScrollBar1.Value + DeltaY < VScrollBar1.Maximum Then
                        VScrollBar1.Value += DeltaY
                    Else
                        VScrollBar1.Value = VScrollBar1.Maximum
                    End If
                ElseIf DeltaY < 0 Then
                    If VScrollBar1.Value + DeltaY > VScrollBar1.Minimum Then
                        VScrollBar1.Value += DeltaY
                    Else
                        VScrollBar1.Value = VScrollBar1.Minimum
                    End If
                End If
                ' Storing the current cell makes the next move measure only the step since this
                ' one.
                ScrollX = e.X \ ZoomFaktor
                ScrollY = e.Y \ ZoomFaktor
            End If
        ElseIf e.X < tabKeyB.Width - VScrollBar1.Width - 2.5 * My.Resources.schalt.Width * TransformFactor / OrigDPI Then
            If KeyBScroll Then
                Dim ValChange As Integer = tabKeyB.Height / 28 * (OrigDPI / TransformFactor)
                ' Faktor is pixels per row. The negated divisor makes an upward drag scroll down:
                ' with a height of 280 and page size 10, Faktor is 28, and a 60-pixel upward drag
                ' gives -60 \ -28 = 2 rows.
                Dim Faktor As Double = tabKeyB.Height / ValChange
                Dim ValDelta As Integer = (e.Y - KeyBStartY) \ (Faktor * -1)
                If ValDelta <> 0 Then

                    ' `And` evaluates both bounds. KeyBStartY is reset only when a step is
                    ' applied, so small drags add up until they reach a whole row.
                    If ScrollValue() + ValDelta <= UBound(MaListAktuell) - ValChange + 1 And _
                        ScrollValue() + ValDelta >= VScrollBar1.Minimum Then
                        VScrollBar1.Value = ScrollValue() + ValDelta
                        KeyBStartY = e.Y
                    End If

                End If
            End If
        End If
    End Sub

    Private Sub tabKeyB_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tabKeyB.MouseUp
        Dim ctrlX, ctrlY, deltaX As Integer
        Dim deltaY As Integer
        If PlanEnabled Then
            deltaX = StartX - e.X
            deltaY = StartY - e.Y
            ' Releases any plan element still held from an earlier press before this release is
            ' handled; a coordinate of 0 counts as no press.
            If LastX > 0 And LastY > 0 Then
                Me.Send("[Command MaUp " & Format(LastX, "") & ";" & Format(LastY, "") & "]")
                LastX = -1
                LastY = -1
            End If
            Scrolling = False
            ' Movement of more than a fifth of the autoscale height counts as a drag, so no tap
            ' action follows.
            If Math.Sqrt(deltaX * deltaX + deltaY * deltaY) > Me.CurrentAutoScaleDimensions.Height / 5 Then Exit Sub

            ' Converts the touch point into plan cell coordinates, including the current scroll
            ' offset.
            ctrlX = e.X \ ZoomFaktor
            ctrlY = e.Y \ ZoomFaktor

            ctrlX += HScrollBar1.Value
            ctrlY += VScrollBar1.Value


            ' These bounds guard the direct indexing into Plan below.
            If ctrlX > PlanSpalten Then Exit Sub
            If ctrlY > PlanZeilen Then Exit Sub

            ' Only R cells with MainType 3000 to 3010 get a menu, and it is rebuilt from scratch
            ' on every tap.
            If Plan(ctrlX, ctrlY).Kenn = "R" Then
                If (Plan(ctrlX, ctrlY).MainType >= 3000 And Plan(ctrlX, ctrlY).MainType <= 3010) Then
                    ContextMenu1.MenuItems.Clear()
                    If Plan(ctrlX, ctrlY).SubType > 0 Then
                        ContextMenu1.MenuItems.Add(lokMenu)
                        ContextMenu1.MenuItems.Add(startMenu)
                        ContextMenu1.MenuItems.Add(deleteZugNr)
                    End If
                    If startSelected Then
                        ContextMenu1.MenuItems.Add(zielMenu)
                    End If
                    ' A cell with SubType 0 gets the switch items. A separator is added only if
                    ' items already precede it, and setZugNr appears only when LastID is positive.
                    If Plan(ctrlX, ctrlY).SubType = 0 Then
                        If LastID > 0 Then
                            ContextMenu1.MenuItems.Add(setZugNr)
                        End If
                        If ContextMenu1.MenuItems.Count > 0 Then
                            Dim mi As New MenuItem
                            mi.Text = "-"
                            ContextMenu1.MenuItems.Add(mi)
                        End If
                        ContextMenu1.MenuItems.Add(switchNOXZ)
                        ContextMenu1.MenuItems.Add(switchX)
                        ContextMenu1.MenuItems.Add(switchZ)
                        ContextMenu1.MenuItems.Add(chgBlockDir)
                        ' Each switch is disabled when the cell text already shows that state, in
                        ' any of its arrow forms.
                        switchX.Enabled = (Plan(ctrlX, ctrlY).Text <> "X") And (Plan(ctrlX, ctrlY).Text <> "X>") And (Plan(ctrlX, ctrlY).Text <> "<X")
                        switchZ.Enabled = (Plan(ctrlX, ctrlY).Text <> "Z") And (Plan(ctrlX, ctrlY).Text <> "Z>") And (Plan(ctrlX, ctrlY).Text <> "<Z")
                        switchNOXZ.Enabled = (Plan(ctrlX, ctrlY).Text <> "")
                        chgBlockDir.Enabled = (Plan(ctrlX, ctrlY).Text <> "")
                    End If
                    If Plan(ctrlX, ctrlY).SubType > 0 Then
                        ContextMenu1.MenuItems.Add(wendLokOnZNF)
                    End If
                    ' The menu handlers act on the cell saved in clickX and clickY.
                    clickX = ctrlX
                    clickY = ctrlY
                    ContextMenu1.Show(tabKeyB, New Point(e.X, e.Y))
                End If
            ElseIf Plan(ctrlX, ctrlY).Kenn = "C" Then
                ' C cells open a modal counter dialog for the cell, which is disposed once it
                ' closes.
                Tastatur.Vibrate(50)
                Dim _Counter As New frmCounter
                _Counter.SetValues(ctrlX, ctrlY)
                _Counter.ShowDialog()
                _Counter.Dispose()
            ElseIf Plan(ctrlX, ctrlY).Kenn = "" Or Plan(ctrlX, ctrlY).Kenn = "T" Then
            Else
                Tastatur.Vibrate(50)
                ' LastX and LastY are set here, so the check below sends MaUp right away; a tap
                ' therefore produces MaDown followed by MaUp.
                Me.Send("[Command MaDown " & Format(ctrlX, "") & ";" & Format(ctrlY, "") & "]")
                LastX = ctrlX
                LastY = ctrlY
            End If
            If LastX > 0 And LastY > 0 Then
                Me.Send("[Command MaUp " & Format(LastX, "") & ";" & Format(LastY, "") & "]")
                LastX = -1
                LastY = -1
            End If
            Scrolling = False
        Else
            If MaSchaltIndex >= 0 Then
                ' This guards against the list having shrunk or been cleared since the key was
                ' pressed; the key index is reset either way.
                If Not MaListAktuell Is Nothing AndAlso MaSchaltIndex <= UBound(MaListAktuell) Then
                    Me.Send("[Command MaUp " & Format(MaListAktuell(MaSchaltIndex).x, "") & ";" & Format(MaListAktuell(MaSchaltIndex).y, "") & "]")
                    ' Clearing Down and redrawing returns the key to its released look.
                    MaListAktuell(MaSchaltIndex).Down = False
                    ReDrawMaSchalt(MaSchaltIndex)
                End If
                MaSchaltIndex = -1

            End If
            ' Ends any list drag that began at KeyBStartY.
            KeyBScroll = False
        End If
    End Sub


#End Region

    ''' <summary>
    ''' No return type is declared, so the Boolean comes back as Object. A hidden tab always yields
    ''' False; otherwise the visible window runs from ScrollValue to ScrollValue + page size - 1,
    ''' for example 14 to 23.
    ''' </summary>
    Private Function CheckMaVisible(ByVal Index As Integer)
        If tabKeyB.Visible = False Then Return False
        Dim ValChange As Integer = tabKeyB.Height / 28 * (OrigDPI / TransformFactor)
        If Index >= ScrollValue() And Index <= ScrollValue() + ValChange - 1 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
