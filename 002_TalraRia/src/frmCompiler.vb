'This class creates a form to show the results when compiling the configuration file.

Public Class frmCompiler
    Private _Definition As ClassDefinition
    Private _PG5Vers As PG5Version
    Private WithEvents _Compiler As ClassCompiler
    Private _StartTime As Date
    Private _Compiling As Boolean
    Private _DataFile As ClassExcel
    Private _FatalErrors As List(Of String)
    Private _Warnings As List(Of String)
    Private _Finished As Boolean
    Private _Result As System.Windows.Forms.DialogResult

    Public Sub New(ByRef Definition As ClassDefinition, ByRef PG5Vers As PG5Version)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _Definition = Definition
        _PG5Vers = PG5Vers
        _Compiling = False
        _FatalErrors = New List(Of String)
        _Warnings = New List(Of String)
    End Sub 'Constructor

    Private Sub frmCompiler_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            'Set the form caption and show the configuration file to compile
            Me.Text = sDisplayName & " compiler"
            txbDataFile.Text = System.IO.Path.Combine(_Definition.ConfigurationFileDir, _Definition.ConfigurationFile)
            'Save date/time compile started
            _StartTime = Now()
            'Start with error status. If compilation is succesfull, this will be overwritten later in this procedure
            _Result = DialogResult.Abort
            ' The form is made visible inside Load so the log and progress show before the timer
            ' starts the compilation.
            Me.Show()

            If _Definition.SearchNGCCFile(_PG5Vers) Then
                newLogEvent(LogTypes.SYST, "Successfully loaded NGCC file", "")
                'Tell user where we are
                HandleReportToGUI("-", "Preparing compiler")

                'Start compiling the data of the datasheets
                _Compiler = New ClassCompiler(_Definition, _PG5Vers)
                AddHandler _Compiler.SetProgressRangeEvent, AddressOf HandleSetProgressRange
                AddHandler _Compiler.SetProgressEvent, AddressOf HandleSetProgress
                AddHandler _Compiler.ReportActionEvent, AddressOf HandleReportToGUI
                AddHandler _Compiler.ReportResultEvent, AddressOf HandleReportResult

                'Allow the main sub to finish, before starting the actual code
                StartTimer.Enabled = True
            Else
                _FatalErrors.Add("Searching NGCC file failed")
                newLogEvent(LogTypes.EROR, "Searching NGCC file failed", "")
                HandleReportToGUI("-", "Error: Searching NGCC file failed")
                ' On this path the timer is never enabled, so _Compiler stays Nothing and the
                ' result is No.
                HandleReportResult(2, "Searching NGCC file failed")
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmCompiler_Load error: " & ex.Message, "")
        End Try
        'The compiler continues in StartTimer_Tick
    End Sub 'frmCompiler_Load(sender, e)


    'Start of the Compiler procedure
    Private Sub StartTimer_Tick(sender As Object, e As EventArgs) Handles StartTimer.Tick
        Try
            ' The timer is switched off first so the compilation starts from only one tick.
            StartTimer.Enabled = False
            'Set the mouse cursor to indicate work is being done
            Cursor.Current = Cursors.WaitCursor
            btnClose.Text = "Cancel compilation"           'Convert the OK button to Cancel button
            _Compiler.Execute()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "StartTimer_Tick error: " & ex.Message, "")
        Finally
            Cursor.Current = Cursors.Default
            btnClose.Text = "Close"
            ' The form only closes itself when the result is OK, which means type 0 or 1.
            If _Result = DialogResult.OK Then
                If GlobalSettings.FrmCompile_CloseAfterSuccess Then
                    Me.Close()
                End If
            End If
            btnClose.Select()          'Change focus to the Close button
        End Try
    End Sub 'StartTimer_Tick(sender, e)


    Private Sub HandleSetProgressRange(iMin As Integer, iMax As Integer)
        'Catch the setprogressrange event from the compiler
        Try
            pbrTaskProgress.Minimum = iMin
            pbrTaskProgress.Maximum = iMax
            pbrTaskProgress.Value = iMin
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleSetProgressRange error: " & ex.Message, "")
        End Try
    End Sub 'HandleSetProgressRange(iMin,iMax)

    Private Sub HandleSetProgress(iValue As Integer)
        'Catch the setprogress event from the compiler
        Try
            pbrTaskProgress.Value = iValue
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleSetProgress error: " & ex.Message, "")
        End Try
    End Sub 'HandleSetProgress(iValue)

    Private Sub HandleReportToGUI(sTable As String, sMessage As String)
        'Catch the reporttogui event from the compiler
        Dim iLen As Integer
        Dim iStart As Integer
        Try
            'If there is something to report
            If sMessage.Length > 0 Then
                'Are there already messages, seperate with a newline
                If txbMessages.Text.Length > 0 Then
                    txbMessages.Text &= vbNewLine & sMessage
                Else
                    txbMessages.Text &= sMessage
                End If
            End If

            'Always scroll to the bottom of the text field when needed
            iLen = Len(txbMessages.Text)
            ' InStrRev gives the 1-based position of the last vbNewLine, or 0 if there is none.
            ' Adding 1 turns it into the 0-based index of the first character of the last line.
            ' For "ab" & vbNewLine & "cd" (length 6), InStrRev gives 3, so the caret goes to 4,
            ' the "c".
            iStart = InStrRev(txbMessages.Text, vbNewLine)
            iStart = iStart + 1
            If iLen > iStart And iStart > 0 Then
                txbMessages.SelectionStart = iStart
                txbMessages.SelectionLength = 0
                ' Refresh repaints the box at once instead of waiting for the message loop,
                ' because these handlers run from inside the timer tick.
                txbMessages.Refresh()
                txbMessages.ScrollToCaret()
            End If

            ' This resets the caption that HandleReportResult changes to "Result:".
            lblSheet.Text = "Datasheet:"
            lblCurrentSheet.Text = sTable
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleReportToGUI error: " & ex.Message, "")
        End Try
    End Sub 'HandleReportToGUI(sTable,sMessage)


    Private Sub HandleReportResult(iType As Integer, sMessage As String)
        Try
            'Tell user the resulttype
            lblSheet.Text = "Result:"
            lblCurrentSheet.Text = sMessage
            ' The bar is filled to its maximum for every result, including errors.
            pbrTaskProgress.Value = pbrTaskProgress.Maximum
            ' 0 is success and 1 is success with warnings, and both give OK. 2 is an error and
            ' gives No. Any other value leaves _Result and the colour unchanged.
            Select Case iType
                Case 0
                    'Successfull
                    lblCurrentSheet.ForeColor = Color.Blue
                    _Result = DialogResult.OK
                Case 1
                    'Succesfull with warnings
                    lblCurrentSheet.ForeColor = Color.Red
                    _Result = DialogResult.OK
                Case 2
                    'Error
                    lblCurrentSheet.ForeColor = Color.Red
                    _Result = DialogResult.No
            End Select
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleReportResult error: " & ex.Message, "")
        End Try
    End Sub 'HandleReportResult(iType, sMessage)

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Try
            newLogEvent(LogTypes.INFO, "Closing frmCompiler window", "")

            'Close the form
            Me.Close()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "btnClose_Click error: " & ex.Message, "")
        End Try
    End Sub 'btnClose_Click(sender, e)

    Private Sub frmCompiler_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview is set on the form, so Escape reaches this handler even when a child control
        ' has focus.
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub frmCompiler_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Pass the result to the dialogresult property before the form is completely destroyed.
        Me.DialogResult = _Result
    End Sub

End Class
