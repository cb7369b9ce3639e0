<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WDPRemoteStartupPDA
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WDPRemoteStartupPDA))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuGplan = New System.Windows.Forms.MenuItem()
        Me.mnuGplanEnabled = New System.Windows.Forms.MenuItem()
        Me.cmdClose = New System.Windows.Forms.MenuItem()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtWDPPort = New System.Windows.Forms.TextBox()
        Me.txtIPWDP = New System.Windows.Forms.TextBox()
        Me.cmdConnect = New System.Windows.Forms.Button()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblIPs = New System.Windows.Forms.Label()
        Me.picExit = New System.Windows.Forms.PictureBox()
        Me.picBackGround = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.mnuGplan)
        '
        'mnuGplan
        '
        Me.mnuGplan.MenuItems.Add(Me.mnuGplanEnabled)
        Me.mnuGplan.MenuItems.Add(Me.cmdClose)
        resources.ApplyResources(Me.mnuGplan, "mnuGplan")
        '
        'mnuGplanEnabled
        '
        resources.ApplyResources(Me.mnuGplanEnabled, "mnuGplanEnabled")
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'txtWDPPort
        '
        Me.txtWDPPort.BackColor = System.Drawing.Color.White
        Me.txtWDPPort.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.txtWDPPort, "txtWDPPort")
        Me.txtWDPPort.Name = "txtWDPPort"
        '
        'txtIPWDP
        '
        Me.txtIPWDP.BackColor = System.Drawing.Color.White
        Me.txtIPWDP.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.txtIPWDP, "txtIPWDP")
        Me.txtIPWDP.Name = "txtIPWDP"
        '
        'cmdConnect
        '
        Me.cmdConnect.BackColor = System.Drawing.Color.White
        Me.cmdConnect.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.cmdConnect, "cmdConnect")
        Me.cmdConnect.Name = "cmdConnect"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Name = "Label2"
        '
        'lblIPs
        '
        Me.lblIPs.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblIPs, "lblIPs")
        Me.lblIPs.Name = "lblIPs"
        '
        'picExit
        '
        resources.ApplyResources(Me.picExit, "picExit")
        Me.picExit.Name = "picExit"
        '
        'picBackGround
        '
        Me.picBackGround.BackColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.picBackGround, "picBackGround")
        Me.picBackGround.Name = "picBackGround"
        '
        'WDPRemoteStartupPDA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.lblIPs)
        Me.Controls.Add(Me.picExit)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtWDPPort)
        Me.Controls.Add(Me.txtIPWDP)
        Me.Controls.Add(Me.ToolStripStatusLabel1)
        Me.Controls.Add(Me.cmdConnect)
        Me.Controls.Add(Me.picBackGround)
        Me.Menu = Me.mainMenu1
        Me.Name = "WDPRemoteStartupPDA"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picBackGround As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtWDPPort As System.Windows.Forms.TextBox
    Friend WithEvents txtIPWDP As System.Windows.Forms.TextBox
    Friend WithEvents cmdConnect As System.Windows.Forms.Button
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents picExit As System.Windows.Forms.PictureBox
    Friend WithEvents lblIPs As System.Windows.Forms.Label
    Friend WithEvents mnuGplan As System.Windows.Forms.MenuItem
    Friend WithEvents cmdClose As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGplanEnabled As System.Windows.Forms.MenuItem
End Class
