Imports System.Text.RegularExpressions

''' <summary>
''' Main window. It holds one tab per program file, each with an embedded frmProgram. It also shows
''' the compiler's messages and progress for the selected tab.
''' </summary>
Public Class frmMainMDIContainer

#Region "Declarations"
    ''' <summary>
    ''' Info returned from PG5
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property PG5Vers As PG5Version
    ''' <summary>
    ''' Indicates whether the application was run from a PG5 project
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property PG5AddOn As Boolean
    ''' <summary>
    ''' Indicates if a file must be encrypted an file path
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property CryptThisFile As String
    ''' <summary>
    ''' Name of passed program file. If program file is not present run from PG5 new project wizard, a program file needs to be created in the same directory
    ''' </summary>
    ''' <remarks></remarks>
    Private sPassedFile As String
    ''' <summary>
    ''' Indicates if an appropriate ConfigDefinition has been set
    ''' </summary>
    ''' <remarks></remarks>
    Private _ConfigOK As Boolean
    ''' <summary>
    ''' Indicates that the form has not been activated yet
    ''' </summary>
    ''' <remarks></remarks>
    Private first_run As Boolean
    ''' <summary>
    ''' Contains instance of form created when launching from CLI without a new_file.ngcf file. Then the application must be stopped immediately because here we're running in StartupNextInstance -
    ''' Only the main form must be accessible 
    ''' </summary>
    ''' <remarks></remarks>
    Private fSelector As frmSelectLibrary
#End Region

#Region "Init"
    ''' <summary>
    ''' Constructor of class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' GlobalSettings is created here so that it exists before the Load handler reads the
        ' settings file and probes for Excel and OLE DB.
        Me.InitializeComponent()
        ' Lets the Activated handler skip the activation that comes with the first showing of the
        ' form.
        first_run = True
        _CryptThisFile = ""
        GlobalSettings = New ClassSettings
        _ConfigOK = False
    End Sub

    ''' <summary>
    ''' Fields to avoid display locked with logging
    ''' </summary>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Public Sub NewArgumentsReceived(args() As String)
        Dim blError As Boolean
        Try
            ' All arguments are logged before validation, so a rejected call can still be traced
            ' in the log.
            newLogEvent(LogTypes.SYST, "NewArgumentsReceived: " & String.Join(",", args), "")
            Dim sPassedProgramFile As String = ""
            Dim sErrMsg As String = ""
            Dim iVers As Integer = 0
            For Each sPara In args
                If sPara.EndsWith(".ngcf", StringComparison.OrdinalIgnoreCase) Then
                    ' This is the most important parameter. It defines which program file to be opened
                    sPassedProgramFile = sPara
                ElseIf sPara.StartsWith("PG5=", StringComparison.OrdinalIgnoreCase) Then
                    ' Read version number in the form PG5=xxxxx
                    Dim m As Match = Regex.Match(sPara, "^PG5=[0-9][0-9][0-9][0-9][0-9]")
                    ' The regex is anchored only at the start, so "PG5=123456" also matches and
                    ' only its first five digits are used.
                    If m.Success = True Then
                        ' Takes the five characters after "PG5=". For example, "PG5=12345" gives
                        ' 12345. The regex has already ensured they are digits.
                        iVers = CInt(Val(sPara.Substring(4, 5)))
                    End If
                ElseIf sPara.StartsWith("-cpt", StringComparison.OrdinalIgnoreCase) Then
                    ' Keep only the first passed command on crypt file
                    blError = True
                    ' This is plain assignment, but nothing else writes sErrMsg inside the loop,
                    ' so repeated -cpt arguments still leave one message.
                    sErrMsg = "Argument -cpt not supported on already running instance "
                Else
                End If
            Next
            ' Without a PG5= argument iVers stays 0. That is rejected unless the running instance
            ' was also started with version 0.
            If PG5Vers.IntVers <> iVers Then
                blError = True
                sErrMsg &= "Missmatch of PG5 version!"
            End If
            ' sPassedFile is the program file of the first launch. Further files are only accepted
            ' from the same device folder, compared without regard to case.
            If sPassedProgramFile.Length > 0 Then
                Dim sLocalPathName As String = System.IO.Path.GetDirectoryName(sPassedFile)
                Dim sIncomingPathName As String = System.IO.Path.GetDirectoryName(sPassedProgramFile)
                If String.Compare(sLocalPathName, sIncomingPathName, True) <> 0 Then
                    blError = True
                    sErrMsg &= "Missmatch of device folder!"
                End If
            Else
                ' This is a crutial error. 
                blError = True
                sErrMsg &= "No program file passed in new arguments."
            End If
            ' A tab is only added when every check passed. The file's existence is checked last,
            ' so the other errors are reported even for a missing file.
            If blError = False Then
                ' The result of the above tests are favorable, add tab to GUI
                If System.IO.File.Exists(sPassedProgramFile) Then
                    addProgramFileTab(sPassedProgramFile)
                Else
                    blError = True
                    sErrMsg &= "File does not exist: '" & sPassedProgramFile & "'"
                End If
            End If
            If blError = True Then
                ' Log and Notify user that a serious error occurred
                newLogEvent(LogTypes.EROR, "NewArgumentsReceived invalid argument: " & sErrMsg, "")
                ' The dialog is chosen by searching the message for "device". Changing the wording
                ' of the folder mismatch text below changes which dialog appears.
                If sErrMsg.IndexOf("device") > 0 Then
                    MessageBox.Show("It is not possible to open NG-Configurator program files of multiple devices. " & vbCrLf _
                                     & vbCrLf & "Please close the previous window before opening a new program file.", sDisplayName,
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    MessageBox.Show("Received invalid additional argument: " & sErrMsg, sDisplayName,
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            ' Exceptions are only logged here, so the user gets no dialog for them.
            newLogEvent(LogTypes.EROR, "NewArgumentsReceived error: " & ex.Message, "")
        End Try
    End Sub

    ''' <summary>
    ''' Startup of program, checks passed arguments
    ''' First screen after start of app
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMDIContainer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The designer texts of both labels are cleared until the compiler reports something.
            lblSheet.Text = ""
            lblCurrentSheet.Text = ""
            ' setFiles must run first. It sets the log file, the settings path, the display name
            ' and version, and PG5Vers, which everything below depends on.
            If setFiles() = False Then
                ' This is a crucial error. Exit immediately
                MessageBox.Show("Unable to setup basic environment", "NG-Configurator 3", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' On failure the form stays open with no tab and nothing is logged, because the
                ' log file may not be set.
                Exit Sub
            End If
            newLogEvent(LogTypes.SYST, "****************", "")
            newLogEvent(LogTypes.SYST, "Starting " & sDisplayName & " version " & sDisplayVersion, "")
            ' In encryption mode no settings are read and no tab is loaded. The window closes
            ' right after the file is processed.
            If CryptThisFile.Length > 0 Then
                ' Launched with command line /cpt, without this use an EncryptFile class instance should not be declared!
                cryptFile(CryptThisFile)
                ' Close application immediately
                Me.Close()
            Else
                ' A false result is expected on the very first launch, because the settings file
                ' is only written when the application exits.
                If GlobalSettings.readFromFile = True Then
                    ' The settings file is first created as application exits, when the very first application instance is launched the file cannot be present
                    newLogEvent(LogTypes.SYST, "Application settings OK", "")
                Else
                    newLogEvent(LogTypes.EROR, "Failed to read application settings", "")
                End If
                If PG5AddOn = True Then
                    ' Started from PG5, analyse call parameters, read paths of older PG5 release
                    If PG5Vers.Version.Length > 0 Then
                        newLogEvent(LogTypes.SYST, "Launched as PG5 Add-on from PG5 version '" & PG5Vers.Version & "' for user '" & PG5Vers.UserName & "'", "")
                    Else
                        ' This would point to a PG5 bug/change, review immediately
                        newLogEvent(LogTypes.EROR, "Launched as PG5 Add-on but PG5 executable could not be found for PG5 version '" & PG5Vers.IntVers & "'", "")
                    End If
                    newLogEvent(LogTypes.INFO, "Scanning for Library definition files", "")
                    ' The return value is not used. Which library set applies is read from
                    ' UseLibrariesList just below.
                    If PG5Vers.ScanProjectLibraries(sPassedFile) Then
                        ' Target project is using customized library definition file set
                    End If
                    If _PG5Vers.UseLibrariesList = True Then
                        ' Custom libs
                        newLogEvent(LogTypes.INFO, "Found " & PG5Vers.Libraries.Count & " Library definition files specified in saia5pj file", "")
                    Else
                        ' Use default libs from program dir
                        newLogEvent(LogTypes.INFO, "Using default libraries from PG5 installation", "")
                    End If
                Else
                    ' Usage of this program outside PG5 add on is not supported for the moment
                    newLogEvent(LogTypes.SYST, "Launched stand-alone", "")
                    MessageBox.Show("This application cannot be run as stand-alone application." & vbCrLf _
                                    & "Please open PG5 and add a new file of type 'NG-Configuration' to your PG5 project", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    newLogEvent(LogTypes.SYST, "Closing application. Good bye", "")
                    ' The form remains open but empty. The Excel and OLE DB probes below never run
                    ' for a stand-alone launch.
                    Exit Sub
                End If
                Me.Text = PG5Vers.ProjectName & " - " & "NG-Configurator " & sDisplayVersion
                ' These probes run only once the PG5 context is confirmed. Each one skips itself
                ' when the settings already hold a version.
                checkExcel()
                checkOLEDB()
                If System.IO.File.Exists(sPassedFile) Then
                    Dim f As New System.IO.FileInfo(sPassedFile)
                    ' Files under 10 bytes are treated as placeholders and deleted. This deletion
                    ' must come before the existence test below so that the library selector is
                    ' shown.
                    If f.Length < 10 Then
                        ' Small file only saved. Program NG Configurator was passed as new PG5 file and present in project cannot be opened. Then an empty file with only ';; Program file: .saia_manager' is created and must be deleted here
                        newLogEvent(LogTypes.INFO, "Empty Program file detected, removing it", "")
                        System.IO.File.Delete(sPassedFile)
                    End If
                End If
                ' As this is the first startup, there must be no other tabs loaded
                'Standart treatment is Program file must either be present, containing the definition to open. If not, dialog to select the appropriate config definition is opened. The user chooses e.g MTC library and NGC_MTC program file is created with version and MTC template program lines. Need to consider: if program file is opened from PG5, the working directory is pg5 subfolder
                If System.IO.File.Exists(sPassedFile) = False Then
                    newLogEvent(LogTypes.WARN, "Passed program file '" & sPassedFile & "' does not exist", "")
                    newLogEvent(LogTypes.INFO, "Prompting user for required application", "")
                    ' The selector is kept in a field rather than a local. It receives PG5Vers so
                    ' it can list the libraries found for this project.
                    fSelector = New frmSelectLibrary(PG5Vers)
                    fSelector.ShowDialog()
                    If fSelector.DialogResult = DialogResult.OK Then
                        newLogEvent(LogTypes.INFO, "User has chosen application " & fSelector.SelectedDefinition.AppName & " as new configuration", "")
                        ' CreateNewProgram writes sPassedFile. The tab can only be added after
                        ' that file exists.
                        CreateNewProgram(fSelector.SelectedDefinition)
                        ' Create only new program tab
                        addProgramFileTab(sPassedFile)
                    Else
                        newLogEvent(LogTypes.WARN, "User has not chosen an application!", "")
                    End If
                Else
                    ' Existing program file of other PG5 version passed as param
                    addProgramFileTab(sPassedFile)
                End If

            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmMDIContainer_Load error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Sets up passed Program file
    ''' </summary>
    ''' <param name="sFile">Program file (new or copy from previous release)</param>
    ''' <remarks></remarks>
    Private Sub addProgramFileTab(sFile As String)
        Try
            Dim formProgram As frmProgram
            ' Ini TabPage id equals program file name
            Dim sTabId As String = IO.Path.GetFileName(sFile)
            ' Tabs are keyed by file name only. Two files with the same name in different folders
            ' would share one tab, which the folder check in NewArgumentsReceived prevents for
            ' later launches.
            Dim ix As Integer = TabCtrlPrograms.TabPages.IndexOfKey(sTabId)
            If ix < 0 Then
                ' The file name is used as both the key and the caption. The key is what
                ' IndexOfKey finds again.
                TabCtrlPrograms.TabPages.Add(sTabId, sTabId)
                ' Under Key Name in the TabPages collection
                ix = TabCtrlPrograms.TabPages.IndexOfKey(sTabId)
                ' TopLevel must be False before a Parent is assigned, because Windows Forms does
                ' not let a top-level form be placed inside another control.
                formProgram = New frmProgram(sFile, PG5Vers) With {
                .FormBorderStyle = Windows.Forms.FormBorderStyle.None,
                .TopLevel = False
            }

                ' Reading Handle forces the tab page's window to be created. FromHandle then
                ' returns the tab page itself as the parent.
                formProgram.Parent = Control.FromHandle(TabCtrlPrograms.TabPages.Item(ix).Handle)
                formProgram.Dock = DockStyle.Fill

                ' A non-top-level form stays invisible until Show is called.
                formProgram.Show()
            Else
                ' If tab with file is present, it is set active
                TabCtrlPrograms.TabPages(ix).Select()
            End If
        Catch ex As Exception
            ' Errors are only logged, so the user sees no tab and no message.
            newLogEvent(LogTypes.EROR, "addProgramFileTab error: " & ex.Message, "")
        End Try
    End Sub
    Private Function setFiles() As Boolean
        Dim blres As Boolean
        Try
            ' Only the first word of the assembly's company name is used as the data folder name.
            Dim arr() As String = Split(Application.CompanyName, " ")
            Dim asmName As String = My.Application.Info.AssemblyName
            ' Log
            sDisplayName = asmName
            ' Packs the version into one integer as Major*1000000 + Minor*1000 + Build. For
            ' example, 3.2.15 gives 3002015. This stays ordered only while Minor and Build are
            ' below 1000.
            iDisplayVersion = My.Application.Info.Version.Major * 1000000 + My.Application.Info.Version.Minor * 1000 + My.Application.Info.Version.Build
            If My.Application.Info.Version.Revision = 0 Then
                sDisplayVersion = String.Format("{0}.{1}.{2:000}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
            Else
                sDisplayVersion = String.Format("{0}.{1}.{2:000}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
            End If
            ' The data folder is CommonApplicationData\<first company word>\<assembly name>. It is
            ' shared by all users of the machine and is created if missing.
            Dim sPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), arr(0))
            sPath = System.IO.Path.Combine(sPath, sDisplayName)
            If System.IO.Directory.Exists(sPath) = False Then
                System.IO.Directory.CreateDirectory(sPath)
            End If
            ' The log file and its .bac companion share the assembly name, because sDisplayName
            ' was just set to asmName.
            setLogFile(System.IO.Path.Combine(sPath, sDisplayName & ".log"), System.IO.Path.Combine(sPath, asmName & ".bac"))
            SettingsFile = System.IO.Path.Combine(sPath, "Settings.ini")

            ' Get additional parameters. Separate path to project file and program file pg5(cryp) -> passed by the CLI from pg5 context (CLI configured in 'USER TOOLS' option (editable))
            sPassedFile = ""
            Dim sCrypt As String = ""
            Dim iVers As Integer = 0
            Dim blCrypt As Boolean = False
            ' Order matters here. Once -cpt has been seen, the first branch takes the next
            ' argument, whatever its extension, as the file to encrypt.
            For Each sPara In My.Application.CommandLineArgs
                If blCrypt = True Then
                    ' This is the second input parameter -> the file to be encoded
                    _CryptThisFile = sPara
                    blCrypt = False
                ElseIf sPara.EndsWith(".ngcf", StringComparison.OrdinalIgnoreCase) Then
                    ' This is the previous parameter. It defines which program file to be opened ("-prg" is not required)
                    sPassedFile = sPara
                ElseIf sPara.StartsWith("PG5=", StringComparison.OrdinalIgnoreCase) Then
                    ' Read version number in the form PG5=xxxxx
                    Dim m As Match = Regex.Match(sPara, "^PG5=[0-9][0-9][0-9][0-9][0-9]")
                    If m.Success = True Then
                        iVers = CInt(Val(sPara.Substring(4, 5)))
                    End If
                    ' The add-on mode is set by the mere presence of "PG5=", even when the digits
                    ' do not match. In that case the version stays 0.
                    _PG5AddOn = True
                ElseIf sPara.StartsWith("-cpt", StringComparison.OrdinalIgnoreCase) Then
                    ' Keep only the first passed call on crypt file
                    If sCrypt.Length > 0 Then
                        ' A .ngcd argument given before -cpt becomes the file to encrypt. No
                        ' following argument is consumed in that case.
                        _CryptThisFile = sCrypt
                    Else
                        blCrypt = True
                    End If
                ElseIf sPara.EndsWith(".ngcd", StringComparison.OrdinalIgnoreCase) Then
                    ' KEEP: file to test how to pass this parameter from NGC GUI to NGC Compiler.exe
                    sCrypt = sPara
                Else
                End If
            Next
            ' The version is 0 when no valid PG5= argument was given. Any exception in this method
            ' makes setFiles return False.
            _PG5Vers = New PG5Version(iVers)
            PG5Vers.setPG5Files()
            blres = True
        Catch ex As Exception
            blres = False
        End Try
        Return blres
    End Function
    Private Sub cryptFile(sCryptThisFile As String)
        Try
            newLogEvent(LogTypes.SYST, "Launched with -cpt parameter; encrypt file '" & sCryptThisFile & "'", "")
            Dim enc As New ClassBINI(sCryptThisFile, False)
            Dim sError As String = ""
            If enc.encryptFile(sError) = True Then
                ' sError is shown in both cases. On success it carries the result text that
                ' encryptFile reports.
                MessageBox.Show(sError, sDisplayVersion, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show(sError, sDisplayVersion, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "cryptFile error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Creates a new Saia PG5 NG Configurator program file, (when program file is passed but does not exist) and then needs to be added to GUI
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateNewProgram(ByRef definition As ClassNGC_Definition)
        Dim writer As System.IO.StreamWriter = Nothing
        Try
            Dim sTargetDataFileName As String
            Dim sSourceDataFile As String = ""
            Dim sDataFileExt As String = "xls"
            Dim sfile As String

            newLogEvent(LogTypes.INFO, "Start creation of new program...", "")
            ' An existing program file is removed so that it is rewritten below from scratch.
            If System.IO.File.Exists(sPassedFile) = True Then
                newLogEvent(LogTypes.WARN, "Deleting present program file '" & sPassedFile & "'", "")
                System.IO.File.Delete(sPassedFile)
            End If
            ' The .ngctx template is preferred and copied as .xlsx. The .ngct template is the
            ' fallback and is copied as .xls.
            sfile = System.IO.Path.Combine(definition.FilePath, definition.AppKey & ".ngctx")
            If System.IO.File.Exists(sfile) = True Then
                sSourceDataFile = sfile
                sDataFileExt = "xlsx"
            Else
                ' If not found retry reading in excel 97-2003 workbook format
                sfile = System.IO.Path.Combine(definition.FilePath, definition.AppKey & ".ngct")
                If System.IO.File.Exists(sfile) = True Then
                    sSourceDataFile = sfile
                    sDataFileExt = "xls"
                End If
            End If
            ' For example, dev.ngcf with a .ngctx template gives dev.xlsx in the same folder. If
            ' neither template exists, the name still ends in .xls although nothing is copied.
            sTargetDataFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sPassedFile), System.IO.Path.GetFileNameWithoutExtension(sPassedFile) & "." & sDataFileExt)
            ' An existing data file is kept, so the user's spreadsheet survives when a program
            ' file is recreated.
            If System.IO.File.Exists(sTargetDataFileName) = True Then
                newLogEvent(LogTypes.WARN, "Configuration file already present in target folder: '" & sTargetDataFileName & "', it will not be overwritten", "")
            Else
                If sSourceDataFile.Length > 0 Then
                    System.IO.File.Copy(sSourceDataFile, sTargetDataFileName)
                    newLogEvent(LogTypes.INFO, "Copied '" & System.IO.Path.GetFileName(sSourceDataFile) & "' to '" & sTargetDataFileName & "'", "")
                Else
                    ' The message names only the .ngct path, even though .ngctx is searched first.
                    newLogEvent(LogTypes.EROR, "Could not find template '" & System.IO.Path.Combine(definition.FilePath, definition.AppKey & ".ngct") & "'", "")
                End If
            End If
            If System.IO.File.Exists(sPassedFile) = True Then
                newLogEvent(LogTypes.WARN, "Deleting present program file '" & sPassedFile & "'", "")
                System.IO.File.Delete(sPassedFile)
            End If
            ' Write a default input file
            ' Now the program can be executed
            If sPassedFile.Length > 0 Then
                ' The file is written in the system ANSI code page. Passing False overwrites
                ' rather than appends.
                writer = New System.IO.StreamWriter(sPassedFile, False, System.Text.Encoding.Default)
                newLogEvent(LogTypes.INFO, "Start writing new program file '" & sPassedFile & "'", "")
                ' ";; " is padded with dashes to 81 characters, which is 3 + 78 dashes.
                writer.WriteLine(";; ".PadRight(81, "-"c))
                writer.WriteLine(";; " & "Program file generated by NG-Configurator version " & sDisplayVersion)
                writer.WriteLine(";;")
                writer.WriteLine("[NGCONFIG]")
                writer.WriteLine("Version=" & sDisplayVersion)
                ' Only the file name is stored, so the data file is expected next to the program
                ' file.
                writer.WriteLine("DataFile=" & System.IO.Path.GetFileName(sTargetDataFileName))
                ' Groups A to F all start at 0.
                writer.WriteLine("[GROUPS]")
                writer.WriteLine("A=0")
                writer.WriteLine("B=0")
                writer.WriteLine("C=0")
                writer.WriteLine("D=0")
                writer.WriteLine("E=0")
                writer.WriteLine("F=0")
                writer.Close()
            Else
                newLogEvent(LogTypes.EROR, "No program filename specified", "")
            End If
            newLogEvent(LogTypes.INFO, "Finished creation of new program", "")
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "CreateNewProgram error:  " & ex.Message, "")
            If Not IsNothing(writer) Then writer.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Looks for Excel version available if not already done. Store Excel version in settings file at exit
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub checkExcel()
        Try
            ' Only zero or negative values trigger a probe. Once a positive version is stored, the
            ' probe is never repeated.
            If GlobalSettings.FoundExcelAutoVersion <= 0 Then
                Try
                    newLogEvent(LogTypes.SYST, "Checking for Excel version...", "")
                    GlobalSettings.FoundExcelAutoVersion = ClassExcelAutomation.testExcelApplication()
                    ' The result is stored even when it is 0. A 0 leads to a new probe on the next
                    ' launch.
                    GlobalSettings.writeExcelVers()
                    If GlobalSettings.FoundExcelAutoVersion > 0 Then
                        newLogEvent(LogTypes.SYST, "Found Excel version : " & GlobalSettings.FoundExcelAutoVersion, "")
                    Else
                        newLogEvent(LogTypes.WARN, "No 32-bit Excel version found.", "")
                    End If
                Catch ex As Exception
                    newLogEvent(LogTypes.SYST, "Failed to find Excel version : " & ex.Message, "")
                End Try
            Else
                If GlobalSettings.FoundExcelAutoVersion > 0 Then
                    newLogEvent(LogTypes.SYST, "Excel version read from settings: " & GlobalSettings.FoundExcelAutoVersion & " (check skipped)", "")
                Else
                    newLogEvent(LogTypes.WARN, "No 32-bit Excel version found according to settings (check skipped)", "")
                End If

            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "checkExcel error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Checks for OLEDB version available if not already done. Store OLEDB version in settings file at exit
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub checkOLEDB()
        Try
            ' Same rule as for Excel. Only a value of zero or below triggers the OLE DB probe.
            If GlobalSettings.FoundACEOLEDBVersion <= 0 Then
                Try
                    newLogEvent(LogTypes.SYST, "Checking for OLEDB version...", "")
                    GlobalSettings.FoundACEOLEDBVersion = ClassOLEDBInterface.testOLEDBVersion()
                    GlobalSettings.writeOLEDBVers()
                    If GlobalSettings.FoundACEOLEDBVersion > 0 Then
                        newLogEvent(LogTypes.SYST, "Found OLEDB version : " & GlobalSettings.FoundACEOLEDBVersion, "")
                    Else
                        newLogEvent(LogTypes.WARN, "No 32-bit OLEDB version found.", "")
                    End If
                Catch ex As Exception
                    newLogEvent(LogTypes.SYST, "Failed to find OLEDB version : " & ex.Message, "")
                End Try
            Else
                If GlobalSettings.FoundACEOLEDBVersion > 0 Then
                    newLogEvent(LogTypes.SYST, "OLEDB version read from settings: " & GlobalSettings.FoundACEOLEDBVersion & " (check skipped)", "")
                Else
                    newLogEvent(LogTypes.WARN, "No 32-bit OLEDB version found according to settings (check skipped)", "")
                End If

            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "checkOLEDB error: " & ex.Message, "")
        End Try
    End Sub
    Private Sub showAppHelp()
        Try
            Dim appDir As String = Environment.CurrentDirectory
            ' The help file is looked up beside the executable, not in the current directory,
            ' which PG5 may set to the project folder.
            appDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim sHelpFile As String = System.IO.Path.Combine(appDir, "TalraRia.chm")
            If System.IO.File.Exists(sHelpFile) Then
                ' Help.ShowHelp opens the .chm file in the Windows help viewer, owned by this
                ' form.
                Help.ShowHelp(Me, sHelpFile)
            Else
                newLogEvent(LogTypes.WARN, "Could not show application help, file '" & sHelpFile & "' does not exist", "")
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "showAppHelp error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens global settings dialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        Try
            Dim setDlg As New frmSettings(GlobalSettings)
            setDlg.ShowDialog()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "PreferencesToolStripMenuItem_Click error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens file set in program .ngcf 'outputfile' value
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FileOpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FileOpenToolStripMenuItem.Click
        Try
            OpenOutputfile()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "FileOpenToolStripMenuItem_Click error:" & ex.Message, "")
        End Try
    End Sub
    Private Sub BrowseForConfigurationFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BrowseForConfigurationFileToolStripMenuItem.Click
        Try
            BrowseNewConfigFile()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "BrowseForConfigurationFileToolStripMenuItem_Click error:" & ex.Message, "")
        End Try
    End Sub
    Private Sub EditToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditToolStripMenuItem.Click
        Try
            openConfigFile()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "EditToolStripMenuItem_Click error:" & ex.Message, "")
        End Try
    End Sub

    Private Sub CompileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CompileToolStripMenuItem.Click
        Try
            LaunchCompilation()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "CompileToolStripMenuItem_Click error:" & ex.Message, "")
        End Try
    End Sub
