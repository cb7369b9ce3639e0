' Stand-in for the Windows CE forms library (Microsoft.WindowsCE.Forms), which cannot be had on
' the desktop. It holds only the members this program calls: the LogFont description of a font
' with its enums, and the InputPanel (soft keyboard) that SIP.Hide closes. A LogFont becomes a
' System.Drawing.Font through WDPRemotePDAModul.FontFromLogFont; the desktop has no soft keyboard,
' so InputPanel only keeps its Enabled state.
Namespace Global.Microsoft.WindowsCE.Forms

    Public Enum LogFontCharSet As Byte
        [Default] = 1
    End Enum

    Public Enum LogFontPrecision As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontClipPrecision As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontQuality As Byte
        [Default] = 0
        AntiAliased = 4
        ClearType = 5
    End Enum

    Public Enum LogFontPitchAndFamily As Byte
        [Default] = 0
    End Enum

    Public Enum LogFontWeight As Integer
        Regular = 400
        Bold = 700
    End Enum

    Public Class LogFont
        Public Height As Integer
        Public Escapement As Integer
        Public Orientation As Integer
        Public Weight As LogFontWeight
        Public Italic As Byte
        Public Underline As Byte
        Public StrikeOut As Byte
        Public CharSet As LogFontCharSet
        Public OutPrecision As LogFontPrecision
        Public ClipPrecision As LogFontClipPrecision
        Public Quality As LogFontQuality
        Public PitchAndFamily As LogFontPitchAndFamily
        Public FaceName As String
    End Class

    Public Class InputPanel
        Public Property Enabled As Boolean
    End Class

End Namespace
