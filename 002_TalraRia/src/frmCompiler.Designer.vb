<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompiler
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCompiler))
        Me.gpbCompileOutput = New System.Windows.Forms.GroupBox()
        Me.lblCurrentSheet = New System.Windows.Forms.Label()
        Me.lblSheet = New System.Windows.Forms.Label()
        Me.pbrTaskProgress = New System.Windows.Forms.ProgressBar()
        Me.txbMessages = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.gpbConfigFileProperties = New System.Windows.Forms.GroupBox()
        Me.txbDataFile = New System.Windows.Forms.TextBox()
        Me.lblConfigurationfileName = New System.Windows.Forms.Label()
        Me.StartTimer = New System.Windows.Forms.Timer(Me.components)
        Me.gpbCompileOutput.SuspendLayout()
        Me.gpbConfigFileProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'gpbCompileOutput
        '
        Me.gpbCompileOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbCompileOutput.Controls.Add(Me.lblCurrentSheet)
        Me.gpbCompileOutput.Controls.Add(Me.lblSheet)
        Me.gpbCompileOutput.Controls.Add(Me.pbrTaskProgress)
        Me.gpbCompileOutput.Controls.Add(Me.txbMessages)
        Me.gpbCompileOutput.Location = New System.Drawing.Point(12, 77)
        Me.gpbCompileOutput.Name = "gpbCompileOutput"
        Me.gpbCompileOutput.Size = New System.Drawing.Size(316, 191)
        Me.gpbCompileOutput.TabIndex = 0
        Me.gpbCompileOutput.TabStop = False
        Me.gpbCompileOutput.Text = "NG-Configurator compile output"
        '
        'lblCurrentSheet
        '
        Me.lblCurrentSheet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCurrentSheet.AutoSize = True
        Me.lblCurrentSheet.Location = New System.Drawing.Point(71, 109)
        Me.lblCurrentSheet.Name = "lblCurrentSheet"
        Me.lblCurrentSheet.Size = New System.Drawing.Size(16, 13)
        Me.lblCurrentSheet.TabIndex = 3
        Me.lblCurrentSheet.Text = "..."
        '
        'lblSheet
        '
        Me.lblSheet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSheet.AutoSize = True
        Me.lblSheet.Location = New System.Drawing.Point(6, 109)
        Me.lblSheet.Name = "lblSheet"
        Me.lblSheet.Size = New System.Drawing.Size(59, 13)
        Me.lblSheet.TabIndex = 2
        Me.lblSheet.Text = "Datasheet:"
        '
        'pbrTaskProgress
        '
        Me.pbrTaskProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbrTaskProgress.Location = New System.Drawing.Point(7, 158)
        Me.pbrTaskProgress.Name = "pbrTaskProgress"
        Me.pbrTaskProgress.Size = New System.Drawing.Size(302, 23)
        Me.pbrTaskProgress.TabIndex = 1
        '
        'txbMessages
        '
        Me.txbMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbMessages.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.txbMessages.Location = New System.Drawing.Point(7, 20)
        Me.txbMessages.Multiline = True
        Me.txbMessages.Name = "txbMessages"
        Me.txbMessages.ReadOnly = True
        Me.txbMessages.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txbMessages.Size = New System.Drawing.Size(302, 86)
        Me.txbMessages.TabIndex = 0
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(134, 274)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'gpbConfigFileProperties
        '
        Me.gpbConfigFileProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gpbConfigFileProperties.Controls.Add(Me.txbDataFile)
        Me.gpbConfigFileProperties.Controls.Add(Me.lblConfigurationfileName)
        Me.gpbConfigFileProperties.Location = New System.Drawing.Point(12, 12)
        Me.gpbConfigFileProperties.Name = "gpbConfigFileProperties"
        Me.gpbConfigFileProperties.Size = New System.Drawing.Size(316, 44)
        Me.gpbConfigFileProperties.TabIndex = 2
        Me.gpbConfigFileProperties.TabStop = False
        Me.gpbConfigFileProperties.Text = "Configuration file"
        '
        'txbDataFile
        '
        Me.txbDataFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbDataFile.Location = New System.Drawing.Point(74, 18)
        Me.txbDataFile.Name = "txbDataFile"
        Me.txbDataFile.ReadOnly = True
        Me.txbDataFile.Size = New System.Drawing.Size(235, 20)
        Me.txbDataFile.TabIndex = 7
        '
        'lblConfigurationfileName
        '
        Me.lblConfigurationfileName.AutoSize = True
        Me.lblConfigurationfileName.Location = New System.Drawing.Point(6, 21)
        Me.lblConfigurationfileName.Name = "lblConfigurationfileName"
        Me.lblConfigurationfileName.Size = New System.Drawing.Size(55, 13)
        Me.lblConfigurationfileName.TabIndex = 6
        Me.lblConfigurationfileName.Text = "File name:"
        '
        'StartTimer
        '
        Me.StartTimer.Interval = 300
        '
        'frmCompiler
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(334, 302)
        Me.Controls.Add(Me.gpbConfigFileProperties)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.gpbCompileOutput)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(350, 341)
        Me.Name = "frmCompiler"
        Me.Text = "frmCompiler"
        Me.gpbCompileOutput.ResumeLayout(False)
        Me.gpbCompileOutput.PerformLayout()
        Me.gpbConfigFileProperties.ResumeLayout(False)
        Me.gpbConfigFileProperties.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gpbCompileOutput As System.Windows.Forms.GroupBox
    Friend WithEvents lblCurrentSheet As System.Windows.Forms.Label
    Friend WithEvents lblSheet As System.Windows.Forms.Label
    Friend WithEvents pbrTaskProgress As System.Windows.Forms.ProgressBar
    Friend WithEvents txbMessages As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents gpbConfigFileProperties As System.Windows.Forms.GroupBox
    Friend WithEvents txbDataFile As System.Windows.Forms.TextBox
    Friend WithEvents lblConfigurationfileName As System.Windows.Forms.Label
    Friend WithEvents StartTimer As System.Windows.Forms.Timer
End Class
