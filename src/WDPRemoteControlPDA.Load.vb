' Sets up and tears down the handheld remote-control form and provides its helpers. Load builds
' the context-menu items whose handlers turn the last tapped plan cell (clickX/clickY) into
' bracketed text commands passed to Send; each handler then resets the cell to -1. Load also wires
' the function-key controls, draws the speed indicators, and, when the track plan is enabled,
' computes zoom and fonts before the plan is drawn. Several values live in WDPRemotePDAModul
' rather than on the form, so they outlast it; Closing stops the timer, drops the connection and
' saves through MainForm.
Imports System.IO


Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

#Region " Win API Calls "


    Private Shared FILE_DEVICE_HAL As Integer = &H101
    Private Shared FILE_ANY_ACCESS As Integer = 0
    Private Shared METHOD_BUFFERED As Integer = 0
    ' #define IOCTL_HAL_GET_DEVICEID CTL_CODE(FILE_DEVICE_HAL,21,METHOD_BUFFERED,FILE_ANY_ACCESS)
    Private Shared IOCTL_HAL_GET_DEVICEID As Integer = (FILE_DEVICE_HAL << 16) _
                                                         Or (FILE_ANY_ACCESS << 14) _
                                                         Or (21 << 2) _
                                                         Or METHOD_BUFFERED


    ''' <summary>
    ''' Builds a text ID from the DEVICE_ID block. The preset ID is printed in GUID-like groups, and
    ''' the platform ID bytes are appended as hex. An empty string means the kernel call failed.
    ''' </summary>
    Private Function GetDeviceID() As String
        '/* Attempt to get our device ID */
        Dim OutBuff(256) As Byte
        Dim OutBuffSize As Integer = OutBuff.Length
        Dim nBytesReturned As Integer = 0
        Dim bResult As Boolean = KernelIoControl(IOCTL_HAL_GET_DEVICEID, IntPtr.Zero, 0, OutBuff, OutBuffSize, nBytesReturned)

        If (Not bResult) Then
            '/* For some reason we failed.  Return. */
            Return ""
        End If

        ' The offsets are read from the returned header and used as indexes into OutBuff. An
        ' offset that points past the buffer makes BitConverter or the indexer throw rather than
        ' return a partial ID.
        Dim PlatformIDOffset As Integer
        Dim PlatformIDSize As Integer
        Dim PresetIDOffset As Integer
        '/* Interpret the data we've been returned */
        '/* Pretty sure all of this is fixed size, but I'm not positive */
        '/* Preset ID, Platform ID and BootPhase should be constant for */
        '/* all devices with same image */

        '/* DEVICE_ID is a structure of 5 dwords: */
        '/* dwSize, dwPresetIDOffset, dwPresetIDSize, dwPlatformIDOffset, dwPlatformIDSize */
        PresetIDOffset = BitConverter.ToInt32(OutBuff, 4)

        ' Only the platform ID needs its size here. The preset part always uses a fixed 10 bytes
        ' starting at its offset.
        PlatformIDOffset = BitConverter.ToInt32(OutBuff, 12)
        PlatformIDSize = BitConverter.ToInt32(OutBuff, 16)

        Dim out As New System.Text.StringBuilder

        '/* Windows CE Guids have 8 byte values last.  Convert to hex. */

        out.Append(String.Format("{0:X8}-{1:X4}-{2:X4}-{3:X4}-", _
                         BitConverter.ToInt32(OutBuff, PresetIDOffset), _
                         BitConverter.ToInt16(OutBuff, PresetIDOffset + 4), _
                         BitConverter.ToInt16(OutBuff, PresetIDOffset + 6), _
                         BitConverter.ToInt16(OutBuff, PresetIDOffset + 8)))

        '/* last bytes are just big-endian values.  convert to hex. */

        Dim i As Integer
        ' Appends each byte as two hex digits in buffer order, so the platform bytes 01 and AB add
        ' "01AB". A size of 0 adds nothing and leaves the trailing dash.
        For i = PlatformIDOffset To PlatformIDOffset + PlatformIDSize - 1
            out.Append(String.Format("{0:X2}", OutBuff(i)))
        Next

        Return out.ToString
    End Function

#End Region

