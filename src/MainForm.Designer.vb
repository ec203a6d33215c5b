<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.MainMenu = New System.Windows.Forms.MenuStrip()
        Me.ConnectMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyrightLabel = New System.Windows.Forms.Label()
        Me.VMUMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SaveVMUMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreVMUMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ViewVMUMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.vmu_sav_dlg = New System.Windows.Forms.SaveFileDialog()
        Me.TickTimer = New System.Windows.Forms.Timer(Me.components)
        Me.vmu_opn_dlg = New System.Windows.Forms.OpenFileDialog()
        Me.VMUProgress = New Framework.Controls.XpProgressBar()
        Me.RumbleImage = New System.Windows.Forms.PictureBox()
        Me.ClockImage = New System.Windows.Forms.PictureBox()
        Me.BeeperImage = New System.Windows.Forms.PictureBox()
        Me.DevicePicture = New System.Windows.Forms.PictureBox()
        Me.InfoPictureBox = New System.Windows.Forms.PictureBox()
        Me.ConPort = New System.IO.Ports.SerialPort(Me.components)
        Me.MainMenu.SuspendLayout()
        Me.VMUMenu.SuspendLayout()
        CType(Me.RumbleImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClockImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BeeperImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DevicePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectMenuItem})
        Me.MainMenu.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.Padding = New System.Windows.Forms.Padding(7, 2, 0, 2)
        Me.MainMenu.Size = New System.Drawing.Size(315, 25)
        Me.MainMenu.TabIndex = 0
        Me.MainMenu.Text = "MenuStrip1"
        '
        'ConnectMenuItem
        '
        Me.ConnectMenuItem.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.ConnectMenuItem.Name = "ConnectMenuItem"
        Me.ConnectMenuItem.Size = New System.Drawing.Size(67, 21)
        Me.ConnectMenuItem.Text = "Connect"
        '
        'CopyrightLabel
        '
        Me.CopyrightLabel.AutoSize = True
        Me.CopyrightLabel.BackColor = System.Drawing.Color.Transparent
        Me.CopyrightLabel.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.CopyrightLabel.Location = New System.Drawing.Point(101, 334)
        Me.CopyrightLabel.Name = "CopyrightLabel"
        Me.CopyrightLabel.Size = New System.Drawing.Size(131, 13)
        Me.CopyrightLabel.TabIndex = 12
        Me.CopyrightLabel.Text = "© 2017 - Jalrano Telveno"
        '
        'VMUMenu
        '
        Me.VMUMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveVMUMenuItem, Me.RestoreVMUMenuItem, Me.ToolStripSeparator1, Me.ViewVMUMenuItem})
        Me.VMUMenu.Name = "VMUMenu"
        Me.VMUMenu.Size = New System.Drawing.Size(151, 76)
        '
        'SaveVMUMenuItem
        '
        Me.SaveVMUMenuItem.Image = Global.DreamConn_Utility.My.Resources.Resources.download
        Me.SaveVMUMenuItem.Name = "SaveVMUMenuItem"
        Me.SaveVMUMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.SaveVMUMenuItem.Text = "Save VMU"
        '
        'RestoreVMUMenuItem
        '
        Me.RestoreVMUMenuItem.Image = Global.DreamConn_Utility.My.Resources.Resources.upload
        Me.RestoreVMUMenuItem.Name = "RestoreVMUMenuItem"
        Me.RestoreVMUMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.RestoreVMUMenuItem.Text = "Restore VMU"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(147, 6)
        '
        'ViewVMUMenuItem
        '
        Me.ViewVMUMenuItem.Image = Global.DreamConn_Utility.My.Resources.Resources.openvmu
        Me.ViewVMUMenuItem.Name = "ViewVMUMenuItem"
        Me.ViewVMUMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.ViewVMUMenuItem.Text = "View Backup..."
        '
        'vmu_sav_dlg
        '
        Me.vmu_sav_dlg.DefaultExt = "VMU"
        Me.vmu_sav_dlg.Filter = "VMU file|*.vmu"
        Me.vmu_sav_dlg.Title = "Save VMU"
        '
        'TickTimer
        '
        Me.TickTimer.Enabled = True
        Me.TickTimer.Interval = 1
        '
        'vmu_opn_dlg
        '
        Me.vmu_opn_dlg.DefaultExt = "VMU"
        Me.vmu_opn_dlg.Filter = "VMU file|*.vmu"
        Me.vmu_opn_dlg.Title = "Open VMU"
        '
        'VMUProgress
        '
        Me.VMUProgress.ColorBackGround = System.Drawing.Color.White
        Me.VMUProgress.ColorBarBorder = System.Drawing.Color.LightSkyBlue
        Me.VMUProgress.ColorBarCenter = System.Drawing.Color.SteelBlue
        Me.VMUProgress.ColorText = System.Drawing.Color.Black
        Me.VMUProgress.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.VMUProgress.Location = New System.Drawing.Point(13, 287)
        Me.VMUProgress.Name = "VMUProgress"
        Me.VMUProgress.Position = 0
        Me.VMUProgress.PositionMax = 255
        Me.VMUProgress.PositionMin = 0
        Me.VMUProgress.Size = New System.Drawing.Size(288, 22)
        Me.VMUProgress.SteepDistance = CType(0, Byte)
        Me.VMUProgress.TabIndex = 15
        Me.VMUProgress.Text = "Idle"
        Me.VMUProgress.TextShadowAlpha = CType(0, Byte)
        '
        'RumbleImage
        '
        Me.RumbleImage.BackColor = System.Drawing.Color.LightGray
        Me.RumbleImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RumbleImage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.RumbleImage.Image = Global.DreamConn_Utility.My.Resources.Resources.rumble
        Me.RumbleImage.Location = New System.Drawing.Point(273, 29)
        Me.RumbleImage.Name = "RumbleImage"
        Me.RumbleImage.Size = New System.Drawing.Size(30, 30)
        Me.RumbleImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.RumbleImage.TabIndex = 18
        Me.RumbleImage.TabStop = False
        Me.RumbleImage.Visible = False
        '
        'ClockImage
        '
        Me.ClockImage.BackColor = System.Drawing.Color.LightGray
        Me.ClockImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ClockImage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ClockImage.Image = Global.DreamConn_Utility.My.Resources.Resources.clock
        Me.ClockImage.Location = New System.Drawing.Point(11, 58)
        Me.ClockImage.Name = "ClockImage"
        Me.ClockImage.Size = New System.Drawing.Size(30, 30)
        Me.ClockImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.ClockImage.TabIndex = 17
        Me.ClockImage.TabStop = False
        Me.ClockImage.Visible = False
        '
        'BeeperImage
        '
        Me.BeeperImage.BackColor = System.Drawing.Color.LightGray
        Me.BeeperImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BeeperImage.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BeeperImage.Image = Global.DreamConn_Utility.My.Resources.Resources.beep
        Me.BeeperImage.Location = New System.Drawing.Point(11, 29)
        Me.BeeperImage.Name = "BeeperImage"
        Me.BeeperImage.Size = New System.Drawing.Size(30, 30)
        Me.BeeperImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.BeeperImage.TabIndex = 16
        Me.BeeperImage.TabStop = False
        Me.BeeperImage.Visible = False
        '
        'DevicePicture
        '
        Me.DevicePicture.BackColor = System.Drawing.Color.DarkGray
        Me.DevicePicture.BackgroundImage = Global.DreamConn_Utility.My.Resources.Resources.controller
        Me.DevicePicture.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.DevicePicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DevicePicture.Image = Global.DreamConn_Utility.My.Resources.Resources.noconnection
        Me.DevicePicture.Location = New System.Drawing.Point(11, 29)
        Me.DevicePicture.Name = "DevicePicture"
        Me.DevicePicture.Size = New System.Drawing.Size(292, 258)
        Me.DevicePicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.DevicePicture.TabIndex = 13
        Me.DevicePicture.TabStop = False
        '
        'InfoPictureBox
        '
        Me.InfoPictureBox.Image = Global.DreamConn_Utility.My.Resources.Resources.Information
        Me.InfoPictureBox.Location = New System.Drawing.Point(82, 332)
        Me.InfoPictureBox.Name = "InfoPictureBox"
        Me.InfoPictureBox.Size = New System.Drawing.Size(16, 16)
        Me.InfoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.InfoPictureBox.TabIndex = 11
        Me.InfoPictureBox.TabStop = False
        '
        'ConPort
        '
        Me.ConPort.BaudRate = 115200
        Me.ConPort.ReadTimeout = 2000
        'Mono's SerialPort does not implement this setter (it never raises DataReceived either).
        If Type.GetType("Mono.Runtime") Is Nothing Then Me.ConPort.ReceivedBytesThreshold = 21
        Me.ConPort.WriteBufferSize = 4096
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(315, 361)
        Me.Controls.Add(Me.RumbleImage)
        Me.Controls.Add(Me.ClockImage)
        Me.Controls.Add(Me.BeeperImage)
        Me.Controls.Add(Me.VMUProgress)
        Me.Controls.Add(Me.DevicePicture)
        Me.Controls.Add(Me.CopyrightLabel)
        Me.Controls.Add(Me.InfoPictureBox)
        Me.Controls.Add(Me.MainMenu)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(161, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MainMenu
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DreamConn+ Utility"
        Me.MainMenu.ResumeLayout(False)
        Me.MainMenu.PerformLayout()
        Me.VMUMenu.ResumeLayout(False)
        CType(Me.RumbleImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClockImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BeeperImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DevicePicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MainMenu As MenuStrip
    Friend WithEvents ConnectMenuItem As ToolStripMenuItem
    Friend WithEvents CopyrightLabel As Label
    Friend WithEvents InfoPictureBox As PictureBox
    Friend WithEvents DevicePicture As PictureBox
    Friend WithEvents VMUMenu As ContextMenuStrip
    Friend WithEvents SaveVMUMenuItem As ToolStripMenuItem
    Friend WithEvents RestoreVMUMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents vmu_sav_dlg As SaveFileDialog
    Friend WithEvents TickTimer As Timer
    Friend WithEvents vmu_opn_dlg As OpenFileDialog
    Friend WithEvents VMUProgress As Framework.Controls.XpProgressBar
    Friend WithEvents ViewVMUMenuItem As ToolStripMenuItem
    Friend WithEvents BeeperImage As PictureBox
    Friend WithEvents ClockImage As PictureBox
    Friend WithEvents RumbleImage As PictureBox
    Friend WithEvents ConPort As IO.Ports.SerialPort
End Class
