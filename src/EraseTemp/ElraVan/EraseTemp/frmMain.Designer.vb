Namespace EraseTemp.ElraVan.EraseTemp
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMain
   Inherits System.Windows.Forms.Form

   'Form overrides dispose to clean up the component list.
   Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
      If Disposing Then
         If Not components Is Nothing Then
            components.Dispose()
         End If
         If Not m_EraseEngine Is Nothing Then
            m_EraseEngine.Dispose()
         End If
      End If
      MyBase.Dispose(Disposing)
   End Sub

   'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer
   Public ToolTip1 As System.Windows.Forms.ToolTip
   Public WithEvents tboOutput As System.Windows.Forms.RichTextBox
   Public WithEvents sbInfo As System.Windows.Forms.StatusBar
   Public WithEvents imgUnpinned As System.Windows.Forms.PictureBox
   Public WithEvents imgPinned As System.Windows.Forms.PictureBox
   Public WithEvents imgPin As System.Windows.Forms.PictureBox
   Friend WithEvents Info As System.Windows.Forms.StatusBarPanel
   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.imgPin = New System.Windows.Forms.PictureBox
      Me.tboOutput = New System.Windows.Forms.RichTextBox
      Me.sbInfo = New System.Windows.Forms.StatusBar
      Me.Info = New System.Windows.Forms.StatusBarPanel
      Me.imgUnpinned = New System.Windows.Forms.PictureBox
      Me.imgPinned = New System.Windows.Forms.PictureBox
      Me.mnuMain = New System.Windows.Forms.MenuStrip
      Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
      Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
      Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem
      Me.mnuToolsCheckForUpdatesNow = New System.Windows.Forms.ToolStripMenuItem
      Me.mnuToolsCheckForUpdatesEveryMonth = New System.Windows.Forms.ToolStripMenuItem
      Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
      Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
      Me.Panel1 = New System.Windows.Forms.Panel
      CType(Me.imgPin, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.Info, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.imgUnpinned, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.imgPinned, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.mnuMain.SuspendLayout()
      Me.SuspendLayout()
      '
      'imgPin
      '
      Me.imgPin.Cursor = System.Windows.Forms.Cursors.Default
      Me.imgPin.Location = New System.Drawing.Point(414, 30)
      Me.imgPin.Name = "imgPin"
      Me.imgPin.Size = New System.Drawing.Size(17, 17)
      Me.imgPin.TabIndex = 4
      Me.imgPin.TabStop = False
      Me.ToolTip1.SetToolTip(Me.imgPin, "Push to pin me down")
      '
      'tboOutput
      '
      Me.tboOutput.BackColor = System.Drawing.SystemColors.Window
      Me.tboOutput.Location = New System.Drawing.Point(12, 30)
      Me.tboOutput.Name = "tboOutput"
      Me.tboOutput.ReadOnly = True
      Me.tboOutput.Size = New System.Drawing.Size(398, 222)
      Me.tboOutput.TabIndex = 1
      Me.tboOutput.Text = ""
      Me.tboOutput.WordWrap = False
      '
      'sbInfo
      '
      Me.sbInfo.Location = New System.Drawing.Point(0, 258)
      Me.sbInfo.Name = "sbInfo"
      Me.sbInfo.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.Info})
      Me.sbInfo.ShowPanels = True
      Me.sbInfo.Size = New System.Drawing.Size(432, 25)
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
      Me.imgUnpinned.Location = New System.Drawing.Point(415, 51)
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
      Me.imgPinned.Location = New System.Drawing.Point(416, 67)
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
      Me.mnuMain.Size = New System.Drawing.Size(432, 24)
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
      Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsCheckForUpdatesNow, Me.mnuToolsCheckForUpdatesEveryMonth})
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
      'Panel1
      '
      Me.Panel1.BackColor = System.Drawing.Color.Black
      Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
      Me.Panel1.Location = New System.Drawing.Point(0, 24)
      Me.Panel1.Name = "Panel1"
      Me.Panel1.Size = New System.Drawing.Size(432, 1)
      Me.Panel1.TabIndex = 6
      '
      'frmMain
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(432, 283)
      Me.Controls.Add(Me.Panel1)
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
   Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuToolsCheckForUpdatesNow As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuToolsCheckForUpdatesEveryMonth As System.Windows.Forms.ToolStripMenuItem
   Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
   Friend WithEvents Panel1 As System.Windows.Forms.Panel
End Class
End Namespace
