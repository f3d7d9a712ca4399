' Hands the command-line arguments of a later launch to the running main MDI form instead of
' starting another instance.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_StartupNextInstance(sender As Object, e As Global.Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            Dim currentForm As Form = My.Application.MainForm
            ' The exact type must match, so a subclass or any other main form silently drops the
            ' arguments.
            If currentForm.GetType() Is GetType(Global.TalraRia.frmMainMDIContainer) Then
                CType(currentForm, Global.TalraRia.frmMainMDIContainer).NewArgumentsReceived(e.CommandLine.ToArray())
            End If
        End Sub

    End Class

End Namespace
