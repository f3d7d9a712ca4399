' A Windows Forms child window edits the compilation lines of one program file. On load it checks
' for the spreadsheet application when save-before-compile is set, and it removes a program file
' under 10 bytes. If no program file is there, it asks the user for an application and builds a
' new program file from that application's template. It then reads the program file into a
' ClassDefinition and fills the grid from the definition's CLSList. Compiling re-reads the library
' info, copies the grid into the definition (applyConfig), writes the file and hands the
' definition to the parent window. Closing also writes the grid back, and the _ConfigOK flag
' decides whether the compile commands are enabled.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Environment

''' <summary>
''' Tab of the main window for one program file. It lists the compilation lines of the library
''' configuration in a grid, writes the selection back to the program file on close and starts
''' compilation.
''' </summary>
Public Class frmProgram

    ''' <summary>
    ''' The PG5 installation the main window found from its PG5= argument.
    ''' </summary>
    Friend ReadOnly Property PG5Vers As PG5Version
    ''' <summary>
    ''' Built in Load once the program file exists. It stays Nothing when no program file could be
    ''' found or created, and showLibHelp checks for that case before using it.
    ''' </summary>
    Friend Property Definition As ClassDefinition
    ''' <summary>The program file (.ngcf) this tab works on.</summary>
    Private ProgramFile As String

    ''' <summary>
    ''' True while Load runs, so that dgvCLS_CellValueChanged skips its sort-key sync and count
    ''' while loadConfig fills the grid. loadConfig updates the count itself at the end.
    ''' </summary>
    Private _FormLoading As Boolean
    ''' <summary>
    ''' Set True only once library info is known, either from the program file or from the
    ''' configuration file. The Finally blocks of Load and BrowseConfigFile copy it to the compile
    ''' button and menu item, and F2 checks it before compiling.
    ''' </summary>
    Private _ConfigOK As Boolean
    ''' <summary>
    ''' Only Load shows this dialog, and only when the program file is missing. Its
    ''' SelectedDefinition is read after it closes with OK.
    ''' </summary>
    Private fSelector As frmSelectLibrary

#Region "Form & Controls"

#Region "Form"

