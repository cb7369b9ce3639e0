' Draws the tabKeyB page in one of two modes and handles its sort, search and zoom buttons, plus
' the module search of the tabRMK page. When PlanEnabled is set, RefreshKeyB paints a scrollable,
' zoomable grid of Plan cells into picKeyB.Image, reusing the previous frame through the oldXmin,
' oldXmax, oldYmin and oldYmax window. Otherwise it paints MaListAktuell as two-line rows, and
' MaSchaltDraw adds a button and a symbol to each row. The resize, scroll, sort, zoom and search
' handlers first change layout or shared state and then call RefreshKeyB, so the bitmap created on
' resize must exist before any drawing. Setting the old window to -1 makes the next plan redraw
' repaint everything.
Option Strict Off
Option Explicit On
Imports System.IO.Ports
Imports System.Drawing.Drawing2D

Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Renders the page into picKeyB.Image and then invalidates the picture box. In plan mode the
    ''' visible columns run from HScrollBar1.Value up to that plus tabKeyB.Width / ZoomFaktor, and
    ''' the rows likewise from VScrollBar1.Value. In list mode the rows start at list index
    ''' ScrollValue().
    ''' </summary>
    Private Sub RefreshKeyB()
        If PlanEnabled Then
            Dim planAttrib As New System.Drawing.Imaging.ImageAttributes
            Dim farb As System.Drawing.SolidBrush
            Dim breite, hoehe As Double
            Dim minX, minY, maxX, maxY As Integer
            Dim xx, yy As Integer

            ' From here on any runtime error is skipped and execution continues with the next
            ' statement, so one failed cell draw does not stop the others.
            On Error Resume Next
            If PlanSpalten = 0 Or PlanZeilen = 0 Then Exit Sub

            If GbSymbole Is Nothing Then Exit Sub
            ' Areas that are cleared take their colour from pixel (1, 1) of GbSymbole.
            farb = New System.Drawing.SolidBrush(GbSymbole.GetPixel(1, 1))
            ' minX..maxX and minY..maxY are the plan columns and rows now visible, with both ends
            ' included. Example: width 240, ZoomFaktor 24 and scroll value 5 give columns 5 to 15.
            minX = 0 + HScrollBar1.Value
            maxX = (tabKeyB.Width / ZoomFaktor) + HScrollBar1.Value
            minY = 0 + VScrollBar1.Value
            maxY = (tabKeyB.Height / ZoomFaktor) + VScrollBar1.Value

            Using grafik As System.Drawing.Graphics = Graphics.FromImage(picKeyB.Image)

                ' The incremental path runs only when the old window overlaps the new one on both
                ' axes, meaning an edge of the old range lies inside the new range. After a resize
                ' or zoom the old window is -1, which lies inside no range that starts at a scroll
                ' value of 0 or more, so the full repaint below runs.
                If (oldXmin >= minX And oldXmin <= maxX) Or (oldXmax >= minX And oldXmax <= maxX) Then
                    If (oldYmin >= minY And oldYmin <= maxY) Or (oldYmax >= minY And oldYmax <= maxY) Then
                        ' Example: 240 pixels wide at ZoomFaktor 24 shows 10 columns. Scrolling
                        ' from 3 to 5 moves the picture by (3 - 5) * 24 = -48 pixels. The right
                        ' strip is then filled from x = (10 - 2) * 24 = 192, (2 + 2) * 24 = 96
                        ' pixels wide.
                        ' The old picture is copied from a snapshot, as a copy onto itself smears.
                        Using altesBild As Image = CType(picKeyB.Image.Clone, Image)
                            grafik.DrawImage(altesBild, CSng((oldXmin - minX) * ZoomFaktor), CSng((oldYmin - minY) * ZoomFaktor))
                        End Using

                        ' Newly exposed strips are painted with the background colour before their
                        ' cells are drawn again. The right and bottom strips reach two cells
                        ' further.
                        If minX < oldXmin Then grafik.FillRectangle(farb, 0, 0, CSng((oldXmin - minX) * ZoomFaktor), tabKeyB.Height)

                        If maxX > oldXmax Then grafik.FillRectangle(farb, CSng((tabKeyB.Width / ZoomFaktor - (maxX - oldXmax)) * ZoomFaktor), 0, CSng((maxX - oldXmax + 2) * ZoomFaktor), tabKeyB.Height)
                        If minY < oldYmin Then grafik.FillRectangle(farb, 0, 0, tabKeyB.Width, CSng((oldYmin - minY) * ZoomFaktor))
                        If maxY > oldYmax Then grafik.FillRectangle(farb, 0, CSng(((tabKeyB.Height / ZoomFaktor) - (maxY - oldYmax)) * ZoomFaktor), tabKeyB.Width, CSng((maxY - oldYmax + 2) * ZoomFaktor))

                        ' The loops run from 0 up to the visible cell count inclusive, so a partly
                        ' visible cell at the right or bottom edge is drawn too.
                        For breite = 0 To tabKeyB.Width / ZoomFaktor
                            For hoehe = 0 To tabKeyB.Height / ZoomFaktor
                                xx = breite + HScrollBar1.Value
                                yy = hoehe + VScrollBar1.Value
                                ' Cells past PlanSpalten or PlanZeilen are skipped, but column
                                ' PlanSpalten and row PlanZeilen themselves are drawn.
                                If ((breite + HScrollBar1.Value) <= PlanSpalten) And ((hoehe + VScrollBar1.Value) <= PlanZeilen) Then
                                    With Plan(xx, yy)
                                        ' Interior cells are already correct in the shifted copy,
                                        ' so only cells on or near the old window's border are
                                        ' redrawn, plus every cell whose MainType is 2010,
                                        ' wherever it lies. Example: old columns 3 to 13 and new
                                        ' columns 5 to 15 with rows unchanged give columns 11 to
                                        ' 15 in every row, plus the top row and the bottom three
                                        ' rows.
                                        If (xx <= oldXmin Or xx >= oldXmax - 2 Or yy <= oldYmin Or yy >= oldYmax - 2) Or (.MainType = 2010) Then
                                            AktualSymbol2(breite, hoehe, xx, yy, grafik)
                                        End If
                                    End With
                                End If
                            Next
                        Next
                    Else
                        ' The vertical ranges do not overlap, so the whole bitmap is cleared and
                        ' every visible cell is drawn.
                        grafik.FillRectangle(farb, 0, 0, tabKeyB.Width, tabKeyB.Height)
                        For breite = 0 To tabKeyB.Width / ZoomFaktor
                            For hoehe = 0 To tabKeyB.Height / ZoomFaktor
                                If ((breite + HScrollBar1.Value) <= PlanSpalten) And ((hoehe + VScrollBar1.Value) <= PlanZeilen) Then
                                    With Plan(breite + HScrollBar1.Value, hoehe + VScrollBar1.Value)
                                        AktualSymbol2(breite, hoehe, breite + HScrollBar1.Value, hoehe + VScrollBar1.Value, grafik)
                                    End With
                                End If
                            Next
                        Next
                    End If
                Else
                    ' There is no horizontal overlap, or the old window was reset, so the same
                    ' full repaint runs.
                    grafik.FillRectangle(farb, 0, 0, tabKeyB.Width, tabKeyB.Height)
                    For breite = 0 To tabKeyB.Width / ZoomFaktor
                        For hoehe = 0 To tabKeyB.Height / ZoomFaktor
                            If ((breite + HScrollBar1.Value) <= PlanSpalten) And ((hoehe + VScrollBar1.Value) <= PlanZeilen) Then
                                With Plan(breite + HScrollBar1.Value, hoehe + VScrollBar1.Value)
                                    AktualSymbol2(breite, hoehe, breite + HScrollBar1.Value, hoehe + VScrollBar1.Value, grafik)
                                End With
                            End If
                        Next
                    Next
                End If

            End Using

            ' The window just drawn is kept for the overlap test of the next call. It is computed
            ' the same way as minX..maxY.
            oldXmin = 0 + HScrollBar1.Value
            oldXmax = (tabKeyB.Width / ZoomFaktor) + HScrollBar1.Value
            oldYmin = 0 + VScrollBar1.Value
            oldYmax = (tabKeyB.Height / ZoomFaktor) + VScrollBar1.Value
            picKeyB.Invalidate()

            ' offSetX and offSetY follow the scroll bars only when the user moved them. While
            ' setScrollBarByCode is set, the stored offsets keep their values.
            If setScrollBarByCode = False Then
                offSetX = HScrollBar1.Value
                offSetY = VScrollBar1.Value
            End If

            farb.Dispose()
            planAttrib.Dispose()
            Exit Sub
        End If

        Dim Lines As Integer
        Dim Line As Integer
        ' This is the number of list lines that fit: 28 pixels each at 96 DPI, scaled by
        ' TransformFactor. Example: height 560 at TransformFactor 192 gives 560 / 28 * 0.5 = 10
        ' lines, so LineHeight = 56 pixels per line.
        Lines = tabKeyB.Height / 28 * (OrigDPI / TransformFactor)
        ' The tab height is split evenly among the rows, so the rows fill the tab exactly.
        Dim LineHeight As Double = tabKeyB.Height / Lines


        ' As in plan mode, runtime errors from here on are skipped.
        On Error Resume Next

        Dim pen As New System.Drawing.Pen(Color.White)
        Dim Scale As Single
        ' Scale is TransformFactor over OrigDPI. At twice OrigDPI it is 2, so a 24-pixel symbol is
        ' drawn 48 pixels wide.
        Scale = TransformFactor() / OrigDPI
        Dim font As New System.Drawing.Font("Arial", 8, Drawing.FontStyle.Regular)
        Dim brush As New System.Drawing.SolidBrush(Color.White)
        Dim f As New Drawing.StringFormat
        f.LineAlignment = Drawing.StringAlignment.Center

        Dim attrib As New System.Drawing.Imaging.ImageAttributes

        ' Magenta pixels in the button and symbol bitmaps are treated as transparent.
        attrib.SetColorKey(Color.Magenta, Color.Magenta)

        Dim bitMap = My.Resources.gsym
        Dim bitMap2 = My.Resources.butup
        Dim bitMap3 = My.Resources.butdown


        Using g As Graphics = Graphics.FromImage(picKeyB.Image)
            ' The background image is stretched over the whole tab, which wipes out the previous
            ' list.
            g.DrawImage(picBackGround.Image, New Rectangle(0, 0, tabKeyB.Width, tabKeyB.Height), New Rectangle(0, 0, picBackGround.Width, picBackGround.Height), GraphicsUnit.Pixel)
            For Line = 0 To Lines - 1
                If MaListAktuell Is Nothing Then Exit For
                ' Row Line shows entry Line + ScrollValue(), and drawing stops at the end of the
                ' list.
                If Line + ScrollValue() > UBound(MaListAktuell) Then Exit For
                g.DrawString(MaListAktuell(Line + ScrollValue()).Zeile1, font, brush, New RectangleF(3, LineHeight / 4 * 0 + Line * LineHeight, tabKeyB.Width - VScrollBar1.Width - (3 * 16 * Scale) - 3, LineHeight / 2), f)
                g.DrawString(MaListAktuell(Line + ScrollValue()).Zeile2, font, brush, New RectangleF(3, LineHeight / 4 * 2 + Line * LineHeight, tabKeyB.Width - VScrollBar1.Width - (3 * 16 * Scale) - 3, LineHeight / 2), f)
                MaSchaltDraw(Line, Scale, LineHeight, g, attrib, bitMap2, bitMap3, bitMap)
                ' Every row except the first gets a separator along its top edge, ending at the
                ' scroll bar.
                If Line > 0 Then
                    g.DrawLine(pen, 0, CSng(Line * LineHeight), CSng(tabKeyB.Width - VScrollBar1.Width), CSng(Line * LineHeight))
                End If
                If Line + ScrollValue() + 1 > UBound(MaListAktuell) Then Exit For
            Next

        End Using


        ' The drawing objects and the resource bitmaps fetched above are released here, and an
        ' early Exit For still reaches these lines.
        pen.Dispose()
        brush.Dispose()
        font.Dispose()
        f.Dispose()
        attrib.Dispose()
        bitMap.Dispose()
        bitMap2.Dispose()
        bitMap3.Dispose()
        picKeyB.Invalidate()
    End Sub

    ''' <summary>
    ''' Repaints only the button and symbol of list entry Index and shows the result at once with
    ''' Refresh. Index is an absolute list position. Subtracting ScrollValue() turns it into a
    ''' visible row, and nothing happens when that row is scrolled off either end or Index is past
    ''' the list.
    ''' </summary>
    Private Sub ReDrawMaSchalt(ByVal Index As Integer)
        Dim i As Integer
        Dim Lines As Integer

        i = Index - ScrollValue()

        If i < 0 Then Exit Sub

        Dim Scale As Single
        Scale = TransformFactor() / OrigDPI

        ' Row count and row height are computed as in the list mode of RefreshKeyB, so the redrawn
        ' row lands exactly where that method drew it.
        Lines = tabKeyB.Height / 28 * (OrigDPI / TransformFactor)
        If i > Lines - 1 Then Exit Sub

        If Index > UBound(MaListAktuell) Then Exit Sub
        Dim LineHeight As Double = tabKeyB.Height / Lines
        Dim attrib As New System.Drawing.Imaging.ImageAttributes
        attrib.SetColorKey(Color.Magenta, Color.Magenta)

        Using g As Graphics = Graphics.FromImage(picKeyB.Image)
            MaSchaltDraw(i, Scale, LineHeight, g, attrib, My.Resources.butup, My.Resources.butdown, My.Resources.gsym)
        End Using
        picKeyB.Refresh()
    End Sub
    ''' <summary>
    ''' Draws the button and the symbol for visible row Row, taken from entry Row + ScrollValue().
    ''' The symbol sheet is a grid of 24-pixel cells: SX picks the column and SY the row. The
    ''' defaults, column 16 and row 1, stay when no rule below applies.
    ''' </summary>
    Private Sub MaSchaltDraw(ByRef Row As Integer, ByRef Scale As Single, ByRef LineHeight As Single, ByRef g As Graphics, ByVal attrib As System.Drawing.Imaging.ImageAttributes, ByRef ButtonUp As Bitmap, ByRef ButtonDown As Bitmap, ByRef Symbols As Bitmap)
        Dim SX As Integer = 16
        Dim SY As Integer = 1
        With MaListAktuell(Row + ScrollValue())
            If .Down = False Then
                ' The button sits 36 scaled pixels left of the scroll bar and 12 above the row
                ' centre, each less one more scaled pixel, so the 26-pixel button frames the
                ' 24-pixel symbol drawn last. Example: Scale 1, LineHeight 28 and Row 0 put the
                ' button top at 14 - 12 - 1 = 1.
                g.DrawImage(ButtonUp, New Rectangle(tabKeyB.Width - VScrollBar1.Width - (36 * Scale) - Scale, LineHeight / 2 + Row * LineHeight - (12 * Scale) - Scale, 26 * Scale, 26 * Scale), 0, 0, 26, 26, GraphicsUnit.Pixel, attrib)
            Else
                g.DrawImage(ButtonDown, New Rectangle(tabKeyB.Width - VScrollBar1.Width - (36 * Scale) - Scale, LineHeight / 2 + Row * LineHeight - (12 * Scale) - Scale, 26 * Scale, 26 * Scale), 0, 0, 26, 26, GraphicsUnit.Pixel, attrib)
            End If
            ' Symbol numbers up to 243 are mapped by Kenn and number. The branches are tried in
            ' order and the first match wins, so numbers 24 to 27 take the second branch whatever
            ' their Kenn.
            If .Symbolnummer <= 243 Then
                If .Symbolnummer >= 0 And .Symbolnummer <= 7 And .StAkt <= 2 And .Kenn = "W" Then
                    ' Example: Kenn "W", number 3 and StAkt 2 give column 3, row 2, a source cell
                    ' at (72, 48).
                    SX = .Symbolnummer
                    SY = .StAkt
                ElseIf .Symbolnummer >= 24 And .Symbolnummer <= 27 And .StAkt <= 3 Then
                    ' Numbers 24 to 27 use columns 8 to 11. For example, 25 with StAkt 1 gives
                    ' column 9, row 1.
                    SX = .Symbolnummer - 16
                    SY = .StAkt
                ElseIf .Kenn = "K" Then
                    ' Kenn "K" maps numbers 0, 2, 4 and 6 to columns 12 to 15, and any other
                    ' number keeps the default cell.
                    If .Symbolnummer = 0 And .StAkt <= 4 Then
                        SX = 12
                        SY = .StAkt
                    ElseIf .Symbolnummer = 2 And .StAkt <= 4 Then
                        SX = 13
                        SY = .StAkt
                    ElseIf .Symbolnummer = 4 And .StAkt <= 4 Then
                        SX = 14
                        SY = .StAkt
                    ElseIf .Symbolnummer = 6 And .StAkt <= 4 Then
                        SX = 15
                        SY = .StAkt
                    End If
                ElseIf (.Kenn = "S" Or .Kenn = "M" Or .Kenn = "L") And .StAkt <= 4 Then
                    ' These Kenn values take row 4 and a column from StAkt: S, M and L use columns
                    ' 0 to 4, G uses 5 to 7, and v or V use 8 to 11.
                    SY = 4
                    SX = .StAkt
                ElseIf .Kenn = "G" And .StAkt <= 2 Then
                    SY = 4
                    SX = .StAkt + 5
                ElseIf (.Kenn = "v" Or .Kenn = "V") And .StAkt <= 3 Then
                    SY = 4
                    SX = .StAkt + 8
                ' Kenn X or Y use row 3 with one column for each listed number, and any other
                ' number takes column 5.
                ElseIf .Kenn = "X" Or .Kenn = "Y" Then
                    SY = 3
                    Select Case .Symbolnummer
                        Case 140 : SX = 0
                        Case 142 : SX = 1
                        Case 145 : SX = 2
                        Case 148 : SX = 3
                        Case 150 : SX = 4
                        Case Else : SX = 5
                    End Select

                ElseIf .Kenn = "E" Then 'EinFahrsignal
                    SY = 4
                    SX = 6
                End If
            ' Numbers 346 to 353 are reordered onto columns 0 to 7, with StAkt as the row. For
            ' example, 349 takes column 0 and 346 takes column 1.
            ElseIf .Symbolnummer >= 346 And .Symbolnummer <= 353 And .StAkt <= 2 Then
                Select Case .Symbolnummer
                    Case 346 : SX = 1
                    Case 347 : SX = 2
                    Case 348 : SX = 3
                    Case 349 : SX = 0
                    Case 350 : SX = 5
                    Case 351 : SX = 7
                    Case 352 : SX = 4
                    Case 353 : SX = 6

                End Select
                SY = .StAkt
            ' The remaining entries keep column 16. Kenn "P" always uses row 1; otherwise StAkt 0
            ' to 4 picks the row and any higher StAkt is capped at row 4. A negative StAkt keeps
            ' the default cell.
            ElseIf .Kenn = "P" Then
                SY = 1
            ElseIf .StAkt >= 0 And .StAkt <= 4 Then
                SY = .StAkt
            ElseIf .StAkt >= 5 Then
                SY = 4
            End If
            ' Copies the cell at (SX * 24, SY * 24) into a square 24 * Scale wide, placed one
            ' scaled pixel inside the button.
            g.DrawImage(Symbols, New Rectangle(tabKeyB.Width - VScrollBar1.Width - (36 * Scale), LineHeight / 2 + Row * LineHeight - (12 * Scale), 24 * Scale, 24 * Scale), SX * 24, SY * 24, 24, 24, GraphicsUnit.Pixel, attrib)
        End With
    End Sub
    ''' <summary>
    ''' Lays out the controls for the current mode, replaces the drawing bitmap with one the size of
    ''' the tab, and redraws.
    ''' </summary>
    Private Sub tabKeyB_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabKeyB.Resize
        If PlanEnabled Then
            ' In plan mode the vertical bar runs down the right edge and the horizontal bar along
            ' the bottom, and the picture box fills the space between them.
            HScrollBar1.Visible = True
            VScrollBar1.Left = tabKeyB.Width - VScrollBar1.Width
            VScrollBar1.Top = picKeyB.Top
            VScrollBar1.Height = tabKeyB.Height - HScrollBar1.Height
            VScrollBar1.Refresh()
            HScrollBar1.Left = 0
            HScrollBar1.Top = tabKeyB.Height - HScrollBar1.Height
            HScrollBar1.Width = tabKeyB.Width - VScrollBar1.Width
            picKeyB.Left = 0
            picKeyB.Top = 0
            picKeyB.Width = VScrollBar1.Left
            picKeyB.Height = HScrollBar1.Top
            ' The scroll ranges are recalculated for the new size before the bitmap is replaced.
            setScrollBarPlan()

            If Not (picKeyB.Image Is Nothing) Then
                picKeyB.Image.Dispose()
                picKeyB.Image = Nothing
                ' The old bitmap is disposed and a collection is forced before the new full-size
                ' bitmap is allocated.
                GC.Collect()
            End If
            picKeyB.Image = New System.Drawing.Bitmap(tabKeyB.Width, tabKeyB.Height, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
            ' The value -1 means there is no previous window, so the RefreshKeyB call at the end
            ' repaints the whole plan.
            oldXmin = -1
            oldXmax = -1
            oldYmin = -1
            oldYmax = -1
        Else
            ' List mode has no horizontal scrolling. The picture and the vertical bar start below
            ' the search box when it is shown.
            HScrollBar1.Visible = False
            picKeyB.Left = 0
            picKeyB.Width = tabKeyB.Width
            VScrollBar1.Left = tabKeyB.Width - VScrollBar1.Width
            VScrollBar1.Refresh()
            If txtSucheKeyB.Visible = False Then
                picKeyB.Top = 0
                picKeyB.Height = tabKeyB.Height
                VScrollBar1.Top = picKeyB.Top
                VScrollBar1.Height = picKeyB.Height

            Else
                picKeyB.Top = txtSucheKeyB.Height
                picKeyB.Height = tabKeyB.Height - txtSucheKeyB.Height
                VScrollBar1.Top = picKeyB.Top
                VScrollBar1.Height = picKeyB.Height

            End If

            txtSucheKeyB.Left = 0
            txtSucheKeyB.Top = 0
            txtSucheKeyB.Width = tabKeyB.Width

            If Not (picKeyB.Image Is Nothing) Then
                picKeyB.Image.Dispose()
                picKeyB.Image = Nothing
                GC.Collect()
            End If
            picKeyB.Image = New System.Drawing.Bitmap(tabKeyB.Width, tabKeyB.Height, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
        End If
        RefreshKeyB()

    End Sub
    ''' <summary>
    ''' Every scroll, whether by the user or by code, redraws the page. In plan mode a small scroll
    ''' reuses the previous image through the overlap test in RefreshKeyB.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HScrollBar1.ValueChanged
        On Error Resume Next
        RefreshKeyB()

    End Sub
    Private Sub VScrollBar1_ValueChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles VScrollBar1.ValueChanged
        On Error Resume Next
        RefreshKeyB()
    End Sub

    ''' <summary>
    ''' SortMethod is set first, and then both the full list and the filtered list are sorted, so
    ''' the list in view follows the new order without being rebuilt.
    ''' </summary>
    Private Sub cmdSort1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSort1.Click
        SortMethod = 0
        cmdSort1.Checked = True
        cmdSort2.Checked = False
        Array.Sort(MAList)
        Array.Sort(MaFilterList)
        RefreshKeyB()
    End Sub
    Private Sub cmdSort2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSort2.Click
        SortMethod = 1
        cmdSort2.Checked = True
        cmdSort1.Checked = False
        Array.Sort(MAList)
        Array.Sort(MaFilterList)
        RefreshKeyB()

    End Sub
    ''' <summary>
    ''' Mouse events on the picture boxes are passed to the handlers of their tabs, so clicks on the
    ''' drawn image act as clicks on the tab.
    ''' </summary>
    Private Sub picRMK_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picRMK.MouseDown
        tabRMK_MouseDown(eventSender, eventArgs)
    End Sub
    Private Sub picKeyB_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picKeyB.MouseDown
        tabKeyB_MouseDown(eventSender, eventArgs)
    End Sub
    Private Sub picKeyB_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picKeyB.MouseMove
        tabKeyB_MouseMove(eventSender, eventArgs)
    End Sub
    Private Sub picKeyB_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picKeyB.MouseUp
        tabKeyB_MouseUp(eventSender, eventArgs)
    End Sub
    Private Sub picRMK_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles picRMK.MouseUp
        RMKSCroll = False
    End Sub
    ''' <summary>
    ''' The LokSortMethod codes used by these buttons are 0 for cmdSortID, 1 for
    ''' cmdSortBeschreibung, 2 for cmdSortBaureihe and 3 for cmdSortAdresse. Each handler checks
    ''' only its own button and rebuilds the list with SetLokListe.
    ''' </summary>
    Private Sub cmdSortAdresse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSortAdresse.Click
        LokSortMethod = 3
        cmdSortBaureihe.Checked = False
        cmdSortID.Checked = False
        cmdSortAdresse.Checked = True
        cmdSortBeschreibung.Checked = False
        SetLokListe()
    End Sub
    Private Sub cmdSortBaureihe_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSortBaureihe.Click
        LokSortMethod = 2
        cmdSortBaureihe.Checked = True
        cmdSortID.Checked = False
        cmdSortAdresse.Checked = False
        cmdSortBeschreibung.Checked = False
        SetLokListe()
    End Sub
    Private Sub cmdSortID_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSortID.Click
        LokSortMethod = 0
        cmdSortBaureihe.Checked = False
        cmdSortID.Checked = True
        cmdSortAdresse.Checked = False
        cmdSortBeschreibung.Checked = False
        SetLokListe()
    End Sub
    Private Sub cmdSortBeschreibung_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSortBeschreibung.Click
        LokSortMethod = 1
        cmdSortBaureihe.Checked = False
        cmdSortID.Checked = False
        cmdSortAdresse.Checked = False
        cmdSortBeschreibung.Checked = True
        SetLokListe()
    End Sub
    ''' <summary>
    ''' Shows or hides the search box of tab Tab (0, 1 or 2). Tab 1 toggles only in list mode,
    ''' because in plan mode cmdSuche zooms instead.
    ''' </summary>
    Private Sub CommandSearchToggle(ByVal Tab As Integer)
        If (Tab = 0) Then
            ' On tab 0 the search cannot be opened while picDigiNr is shown, but closing it still
            ' works.
            If picDigiNr.Visible = True And txtSucheLok.Visible = False Then
                Exit Sub
            End If
            txtSucheLok.Visible = Not txtSucheLok.Visible
            If txtSucheLok.Visible = False Then
                ' Closing empties the search and returns input to a cleared TextBox1.
                txtSucheLok.Text = ""
                Tastatur.Hide()
                TextBox1.Text = ""
                TextBox1.Focus()
            Else
                txtSucheLok.Focus()

            End If
        ElseIf Tab = 1 And PlanEnabled = False Then
            ' The picture and the scroll bar move below the box when it opens and back to the top
            ' when it closes.
            txtSucheKeyB.Visible = Not txtSucheKeyB.Visible
            If txtSucheKeyB.Visible = False Then
                txtSucheKeyB.Text = ""
                picKeyB.Top = 0
                picKeyB.Height = tabKeyB.Height
                VScrollBar1.Top = picKeyB.Top
                VScrollBar1.Height = picKeyB.Height
                Tastatur.Hide()
            Else
                picKeyB.Top = txtSucheKeyB.Height
                picKeyB.Height = tabKeyB.Height - txtSucheKeyB.Height
                VScrollBar1.Top = picKeyB.Top
                VScrollBar1.Height = picKeyB.Height
                txtSucheKeyB.Focus()

            End If
            ' Either way the filter is reset to a copy of the full list and the list is shown from
            ' its top. Setting the scroll value can trigger another redraw through ValueChanged.
            MaFilterList = MAList.Clone
            SetScrollBar()
            RefreshKeyB()
            VScrollBar1.Value = 1
        ElseIf Tab = 2 Then
            txtSucheRMK.Visible = Not txtSucheRMK.Visible
            If txtSucheRMK.Visible = False Then
                txtSucheRMK.Text = ""
                Tastatur.Hide()
            Else
                txtSucheRMK.Focus()
            End If
        End If
    End Sub
    Private Sub cmdSuche_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSuche.Click
        ' On the plan view the button cycles the zoom through 100, 150, 200, 50 and back to 100,
        ' and any other value restarts at 100. On other tabs it toggles the search box of the
        ' current tab.
        If CurrentTab = 1 And PlanEnabled = True Then
            Select Case Prozent
                Case 100
                    Prozent = 150
                Case 150
                    Prozent = 200
                Case 200
                    Prozent = 50
                Case Else
                    Prozent = 100
            End Select
            ' The old window is reset to force a full repaint, because every cell changes size.
            oldXmin = -1
            oldXmax = -1
            oldYmin = -1
            oldYmax = -1
            ' This runs before RefreshKeyB, which reads ZoomFaktor to size the visible window. The
            ' fonts are set before the scroll bars move, as those redraw the plan.
            SetZoomFaktor()
            SetFonts()
            setScrollBarPlan()
            RefreshKeyB()
        Else
            CommandSearchToggle(CurrentTab)
        End If

    End Sub
    Private Sub txtSucheKeyB_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtSucheKeyB.KeyPress
        If txtSucheKeyB.Visible Then
            ' Enter hides Tastatur but leaves the search box open.
            If eventArgs.KeyChar = Chr(13) Then
                Tastatur.Hide()
            End If
        End If
    End Sub
    Private Sub txtSucheKeyB_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSucheKeyB.LostFocus
        ' While the box is shown it takes the focus back whenever it loses it, so typed keys keep
        ' going to the search.
        If txtSucheKeyB.Visible Then
            txtSucheKeyB.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds MaFilterList from MAList on every change, and an empty text restores a copy of the
    ''' whole list. Filtered entries start at index 1 and index 0 is not filled, just as the loop
    ''' over MAList also starts at 1.
    ''' </summary>
    Private Sub txtSucheKeyB_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSucheKeyB.TextChanged
        Dim i, nextEntry As Integer

        If txtSucheKeyB.Text = "" Then
            MaFilterList = MAList.Clone
        Else
            ReDim MaFilterList(0)
            nextEntry = 0

            For i = 1 To UBound(MAList)
                ' Matches entries that start with the text, or contain it right after a space.
                ' Characters such as *, ? and # in the text act as Like patterns; [ is taken as
                ' itself, written [[] in the pattern.
                If MAList(i).toString Like UCase(txtSucheKeyB.Text).Replace("[", "[[]") & "*" Or MAList(i).toString Like "* " & UCase(txtSucheKeyB.Text).Replace("[", "[[]") & "*" Then
                    ' Example: the text "re" gives the patterns "RE*" and "* RE*".
                    nextEntry = nextEntry + 1
                    ' The array grows by one slot for each match.
                    ReDim Preserve MaFilterList(nextEntry)
                    MaFilterList(nextEntry) = MAList(i)
                End If
            Next i
        End If

        ' The scroll range is set for the new length before the redraw, and the view then returns
        ' to the top.
        SetScrollBar()
        RefreshKeyB()
        VScrollBar1.Value = 1
    End Sub
    Private Sub txtSucheRMK_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtSucheRMK.KeyPress

        If txtSucheRMK.Visible Then
            ' Enter closes the module search through CommandSearchToggle, which also clears its
            ' text.
            If eventArgs.KeyChar = Chr(13) Then
                CommandSearchToggle(2)
            End If
        End If

    End Sub
    Private Sub txtSucheRMK_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSucheRMK.LostFocus
        ' The box holds the focus the same way as the list search box.
        If txtSucheRMK.Visible Then
            txtSucheRMK.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Turns a typed number into the module that holds it, eight numbers per module, and selects
    ''' that module as the first of the Modulzahl modules shown. Example: 17 gives (17 - 1) \ 8 + 1
    ''' = 3, and 1 to 8 give module 1.
    ''' </summary>
    Private Sub txtSucheRMK_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSucheRMK.TextChanged
        Dim Modul As Integer

        If txtSucheRMK.Text = "" Then
            Exit Sub
        End If

        ' Text that is not numeric is ignored.
        If IsNumeric(txtSucheRMK.Text) Then
            Modul = Val(txtSucheRMK.Text)
            Modul = (Modul - 1) \ 8 + 1

            ' Only modules 1 to 248 are accepted, and the start is pulled back so that Modulzahl
            ' modules still fit. Example: 1984 gives module 248, which becomes 245 when Modulzahl
            ' is 4.
            If Modul < 1 Then Exit Sub
            If Modul > 248 Then Exit Sub

            If Modul > 248 - Modulzahl + 1 Then
                Modul = 248 - Modulzahl + 1
            End If

            ' The command is sent and the view redrawn only when the start module changes, so more
            ' digits that land in the same module send nothing.
            If Modul <> StartModul Then
                StartModul = Modul

                Send("[Command RMKSelect " & Format(StartModul, "") & ";" & Format(Modulzahl, "") & "]")
                ReDrawRMK()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Keeps the module search box across the top and gives picRMK a fresh bitmap the size of the
    ''' tab before ReDrawRMK paints it.
    ''' </summary>
    Private Sub tabRMK_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabRMK.Resize

        txtSucheRMK.Top = 0
        txtSucheRMK.Left = 0
        txtSucheRMK.Width = tabRMK.Width

        If Not (picRMK.Image Is Nothing) Then
            picRMK.Image.Dispose()
            picRMK.Image = Nothing
            GC.Collect()
        End If
        picRMK.Image = New System.Drawing.Bitmap(tabRMK.Width, tabRMK.Height, System.Drawing.Imaging.PixelFormat.Format32bppRgb)

        ReDrawRMK()

    End Sub


End Class
