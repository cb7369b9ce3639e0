Public Class frmCounter

    ' The counter cell of the track plan.
    Private XPan As Integer
    Private YPan As Integer

    ''' <summary>
    ''' Shows the value of the counter cell X, Y, which the plan keeps in its SubType.
    ''' </summary>
    Public Sub SetValues(ByVal X As Integer, ByVal Y As Integer)
        XPan = X
        YPan = Y
        txtValue.Text = Format(Plan(X, Y).SubType, "")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ControlWDP.Send("[Command SetCounter " & Format$(XPan) & ";" & Format$(YPan) & ";" & Format$(Val(txtValue.Text)) & "]")
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub frmCounter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = ControlWDP.Left + ControlWDP.Width / 2 - Me.Width / 2
        Me.Top = ControlWDP.Top + ControlWDP.Height / 2 - Me.Height / 2
    End Sub
End Class