#Region "Form Load - Handling"

    ''' <summary>
    ''' Only stores the inputs. The file is read and possibly created later, in the Load handler.
    ''' </summary>
    Public Sub New(ByVal sFile As String, ByVal PG5Vers As PG5Version)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' The main window has already set up the log, read the settings and found PG5; the tab
        ' works on the file it was given.
        ProgramFile = sFile
        ' Backing field of the ReadOnly PG5Vers property, which has no setter. It is passed on to
        ' the library selector and to SearchNGCCFile.
        _PG5Vers = PG5Vers
        ' The main window previews F1 to F3 for the selected tab, so the tab does not as well.
        Me.KeyPreview = False
        ' Compile stays disabled until Load has read the library info.
        _ConfigOK = False
    End Sub

    ''' <summary>
    ''' configure sorting of grid
    ''' setup environment 
    ''' check Excel app
    ''' load configuration file
    ''' </summary>
    Private Sub frmProgram_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The whole load sits in one Try, so any failure is logged and the Finally block still
        ' sets the compile commands from _ConfigOK.
        Try
            _FormLoading = True
            Dim xlver As Integer
            If GlobalSettings.Excel_SaveBeforeCompile Then
                ' The returned version number decides the path. Any value below 12, including the
                ' one returned when nothing is found, gives a warning box and a log entry. Loading
                ' goes on either way.
                xlver = ClassExcelApplication.testExcelApplication
                If xlver >= 12 Then
                    newLogEvent(LogTypes.SYST, "Excel version found is: " & CStr(xlver), "")
                Else
                    MessageBox.Show("The option 'Save Configuration file before compilation' is set, but no Excel was found." & vbNewLine & "Please make sure you have installed Microsoft Excel, or disable the option'Save Configuration file before compilation'.", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    newLogEvent(LogTypes.WARN, "It seems that the Excel application is missing! (disable option 'Save Configuration file before compilation')", "")
                End If
            Else
                newLogEvent(LogTypes.INFO, "No Check for Excel because SaveBeforeCompile is disabled", "")
            End If
            '--------------
            '- (reading and) Checking Program file
            If File.Exists(ProgramFile) Then
                Dim fi As FileInfo = New FileInfo(ProgramFile)
                ' A file under 10 bytes is deleted, so the next check treats it as missing and
                ' prompts for an application. For example, a 0-byte file at the passed path ends
                ' up being replaced by a newly generated program file.
                If fi.Length < 10 Then
                    newLogEvent(LogTypes.INFO, "Empty Program file detected, removing it", "")
                    File.Delete(ProgramFile)
                End If
            End If
            If Not File.Exists(ProgramFile) Then
                newLogEvent(LogTypes.WARN, "Passed program file '" & ProgramFile & "' does not exist", "")
                newLogEvent(LogTypes.INFO, "Prompting user for required application", "")
                ' The selector gets the PG5 version. On OK, CreateNewProgram writes a new program
                ' file at the same path. On cancel the file stays missing, the branch below logs
                ' an error and Definition stays Nothing.
                fSelector = New frmSelectLibrary(Me.PG5Vers)
                fSelector.ShowDialog()
                If fSelector.DialogResult = Windows.Forms.DialogResult.OK Then
                    newLogEvent(LogTypes.INFO, "User has chosen application " & fSelector.SelectedDefinition.AppName & " as new configuration", "")
                    CreateNewProgram(fSelector.SelectedDefinition)
                Else
                    newLogEvent(LogTypes.WARN, "User has not chosen an application!", "")
                End If
            End If
            ' An empty path also skips reading, logs an error and leaves Definition as Nothing.
            If ProgramFile.Length > 0 Then
                If File.Exists(ProgramFile) Then
                    newLogEvent(LogTypes.SYST, "Passed program file '" & ProgramFile & "'", "")
                    ' The definition is created from the path before reading. It is therefore
                    ' non-Nothing from here on, even if readProgramFile fails.
                    Me.Definition = New ClassDefinition(ProgramFile)
                    ' reading the program file
                    If Me.Definition.readProgramFile Then
                        newLogEvent(LogTypes.INFO, "Successfully read program file", "")
                        ' An empty LibraryKey means the program file did not carry the library, so
                        ' it is looked up in the configuration file. Only a failure of that lookup
                        ' leaves _ConfigOK False after a successful read.
                        If Me.Definition.LibraryKey.Length = 0 Then
                            '- if the library is not readed from the PG5 program file 
                            Dim einf As String = ""
                            ' einf is passed by reference and receives the reason for a failure.
                            ' That reason is shown to the user and logged.
                            If Me.Definition.getLibraryInfoFromConfigFile(einf) Then
                                newLogEvent(LogTypes.INFO, "Successfully read library info from configuration file", "")
                                _ConfigOK = True
                            Else
                                MessageBox.Show("Failed to get Library Information file! Reason:" & vbNewLine & einf, sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                newLogEvent(LogTypes.EROR, "Error reading  read library info from configuration file: " & einf, "")
                            End If
                        Else
                            newLogEvent(LogTypes.INFO, "Skip reading library info from configuration file because it was read from program file", "")
                            _ConfigOK = True
                        End If
                        ' Logged on both paths, so the key in use can always be seen in the log
                        ' after a successful read.
                        newLogEvent(LogTypes.INFO, "Library key/type is: " & Me.Definition.LibraryKey, "")

                    Else
                        newLogEvent(LogTypes.EROR, "Error reading configuration file", "")
                    End If
                Else
                    newLogEvent(LogTypes.EROR, "Passed program file '" & ProgramFile & "' does not exist", "")
                End If
            Else
                newLogEvent(LogTypes.EROR, "Passed program file '" & ProgramFile & "' does not exist", "")
            End If
            ' loadConfig runs whenever a definition object exists, even if reading the program
            ' file or the library info failed. The grid then shows whatever the definition holds.
            If Not IsNothing(Me.Definition) Then
                loadConfig(Me.Definition)
            End If
            ' An exception above skips this line, leaving header clicks without the custom sorting.
            AddHandler dgvCLS.ColumnHeaderMouseClick, AddressOf dgSortColumns
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmProgram_Load error: " & ex.Message, "")
        Finally
            ' Runs after an exception too, so the compile commands reflect how far loading got.
            tsbCompile.Enabled = _ConfigOK
            CompileToolStripMenuItem.Enabled = _ConfigOK
            ' Cleared last, so grid edits made by the user from now on update the sort keys and
            ' the count.
            _FormLoading = False
        End Try

    End Sub

    ''' <summary>
    ''' copies template and creates program file
    ''' </summary>
    ''' <param name="definition"></param>
    Private Sub CreateNewProgram(ByRef definition As ClassNGC_Definition)
        ' Writes a new program file and, where a template exists, a matching data file beside it.
        ' Any failure is only logged, and Load then checks whether the program file exists.
        Try
            Dim foundfile As String = ""
            Dim newfile As String
            Dim StreamW As StreamWriter
            Dim templateName As String = ""
            ' Used only when no template is found. In that case no data file is copied, but the
            ' program file still names one with this extension.
            Dim newext As String = "xls" ' Excel (pre 2007!) as default extension
            newLogEvent(LogTypes.INFO, "Start creation of new program...", "")
            ' Any existing program file is removed first, so only the newly written content
            ' remains.
            If File.Exists(ProgramFile) Then
                newLogEvent(LogTypes.WARN, "Deleting present program file '" & ProgramFile & "'", "")
                File.Delete(ProgramFile)
            End If
            '- looking for a template file (.ngctx)
            newfile = Path.Combine(definition.FilePath, definition.AppKey & ".ngctx")
            ' The .ngctx template is preferred over .ngct, and the choice sets the data file's
            ' extension. For example, with AppKey "ABC", if ABC.ngctx is in FilePath the data file
            ' gets .xlsx; otherwise, if ABC.ngct is there, it gets .xls.
            If File.Exists(newfile) Then
                templateName = newfile
                newext = "xlsx"
            Else
                newfile = Path.Combine(definition.FilePath, definition.AppKey & ".ngct")
                If File.Exists(newfile) Then     'template file (.ngct)
                    templateName = newfile
                    newext = "xls"
                End If
            End If
            ' The data file is named after the program file, in the same folder. For example,
            ' Plant.ngcf with an .ngctx template gives Plant.xlsx.
            foundfile = Path.Combine(Path.GetDirectoryName(ProgramFile), Path.GetFileNameWithoutExtension(ProgramFile) & "." & newext)
            ' An existing data file is kept as it is, and the new program file still points at it
            ' through DataFile.
            If File.Exists(foundfile) Then   ' to prevent overwriting existing config file
                newLogEvent(LogTypes.WARN, "Configuration file already present in target folder: '" & foundfile & "', it will not be overwritten", "")
            Else
                If templateName.Length > 0 Then
                    File.Copy(templateName, foundfile)
                    newLogEvent(LogTypes.INFO, "Copied '" & Path.GetFileName(templateName) & "' to '" & foundfile & "'", "")
                Else
                    ' The error names the .ngct path only, though the .ngctx file was looked for
                    ' first.
                    newLogEvent(LogTypes.EROR, "Could not find template '" & Path.Combine(definition.FilePath, definition.AppKey & ".ngct") & "'", "")
                End If
            End If
            ' The file is removed again just before writing. The writer is also opened with append
            ' False, so the file always starts empty.
            If File.Exists(ProgramFile) Then
                newLogEvent(LogTypes.WARN, "Deleting present program file '" & ProgramFile & "'", "")
                File.Delete(ProgramFile)
            End If
            If ProgramFile.Length > 0 Then
                ' Written in the platform's default encoding, not UTF-8 explicitly.
                StreamW = New StreamWriter(ProgramFile, False, Encoding.Default)
                newLogEvent(LogTypes.INFO, "Start writing new program file '" & ProgramFile & "'", "")
                ' ";; " is 3 characters, so padding to 81 adds 78 dashes, giving an 81-character
                ' rule line.
                StreamW.WriteLine(";; ".PadRight(81, CChar("-")))
                StreamW.WriteLine(";; Program file generated by NG-Configurator version " & sDisplayVersion)
                StreamW.WriteLine(";;")
                ' Sections and key=value lines in INI style. [NGCONFIG] records the writing
                ' version and the data file name, and [GROUPS] starts the letters A to F at 0.
                StreamW.WriteLine("[NGCONFIG]")
                StreamW.WriteLine("Version=" & sDisplayVersion)
                StreamW.WriteLine("DataFile=" & Path.GetFileName(foundfile))
                StreamW.WriteLine("[GROUPS]")
                StreamW.WriteLine("A=0")
                StreamW.WriteLine("B=0")
                StreamW.WriteLine("C=0")
                StreamW.WriteLine("D=0")
                StreamW.WriteLine("E=0")
                StreamW.WriteLine("F=0")
                ' Close flushes the buffered lines. Without it the file could stay empty on disk.
                StreamW.Close()
            Else
                newLogEvent(LogTypes.EROR, "No program filename specified", "")
            End If
            newLogEvent(LogTypes.INFO, "Finished creation of new program", "")
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "CreateNewProgram error:  " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' load configuration to grid if there is one
    ''' </summary>
    ''' <param name="Def"></param>
    Private Sub loadConfig(ByRef Def As ClassDefinition)
        ' Fills the header text boxes and the grid from the definition. It is called only from
        ' Load, while _FormLoading is True.
        Try
            txbConfigFile.Text = Def.ConfigurationFileDefinition
            txbConfigType.Text = Def.LibraryKey
            txbConfigLib.Text = Def.LibraryName
            ' Cleared first, so a repeated load does not duplicate rows.
            dgvCLS.Rows.Clear()
            ' Six cells in the grid's column order: code, hidden code sort key, enabled, hidden
            ' enabled sort key, CLN, description.
            ' Object cells, so the Enabled cell holds the Boolean that the checkbox column shows.
            Dim row(5) As Object
            ' Rows are added in the dictionary's value order. The grid keeps that order until the
            ' user sorts by a column.
            For Each x As ClassCLS In Def.CLSList.Values
                row(0) = x.CLC
                ' The zero-padded key makes text sorting match numeric order for values 0 to 99.
                ' For example, 3 becomes "03" and sorts before "12", whereas "3" would sort after
                ' "12".
                row(1) = x.CLC_SortOrder.ToString("D2")
                ' The hidden "1"/"0" text copies the checkbox state, so that column can also be
                ' sorted as text.
                If x.Enabled Then
                    row(2) = True
                    row(3) = "1"
                Else
                    row(2) = False
                    row(3) = "0"
                End If
                row(4) = x.CLN
                row(5) = x.Description
                dgvCLS.Rows.Add(row)
            Next
            ' Needed here because CellValueChanged skips the count while _FormLoading is set.
            updateCLCCount()
            txbOutputFile.Text = Def.OutputFile
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "loadConfig Error: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Apply values from grid to config objects
    ''' </summary>
    Private Function applyConfig(ByRef Def As ClassDefinition) As Boolean
        Try
            ' EndEdit commits a cell that is still being edited. Without it, the text typed last
            ' would not reach the cell value read below.
            dgvCLS.EndEdit()
            For Each dr As DataGridViewRow In dgvCLS.Rows
                Dim dict As Dictionary(Of String, ClassCLS) = Def.CLSList
                ' Rows are matched to definition entries by their code, so the grid's current sort
                ' order does not matter. Rows whose code is not in CLSList are skipped.
                Dim key As String = CStr(dr.Cells("CLS_CLCode").Value)
                If dict.ContainsKey(key) Then
                    ' The object cell value is converted to Boolean implicitly, and a Nothing cell
                    ' converts to False.
                    dict(key).Enabled = dr.Cells("CLS_Enabled").Value
                    dict(key).CLN = CStr(dr.Cells("CLS_CLN").Value)
                    dict(key).Description = CStr(dr.Cells("CLS_Description").Value)
                End If

            Next
            updateCLCCount()
            ' True even when no row matched. False only comes from an exception, and it stops both
            ' callers from writing the file.
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "loadConfig error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows whose Enabled checkbox is ticked and shows the number in the text box. It is
    ''' called after loading, after each grid change and after applying.
    ''' </summary>
    Private Sub updateCLCCount()
        Try
            Dim count As Integer = 0
            For Each dr As DataGridViewRow In dgvCLS.Rows
                ' The cell value is used directly as a Boolean, so a Nothing value counts as
                ' unticked.
                If dr.Cells("CLS_Enabled").Value Then
                    count += 1
                End If
            Next
            ' The integer is converted to text implicitly.
            txbSelectedCLC.Text = count
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "updateCLCCount error: " & ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Close Handling"