#End Region 'Init

#Region "Treatment"
    ''' <summary>
    ''' Menu and key commands act only on the selected tab.
    ''' </summary>
    Private Sub LaunchCompilation()
        Try
            If TabCtrlPrograms.TabPages.Count > 0 Then
                ' Look for first formProgram object in Tag page
                Dim prog As frmProgram = TabCtrlPrograms.SelectedTab.Controls.OfType(Of frmProgram).First
                If IsNothing(prog) = False Then
                    prog.PrepareCompilation()
                End If
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "LaunchCompilation error:" & ex.Message, "")
        End Try
    End Sub
    Private Sub NGConfiguratorHelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NGConfiguratorHelpToolStripMenuItem.Click
        Try
            showAppHelp()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "NGConfiguratorHelpToolStripMenuItem_Click error:" & ex.Message, "")
        End Try
    End Sub
    Private Sub LibraryHelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LibraryHelpToolStripMenuItem.Click
        Try
            showLibHelp()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "LibraryHelpToolStripMenuItem_Click error:" & ex.Message, "")
        End Try
    End Sub
    Private Sub OpenOutputfile()
        Try
            If TabCtrlPrograms.TabPages.Count > 0 Then
                ' Look for first formProgram object in Tag page
                Dim prog As frmProgram = TabCtrlPrograms.SelectedTab.Controls.OfType(Of frmProgram).First
                If IsNothing(prog) = False Then
                    ' The output path is OutputFile taken relative to the program file's folder.
                    Dim sDatOutFile As String = System.IO.Path.Combine(prog.Definition.ProgramFileDir, prog.Definition.OutputFile)
                    If System.IO.File.Exists(sDatOutFile) Then
                        Dim sConfigNotepad As New Process()
                        Dim sConfigStartInfo As ProcessStartInfo = New ProcessStartInfo(sDatOutFile)
                        ' With UseShellExecute the file opens in whatever application Windows
                        ' associates with its extension.
                        sConfigStartInfo.UseShellExecute = True
                        sConfigStartInfo.WindowStyle = ProcessWindowStyle.Normal
                        sConfigNotepad.StartInfo = sConfigStartInfo
                        sConfigNotepad.Start()
                    Else
                        MessageBox.Show("The compiled file '" & sDatOutFile & "' does not exist" & vbCrLf _
                                        & vbCrLf _
                                        & "Please first compile the configuration", sDisplayName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OpenOutputfile error:" & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens .ngcf file containing current program's definitions.Use default system text editor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub openConfigFile()
        Try
            If TabCtrlPrograms.TabPages.Count > 0 Then
                ' Look for first formProgram object in Tag page
                Dim prog As frmProgram = TabCtrlPrograms.SelectedTab.Controls.OfType(Of frmProgram).First
                If IsNothing(prog) = False Then
                    prog.openConfigurationFile()
                End If
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "openConfigFile error:" & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Open validation dialog to set path of ngcf file attribute 'ConfigurationFile'
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BrowseNewConfigFile()
        Try
            If TabCtrlPrograms.TabPages.Count > 0 Then
                ' Look for first formProgram object in Tag page
                Dim prog As frmProgram = TabCtrlPrograms.SelectedTab.Controls.OfType(Of frmProgram).First
                If IsNothing(prog) = False Then
                    prog.BrowseConfigFile()
                End If
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "BrowseNewConfigFile error:" & ex.Message, "")
        End Try
    End Sub
    Private Sub showLibHelp()
        Try
            If TabCtrlPrograms.TabPages.Count > 0 Then
                ' Look for first formProgram object in Tag page
                Dim prog As frmProgram = TabCtrlPrograms.SelectedTab.Controls.OfType(Of frmProgram).First
                If IsNothing(prog) = False Then
                    prog.showLibHelp()
                End If
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "showLibHelp error:" & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Opens about dialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        Try
            Dim dlg As New frmAbout
            dlg.ShowDialog()
            dlg.TopLevel = True
            dlg.Activate()
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "AboutToolStripMenuItem_Click error:" & ex.Message, "")
        End Try
    End Sub
#End Region 'Treatment

#Region "Compile"
    Friend Property CompileStartTime As DateTime
    Friend Property CompileResult As DialogResult
    Private Compiler As ClassCompiler
    ''' <summary>
    ''' Launches config compilation
    ''' Creates the .dat file 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function compileConfig(ByRef def As ClassDefinition) As ResultCodes
        Dim iRetVal As ResultCodes
        Try
            ' CompileResult stays Abort unless HandleReportResult receives type 0, 1 or 2.
            CompileStartTime = Now
            CompileResult = DialogResult.Abort
            ' Messages from the previous run are cleared before anything is reported.
            HandleClearGUIMessages()
            ' Read program def from ngcc file and compare to ngcf
            If def.SearchNGCCFile(PG5Vers) Then
                newLogEvent(LogTypes.SYST, "Successfully loaded NGCC file", "")
                ' Setup and launch compilation progress
                HandleReportToGUI("-", "Preparing compiler")
                ' A new compiler is created for each run, so the handlers below are attached to a
                ' fresh instance and are not subscribed twice.
                Compiler = New ClassCompiler(def, PG5Vers)
                ' Handle additional and confirmation dialogs
                AddHandler Compiler.SetProgressRangeEvent, AddressOf HandleSetProgressRange
                AddHandler Compiler.SetProgressEvent, AddressOf HandleSetProgress
                ' The handlers write to controls directly. The events must therefore be raised on
                ' the UI thread.
                AddHandler Compiler.ReportActionEvent, AddressOf HandleReportToGUI
                AddHandler Compiler.ReportResultEvent, AddressOf HandleReportResult
                ' Run compiler
                Cursor.Current = Cursors.WaitCursor
                ' Execute is awaited here. The cursor is reset in Finally, also after an exception
                ' or the NGCC failure path.
                iRetVal = Compiler.Execute
            Else
                newLogEvent(LogTypes.EROR, "Searching NGCC file failed", "")
                HandleReportToGUI("-", "Error: Searching NGCC file failed")
                ' Type 2 marks the run as failed, which sets CompileResult to No.
                HandleReportResult(2, "Searching NGCC file failed")
                iRetVal = ResultCodes.NGCCNotPresent
            End If
            Return iRetVal
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmCompiler_Load error: " & ex.Message, "")
            Return ResultCodes.CompileError
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Function

