<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgram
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProgram))
        Me.gpbConfigFile = New System.Windows.Forms.GroupBox()
        Me.txbConfigType = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txbConfigLib = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txbConfigFile = New System.Windows.Forms.TextBox()
        Me.lblCompileFile = New System.Windows.Forms.Label()
        Me.gpbOutput = New System.Windows.Forms.GroupBox()
        Me.txbOutputFile = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.gpb = New System.Windows.Forms.GroupBox()
        Me.txbSelectedCLC = New System.Windows.Forms.TextBox()
        Me.lblSelectedCLC = New System.Windows.Forms.Label()
        Me.dgvCLS = New System.Windows.Forms.DataGridView()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbEditConfig = New System.Windows.Forms.ToolStripButton()
        Me.tsbCompile = New System.Windows.Forms.ToolStripButton()
        Me.tsbLibraryHelp = New System.Windows.Forms.ToolStripButton()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenCompiledFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NGConfigHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LibraryHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.EditToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BrowseForNewConfiurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreferencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenConfigFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.pbxBelrarex = New System.Windows.Forms.PictureBox()
        Me.CLS_CLCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CLS_CLCode_Sort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CLS_Enabled = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.CLS_Enabled_Sort = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CLS_CLN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CLS_Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gpbConfigFile.SuspendLayout()
        Me.gpbOutput.SuspendLayout()
        Me.gpb.SuspendLayout()
        CType(Me.dgvCLS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.pbxBelrarex, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gpbConfigFile
        '
        Me.gpbConfigFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbConfigFile.Controls.Add(Me.txbConfigType)
        Me.gpbConfigFile.Controls.Add(Me.Label3)
        Me.gpbConfigFile.Controls.Add(Me.txbConfigLib)
        Me.gpbConfigFile.Controls.Add(Me.Label1)
        Me.gpbConfigFile.Controls.Add(Me.txbConfigFile)
        Me.gpbConfigFile.Controls.Add(Me.lblCompileFile)
        Me.gpbConfigFile.Location = New System.Drawing.Point(12, 52)
        Me.gpbConfigFile.Name = "gpbConfigFile"
        Me.gpbConfigFile.Size = New System.Drawing.Size(442, 71)
        Me.gpbConfigFile.TabIndex = 1
        Me.gpbConfigFile.TabStop = False
        Me.gpbConfigFile.Text = "Configuration File"
        '
        'txbConfigType
        '
        Me.txbConfigType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbConfigType.Location = New System.Drawing.Point(342, 43)
        Me.txbConfigType.Name = "txbConfigType"
        Me.txbConfigType.ReadOnly = True
        Me.txbConfigType.Size = New System.Drawing.Size(94, 20)
        Me.txbConfigType.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(298, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(31, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Type"
        '
        'txbConfigLib
        '
        Me.txbConfigLib.Location = New System.Drawing.Point(83, 43)
        Me.txbConfigLib.Name = "txbConfigLib"
        Me.txbConfigLib.ReadOnly = True
        Me.txbConfigLib.Size = New System.Drawing.Size(209, 20)
        Me.txbConfigLib.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Library"
        '
        'txbConfigFile
        '
        Me.txbConfigFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbConfigFile.Location = New System.Drawing.Point(83, 17)
        Me.txbConfigFile.Name = "txbConfigFile"
        Me.txbConfigFile.ReadOnly = True
        Me.txbConfigFile.Size = New System.Drawing.Size(353, 20)
        Me.txbConfigFile.TabIndex = 1
        '
        'lblCompileFile
        '
        Me.lblCompileFile.AutoSize = True
        Me.lblCompileFile.Location = New System.Drawing.Point(7, 20)
        Me.lblCompileFile.Name = "lblCompileFile"
        Me.lblCompileFile.Size = New System.Drawing.Size(52, 13)
        Me.lblCompileFile.TabIndex = 0
        Me.lblCompileFile.Text = "File name"
        '
        'gpbOutput
        '
        Me.gpbOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbOutput.Controls.Add(Me.txbOutputFile)
        Me.gpbOutput.Controls.Add(Me.Label2)
        Me.gpbOutput.Location = New System.Drawing.Point(12, 365)
        Me.gpbOutput.Name = "gpbOutput"
        Me.gpbOutput.Size = New System.Drawing.Size(441, 51)
        Me.gpbOutput.TabIndex = 2
        Me.gpbOutput.TabStop = False
        Me.gpbOutput.Text = "Output"
        '
        'txbOutputFile
        '
        Me.txbOutputFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbOutputFile.Location = New System.Drawing.Point(84, 19)
        Me.txbOutputFile.Name = "txbOutputFile"
        Me.txbOutputFile.ReadOnly = True
        Me.txbOutputFile.Size = New System.Drawing.Size(351, 20)
        Me.txbOutputFile.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Compiled file"
        '
        'gpb
        '
        Me.gpb.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpb.Controls.Add(Me.txbSelectedCLC)
        Me.gpb.Controls.Add(Me.lblSelectedCLC)
        Me.gpb.Controls.Add(Me.dgvCLS)
        Me.gpb.Location = New System.Drawing.Point(12, 129)
        Me.gpb.Name = "gpb"
        Me.gpb.Size = New System.Drawing.Size(441, 230)
        Me.gpb.TabIndex = 3
        Me.gpb.TabStop = False
        Me.gpb.Text = "Compilation Line Selection"
        '
        'txbSelectedCLC
        '
        Me.txbSelectedCLC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txbSelectedCLC.Location = New System.Drawing.Point(142, 204)
        Me.txbSelectedCLC.Name = "txbSelectedCLC"
        Me.txbSelectedCLC.ReadOnly = True
        Me.txbSelectedCLC.Size = New System.Drawing.Size(45, 20)
        Me.txbSelectedCLC.TabIndex = 6
        '
        'lblSelectedCLC
        '
        Me.lblSelectedCLC.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSelectedCLC.AutoSize = True
        Me.lblSelectedCLC.Location = New System.Drawing.Point(7, 207)
        Me.lblSelectedCLC.Name = "lblSelectedCLC"
        Me.lblSelectedCLC.Size = New System.Drawing.Size(122, 13)
        Me.lblSelectedCLC.TabIndex = 6
        Me.lblSelectedCLC.Text = "Currently selected CLCs:"
        '
        'dgvCLS
        '
        Me.dgvCLS.AllowUserToAddRows = False
        Me.dgvCLS.AllowUserToDeleteRows = False
        Me.dgvCLS.AllowUserToResizeRows = False
        Me.dgvCLS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvCLS.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.dgvCLS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCLS.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CLS_CLCode, Me.CLS_CLCode_Sort, Me.CLS_Enabled, Me.CLS_Enabled_Sort, Me.CLS_CLN, Me.CLS_Description})
        Me.dgvCLS.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvCLS.Location = New System.Drawing.Point(3, 16)
        Me.dgvCLS.MultiSelect = False
        Me.dgvCLS.Name = "dgvCLS"
        Me.dgvCLS.RowHeadersVisible = False
        Me.dgvCLS.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvCLS.Size = New System.Drawing.Size(435, 182)
        Me.dgvCLS.TabIndex = 0
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbEditConfig, Me.tsbCompile, Me.tsbLibraryHelp})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(466, 25)
        Me.ToolStrip1.TabIndex = 10
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbEditConfig
        '
        Me.tsbEditConfig.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbEditConfig.Image = CType(resources.GetObject("tsbEditConfig.Image"), System.Drawing.Image)
        Me.tsbEditConfig.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbEditConfig.Name = "tsbEditConfig"
        Me.tsbEditConfig.Size = New System.Drawing.Size(23, 22)
        Me.tsbEditConfig.Text = "Edit Configuration (F3)"
        '
        'tsbCompile
        '
        Me.tsbCompile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCompile.Enabled = False
        Me.tsbCompile.Image = CType(resources.GetObject("tsbCompile.Image"), System.Drawing.Image)
        Me.tsbCompile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCompile.Name = "tsbCompile"
        Me.tsbCompile.Size = New System.Drawing.Size(23, 22)
        Me.tsbCompile.Text = "Compile (F2)"
        '
        'tsbLibraryHelp
        '
        Me.tsbLibraryHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbLibraryHelp.Image = CType(resources.GetObject("tsbLibraryHelp.Image"), System.Drawing.Image)
        Me.tsbLibraryHelp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLibraryHelp.Name = "tsbLibraryHelp"
        Me.tsbLibraryHelp.Size = New System.Drawing.Size(23, 22)
        Me.tsbLibraryHelp.Text = "Show Library help (F1)"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenCompiledFileToolStripMenuItem, Me.CloseToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenCompiledFileToolStripMenuItem
        '
        Me.OpenCompiledFileToolStripMenuItem.Image = My.Resources.Resources.ViewFile
        Me.OpenCompiledFileToolStripMenuItem.Name = "OpenCompiledFileToolStripMenuItem"
        Me.OpenCompiledFileToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.OpenCompiledFileToolStripMenuItem.Text = "Open Compiled file"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Image = My.Resources.Resources.CloseIcon
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.ShortcutKeyDisplayString = ""
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ConfigToolStripMenuItem
        '
        Me.ConfigToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditToolStripMenuItem, Me.CompileToolStripMenuItem, Me.CheckToolStripMenuItem})
        Me.ConfigToolStripMenuItem.Name = "ConfigToolStripMenuItem"
        Me.ConfigToolStripMenuItem.Size = New System.Drawing.Size(93, 20)
        Me.ConfigToolStripMenuItem.Text = "Configuration"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.Image = My.Resources.Resources.Icon_Edit
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.ShortcutKeyDisplayString = "F3"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'CompileToolStripMenuItem
        '
        Me.CompileToolStripMenuItem.Image = My.Resources.Resources.Icon_Compile
        Me.CompileToolStripMenuItem.Name = "CompileToolStripMenuItem"
        Me.CompileToolStripMenuItem.ShortcutKeyDisplayString = "F2"
        Me.CompileToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.CompileToolStripMenuItem.Text = "Compile"
        '
        'CheckToolStripMenuItem
        '
        Me.CheckToolStripMenuItem.Enabled = False
        Me.CheckToolStripMenuItem.Name = "CheckToolStripMenuItem"
        Me.CheckToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.CheckToolStripMenuItem.Text = "Check"
        Me.CheckToolStripMenuItem.Visible = False
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NGConfigHelpToolStripMenuItem, Me.LibraryHelpToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'NGConfigHelpToolStripMenuItem
        '
        Me.NGConfigHelpToolStripMenuItem.Image = My.Resources.Resources.Icon_info
        Me.NGConfigHelpToolStripMenuItem.Name = "NGConfigHelpToolStripMenuItem"
        Me.NGConfigHelpToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.NGConfigHelpToolStripMenuItem.Text = "NG-Configurator Help"
        '
        'LibraryHelpToolStripMenuItem
        '
        Me.LibraryHelpToolStripMenuItem.Image = My.Resources.Resources.Icon_info
        Me.LibraryHelpToolStripMenuItem.Name = "LibraryHelpToolStripMenuItem"
        Me.LibraryHelpToolStripMenuItem.ShortcutKeyDisplayString = "F1"
        Me.LibraryHelpToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.LibraryHelpToolStripMenuItem.Text = "Library Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Image = My.Resources.Resources.AboutIcon
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem1, Me.ConfigToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(466, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'EditToolStripMenuItem1
        '
        Me.EditToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BrowseForNewConfiurationToolStripMenuItem, Me.PreferencesToolStripMenuItem})
        Me.EditToolStripMenuItem1.Name = "EditToolStripMenuItem1"
        Me.EditToolStripMenuItem1.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem1.Text = "Edit"
        '
        'BrowseForNewConfiurationToolStripMenuItem
        '
        Me.BrowseForNewConfiurationToolStripMenuItem.Image = My.Resources.Resources.Settings
        Me.BrowseForNewConfiurationToolStripMenuItem.Name = "BrowseForNewConfiurationToolStripMenuItem"
        Me.BrowseForNewConfiurationToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.BrowseForNewConfiurationToolStripMenuItem.Text = "Specify Configuration File..."
        '
        'PreferencesToolStripMenuItem
        '
        Me.PreferencesToolStripMenuItem.Image = My.Resources.Resources.Settings2
        Me.PreferencesToolStripMenuItem.Name = "PreferencesToolStripMenuItem"
        Me.PreferencesToolStripMenuItem.Size = New System.Drawing.Size(219, 22)
        Me.PreferencesToolStripMenuItem.Text = "Options..."
        '
        'OpenConfigFileDialog
        '
        Me.OpenConfigFileDialog.FileName = "OpenConfigFileDialog"
        '
        'pbxBelrarex
        '
        Me.pbxBelrarex.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbxBelrarex.BackColor = System.Drawing.Color.White
        Me.pbxBelrarex.Image = CType(resources.GetObject("pbxBelrarex.Image"), System.Drawing.Image)
        Me.pbxBelrarex.InitialImage = Nothing
        Me.pbxBelrarex.Location = New System.Drawing.Point(342, 0)
        Me.pbxBelrarex.Name = "pbxBelrarex"
        Me.pbxBelrarex.Size = New System.Drawing.Size(124, 23)
        Me.pbxBelrarex.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbxBelrarex.TabIndex = 9
        Me.pbxBelrarex.TabStop = False
        '
        'CLS_CLCode
        '
        Me.CLS_CLCode.HeaderText = "CLC"
        Me.CLS_CLCode.MinimumWidth = 20
        Me.CLS_CLCode.Name = "CLS_CLCode"
        Me.CLS_CLCode.ReadOnly = True
        Me.CLS_CLCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.CLS_CLCode.ToolTipText = "Configuration Line Code"
        Me.CLS_CLCode.Width = 45
        '
        'CLS_CLCode_Sort
        '
        Me.CLS_CLCode_Sort.HeaderText = "CLC_Sort"
        Me.CLS_CLCode_Sort.Name = "CLS_CLCode_Sort"
        Me.CLS_CLCode_Sort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.CLS_CLCode_Sort.Visible = False
        '
        'CLS_Enabled
        '
        Me.CLS_Enabled.HeaderText = "Enabled"
        Me.CLS_Enabled.MinimumWidth = 20
        Me.CLS_Enabled.Name = "CLS_Enabled"
        Me.CLS_Enabled.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.CLS_Enabled.ToolTipText = "Enables the Compilation Line Selection"
        Me.CLS_Enabled.Width = 60
        '
        'CLS_Enabled_Sort
        '
        Me.CLS_Enabled_Sort.HeaderText = "Enabled_Sort"
        Me.CLS_Enabled_Sort.Name = "CLS_Enabled_Sort"
        Me.CLS_Enabled_Sort.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Programmatic
        Me.CLS_Enabled_Sort.Visible = False
        '
        'CLS_CLN
        '
        Me.CLS_CLN.HeaderText = "CLN Range"
        Me.CLS_CLN.Name = "CLS_CLN"
        Me.CLS_CLN.ToolTipText = "Compilation Line Number"
        '
        'CLS_Description
        '
        Me.CLS_Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.CLS_Description.HeaderText = "Description"
        Me.CLS_Description.Name = "CLS_Description"
        Me.CLS_Description.ToolTipText = "Description of the Compilation Line Selection"
        '
        'frmProgram
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoValidate = System.Windows.Forms.AutoValidate.EnablePreventFocusChange
        Me.ClientSize = New System.Drawing.Size(466, 431)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.pbxBelrarex)
        Me.Controls.Add(Me.gpb)
        Me.Controls.Add(Me.gpbOutput)
        Me.Controls.Add(Me.gpbConfigFile)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(482, 469)
        Me.Name = "frmProgram"
        Me.Text = "frmProgram"
        Me.gpbConfigFile.ResumeLayout(False)
        Me.gpbConfigFile.PerformLayout()
        Me.gpbOutput.ResumeLayout(False)
        Me.gpbOutput.PerformLayout()
        Me.gpb.ResumeLayout(False)
        Me.gpb.PerformLayout()
        CType(Me.dgvCLS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.pbxBelrarex, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gpbConfigFile As System.Windows.Forms.GroupBox
    Friend WithEvents gpbOutput As System.Windows.Forms.GroupBox
    Friend WithEvents gpb As System.Windows.Forms.GroupBox
    Friend WithEvents pbxBelrarex As System.Windows.Forms.PictureBox
    Friend WithEvents lblCompileFile As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbCompile As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbEditConfig As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbLibraryHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NGConfigHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents txbConfigType As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txbConfigLib As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txbConfigFile As System.Windows.Forms.TextBox
    Friend WithEvents txbOutputFile As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents EditToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BrowseForNewConfiurationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreferencesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvCLS As System.Windows.Forms.DataGridView
    Friend WithEvents LibraryHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txbSelectedCLC As System.Windows.Forms.TextBox
    Friend WithEvents lblSelectedCLC As System.Windows.Forms.Label
    Friend WithEvents OpenConfigFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents OpenCompiledFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CLS_CLCode As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CLS_CLCode_Sort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CLS_Enabled As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents CLS_Enabled_Sort As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CLS_CLN As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CLS_Description As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
