Partial Class WDPRemoteControlPDA
    Inherits System.Windows.Forms.Form

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.Label
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents cmdMenu As System.Windows.Forms.MenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents PicRichtung As System.Windows.Forms.PictureBox
    Friend WithEvents HIndicatorIst As System.Windows.Forms.PictureBox
    Friend WithEvents HIndicatorSoll As System.Windows.Forms.PictureBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WDPRemoteControlPDA))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu()
        Me.cmdMenu = New System.Windows.Forms.MenuItem()
        Me.cmdSortLok = New System.Windows.Forms.MenuItem()
        Me.cmdSortID = New System.Windows.Forms.MenuItem()
        Me.cmdSortBeschreibung = New System.Windows.Forms.MenuItem()
        Me.cmdSortBaureihe = New System.Windows.Forms.MenuItem()
        Me.cmdSortAdresse = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.cmdSort1 = New System.Windows.Forms.MenuItem()
        Me.cmdSort2 = New System.Windows.Forms.MenuItem()
        Me.MenuItem6 = New System.Windows.Forms.MenuItem()
        Me.mnuAutomatic = New System.Windows.Forms.MenuItem()
        Me.cmdReloadTrack = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.mnuStandBy = New System.Windows.Forms.MenuItem()
        Me.cmdVibra = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.cmdSuche = New System.Windows.Forms.MenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.Label()
        Me.Timer2 = New System.Windows.Forms.Timer()
        Me.picDigiNr = New System.Windows.Forms.Panel()
        Me.lblSuchBaureihe = New System.Windows.Forms.Label()
        Me.lblDigiNr = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.lblKMH = New System.Windows.Forms.Label()
        Me.cmbLoks = New System.Windows.Forms.ComboBox()
        Me.tabLok = New System.Windows.Forms.Panel()
        Me.txtSucheLok = New System.Windows.Forms.TextBox()
        Me.picHalt2 = New System.Windows.Forms.PictureBox()
        Me.picDeckIst = New System.Windows.Forms.PictureBox()
        Me.picDeckSoll = New System.Windows.Forms.PictureBox()
        Me.PicRichtung = New System.Windows.Forms.PictureBox()
        Me.HIndicatorIst = New System.Windows.Forms.PictureBox()
        Me.HIndicatorSoll = New System.Windows.Forms.PictureBox()
        Me.picRueck = New System.Windows.Forms.PictureBox()
        Me.PicVor = New System.Windows.Forms.PictureBox()
        Me.FDF16 = New System.Windows.Forms.PictureBox()
        Me.FDF15 = New System.Windows.Forms.PictureBox()
        Me.FDF14 = New System.Windows.Forms.PictureBox()
        Me.FDF13 = New System.Windows.Forms.PictureBox()
        Me.FDF12 = New System.Windows.Forms.PictureBox()
        Me.FDF11 = New System.Windows.Forms.PictureBox()
        Me.FDF10 = New System.Windows.Forms.PictureBox()
        Me.FDF9 = New System.Windows.Forms.PictureBox()
        Me.FDF8 = New System.Windows.Forms.PictureBox()
        Me.FDF7 = New System.Windows.Forms.PictureBox()
        Me.FDF6 = New System.Windows.Forms.PictureBox()
        Me.FDF5 = New System.Windows.Forms.PictureBox()
        Me.FDF4 = New System.Windows.Forms.PictureBox()
        Me.FDF3 = New System.Windows.Forms.PictureBox()
        Me.FDF2 = New System.Windows.Forms.PictureBox()
        Me.FDF1 = New System.Windows.Forms.PictureBox()
        Me.FDF0 = New System.Windows.Forms.PictureBox()
        Me.picHalt = New System.Windows.Forms.PictureBox()
        Me.picDot = New System.Windows.Forms.PictureBox()
        Me.picSlider = New System.Windows.Forms.PictureBox()
        Me.F16 = New System.Windows.Forms.PictureBox()
        Me.F15 = New System.Windows.Forms.PictureBox()
        Me.F14 = New System.Windows.Forms.PictureBox()
        Me.F13 = New System.Windows.Forms.PictureBox()
        Me.F12 = New System.Windows.Forms.PictureBox()
        Me.F11 = New System.Windows.Forms.PictureBox()
        Me.F10 = New System.Windows.Forms.PictureBox()
        Me.F9 = New System.Windows.Forms.PictureBox()
        Me.F8 = New System.Windows.Forms.PictureBox()
        Me.F7 = New System.Windows.Forms.PictureBox()
        Me.F6 = New System.Windows.Forms.PictureBox()
        Me.F5 = New System.Windows.Forms.PictureBox()
        Me.F4 = New System.Windows.Forms.PictureBox()
        Me.F3 = New System.Windows.Forms.PictureBox()
        Me.F2 = New System.Windows.Forms.PictureBox()
        Me.F1 = New System.Windows.Forms.PictureBox()
        Me.F0 = New System.Windows.Forms.PictureBox()
        Me.picSymbole = New System.Windows.Forms.PictureBox()
        Me.picTacho = New System.Windows.Forms.PictureBox()
        Me.picBackGround = New System.Windows.Forms.PictureBox()
        Me.panelTab = New System.Windows.Forms.Panel()
        Me.prgWindow = New System.Windows.Forms.Panel()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.tabKeyB = New System.Windows.Forms.Panel()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.txtSucheKeyB = New System.Windows.Forms.TextBox()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.picKeyB = New System.Windows.Forms.PictureBox()
        Me.tabRMK = New System.Windows.Forms.Panel()
        Me.txtSucheRMK = New System.Windows.Forms.TextBox()
        Me.picRMK = New System.Windows.Forms.PictureBox()
        Me.tabTask = New System.Windows.Forms.Panel()
        Me.lstTask = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.picDigiNr.SuspendLayout()
        Me.tabLok.SuspendLayout()
        Me.panelTab.SuspendLayout()
        Me.prgWindow.SuspendLayout()
        Me.tabKeyB.SuspendLayout()
        Me.tabRMK.SuspendLayout()
        Me.tabTask.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.cmdMenu)
        Me.mainMenu1.MenuItems.Add(Me.cmdSuche)
        '
        'cmdMenu
        '
        Me.cmdMenu.MenuItems.Add(Me.cmdSortLok)
        Me.cmdMenu.MenuItems.Add(Me.MenuItem4)
        Me.cmdMenu.MenuItems.Add(Me.MenuItem6)
        Me.cmdMenu.MenuItems.Add(Me.mnuAutomatic)
        Me.cmdMenu.MenuItems.Add(Me.cmdReloadTrack)
        Me.cmdMenu.MenuItems.Add(Me.MenuItem2)
        Me.cmdMenu.MenuItems.Add(Me.mnuStandBy)
        Me.cmdMenu.MenuItems.Add(Me.cmdVibra)
        Me.cmdMenu.MenuItems.Add(Me.MenuItem5)
        Me.cmdMenu.MenuItems.Add(Me.mnuExit)
        resources.ApplyResources(Me.cmdMenu, "cmdMenu")
        '
        'cmdSortLok
        '
        Me.cmdSortLok.MenuItems.Add(Me.cmdSortID)
        Me.cmdSortLok.MenuItems.Add(Me.cmdSortBeschreibung)
        Me.cmdSortLok.MenuItems.Add(Me.cmdSortBaureihe)
        Me.cmdSortLok.MenuItems.Add(Me.cmdSortAdresse)
        resources.ApplyResources(Me.cmdSortLok, "cmdSortLok")
        '
        'cmdSortID
        '
        resources.ApplyResources(Me.cmdSortID, "cmdSortID")
        '
        'cmdSortBeschreibung
        '
        resources.ApplyResources(Me.cmdSortBeschreibung, "cmdSortBeschreibung")
        '
        'cmdSortBaureihe
        '
        resources.ApplyResources(Me.cmdSortBaureihe, "cmdSortBaureihe")
        '
        'cmdSortAdresse
        '
        resources.ApplyResources(Me.cmdSortAdresse, "cmdSortAdresse")
        ' 
        'MenuItem4
        ' 
        Me.MenuItem4.MenuItems.Add(Me.cmdSort1)
        Me.MenuItem4.MenuItems.Add(Me.cmdSort2)
        resources.ApplyResources(Me.MenuItem4, "MenuItem4")
        ' 
        'cmdSort1
        ' 
        resources.ApplyResources(Me.cmdSort1, "cmdSort1")
        ' 
        'cmdSort2
        ' 
        resources.ApplyResources(Me.cmdSort2, "cmdSort2")
        ' 
        'MenuItem6
        '   
        resources.ApplyResources(Me.MenuItem6, "MenuItem6")
        ' 
        ' mnuAutomatic
        ' 
        resources.ApplyResources(Me.mnuAutomatic, "mnuAutomatic")
        '
        'cmdReloadTrack
        '
        resources.ApplyResources(Me.cmdReloadTrack, "cmdReloadTrack")
        ' 
        'MenuItem2
        ' 
        resources.ApplyResources(Me.MenuItem2, "MenuItem2")
        ' 
        ' mnuStandBy
        ' 
        resources.ApplyResources(Me.mnuStandBy, "mnuStandBy")
        '
        'cmdVibra
        '
        resources.ApplyResources(Me.cmdVibra, "cmdVibra")
        '
        'MenuItem5
        '
        resources.ApplyResources(Me.MenuItem5, "MenuItem5")
        '
        'mnuExit
        '
        resources.ApplyResources(Me.mnuExit, "mnuExit")
        '
        'cmdSuche
        '
        resources.ApplyResources(Me.cmdSuche, "cmdSuche")
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        '
        'picDigiNr
        '
        Me.picDigiNr.BackColor = System.Drawing.Color.Black
        Me.picDigiNr.Controls.Add(Me.lblSuchBaureihe)
        Me.picDigiNr.Controls.Add(Me.lblDigiNr)
        resources.ApplyResources(Me.picDigiNr, "picDigiNr")
        Me.picDigiNr.Name = "picDigiNr"
        '
        'lblSuchBaureihe
        '
        Me.lblSuchBaureihe.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblSuchBaureihe, "lblSuchBaureihe")
        Me.lblSuchBaureihe.Name = "lblSuchBaureihe"
        '
        'lblDigiNr
        '
        resources.ApplyResources(Me.lblDigiNr, "lblDigiNr")
        Me.lblDigiNr.ForeColor = System.Drawing.Color.White
        Me.lblDigiNr.Name = "lblDigiNr"
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'lblKMH
        '
        Me.lblKMH.BackColor = System.Drawing.Color.Gray
        resources.ApplyResources(Me.lblKMH, "lblKMH")
        Me.lblKMH.ForeColor = System.Drawing.Color.White
        Me.lblKMH.Name = "lblKMH"
        '
        'cmbLoks
        '
        resources.ApplyResources(Me.cmbLoks, "cmbLoks")
        Me.cmbLoks.Name = "cmbLoks"
        '
        'tabLok
        '
        Me.tabLok.Controls.Add(Me.picDigiNr)
        Me.tabLok.Controls.Add(Me.cmbLoks)
        Me.tabLok.Controls.Add(Me.txtSucheLok)
        Me.tabLok.Controls.Add(Me.picHalt2)
        Me.tabLok.Controls.Add(Me.picDeckIst)
        Me.tabLok.Controls.Add(Me.picDeckSoll)
        Me.tabLok.Controls.Add(Me.PicRichtung)
        Me.tabLok.Controls.Add(Me.HIndicatorIst)
        Me.tabLok.Controls.Add(Me.HIndicatorSoll)
        Me.tabLok.Controls.Add(Me.TextBox1)
        Me.tabLok.Controls.Add(Me.picRueck)
        Me.tabLok.Controls.Add(Me.PicVor)
        Me.tabLok.Controls.Add(Me.FDF16)
        Me.tabLok.Controls.Add(Me.FDF15)
        Me.tabLok.Controls.Add(Me.FDF14)
        Me.tabLok.Controls.Add(Me.FDF13)
        Me.tabLok.Controls.Add(Me.FDF12)
        Me.tabLok.Controls.Add(Me.FDF11)
        Me.tabLok.Controls.Add(Me.FDF10)
        Me.tabLok.Controls.Add(Me.FDF9)
        Me.tabLok.Controls.Add(Me.FDF8)
        Me.tabLok.Controls.Add(Me.FDF7)
        Me.tabLok.Controls.Add(Me.FDF6)
        Me.tabLok.Controls.Add(Me.FDF5)
        Me.tabLok.Controls.Add(Me.FDF4)
        Me.tabLok.Controls.Add(Me.FDF3)
        Me.tabLok.Controls.Add(Me.FDF2)
        Me.tabLok.Controls.Add(Me.FDF1)
        Me.tabLok.Controls.Add(Me.FDF0)
        Me.tabLok.Controls.Add(Me.picHalt)
        Me.tabLok.Controls.Add(Me.lblKMH)
        Me.tabLok.Controls.Add(Me.picDot)
        Me.tabLok.Controls.Add(Me.picSlider)
        Me.tabLok.Controls.Add(Me.F16)
        Me.tabLok.Controls.Add(Me.F15)
        Me.tabLok.Controls.Add(Me.F14)
        Me.tabLok.Controls.Add(Me.F13)
        Me.tabLok.Controls.Add(Me.F12)
        Me.tabLok.Controls.Add(Me.F11)
        Me.tabLok.Controls.Add(Me.F10)
        Me.tabLok.Controls.Add(Me.F9)
        Me.tabLok.Controls.Add(Me.F8)
        Me.tabLok.Controls.Add(Me.F7)
        Me.tabLok.Controls.Add(Me.F6)
        Me.tabLok.Controls.Add(Me.F5)
        Me.tabLok.Controls.Add(Me.F4)
        Me.tabLok.Controls.Add(Me.F3)
        Me.tabLok.Controls.Add(Me.F2)
        Me.tabLok.Controls.Add(Me.F1)
        Me.tabLok.Controls.Add(Me.F0)
        Me.tabLok.Controls.Add(Me.picSymbole)
        Me.tabLok.Controls.Add(Me.picTacho)
        Me.tabLok.Controls.Add(Me.picBackGround)
        resources.ApplyResources(Me.tabLok, "tabLok")
        Me.tabLok.Name = "tabLok"
        '
        'txtSucheLok
        '
        resources.ApplyResources(Me.txtSucheLok, "txtSucheLok")
        Me.txtSucheLok.Name = "txtSucheLok"
        '
        'picHalt2
        '
        Me.picHalt2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picHalt2, "picHalt2")
        Me.picHalt2.Name = "picHalt2"
        '
        'picDeckIst
        '
        resources.ApplyResources(Me.picDeckIst, "picDeckIst")
        Me.picDeckIst.Name = "picDeckIst"
        '
        'picDeckSoll
        '
        resources.ApplyResources(Me.picDeckSoll, "picDeckSoll")
        Me.picDeckSoll.Name = "picDeckSoll"
        '
        'PicRichtung
        '
        Me.PicRichtung.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PicRichtung, "PicRichtung")
        Me.PicRichtung.Name = "PicRichtung"
        '
        'HIndicatorIst
        '
        resources.ApplyResources(Me.HIndicatorIst, "HIndicatorIst")
        Me.HIndicatorIst.Name = "HIndicatorIst"
        '
        'HIndicatorSoll
        '
        resources.ApplyResources(Me.HIndicatorSoll, "HIndicatorSoll")
        Me.HIndicatorSoll.Name = "HIndicatorSoll"
        '
        'picRueck
        '
        Me.picRueck.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picRueck, "picRueck")
        Me.picRueck.Name = "picRueck"
        '
        'PicVor
        '
        Me.PicVor.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PicVor, "PicVor")
        Me.PicVor.Name = "PicVor"
        '
        'FDF16
        '
        Me.FDF16.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF16, "FDF16")
        Me.FDF16.Name = "FDF16"
        '
        'FDF15
        '
        Me.FDF15.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF15, "FDF15")
        Me.FDF15.Name = "FDF15"
        '
        'FDF14
        '
        Me.FDF14.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF14, "FDF14")
        Me.FDF14.Name = "FDF14"
        '
        'FDF13
        '
        Me.FDF13.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF13, "FDF13")
        Me.FDF13.Name = "FDF13"
        '
        'FDF12
        '
        Me.FDF12.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF12, "FDF12")
        Me.FDF12.Name = "FDF12"
        '
        'FDF11
        '
        Me.FDF11.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF11, "FDF11")
        Me.FDF11.Name = "FDF11"
        '
        'FDF10
        '
        Me.FDF10.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF10, "FDF10")
        Me.FDF10.Name = "FDF10"
        '
        'FDF9
        '
        Me.FDF9.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF9, "FDF9")
        Me.FDF9.Name = "FDF9"
        '
        'FDF8
        '
        Me.FDF8.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF8, "FDF8")
        Me.FDF8.Name = "FDF8"
        '
        'FDF7
        '
        Me.FDF7.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF7, "FDF7")
        Me.FDF7.Name = "FDF7"
        '
        'FDF6
        '
        Me.FDF6.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF6, "FDF6")
        Me.FDF6.Name = "FDF6"
        '
        'FDF5
        '
        Me.FDF5.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF5, "FDF5")
        Me.FDF5.Name = "FDF5"
        '
        'FDF4
        '
        Me.FDF4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF4, "FDF4")
        Me.FDF4.Name = "FDF4"
        '
        'FDF3
        '
        Me.FDF3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF3, "FDF3")
        Me.FDF3.Name = "FDF3"
        '
        'FDF2
        '
        Me.FDF2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF2, "FDF2")
        Me.FDF2.Name = "FDF2"
        '
        'FDF1
        '
        Me.FDF1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF1, "FDF1")
        Me.FDF1.Name = "FDF1"
        '
        'FDF0
        '
        Me.FDF0.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.FDF0, "FDF0")
        Me.FDF0.Name = "FDF0"
        '
        'picHalt
        '
        Me.picHalt.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picHalt, "picHalt")
        Me.picHalt.Name = "picHalt"
        '
        'picDot
        '
        resources.ApplyResources(Me.picDot, "picDot")
        Me.picDot.Name = "picDot"
        '
        'picSlider
        '
        Me.picSlider.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picSlider, "picSlider")
        Me.picSlider.Name = "picSlider"
        '
        'F16
        '
        Me.F16.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F16, "F16")
        Me.F16.Name = "F16"
        '
        'F15
        '
        Me.F15.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F15, "F15")
        Me.F15.Name = "F15"
        '
        'F14
        '
        Me.F14.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F14, "F14")
        Me.F14.Name = "F14"
        '
        'F13
        '
        Me.F13.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F13, "F13")
        Me.F13.Name = "F13"
        '
        'F12
        '
        Me.F12.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F12, "F12")
        Me.F12.Name = "F12"
        '
        'F11
        '
        Me.F11.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F11, "F11")
        Me.F11.Name = "F11"
        '
        'F10
        '
        Me.F10.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F10, "F10")
        Me.F10.Name = "F10"
        '
        'F9
        '
        Me.F9.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F9, "F9")
        Me.F9.Name = "F9"
        '
        'F8
        '
        Me.F8.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F8, "F8")
        Me.F8.Name = "F8"
        '
        'F7
        '
        Me.F7.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F7, "F7")
        Me.F7.Name = "F7"
        '
        'F6
        '
        Me.F6.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F6, "F6")
        Me.F6.Name = "F6"
        '
        'F5
        '
        Me.F5.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F5, "F5")
        Me.F5.Name = "F5"
        '
        'F4
        '
        Me.F4.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F4, "F4")
        Me.F4.Name = "F4"
        '
        'F3
        '
        Me.F3.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F3, "F3")
        Me.F3.Name = "F3"
        '
        'F2
        '
        Me.F2.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F2, "F2")
        Me.F2.Name = "F2"
        '
        'F1
        '
        Me.F1.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F1, "F1")
        Me.F1.Name = "F1"
        '
        'F0
        '
        Me.F0.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        resources.ApplyResources(Me.F0, "F0")
        Me.F0.Name = "F0"
        '
        'picSymbole
        '
        resources.ApplyResources(Me.picSymbole, "picSymbole")
        Me.picSymbole.Name = "picSymbole"
        '
        'picTacho
        '
        Me.picTacho.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picTacho, "picTacho")
        Me.picTacho.Name = "picTacho"
        '
        'picBackGround
        '
        resources.ApplyResources(Me.picBackGround, "picBackGround")
        Me.picBackGround.Name = "picBackGround"
        '
        'panelTab
        '
        Me.Controls.Add(Me.prgWindow)
        resources.ApplyResources(Me.panelTab, "panelTab")
        Me.panelTab.Name = "panelTab"
        '
        'prgWindow
        '
        Me.prgWindow.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.prgWindow.Controls.Add(Me.ProgressBar1)
        Me.prgWindow.Controls.Add(Me.lblProgress)
        resources.ApplyResources(Me.prgWindow, "prgWindow")
        Me.prgWindow.Name = "prgWindow"
        '
        'ProgressBar1
        '
        resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
        Me.ProgressBar1.Name = "ProgressBar1"
        '
        'lblProgress
        '
        resources.ApplyResources(Me.lblProgress, "lblProgress")
        Me.lblProgress.ForeColor = System.Drawing.Color.White
        Me.lblProgress.Name = "lblProgress"
        '
        'tabKeyB
        '
        Me.tabKeyB.BackColor = System.Drawing.Color.Black
        Me.tabKeyB.Controls.Add(Me.HScrollBar1)
        Me.tabKeyB.Controls.Add(Me.txtSucheKeyB)
        Me.tabKeyB.Controls.Add(Me.VScrollBar1)
        Me.tabKeyB.Controls.Add(Me.ToolStripStatusLabel1)
        Me.tabKeyB.Controls.Add(Me.picKeyB)
        resources.ApplyResources(Me.tabKeyB, "tabKeyB")
        Me.tabKeyB.Name = "tabKeyB"
        '
        'HScrollBar1
        '
        resources.ApplyResources(Me.HScrollBar1, "HScrollBar1")
        Me.HScrollBar1.Name = "HScrollBar1"
        '
        'txtSucheKeyB
        '
        resources.ApplyResources(Me.txtSucheKeyB, "txtSucheKeyB")
        Me.txtSucheKeyB.Name = "txtSucheKeyB"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.LargeChange = 5
        resources.ApplyResources(Me.VScrollBar1, "VScrollBar1")
        Me.VScrollBar1.Maximum = 5
        Me.VScrollBar1.Minimum = 1
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Value = 5
        '
        'picKeyB
        '
        resources.ApplyResources(Me.picKeyB, "picKeyB")
        Me.picKeyB.Name = "picKeyB"
        '
        'tabRMK
        '
        Me.tabRMK.Controls.Add(Me.txtSucheRMK)
        Me.tabRMK.Controls.Add(Me.picRMK)
        resources.ApplyResources(Me.tabRMK, "tabRMK")
        Me.tabRMK.Name = "tabRMK"
        '
        'txtSucheRMK
        '
        resources.ApplyResources(Me.txtSucheRMK, "txtSucheRMK")
        Me.txtSucheRMK.Name = "txtSucheRMK"
        '
        'picRMK
        '
        resources.ApplyResources(Me.picRMK, "picRMK")
        Me.picRMK.Name = "picRMK"
        '
        'tabTask
        '
        Me.tabTask.Controls.Add(Me.lstTask)
        resources.ApplyResources(Me.tabTask, "tabTask")
        Me.tabTask.Name = "tabTask"
        '
        'lstTask
        '
        Me.lstTask.BackColor = System.Drawing.Color.Black
        Me.lstTask.CheckBoxes = True
        Me.lstTask.Columns.Add(Me.ColumnHeader1)
        Me.lstTask.Columns.Add(Me.ColumnHeader2)
        resources.ApplyResources(Me.lstTask, "lstTask")
        Me.lstTask.ForeColor = System.Drawing.Color.White
        Me.lstTask.FullRowSelect = True
        Me.lstTask.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstTask.Name = "lstTask"
        Me.lstTask.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'WDPRemoteControlPDA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.Controls.Add(Me.tabTask)
        Me.Controls.Add(Me.panelTab)
        Me.Controls.Add(Me.tabLok)
        Me.Controls.Add(Me.tabRMK)
        Me.Controls.Add(Me.tabKeyB)
        Me.KeyPreview = True
        Me.Menu = Me.mainMenu1
        Me.MinimizeBox = False
        Me.Name = "WDPRemoteControlPDA"
        Me.picDigiNr.ResumeLayout(False)
        Me.tabLok.ResumeLayout(False)
        Me.panelTab.ResumeLayout(False)
        Me.prgWindow.ResumeLayout(False)
        Me.tabKeyB.ResumeLayout(False)
        Me.tabRMK.ResumeLayout(False)
        Me.tabTask.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