#End Region


#End Region

#Region "EVENTS coming from controls"

#Region "Generic datagridview handling"

    ''' <summary>
    ''' Keeps the hidden Enabled sort key and the ticked count in step with user changes.
    ''' </summary>
    Private Sub dgvCLS_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvCLS.CellValueChanged
        Try
            ' Skipped during load, when loadConfig already sets the sort keys and the count.
            If Not _FormLoading Then
                ' Row -1 is the header. This keeps the hidden sort cell in step with the
                ' checkbox after each user change.
                If e.ColumnIndex = CLS_Enabled.Index And e.RowIndex <> -1 Then
                    Dim dr As DataGridViewRow = dgvCLS.Rows(e.RowIndex)
                    If dr.Cells("CLS_Enabled").Value Then
                        dr.Cells("CLS_Enabled_Sort").Value = "1"
                    Else
                        dr.Cells("CLS_Enabled_Sort").Value = "0"
                    End If
                End If
                ' Runs after a change in any column, not only the checkbox column.
                updateCLCCount()
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "dgvCLS_CellValueChanged error: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Commits a checkbox click at once, so CellValueChanged fires on the click rather than when
    ''' the cell loses focus. This keeps the sort key and the count current while the user clicks.
    ''' </summary>
    Private Sub dgvCLS_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvCLS.CurrentCellDirtyStateChanged
        '- get a value change immediately when a checkbox is clicked
        Try
            If dgvCLS.IsCurrentCellDirty Then
                dgvCLS.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Attached in Load after the grid is filled. Header clicks on the code and Enabled columns
    ''' sort by their hidden key columns and draw the arrow on the clicked header.
    ''' </summary>
    Private Sub dgSortColumns(sender As Object, e As DataGridViewCellMouseEventArgs)
        Dim dgv As DataGridView = CType(sender, DataGridView)
        Dim oldC As DataGridViewColumn = dgv.Columns(e.ColumnIndex)
        Try
            ' Only columns set to programmatic sorting are sorted here. For any other column, the
            ' two custom arrows are cleared.
            If oldC.SortMode = DataGridViewColumnSortMode.Programmatic Then
                ' StartsWith matches both the visible code column and its hidden "_Sort" twin. For
                ' example, codes with sort orders 3 and 12 sort by "03" and "12", not by the code
                ' text.
                If oldC.Name.StartsWith("CLS_CLCode") Then
                    Dim newC As DataGridViewColumn = dgv.Columns("CLS_CLCode_Sort")
                    ' The next direction comes from the grid's last sort, whichever column that
                    ' was. After an ascending sort by code, the first click on Enabled therefore
                    ' sorts descending.
                    Select Case dgv.SortOrder
                        Case SortOrder.None
                            dgv.Sort(newC, System.ComponentModel.ListSortDirection.Ascending)
                            oldC.HeaderCell.SortGlyphDirection = SortOrder.Ascending
                        Case SortOrder.Ascending
                            dgv.Sort(newC, System.ComponentModel.ListSortDirection.Descending)
                            oldC.HeaderCell.SortGlyphDirection = SortOrder.Descending
                        Case SortOrder.Descending
                            dgv.Sort(newC, System.ComponentModel.ListSortDirection.Ascending)
                            oldC.HeaderCell.SortGlyphDirection = SortOrder.Ascending
                    End Select
                    ' The other custom arrow is cleared, so only the clicked column shows one.
                    dgv.Columns("CLS_Enabled").HeaderCell.SortGlyphDirection = SortOrder.None
                ElseIf oldC.Name.StartsWith("CLS_Enabled") Then
                    Dim newC As DataGridViewColumn = dgv.Columns("CLS_Enabled_Sort")
                    Select Case dgv.SortOrder
                        Case SortOrder.None
                            dgv.Sort(newC, System.ComponentModel.ListSortDirection.Ascending)
                            oldC.HeaderCell.SortGlyphDirection = SortOrder.Ascending
                        Case SortOrder.Ascending
                            dgv.Sort(newC, System.ComponentModel.ListSortDirection.Descending)
                            oldC.HeaderCell.SortGlyphDirection = SortOrder.Descending
                        Case SortOrder.Descending
                            dgv.Sort(newC, System.ComponentModel.ListSortDirection.Ascending)
                            oldC.HeaderCell.SortGlyphDirection = SortOrder.Ascending
                    End Select
                    dgv.Columns("CLS_CLCode").HeaderCell.SortGlyphDirection = SortOrder.None
                Else
                    ' Other programmatic columns are sorted by their own values, using the same
                    ' rule for alternating direction.
                    Select Case dgv.SortOrder
                        Case SortOrder.None
                            dgv.Sort(oldC, System.ComponentModel.ListSortDirection.Ascending)
                        Case SortOrder.Ascending
                            dgv.Sort(oldC, System.ComponentModel.ListSortDirection.Descending)
                        Case SortOrder.Descending
                            dgv.Sort(oldC, System.ComponentModel.ListSortDirection.Ascending)
                    End Select
                    dgv.Columns("CLS_Enabled").HeaderCell.SortGlyphDirection = SortOrder.None
                    dgv.Columns("CLS_CLCode").HeaderCell.SortGlyphDirection = SortOrder.None
                End If
            Else
                dgv.Columns("CLS_Enabled").HeaderCell.SortGlyphDirection = SortOrder.None
                dgv.Columns("CLS_CLCode").HeaderCell.SortGlyphDirection = SortOrder.None
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "dgSortColumns error: " & ex.Message, "")
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Apply and Write File
    ''' Compile program file in the main window, which shows the messages and the progress
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub PrepareCompilation()
        ' The steps run in a fixed order. Each one runs only if the one before it succeeded, and
        ' any exception is logged.
        Try
            newLogEvent(LogTypes.INFO, "Start compilation of configuration...", "")
            Dim success As Boolean = False
            Dim errinf As String = ""
            ' The library info is re-read from the configuration file on every compile, so edits
            ' made to that file after the form loaded are picked up.
            If Definition.getLibraryInfoFromConfigFile(errinf) Then
                newLogEvent(LogTypes.INFO, "Successfully read library info from configuration file", "")
                ' The comparison is case-sensitive, and a difference is only logged. The text
                ' boxes are then overwritten with the newly read values.
                If String.Compare(txbConfigType.Text, Definition.LibraryKey) <> 0 Then           'cross-check
                    newLogEvent(LogTypes.WARN, "Change of library key detected after loading the library info from the config file! Updated to: " & Definition.LibraryKey & " (was " & txbConfigType.Text & ")", "")
                End If
                txbConfigType.Text = Definition.LibraryKey
                txbConfigLib.Text = Definition.LibraryName
                ' Order matters: grid values go into Definition, Definition is written to file,
                ' and only then is the compilation started.
                If applyConfig(Definition) Then
                    If Definition.writeConfigFile Then
                        ' The form's parent must be the main MDI window. Otherwise the cast
                        ' throws, and the exception is caught and logged below.
                        Dim mainForm As frmMainMDIContainer = CType(Me.ParentForm, frmMainMDIContainer)
                        ' Only the result code OK counts as success. Messages and progress are
                        ' left to the main window.
                        If mainForm.compileConfig(Definition) = ResultCodes.OK Then
                            success = True
                        End If
                    Else
                        newLogEvent(LogTypes.EROR, "PrepareCompilation error: Failed to write configuration to file", "")
                        MessageBox.Show("Failed to write configuration to file", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    newLogEvent(LogTypes.EROR, "PrepareCompilation error: Failed to apply values", "")
                End If
                If success Then
                    newLogEvent(LogTypes.INFO, "Succesfully finished compilation of configuration", "")
                Else
                    newLogEvent(LogTypes.INFO, "Failed to compile the configuration", "")
                End If
            Else
                newLogEvent(LogTypes.EROR, "Failed to read Library Info from Config file: " & errinf, "")
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "PrepareCompilation error: " & ex.Message, "")
        End Try
    End Sub

    Friend Sub openConfigurationFile()
        Try
            ' The file's path is built from the definition's configuration directory and file
            ' name.
            Dim fname As String = Path.Combine(Definition.ConfigurationFileDir, Definition.ConfigurationFile)
            If File.Exists(fname) Then
                Dim EditConfig As New Process
                Dim StartEdit As New ProcessStartInfo(fname)
                ' With shell execution, the file opens in the application associated with its
                ' extension.
                StartEdit.UseShellExecute = True
                StartEdit.WindowStyle = ProcessWindowStyle.Normal
                EditConfig.StartInfo = StartEdit
                EditConfig.Start()
            Else
                MessageBox.Show("The configuration file '" & Definition.ConfigurationFile & "'can not be found!", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "openConfigurationFile error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub showAppHelp()
        Try
            Dim hPath As String = Environment.CurrentDirectory
            ' The help file is looked up next to the executing assembly, so the working directory
            ' does not affect where it is found.
            hPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim fname As String = Path.Combine(hPath, "TalraRia.chm")
            If File.Exists(fname) Then
                Help.ShowHelp(Me, fname)
            Else
                newLogEvent(LogTypes.WARN, "Could not show application help, file '" & fname & "' does not exist", "")
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "showAppHelp error: " & ex.Message, "")
        End Try
    End Sub
    Friend Sub showLibHelp()
        Try
            If Not IsNothing(Definition) Then
                ' SearchNGCCFile must succeed before DefinitionFile is used, because the help
                ' file's folder and name come from it.
                If Definition.SearchNGCCFile(PG5Vers) Then
                    Dim fname As String = Path.Combine(Definition.DefinitionFile.FilePath, Definition.DefinitionFile.HelpFile)
                    If File.Exists(fname) Then
                        Help.ShowHelp(Me, fname)
                    Else
                        newLogEvent(LogTypes.WARN, "Could not show library help, file '" & fname & "' does not exist", "")
                    End If
                Else
                    newLogEvent(LogTypes.WARN, "Could not show library help, failed to read NGCC file", "")
                End If
            Else
                newLogEvent(LogTypes.WARN, "Could not show library help, configuation is not initialized", "")
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "showLibHelp error: " & ex.Message, "")
        End Try
    End Sub

