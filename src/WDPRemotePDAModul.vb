Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' State shared by the start form and the control form: the settings that WdpPda.ini keeps, the
''' connection to the server and the track plan it sends.
''' </summary>
Public Module WDPRemotePDAModul

    ' Directory of the program; WdpPda.ini and gbsymbol.bmp lie there.
    Public path As String = ""
    Public LastID As Long
    Public CurrentTab As Integer
    Public SortMethod As Integer
    Public LokSortMethod As Integer
    Public offSetX As Integer
    Public offSetY As Integer
    Public Prozent As Integer = 100
    Public PlanEnabled As Boolean
    Public BlockStandBy As Boolean
    Public vibraOn As Boolean
    Public LicenseOK As Boolean
    Public myGUID As String = ""

    Public MainForm As WDPRemoteStartupPDA
    Public ControlWDP As WDPRemoteControlPDA

    Public ServerName As String = ""
    Public myTcpClient As TcpClient
    Public networkStream As NetworkStream
    ' Received text that does not yet hold a whole "[...]" message.
    Public Nachricht As String = ""

    Public Plan(,) As tPlan
    Public PlanSpalten As Integer
    Public PlanZeilen As Integer
    ' Tile size in pixels of the track-symbol sheet the server sends.
    Public ZoomStufe As Integer = 16
    ' Pixels per plan cell on screen; SetZoomFaktor recomputes it from ZoomStufe and Prozent.
    Public ZoomFaktor As Double = 16
    Public setScrollBarByCode As Boolean
    ' Locomotive on the start field of the route being chosen.
    Public LocStartZiel As Long

    Public Function GetLocalizedString(ByVal german As String, ByVal english As String) As String
        If Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "de" Then Return german
        Return english
    End Function

    ''' <summary>
    ''' An IP address is returned as it is and a host name as its first IPv4 address; an empty
    ''' field gives "". A name that does not resolve throws.
    ''' </summary>
    Public Function AddressResolve(ByVal Adresse As String) As String
        Adresse = Trim(Adresse)
        If Adresse = "" Then Return ""
        Dim ip As IPAddress = Nothing
        If IPAddress.TryParse(Adresse, ip) Then Return ip.ToString
        For Each ip In Dns.GetHostEntry(Adresse).AddressList
            If ip.AddressFamily = AddressFamily.InterNetwork Then Return ip.ToString
        Next
        Throw New SocketException(CInt(SocketError.HostNotFound))
    End Function

    ''' <summary>
    ''' Replaces Font.FromLogFont, which accepts no LogFont of this platform. A negative height is the character
    ''' height in pixels, a positive one the cell height; rotation is not carried over.
    ''' </summary>
    Public Function FontFromLogFont(ByVal lf As LogFont) As Font
        Dim style As FontStyle = FontStyle.Regular
        If lf.Weight >= 600 Then style = style Or FontStyle.Bold
        If lf.Italic <> 0 Then style = style Or FontStyle.Italic
        If lf.Underline <> 0 Then style = style Or FontStyle.Underline
        If lf.StrikeOut <> 0 Then style = style Or FontStyle.Strikeout
        Return New Font(lf.FaceName, Math.Max(1, Math.Abs(lf.Height)), style, GraphicsUnit.Pixel)
    End Function

    ''' <summary>
    ''' The soft-input panel and the vibrator of the handheld.
    ''' </summary>
    Public Class SIP
        Private Panel As New InputPanel

        Public Sub Vibrate(ByVal ms As Integer)
            If Not vibraOn Then Exit Sub
            WDPRemoteControlPDA.SetVibrate(True)
            Threading.Thread.Sleep(ms)
            WDPRemoteControlPDA.SetVibrate(False)
        End Sub

        Public Sub Hide()
            Panel.Enabled = False
        End Sub
    End Class

    ''' <summary>
    ''' One cell of the track plan.
    ''' </summary>
    Public Class tPlan
        Public Kenn As String = ""
        Public MainType As Integer
        Public SubType As Integer
        Public Text As String = ""
        Public Beleg As Integer
    End Class

    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

        Public Property Width() As Integer
            Get
                Return Right - Left
            End Get
            Set(ByVal value As Integer)
                Right = Left + value
            End Set
        End Property

        Public Property Height() As Integer
            Get
                Return Bottom - Top
            End Get
            Set(ByVal value As Integer)
                Bottom = Top + value
            End Set
        End Property
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure NLED_SETTINGS_INFO
        Public LedNum As Integer
        Public OffOnBlink As Integer
    End Structure

End Module