#Region "EventsHandling"
    ''' <summary>
    ''' Handles event before launching compiler
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HandleClearGUIMessages()
        Try
            rtxbMessages.Text = ""
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleClearGUIMessages error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Reads messages from compiler thread
    ''' When for instance a value is incremented by 1, then the compiler sends:
    ''' - one line with the name of the table, ignored
    ''' - one line with ""
    ''' - one line with ""
    ''' </summary>
    ''' <param name="sTable"></param>
    ''' <param name="sMessage"></param>
    ''' <remarks></remarks>
    Private Sub HandleReportToGUI(ByVal sTable As String, ByVal sMessage As String)
        Try
            rtxbMessages.SelectionColor = Color.Black
            ' The first message gets no leading line break, so the box never starts with an empty
            ' line.
            If rtxbMessages.TextLength = 0 Then
                rtxbMessages.AppendText(sMessage)
            Else
                rtxbMessages.AppendText(vbCrLf & sMessage)
            End If
            rtxbMessages.SelectionColor = Color.Black
            rtxbMessages.ScrollToCaret()
            lblSheet.Text = "Datasheet:"
            lblCurrentSheet.Text = sTable
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleReportToGUI error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Function handling compiler result end message
    ''' iType: 0= success compiling, 1=success with warning, 2=failure
    ''' </summary>
    ''' <param name="iType">Reason of end of compilation</param>
    ''' <param name="sMessage">Meaningful message</param>
    ''' <remarks></remarks>
    Private Sub HandleReportResult(iType As Integer, sMessage As String)
        Try
            lblSheet.Text = "Result:"
            lblCurrentSheet.Text = sMessage
            ' The bar is filled completely for every result, including failure.
            pbrTaskProgress.Value = pbrTaskProgress.Maximum
            Select Case iType
                Case 0
                    ' Successcompile, optionally after backup creation
                    lblCurrentSheet.ForeColor = Color.Blue
                    _CompileResult = DialogResult.OK
                ' This case counts as success, but the text is shown in red.
                Case 1
                    ' Success compile backup enabled
                    lblCurrentSheet.ForeColor = Color.Red
                    _CompileResult = DialogResult.OK
                Case 2
                    ' Cancel
                    lblCurrentSheet.ForeColor = Color.Red
                    ' Any type other than 0, 1 or 2 leaves the colour and CompileResult unchanged.
                    _CompileResult = DialogResult.No
            End Select
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleReportResult error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Function handling compiler thread set progress range event 
    ''' </summary>
    ''' <param name="iMin"></param>
    ''' <param name="iMax"></param>
    ''' <remarks></remarks>
    Private Sub HandleSetProgressRange(iMin As Integer, iMax As Integer)
        Try
            ' If iMin is above the current Maximum, the ProgressBar raises Maximum itself. The
            ' next line then resets Value into the new range.
            pbrTaskProgress.Minimum = iMin
            pbrTaskProgress.Maximum = iMax
            pbrTaskProgress.Value = iMin
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleSetProgressRange error: " & ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Function handling compiler thread set progress event 
    ''' </summary>
    ''' <param name="iValue"></param>
    ''' <remarks></remarks>
    Private Sub HandleSetProgress(iValue As Integer)
        Try
            ' A value outside Minimum to Maximum throws. It is only logged, and the bar keeps its
            ' previous value.
            pbrTaskProgress.Value = iValue
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "HandleSetProgress error: " & ex.Message, "")
        End Try
    End Sub
