<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmZugDirSel
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmZugDirSel))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.picLok = New System.Windows.Forms.PictureBox
        Me.cmdWend = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lblVorhanden = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'picLok
        '
        resources.ApplyResources(Me.picLok, "picLok")
        Me.picLok.BackColor = System.Drawing.Color.White
        Me.picLok.Name = "picLok"
        '
        'cmdWend
        '
        resources.ApplyResources(Me.cmdWend, "cmdWend")
        Me.cmdWend.BackColor = System.Drawing.Color.White
        Me.cmdWend.Name = "cmdWend"
        '
        'cmdCancel
        '
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.BackColor = System.Drawing.Color.White
        Me.cmdCancel.Name = "cmdCancel"
        '
        'lblVorhanden
        '
        resources.ApplyResources(Me.lblVorhanden, "lblVorhanden")
        Me.lblVorhanden.ForeColor = System.Drawing.Color.Red
        Me.lblVorhanden.Name = "lblVorhanden"
        '
        'frmZugDirSel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ControlBox = False
        Me.Controls.Add(Me.lblVorhanden)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdWend)
        Me.Controls.Add(Me.picLok)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Menu = Me.mainMenu1
        Me.Name = "frmZugDirSel"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLok As System.Windows.Forms.PictureBox
    Friend WithEvents cmdWend As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblVorhanden As System.Windows.Forms.Label
End Class