#Region "Toolstrip handling (icons)"

    ''' <summary>
    ''' Toolbar and menu items call the same methods as F1 to F3. On these paths, compiling is
    ''' prevented only by the disabled state set from _ConfigOK.
    ''' </summary>
    Private Sub tsbCompile_Click(sender As Object, e As EventArgs) Handles tsbCompile.Click
        Try
            PrepareCompilation()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "tsbCompile_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub tsbEditConfig_Click(sender As Object, e As EventArgs) Handles tsbEditConfig.Click
        Try
            openConfigurationFile()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "tsbEditConfig_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub tsbConfigHelp_Click(sender As Object, e As EventArgs) Handles tsbLibraryHelp.Click
        Try
            showLibHelp()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "tsbConfigHelp_Click error: " & ex.Message, "")
        End Try
    End Sub

#End Region

#Region "Menu Handling"

    Private Sub CloseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CloseToolStripMenuItem.Click
        Try
            ' Close raises Closing, which writes the grid back to the program file.
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OpenCompiledFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenCompiledFileToolStripMenuItem.Click
        Try
            ' The compiled output is looked up in the program file's folder, not in the
            ' configuration file's folder.
            Dim fname As String = Path.Combine(Definition.ProgramFileDir, Definition.OutputFile)
            If File.Exists(fname) Then
                Dim ViewFile As New Process
                Dim LookFile As New ProcessStartInfo(fname)
                LookFile.UseShellExecute = True
                LookFile.WindowStyle = ProcessWindowStyle.Normal
                ViewFile.StartInfo = LookFile
                ViewFile.Start()
            Else
                MessageBox.Show("The output file '" & fname & "' does not exist" & vbNewLine & vbNewLine & "Please first compile the configuration", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OpenOutputfile error:" & ex.Message, "")
        End Try
    End Sub

    Private Sub BrowseForNewConfigurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BrowseForNewConfiurationToolStripMenuItem.Click
        BrowseConfigFile()
    End Sub

    ''' <summary>
    ''' Lets the user pick another configuration file and then re-reads the library info. The result
    ''' decides whether compiling is allowed.
    ''' </summary>
    Friend Sub BrowseConfigFile()
        Try
            ' The dialog works on the same definition object. After OK, the text box is refreshed
            ' from it.
            Dim fbrowse As New frmSelectConfigurationFile(Definition)
            fbrowse.ShowDialog()
            If fbrowse.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim einf As String = ""
                txbConfigFile.Text = Definition.ConfigurationFileDefinition
                newLogEvent(LogTypes.INFO, "User has chosen new configuration file: '" & Definition.ConfigurationFileDefinition & "'", "")
                ' _ConfigOK follows the outcome of this read. If the dialog is cancelled, the flag
                ' keeps its previous value.
                If Definition.getLibraryInfoFromConfigFile(einf) Then
                    newLogEvent(LogTypes.INFO, "Successfully read library info from new configuration file", "")
                    _ConfigOK = True
                Else
                    MessageBox.Show("Failed to get Library Information file! Reason:" & vbNewLine & einf, sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    newLogEvent(LogTypes.EROR, "Error reading library info from new configuration file: " & einf, "")
                    _ConfigOK = False
                End If
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "BrowseForNewConfigurationToolStripMenuItem_Click error: " & ex.Message, "")
        Finally
            ' Set in Finally, so the compile commands also match _ConfigOK after an exception.
            tsbCompile.Enabled = _ConfigOK
            CompileToolStripMenuItem.Enabled = _ConfigOK
        End Try

    End Sub

    Private Sub PreferencesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PreferencesToolStripMenuItem.Click
        Try
            ' The settings object is passed to the dialog. Excel_SaveBeforeCompile is checked only
            ' in Load, so a change here affects windows opened later.
            Dim pref As New frmSettings(GlobalSettings)
            pref.ShowDialog()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "PreferencesToolStripMenuItem_Click error: " & ex.Message, "")
        End Try

    End Sub


    Private Sub EditToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditToolStripMenuItem.Click
        Try
            openConfigurationFile()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "EditToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub CompileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CompileToolStripMenuItem.Click
        Try
            PrepareCompilation()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "CompileToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub


    Private Sub CheckToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CheckToolStripMenuItem.Click

    End Sub

    Private Sub NGConfigHelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NGConfigHelpToolStripMenuItem.Click
        Try
            showAppHelp()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "NGConfigHelpToolStripMenuItem_Click error: " & ex.Message, "")
        End Try

    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        Try
            Dim abox As New frmAbout
            abox.ShowDialog()
            abox.TopLevel = True
            abox.Activate()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "AboutToolStripMenuItem_Click error: " & ex.Message, "")
        End Try

    End Sub

    Private Sub LibraryHelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LibraryHelpToolStripMenuItem.Click
        Try
            showLibHelp()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "LibraryHelpToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Runs each time the form closes, including through the Close menu item, so grid changes are
    ''' always written without asking.
    ''' </summary>
    Private Sub frmProgram_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ApplyModifOnClose()
    End Sub

    Friend Sub ApplyModifOnClose()

        Try
            ' A failure to apply or write is only logged, and the close is not cancelled.
            If applyConfig(Definition) Then
                If Definition.writeConfigFile Then
                    newLogEvent(LogTypes.INFO, "NG-Configurator closing (changes written to Program file)", "")
                Else
                    newLogEvent(LogTypes.WARN, "NG-Configurator closing (failed to write to Program file )", "")
                End If
            Else
                newLogEvent(LogTypes.WARN, "NG-Configurator closing (failed to apply changes to Program file )", "")
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ApplyModifOnClose error: " & ex.Message, "")
        End Try


    End Sub

    ''' <summary>
    ''' With KeyPreview off, this handler receives keys only while the form itself has focus. F2
    ''' checks _ConfigOK here because this path bypasses the disabled compile button.
    ''' </summary>
    Private Sub frmProgram_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Try
            If e.KeyCode = Keys.F1 Then
                showLibHelp()
            ElseIf e.KeyCode = Keys.F2 Then
                If _ConfigOK Then
                    PrepareCompilation()
                Else
                    MessageBox.Show("Cannot compile because configuration was not read successfully", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            ElseIf e.KeyCode = Keys.F3 Then
                openConfigurationFile()
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmProgram_KeyDown error: " & ex.Message, "")
        End Try
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Called by the main window when it is activated again, with the cursor's screen position.
    ''' </summary>
    Friend Sub onActivation(ByVal mPos As System.Drawing.Point)
        ' forward the click that activated the form to the strip item under the cursor
        Dim r As Rectangle
        ' Tool strip item bounds are relative to the tool strip, which sits below the menu strip,
        ' so the menu height is added to reach form coordinates. For example, with a 24-pixel
        ' menu, an item at Y=2 is tested at Y=26 before conversion to screen coordinates.
        If ToolStrip1.Visible Then
            For Each ti As ToolStripItem In ToolStrip1.Items
                r = ti.Bounds
                r.Y += MenuStrip1.Height
                Dim sr As Rectangle = Me.RectangleToScreen(r)
                If sr.Contains(mPos) Then
                    ti.PerformClick()
                End If
            Next
        End If
        ' Menu bounds need no offset because the menu strip is at the top of the form. A top-level
        ' menu under the cursor has its drop-down opened instead of being clicked.
        For Each mi As ToolStripMenuItem In MenuStrip1.Items
            r = mi.Bounds
            Dim sr As Rectangle = Me.RectangleToScreen(r)
            If sr.Contains(mPos) Then
                If TypeOf mi Is ToolStripDropDownItem Then
                    Dim dr As ToolStripDropDownItem = mi
                    dr.ShowDropDown()
                Else
                    mi.PerformClick()
                End If
            End If
        Next
    End Sub

End Class