#End Region 'EventsHandling
#End Region 'Compile

#Region "Form events handling"

    Private Sub frmMainMDIContainer_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' This works because KeyPreview is set on the form, so it sees the keys before the
            ' embedded controls do. The menu items only display F1 to F3 as text.
            If e.KeyCode = Keys.F1 Then
                showLibHelp()
            ElseIf e.KeyCode = Keys.F2 Then
                LaunchCompilation()
            ElseIf e.KeyCode = Keys.F3 Then
                openConfigFile()
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmMainMDIContainer_KeyDown error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub frmMainMDIContainer_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Refresh only if form was already loaded
        ' The first thing a newly open app form does is triggering an Activated event
        ' Test to skip first activated
        If first_run = True Then
            ' The first Activated comes from the initial showing of the form, which is skipped.
            ' From then on every activation refreshes the selected program.
            first_run = False
        Else
            Try
                If TabCtrlPrograms.TabPages.Count > 0 Then
                    ' Look for first formProgram object in Tag page
                    Dim prog As frmProgram = TabCtrlPrograms.SelectedTab.Controls.OfType(Of frmProgram).First
                    If IsNothing(prog) = False Then
                        ' The screen position of the cursor is passed on. It is not converted to
                        ' form coordinates.
                        prog.onActivation(Cursor.Position)
                    End If
                End If
            Catch ex As Exception
                ' Do nothing
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Tests if the changes must be written to .ngcf files before closing application 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmMainMDIContainer_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            For Each tabPage As TabPage In TabCtrlPrograms.TabPages
                ' A tab without a frmProgram (its creation failed) is skipped, so the later tabs
                ' still write their changes; ApplyModifOnClose logs its own errors.
                Dim prog As frmProgram = tabPage.Controls.OfType(Of frmProgram).FirstOrDefault
                If IsNothing(prog) = False Then prog.ApplyModifOnClose()
            Next
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmMainMDIContainer_Closing error: " & ex.Message, "")
        End Try
    End Sub
#End Region 'Form events handling
End Class
