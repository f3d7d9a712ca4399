''' <summary>
''' Edits the ClassSettings object given to the constructor in a dialog. Load copies its values into
''' the controls. OK copies the choices back into the same object, saves it with writeToFile and
''' closes with DialogResult OK, while Cancel and Escape close without touching it. The found Excel
''' and ACE OLEDB versions are only shown and never written back.
''' </summary>
Public Class frmSettings

#Region "Membervariablen"
    Private _Settings As ClassSettings
#End Region

#Region "Construction/Destruction"
    Public Sub New(ByVal settings As ClassSettings)

        InitializeComponent()

        _Settings = settings

    End Sub
#End Region

#Region "Methods"

    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '---show the stored settings and the versions found at start (-1: not probed yet)
            Me.rbnExcelApp.Checked = (_Settings.Excel_AccessType = AccessTypes.ExcelApp)
            ' If the stored access type is neither value, both radio buttons start unchecked.
            Me.rbnACEOLEDB.Checked = (_Settings.Excel_AccessType = AccessTypes.ACE_OLEDB)
            Me.chkSaveBeforeCompile.Checked = _Settings.Excel_SaveBeforeCompile
            Me.chkCloseAfterSuccess.Checked = _Settings.FrmCompile_CloseAfterSuccess
            Me.txbExcelVersion.Text = CStr(_Settings.FoundExcelAutoVersion)
            Me.txbOLEDBVersion.Text = CStr(_Settings.FoundACEOLEDBVersion)
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSettings Load error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '---dialog canceled, no changes
        Try
            Me.Close()
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSettings btnCancel_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' Any state but ExcelApp checked becomes ACE_OLEDB, including the case where both
            ' buttons are unchecked.
            _Settings.Excel_AccessType = If(Me.rbnExcelApp.Checked, AccessTypes.ExcelApp, AccessTypes.ACE_OLEDB)
            _Settings.Excel_SaveBeforeCompile = Me.chkSaveBeforeCompile.Checked
            _Settings.FrmCompile_CloseAfterSuccess = Me.chkCloseAfterSuccess.Checked
            ' A failed write is only logged: the object keeps the new values and the dialog still
            ' returns OK.
            If Not _Settings.writeToFile() Then
                newLogEvent(LogTypes.EROR, "frmSettings: failed to write settings to '" & SettingsFile & "'", "")
            End If
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSettings btnOK_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub frmSettings_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '---ecape: Close
        Try
            ' Escape discards the edits, as Cancel does; exceptions here are swallowed.
            If e.KeyCode = Keys.Escape Then Me.Close()
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class
