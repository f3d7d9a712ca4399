Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Environment

''' <summary>
''' Main window. It lists the compilation lines of the library configuration in a grid, writes the
''' selection back to the program file on close and starts compilation.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Set once by setFiles from the PG5= argument. It gets 0 when that argument is missing or
    ''' lacks five digits.
    ''' </summary>
    Friend ReadOnly Property PG5Vers As PG5Version
    ''' <summary>
    ''' True whenever any argument starts with PG5=, even if its digits are malformed. Without it
    ''' Load refuses to run.
    ''' </summary>
    Friend ReadOnly Property PG5AddOn As Boolean
    ''' <summary>
    ''' Non-empty only when an argument follows -cpt. Load then encrypts that file and closes
    ''' instead of opening a configuration.
    ''' </summary>
    Friend ReadOnly Property CryptThisFile As String = ""
    Friend Property Definition As ClassDefinition

    Private _FormLoading As Boolean
    Private _ConfigOK As Boolean
    Private fSelector As frmSelectLibrary
    Private fCompile As frmCompiler
    ''' <summary>
    ''' Starts True so the first Activated event, at startup, is not taken as a click to forward.
    ''' CompileConfig sets it again before showing the compiler dialog.
    ''' </summary>
    Private first_run As Boolean = True

#Region "Form & Controls"

#Region "Form"

#Region "Form Load - Handling"

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        modDeclaration.GlobalSettings = New ClassSettings()
        ' Stays False until library info has been read. It alone decides whether the compile
        ' controls are enabled and whether F2 compiles.
        _ConfigOK = False
    End Sub

    ''' <summary>
    ''' configure sorting of grid
    ''' setup environment 
    ''' check Excel app
    ''' load configuration file
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Makes CellValueChanged ignore the grid fill done by loadConfig. It is reset in
            ' Finally, so an error or Exit Sub cannot leave it set.
            _FormLoading = True
            ' Must run first. It parses the command line and sets sDisplayName, the log file and
            ' the settings path that everything below uses.
            If Not setFiles() Then
                MessageBox.Show("Unable to setup basic environment", "NG-Configurator 3", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Me.Text = sDisplayName & " " & sDisplayVersion
            newLogEvent(LogTypes.SYST, "****************", "")
            newLogEvent(LogTypes.SYST, "Starting " & sDisplayName & " version " & sDisplayVersion, "")
            '--------------
            If CryptThisFile.Length > 0 Then
                newLogEvent(LogTypes.SYST, "Launched with -cpt parameter; encrypt file '" & CryptThisFile & "'", "")
                Dim einf As String = ""
                Dim chk As ClassBINI = New ClassBINI(CryptThisFile, False)
                If chk.encryptFile(einf) Then
                    MessageBox.Show(einf, sDisplayVersion, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(einf, sDisplayVersion, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Me.Close()
            Else
                '--------------
                '- Reading of the GlobalSettings
                If GlobalSettings.readFromFile() Then
                    newLogEvent(LogTypes.SYST, "Application settings OK", "")
                Else
                    newLogEvent(LogTypes.EROR, "Failed to read application settings", "")
                End If
                '--------------
                If Me.PG5AddOn Then
                    If Me.PG5Vers.Version.Length > 0 Then
                        newLogEvent(LogTypes.SYST, "Launched as PG5 Add-on from PG5 version '" & _PG5Vers.Version & "' for user '" & _PG5Vers.UserName & "'", "")
                    Else
                        newLogEvent(LogTypes.EROR, "Launched as PG5 Add-on but PG5 executable could not be found for PG5 version '" & _PG5Vers.IntVers & "'", "")
                    End If
                    newLogEvent(LogTypes.INFO, "Scanning for Library definition files", "")
                    If Me.PG5Vers.ScanProjectLibraries(ProgramFile) Then
                    End If
                    If _PG5Vers.UseLibrariesList Then
                        newLogEvent(LogTypes.INFO, "Found " & Me.PG5Vers.Libraries.Count & " Library definition files specified in saia5pj file", "")
                    Else
                        newLogEvent(LogTypes.INFO, "Using default libraries from PG5 installation", "")
                    End If
                Else
                    newLogEvent(LogTypes.SYST, "Launched stand-alone", "")
                    MessageBox.Show("This application cannot be run as stand-alone application." & vbNewLine & "Please open PG5 and add a new file of type 'NG-Configuration' to your PG5 project", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    newLogEvent(LogTypes.SYST, "Closing application. Good bye", "")
                    Me.Close()
                    Exit Sub
                End If
                '--------------
                Dim xlver As Integer
                ' A missing Excel only warns. Loading continues and the compile controls are not
                ' disabled by it.
                If GlobalSettings.Excel_SaveBeforeCompile Then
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
                    ' A file shorter than 10 bytes counts as empty. Deleting it sends the user
                    ' through the same template selection as a missing file.
                    If fi.Length < 10 Then
                        newLogEvent(LogTypes.INFO, "Empty Program file detected, removing it", "")
                        File.Delete(ProgramFile)
                    End If
                End If
                If Not File.Exists(ProgramFile) Then
                    newLogEvent(LogTypes.WARN, "Passed program file '" & ProgramFile & "' does not exist", "")
                    newLogEvent(LogTypes.INFO, "Prompting user for required application", "")
                    fSelector = New frmSelectLibrary(Me.PG5Vers)
                    fSelector.ShowDialog()
                    ' On cancel no file is created. The checks below then log an error, Definition
                    ' stays Nothing and compile stays disabled.
                    If fSelector.DialogResult = Windows.Forms.DialogResult.OK Then
                        newLogEvent(LogTypes.INFO, "User has chosen application " & fSelector.SelectedDefinition.AppName & " as new configuration", "")
                        CreateNewProgram(fSelector.SelectedDefinition)
                    Else
                        newLogEvent(LogTypes.WARN, "User has not chosen an application!", "")
                    End If
                End If
                If ProgramFile.Length > 0 Then
                    If File.Exists(ProgramFile) Then
                        newLogEvent(LogTypes.SYST, "Passed program file '" & ProgramFile & "'", "")
                        Me.Definition = New ClassDefinition(ProgramFile)
                        ' reading the program file
                        If Me.Definition.readProgramFile Then
                            newLogEvent(LogTypes.INFO, "Successfully read program file", "")
                            ' An empty key means the program file carried no library key, so it is
                            ' read from the configuration workbook instead.
                            If Me.Definition.LibraryKey.Length = 0 Then
                                '- if the library is not readed from the PG5 program file 
                                Dim einf As String = ""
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
                ' Definition is set whenever the program file existed, even when reading it
                ' failed. Compile still stays disabled in that case because _ConfigOK is False.
                If Not IsNothing(Me.Definition) Then
                    loadConfig(Me.Definition)
                End If
            End If
            ' The early Exit Sub paths and any exception above skip this line, leaving header
            ' clicks without the custom sorting.
            AddHandler dgvCLS.ColumnHeaderMouseClick, AddressOf dgSortColumns
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmMain_Load error: " & ex.Message, "")
        Finally
            ' Finally also runs after Exit Sub, so both compile controls match _ConfigOK whenever
            ' Load ends.
            tsbCompile.Enabled = _ConfigOK
            CompileToolStripMenuItem.Enabled = _ConfigOK
            _FormLoading = False
        End Try

    End Sub

    Private Function setFiles() As Boolean
        Try
            '--------------------------------------------------------
            Dim parts() As String
            ' Only the first space-separated word of the company name becomes the folder under the
            ' common application data directory.
            parts = Split(Application.CompanyName, " ")
            Dim companyname As String = parts(0)
            Dim displayedname As String
            displayedname = My.Application.Info.AssemblyName
            sDisplayName = displayedname
            ' Packs the version into one integer, e.g. 3.2.15 gives 3*1000000 + 2*1000 + 15 =
            ' 3002015. Minor and build must stay below 1000 or the fields overlap.
            iDisplayVersion = My.Application.Info.Version.Major * 1000000 + My.Application.Info.Version.Minor * 1000 + My.Application.Info.Version.Build
            If My.Application.Info.Version.Revision = 0 Then
                sDisplayVersion = String.Format("{0}.{1}.{2:000}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
            Else
                sDisplayVersion = String.Format("{0}.{1}.{2:000}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
            End If
            '--------------
            '- All files that need to be exchanged with other applications need to be in folder ProgramData
            Dim dirProgramData As String = Path.Combine(Environment.GetFolderPath(SpecialFolder.CommonApplicationData), companyname)
            dirProgramData = Path.Combine(dirProgramData, sDisplayName)
            If Not Directory.Exists(dirProgramData) Then
                Directory.CreateDirectory(dirProgramData)
            End If
            setLogFile(Path.Combine(dirProgramData, sDisplayName & ".log"), Path.Combine(dirProgramData, displayedname & ".bac"))
            SettingsFile = Path.Combine(dirProgramData, "Settings.ini")
            '--------------
            '- reading of the commandline
            ProgramFile = ""
            Dim pg5VersNumber As Integer = 0
            Dim CryptParam As Boolean = False
            ' Once -cpt is seen, every later argument is taken as the file to encrypt, so the last
            ' one wins. Among .ngcf arguments the last one also wins. Unknown arguments are
            ' ignored.
            For Each arg As String In My.Application.CommandLineArgs
                If CryptParam Then
                    _CryptThisFile = arg
                ElseIf arg.EndsWith(".ngcf", StringComparison.OrdinalIgnoreCase) Then
                    ProgramFile = arg
                ElseIf arg.StartsWith("PG5=", StringComparison.OrdinalIgnoreCase) Then
                    ' The pattern is anchored only at the start, so characters after the five
                    ' digits are accepted and ignored.
                    Dim m As Match = Regex.Match(arg, "^PG5=[0-9][0-9][0-9][0-9][0-9]")
                    If m.Success Then
                        ' Takes exactly the five characters after "PG5=", e.g. "PG5=12345x" gives
                        ' 12345.
                        pg5VersNumber = Val(arg.Substring(4, 5))
                    End If
                    _PG5AddOn = True
                ElseIf arg.StartsWith("-cpt", StringComparison.OrdinalIgnoreCase) Then
                    CryptParam = True
                Else
                    ' do nothing
                End If
            Next
            '---------------------------------------------
            _PG5Vers = New PG5Version(pg5VersNumber)
            PG5Vers.setPG5Files()
            '---------------------------------------------
            Return True
        Catch ex As Exception
            ' Any failure here, such as a folder that cannot be created, makes Load show an error
            ' and stop.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' copies template and creates program file
    ''' </summary>
    ''' <param name="definition"></param>
    Private Sub CreateNewProgram(ByRef definition As ClassNGC_Definition)
        Try
            Dim foundfile As String = ""
            Dim newfile As String
            Dim StreamW As StreamWriter
            Dim templateName As String = ""
            Dim newext As String = "xls" ' Excel (pre 2007!) as default extension
            newLogEvent(LogTypes.INFO, "Start creation of new program...", "")
            ' The old program file is removed first and written anew below; its previous content
            ' is never kept.
            If File.Exists(ProgramFile) Then
                newLogEvent(LogTypes.WARN, "Deleting present program file '" & ProgramFile & "'", "")
                File.Delete(ProgramFile)
            End If
            '- looking for a template file (.ngctx)
            newfile = Path.Combine(definition.FilePath, definition.AppKey & ".ngctx")
            ' The .ngctx template is preferred and gives an .xlsx workbook. The .ngct template
            ' with .xls is used only when it is missing.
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
            ' The workbook takes the program file name with the template's extension, e.g.
            ' "C:\Prj\Cfg.ngcf" with an .ngctx template gives "C:\Prj\Cfg.xlsx".
            foundfile = Path.Combine(Path.GetDirectoryName(ProgramFile), Path.GetFileNameWithoutExtension(ProgramFile) & "." & newext)
            If File.Exists(foundfile) Then   ' to prevent overwriting existing config file
                newLogEvent(LogTypes.WARN, "Configuration file already present in target folder: '" & foundfile & "', it will not be overwritten", "")
            Else
                ' Without any template nothing is copied, yet the program file below still names
                ' an .xls data file.
                If templateName.Length > 0 Then
                    File.Copy(templateName, foundfile)
                    newLogEvent(LogTypes.INFO, "Copied '" & Path.GetFileName(templateName) & "' to '" & foundfile & "'", "")
                Else
                    newLogEvent(LogTypes.EROR, "Could not find template '" & Path.Combine(definition.FilePath, definition.AppKey & ".ngct") & "'", "")
                End If
            End If
            If File.Exists(ProgramFile) Then
                newLogEvent(LogTypes.WARN, "Deleting present program file '" & ProgramFile & "'", "")
                File.Delete(ProgramFile)
            End If
            If ProgramFile.Length > 0 Then
                ' Encoding.Default writes in the system ANSI code page, not UTF-8.
                StreamW = New StreamWriter(ProgramFile, False, Encoding.Default)
                newLogEvent(LogTypes.INFO, "Start writing new program file '" & ProgramFile & "'", "")
                ' ";; " padded with dashes to 81 characters, that is 78 dashes after the prefix.
                StreamW.WriteLine(";; ".PadRight(81, CChar("-")))
                StreamW.WriteLine(";; Program file generated by NG-Configurator version " & sDisplayVersion)
                StreamW.WriteLine(";;")
                StreamW.WriteLine("[NGCONFIG]")
                StreamW.WriteLine("Version=" & sDisplayVersion)
                StreamW.WriteLine("DataFile=" & Path.GetFileName(foundfile))
                ' A new program starts with groups A to F all set to 0.
                StreamW.WriteLine("[GROUPS]")
                StreamW.WriteLine("A=0")
                StreamW.WriteLine("B=0")
                StreamW.WriteLine("C=0")
                StreamW.WriteLine("D=0")
                StreamW.WriteLine("E=0")
                StreamW.WriteLine("F=0")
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
        Try
            txbConfigFile.Text = Def.ConfigurationFileDefinition
            txbConfigType.Text = Def.LibraryKey
            txbConfigLib.Text = Def.LibraryName
            dgvCLS.Rows.Clear()
            ' Six cells in the grid's column order: code, hidden code sort key, enabled, hidden
            ' enabled sort key, CLN, description.
            Dim row(5) As String
            For Each x As ClassCLS In Def.CLSList.Values
                row(0) = x.CLC
                ' The two-digit key keeps text sorting in numeric order, e.g. 7 becomes "07" and
                ' sorts before "12". This holds only up to 99.
                row(1) = x.CLC_SortOrder.ToString("D2")
                If x.Enabled Then
                    row(2) = True
                    ' The hidden sort cell mirrors the checkbox as "1" or "0" so the Enabled
                    ' column can be sorted.
                    row(3) = 1
                Else
                    row(2) = False
                    row(3) = 0
                End If
                row(4) = x.CLN
                row(5) = x.Description
                dgvCLS.Rows.Add(row)
            Next
            ' Needed here because CellValueChanged ignores changes while _FormLoading is set.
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
            ' Rows are matched to CLSList by CLC code, so grid order does not matter. Rows with
            ' unknown codes are skipped, and entries without a row keep their values.
            For Each dr As DataGridViewRow In dgvCLS.Rows
                Dim dict As Dictionary(Of String, ClassCLS) = Def.CLSList
                Dim key As String = CStr(dr.Cells("CLS_CLCode").Value)
                If dict.ContainsKey(key) Then
                    dict(key).Enabled = dr.Cells("CLS_Enabled").Value
                    dict(key).CLN = CStr(dr.Cells("CLS_CLN").Value)
                    dict(key).Description = CStr(dr.Cells("CLS_Description").Value)
                End If

            Next
            updateCLCCount()
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "loadConfig error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts checked rows. A cell with no value counts as unchecked.
    ''' </summary>
    Private Sub updateCLCCount()
        Try
            Dim count As Integer = 0
            For Each dr As DataGridViewRow In dgvCLS.Rows
                If dr.Cells("CLS_Enabled").Value Then
                    count += 1
                End If
            Next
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

    Private Sub dgvCLS_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvCLS.CellValueChanged
        Try
            If Not _FormLoading Then
                ' Column 2 is CLS_Enabled and row -1 is the header. This keeps the hidden sort
                ' cell in step with the checkbox after each user change.
                If e.ColumnIndex = 2 And e.RowIndex <> -1 Then
                    Dim dr As DataGridViewRow = dgvCLS.Rows(e.RowIndex)
                    If dr.Cells("CLS_Enabled").Value Then
                        dr.Cells("CLS_Enabled_Sort").Value = "1"
                    Else
                        dr.Cells("CLS_Enabled_Sort").Value = "0"
                    End If
                End If
                updateCLCCount()
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "dgvCLS_CellValueChanged error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub dgvCLS_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvCLS.CurrentCellDirtyStateChanged
        '- get a value change immediately when a checkbox is clicked
        Try
            If dgvCLS.IsCurrentCellDirty Then
                ' Without this commit a checkbox change reaches CellValueChanged only when the
                ' cell loses focus, so the count would lag behind.
                dgvCLS.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Header-click handler, attached in Load. CLC and Enabled are sorted through their hidden key
    ''' columns, so the glyph is set by hand on the visible column.
    ''' </summary>
    Private Sub dgSortColumns(sender As Object, e As DataGridViewCellMouseEventArgs)
        Dim dgv As DataGridView = CType(sender, DataGridView)
        Dim oldC As DataGridViewColumn = dgv.Columns(e.ColumnIndex)
        Try
            If oldC.SortMode = DataGridViewColumnSortMode.Programmatic Then
                If oldC.Name.StartsWith("CLS_CLCode") Then
                    Dim newC As DataGridViewColumn = dgv.Columns("CLS_CLCode_Sort")
                    ' The direction follows the grid's current SortOrder, whichever column that
                    ' came from. So the first click on a new column after an ascending sort sorts
                    ' it descending.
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
                ' Columns with automatic sort mode are sorted by the grid itself; only the two
                ' hand-set glyphs are cleared here.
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
    ''' Compile program file
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CompileConfig()
        Try
            newLogEvent(LogTypes.INFO, "Start compilation of configuration...", "")
            Dim success As Boolean = False
            Dim errinf As String = ""
            ' Library info is re-read on every compile because the workbook may have been edited
            ' since loading. A changed key is logged and then shown.
            If Definition.getLibraryInfoFromConfigFile(errinf) Then
                newLogEvent(LogTypes.INFO, "Successfully read library info from configuration file", "")
                If String.Compare(txbConfigType.Text, Definition.LibraryKey) <> 0 Then           'cross-check
                    newLogEvent(LogTypes.WARN, "Change of library key detected after loading the library info from the config file! Updated to: " & Definition.LibraryKey & " (was " & txbConfigType.Text & ")", "")
                End If
                txbConfigType.Text = Definition.LibraryKey
                txbConfigLib.Text = Definition.LibraryName
                ' Order matters: grid values go into Definition, Definition is written to file,
                ' and only then is the compiler dialog opened.
                If applyConfig(Definition) Then
                    If Definition.writeConfigFile Then
                        ' Re-armed so the Activated event raised when the compiler dialog closes
                        ' does not forward that click to a strip item.
                        first_run = True
                        fCompile = New frmCompiler(Definition, Me.PG5Vers)
                        fCompile.ShowDialog()
                        If fCompile.DialogResult = Windows.Forms.DialogResult.OK Then
                            success = True
                        End If
                    Else
                        newLogEvent(LogTypes.EROR, "CompileConfig error: Failed to write configuration to file", "")
                        MessageBox.Show("Failed to write configuration to file", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    newLogEvent(LogTypes.EROR, "CompileConfig error: Failed to apply values", "")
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
            newLogEvent(LogTypes.EROR, "CompileConfig error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub openConfigurationFile()
        Try
            ' Needs a loaded Definition; without one the exception is only logged.
            Dim fname As String = Path.Combine(Definition.ConfigurationFileDir, Definition.ConfigurationFile)
            If File.Exists(fname) Then
                Dim EditConfig As New Process
                Dim StartEdit As New ProcessStartInfo(fname)
                ' Shell execute opens the file with the program associated with its extension.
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
            ' The help file is looked up beside the executable, not in the current directory.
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
    Private Sub showLibHelp()
        Try
            If Not IsNothing(Definition) Then
                ' The definition file must be found before its folder and help file name can be
                ' used.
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

    Private Sub tsbCompile_Click(sender As Object, e As EventArgs) Handles tsbCompile.Click
        Try
            CompileConfig()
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
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub OpenCompiledFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenCompiledFileToolStripMenuItem.Click
        Try
            ' The output file is resolved relative to the program file's folder.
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

        End Try
    End Sub

    Private Sub BrowseForNewConfigurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BrowseForNewConfiurationToolStripMenuItem.Click
        Try
            Dim fbrowse As New frmSelectConfigurationFile()
            fbrowse.ShowDialog()
            If fbrowse.DialogResult = Windows.Forms.DialogResult.OK Then
                Dim einf As String = ""
                txbConfigFile.Text = Definition.ConfigurationFileDefinition
                newLogEvent(LogTypes.INFO, "User has chosen new configuration file: '" & Definition.ConfigurationFileDefinition & "'", "")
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
            ' Runs also on cancel or error, so the compile controls always match _ConfigOK after
            ' the dialog.
            tsbCompile.Enabled = _ConfigOK
            CompileToolStripMenuItem.Enabled = _ConfigOK
        End Try

    End Sub

    Private Sub PreferencesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PreferencesToolStripMenuItem.Click
        Try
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
            CompileConfig()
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

    Private Sub frmMain_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Try
            ' The grid selection is written back on every close. Failures are only logged and
            ' never cancel closing.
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
            newLogEvent(LogTypes.EROR, "frmMain_Closing error: " & ex.Message, "")
        End Try


    End Sub

    ''' <summary>
    ''' KeyPreview is set on the form, so these keys arrive here before the focused control sees
    ''' them.
    ''' </summary>
    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Try
            If e.KeyCode = Keys.F1 Then
                showLibHelp()
            ElseIf e.KeyCode = Keys.F2 Then
                ' Function keys bypass the disabled button and menu item, so _ConfigOK is checked
                ' again here.
                If _ConfigOK Then
                    CompileConfig()
                Else
                    MessageBox.Show("Cannot compile because configuration was not read successfully", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            ElseIf e.KeyCode = Keys.F3 Then
                openConfigurationFile()
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmMain_KeyDown error: " & ex.Message, "")
        End Try
    End Sub

#End Region

#End Region

    Private Sub frmMain_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' forward the click that activated the form to the strip item under the cursor
        Dim mPos As System.Drawing.Point
        Dim r As Rectangle
        ' The first activation after startup or after the compiler dialog is ignored; see
        ' first_run.
        If first_run Then
            first_run = False
            Exit Sub
        End If
        mPos = Cursor.Position
        If ToolStrip1.Visible Then
            For Each ti As ToolStripItem In ToolStrip1.Items
                r = ti.Bounds
                ' Tool strip item bounds are relative to the tool strip, which sits directly below
                ' the menu strip. The menu height is therefore added before converting to screen
                ' coordinates.
                r.Y += MenuStrip1.Height
                Dim sr As Rectangle = Me.RectangleToScreen(r)
                If sr.Contains(mPos) Then
                    ti.PerformClick()
                End If
            Next
        End If
        ' Menu strip items need no offset because the menu strip is at the top of the client area.
        For Each mi As ToolStripMenuItem In MenuStrip1.Items
            r = mi.Bounds
            Dim sr As Rectangle = Me.RectangleToScreen(r)
            If sr.Contains(mPos) Then
                ' Top-level menu items are opened rather than clicked, so their drop-down appears.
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
