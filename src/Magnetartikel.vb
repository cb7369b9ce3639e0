''' <summary>
''' One solenoid article of the server's key list.
''' </summary>
Public Class Magnetartikel
    Implements IComparable

    ' Its cell in the server's track plan, the key of MaDown, MaUp and MaCmd.
    Public x As Integer
    Public y As Integer
    Public Name As String = ""
    Public Bezeichnung As String = ""
    Public Digitalsystem As String = ""
    Public Adresse As String = ""
    Public MaSort As Integer
    Public Kenn As String = ""
    Public Symbolnummer As Integer
    ' Current state, the row of its symbol.
    Public StAkt As Integer
    ' True while its key is held.
    Public Down As Boolean
    Public Parent As WDPRemoteControlPDA

    Public ReadOnly Property Zeile1() As String
        Get
            Return Name & " " & Bezeichnung
        End Get
    End Property

    Public ReadOnly Property Zeile2() As String
        Get
            Return Digitalsystem & " " & Adresse
        End Get
    End Property

    ''' <summary>
    ''' The text the key search matches with Like.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return UCase(Name & " " & Bezeichnung)
    End Function

    ''' <summary>
    ''' Orders by the control form's article sort method: 0 by MaSort, 1 by name.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim other As Magnetartikel = CType(obj, Magnetartikel)
        If other Is Nothing Then Return 1
        If Parent.MaSortMethod = 0 Then Return MaSort.CompareTo(other.MaSort)
        Return String.Compare(Name, other.Name, StringComparison.CurrentCultureIgnoreCase)
    End Function
End Class
