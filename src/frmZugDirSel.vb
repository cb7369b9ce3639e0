''' <summary>
''' Lets the user pick a direction for LokID by clicking one half of picLok: the left or right half
''' when SelectY is False, the top or bottom half when it is True, giving Dir1 or Dir2. It then
''' sends a FORCE SetZugNr command with XPan, YPan, LokID and that value. The caller must set the
''' public fields before showing the form. cmdWend instead sends LokDirection followed by a PIC
''' SetZugNr, and each exit path disposes the picture first.
''' </summary>
Public Class frmZugDirSel

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Public XPan As Integer
    Public YPan As Integer
    Public LokID As Integer
    Public SelectY As Boolean
    Public Dir1 As Integer
    Public Dir2 As Integer

    Private Sub cmdWend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWend.Click
        KillBild()
        ControlWDP.Send("[Command LokDirection " & Format$(LokID) & "]")
        ControlWDP.Send("[Command SetZugNr " & Format$(XPan) & ";" & Format$(YPan) & ";" & Format$(LokID) & ";PIC]")
        Me.Close()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        KillBild()
        Me.Close()
    End Sub

    Private Sub picLok_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picLok.MouseDown
        Dim Dir As Integer
        If SelectY = False Then
            ' With picLok 100 pixels wide, a click at X 30 selects Dir1 and a click at X 60
            ' selects Dir2.
            If e.X < picLok.Width / 2 Then
                Dir = Dir1
            Else
                Dir = Dir2
            End If
        Else
            If e.Y < picLok.Height / 2 Then
                Dir = Dir1
            Else
                Dir = Dir2
            End If
        End If

        KillBild()
        ControlWDP.Send("[Command SetZugNr " & Format$(XPan) & ";" & Format$(YPan) & ";" & Format$(LokID) & ";FORCE;" & Format$(Dir) & "]")
        Me.Close()

    End Sub

    ''' <summary>
    ''' Disposing the image and forcing a collection releases the bitmap before the form closes.
    ''' </summary>
    Private Sub KillBild()
        If Not Me.picLok.Image Is Nothing Then
            Me.picLok.Image.Dispose()
            Me.picLok.Image = Nothing
            GC.Collect()
        End If
    End Sub

    Private Sub frmZugDirSel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = ControlWDP.Left + ControlWDP.Width / 2 - Me.Width / 2
        Me.Top = ControlWDP.Top + ControlWDP.Height / 2 - Me.Height / 2
    End Sub
End Class
