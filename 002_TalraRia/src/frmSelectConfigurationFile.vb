' Lets the user view and change the configuration workbook (xls or xlsx) of a ClassDefinition
' passed in by the caller. On load the text box shows the current definition. Browse opens a file
' dialog and shortens the chosen path relative to the program file folder. Select hands the text
' to setConfigurationFile and closes with OK only if that succeeds. Option Compare Text makes the
' path comparisons in getConfigFileName case-insensitive.
Option Compare Text

Public Class frmSelectConfigurationFile

#Region "Membervariablen"
    ''' <summary>
    ''' Definition being edited; read on load and browse, and written only through
    ''' setConfigurationFile in btnSelect_Click.
    ''' </summary>
    Private _Def As ClassDefinition
#End Region

#Region "Construction/Destruction"
    Public Sub New(ByRef definition As ClassDefinition)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _Def = definition

    End Sub
#End Region

#Region "Properties"

#End Region

#Region "Methods"

    Private Sub frmSelectConfigurationFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '---check definition
            Me.txbConfigurationFile.Text = _Def.ConfigurationFileDefinition

        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSelectConfigurationFile Load error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '---dialog canceled, no changes
        Try
            Me.Close()
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSelectConfigurationFile btnCancel_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            Dim sInitialDir As String
            ' The configuration folder may no longer exist, so the dialog falls back to the folder
            ' of the program file.
            If IO.Directory.Exists(_Def.ConfigurationFileDir) Then
                sInitialDir = _Def.ConfigurationFileDir
            Else
                sInitialDir = IO.Path.GetDirectoryName(_Def.ProgramFile)
            End If

            With Me.OpenConfigFileDialog
                Me.OpenConfigFileDialog.Title = "Browse for new Configuration file"
                .InitialDirectory = sInitialDir
                ' Pre-fills the dialog with the current file name so the existing file is selected
                ' when it is in the initial folder.
                .FileName = IO.Path.GetFileName(_Def.ConfigurationFile)
                .Filter = "Configuration file|*.xls;*.xlsx|All files (*.*)|*.*"
                ' Restores the process current directory after the dialog closes, so relative
                ' paths resolved elsewhere are unaffected.
                .RestoreDirectory = True
                If .ShowDialog() = DialogResult.OK Then
                    ' The text box gets the shortened form, not the raw dialog path.
                    Me.txbConfigurationFile.Text = getConfigFileName(.FileName)
                End If
            End With
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSelectConfigurationFile btnBrowse_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Function getConfigFileName(ByVal sFileFullPath As String) As String
        '---------------------------------------------------------------------------------------------------
        ' PURPOSE
        ''' <summary>cut off directory if data file is in the same directory as app file.</summary>
        '''
        ''' <_param name="sFileFullPath"> data file full path</_param>
        '''
        ''' <returns>new file name without path</returns>
        '---------------------------------------------------------------------------------------------------
        Try
            ' The full path is the default, used when no program folder is known or the file lies
            ' elsewhere.
            getConfigFileName = sFileFullPath

            If _Def.ProgramFileDir.Length > 0 Then
                Dim sDir As String = IO.Path.GetDirectoryName(sFileFullPath)
                ' sProgramDir is the parent of the program folder, used for the "..\" case.
                Dim sProgramDir As String = IO.Path.GetDirectoryName(_Def.ProgramFileDir)

                ' Example: ProgramFileDir "C:\Jobs\A". "C:\Jobs\A\cfg.xlsx" gives "cfg.xlsx",
                ' "C:\Jobs\cfg.xlsx" gives "..\cfg.xlsx", and "D:\cfg.xlsx" stays a full path.
                ' Case differences are ignored.
                If _Def.ProgramFileDir = sDir Then
                    '---data file in program file dir
                    getConfigFileName = IO.Path.GetFileName(sFileFullPath)
                ElseIf sProgramDir = sDir Then
                    '---data file in parent dir
                    getConfigFileName = "..\" & IO.Path.GetFileName(sFileFullPath)
                End If
            End If

        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "getConfigFileName error: " & ex.Message, "")
            ' On any error the caller still gets a usable full path.
            getConfigFileName = sFileFullPath
        End Try
    End Function

    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            ' Accepts a bare name, a "..\" relative name or a full path, as the error text below
            ' describes.
            If _Def.setConfigurationFile(Me.txbConfigurationFile.Text, True) Then
                '---close formular
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                ' On failure the form stays open so the user can correct the entry.
                MessageBox.Show("Failed to set new Configuration file (xls or xlsx)!" & vbCrLf & vbCrLf _
                                       & "Please make sure the file exists." & vbCrLf _
                                       & "If no path is specified, it must be located in the same folder as the program file (*.ngcf)" & vbCrLf _
                                       & "If the path is relative (..\), it must be relative to the location of the program file (*.ngcf)", _
                                           sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSelectConfigurationFile btnSelect_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub frmSelectConfigurationFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '---ecape: Close
        Try
            ' Escape closes like Cancel, without setting DialogResult to OK.
            If e.KeyCode = Keys.Escape Then Me.Close()
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class
