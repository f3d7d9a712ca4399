<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectConfigurationFile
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectConfigurationFile))
        Me.gpbApplicaitons = New System.Windows.Forms.GroupBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txbConfigurationFile = New System.Windows.Forms.TextBox()
        Me.lblAppKey = New System.Windows.Forms.Label()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.OpenConfigFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gpbApplicaitons.SuspendLayout()
        Me.SuspendLayout()
        '
        'gpbApplicaitons
        '
        Me.gpbApplicaitons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gpbApplicaitons.Controls.Add(Me.Label1)
        Me.gpbApplicaitons.Controls.Add(Me.btnBrowse)
        Me.gpbApplicaitons.Controls.Add(Me.btnCancel)
        Me.gpbApplicaitons.Controls.Add(Me.txbConfigurationFile)
        Me.gpbApplicaitons.Controls.Add(Me.lblAppKey)
        Me.gpbApplicaitons.Controls.Add(Me.btnSelect)
        Me.gpbApplicaitons.Location = New System.Drawing.Point(12, 12)
        Me.gpbApplicaitons.Name = "gpbApplicaitons"
        Me.gpbApplicaitons.Size = New System.Drawing.Size(570, 104)
        Me.gpbApplicaitons.TabIndex = 1
        Me.gpbApplicaitons.TabStop = False
        Me.gpbApplicaitons.Text = "Path to the Configuration File (xls or xlsx)"
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.Location = New System.Drawing.Point(453, 19)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(111, 23)
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(10, 70)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(111, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txbConfigurationFile
        '
        Me.txbConfigurationFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txbConfigurationFile.Location = New System.Drawing.Point(85, 20)
        Me.txbConfigurationFile.Name = "txbConfigurationFile"
        Me.txbConfigurationFile.Size = New System.Drawing.Size(360, 20)
        Me.txbConfigurationFile.TabIndex = 1
        '
        'lblAppKey
        '
        Me.lblAppKey.AutoSize = True
        Me.lblAppKey.Location = New System.Drawing.Point(7, 23)
        Me.lblAppKey.Name = "lblAppKey"
        Me.lblAppKey.Size = New System.Drawing.Size(72, 13)
        Me.lblAppKey.TabIndex = 4
        Me.lblAppKey.Text = "Configuration:"
        '
        'btnSelect
        '
        Me.btnSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelect.Location = New System.Drawing.Point(453, 70)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(111, 23)
        Me.btnSelect.TabIndex = 4
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'OpenConfigFileDialog
        '
        Me.OpenConfigFileDialog.FileName = "OpenFileDialog"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(82, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(268, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "The path can be absolute or relative to the program file."
        '
        'frmSelectConfigurationFile
        '
        Me.AcceptButton = Me.btnSelect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(594, 128)
        Me.Controls.Add(Me.gpbApplicaitons)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximumSize = New System.Drawing.Size(610, 167)
        Me.MinimumSize = New System.Drawing.Size(610, 167)
        Me.Name = "frmSelectConfigurationFile"
        Me.Text = "Select Configuration File"
        Me.gpbApplicaitons.ResumeLayout(False)
        Me.gpbApplicaitons.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gpbApplicaitons As System.Windows.Forms.GroupBox
    Friend WithEvents txbConfigurationFile As System.Windows.Forms.TextBox
    Friend WithEvents lblAppKey As System.Windows.Forms.Label
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents OpenConfigFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
