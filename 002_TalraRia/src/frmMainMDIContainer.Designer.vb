<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainMDIContainer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMainMDIContainer))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileOpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BrowseForConfigurationFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NGConfiguratorHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LibraryHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gpbPrograms = New System.Windows.Forms.GroupBox()
        Me.TabCtrlPrograms = New System.Windows.Forms.TabControl()
        Me.gpbMessages = New System.Windows.Forms.GroupBox()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.pbrTaskProgress = New System.Windows.Forms.ProgressBar()
        Me.lblCurrentSheet = New System.Windows.Forms.Label()
        Me.lblSheet = New System.Windows.Forms.Label()
        Me.rtxbMessages = New System.Windows.Forms.RichTextBox()
        Me.pbxBelrarex = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gpbPrograms.SuspendLayout()
        Me.gpbMessages.SuspendLayout()
        CType(Me.pbxBelrarex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ConfigurationToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(786, 38)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileOpenToolStripMenuItem, Me.BrowseForConfigurationFileToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(46, 34)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'FileOpenToolStripMenuItem
        '
        Me.FileOpenToolStripMenuItem.Image = My.Resources.Resources.ViewFile
        Me.FileOpenToolStripMenuItem.Name = "FileOpenToolStripMenuItem"
        Me.FileOpenToolStripMenuItem.Size = New System.Drawing.Size(292, 26)
        Me.FileOpenToolStripMenuItem.Text = "Open compiled file"
        '
        'BrowseForConfigurationFileToolStripMenuItem
        '
        Me.BrowseForConfigurationFileToolStripMenuItem.Image = My.Resources.Resources.open_file
        Me.BrowseForConfigurationFileToolStripMenuItem.Name = "BrowseForConfigurationFileToolStripMenuItem"
        Me.BrowseForConfigurationFileToolStripMenuItem.Size = New System.Drawing.Size(292, 26)
        Me.BrowseForConfigurationFileToolStripMenuItem.Text = "Browse for Configuration file..."
        '
        'ConfigurationToolStripMenuItem
        '
        Me.ConfigurationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditToolStripMenuItem, Me.CompileToolStripMenuItem})
        Me.ConfigurationToolStripMenuItem.Name = "ConfigurationToolStripMenuItem"
        Me.ConfigurationToolStripMenuItem.Size = New System.Drawing.Size(114, 34)
        Me.ConfigurationToolStripMenuItem.Text = "Configuration"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Image = My.Resources.Resources.Icon_Edit
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.ShortcutKeyDisplayString = "F3"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(172, 26)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'CompileToolStripMenuItem
        '
        Me.CompileToolStripMenuItem.Image = My.Resources.Resources.Icon_Compile
        Me.CompileToolStripMenuItem.Name = "CompileToolStripMenuItem"
        Me.CompileToolStripMenuItem.ShortcutKeyDisplayString = "F2"
        Me.CompileToolStripMenuItem.Size = New System.Drawing.Size(172, 26)
        Me.CompileToolStripMenuItem.Text = "Compile"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SettingsToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(58, 34)
        Me.ToolsToolStripMenuItem.Text = "Tools"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.Image = My.Resources.Resources.Settings2
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Size = New System.Drawing.Size(145, 26)
        Me.SettingsToolStripMenuItem.Text = "Settings"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NGConfiguratorHelpToolStripMenuItem, Me.LibraryHelpToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(55, 34)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'NGConfiguratorHelpToolStripMenuItem
        '
        Me.NGConfiguratorHelpToolStripMenuItem.Image = My.Resources.Resources.Icon_info
        Me.NGConfiguratorHelpToolStripMenuItem.Name = "NGConfiguratorHelpToolStripMenuItem"
        Me.NGConfiguratorHelpToolStripMenuItem.Size = New System.Drawing.Size(239, 26)
        Me.NGConfiguratorHelpToolStripMenuItem.Text = "NG-Configurator Help"
        '
        'LibraryHelpToolStripMenuItem
        '
        Me.LibraryHelpToolStripMenuItem.Image = My.Resources.Resources.Icon_info
        Me.LibraryHelpToolStripMenuItem.Name = "LibraryHelpToolStripMenuItem"
        Me.LibraryHelpToolStripMenuItem.ShortcutKeyDisplayString = "F1"
        Me.LibraryHelpToolStripMenuItem.Size = New System.Drawing.Size(239, 26)
        Me.LibraryHelpToolStripMenuItem.Text = "Library Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Image = My.Resources.Resources.AboutIcon
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(239, 26)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 48)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gpbPrograms)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gpbMessages)
        Me.SplitContainer1.Size = New System.Drawing.Size(786, 811)
        Me.SplitContainer1.SplitterDistance = 523
        Me.SplitContainer1.TabIndex = 2
        '
        'gpbPrograms
        '
        Me.gpbPrograms.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gpbPrograms.Controls.Add(Me.TabCtrlPrograms)
        Me.gpbPrograms.Location = New System.Drawing.Point(6, 6)
        Me.gpbPrograms.Margin = New System.Windows.Forms.Padding(6)
        Me.gpbPrograms.Name = "gpbPrograms"
        Me.gpbPrograms.Size = New System.Drawing.Size(774, 511)
        Me.gpbPrograms.TabIndex = 0
        Me.gpbPrograms.TabStop = False
        Me.gpbPrograms.Text = "Program files"
        '
        'TabCtrlPrograms
        '
        Me.TabCtrlPrograms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabCtrlPrograms.Location = New System.Drawing.Point(3, 16)
        Me.TabCtrlPrograms.Name = "TabCtrlPrograms"
        Me.TabCtrlPrograms.SelectedIndex = 0
        Me.TabCtrlPrograms.Size = New System.Drawing.Size(768, 492)
        Me.TabCtrlPrograms.TabIndex = 0
        '
        'gpbMessages
        '
        Me.gpbMessages.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gpbMessages.Controls.Add(Me.lblProgress)
        Me.gpbMessages.Controls.Add(Me.pbrTaskProgress)
        Me.gpbMessages.Controls.Add(Me.lblCurrentSheet)
        Me.gpbMessages.Controls.Add(Me.lblSheet)
        Me.gpbMessages.Controls.Add(Me.rtxbMessages)
        Me.gpbMessages.Location = New System.Drawing.Point(6, 6)
        Me.gpbMessages.Margin = New System.Windows.Forms.Padding(6)
        Me.gpbMessages.Name = "gpbMessages"
        Me.gpbMessages.Size = New System.Drawing.Size(774, 272)
        Me.gpbMessages.TabIndex = 0
        Me.gpbMessages.TabStop = False
        Me.gpbMessages.Text = "Messages"
        '
        'lblProgress
        '
        Me.lblProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblProgress.AutoSize = True
        Me.lblProgress.Location = New System.Drawing.Point(468, 251)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(56, 15)
        Me.lblProgress.TabIndex = 4
        Me.lblProgress.Text = "Progress"
        '
        'pbrTaskProgress
        '
        Me.pbrTaskProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbrTaskProgress.Location = New System.Drawing.Point(522, 251)
        Me.pbrTaskProgress.Name = "pbrTaskProgress"
        Me.pbrTaskProgress.Size = New System.Drawing.Size(246, 13)
        Me.pbrTaskProgress.TabIndex = 3
        '
        'lblCurrentSheet
        '
        Me.lblCurrentSheet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCurrentSheet.AutoSize = True
        Me.lblCurrentSheet.Location = New System.Drawing.Point(69, 251)
        Me.lblCurrentSheet.Name = "lblCurrentSheet"
        Me.lblCurrentSheet.Size = New System.Drawing.Size(92, 15)
        Me.lblCurrentSheet.TabIndex = 2
        Me.lblCurrentSheet.Text = "lblCurrentSheet"
        '
        'lblSheet
        '
        Me.lblSheet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSheet.AutoSize = True
        Me.lblSheet.Location = New System.Drawing.Point(6, 251)
        Me.lblSheet.Name = "lblSheet"
        Me.lblSheet.Size = New System.Drawing.Size(52, 15)
        Me.lblSheet.TabIndex = 1
        Me.lblSheet.Text = "lblSheet"
        '
        'rtxbMessages
        '
        Me.rtxbMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtxbMessages.Location = New System.Drawing.Point(6, 19)
        Me.rtxbMessages.Name = "rtxbMessages"
        Me.rtxbMessages.Size = New System.Drawing.Size(765, 224)
        Me.rtxbMessages.TabIndex = 0
        Me.rtxbMessages.Text = ""
        '
        'pbxBelrarex
        '
        Me.pbxBelrarex.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxBelrarex.BackColor = System.Drawing.Color.White
        Me.pbxBelrarex.Image = CType(resources.GetObject("pbxBelrarex.Image"), System.Drawing.Image)
        Me.pbxBelrarex.InitialImage = Nothing
        Me.pbxBelrarex.Location = New System.Drawing.Point(505, 1)
        Me.pbxBelrarex.Name = "pbxBelrarex"
        Me.pbxBelrarex.Size = New System.Drawing.Size(124, 23)
        Me.pbxBelrarex.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbxBelrarex.TabIndex = 10
        Me.pbxBelrarex.TabStop = False
        '
        'frmMainMDIContainer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(629, 687)
        Me.Controls.Add(Me.pbxBelrarex)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(645, 726)
        Me.Name = "frmMainMDIContainer"
        Me.Text = "frmMDIContainer"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.gpbPrograms.ResumeLayout(False)
        Me.gpbMessages.ResumeLayout(False)
        Me.gpbMessages.PerformLayout()
        CType(Me.pbxBelrarex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileOpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents gpbPrograms As GroupBox
    Friend WithEvents gpbMessages As GroupBox
    Friend WithEvents pbxBelrarex As System.Windows.Forms.PictureBox
    Friend WithEvents ConfigurationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CompileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NGConfiguratorHelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LibraryHelpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TabCtrlPrograms As TabControl
    Friend WithEvents rtxbMessages As RichTextBox
    Friend WithEvents lblCurrentSheet As Label
    Friend WithEvents lblSheet As Label
    Friend WithEvents pbrTaskProgress As ProgressBar
    Friend WithEvents BrowseForConfigurationFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lblProgress As Label
End Class
