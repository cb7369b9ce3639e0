' Startup form of the remote client: it restores settings from WdpPda.ini beside the executable,
' lists the device's IPv4 addresses, and on Connect opens a TCP connection and shows
' WDPRemoteControlPDA modally over it. Load and Save share one fixed fourteen-line layout, so a
' new setting must take the same position in both. Load fills shared variables such as LastID,
' SortMethod, myTcpClient and networkStream, and Closing writes the settings back. The form paints
' the label texts, status text and exit icon itself onto a gradient bitmap that Resize rebuilds,
' and closing the form ends the application.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.Net.Sockets
Imports System.Drawing.Imaging
Imports System.Math
Imports System.IO

Public Class WDPRemoteStartupPDA
    ''' <summary>
    ''' Number of text lines in lblIPs: one for the heading plus one per IPv4 address. Paint uses it
    ''' to size and place the address block.
    ''' </summary>
    Private LineCount As Integer
    Dim Tastatur As New WDPRemotePDAModul.SIP
    Private Sub WDPRemoteStartupPDA_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Application.Exit()
    End Sub
    Private Sub WDPRemoteStartupPDA_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Save()
    End Sub
    ''' <summary>
    ''' Writes one value per line in the order Load reads them. Booleans are stored as "1" or "0",
    ''' and numbers are formatted with Format so that Val can parse them back.
    ''' </summary>
    Public Sub Save()
        Using myFile As New StreamWriter(path & "\WdpPda.ini")
            myFile.WriteLine(Me.txtIPWDP.Text)
            myFile.WriteLine(Me.txtWDPPort.Text)
            myFile.WriteLine(Format(LastID))
            If BlockStandBy = True Then myFile.WriteLine("1") Else myFile.WriteLine("0")
            myFile.WriteLine(Format(CurrentTab))
            myFile.WriteLine(Format(SortMethod))
            myFile.WriteLine(Format(LokSortMethod))
            If vibraOn = True Then myFile.WriteLine("1") Else myFile.WriteLine("0")
            If LicenseOK = True Then myFile.WriteLine("1") Else myFile.WriteLine("0")
            myFile.WriteLine(Format(offSetX))
            myFile.WriteLine(Format(offSetY))
            myFile.WriteLine(Format(Prozent))
            If PlanEnabled = True Then myFile.WriteLine("1") Else myFile.WriteLine("0")
            myFile.WriteLine(myGUID)
            myFile.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Defaults are set first, so any line missing from a short or absent ini file keeps its
    ''' default. Only a file of all fourteen lines restores every setting.
    ''' </summary>
    Private Sub WDPRemoteStartupPDA_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sZeile As String
        ' Location is the executable's file, so the settings file sits next to the program.
        path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        LastID = 0
        CurrentTab = 0
        SortMethod = 0
        LokSortMethod = 0
        offSetX = 0
        offSetY = 0
        MainForm = Me
        LicenseOK = False
        Prozent = 100
        ' A fresh GUID is used only when the ini file has no fourteenth line. Otherwise the stored
        ' one replaces it, so the identifier stays the same across runs.
        myGUID = Guid.NewGuid.ToString
        If File.Exists(path & "\WdpPda.ini") Then
            Using sr As New StreamReader(path & "\WdpPda.ini")
                ' Each read is guarded by EndOfStream. A file written with fewer lines stops
                ' cleanly, and a non-numeric line becomes 0 through Val.
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    Me.txtIPWDP.Text = sZeile
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    Me.txtWDPPort.Text = sZeile
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    LastID = Val(sZeile)
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    If sZeile = "1" Then BlockStandBy = True Else BlockStandBy = False
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    CurrentTab = Val(sZeile)
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    SortMethod = Val(sZeile)
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    LokSortMethod = Val(sZeile)
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    If sZeile = "1" Then vibraOn = True Else vibraOn = False
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    If sZeile = "1" Then LicenseOK = True Else LicenseOK = False
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    offSetX = Val(sZeile)
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    offSetY = Val(sZeile)
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    Prozent = Val(sZeile)
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    If sZeile = "1" Then PlanEnabled = True Else PlanEnabled = False
                End If
                If sr.EndOfStream = False Then
                    sZeile = sr.ReadLine()
                    myGUID = sZeile
                End If
                sr.Close()
            End Using
        End If
        mnuGplanEnabled.Checked = PlanEnabled

        ' The EULA dialog is modal, so the form's setup pauses here until it is closed whenever
        ' the stored flag was not "1".
        If LicenseOK = False Then
            Dim frmEiditor As New Eula
            frmEiditor.ShowDialog()
            frmEiditor.Dispose()
        End If

        ' A SocketException from the name lookup is ignored. The label then shows only its
        ' heading, and LineCount stays 1.
        Try
            ' Eigenen Host-Namen abfragen
            lblIPs.Text = GetLocalizedString("IP-Adresse(n) dieses Gerätes:", "IP address(es) of this device:")
            LineCount = 1

            Dim ipEntry As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName)
            Dim Adresse As IPAddress

            For Each Adresse In ipEntry.AddressList
                ' Only IPv4 addresses are listed. With two of them, LineCount ends at 3, and Paint
                ' reserves three label heights for the block.
                If Adresse.AddressFamily = AddressFamily.InterNetwork Then
                    lblIPs.Text = lblIPs.Text + vbCrLf + Adresse.ToString
                    LineCount = LineCount + 1
                End If
            Next
        Catch ex As System.Net.Sockets.SocketException
        End Try
        Label2.ForeColor = Color.White
        Label3.ForeColor = Color.White
        ToolStripStatusLabel1.ForeColor = Color.White
        Me.txtIPWDP.TextAlign = HorizontalAlignment.Center
        Me.txtWDPPort.TextAlign = HorizontalAlignment.Center

        ' A fresh client is created at start. cmdConnect_Click creates another only if this one
        ' has been set to Nothing.
        myTcpClient = New Net.Sockets.TcpClient
    End Sub
    ''' <summary>
    ''' The button is disabled on entry and re-enabled on every exit path, so a second tap cannot
    ''' start a parallel connect while this one runs.
    ''' </summary>
    Private Sub cmdConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConnect.Click
        Tastatur.Vibrate(50)
        cmdConnect.Enabled = False
        If myTcpClient Is Nothing Then
            myTcpClient = New Net.Sockets.TcpClient
        End If

        Try
            ServerName = AddressResolve(txtIPWDP.Text)
        Catch ex As Exception
            ToolStripStatusLabel1.Text = ex.Message
            cmdConnect.Enabled = True
            Exit Sub
        End Try
        If ServerName = "" Then
            cmdConnect.Enabled = True
            Exit Sub
        End If
        ' Val reads the leading number of the text, so an empty or non-numeric port becomes 0 and
        ' passes this range check.
        If Val(txtWDPPort.Text) < 0 Or Val(txtWDPPort.Text) > 65535 Then
            ToolStripStatusLabel1.Text = GetLocalizedString("Ungültige Portnummer", "Invalid port number")
            cmdConnect.Enabled = True
            Exit Sub
        End If
        Try
            Cursor.Current = Cursors.WaitCursor
            myTcpClient.Connect(ServerName, Val(txtWDPPort.Text))
            Nachricht = ""
            ' The stream is stored in a shared variable so that the control dialog can use the
            ' connection opened here.
            networkStream = myTcpClient.GetStream
            ' The background bitmap is released before the control dialog opens, to free its
            ' memory while that dialog is in use.
            If Me.picBackGround.Image IsNot Nothing Then
                picBackGround.Image.Dispose()
                picBackGround.Image = Nothing
                GC.Collect()
            End If
            ControlWDP = New WDPRemoteControlPDA
            ' ShowDialog blocks until the control form closes. Only then are the button and cursor
            ' restored.
            ControlWDP.ShowDialog()
            ControlWDP.Dispose()
            cmdConnect.Enabled = True
            Cursor.Current = Cursors.Default
        Catch ex As ArgumentOutOfRangeException
            cmdConnect.Enabled = True
            Cursor.Current = Cursors.Default
            ToolStripStatusLabel1.Text = ex.Message
        Catch ex As Net.Sockets.SocketException
            cmdConnect.Enabled = True
            Cursor.Current = Cursors.Default
            ToolStripStatusLabel1.Text = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Closing is handled here: a tap to the right of picExit's left edge and above its bottom
    ''' edge, which is the top-right corner area, closes the form.
    ''' </summary>
    Private Sub picBackGround_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBackGround.MouseDown
        If e.X > picExit.Left And e.Y < picExit.Top + picExit.Height Then Me.Close()
    End Sub
    ''' <summary>
    ''' The label texts are drawn in white straight onto the background image and centred in each
    ''' control's rectangle.
    ''' </summary>
    Private Sub picBackGround_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBackGround.Paint
        Dim myBrush As New SolidBrush(Color.White)
        Dim myFormat As New StringFormat()
        Dim ia As ImageAttributes
        myFormat.Alignment = StringAlignment.Center
        e.Graphics.DrawString(Label2.Text, Label2.Font, myBrush, New RectangleF(Label2.Left, Label2.Top, Label2.Width, Label2.Height), myFormat)
        e.Graphics.DrawString(Label3.Text, Label3.Font, myBrush, New RectangleF(Label3.Left, Label3.Top, Label3.Width, Label3.Height), myFormat)
        ' The address block is centred horizontally and bottom-aligned 2 pixels above the client
        ' area's bottom. With a label height of 16 and LineCount 3, it is 48 pixels tall.
        e.Graphics.DrawString(Me.lblIPs.Text, Me.lblIPs.Font, myBrush, New RectangleF(Me.ClientSize.Width / 2 - Me.lblIPs.Width / 2, Me.ClientSize.Height - lblIPs.Height * LineCount - 2, Me.lblIPs.Width, Me.lblIPs.Height * LineCount), myFormat)
        e.Graphics.DrawString(ToolStripStatusLabel1.Text, ToolStripStatusLabel1.Font, myBrush, New RectangleF(ToolStripStatusLabel1.Left, ToolStripStatusLabel1.Top, ToolStripStatusLabel1.Width, ToolStripStatusLabel1.Height), myFormat)
        ia = New ImageAttributes
        ' Magenta is set as the colour key, so magenta pixels of the exit icon come out
        ' transparent over the gradient.
        ia.SetColorKey(Color.Magenta, Color.Magenta)
        e.Graphics.DrawImage(My.Resources.icon_exit, New Rectangle(Me.picExit.Left, picExit.Top, 24, 24), 0, 0, My.Resources.icon_exit.Width, My.Resources.icon_exit.Height, GraphicsUnit.Pixel, ia)
        myBrush.Dispose()
        myFormat.Dispose()
    End Sub
    ''' <summary>
    ''' Every control is centred horizontally as Width/2 minus half its width. For example, with a
    ''' width of 240, a 100-wide control gets Left 70.
    ''' </summary>
    Private Sub WDPRemoteStartupPDA_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The gradient resource is stretched over the whole form area into a 32-bit bitmap of the
        ' form's size.
        Dim bm As New Bitmap(Me.Width, Me.Height, Imaging.PixelFormat.Format32bppRgb)
        Dim rectDest As New Rectangle(0, 0, Me.Width, Me.Height)
        Dim rectSource As New Rectangle(0, 0, My.Resources.FarbVerlauf5.Width, My.Resources.FarbVerlauf5.Height)
        Using g As Graphics = Graphics.FromImage(bm)
            g.DrawImage(My.Resources.FarbVerlauf5, rectDest, rectSource, System.Drawing.GraphicsUnit.Pixel)
        End Using
        If Me.picBackGround.Image IsNot Nothing Then
            ' The bitmap of the previous size is released.
            picBackGround.Image.Dispose()
        End If
        Me.picBackGround.Image = bm
        Me.Label2.Left = Me.Width / 2 - Me.Label2.Width / 2
        Me.Label3.Left = Me.Width / 2 - Me.Label3.Width / 2
        Me.txtIPWDP.Left = Me.Width / 2 - Me.txtIPWDP.Width / 2
        Me.txtWDPPort.Left = Me.Width / 2 - Me.txtWDPPort.Width / 2
        Me.cmdConnect.Left = Me.Width / 2 - Me.cmdConnect.Width / 2
        Me.ToolStripStatusLabel1.Width = Me.Width - 6
        Me.ToolStripStatusLabel1.Left = Me.Width / 2 - Me.ToolStripStatusLabel1.Width / 2
        ' Below 80 pixels of height only the horizontal layout is updated, and the vertical
        ' positions are left unchanged.
        If Me.Height < 80 Then Exit Sub
        ' The block height runs from Label2's top to the status label's bottom, plus one lblIPs
        ' height.
        Dim shift As Integer = Me.ToolStripStatusLabel1.Top + Me.ToolStripStatusLabel1.Height - Me.Label2.Top + lblIPs.Height
        ' The target top for Label2 is half the form height minus half the block height, clamped
        ' at 0. With a height of 320 and a block of 180, that is 70.
        shift = Me.Height / 2 - shift / 2
        If shift < 0 Then shift = 0
        ' The shift is the old top minus the target top. With Label2 at 40 and a target of 70, the
        ' shift is -30, so every control moves down by 30 and keeps its spacing.
        shift = Me.Label2.Top - shift
        Me.Label2.Top = Me.Label2.Top - shift
        Me.Label3.Top = Me.Label3.Top - shift
        Me.txtIPWDP.Top = Me.txtIPWDP.Top - shift
        Me.txtWDPPort.Top = Me.txtWDPPort.Top - shift
        Me.cmdConnect.Top = Me.cmdConnect.Top - shift
        Me.ToolStripStatusLabel1.Top = Me.ToolStripStatusLabel1.Top - shift
    End Sub
    ''' <summary>
    ''' The status text is painted by picBackGround_Paint rather than shown by the label itself, so
    ''' the background has to be repainted whenever the text changes.
    ''' </summary>
    Private Sub ToolStripStatusLabel1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripStatusLabel1.TextChanged
        picBackGround.Refresh()
    End Sub
    Private Sub picExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picExit.Click
    End Sub
    Private Sub mnuGplan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGplan.Click
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The menu check mark and PlanEnabled are kept equal. Save stores PlanEnabled as the ini
    ''' file's thirteenth line, and Load restores the check mark from it.
    ''' </summary>
    Private Sub mnuGplanEnabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGplanEnabled.Click
        mnuGplanEnabled.Checked = Not (mnuGplanEnabled.Checked)
        PlanEnabled = mnuGplanEnabled.Checked
    End Sub
End Class
