' Holds the designer half of a Windows Forms form for a handheld remote control. It declares the
' form's menus, list view, scroll bar and progress panel, plus the drawing, touch-scroll and
' selection state that the form's other code reads and writes. The constructor builds the controls
' through InitializeComponent, and Dispose releases the designer's component container before the
' base form. Fonts, brushes and string formats are kept as fields so drawing can reuse them.
' Native calls into coredll.dll, the Windows CE core library, reset the system idle timer, issue
' kernel I/O control requests and set notification LED devices.
Imports System.Runtime.InteropServices
Imports WDPRemotePDAModul
Imports System.Net.Sockets
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent must run before any control field is touched, since it is what creates
    ''' and wires those controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container stays Nothing when no container-owned components were added, so the check
        ' avoids a null call; managed children are released only when disposing is True, not
        ' during finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Private mainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents cmdSort1 As System.Windows.Forms.MenuItem
    Friend WithEvents cmdSort2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStandBy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents cmdVibra As System.Windows.Forms.MenuItem
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents prgWindow As System.Windows.Forms.Panel
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents cmdReloadTrack As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuAutomatic As System.Windows.Forms.MenuItem
    Friend WithEvents lstTask As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader

    'Funktionstasten
    Dim FunktionsSchalter(33) As PictureBox
    Dim MaSchaltIndex As Integer
    Dim BeschreibungenLoaded As Boolean
    Dim GbSymbole As Bitmap
    'Scroll in tabkeyb
    Dim KeyBScroll As Boolean
    Dim KeyBStartY As Integer

    Dim RMKSCroll As Boolean

    Dim RMKStartX As Integer
    Dim RMKStartY As Integer

    Public LokListe() As ListElement
    'Speicher der letzten MAX-Sollpositionen, um die Tachoträdge zu erstellen
    Private VMaxRadius As Integer
    'Speicher der letzten Pfeilstartpunkte
    Dim VsollStart As Point
    Dim VsollEnd As Point
    Private VistStart As Point
    Dim VistEnd As Point
    'Speicher, um pro Tack nur ein Symbol zu verschieben
    Dim SysStatus As Boolean
    '4 Bilder in Tachokreis
    Dim Tacho_1_4 As Integer = 35
    Dim Tacho_2_4 As Integer = 70
    Dim Tacho_3_4 As Integer = 105
    Dim Tacho_4_4 As Integer = 140

    Dim TrackSpeed As Integer
    Dim SollG As Integer
    Dim IstG As Integer

    Dim TastaturAuswahl As String
    Dim AuswahlOpen As Integer

    'Speicher für den aktuellen Idle State
    Dim SendStop As Boolean
    'Speicher für den "Stop"-Zeitpunkt
    Dim StopTime As DateTime

    Dim SliderBild As Image
    Dim SliderBildNeu As Image

    Dim FAbStand As Integer

    Dim LandScape As Boolean
    Dim NoFD As Boolean

    Dim Modulzahl As Integer = 8

    Dim Tastatur As New SIP

    Dim brushText As Brush
    Dim brushBack As Brush

    Dim sf As New StringFormat
    Dim sf2 As New StringFormat

    Dim Font12 As Font
    Dim Font14 As Font
    Dim FontVert As Font

    Dim updateProgress As Boolean = False

    ''' <summary>
    ''' A value of -1 serves as the marker that no previous touch point has been stored yet.
    ''' </summary>
    Dim LastX As Integer = -1
    Dim LastY As Integer = -1

    Dim StartX As Integer
    Dim StartY As Integer

    Dim ScrollX As Integer
    Dim ScrollY As Integer
    Dim Scrolling As Boolean = False

    Dim MaFilterList() As Magnetartikel

    Dim StartModul As Integer = 1

    'RMK ist Stufe 1-6, RMKWDP Stufe 0-5
    Dim RMKReal(7) As Integer
    Dim RMKWDP(7) As Integer

    Dim MAList() As Magnetartikel

    Const OrigDPI As Integer = 96


    ''' <summary>
    ''' Each bound starts at -1 to mark that no earlier extent has been recorded.
    ''' </summary>
    Dim oldXmin As Integer = -1
    Dim oldYmin As Integer = -1
    Dim oldXmax As Integer = -1
    Dim oldYmax As Integer = -1

    Dim startMenu As MenuItem
    Dim zielMenu As MenuItem
    Dim lokMenu As MenuItem

    ''' <summary>
    ''' The -1 values mean no click position is held, and startSelected stays False until a start
    ''' point is chosen.
    ''' </summary>
    Dim clickX As Integer = -1
    Dim clickY As Integer = -1
    Dim startSelected As Boolean = False

    Dim routeStartX As Integer
    Dim routeStartY As Integer
    Dim AutomatikState As Integer = 0

    ''' <summary>
    ''' Resets the Windows CE idle countdown, so the device does not suspend as long as this is
    ''' called often enough.
    ''' </summary>
    Private Declare Sub SystemIdleTimerReset Lib "coredll.dll" ()

    Const PI As Double = 3.141592654
    ''' <summary>
    ''' Multiplying degrees by this factor gives radians, for example 90 times about 0.017453 is
    ''' about 1.5708.
    ''' </summary>
    Const GRAD_TO_RADIANS As Double = PI / 180.0

    ''' <summary>
    ''' The kernel writes its result into the byte array, and BytesReturned receives the number of
    ''' bytes actually filled.
    ''' </summary>
    Private Declare Function KernelIoControl Lib "coredll.dll" _
(ByVal IoControlCode As Integer, _
 ByVal InputBuffer As IntPtr, _
 ByVal InputBufferSize As Integer, _
 ByVal OutputBuffer() As Byte, _
 ByVal OutputBufferSize As Integer, _
 ByRef BytesReturned As Integer) As Boolean

    ''' <summary>
    ''' The settings structure is passed by reference because the native function takes a pointer,
    ''' and deviceId selects which notification LED is changed.
    ''' </summary>
    Private Declare Function NLedSetDevice Lib "Coredll" (ByVal deviceId As Integer, ByRef info As NLED_SETTINGS_INFO) As Boolean
End Class
