''' <summary>
''' One locomotive of the server's list, with its measuring points, function icons and states.
''' </summary>
Public Class ListElement
    Implements IComparable

    Public ID As Long
    ' Series and address, e.g. "BR 218 (12)".
    Public Name As String = ""
    Public BR As String = ""
    Public Beschreibung As String = ""
    Public DecTyp As Integer
    Public DNr As Integer
    Public MFXSid As Integer
    Public MFXUid As String = ""
    Public FDDNr As Integer
    Public FDDecTyp As Integer
    Public FDMFXSid As Integer
    Public FDMFXUid As String = ""
    ' Speeds sent and not yet reported back by the server (see SpeedDifference).
    Public SollGSend As New List(Of Integer)
    Public Parent As WDPRemoteControlPDA

    ' 29 measuring points, speed step 0 to 28, in km/h.
    Public MessPoints_Forward(28) As Single
    Public MessPoints_Backward(28) As Single
    Public IconIndex(28) As Integer
    Public FDIconIndex(28) As Integer
    ' True while the locomotive runs forward.
    Public LokRichtung As Boolean
    Public FDRichtung As Boolean
    Public LokFunktionen(28) As String
    Public FDFunktionen(28) As String

    Public Overrides Function ToString() As String
        If Beschreibung = "" Then Return Name
        Return Name & " " & Beschreibung
    End Function

    ''' <summary>
    ''' Orders by the control form's locomotive sort method: 0 ID, 1 description, 2 series,
    ''' 3 address.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim other As ListElement = CType(obj, ListElement)
        If other Is Nothing Then Return 1
        Select Case Parent.LokSortMethod
            Case 1 : Return String.Compare(Beschreibung, other.Beschreibung, StringComparison.CurrentCultureIgnoreCase)
            Case 2 : Return String.Compare(BR, other.BR, StringComparison.CurrentCultureIgnoreCase)
            Case 3 : Return DNr.CompareTo(other.DNr)
            Case Else : Return ID.CompareTo(other.ID)
        End Select
    End Function
End Class
