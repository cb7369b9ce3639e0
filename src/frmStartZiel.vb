' Shows routes handed over as one delimited string in a two-column list, lets the user sort by
' clicking a column header, and sends a SwitchRoute command for the selected row together with the
' index chosen in cmbAblauf. SetRoutes fills the list and Load builds the columns, so SetRoutes
' can run before or after the form is shown. While the form is open, Timer1 keeps cmdWend in step
' with the LokRichtung of the ControlWDP.LokListe entry whose ID equals LocStartZiel. SortWrapper
' pairs each item with the clicked column for sorting, and ColHeader remembers each column's
' current sort direction.
Imports System.Runtime.InteropServices
Public Class frmStartZiel

#Region " Windows Form-Designer-generierter Code "

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.

    End Sub

#End Region

    Private Sub cmdSwitch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSwitch.Click
        Dim FSID As Long
        If ListView1.SelectedIndices.Count = 0 Then Return
        ' Tag holds the signed ID stored by SetRoutes, so a negative ID is sent with its sign even
        ' though the list shows only its absolute value.
        FSID = CLng(Val(ListView1.Items.Item(ListView1.SelectedIndices.Item(0)).Tag))
        ' For ID -12 with the second cmbAblauf entry selected, this sends "[Command SwitchRoute
        ' -12;1]".
        ControlWDP.Send("[Command SwitchRoute " & Format$(FSID, "") & ";" & Format$(cmbAblauf.SelectedIndex, "") & "]")
        Me.Close()
    End Sub
    Private Sub frmStartZiel_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Stops the timer so that Tick does not update cmdWend while the form is closing.
        Timer1.Enabled = False
    End Sub

    Private Sub frmStartZiel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With ListView1
            .View = View.Details
            ' Columns start with ascending True, but each click flips the flag before sorting, so
            ' the first click on a column sorts it descending.
            .Columns.Add(New ColHeader("ID", .Width / 4, HorizontalAlignment.Left, True))
            .Columns.Add(New ColHeader("Text", .Width / 3 * 2, HorizontalAlignment.Left, True))
            AddHandler .ColumnClick, AddressOf ListView1_ColumnClick
        End With
        Me.Left = ControlWDP.Left + ControlWDP.Width / 2 - Me.Width / 2
        Me.Top = ControlWDP.Top + ControlWDP.Height / 2 - Me.Height / 2
        ' Preselecting the first entry keeps the index sent by cmdSwitch from being -1.
        cmbAblauf.SelectedIndex = 0
        Timer1.Enabled = True
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Expects records of the form "id;text" joined by "|". Every record needs at least one
    ''' semicolon, because RouteSub(1) is read without a check.
    ''' </summary>
    Public Sub SetRoutes(ByVal Routes As String)
        Dim i As Integer
        Dim Routes1() As String
        Dim RouteSub() As String
        Dim item As ListViewItem
        Dim subitem As Windows.Forms.ListViewItem.ListViewSubItem
        Dim FSID As Long

        Routes1 = Routes.Split("|"c)
        ListView1.Items.Clear()

        For i = 0 To UBound(Routes1)
            RouteSub = Routes1(i).Split(";"c)
            item = New Windows.Forms.ListViewItem()
            ' Val reads a leading number, so "-7;Siding" shows "7" with image 1, and a non-numeric
            ' ID becomes 0.
            FSID = CLng(Val(RouteSub(0)))
            If FSID < 0 Then
                item.Text = Format$(Math.Abs(FSID), "")
                item.ImageIndex = 1
            Else
                item.Text = Format$(Math.Abs(FSID), "")
                item.ImageIndex = 0
            End If
            item.Tag = FSID
            subitem = New ListViewItem.ListViewSubItem
            subitem.Text = RouteSub(1)
            item.SubItems.Add(subitem)

            ListView1.Items.Add(item)
        Next
        ' Selecting the first row lets cmdSwitch act without the user picking one first.
        If ListView1.Items.Count > 0 Then ListView1.Items(0).Selected = True
    End Sub


    Private Sub ListView1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs)
        Dim pColHeader As ColHeader
        ' This cast works because Load adds only ColHeader columns.
        pColHeader = CType(ListView1.Columns(e.Column), ColHeader)
        pColHeader.ascending = Not pColHeader.ascending

        Dim numItems As Integer = ListView1.Items.Count
        ListView1.BeginUpdate()
        Dim sortwrap As System.Collections.ArrayList = New System.Collections.ArrayList()
        For i As Integer = 0 To numItems - 1
            sortwrap.Add(New SortWrapper(ListView1.Items(i), e.Column))
        Next i
        ' The comparer orders the column texts as strings, so IDs sort as text and "10" comes
        ' before "9".
        sortwrap.Sort(0, sortwrap.Count, New SortWrapper.SortComparer(pColHeader.ascending))

        ' Remove all items from the listview and then replace them in sorted order
        ListView1.Items.Clear()
        For i As Integer = 0 To numItems - 1
            ListView1.Items.Add((CType(sortwrap(i), SortWrapper)).sortItem)
        Next i
        ListView1.EndUpdate()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim i As Integer
        If Timer1.Enabled = False Then Return

        ' Every LokListe entry is checked, so if several share the ID, the last one sets the image
        ' and Tag.
        If LocStartZiel > 0 Then
            cmdWend.Visible = True
            For i = 0 To UBound(ControlWDP.LokListe)
                If ControlWDP.LokListe(i).ID = LocStartZiel Then

                    If ControlWDP.LokListe(i).LokRichtung = True Then
                        cmdWend.Image = My.Resources.minivor
                        ' The Tag holds the value that cmdWend_Click sends.
                        cmdWend.Tag = "r"
                    Else
                        cmdWend.Image = My.Resources.minirueck
                        cmdWend.Tag = "f"
                    End If
                End If
            Next
        Else
            cmdWend.Visible = False
        End If

    End Sub

    Private Sub cmdWend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWend.Click
        ' With LocStartZiel 5 and Tag "r", this sends "[Command LokDirection 5;r]".
        ControlWDP.Send(("[Command LokDirection " & Format$(LocStartZiel, "") & ";") + cmdWend.Tag + "]")
    End Sub

