<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Me.gpbExcel = New System.Windows.Forms.GroupBox()
        Me.rbnExcelApp = New System.Windows.Forms.RadioButton()
        Me.rbnACEOLEDB = New System.Windows.Forms.RadioButton()
        Me.chkSaveBeforeCompile = New System.Windows.Forms.CheckBox()
        Me.lblExcelVersion = New System.Windows.Forms.Label()
        Me.txbExcelVersion = New System.Windows.Forms.TextBox()
        Me.lblOLEDBVersion = New System.Windows.Forms.Label()
        Me.txbOLEDBVersion = New System.Windows.Forms.TextBox()
        Me.gpbCompile = New System.Windows.Forms.GroupBox()
        Me.chkCloseAfterSuccess = New System.Windows.Forms.CheckBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.gpbExcel.SuspendLayout()
        Me.gpbCompile.SuspendLayout()
        Me.SuspendLayout()
        '
        'gpbExcel
        '
        Me.gpbExcel.Controls.Add(Me.rbnExcelApp)
        Me.gpbExcel.Controls.Add(Me.rbnACEOLEDB)
        Me.gpbExcel.Controls.Add(Me.chkSaveBeforeCompile)
        Me.gpbExcel.Controls.Add(Me.lblExcelVersion)
        Me.gpbExcel.Controls.Add(Me.txbExcelVersion)
        Me.gpbExcel.Controls.Add(Me.lblOLEDBVersion)
        Me.gpbExcel.Controls.Add(Me.txbOLEDBVersion)
        Me.gpbExcel.Location = New System.Drawing.Point(12, 12)
        Me.gpbExcel.Name = "gpbExcel"
        Me.gpbExcel.Size = New System.Drawing.Size(370, 126)
        Me.gpbExcel.TabIndex = 0
        Me.gpbExcel.TabStop = False
        Me.gpbExcel.Text = "Excel access type"
        '
        'rbnExcelApp
        '
        Me.rbnExcelApp.AutoSize = True
        Me.rbnExcelApp.Location = New System.Drawing.Point(10, 19)
        Me.rbnExcelApp.Name = "rbnExcelApp"
        Me.rbnExcelApp.Size = New System.Drawing.Size(110, 17)
        Me.rbnExcelApp.TabIndex = 1
        Me.rbnExcelApp.Text = "Excel application"
        '
        'rbnACEOLEDB
        '
        Me.rbnACEOLEDB.AutoSize = True
        Me.rbnACEOLEDB.Location = New System.Drawing.Point(10, 42)
        Me.rbnACEOLEDB.Name = "rbnACEOLEDB"
        Me.rbnACEOLEDB.Size = New System.Drawing.Size(110, 17)
        Me.rbnACEOLEDB.TabIndex = 2
        Me.rbnACEOLEDB.Text = "ACE OLE DB"
        '
        'chkSaveBeforeCompile
        '
        Me.chkSaveBeforeCompile.AutoSize = True
        Me.chkSaveBeforeCompile.Location = New System.Drawing.Point(10, 70)
        Me.chkSaveBeforeCompile.Name = "chkSaveBeforeCompile"
        Me.chkSaveBeforeCompile.Size = New System.Drawing.Size(260, 17)
        Me.chkSaveBeforeCompile.TabIndex = 3
        Me.chkSaveBeforeCompile.Text = "Save Configuration file before compilation"
        '
        'lblExcelVersion
        '
        Me.lblExcelVersion.AutoSize = True
        Me.lblExcelVersion.Location = New System.Drawing.Point(180, 21)
        Me.lblExcelVersion.Name = "lblExcelVersion"
        Me.lblExcelVersion.Size = New System.Drawing.Size(80, 13)
        Me.lblExcelVersion.TabIndex = 4
        Me.lblExcelVersion.Text = "Version found:"
        '
        'txbExcelVersion
        '
        Me.txbExcelVersion.Location = New System.Drawing.Point(290, 18)
        Me.txbExcelVersion.Name = "txbExcelVersion"
        Me.txbExcelVersion.ReadOnly = True
        Me.txbExcelVersion.Size = New System.Drawing.Size(70, 20)
        Me.txbExcelVersion.TabIndex = 5
        '
        'lblOLEDBVersion
        '
        Me.lblOLEDBVersion.AutoSize = True
        Me.lblOLEDBVersion.Location = New System.Drawing.Point(180, 44)
        Me.lblOLEDBVersion.Name = "lblOLEDBVersion"
        Me.lblOLEDBVersion.Size = New System.Drawing.Size(80, 13)
        Me.lblOLEDBVersion.TabIndex = 6
        Me.lblOLEDBVersion.Text = "Version found:"
        '
        'txbOLEDBVersion
        '
        Me.txbOLEDBVersion.Location = New System.Drawing.Point(290, 41)
        Me.txbOLEDBVersion.Name = "txbOLEDBVersion"
        Me.txbOLEDBVersion.ReadOnly = True
        Me.txbOLEDBVersion.Size = New System.Drawing.Size(70, 20)
        Me.txbOLEDBVersion.TabIndex = 7
        '
        'gpbCompile
        '
        Me.gpbCompile.Controls.Add(Me.chkCloseAfterSuccess)
        Me.gpbCompile.Location = New System.Drawing.Point(12, 144)
        Me.gpbCompile.Name = "gpbCompile"
        Me.gpbCompile.Size = New System.Drawing.Size(370, 48)
        Me.gpbCompile.TabIndex = 8
        Me.gpbCompile.TabStop = False
        Me.gpbCompile.Text = "Compile window"
        '
        'chkCloseAfterSuccess
        '
        Me.chkCloseAfterSuccess.AutoSize = True
        Me.chkCloseAfterSuccess.Location = New System.Drawing.Point(10, 20)
        Me.chkCloseAfterSuccess.Name = "chkCloseAfterSuccess"
        Me.chkCloseAfterSuccess.Size = New System.Drawing.Size(220, 17)
        Me.chkCloseAfterSuccess.TabIndex = 9
        Me.chkCloseAfterSuccess.Text = "Close after successful compilation"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(12, 204)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(111, 23)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(271, 204)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(111, 23)
        Me.btnOK.TabIndex = 10
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(394, 239)
        Me.Controls.Add(Me.gpbExcel)
        Me.Controls.Add(Me.gpbCompile)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.gpbExcel.ResumeLayout(False)
        Me.gpbExcel.PerformLayout()
        Me.gpbCompile.ResumeLayout(False)
        Me.gpbCompile.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gpbExcel As System.Windows.Forms.GroupBox
    Friend WithEvents rbnExcelApp As System.Windows.Forms.RadioButton
    Friend WithEvents rbnACEOLEDB As System.Windows.Forms.RadioButton
    Friend WithEvents chkSaveBeforeCompile As System.Windows.Forms.CheckBox
    Friend WithEvents lblExcelVersion As System.Windows.Forms.Label
    Friend WithEvents txbExcelVersion As System.Windows.Forms.TextBox
    Friend WithEvents lblOLEDBVersion As System.Windows.Forms.Label
    Friend WithEvents txbOLEDBVersion As System.Windows.Forms.TextBox
    Friend WithEvents gpbCompile As System.Windows.Forms.GroupBox
    Friend WithEvents chkCloseAfterSuccess As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
