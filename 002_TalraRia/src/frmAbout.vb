''' <summary>
''' Dialog that shows the shared display name and version; OK or Escape closes it, and a failure
''' while filling the labels is only logged.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = "About " & sDisplayName
            Me.lblName.Text = sDisplayName
            Me.lblVersion.Text = "Version " & sDisplayVersion
        Catch ex As Exception
            ' A failure is logged only, so the dialog still opens and any label not yet set keeps
            ' its earlier text.
            Call newLogEvent(LogTypes.EROR, "frmAbout Load error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub frmAbout_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '---ecape: Close
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

End Class
