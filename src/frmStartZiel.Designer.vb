<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStartZiel
    Inherits System.Windows.Forms.Form

    'Form überschreibt Dispose, die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStartZiel))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList()
        Me.cmbAblauf = New System.Windows.Forms.ComboBox()
        Me.cmdSwitch = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdWend = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.BackColor = System.Drawing.Color.White
        Me.ListView1.ForeColor = System.Drawing.Color.Black
        Me.ListView1.FullRowSelect = True
        resources.ApplyResources(Me.ListView1, "ListView1")
        Me.ListView1.Name = "ListView1"
        Me.ListView1.SmallImageList = Me.ImageList1
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ImageList1
        '
        resources.ApplyResources(Me.ImageList1, "ImageList1")
        Me.ImageList1.Images.Clear()
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ImageList1.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        '
        'cmbAblauf
        '
        Me.cmbAblauf.BackColor = System.Drawing.Color.White
        Me.cmbAblauf.ForeColor = System.Drawing.Color.Black
        Me.cmbAblauf.Items.Add(resources.GetString("cmbAblauf.Items"))
        Me.cmbAblauf.Items.Add(resources.GetString("cmbAblauf.Items1"))
        Me.cmbAblauf.Items.Add(resources.GetString("cmbAblauf.Items2"))
        Me.cmbAblauf.Items.Add(resources.GetString("cmbAblauf.Items3"))
        resources.ApplyResources(Me.cmbAblauf, "cmbAblauf")
        Me.cmbAblauf.Name = "cmbAblauf"
        '
        'cmdSwitch
        '
        Me.cmdSwitch.BackColor = System.Drawing.Color.White
        Me.cmdSwitch.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.cmdSwitch, "cmdSwitch")
        Me.cmdSwitch.Name = "cmdSwitch"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.White
        Me.cmdCancel.ForeColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.cmdCancel, "cmdCancel")
        Me.cmdCancel.Name = "cmdCancel"
        '
        'cmdWend
        '
        Me.cmdWend.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me.cmdWend, "cmdWend")
        Me.cmdWend.Name = "cmdWend"
        '
        'Timer1
        '
        Me.Timer1.Interval = 300
        '
        'frmStartZiel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdWend)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSwitch)
        Me.Controls.Add(Me.cmbAblauf)
        Me.Controls.Add(Me.ListView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Menu = Me.mainMenu1
        Me.Name = "frmStartZiel"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents cmbAblauf As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSwitch As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmdWend As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