End Class

Public Class SortWrapper

    Friend sortItem As ListViewItem
    Friend sortColumn As Integer

    Public Class SortComparer
        Implements IComparer
        Private ascending As Boolean
        Public Sub New(ByVal asc As Boolean)
            ascending = asc
        End Sub 'New
        ''' <summary>
        ''' Compares the texts of the column chosen when the wrapper was built. Column 0 is the
        ''' item's own text.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim sw1 As SortWrapper = CType(x, SortWrapper)
            Dim sw2 As SortWrapper = CType(y, SortWrapper)

            Dim xs As String = sw1.sortItem.SubItems(sw1.sortColumn).Text
            Dim ys As String = sw2.sortItem.SubItems(sw2.sortColumn).Text
            ' Multiplying by -1 reverses the culture-aware string comparison for a descending
            ' sort.
            Return xs.CompareTo(ys) * IIf(ascending, 1, -1)
        End Function
    End Class

    Public Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
        Me.sortItem = Item
        Me.sortColumn = iColumn
    End Sub 'New

    Public ReadOnly Property Text() As String
        Get
            Return sortItem.SubItems(sortColumn).Text
        End Get
    End Property 'Text
End Class 'SortWrapper

Public Class ColHeader

    Inherits ColumnHeader


    ''' <summary>
    ''' Holds this column's current direction, which ListView1_ColumnClick toggles on every click.
    ''' </summary>
    Public ascending As Boolean
    Public Sub New(ByVal text As String, ByVal width As Integer, ByVal align As HorizontalAlignment, ByVal asc As Boolean)

        Me.Text = text
        Me.Width = width
        Me.TextAlign = align
        ascending = asc

    End Sub 'New

End Class
