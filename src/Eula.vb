''' <summary>
''' Shows the bundled license text with localized captions; accepting records consent in the shared
''' LicenseOK flag and closes the form.
''' </summary>
Public Class Eula
    ''' <summary>
    ''' Rejecting stops the whole application immediately with End, skipping normal form shutdown.
    ''' </summary>
    Private Sub mnuFalse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFalse.Click
        End
    End Sub

    Private Sub mnuOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOK.Click
        LicenseOK = True
        Me.Close()
    End Sub

    Private Sub Eula_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = CStr(GetLocalizedString("Lizenzvereinbarung", "License agreement"))
        Me.mnuOK.Text = CStr(GetLocalizedString("Annehmen", "Accept"))
        Me.mnuFalse.Text = CStr(GetLocalizedString("Ablehnen", "Reject"))

        Me.txtEula.Text = My.Resources.Resources.EULA
    End Sub
End Class
