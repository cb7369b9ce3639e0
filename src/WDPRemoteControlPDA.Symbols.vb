' Keeps a grid of plan cells in the shared Plan array and redraws single cells onto the bitmap
' behind picKeyB. AktualSymbol parses a semicolon-separated update and stores any changed main
' type, subtype, text or Beleg. If the cell lies inside the scrolled visible area, it opens a
' Graphics on picKeyB.Image and calls AktualSymbol2. AktualSymbol2 picks a drawing style by
' MainType: 3000 to 3010 are framed boxes coloured from text codes and Beleg bits, 2010 is free
' text with a font packed into SubType, 4010 and 4020 are numbered coloured tiles, and other types
' are copied from the GbSymbole sheet. Both methods rely on the form's ZoomFaktor, ZoomStufe, sf,
' brushBack and brushText fields, so brushes made for one cell stay alive until the next cell is
' drawn.
Imports LordaNia.LanroTixModul
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.Win32
Imports Microsoft.WindowsCE.Forms

Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' X and Y are the cell's screen position after scrolling, and XPan and YPan index Plan. Each
    ''' cell is drawn as a ZoomFaktor-pixel square starting at X*ZoomFaktor, Y*ZoomFaktor.
    ''' </summary>
    Private Sub AktualSymbol2(ByVal X As Integer, ByVal Y As Integer, ByVal XPan As Integer, ByVal YPan As Integer, ByRef sourceImageGraphics As Graphics)
        Dim BelegFlags As Integer
        Dim Rand As Integer
        Dim F As Font
        Dim R As RECT
        Dim j As Integer
        Dim s As String
        Dim txtSiz As SizeF
        Dim BrushSW As Brush
        Dim StilBits, GroessenStufe, Winkel As Integer
        Dim lf As LogFont

        With Plan(XPan, YPan)

            R = New RECT
            ' A cell with main type 23 and subtype 15 is not drawn at all.
            If .MainType = 23 And .SubType = 15 Then Exit Sub ''Kopie bei Panarama gesperrt

            If .MainType >= 3000 And .MainType <= 3010 Then
                ' For example, with ZoomFaktor 20 and X 3 the cell spans pixels 60 to 79.
                R.Left = CInt(X * ZoomFaktor)
                R.Top = CInt(Y * ZoomFaktor)
                R.Right = CInt(X * ZoomFaktor + ZoomFaktor - 1)
                R.Bottom = CInt(Y * ZoomFaktor + ZoomFaktor - 1)
                s = .Text
                If .MainType = 3000 Then
                    sourceImageGraphics.DrawRectangle(New Pen(Color.Black), R.Left, R.Top, R.Width, R.Height)
                    ' After the frame, Left and Top move in by one pixel so the following fills
                    ' leave the frame's top and left lines visible.
                    R.Left += 1 : R.Top += 1
                ElseIf .MainType = 3001 Then
                    ' Type 3001 widens the frame by two more cells to the right, so it covers
                    ' three cells. AktualSymbol copies Beleg onto those two neighbours for the
                    ' same reason.
                    R.Right = CInt(R.Right + (ZoomFaktor) * 2)
                    sourceImageGraphics.DrawRectangle(New Pen(Color.Black), R.Left, R.Top, R.Width, R.Height)
                    R.Left += 1 : R.Top += 1
                ' Type 3004 draws only when the cell two columns to its left would be off screen
                ' (X below 2), and then reaches back two cells to the left. In every other
                ' position it reaches Exit Sub and draws nothing.
                ElseIf .MainType = 3004 And X - 2 < 0 Then
                    R.Left = CInt(R.Left - (ZoomFaktor) * 2)
                    sourceImageGraphics.DrawRectangle(New Pen(Color.Black), R.Left, R.Top, R.Width, R.Height)
                    R.Left += 1 : R.Top += 1
                ElseIf .MainType = 3002 Then
                    ' Type 3002 extends the frame two cells downward, the vertical counterpart of
                    ' 3001.
                    R.Bottom = CInt(R.Bottom + (ZoomFaktor) * 2)
                    sourceImageGraphics.DrawRectangle(New Pen(Color.Black), R.Left, R.Top, R.Width, R.Height)
                    R.Left += 1 : R.Top += 1
                ' Type 3006 mirrors 3004 vertically, drawing only when Y is below 2.
                ElseIf .MainType = 3006 And Y - 2 < 0 Then
                    R.Top = CInt(R.Top - (ZoomFaktor) * 2)
                    sourceImageGraphics.DrawRectangle(New Pen(Color.Black), R.Left, R.Top, R.Width, R.Height)
                    R.Left += 1 : R.Top += 1
                Else
                    ' All remaining types in the range, including 3003, draw nothing.
                    Exit Sub
                End If

                F = Font12

                ' The brushes of the cell drawn before are released before new ones are made.
                If Not brushBack Is Nothing Then brushBack.Dispose()
                If Not brushText Is Nothing Then brushText.Dispose()
                ' These six marker texts are drawn white on red. For types other than 3000, a
                ' space is put between the letter and the arrow.
                If s = "X" Or s = "Z" Or s = "X>" Or s = "Z>" Or s = "<X" Or s = "<Z" Then
                    If .MainType <> 3000 Then
                        If s = "X>" Then s = "X >"
                        If s = "Z>" Then s = "Z >"
                        If s = "<X" Then s = "< X"
                        If s = "<Z" Then s = "< Z"
                    End If
                    brushBack = New SolidBrush(Color.Red)
                    brushText = New SolidBrush(Color.White)
                Else
                    brushBack = New SolidBrush(Color.White)
                    brushText = New SolidBrush(Color.Black)
                    j = 0
                    ' Otherwise the first character is read as a numeric code j and removed from
                    ' s. For example, "51123" gives j = 5 and s = "1123"; a non-digit first
                    ' character gives 0.
                    If s <> "" Then j = Val(Mid$(s, 1, 1)) : s = Mid(s, 2)

                    If .MainType = 3000 Then
                        'S=Text + Vorzeichen code +Farbcode
                        Select Case j And 3
                            ' Bits 0 and 1 of j pick the text colour: 1 is red, 2 is blue, 3 is
                            ' purple.
                            Case 3 : brushText = New SolidBrush(Color.FromArgb(192, 0, 192)) ''X und Z
                            Case 1 : brushText = New SolidBrush(Color.Red)  ''X
                            Case 2 : brushText = New SolidBrush(Color.Blue) ''Z
                        End Select
                        ' Bit 2 overrides with green, so j = 5 first sets red and then ends green.
                        If j And 4 Then
                            brushText = New SolidBrush(Color.FromArgb(0, 192, 0)) ''Oberer Maxwert
                        End If
                        If Val(Mid(s, 1, 4)) > 99 Then
                            F = Font12
                        End If
                        ' The next character picks one of nine background colours, and code 1 also
                        ' switches the text to white. Continuing the example, "1123" gives a brown
                        ' background.
                        Select Case Val(Mid(s, 1, 1))
                            Case 1 'FallAutomatik=12
                                brushBack = New SolidBrush(Color.Brown)
                                brushText = New SolidBrush(Color.White)
                            Case 2 'ESTOP=11
                                brushBack = New SolidBrush(Color.FromArgb(255, 110, 110))
                            Case 3 'EXT-ON=24
                                brushBack = New SolidBrush(Color.Orange)
                            Case 4 '1=Medstart 35
                                brushBack = New SolidBrush(Color.Yellow)
                            Case 5 '3=MedScan 90 90 kV  scout
                                brushBack = New SolidBrush(Color.LightGreen)
                            Case 6 ' '4=MedScan 130
                                brushBack = New SolidBrush(Color.LightBlue)
                            Case 7 ' '5=MedScan 130 130 kV  Abtasten
                                brushBack = New SolidBrush(Color.Violet)
                            Case 8
                                brushBack = New SolidBrush(Color.Gray)
                            Case 9
                                brushBack = New SolidBrush(Color.Silver)
                        End Select
                        ' The three digits after the colour digit become the shown number with
                        ' leading zeros dropped, so "1123" shows "123". A value of zero shows no
                        ' text.
                        s = Format(Val(Mid(s, 2, 3)), "")
                        If s = "0" Then s = ""
                    Else 'Komponenten
                        ' For the other types, j paints the background instead of the text: bits 0
                        ' and 1 choose red, blue or purple, and bit 2 chooses dark green, each
                        ' with white text.
                        If j > 0 Then
                            Select Case j And 3
                                Case 3 : brushBack = New SolidBrush(Color.FromArgb(192, 0, 192))
                                    brushText = New SolidBrush(Color.White)
                                Case 1 : brushBack = New SolidBrush(Color.Red)  ''X
                                    brushText = New SolidBrush(Color.White)
                                Case 2 : brushBack = New SolidBrush(Color.Blue) ''Z
                                    brushText = New SolidBrush(Color.White)
                            End Select
                            If j And 4 Then
                                brushBack = New SolidBrush(Color.FromArgb(0, 102, 51))
                                brushText = New SolidBrush(Color.White)
                            End If
                        End If
                    End If
                End If

                ' BelegFlags takes bits 4 to 7 of Beleg. For example, Beleg 24 gives 1 and also has bit
                ' 3 set.
                BelegFlags = (.Beleg \ 16) And 15

                ' Rand is the border width in pixels: 1 below 100 percent, otherwise 2.
                Rand = CInt(IIf(Prozent < 100, 1, 2))

                ' When bit 3 of Beleg is set, the cell is filled red. Type 3000 then paints part
                ' of it white, so a red strip of Rand pixels or a red half stays visible.
                If .Beleg And 8 Then
                    sourceImageGraphics.FillRectangle(New SolidBrush(Color.Red), R.Left, R.Top, R.Width, R.Height)

                    ' Comparison binds tighter than And, so each condition amounts to type 3000
                    ' with that flag set. The first match in the order 1, 4, 2, 8 wins. Flag 1
                    ' leaves a red strip at the top, 4 at the bottom, 2 keeps the right half red
                    ' and 8 the left half.
                    If .MainType = 3000 And BelegFlags And 1 Then ''X
                        sourceImageGraphics.FillRectangle(New SolidBrush(Color.White), R.Left, R.Top + Rand, R.Width, R.Height - Rand)
                    ElseIf .MainType = 3000 And BelegFlags And 4 Then ''Z
                        sourceImageGraphics.FillRectangle(New SolidBrush(Color.White), R.Left, R.Top, R.Width, R.Height - Rand)
                    ElseIf .MainType = 3000 And BelegFlags And 2 Then ''A-Platz
                        sourceImageGraphics.FillRectangle(New SolidBrush(Color.White), R.Left, R.Top, R.Width \ 2, R.Height)

                    ElseIf .MainType = 3000 And BelegFlags And 8 Then ''B-Platz
                        sourceImageGraphics.FillRectangle(New SolidBrush(Color.White), R.Left + R.Width \ 2, R.Top, R.Width \ 2, R.Height)
                    End If


                Else
                    sourceImageGraphics.FillRectangle(New SolidBrush(Color.White), R.Left, R.Top, R.Width, R.Height)
                End If

                ' sf is shared across calls. It is set back to Center here because the 3001/3004
                ' branch changes it to Far or Near, and that setting would otherwise carry over to
                ' the next cell.
                sf.Alignment = StringAlignment.Center
                If .MainType = 3000 Then
                    ' Leaving Rand rows free at top and bottom lets the red or white underlay show
                    ' as borders above and below the background.
                    sourceImageGraphics.FillRectangle(brushBack, R.Left, R.Top + Rand, R.Width, R.Height - Rand - Rand)
                ElseIf .MainType = 3001 Or .MainType = 3003 Or .MainType = 3004 Then ''2=links a-platz horizontal
                    ' The inset is applied twice, before and after the fill, so the text sits a
                    ' further Rand pixels inside the background.
                    If BelegFlags And 2 Then ''A-Platz
                        R.Width = R.Width - Rand
                        sf.Alignment = StringAlignment.Far
                    ElseIf BelegFlags And 8 Then ''B-Platz
                        R.Left = R.Left + Rand
                        sf.Alignment = StringAlignment.Near
                    End If
                    sourceImageGraphics.FillRectangle(brushBack, R.Left, R.Top + Rand, R.Width, R.Height - Rand - Rand)
                    If BelegFlags And 2 Then ''A-Platz
                        R.Width = R.Width - Rand
                    ElseIf BelegFlags And 8 Then ''B-Platz
                        R.Left = R.Left + Rand
                    End If
                Else
                    ' Vertical boxes keep Rand columns free on both sides. Flag 4 fills from the
                    ' top and leaves a strip only at the bottom, flag 1 leaves it only at the top,
                    ' and otherwise the fill runs the full height.
                    If BelegFlags And 4 Then
                        sourceImageGraphics.FillRectangle(brushBack, R.Left + Rand, R.Top, R.Width - Rand - Rand, R.Height - Rand)
                    ElseIf BelegFlags And 1 Then
                        sourceImageGraphics.FillRectangle(brushBack, R.Left + Rand, R.Top + Rand, R.Width - Rand - Rand, R.Height - Rand)
                    Else
                        sourceImageGraphics.FillRectangle(brushBack, R.Left + Rand, R.Top, R.Width - Rand - Rand, R.Height)
                    End If
                End If


                ' The rectangle grows by one pixel on every side, so the text layout area also
                ' covers the frame line.
                R.Left = R.Left - 1
                R.Right = R.Right + 1
                R.Top = R.Top - 1
                R.Bottom = R.Bottom + 1

                If s <> "" Then

                    ' Horizontal types centre the text in the rectangle with sf. The other types
                    ' use FontVert with sf2 at a computed point, where the measured width is the
                    ' text's extent along the vertical run and the measured height its thickness
                    ' across it.
                    If .MainType = 3000 Or .MainType = 3001 Or .MainType = 3003 Or .MainType = 3004 Then
                        sourceImageGraphics.DrawString(s, F, brushText, New RectangleF(R.Left + 1, R.Top, R.Width, R.Height), sf)
                    Else
                        txtSiz = sourceImageGraphics.MeasureString(s, FontVert)
                        If BelegFlags And 4 Then ''Unten offen
                            ' Flag 4 anchors the text 2*Rand above the bottom. Flag 1 places the
                            ' anchor 2*Rand plus the text length below the top. Otherwise the text
                            ' is centred on the cell's midpoint.
                            sourceImageGraphics.DrawString(s, FontVert, brushText, CSng(R.Left + ((R.Width / 2) - (txtSiz.Height / 2))), CSng(R.Bottom - (Rand * 2)), sf2)
                        ElseIf BelegFlags And 1 Then ''Links offen
                            sourceImageGraphics.DrawString(s, FontVert, brushText, CSng(R.Left + ((R.Width / 2) - (txtSiz.Height / 2))), CSng(R.Top + (Rand * 2) + txtSiz.Width), sf2)
                        Else
                            sourceImageGraphics.DrawString(s, FontVert, brushText, CSng(R.Left + (R.Width / 2) - ((txtSiz.Height) / 2)), CSng(R.Bottom - (R.Height / 2) + ((txtSiz.Width) / 2)), sf2)
                        End If
                    End If
                End If

            ElseIf .MainType = 2010 Then ''Text
                ' SubType packs three fields: bits 0 to 12 are style (weight 0 to 1023, plus 1024
                ' italic, 2048 underline, 4096 strikeout), bits 13 to 18 are a size step, and bits
                ' 19 and up are the angle in degrees.
                StilBits = .SubType And 8191
                ' StilBits holds only bits of the low 13, so subtracting it from 524287 clears exactly
                ' those bits. This leaves bits 13 to 18.
                GroessenStufe = .SubType And (524287 - StilBits)
                Winkel = .SubType - GroessenStufe - StilBits
                ' The masked fields divide exactly. For example, weight 700, step 3 and angle 90
                ' give StilBits 700, GroessenStufe 24576/8192 = 3 and Winkel 47185920/524288 = 90.
                GroessenStufe = GroessenStufe / 8192
                Winkel = Winkel / 524288
                lf = New LogFont
                ' A larger size step gives smaller text. With ZoomStufe 20, ZoomFaktor 20 and step
                ' 3: (20+28-3)*12/10 = 54, then 54*20/20 = 54 after truncation.
                lf.Height = CInt(Fix((0 - GroessenStufe + ZoomStufe + 28) * 12 / 10 * ZoomFaktor / ZoomStufe))
                ' The escapement is in tenths of a degree, so 90 becomes 900. The exact vertical
                ' values 900 and 2700 are nudged by six tenths before being copied to Orientation.
                lf.Escapement = Winkel * 10
                If lf.Escapement = 900 Then lf.Escapement = 906
                If lf.Escapement = 2700 Then lf.Escapement = 2706
                lf.Orientation = lf.Escapement
                lf.FaceName = "Arial"
                lf.CharSet = LogFontCharSet.Default
                lf.OutPrecision = LogFontPrecision.Default
                lf.ClipPrecision = LogFontClipPrecision.Default
                lf.Quality = LogFontQuality.ClearType
                lf.PitchAndFamily = LogFontPitchAndFamily.Default

                ' Any nonzero byte turns on these LOGFONT flags, and 255 is used here.
                If StilBits And 1024 Then lf.Italic = 255
                If StilBits And 2048 Then lf.Underline = 255
                If StilBits And 4096 Then lf.StrikeOut = 255

                lf.Weight = CType(StilBits And 1023, LogFontWeight) 'Font bold im logfont
                ' This font is built per call, so it is disposed once the text is drawn.
                F = FontFromLogFont(lf)

                ' The first nine characters of Text are three 3-digit red, green and blue values,
                ' and the rest is the shown text. For example, "000128255Abc" draws "Abc" in that
                ' colour.
                BrushSW = New SolidBrush(System.Drawing.Color.FromArgb(CInt(Val(Mid$(.Text, 1, 3))), CInt(Val(Mid$(.Text, 4, 3))), CInt(Val(Mid$(.Text, 7, 3)))))
                ' The origin moves one cell right at 270 degrees and one cell down at 90 degrees,
                ' and by a cell divided by the square root of 2 at 315 or 45 degrees.
                sourceImageGraphics.DrawString(Mid$(.Text, 10), F, BrushSW, X * ZoomFaktor + IIf(Winkel = 270, ZoomFaktor, 0) + IIf(Winkel = 315, ZoomFaktor / Sqrt(2), 0), Y * ZoomFaktor + IIf(Winkel = 90, ZoomFaktor, 0) + IIf(Winkel = 45, ZoomFaktor / Sqrt(2), 0), sf2)
                F.Dispose()

            ElseIf .MainType = 4010 Or .MainType = 4020 Then  ''AutoText  STD=4000 OFF=4010 ON=400 Rot Grün
                R.Left = CInt(X * ZoomFaktor)
                R.Top = CInt(Y * ZoomFaktor)
                R.Right = CInt(X * ZoomFaktor + ZoomFaktor - 1)
                R.Bottom = CInt(Y * ZoomFaktor + ZoomFaktor - 1)
                ' A white frame is drawn first. Then all four edges move one pixel right or down,
                ' so the fill keeps the same size, offset inside the frame.
                sourceImageGraphics.DrawRectangle(New Pen(Color.White), R.Left, R.Top, R.Width, R.Height)
                R.Left += 1 : R.Top += 1
                R.Right += 1 : R.Bottom += 1
                If .MainType = 4010 Then
                    ' Type 4010 uses a dark blue background unless Text holds at least 18
                    ' characters. In that case characters 1 to 9 give the background RGB, and
                    ' characters 10 to 18 give the text RGB further down.
                    If Len(.Text) < 18 Then
                        sourceImageGraphics.FillRectangle(New SolidBrush(Color.DarkBlue), R.Left, R.Top, R.Width, R.Height)
                    Else
                        sourceImageGraphics.FillRectangle(New SolidBrush(Color.FromArgb(CInt(Val(Mid$(.Text, 1, 3))), CInt(Val(Mid$(.Text, 4, 3))), CInt(Val(Mid$(.Text, 7, 3))))), R.Left, R.Top, R.Width, R.Height)
                    End If
                Else
                    sourceImageGraphics.FillRectangle(New SolidBrush(Color.Green), R.Left, R.Top, R.Width, R.Height)
                End If
                R.Left -= 1 : R.Right += 1
                R.Top -= 1 : R.Bottom += 1
                If .MainType = 4010 And Len(.Text) >= 18 Then
                    BrushSW = New SolidBrush(System.Drawing.Color.FromArgb(CInt(Val(Mid$(.Text, 10, 3))), CInt(Val(Mid$(.Text, 13, 3))), CInt(Val(Mid$(.Text, 16, 3))))) ''Gleich wie Rahmen
                Else
                    BrushSW = New SolidBrush(Color.White)
                End If

                ' SubType is the number shown: below 100 it is padded to two digits in Font14, for
                ' example 7 becomes "07", and larger values use Font12.
                If .SubType < 100 Then
                    sourceImageGraphics.DrawString(Format(.SubType, "00"), Font14, BrushSW, New RectangleF(R.Left + 1, R.Top, R.Width, R.Height), sf)
                Else
                    sourceImageGraphics.DrawString(Format(.SubType, ""), Font12, BrushSW, New RectangleF(R.Left + 1, R.Top, R.Width, R.Height), sf)
                End If
            Else
                ' In the symbol sheet, tiles are ZoomStufe pixels wide with one-pixel gaps, so
                ' tile n starts at n*(ZoomStufe+1)+1. With ZoomStufe 16, MainType 2 starts at x =
                ' 35. MainType picks the column and SubType the row, and the tile is scaled into
                ' the cell.
                sourceImageGraphics.DrawImage(GbSymbole, New Rectangle((X) * ZoomFaktor, (Y) * ZoomFaktor, ZoomFaktor, ZoomFaktor), New Rectangle(.MainType * ZoomStufe + .MainType + 1, .SubType * ZoomStufe + .SubType + 1, ZoomStufe, ZoomStufe), GraphicsUnit.Pixel)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Fields 0 and 1 are the plan position. In full mode, fields 3 and 4 are type and subtype,
    ''' field 5 (optional) replaces the text, and field 6 (optional) is Beleg, which falls back to 0
    ''' when missing. With BelegOnly, only field 2 is read, as Beleg.
    ''' </summary>
    Private Sub AktualSymbol(ByVal NewInfo As String, Optional ByVal BelegOnly As Boolean = False)
        Dim MainTyp, SubTyp As Integer
        Dim NeuText As String
        Dim NeuBeleg As Integer
        Dim XPan, YPan, X, Y As Integer

        ' With Resume Next, a missing field or an out-of-range Plan index skips the failing
        ' statement instead of throwing, so the affected variables keep their earlier values.
        On Error Resume Next
        Dim SymbolDaten() As String = NewInfo.Split(CChar(";"))

        XPan = CInt(Val(SymbolDaten(0))) : YPan = CInt(Val(SymbolDaten(1)))
        With Plan(XPan, YPan)

            If Not BelegOnly Then
                MainTyp = CInt(Val(SymbolDaten(3)))
                SubTyp = CInt(Val(SymbolDaten(4)))
                If UBound(SymbolDaten) >= 5 Then NeuText = SymbolDaten(5) Else NeuText = .Text
                If UBound(SymbolDaten) >= 6 Then NeuBeleg = CInt(Val(SymbolDaten(6))) Else NeuBeleg = 0
            Else
                MainTyp = .MainType
                SubTyp = .SubType
                NeuText = .Text
                NeuBeleg = CInt(Val(SymbolDaten(2)))
                ' Types 3001 and 3002 cover three cells, so the new Beleg is also written to the
                ' two cells to the right or below.
                If MainTyp = 3001 Then
                    Plan(XPan + 1, YPan).Beleg = NeuBeleg
                    Plan(XPan + 2, YPan).Beleg = NeuBeleg
                ElseIf MainTyp = 3002 Then
                    Plan(XPan, YPan + 1).Beleg = NeuBeleg
                    Plan(XPan, YPan + 2).Beleg = NeuBeleg
                End If
            End If
            ' The cell is stored and redrawn only when some value differs, so a repeated message
            ' does nothing.
            If MainTyp <> .MainType Or _
               SubTyp <> .SubType Or _
               NeuText <> .Text Or _
               NeuBeleg <> .Beleg Then

                .MainType = MainTyp
                .SubType = SubTyp
                .Text = NeuText
                .Beleg = NeuBeleg

                ' The screen cell is the plan position minus the scrollbar offsets. The upper test
                ' uses <=, so a partly visible edge cell is also drawn; for example, width 240 and
                ' ZoomFaktor 20 allow X from 0 to 12.
                X = XPan - HScrollBar1.Value
                Y = YPan - VScrollBar1.Value
                If X >= 0 And X <= tabKeyB.Width / ZoomFaktor Then
                    If Y >= 0 And Y <= tabKeyB.Height / ZoomFaktor Then
                        ' The drawing goes straight into the bitmap held by picKeyB, and Using
                        ' disposes the Graphics afterwards.
                        Using G As Graphics = Graphics.FromImage(picKeyB.Image)
                            AktualSymbol2(X, Y, XPan, YPan, G)
                        End Using
                    End If
                End If
            End If

        End With

    End Sub

End Class
