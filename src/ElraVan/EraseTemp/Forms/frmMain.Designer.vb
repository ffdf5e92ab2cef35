Imports System.Windows.Forms

Namespace ElraVan.EraseTemp.Forms
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If

            If Not mEraseEngine Is Nothing Then
                mEraseEngine.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As ToolTip
    Public WithEvents tboOutput As System.Windows.Forms.RichTextBox
    Public WithEvents sbInfo As System.Windows.Forms.StatusBar
    Public WithEvents imgUnpinned As System.Windows.Forms.PictureBox
    Public WithEvents imgPinned As System.Windows.Forms.PictureBox
    Public WithEvents imgPin As System.Windows.Forms.PictureBox
    Friend WithEvents Info As System.Windows.Forms.StatusBarPanel
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuFileExit As ToolStripMenuItem
    Friend WithEvents mnuTools As ToolStripMenuItem
    Friend WithEvents mnuHelp As ToolStripMenuItem
    Friend WithEvents mnuHelpAbout As ToolStripMenuItem
    Friend WithEvents mnuToolsCheckForUpdatesNow As ToolStripMenuItem
    Friend WithEvents mnuToolsCheckForUpdatesEveryMonth As ToolStripMenuItem
    Friend WithEvents mnuMain As MenuStrip
    Friend WithEvents RunAtLogonToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnuRunAtLogonCurrentUser As ToolStripMenuItem
    Friend WithEvents mnuRunAtLogonAllUsers As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents pnlLine As Panel

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.imgPin = New System.Windows.Forms.PictureBox()
        Me.tboOutput = New System.Windows.Forms.RichTextBox()
        Me.sbInfo = New System.Windows.Forms.StatusBar()
        Me.Info = New System.Windows.Forms.StatusBarPanel()
        Me.imgUnpinned = New System.Windows.Forms.PictureBox()
        Me.imgPinned = New System.Windows.Forms.PictureBox()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsCheckForUpdatesNow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsCheckForUpdatesEveryMonth = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.RunAtLogonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRunAtLogonCurrentUser = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRunAtLogonAllUsers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlLine = New System.Windows.Forms.Panel()
        CType(Me.imgPin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Info, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgUnpinned, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgPinned, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgPin
        '
        Me.imgPin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgPin.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgPin.Location = New System.Drawing.Point(555, 34)
        Me.imgPin.Name = "imgPin"
        Me.imgPin.Size = New System.Drawing.Size(17, 17)
        Me.imgPin.TabIndex = 4
        Me.imgPin.TabStop = False
        Me.ToolTip1.SetToolTip(Me.imgPin, "Push here to stop EraseTemp from closing automatically")
        '
        'tboOutput
        '
        Me.tboOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tboOutput.BackColor = System.Drawing.SystemColors.Window
        Me.tboOutput.Location = New System.Drawing.Point(12, 34)
        Me.tboOutput.Name = "tboOutput"
        Me.tboOutput.ReadOnly = True
        Me.tboOutput.Size = New System.Drawing.Size(537, 309)
        Me.tboOutput.TabIndex = 1
        Me.tboOutput.Text = ""
        Me.tboOutput.WordWrap = False
        '
        'sbInfo
        '
        Me.sbInfo.Location = New System.Drawing.Point(0, 349)
        Me.sbInfo.Name = "sbInfo"
        Me.sbInfo.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.Info})
        Me.sbInfo.ShowPanels = True
        Me.sbInfo.Size = New System.Drawing.Size(579, 25)
        Me.sbInfo.TabIndex = 0
        '
        'Info
        '
        Me.Info.Name = "Info"
        Me.Info.Width = 10000
        '
        'imgUnpinned
        '
        Me.imgUnpinned.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imgUnpinned.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgUnpinned.Image = CType(resources.GetObject("imgUnpinned.Image"), System.Drawing.Image)
        Me.imgUnpinned.Location = New System.Drawing.Point(556, 57)
        Me.imgUnpinned.Name = "imgUnpinned"
        Me.imgUnpinned.Size = New System.Drawing.Size(16, 11)
        Me.imgUnpinned.TabIndex = 2
        Me.imgUnpinned.TabStop = False
        Me.imgUnpinned.Visible = False
        '
        'imgPinned
        '
        Me.imgPinned.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgPinned.Image = CType(resources.GetObject("imgPinned.Image"), System.Drawing.Image)
        Me.imgPinned.Location = New System.Drawing.Point(420, 71)
        Me.imgPinned.Name = "imgPinned"
        Me.imgPinned.Size = New System.Drawing.Size(12, 12)
        Me.imgPinned.TabIndex = 3
        Me.imgPinned.TabStop = False
        Me.imgPinned.Visible = False
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuHelp})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(579, 24)
        Me.mnuMain.TabIndex = 5
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(92, 22)
        Me.mnuFileExit.Text = "&Exit"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsCheckForUpdatesNow, Me.mnuToolsCheckForUpdatesEveryMonth, Me.ToolStripSeparator9, Me.RunAtLogonToolStripMenuItem})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(48, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsCheckForUpdatesNow
        '
        Me.mnuToolsCheckForUpdatesNow.Name = "mnuToolsCheckForUpdatesNow"
        Me.mnuToolsCheckForUpdatesNow.Size = New System.Drawing.Size(240, 22)
        Me.mnuToolsCheckForUpdatesNow.Text = "&Check for updates now"
        '
        'mnuToolsCheckForUpdatesEveryMonth
        '
        Me.mnuToolsCheckForUpdatesEveryMonth.Name = "mnuToolsCheckForUpdatesEveryMonth"
        Me.mnuToolsCheckForUpdatesEveryMonth.Size = New System.Drawing.Size(240, 22)
        Me.mnuToolsCheckForUpdatesEveryMonth.Text = "Check for updates every &month"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(237, 6)
        '
        'RunAtLogonToolStripMenuItem
        '
        Me.RunAtLogonToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRunAtLogonCurrentUser, Me.mnuRunAtLogonAllUsers})
        Me.RunAtLogonToolStripMenuItem.Name = "RunAtLogonToolStripMenuItem"
        Me.RunAtLogonToolStripMenuItem.Size = New System.Drawing.Size(240, 22)
        Me.RunAtLogonToolStripMenuItem.Text = "Run at logon"
        '
        'mnuRunAtLogonCurrentUser
        '
        Me.mnuRunAtLogonCurrentUser.Name = "mnuRunAtLogonCurrentUser"
        Me.mnuRunAtLogonCurrentUser.Size = New System.Drawing.Size(139, 22)
        Me.mnuRunAtLogonCurrentUser.Text = "Current user"
        '
        'mnuRunAtLogonAllUsers
        '
        Me.mnuRunAtLogonAllUsers.Name = "mnuRunAtLogonAllUsers"
        Me.mnuRunAtLogonAllUsers.Size = New System.Drawing.Size(139, 22)
        Me.mnuRunAtLogonAllUsers.Text = "All users"
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.mnuHelpAbout.Size = New System.Drawing.Size(126, 22)
        Me.mnuHelpAbout.Text = "&About"
        '
        'pnlLine
        '
        Me.pnlLine.BackColor = System.Drawing.Color.Black
        Me.pnlLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlLine.Location = New System.Drawing.Point(0, 24)
        Me.pnlLine.Name = "pnlLine"
        Me.pnlLine.Size = New System.Drawing.Size(579, 1)
        Me.pnlLine.TabIndex = 8
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(579, 374)
        Me.Controls.Add(Me.pnlLine)
        Me.Controls.Add(Me.tboOutput)
        Me.Controls.Add(Me.sbInfo)
        Me.Controls.Add(Me.imgUnpinned)
        Me.Controls.Add(Me.imgPinned)
        Me.Controls.Add(Me.imgPin)
        Me.Controls.Add(Me.mnuMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(11, 30)
        Me.MainMenuStrip = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(440, 312)
        Me.Name = "frmMain"
        Me.Text = "EraseTemp"
        CType(Me.imgPin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Info, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgUnpinned, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgPinned, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
