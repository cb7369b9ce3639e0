<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Eula
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtEula = New System.Windows.Forms.TextBox()
        Me.mnuAccept = New System.Windows.Forms.MainMenu()
        Me.mnuOK = New System.Windows.Forms.MenuItem()
        Me.mnuFalse = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'txtEula
        '
        Me.txtEula.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtEula.Location = New System.Drawing.Point(0, 0)
        Me.txtEula.Multiline = True
        Me.txtEula.Name = "txtEula"
        Me.txtEula.ReadOnly = True
        Me.txtEula.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtEula.Size = New System.Drawing.Size(240, 268)
        Me.txtEula.TabIndex = 0
        '
        'mnuAccept
        '
        Me.mnuAccept.MenuItems.Add(Me.mnuOK)
        Me.mnuAccept.MenuItems.Add(Me.mnuFalse)
        '
        'mnuOK
        '
        Me.mnuOK.Text = "Accept"
        '
        'mnuFalse
        '
        Me.mnuFalse.Text = "Reject"
        '
        'Eula
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtEula)
        Me.Menu = Me.mnuAccept
        Me.Name = "Eula"
        Me.Text = "Licence agreement"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtEula As System.Windows.Forms.TextBox
    Private WithEvents mnuAccept As System.Windows.Forms.MainMenu
    Friend WithEvents mnuOK As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFalse As System.Windows.Forms.MenuItem
End Class
