Imports LordaNia.ContactIFConstants
Imports System.Drawing.Drawing2D
Imports System.Data
Imports System.IO
Imports System.IO.Ports
Imports System.Convert
Imports System.Runtime.InteropServices
Imports System.Exception
Imports System.Text


Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Polls the TCP connection on each timer tick, splits the received text into bracketed
    ''' messages of the form "[KeyWord Aktion Daten]" and handles each one according to its action.
    ''' Text that does not yet form a complete message is carried over in Nachricht to the next
    ''' tick. Screen updates that several messages could trigger (feedback display, accessory list,
    ''' locomotive list) are only flagged inside the loop and carried out once after it.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' While updateProgress is set, the bar advances one step per tick and wraps back to
        ' Minimum at Maximum, so it keeps moving even when no data arrives.
        If updateProgress Then
            If ProgressBar1.Value < ProgressBar1.Maximum Then
                ProgressBar1.Value += 1
            Else
                ProgressBar1.Value = ProgressBar1.Minimum
            End If
        End If

        ' VB array bounds are inclusive, so this buffer holds ReceiveBufferSize + 1 bytes. The
        ' read below fills at most ReceiveBufferSize of them.
        Dim ReadStream() As Byte = _
            New Byte( _
                myTcpClient.ReceiveBufferSize) {}

        ' These flags collect work from all messages of one read. That work is done once after the
        ' loop, so a burst of feedback or list messages causes one redraw instead of one per
        ' message.
        Dim RMKChanged As Boolean = False
        Dim NewList As Boolean = False
        Dim LokListUpdate As Boolean = False
        Dim AktPos As Integer
        Dim Pos2 As Integer
        Dim SpacePos As Integer
        Dim SpacePos2 As Integer
        Dim KeyWord As String
        Dim Aktion As String
        Dim NDaten() As String
        Dim Daten As String
        Dim Eintrag As String
        ' Starts from the unparsed remainder of earlier ticks, so a message split across two reads
        ' is joined again.
        Dim MyMessage As String = Nachricht
        Dim StreamName As String
        Dim RDataLength As Integer

        ' While BlockStandBy is set, SystemIdleTimerReset is called on every tick.
        If BlockStandBy = True Then
            SystemIdleTimerReset()
        End If

        ' The loop body normally runs once per tick. It exits after one read, returns through Exit
        ' Sub after an error, or stops when no data is waiting. Only an incomplete Stream message
        ' jumps back through Continue Do to read more.
        Do
            If Not networkStream.DataAvailable Then
                Exit Do
            End If

            Try

                If networkStream.CanRead Then

                    Dim numberOfBytesRead As Integer = _
                        networkStream.Read(ReadStream, 0, _
                        myTcpClient.ReceiveBufferSize)

                    ' The new bytes are decoded as UTF-8 and appended to the carried-over text.
                    MyMessage = _
                        Nachricht & Encoding.UTF8.GetString(ReadStream, _
                        0, numberOfBytesRead)

                    ' Each pass handles the first complete message in MyMessage and cuts it off at
                    ' the end of the pass. The loop stops when no complete message is left.
                    While True
                        AktPos = InStr(MyMessage, "[", CompareMethod.Binary)
                        If AktPos > 0 Then
                            ' The closing bracket is searched from just after the opening one.
                            ' Base64 data contains no square brackets, so for a Stream message
                            ' that has fully arrived this finds its real end.
                            Pos2 = InStr(AktPos + 1, MyMessage, "]", CompareMethod.Text)
                            If Pos2 > 0 Then
                                Eintrag = Mid(MyMessage, AktPos, Pos2 - AktPos + 1)
                                ' Splits the entry into keyword, action and data at its first two
                                ' spaces. For example, "[Reply MaLock]" gives KeyWord "Reply",
                                ' Aktion "MaLock" and an empty Daten, while "[Event RemoveTask
                                ' 12]" gives Daten "12". An entry with no space at all, such as
                                ' "[Go]", matches no branch and is only removed from the buffer.
                                SpacePos = InStr(1, Eintrag, " ", CompareMethod.Binary)
                                If SpacePos > 0 Then
                                    KeyWord = Mid(Eintrag, 2, SpacePos - 2)
                                    SpacePos2 = InStr(SpacePos + 1, Eintrag, " ", CompareMethod.Binary)
                                    If SpacePos2 > 0 Then
                                        Aktion = Mid(Eintrag, SpacePos + 1, SpacePos2 - SpacePos - 1)
                                        ' Daten is everything after the second space up to, but
                                        ' not including, the closing bracket, so it may itself
                                        ' contain spaces.
                                        Daten = Mid(Eintrag, SpacePos2 + 1, Len(Eintrag) - SpacePos2 - 1)
                                    Else
                                        Aktion = Mid(Eintrag, SpacePos + 1, Len(Eintrag) - SpacePos - 1)
                                        Daten = ""
                                    End If

                                    ' The branches are tested in order and the first match wins.
                                    ' Several later branches test only Aktion, so they react to
                                    ' that action under any keyword.
                                    If KeyWord = "Reply" And Aktion = "Stream" Then
                                        'Reply Stream nur Bildschirmchen
                                        Dim RDaten As String
                                        Dim SemiPos As Integer
                                        Dim SemiPos2 As Integer
                                        RDaten = Daten
                                        SemiPos = InStr(1, RDaten, ";", CompareMethod.Text)
                                        ' Stream data has the layout length;name;base64, where
                                        ' length counts the Base64 characters.
                                        RDataLength = Val(Mid(RDaten, 1, SemiPos - 1))
                                        SemiPos2 = InStr(SemiPos + 1, RDaten, ";", CompareMethod.Text)

                                        ' If fewer characters than the declared length follow the
                                        ' second semicolon, the whole buffer is saved in Nachricht
                                        ' and the loop goes back to read more before anything is
                                        ' parsed. For example, "8;N;abcd" has 4 characters after
                                        ' the second semicolon, fewer than 8, so the client waits
                                        ' for more data.
                                        If Len(RDaten) - SemiPos2 < RDataLength Then
                                            Nachricht = MyMessage
                                            Continue Do
                                        End If

                                        StreamName = Mid(RDaten, SemiPos + 1, SemiPos2 - SemiPos - 1)
                                        ' Pos2 is recomputed from the declared length. For
                                        ' example, "[Reply Stream 4;N;abcd]" starting at position
                                        ' 1 gives 1 + 14 + 1 + 1 + 1 + 1 + 4 = 23, the position of
                                        ' "]". The cut at the end of the pass then resumes right
                                        ' after that bracket.
                                        Pos2 = AktPos + Len("[Reply Stream ") + Len(Mid(RDaten, 1, SemiPos - 1)) + 1 + Len(StreamName) + 1 + RDataLength
                                        RDaten = Mid(RDaten, SemiPos2 + 1, RDataLength)
                                        ' A malformed Base64 string throws here and is handled by
                                        ' the Catch at the end of the read.
                                        Dim BinDaten() As Byte = Convert.FromBase64String(RDaten)
                                        If StreamName = "FuncIcons" Then

                                            Dim FuncMStream As New MemoryStream(BinDaten)
                                            Dim FuncBmp As New Bitmap(FuncMStream)

                                            If Not picSymbole.Image Is Nothing Then
                                                'disposing the current image before it is replaced
                                                picSymbole.Image.Dispose()
                                                picSymbole.Image = Nothing
                                                GC.Collect()
                                            End If

                                            ' The colour of the pixel at (3, 2) is used as a key
                                            ' colour. Every pixel of that colour in the top 19
                                            ' rows (0 to 18) is repainted dark grey before the
                                            ' bitmap is shown. The bitmap must therefore be at
                                            ' least 19 pixels high.
                                            Dim selColor As Color = FuncBmp.GetPixel(3, 2)
                                            Dim newSelColor As Color = Color.FromArgb(64, 64, 64)

                                            For i3 As Integer = 0 To 18
                                                For i2 As Integer = 0 To FuncBmp.Width - 1
                                                    If FuncBmp.GetPixel(i2, i3) = selColor Then
                                                        FuncBmp.SetPixel(i2, i3, newSelColor)
                                                    End If
                                                Next
                                            Next
                                            picSymbole.Image = FuncBmp
                                        ElseIf StreamName.StartsWith("ZugDirSel") Then
                                            Dim DataMStream As New MemoryStream(BinDaten)
                                            Dim ImgValue As New Bitmap(DataMStream)
                                            Dim NDirSelect() As String
                                            ' The dialog settings follow the stream name after "#"
                                            ' separators. Index 0 is the name itself and indices 1
                                            ' to 7 are read below, so a name with fewer than eight
                                            ' parts opens no dialog.
                                            NDirSelect = Split(StreamName, "#")
                                            If UBound(NDirSelect) >= 7 Then
                                                Dim nZugDirSelDlg As New frmZugDirSel
                                                'Dispose alter bild, da es speicherplatz belegt
                                                If Not nZugDirSelDlg.picLok.Image Is Nothing Then
                                                    nZugDirSelDlg.picLok.Image.Dispose()
                                                    nZugDirSelDlg.picLok.Image = Nothing
                                                    GC.Collect()
                                                End If

                                                nZugDirSelDlg.picLok.Image = ImgValue
                                                ' Field 1 sets SelectY. Fields 2 to 6 are read as
                                                ' numbers for the two directions, the pan position
                                                ' and the locomotive ID.
                                                nZugDirSelDlg.SelectY = (Val(NDirSelect(1) <> 0) <> 0)
                                                nZugDirSelDlg.Dir1 = Val(NDirSelect(2))
                                                nZugDirSelDlg.Dir2 = Val(NDirSelect(3))
                                                nZugDirSelDlg.XPan = Val(NDirSelect(4))
                                                nZugDirSelDlg.YPan = Val(NDirSelect(5))
                                                nZugDirSelDlg.LokID = Val(NDirSelect(6))
                                                nZugDirSelDlg.lblVorhanden.Visible = (Val(NDirSelect(7) <> 0) <> 0)
                                                ' The dialog is modal, so parsing of further
                                                ' messages waits until it is closed. It is disposed
                                                ' right after.
                                                nZugDirSelDlg.ShowDialog()
                                                nZugDirSelDlg.Dispose()
                                            End If
                                        ElseIf StreamName.StartsWith("GbSymbols") And PlanEnabled = True Then
                                            'Update Progress bar 
                                            If ProgressBar1.Maximum >= ProgressBar1.Value + BinDaten.Length Then
                                                ' Each chunk adds its decoded byte count, clamped so
                                                ' that Value never passes Maximum.
                                                ' GbSymbolsTotalLength sets Maximum to the total
                                                ' size.
                                                ProgressBar1.Value += BinDaten.Length
                                            Else
                                                ProgressBar1.Value = ProgressBar1.Maximum
                                            End If
                                            ' The symbol download runs as a handshake. The Start
                                            ' chunk creates or truncates gbsymbol.bmp, and each
                                            ' Next chunk is appended to it. After every chunk the
                                            ' next one is requested with GbSymbolsNext, until the
                                            ' server answers GbSymbolsEnd.
                                            If StreamName = "GbSymbolsStart" Then
                                                Dim outfile As New FileStream(path + "\gbsymbol.bmp", FileMode.Create)
                                                Using writer As New BinaryWriter(outfile)
                                                    writer.Write(BinDaten)
                                                    writer.Close()
                                                End Using
                                                outfile.Close()
                                                Send("[Command GbSymbolsNext]")
                                            ElseIf StreamName = "GbSymbolsNext" Then
                                                Dim outfile As New FileStream(path + "\gbsymbol.bmp", FileMode.Append)
                                                Using writer As New BinaryWriter(outfile)
                                                    writer.Write(BinDaten)
                                                    writer.Close()
                                                End Using
                                                outfile.Close()
                                                Send("[Command GbSymbolsNext]")
                                            End If
                                        End If
                                    ElseIf KeyWord = "Reply" And Aktion = "GbSymbolsEnd" And PlanEnabled = True Then
                                        ' The old symbol bitmap is disposed before the file is
                                        ' opened again.
                                        If Not GbSymbole Is Nothing Then
                                            'disposing the current image to get rid of GbSymbole.Image is locking the file
                                            GbSymbole.Dispose()
                                            ' should remove the lock from bmp on tmp dir, otherwieise the bitmaps cannot be deleted automatically 
                                            GC.Collect()
                                        End If
                                        ' Loads the assembled file as the symbol bitmap, then
                                        ' calls GetMaListe.
                                        GbSymbole = New Bitmap(System.IO.Path.Combine(path, "gbsymbol.bmp"))
                                        GetMaListe()
                                    ElseIf KeyWord = "Reply" And Aktion = "GbSymbolsTotalLength" And PlanEnabled = True Then
                                        ' Sets the progress bar's Maximum to the total byte count
                                        ' of the symbol download, which the Stream chunks then
                                        ' count towards.
                                        ProgressBar1.Maximum = Val(Daten)
                                    ElseIf KeyWord = "Reply" And Aktion = "GPlanStart" And PlanEnabled = True Then

                                        ' GPlanStart data is columns;rows. The array bounds are
                                        ' inclusive, so for example 30;20 creates 31 by 21 cells,
                                        ' with indices 0 to 30 and 0 to 20.
                                        NDaten = Daten.Split(";")
                                        Plan = New tPlan(Val(NDaten(0)), Val(NDaten(1))) {}
                                        PlanSpalten = Val(NDaten(0))
                                        PlanZeilen = Val(NDaten(1))
                                        setScrollBarPlan()

                                        ' Every cell is created here with MainType 23 and SubType
                                        ' 15. Cells that no following GPlanPart message mentions
                                        ' therefore still hold an object with a defined type.
                                        For X As Integer = 0 To PlanSpalten
                                            For Y As Integer = 0 To PlanZeilen
                                                If Plan(X, Y) Is Nothing Then
                                                    Plan(X, Y) = New tPlan
                                                End If
                                                With Plan(X, Y)
                                                    .MainType = 23
                                                    .SubType = 15
                                                End With
                                            Next
                                        Next
                                    ElseIf KeyWord = "Reply" And Aktion = "GPlanPart" And PlanEnabled = True Then
                                        ' GPlanPart carries cells separated by "|". Each cell is
                                        ' x;y;Kenn;MainType, optionally followed by SubType, Text
                                        ' and Beleg.
                                        If Trim(Daten) <> "" Then

                                            NDaten = Daten.Split("|")
                                            For X As Integer = 0 To UBound(NDaten)
                                                Dim PlanDaten() As String
                                                PlanDaten = NDaten(X).Split(";")
                                                ' Entries with fewer than four fields are skipped.
                                                If UBound(PlanDaten) >= 3 Then
                                                    Try
                                                        ' Coordinates outside the plan make this lookup
                                                        ' throw, and the empty Catch skips just that entry.
                                                        With Plan(Val(PlanDaten(0)), Val(PlanDaten(1)))
                                                            .Kenn = PlanDaten(2)
                                                            .MainType = Val(PlanDaten(3))
                                                            ' A missing SubType or Beleg becomes 0, but a
                                                            ' missing Text leaves the cell's previous text
                                                            ' unchanged.
                                                            If UBound(PlanDaten) >= 4 Then .SubType = Val(PlanDaten(4)) Else .SubType = 0
                                                            If UBound(PlanDaten) >= 5 Then
                                                                .Text = PlanDaten(5)
                                                            End If
                                                            If UBound(PlanDaten) >= 6 Then
                                                                .Beleg = Val(PlanDaten(6))
                                                            Else
                                                                .Beleg = 0
                                                            End If
                                                        End With
                                                    Catch ex As Exception

                                                    End Try

                                                End If
                                            Next
                                        End If
                                        ' The next part is requested even when this one was empty,
                                        ' so the transfer continues until GPlanEnd.
                                        Send("[Command GbPlanNext]")
                                    ElseIf KeyWord = "Reply" And Aktion = "GPlanEnd" And PlanEnabled = True Then
                                        ' The four old bounds are set to -1 before RefreshKeyB
                                        ' because the plan has been replaced. The progress window
                                        ' is then closed.
                                        oldXmin = -1
                                        oldXmax = -1
                                        oldYmin = -1
                                        oldYmax = -1
                                        RefreshKeyB()
                                        HideProgressWindow()
                                    ElseIf KeyWord = "Event" And Aktion = "GPlanUpdate" And PlanEnabled = True Then
                                        ' Both update events carry "|"-separated cell records that
                                        ' are passed one by one to AktualSymbol. GPlanUpdate
                                        ' passes False and ZnUpdate passes True. Blank records are
                                        ' skipped, and the picture is invalidated once for the
                                        ' whole batch.
                                        NDaten = Daten.Split("|")
                                        For X As Integer = 0 To UBound(NDaten)
                                            If Trim(NDaten(X)) <> "" Then
                                                AktualSymbol(NDaten(X), False)
                                            End If
                                        Next
                                        picKeyB.Invalidate()
                                    ElseIf KeyWord = "Event" And Aktion = "ZnUpdate" And PlanEnabled = True Then
                                        NDaten = Daten.Split("|")
                                        For X As Integer = 0 To UBound(NDaten)
                                            If Trim(NDaten(X)) <> "" Then
                                                AktualSymbol(NDaten(X), True)
                                            End If
                                        Next
                                        picKeyB.Invalidate()
                                    ElseIf KeyWord = "Reply" And Aktion = "LokInfo" And Not LokListe Is Nothing Then
                                        Dim LokSpeed As Integer
                                        ' In LokInfo data, field 0 is the locomotive ID. Fields 1
                                        ' to 58 hold 29 pairs of forward and backward measuring
                                        ' points, divided by 1000 here, and the icon indices
                                        ' follow.
                                        NDaten = Daten.Split(";")
                                        For i2 As Integer = 0 To UBound(LokListe)
                                            If LokListe(i2).ID = Val(NDaten(0)) Then
                                                ' Point i3 reads fields 2 × i3 + 1 and 2 × i3 + 2.
                                                ' For example, point 28 uses fields 57 and 58.
                                                For i3 As Integer = 0 To 28
                                                    LokListe(i2).MessPoints_Forward(i3) = CSng(NDaten(i3 * 2 + 1)) / 1000
                                                    LokListe(i2).MessPoints_Backward(i3) = CSng(NDaten(i3 * 2 + 2)) / 1000
                                                Next
                                                'Read ICON Positions for Functions 
                                                For i3 As Integer = 0 To 16
                                                    'NLok ICON Functions
                                                    LokListe(i2).IconIndex(i3) = Val(NDaten(59 + i3))
                                                    ' Functions 0 to 16 take their icons from fields 59
                                                    ' to 75 and their FD icons from fields 76 to 92.
                                                    LokListe(i2).FDIconIndex(i3) = Val(NDaten(59 + i3 + 17))
                                                Next
                                                ' Functions 17 to 28 take their icons from fields 93
                                                ' to 104 and their FD icons from fields 105 to 116.
                                                ' These are read only when the reply has at least
                                                ' 117 fields; a shorter reply sets them to 0.
                                                If UBound(NDaten) >= 116 Then
                                                    For i3 As Integer = 17 To 28
                                                        'NLok ICON Functions
                                                        LokListe(i2).IconIndex(i3) = Val(NDaten(59 + i3 + 17))
                                                        LokListe(i2).FDIconIndex(i3) = Val(NDaten(59 + i3 + 17 + 12))
                                                    Next
                                                Else
                                                    For i3 As Integer = 17 To 28
                                                        'NLok ICON Functions
                                                        LokListe(i2).IconIndex(i3) = 0
                                                        LokListe(i2).FDIconIndex(i3) = 0
                                                    Next
                                                End If
                                            End If
                                            ' This block runs for the entry of the locomotive
                                            ' selected in cmbLoks whenever the loop reaches it. It
                                            ' rebuilds the function button mapping and the tacho
                                            ' scale from that entry's stored data.
                                            If LokListe(i2).ID = CType(cmbLoks.SelectedItem, ListElement).ID Then
                                                ' The tags of all 34 buttons are reset to "-1".
                                                ' Button 0 then gets "0" and button 33 gets "100",
                                                ' and buttons 1 to 32 are filled in order below.
                                                For i3 As Integer = 0 To 33
                                                    FunktionsSchalter(i3).Tag = "-1"
                                                Next
                                                AktPos = 1
                                                FunktionsSchalter(0).Tag = "0"
                                                FunktionsSchalter(33).Tag = "100"
                                                ' Functions 1 to 28 that have an icon come first,
                                                ' tagged with their number. FD functions follow,
                                                ' tagged with their number + 100, until 32 buttons
                                                ' are used. For example, icons on functions 1, 2 and
                                                ' 5 and on FD function 3 give buttons 1 to 4 the
                                                ' tags "1", "2", "5" and "103".
                                                For xx As Integer = 1 To 28
                                                    If AktPos <= 32 Then
                                                        'New Value not Null, than store index in fkTastButtons
                                                        If LokListe(i2).IconIndex(xx) > 0 Then
                                                            FunktionsSchalter(AktPos).Tag = Format(xx, "")
                                                            AktPos += 1
                                                        End If
                                                    End If
                                                Next
                                                For xx As Integer = 1 To 28
                                                    If AktPos <= 32 Then
                                                        'New Value not Null, than store index in fkTastButtons
                                                        If LokListe(i2).FDIconIndex(xx) > 0 Then
                                                            'FD Functions have index 100 biger
                                                            FunktionsSchalter(AktPos).Tag = Format(xx + 100, "")
                                                            AktPos += 1
                                                        End If
                                                    End If
                                                Next
                                                'Set Tacho Scale
                                                LokSpeed = IIf(LokListe(i2).MessPoints_Forward(28) > LokListe(i2).MessPoints_Backward(28), LokListe(i2).MessPoints_Forward(28), LokListe(i2).MessPoints_Backward(28))
                                                ' The tacho top is the larger of the two speeds at
                                                ' the highest measuring point, raised to the next
                                                ' multiple of 20 above it. For example, 87 gives 87
                                                ' \ 20 = 4 and a top of 100, with marks at 25, 50
                                                ' and 75. A speed of exactly 100 gives a top of 120.
                                                LokSpeed = LokSpeed \ 20
                                                AktPos = (LokSpeed + 1) * 20
                                                Tacho_4_4 = AktPos
                                                Tacho_2_4 = AktPos \ 2
                                                Tacho_1_4 = AktPos \ 4
                                                Tacho_3_4 = Tacho_1_4 + Tacho_2_4
                                                picTacho.Refresh()
                                            End If
                                        Next
                                        ' Restores the default cursor once the locomotive info has
                                        ' been applied.
                                        Cursor.Current = System.Windows.Forms.Cursors.Default
                                    ElseIf Aktion = "LokState" Then
                                        ' LokState data is ID;direction;target speed;actual
                                        ' speed;km/h text, followed by function states from field
                                        ' 5 on. The display changes only when the ID belongs to
                                        ' the locomotive selected in cmbLoks.
                                        NDaten = Daten.Split(";")
                                        If Not LokListe Is Nothing Then
                                            For i2 As Integer = 0 To UBound(LokListe)
                                                If LokListe(i2).ID = Val(NDaten(0)) Then
                                                    ' "f" and "r" set the stored direction; any other
                                                    ' value leaves it as it is.
                                                    If NDaten(1) = "f" Then
                                                        If LokListe(i2).ID = CType(cmbLoks.SelectedItem, ListElement).ID Then
                                                            PicRichtung.Image = PicVor.Image
                                                        End If
                                                        LokListe(i2).LokRichtung = True
                                                    ElseIf NDaten(1) = "r" Then
                                                        If LokListe(i2).ID = CType(cmbLoks.SelectedItem, ListElement).ID Then
                                                            PicRichtung.Image = picRueck.Image
                                                        End If
                                                        LokListe(i2).LokRichtung = False
                                                    End If
                                                    If LokListe(i2).ID = CType(cmbLoks.SelectedItem, ListElement).ID Then
                                                        ' Speed values outside 0 to 1000 are ignored. The
                                                        ' target value is taken over only when
                                                        ' SpeedDifference returns true for it.
                                                        If Val(NDaten(2)) >= 0 And Val(NDaten(2)) <= 1000 Then
                                                            AktPos = CInt(Val(NDaten(2)))
                                                            If SpeedDifference(AktPos, CType(cmbLoks.SelectedItem, ListElement)) Then
                                                                SollG = AktPos
                                                                TrackSpeed = AktPos
                                                                HIndicatorSoll.Refresh()
                                                            End If
                                                        End If
                                                        If Val(NDaten(3)) >= 0 And Val(NDaten(3)) <= 1000 Then
                                                            IstG = CInt(Val(NDaten(3)))
                                                            HIndicatorIst.Refresh()
                                                        End If
                                                        SetTacho(SollG, IstG)
                                                        lblKMH.Text = NDaten(4)
                                                        ' A speed text of "0" is shown as "1" while the
                                                        ' target speed is above zero.
                                                        If lblKMH.Text = "0" And SollG > 0 Then
                                                            lblKMH.Text = "1"
                                                        End If
                                                    End If

                                                    ' Fields 5 to 33 map to functions 0 to 28, and
                                                    ' fields the message lacks are left alone. For the
                                                    ' selected locomotive, an icon is redrawn only when
                                                    ' its state actually changed.
                                                    For i3 As Integer = 5 To 34 - 1
                                                        If i3 <= NDaten.GetUpperBound(0) Then
                                                            If LokListe(i2).ID = CType(cmbLoks.SelectedItem, ListElement).ID And LokListe(i2).LokFunktionen(i3 - 5) <> NDaten(i3) Then
                                                                LokListe(i2).LokFunktionen(i3 - 5) = NDaten(i3)
                                                                SetFunktionIcon(LokListe(i2), (i3 - 5))
                                                            Else
                                                                LokListe(i2).LokFunktionen(i3 - 5) = NDaten(i3)
                                                            End If
                                                        End If
                                                    Next
                                                    If LokListe(i2).ID = CType(cmbLoks.SelectedItem, ListElement).ID Then
                                                        picBackGround.Refresh()
                                                    End If
                                                End If
                                            Next
                                        End If
                                    ElseIf KeyWord = "Event" And Aktion = "MaCmd" And PlanEnabled = False Then
                                        ' MaCmd data holds "|"-separated records of the form
                                        ' x;y;state. Records with fewer than three fields are
                                        ' skipped.
                                        NDaten = Daten.Split("|")
                                        For i3 As Integer = 0 To UBound(NDaten)
                                            Dim CmdDat() As String
                                            CmdDat = NDaten(i3).Split(";")
                                            If UBound(CmdDat) >= 2 Then
                                                Dim XMa As Integer
                                                Dim YMa As Integer

                                                XMa = Val(CmdDat(0))
                                                YMa = Val(CmdDat(1))
                                                ' Both lists are searched from index 1, so slot 0 is
                                                ' never matched. Only the first entry at the given
                                                ' coordinates is updated, and nothing happens when
                                                ' it already has that state.
                                                For i2 As Integer = 1 To UBound(MaListAktuell)
                                                    If MaListAktuell(i2).x = XMa AndAlso MaListAktuell(i2).y = YMa Then
                                                        If MaListAktuell(i2).StAkt = Val(CmdDat(2)) Then
                                                            Exit For
                                                        End If
                                                        MaListAktuell(i2).StAkt = Val(CmdDat(2))
                                                        ' Only keys on the visible page are redrawn here.
                                                        If CBool(CheckMaVisible(i2)) Then
                                                            ReDrawMaSchalt(i2)
                                                        End If
                                                        Exit For
                                                    End If
                                                Next i2
                                                ' The full list receives the same state without a
                                                ' redraw, so it stays in step with the current list.
                                                For i2 As Integer = 1 To UBound(MAList)
                                                    If MAList(i2).x = XMa AndAlso MAList(i2).y = YMa Then
                                                        If MAList(i2).StAkt = Val(CmdDat(2)) Then
                                                            Exit For
                                                        End If
                                                        MAList(i2).StAkt = Val(CmdDat(2))
                                                        Exit For
                                                    End If
                                                Next i2
                                            End If
                                        Next i3
                                    ElseIf Aktion = "FDState" Then
                                        ' FDState data is ID;direction, followed by FD function
                                        ' states in fields 2 to 30, which are stored as FD
                                        ' functions 0 to 28.
                                        NDaten = Daten.Split(";")
                                        If Not LokListe Is Nothing Then
                                            For i2 As Integer = 0 To UBound(LokListe)
                                                If LokListe(i2).ID = Val(NDaten(0)) Then
                                                    If NDaten(1) = "f" Then
                                                        LokListe(i2).FDRichtung = True
                                                    ElseIf NDaten(1) = "r" Then
                                                        LokListe(i2).FDRichtung = False

                                                    End If

                                                    For i3 As Integer = 2 To 30
                                                        If i3 <= NDaten.GetUpperBound(0) Then
                                                            LokListe(i2).FDFunktionen(i3 - 2) = NDaten(i3)
                                                            If LokListe(i2).ID = CType(cmbLoks.SelectedItem, ListElement).ID Then
                                                                ' For the selected locomotive, each received FD
                                                                ' function is redrawn through its +100 index,
                                                                ' whether or not its state changed.
                                                                SetFunktionIcon(LokListe(i2), (i3 - 2) + 100)
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        End If
                                    ElseIf Aktion = "AutomatikState" Then
                                        ' A value of 0 greys out the automatic menu item, 1 offers
                                        ' start and 2 offers stop. Any other value leaves the item
                                        ' as it was.
                                        AutomatikState = Val(Daten)
                                        If AutomatikState = 0 Then
                                            mnuAutomatic.Enabled = False
                                            mnuAutomatic.Text = GetLocalizedString("Automatik", "Automatic")
                                        ElseIf AutomatikState = 1 Then
                                            mnuAutomatic.Enabled = True
                                            mnuAutomatic.Text = GetLocalizedString("Start Automatik", "Start automatic")
                                        ElseIf AutomatikState = 2 Then
                                            mnuAutomatic.Enabled = True
                                            mnuAutomatic.Text = GetLocalizedString("Stop Automatik", "Stop automatic")
                                        End If
                                    ElseIf Aktion = "Go" Then
                                        SysStatus = True
                                        panelTab.Refresh()
                                    ElseIf Aktion = "Disconnect" Then
                                        ' Shows the notice, closes the form and returns at once,
                                        ' so the rest of the buffer and the deferred updates after
                                        ' the loop are skipped.
                                        MsgBox(GetLocalizedString("Verbindung wurde von der Gegenseite beendet!", "Connection terminated by server!"), MsgBoxStyle.Critical, Text)
                                        Me.Close()
                                        Exit Sub
                                    ElseIf KeyWord = "Reply" And Aktion = "MaLock" Then
                                        MsgBox(GetLocalizedString("Magnetartikel innerhalb aktiver Fahrstraße !", "Solenoid device within active route"), MsgBoxStyle.Critical, GetLocalizedString("Stellen verboten!", "Switching prohibited!"))
                                    ElseIf KeyWord = "Reply" And Aktion = "NoRouteList" Then
                                        MsgBox(GetLocalizedString("Keine Fahrstraße oder Zugfahrt gefunden!", "No Route or Tour found!"), MsgBoxStyle.Critical, GetLocalizedString("Fahrstraßen/Zugfahrt Auswahl", "Route/tour selection"))
                                    ElseIf KeyWord = "Event" And Aktion = "Message" Then
                                        Dim nTyp As Double
                                        Dim nValue() As String
                                        Dim MsgButton As MsgBoxStyle
                                        Dim nResponse As MsgBoxResult
                                        ' Message data is id;text;type. Type 1 shows OK, 2 shows
                                        ' Yes/No and 3 shows Yes/No/Cancel. Any other type leaves
                                        ' MsgButton at its default, OkOnly.
                                        nValue = Daten.Split(";")
                                        nTyp = Val(nValue(2))
                                        If nTyp = 1 Then
                                            MsgButton = MsgBoxStyle.OkOnly
                                        ElseIf nTyp = 2 Then
                                            MsgButton = MsgBoxStyle.YesNo
                                        ElseIf nTyp = 3 Then
                                            MsgButton = MsgBoxStyle.YesNoCancel
                                        End If
                                        nResponse = MsgBox(nValue(1), MsgButton)

                                        ' The answer is sent back with the message id, as 1 for OK
                                        ' or Yes, 2 for No and 3 for Cancel.
                                        Select Case nResponse
                                            Case MsgBoxResult.Ok, MsgBoxResult.Yes
                                                Send("[Command MessageDone " & nValue(0) & ";1]")
                                            Case MsgBoxResult.No
                                                Send("[Command MessageDone " & nValue(0) & ";2]")
                                            Case MsgBoxResult.Cancel
                                                Send("[Command MessageDone " & nValue(0) & ";3]")
                                        End Select

                                    ElseIf KeyWord = "Reply" And Aktion = "SetZugNrUsed" Then
                                        Dim nValue() As String
                                        ' The question defaults to No. On Yes, the three returned
                                        ' fields are sent back with SetZugNr and the force flag.
                                        If MsgBox(GetLocalizedString("Zug bereits vorhanden! Trotzdem übertragen?", "Train already used! Transfer anyway?"), vbYesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Question, GetLocalizedString("Achtung", "Caution")) = MsgBoxResult.Yes Then
                                            nValue = Daten.Split(";")
                                            Send("[Command SetZugNr " & nValue(0) & ";" & nValue(1) & ";" & nValue(2) & ";force]")

                                        End If
                                    ElseIf Aktion = "Stop" Then
                                        SysStatus = False
                                        panelTab.Refresh()
                                    ElseIf KeyWord = "Event" And Aktion = "RMKState" Then
                                        'Rückmelder Statusänderung eingetreten
                                        Dim nValue() As String
                                        ' RMKState data is module;real bits;WDP bits, with both
                                        ' bit masks in hex. Only modules of the page on display
                                        ' are stored. For example, with StartModul 3 and Modulzahl
                                        ' 8, module 5 goes to index 2 and "FF" becomes 255, while
                                        ' module 11 is ignored.
                                        nValue = Daten.Split(";")
                                        If nValue.Length = 3 Then
                                            If Val(nValue(0)) >= StartModul And Val(nValue(0)) < StartModul + Modulzahl Then
                                                RMKReal(Val(nValue(0)) - StartModul) = CInt(Val("&H" & nValue(1)))
                                                RMKWDP(Val(nValue(0)) - StartModul) = CInt(Val("&H" & nValue(2)))
                                                RMKChanged = True
                                            End If
                                        End If
                                    ElseIf KeyWord = "Reply" And Aktion = "Connect" Then
                                        ' After connecting, the client identifies itself with its
                                        ' OS, version and device ID, then requests function icons,
                                        ' system status, automatic state and tasks.
                                        ToolStripStatusLabel1.Text = "Connected to: " & Daten & " at " & ServerName
                                        Send("[Info OS WindowsMobile]")
                                        Dim MyAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
                                        Send("[Info Version " & MyAssembly.GetName().Version.ToString() & "]")
                                        Send("[Info DeviceID " & myGUID & "]")
                                        Send("[Command FuncIcons]")
                                        Send("[Command SysStatus]")
                                        ' AutomatikState is reset to 0 before it is requested, so
                                        ' the menu then follows only the server's answer.
                                        AutomatikState = 0
                                        Send("[Command AutomatikState]")
                                        Send("[Command TaskEnable]")
                                    ElseIf KeyWord = "Event" And Aktion = "NewTask" Then
                                        Dim nValue() As String
                                        nValue = Daten.Split(";")
                                        ' NewTask data is id;text;text, all passed to AddTask.
                                        AddTask(Val(nValue(0)), nValue(1), nValue(2))
                                        panelTab.Refresh()
                                    ElseIf KeyWord = "Event" And Aktion = "RemoveTask" Then
                                        RemoveTask(CLng(Val(Daten)))
                                        panelTab.Refresh()
                                    ElseIf KeyWord = "Event" And Aktion = "RemoveAllTasks" Then
                                        lstTask.Items.Clear()
                                        panelTab.Refresh()
                                    ElseIf KeyWord = "Reply" And Aktion = "MaClear" And PlanEnabled = False Then
                                        ' Leaves one empty slot at index 0. MaList entries are
                                        ' appended from index 1, which is where the search loops
                                        ' start.
                                        ReDim MAList(0)
                                        NewList = True
                                    ElseIf KeyWord = "Reply" And Aktion = "MaList" And PlanEnabled = False Then
                                        If Trim(Daten) <> "" Then

                                            NDaten = Daten.Split("|")
                                            ' Grows MAList by the number of "|"-separated records.
                                            ' For example, with UBound 0 and three records the new
                                            ' UBound is 3, so i2 runs from 1 to 3 and reads
                                            ' records 0 to 2.
                                            ReDim Preserve MAList(UBound(MAList) + UBound(NDaten) + 1)
                                            For i2 As Integer = UBound(MAList) - UBound(NDaten) To UBound(MAList)
                                                Dim TypDat() As String
                                                TypDat = NDaten(i2 - UBound(MAList) + UBound(NDaten)).Split(";")
                                                ' A record needs ten fields:
                                                ' x;y;name;description;system;address;sort;Kenn;symbol;state.
                                                ' A shorter record leaves its slot untouched.
                                                If UBound(TypDat) >= 9 Then
                                                    If MAList(i2) Is Nothing Then
                                                        MAList(i2) = New Magnetartikel
                                                    End If
                                                    MAList(i2).x = Val(TypDat(0))
                                                    MAList(i2).y = Val(TypDat(1))
                                                    MAList(i2).Name = TypDat(2)
                                                    MAList(i2).Bezeichnung = TypDat(3)
                                                    MAList(i2).Digitalsystem = TypDat(4)
                                                    MAList(i2).Adresse = TypDat(5)
                                                    MAList(i2).MaSort = Val(TypDat(6))
                                                    MAList(i2).Kenn = TypDat(7)
                                                    MAList(i2).Symbolnummer = Val(TypDat(8))
                                                    MAList(i2).StAkt = Val(TypDat(9))
                                                    MAList(i2).Parent = Me
                                                End If
                                            Next
                                        End If
                                        ' The list is sorted, and the scrollbar and key area
                                        ' refreshed, after the loop, once for all MaList parts of
                                        ' this read.
                                        NewList = True
                                        HideProgressWindow()
                                    ElseIf KeyWord = "Event" And Aktion = "LokAdd" Then
                                        Dim nValue() As String

                                        ' Appends one locomotive at the end of LokListe, with the
                                        ' same fields as a LokList record.
                                        AktPos = UBound(LokListe) + 1
                                        ReDim Preserve LokListe(AktPos)
                                        nValue = Daten.Split(";")
                                        If LokListe(AktPos) Is Nothing Then
                                            LokListe(AktPos) = New ListElement
                                        End If
                                        ' The display name is field 1 followed by the decoder
                                        ' number from field 3 in brackets, for example "A (3)".
                                        LokListe(AktPos).Name = nValue(1) + " (" + nValue(3) + ")"
                                        LokListe(AktPos).BR = nValue(1)
                                        LokListe(AktPos).DecTyp = Val(nValue(2))
                                        LokListe(AktPos).DNr = Val(nValue(3))
                                        LokListe(AktPos).MFXSid = Val(nValue(4))
                                        LokListe(AktPos).MFXUid = nValue(5)
                                        LokListe(AktPos).ID = CLng(nValue(0))
                                        LokListe(AktPos).FDDNr = Val(nValue(6))
                                        LokListe(AktPos).FDDecTyp = Val(nValue(7))
                                        LokListe(AktPos).FDMFXSid = Val(nValue(8))
                                        LokListe(AktPos).FDMFXUid = nValue(9)
                                        LokListe(AktPos).SollGSend = New List(Of Integer)
                                        LokListe(AktPos).Parent = Me
                                        SetLokListe()

                                    ElseIf Aktion = "LokDescr" Then
                                        Dim nValue() As String
                                        ' LokDescr records are id;description, separated by "|".
                                        ' Each record sets the description of the first locomotive
                                        ' with that ID; records with unknown IDs are ignored.
                                        NDaten = Daten.Split("|")
                                        For AktPos = 0 To UBound(NDaten)
                                            nValue = NDaten(AktPos).Split(";")
                                            For AktPos2 As Integer = 0 To UBound(LokListe)
                                                If LokListe(AktPos2).ID = Val(nValue(0)) Then
                                                    LokListe(AktPos2).Beschreibung = nValue(1)
                                                    Exit For
                                                End If
                                            Next
                                        Next
                                        ' The list control is refreshed once after the loop
                                        ' through LokListUpdate.
                                        BeschreibungenLoaded = True
                                        LokListUpdate = True
                                    ElseIf KeyWord = "Reply" And Aktion = "LokList" Then
                                        ' LokList replaces the whole locomotive list. Each "|"
                                        ' record is ID;name;decoder type;decoder number;SID;UID,
                                        ' followed by the same four values for the FD decoder.
                                        NDaten = Daten.Split("|")
                                        cmbLoks.Items.Clear()
                                        ReDim LokListe(UBound(NDaten))
                                        For AktPos = 0 To UBound(NDaten)
                                            Dim nValue() As String
                                            nValue = NDaten(AktPos).Split(";")
                                            If LokListe(AktPos) Is Nothing Then
                                                LokListe(AktPos) = New ListElement
                                            End If
                                            LokListe(AktPos).Name = nValue(1) + " (" + nValue(3) + ")"
                                            LokListe(AktPos).BR = nValue(1)
                                            LokListe(AktPos).DecTyp = Val(nValue(2))
                                            LokListe(AktPos).DNr = Val(nValue(3))
                                            LokListe(AktPos).MFXSid = Val(nValue(4))
                                            LokListe(AktPos).MFXUid = nValue(5)
                                            LokListe(AktPos).ID = CLng(nValue(0))
                                            LokListe(AktPos).FDDNr = Val(nValue(6))
                                            LokListe(AktPos).FDDecTyp = Val(nValue(7))
                                            LokListe(AktPos).FDMFXSid = Val(nValue(8))
                                            LokListe(AktPos).FDMFXUid = nValue(9)
                                            LokListe(AktPos).SollGSend = New List(Of Integer)
                                            LokListe(AktPos).Parent = Me
                                        Next
                                        ' BeschreibungenLoaded stays False until a LokDescr
                                        ' message sets it. GetLokDescrList and GetMaListe are
                                        ' called only after SetLokListe has the new list, so later
                                        ' LokDescr records find the new IDs.
                                        BeschreibungenLoaded = False
                                        SetLokListe()
                                        If cmbLoks.Items.Count = 0 Then
                                            Cursor.Current = System.Windows.Forms.Cursors.Default
                                        End If
                                        GetLokDescrList()
                                        GetMaListe()

                                    ElseIf KeyWord = "Reply" And Aktion = "RouteList" And PlanEnabled = True Then
                                        ' Shows the route choice modally with the received route
                                        ' data and disposes the dialog when it closes.
                                        Dim myForm As New frmStartZiel
                                        myForm.SetRoutes(Daten)
                                        myForm.ShowDialog()
                                        myForm.Dispose()
                                    End If
                                End If
                            Else
                                ' The closing bracket has not arrived yet, so the rest of the
                                ' buffer is kept for the next read.
                                Exit While
                            End If
                        Else
                            ' No opening bracket is left in the buffer.
                            Exit While
                        End If
                        ' Drops the handled message together with any text before it.
                        MyMessage = Mid(MyMessage, Pos2 + 1)
                    End While

                    ' Whatever is left, usually an incomplete message, is kept for the next tick.
                    Nachricht = MyMessage

                    ' Leaves after one read, so further waiting data is handled on the next tick.
                    Exit Do
                Else
                    ' A stream that cannot be read closes the client and stops the timer, which
                    ' ends polling.
                    ToolStripStatusLabel1.Text = "Network Input Stream is unreadable."
                    myTcpClient.Close()
                    Timer1.Enabled = False
                End If
            Catch ex As Exception
                ' The messages after the one that failed are kept for the next read.
                Nachricht = Mid(MyMessage, Pos2 + 1)
                MsgBox(ex.StackTrace.ToString)
            End Try
            ' Reached after an error or an unreadable stream, and returns before the deferred
            ' updates below.
            Exit Sub
        Loop
        ' The feedback display is redrawn once, and only while its tab is shown.
        If tabRMK.Visible = True And RMKChanged = True Then
            ReDrawRMK()
        End If
        ' Both accessory lists are sorted and the scrollbar range is recomputed. The key area is
        ' redrawn only if it is visible.
        If NewList = True Then
            Array.Sort(MAList)
            Array.Sort(MaFilterList)
            SetScrollBar()
        End If
        If tabKeyB.Visible = True And NewList = True Then
            RefreshKeyB()
        End If
        ' Passes the descriptions gathered from LokDescr to the locomotive list once.
        If LokListUpdate = True Then
            SetLokListe()
        End If

    End Sub

End Class