#Region " Vibrator Ansteuerung "

    ''' <summary>
    ''' Shared so it can be called without a form instance. It builds a settings block for entry 1
    ''' and sets OffOnBlink to 1 to switch it on or 0 to switch it off.
    ''' </summary>
    Friend Shared Sub SetVibrate(ByVal state As Boolean)
        Dim nledSettings As NLED_SETTINGS_INFO
        nledSettings = New NLED_SETTINGS_INFO()
        nledSettings.LedNum = 1
        If state Then
            nledSettings.OffOnBlink = 1
        Else
            nledSettings.OffOnBlink = 0
        End If
        NLedSetDevice(1, nledSettings)
    End Sub

#End Region

    ''' <summary>
    ''' Picks the array the list is working on. The getter and setter both test the same condition,
    ''' so while the search box is visible, reads and writes go to the filtered copy instead of the
    ''' full list.
    ''' </summary>
    Public Property MaListAktuell() As Magnetartikel()
        Get
            If txtSucheKeyB.Visible Then
                Return MaFilterList
            Else
                Return MAList
            End If
        End Get
        Set(ByVal value As Magnetartikel())
            If txtSucheKeyB.Visible Then
                MaFilterList = value
            Else
                MAList = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the value in the module instead of the form, so it survives the form being closed and
    ''' recreated. Load reads it to decide which menu entry to check.
    ''' </summary>
    Public Property MaSortMethod() As Integer
        Get
            Return WDPRemotePDAModul.SortMethod
        End Get
        Set(ByVal value As Integer)
            WDPRemotePDAModul.SortMethod = value
        End Set
    End Property

    Public Property LokSortMethod() As Integer
        Get
            Return WDPRemotePDAModul.LokSortMethod
        End Get
        Set(ByVal value As Integer)
            WDPRemotePDAModul.LokSortMethod = value
        End Set
    End Property

    ''' <summary>
    ''' The timer stops first so a tick cannot use the connection while it is being closed. The
    ''' stream is closed before the client, and both are set to Nothing so later checks see that no
    ''' connection exists.
    ''' </summary>
    Private Sub WDPRemoteControlPDA_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Timer1.Enabled = False

        If Not WDPRemotePDAModul.networkStream Is Nothing Then
            WDPRemotePDAModul.networkStream.Close()
        End If
        WDPRemotePDAModul.networkStream = Nothing
        If Not WDPRemotePDAModul.myTcpClient Is Nothing Then
            WDPRemotePDAModul.myTcpClient.Close()
        End If
        WDPRemotePDAModul.myTcpClient = Nothing
        WDPRemotePDAModul.MainForm.Save()
    End Sub


    Private Function GetPicturePart(ByVal SourceImage As Image, ByVal Region As Rectangle) As Bitmap
        Dim CroppedImage As Bitmap

        ' The result is always 32bpp RGB and exactly Region's size. Source and destination
        ' sizes match, so nothing is scaled.
        CroppedImage = New Bitmap(Region.Width, Region.Height, Imaging.PixelFormat.Format32bppRgb)

        ' Using disposes the Graphics object. The caller owns the returned bitmap and must dispose
        ' it.
        Using destGraphic As Graphics = Graphics.FromImage(CroppedImage)
            destGraphic.DrawImage(SourceImage, _
                New Rectangle(0, 0, Region.Width, Region.Height), _
                Region, _
                GraphicsUnit.Pixel)
        End Using

        Return CroppedImage
    End Function


    ''' <summary>
    ''' clickX and clickY are -1 when no cell is pending. A SubType above 0 on that plan cell is
    ''' used as the locomotive ID. The cell is cleared whether or not a locomotive was found.
    ''' </summary>
    Private Sub cmdSelectLok(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If clickX >= 0 And clickY >= 0 Then
            If WDPRemotePDAModul.Plan(clickX, clickY).SubType > 0 Then
                WDPRemotePDAModul.LastID = WDPRemotePDAModul.Plan(clickX, clickY).SubType
                Me.GetLastSelectedLok()
                SetVisibleTab(0)
            End If
        End If
        clickX = -1
        clickY = -1
    End Sub

    Private Sub cmdWendLokOnZNF(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Unlike the other handlers, this one keeps the pending cell when the check fails. Only a
        ' successful send clears it.
        If clickX >= 0 And clickY >= 0 Then
            If WDPRemotePDAModul.Plan(clickX, clickY).SubType > 0 Then
                ' For example, cell (3,5) with SubType 12 sends "[Command SetZugNr 3;5;12;PIC]".
                ' Format with an empty pattern gives the plain number.
                Send("[Command SetZugNr " & Format(clickX, "") & ";" & Format(clickY, "") & ";" & Format(WDPRemotePDAModul.Plan(clickX, clickY).SubType, "") & ";PIC]")
                clickX = -1
                clickY = -1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remembers the start cell and the SubType it holds. cmdSelectZiel only sends a route once
    ''' this has set startSelected.
    ''' </summary>
    Private Sub cmdSelectStart(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If clickX >= 0 And clickY >= 0 Then
            routeStartX = clickX
            routeStartY = clickY
            startSelected = True
            WDPRemotePDAModul.LocStartZiel = WDPRemotePDAModul.Plan(clickX, clickY).SubType
        End If
        clickX = -1
        clickY = -1
    End Sub

    Private Sub cmdSelectZiel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If clickX >= 0 And clickY >= 0 Then
            If startSelected Then
                ' LokState for the stored start SubType is sent before the RouteList request.
                ' startSelected is then cleared, so every route needs a new start.
                Send("[Command LokState " & Format(WDPRemotePDAModul.LocStartZiel, "") & "]")
                Send("[Command RouteList " & Format(routeStartX, "") & ";" & Format(routeStartY, "") & ";" & Format(clickX, "") & ";" & Format(clickY, "") & "]")
                startSelected = False
            End If
        End If
        clickX = -1
        clickY = -1
    End Sub


    Private Sub setZNX(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Sends the pending cell's coordinates as-is and then clears them. The handlers from here
        ' down to deleteZNF share this pattern and differ only in the command word.
        Send("[Command SetZNX " & Format(clickX, "") & ";" & Format(clickY, "") & "]")
        clickX = -1
        clickY = -1
    End Sub
    Private Sub chgBlockDirSub(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Send("[Command ChgZNBlockDir " & Format(clickX, "") & ";" & Format(clickY, "") & "]")
        clickX = -1
        clickY = -1
    End Sub
    Private Sub setZNZ(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Send("[Command SetZNZ " & Format(clickX, "") & ";" & Format(clickY, "") & "]")
        clickX = -1
        clickY = -1
    End Sub

    Private Sub setZNNOXZ(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Send("[Command SetZNNoBlock " & Format(clickX, "") & ";" & Format(clickY, "") & "]")
        clickX = -1
        clickY = -1
    End Sub

    Private Sub deleteZNF(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Send("[Command DeleteZugNr " & Format(clickX, "") & ";" & Format(clickY, "") & "]")
        clickX = -1
        clickY = -1
    End Sub
    Private Sub setZNF(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With no locomotive chosen (LastID 0), it leaves without sending and keeps the pending
        ' cell.
        If WDPRemotePDAModul.LastID = 0 Then Exit Sub
        Send("[Command SetZugNr " & Format(clickX, "") & ";" & Format(clickY, "") & ";" & Format(WDPRemotePDAModul.LastID, "") & ";PIC]")
        clickX = -1
        clickY = -1
    End Sub

    Private Sub WDPRemoteControlPDA_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Cursor.Current = Cursors.WaitCursor

        ' Keeps a separate copy of the slider picture before anything else draws on picSlider.
        SliderBild = CType(Me.picSlider.Image.Clone, Image)
        ' One-element arrays, so MaListAktuell never returns Nothing before the list is loaded.
        ReDim MAList(0)
        ReDim MaFilterList(0)

        startMenu = New System.Windows.Forms.MenuItem()
        zielMenu = New System.Windows.Forms.MenuItem()
        lokMenu = New System.Windows.Forms.MenuItem()

        switchX = New System.Windows.Forms.MenuItem()
        switchZ = New System.Windows.Forms.MenuItem()
        switchNOXZ = New System.Windows.Forms.MenuItem()
        wendLokOnZNF = New System.Windows.Forms.MenuItem()
        chgBlockDir = New System.Windows.Forms.MenuItem()
        setZugNr = New System.Windows.Forms.MenuItem()
        deleteZugNr = New System.Windows.Forms.MenuItem()


        AddHandler lokMenu.Click, AddressOf cmdSelectLok
        AddHandler wendLokOnZNF.Click, AddressOf cmdWendLokOnZNF
        AddHandler startMenu.Click, AddressOf cmdSelectStart
        AddHandler zielMenu.Click, AddressOf cmdSelectZiel

        AddHandler switchX.Click, AddressOf Me.setZNX
        AddHandler switchZ.Click, AddressOf Me.setZNZ
        AddHandler chgBlockDir.Click, AddressOf Me.chgBlockDirSub
        AddHandler switchNOXZ.Click, AddressOf Me.setZNNOXZ
        AddHandler setZugNr.Click, AddressOf Me.setZNF
        AddHandler deleteZugNr.Click, AddressOf Me.deleteZNF

        startMenu.Text = GetLocalizedString("Wähle Start", "Select start")
        zielMenu.Text = GetLocalizedString("Wähle Ziel", "Select destination")
        lokMenu.Text = GetLocalizedString("Lok aufrufen", "Select locomotive")
        switchX.Text = GetLocalizedString("Durchfahrt sperren", "Block transit")
        switchZ.Text = GetLocalizedString("Ziel sperren", "Block destination")
        switchNOXZ.Text = GetLocalizedString("Sperrung aufheben", "Remove block")
        deleteZugNr.Text = GetLocalizedString("Lösche Zug", "Delete train")
        setZugNr.Text = GetLocalizedString("Übernehme aktuellen Zug", "Transfer current train")
        wendLokOnZNF.Text = GetLocalizedString("Zugausrichtung ändern", "Change train orientation")
        chgBlockDir.Text = GetLocalizedString("Sperrrichtung ändern", "Change block direction")

        MaSchaltIndex = -1
        BeschreibungenLoaded = False
        ' Indexes 0-16 hold F0-F16, and 17-32 hold FDF1-FDF16. FDF0 takes the last slot, 33. The
        ' loop below reaches all 34 slots, so every one must be set.
        FunktionsSchalter(0) = F0
        FunktionsSchalter(1) = F1
        FunktionsSchalter(2) = F2
        FunktionsSchalter(3) = F3
        FunktionsSchalter(4) = F4
        FunktionsSchalter(5) = F5
        FunktionsSchalter(6) = F6
        FunktionsSchalter(7) = F7
        FunktionsSchalter(8) = F8
        FunktionsSchalter(9) = F9
        FunktionsSchalter(10) = F10
        FunktionsSchalter(11) = F11
        FunktionsSchalter(12) = F12
        FunktionsSchalter(13) = F13
        FunktionsSchalter(14) = F14
        FunktionsSchalter(15) = F15
        FunktionsSchalter(16) = F16
        FunktionsSchalter(33) = FDF0
        FunktionsSchalter(17) = FDF1
        FunktionsSchalter(18) = FDF2
        FunktionsSchalter(19) = FDF3
        FunktionsSchalter(20) = FDF4
        FunktionsSchalter(21) = FDF5
        FunktionsSchalter(22) = FDF6
        FunktionsSchalter(23) = FDF7
        FunktionsSchalter(24) = FDF8
        FunktionsSchalter(25) = FDF9
        FunktionsSchalter(26) = FDF10
        FunktionsSchalter(27) = FDF11
        FunktionsSchalter(28) = FDF12
        FunktionsSchalter(29) = FDF13
        FunktionsSchalter(30) = FDF14
        FunktionsSchalter(31) = FDF15
        FunktionsSchalter(32) = FDF16


        If PlanEnabled Then

            ' From this point, On Error Resume Next stays active for the rest of Load. A missing
            ' or unreadable bitmap leaves GbSymbole unset, and later errors in Load are skipped
            ' too.
            If File.Exists(path & "\gbsymbol.bmp") Then
                On Error Resume Next
                GbSymbole = New Bitmap(System.IO.Path.Combine(path, "gbsymbol.bmp"))
            End If

            ' The zoom factor must be set before SetFonts, because the font heights are derived
            ' from it.
            SetZoomFaktor()
            SetFonts()
            sf.LineAlignment = StringAlignment.Center
            sf.Alignment = StringAlignment.Center
            sf.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            sf2.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip

        End If

        mnuStandBy.Checked = WDPRemotePDAModul.BlockStandBy
        cmdVibra.Checked = WDPRemotePDAModul.vibraOn
        mnuAutomatic.Enabled = False

        ' LokSortMethod 0 checks the ID entry, 1 checks Beschreibung and 2 checks Baureihe. Any
        ' other value falls through to the Adresse entry.
        If LokSortMethod = 0 Then
            cmdSortID.Checked = True
        ElseIf LokSortMethod = 1 Then
            cmdSortBeschreibung.Checked = True
        ElseIf LokSortMethod = 2 Then
            cmdSortBaureihe.Checked = True
        Else
            cmdSortAdresse.Checked = True
        End If

        If MaSortMethod = 0 Then
            cmdSort1.Checked = True
        Else
            cmdSort2.Checked = True
        End If

        Dim l As Integer


        Dim iColor As Color = Color.DarkGray
        Dim iPen As New Pen(iColor)
        ' Redraws the indicator picture at the control's size and adds a one-pixel dark gray
        ' frame. DrawRectangle covers width+1 pixels, hence Width - 1. The same bitmap object is
        ' then used by both the Soll and the Ist indicator.
        Dim HIndicator As New Bitmap(Me.HIndicatorSoll.Width, HIndicatorSoll.Height, Imaging.PixelFormat.Format32bppRgb)
        Dim destRec1 As New Rectangle(0, 0, Me.HIndicatorSoll.Width, HIndicatorSoll.Height)
        Dim srcRec1 As New Rectangle(0, 0, Me.HIndicatorSoll.Image.Width, Me.HIndicatorSoll.Image.Height)
        Dim destGraphic As Graphics = Graphics.FromImage(HIndicator)
        destGraphic.DrawImage(Me.HIndicatorSoll.Image, destRec1, srcRec1, GraphicsUnit.Pixel)
        destGraphic.DrawRectangle(iPen, 0, 0, Me.HIndicatorSoll.Width - 1, HIndicatorSoll.Height - 1)
        destGraphic.Dispose()
        iPen.Dispose()
        Me.HIndicatorSoll.Image = HIndicator
        Me.HIndicatorIst.Image = HIndicator

        Me.picDeckIst.Visible = True
        ' Each cover box is inset by one pixel on every side (size -2, position +1), so the frame
        ' stays visible around it.
        Me.picDeckIst.Height = HIndicatorIst.Height - 2
        Me.picDeckIst.Width = HIndicatorIst.Width - 2
        Me.picDeckIst.Top = HIndicatorIst.Top + 1
        Me.picDeckIst.Left = HIndicatorIst.Left + 1

        Me.picDeckSoll.Visible = True
        Me.picDeckSoll.Height = HIndicatorSoll.Height - 2
        Me.picDeckSoll.Width = HIndicatorSoll.Width - 2
        Me.picDeckSoll.Top = HIndicatorSoll.Top + 1
        Me.picDeckSoll.Left = HIndicatorSoll.Left + 1


        panelTab.BackColor = Color.FromArgb(43, 38, 35)
        For l = 0 To 33
            FunktionsSchalter(l).BackColor = Color.FromArgb(64, 64, 64)
            ' Mid from position 2 drops the first character of the control name, so "F5" becomes
            ' "5" and "FDF3" becomes "DF3". F_Click and F_Paint can read this tag.
            FunktionsSchalter(l).Tag = Mid(FunktionsSchalter(l).Name, 2)
            AddHandler FunktionsSchalter(l).Click, AddressOf F_Click
            AddHandler FunktionsSchalter(l).Paint, AddressOf F_Paint
        Next

        ' The timer starts before the locomotive list is requested and the views are drawn. The
        ' saved tab is selected last.
        Timer1.Enabled = True
        Me.GetLokListe()
        Cursor.Current = Cursors.Default
        Me.RefreshKeyB()
        Me.ReDrawRMK()
        Me.SetVisibleTab(WDPRemotePDAModul.CurrentTab)

    End Sub

    Private Sub SetZoomFaktor()
        ' For example, ZoomStufe 2, a TransformFactor equal to OrigDPI and Prozent 150 give 2 × 1
        ' × 1.5 = 3.
        WDPRemotePDAModul.ZoomFaktor = WDPRemotePDAModul.ZoomStufe * CDbl(Me.TransformFactor()) / OrigDPI * WDPRemotePDAModul.Prozent / 100
    End Sub

    Private Sub SetFonts()
        Dim myLogFont As New Microsoft.WindowsCE.Forms.LogFont()

        ' A negative LOGFONT height requests the character height. Dividing by ZoomStufe cancels
        ' it out of ZoomFaktor: with ZoomFaktor 3 and ZoomStufe 2, -10 × 1.5 = -15. Fix truncates
        ' toward zero.
        myLogFont.Height = Fix(-10 * WDPRemotePDAModul.ZoomFaktor / WDPRemotePDAModul.ZoomStufe)
        ' Escapement is given in tenths of a degree, so 900 turns the text 90 degrees for vertical
        ' labels.
        myLogFont.Escapement = 900
        myLogFont.Orientation = myLogFont.Escapement
        myLogFont.FaceName = "Arial"
        myLogFont.CharSet = Microsoft.WindowsCE.Forms.LogFontCharSet.Default
        myLogFont.OutPrecision = Microsoft.WindowsCE.Forms.LogFontPrecision.Default
        myLogFont.ClipPrecision = Microsoft.WindowsCE.Forms.LogFontClipPrecision.Default
        myLogFont.Quality = Microsoft.WindowsCE.Forms.LogFontQuality.Default
        myLogFont.PitchAndFamily = Microsoft.WindowsCE.Forms.LogFontPitchAndFamily.Default
        FontVert = FontFromLogFont(myLogFont)

        Dim myLogFont2 As New Microsoft.WindowsCE.Forms.LogFont()
        myLogFont2.Height = Fix(-10 * WDPRemotePDAModul.ZoomFaktor / WDPRemotePDAModul.ZoomStufe)
        myLogFont2.Escapement = 0
        myLogFont2.Orientation = myLogFont2.Escapement
        myLogFont2.FaceName = "Arial"
        myLogFont2.CharSet = Microsoft.WindowsCE.Forms.LogFontCharSet.Default
        myLogFont2.OutPrecision = Microsoft.WindowsCE.Forms.LogFontPrecision.Default
        myLogFont2.ClipPrecision = Microsoft.WindowsCE.Forms.LogFontClipPrecision.Default
        myLogFont2.Quality = Microsoft.WindowsCE.Forms.LogFontQuality.Default
        myLogFont2.PitchAndFamily = Microsoft.WindowsCE.Forms.LogFontPitchAndFamily.Default
        Font12 = FontFromLogFont(myLogFont2)

        ' Reuses the horizontal LOGFONT with a larger height. With the same figures, -11 × 1.5 =
        ' -16.5, which Fix makes -16.
        myLogFont2.Height = Fix(-11 * WDPRemotePDAModul.ZoomFaktor / WDPRemotePDAModul.ZoomStufe)
        Font14 = FontFromLogFont(myLogFont2)
    End Sub

    Private Sub SetProgressWindow(ByVal Message As String, Optional ByVal Max As Integer = 0)
        ' Centres the panel on the form. The divisions are floating-point and are converted back
        ' to integers for the Point.
        prgWindow.Location = New Point(Me.Width / 2 - prgWindow.Width / 2, Me.Height / 2 - prgWindow.Height / 2)
        lblProgress.Text = Message
        ProgressBar1.Value = 0

        ' A caller-supplied maximum sets a real scale and clears updateProgress. Without one, the
        ' bar gets a fixed scale of 20 and updateProgress is set.
        If Max > 0 Then
            ProgressBar1.Maximum = Max
            updateProgress = False
        Else
            ProgressBar1.Maximum = 20
            updateProgress = True
        End If

        prgWindow.Visible = True
    End Sub

    Private Sub HideProgressWindow()
        ' Clears updateProgress along with hiding the panel, so the flag is never left set while
        ' the panel is hidden.
        prgWindow.Visible = False
        updateProgress = False
    End Sub

    ''' <summary>
    ''' The symbol strip holds 18×18 icons on a 19-pixel pitch, starting one pixel in. onOff picks
    ''' the row at y 0 or 19. For example, IconNr 3 with onOff 1 crops (58,19,18,18).
    ''' </summary>
    Private Function GetSymbolPicture(ByVal IconNr As Integer, ByVal onOff As Byte) As Bitmap
        Return GetPicturePart(Me.picSymbole.Image, _
                                New Rectangle((IconNr * 19) + 1, onOff * 19, 18, 18))
    End Function


End Class
