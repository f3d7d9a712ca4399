' Holds the settings of one configuration: an INI program file that points to an Excel data
' workbook, a fixed set of 40 single-character groups, each with an enable flag, a name and a
' description, view sort settings, and a parsed library definition. readProgramFile loads the
' program file. It resolves the workbook path through setConfigurationFile, rebuilds the groups
' from createEmptyCLSList and then applies the GROUPS and DESCRIPTIONS sections, and
' writeConfigFile writes the same keys back. SearchNGCCFile and the shared SeachNGCCFiles locate a
' "<LibraryKey>.ngcc" file, which ReadNGCCFile parses into a ClassNGC_Definition with one source
' sheet per DataPoint section that names a table. Several private helpers split each column token
' into a plain name and format flags. LibraryKey must be set before any search, because every ngcc
' file name and lib_config.sli lookup is built from it.
Imports TalraRia.modLogFile
Imports TalraRia.modDeclaration
Imports System.IO

Public Class ClassDefinition
    ''' <summary>
    ''' Set only by ReadNGCCFile; it stays Nothing until an ngcc file has been parsed, and each
    ''' later successful parse replaces it with a new definition.
    ''' </summary>
    Dim m_NGCDefinition As ClassNGC_Definition

    ''' <summary>the program file for this config (e.g. NGCONFIG.ini) preferably the same folder as config file and bin file</summary>
    Friend ReadOnly Property ProgramFile() As String
        Get
            Return _ProgramFile
        End Get
    End Property
    Private _ProgramFile As String
    ''' <summary>
    ''' Gives the bare file name of ProgramFile, or a fixed placeholder text when ProgramFile is
    ''' empty, so log and display text always have something to show.
    ''' </summary>
    Friend ReadOnly Property ProgramFileName() As String
        Get
            If Me.ProgramFile.Length > 0 Then
                Return Path.GetFileName(Me.ProgramFile)
            Else
                Return "UnknownProgramFileName"
            End If
        End Get
    End Property
    Friend ReadOnly Property ProgramFileDir() As String
        Get
            Return _ProgramFileDir
        End Get
    End Property
    ''' <summary>
    ''' Computed once in the constructor; setConfigurationFile does not read this field and derives
    ''' the program folder again from ProgramFile.
    ''' </summary>
    Private _ProgramFileDir As String
    ''' <summary>if no directory is specified as part of the file name, use ProgramFileDir as default</summary>
    Friend ReadOnly Property ConfigurationFile() As String
        Get
            Return _ConfigurationFile
        End Get
    End Property
    ''' <summary>
    ''' Holds only the file name; the folder is kept separately in _ConfigurationFileDir, and the
    ''' full path is rebuilt by combining the two.
    ''' </summary>
    Private _ConfigurationFile As String
    Friend ReadOnly Property ConfigurationFileDir() As String
        Get
            Return _ConfigurationFileDir
        End Get
    End Property
    Private _ConfigurationFileDir As String
    Friend ReadOnly Property ConfigurationFileDefinition() As String
        Get
            Return _ConfigurationFileDefinition
        End Get
    End Property
    ''' <summary>
    ''' Keeps the DataFile path exactly as it was given, relative form included, so that it can be
    ''' written back to the program file unchanged.
    ''' </summary>
    Private _ConfigurationFileDefinition As String
    ''' <summary>the output file for a configuration</summary>
    Friend ReadOnly Property OutputFile() As String
        Get
            Return _OutputFile
        End Get
    End Property
    ''' <summary>
    ''' Only a file name with no folder, built by readProgramFile from the program file's base name.
    ''' </summary>
    Private _OutputFile As String
    Friend Property LibraryName() As String
        Get
            Return _LibraryName
        End Get
        Set(ByVal value As String)
            _LibraryName = value
        End Set
    End Property
    Private _LibraryName As String
    ''' <summary>Library Key is e.g. the unique library name / LinProject Key</summary>
    Friend Property LibraryKey() As String
        Get
            Return _LibraryKey
        End Get
        Set(ByVal value As String)
            _LibraryKey = value
        End Set
    End Property
    Private _LibraryKey As String
    Friend Property LibraryUserInfo() As String
        Get
            Return _LibraryUserInfo
        End Get
        Set(ByVal value As String)
            _LibraryUserInfo = value
        End Set
    End Property
    Private _LibraryUserInfo As String
    Friend Property CLSList() As Dictionary(Of String, ClassCLS)
        Get
            Return _CLSList
        End Get
        Set(ByVal value As Dictionary(Of String, ClassCLS))
            _CLSList = value
        End Set
    End Property
    ''' <summary>
    ''' Keyed by the group's one-character code; readProgramFile replaces the whole dictionary, so
    ''' references taken before a read point to the old groups.
    ''' </summary>
    Private _CLSList As Dictionary(Of String, ClassCLS)
    Friend Property CLSOrderColIdx() As Integer
        Get
            Return _CLSOrderColIdx
        End Get
        Set(ByVal value As Integer)
            _CLSOrderColIdx = value
        End Set
    End Property
    ''' <summary>
    ''' -1 marks "not set"; writeConfigFile writes the VIEW key only when the value is zero or more.
    ''' </summary>
    Private _CLSOrderColIdx As Integer
    Friend Property CLSOrderBy() As Integer
        Get
            Return _CLSOrderBy
        End Get
        Set(ByVal value As Integer)
            _CLSOrderBy = value
        End Set
    End Property
    Private _CLSOrderBy As Integer

    Friend ReadOnly Property DefinitionFile() As ClassNGC_Definition
        Get
            Return m_NGCDefinition
        End Get
    End Property

    ''' <summary>
    ''' Every string starts out empty, not Nothing, so the Length checks in readProgramFile and
    ''' ProgramFileName work before any file has been read. The group list starts empty until
    ''' readProgramFile fills it.
    ''' </summary>
    Friend Sub New(ByVal sFile As String)
        _ProgramFile = sFile
        _ProgramFileDir = Path.GetDirectoryName(sFile)
        _ConfigurationFile = ""
        _ConfigurationFileDir = ""
        _ConfigurationFileDefinition = ""
        _OutputFile = ""
        Me.LibraryName = ""
        Me.LibraryKey = ""
        Me.LibraryUserInfo = ""
        _CLSOrderColIdx = -1
        _CLSOrderBy = 0
        _CLSList = New Dictionary(Of String, ClassCLS)
        m_NGCDefinition = Nothing
    End Sub
    ''' <summary>
    ''' Returns True only when the extension is .xls or .xlsx and the resolved file exists. The
    ''' three configuration fields are updated even when the file is missing, so a False result can
    ''' still leave new values behind.
    ''' </summary>
    Friend Function setConfigurationFile(ByVal sFile As String, ByVal bUpdateProgramFile As Boolean) As Boolean
        Try
            ' The base folder is taken from ProgramFile at call time, so relative workbook paths
            ' always follow the current program file location.
            Dim sProgramFileDir As String = Path.GetDirectoryName(ProgramFile)
            Dim ext As String = Path.GetExtension(sFile)
            If String.Compare(ext, ".xls", True) = 0 Or String.Compare(ext, ".xlsx", True) = 0 Then
                ' Only .xls and .xlsx paths update the fields; any other extension gives False. A
                ' path starting with ".." is resolved against the program folder, and so are other
                ' relative paths such as "Data\lib.xlsx" in the last branch.
                If Path.IsPathRooted(sFile) Then
                    'rooted i.e. absolute, so directory is defined and file name
                    newLogEvent(LogTypes.INFO, "Configuration file is rooted (" & sFile & ")", "")
                    _ConfigurationFile = Path.GetFileName(sFile)
                    _ConfigurationFileDir = Path.GetDirectoryName(sFile)
                    _ConfigurationFileDefinition = sFile
                ElseIf sFile.StartsWith("..") Then
                    'in parent directory as program file
                    newLogEvent(LogTypes.INFO, "Configuration file has relative path to program file (" & sFile & ")", "")
                    _ConfigurationFile = Path.GetFileName(sFile)
                    ' GetFullPath collapses the "..": for program file "Prog\NGCONFIG.ini" and
                    ' sFile "..\Data\lib.xlsx", Combine gives "Prog\..\Data\lib.xlsx", which
                    ' normalises to a folder "Data" beside "Prog".
                    Dim sPath As String = Path.GetFullPath(Path.Combine(sProgramFileDir, sFile))
                    _ConfigurationFileDir = Path.GetDirectoryName(sPath)
                    _ConfigurationFileDefinition = sFile
                Else
                    'in the directory of the program file or below it
                    newLogEvent(LogTypes.INFO, "Configuration file (" & sFile & ") is relative to the directory of the program file", "")
                    _ConfigurationFile = Path.GetFileName(sFile)
                    ' Unlike the ".." branch, no GetFullPath is applied, so the folder stays as
                    ' Combine built it, for example "Prog\Data" for "Data\lib.xlsx".
                    _ConfigurationFileDir = Path.GetDirectoryName(Path.Combine(sProgramFileDir, sFile))
                    _ConfigurationFileDefinition = sFile
                End If
            Else
                Return False
            End If
            ' The existence test uses the resolved folder, not the path as given, so relative
            ' paths are checked against the program file folder rather than the process's current
            ' directory.
            Dim sPath_conf As String = Path.Combine(_ConfigurationFileDir, _ConfigurationFile)
            If File.Exists(sPath_conf) Then
                If bUpdateProgramFile Then
                    ' Only callers passing True persist the choice; readProgramFile passes False,
                    ' so reading a program file never rewrites its own DataFile key.
                    WriteIniFile(Me.ProgramFile, "NGCONFIG", "DataFile", _ConfigurationFileDefinition)
                End If
                setConfigurationFile = True
            Else
                setConfigurationFile = False
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "setConfigurationFile error: " & ex.Message, "")
            setConfigurationFile = False
        End Try
    End Function
    ''' <summary>Read program file, if the file does not exist, return false and ClassDefinition will be half initialized
    ''' During the function, failures are only logged as warning and the value of the read function is set as default.
    ''' Only if a fatal error (exception) is detected, false is returned.</summary>
    Friend Function readProgramFile() As Boolean
        Dim buf As String
        Try
            Dim sFilePath As String = Me.ProgramFile
            ' A missing program file returns False before any field is touched, leaving the object
            ' as the constructor built it.
            If File.Exists(sFilePath) Then
                'read NGCONFIG file 
                'get pointer to configuration file
                Dim sFile As String = ReadIniFile(sFilePath, "NGCONFIG", "DataFile", "")
                ' A bad or missing DataFile entry only logs a warning; the read goes on, and the
                ' configuration fields keep whatever setConfigurationFile last assigned.
                If Not Me.setConfigurationFile(sFile, False) Then
                    newLogEvent(LogTypes.WARN, "readConfigFile: failed to set Configuration file: '" & sFile & "'", "")
                End If
                Dim sNGCONFIG_Ver As String = ReadIniFile(sFilePath, "NGCONFIG", "Version", "")
                'get output file
                Me._OutputFile = Path.GetFileNameWithoutExtension(Me.ProgramFile) & ".ngcs"
                ' The INI guesses only fill empty values, so a key or name set earlier by a caller
                ' wins over the stored one.
                If Me.LibraryKey.Length = 0 Then
                    Me.LibraryKey = ReadIniFile(sFilePath, "NGCONFIG", "GuessLibraryKey", "")
                End If
                If Me.LibraryName.Length = 0 Then
                    Me.LibraryName = ReadIniFile(sFilePath, "NGCONFIG", "GuessLibraryName", "")
                End If
                '
                Me.CLSList = createEmptyCLSList()
                'read GROUPS vars
                Dim sText As String = ReadIniSection(sFilePath, "GROUPS") '198B=0/198B read the two parts separated by /
                Dim sList As String() = sText.Split(vbCrLf)
                For Each sL As String In sList
                    Dim var As String() = sL.Split("=")
                    If var.Length > 1 Then
                        ' Keys are matched with the dictionary's default, case-sensitive comparer,
                        ' so "a=1" is reported as an undefined group, not applied to "A".
                        If Me.CLSList.ContainsKey(var(0)) Then
                            Dim sValues As String() = var(1).Split("/")
                            ' Val turns any non-numeric text into 0, so only a leading non-zero
                            ' number enables the group: "B=1/Pumps" enables B and names it
                            ' "Pumps", while "B=x" disables it.
                            If Val(sValues(0)) = 0 Then
                                Me.CLSList(var(0)).Enabled = False
                            Else
                                Me.CLSList(var(0)).Enabled = True
                            End If
                            ' Without a "/" part the group's existing CLN is left as it is, which
                            ' after createEmptyCLSList means its default.
                            If sValues.Length > 1 Then
                                Me.CLSList(var(0)).CLN = sValues(1)
                            End If
                        Else
                            newLogEvent(LogTypes.WARN, "readProgramFile: Found Group definition for undefined group '" & var(0) & "'", "")
                        End If
                    End If
                Next
                'read window view vars
                buf = ReadIniFile(sFilePath, "VIEW", "CLSOrderBy", "")
                ' Empty VIEW entries leave the constructor defaults (-1 and 0) in place;
                ' non-numeric text becomes 0 through Val.
                If buf.Length > 0 Then
                    Me.CLSOrderBy = Val(buf)
                End If
                buf = ReadIniFile(sFilePath, "VIEW", "CLSOrderColIdx", "")
                If buf.Length > 0 Then
                    Me.CLSOrderColIdx = Val(buf)
                End If
                'read DESCRIPTIONS vars
                Dim sText2 As String = ReadIniSection(sFilePath, "DESCRIPTIONS")
                Dim sList2 As String() = sText2.Split(vbCrLf)
                For Each sL2 As String In sList2
                    Dim var As String() = sL2.Split("=")
                    If var.Length > 1 Then
                        If Me.CLSList.ContainsKey(var(0)) Then
                            ' Only the text after the first "=" is stored, so a description
                            ' containing "=" is cut at that point by Split.
                            Me.CLSList(var(0)).Description = var(1)
                        Else
                            newLogEvent(LogTypes.WARN, "readProgramFile: Found Description definition for undefined group '" & var(0) & "'", "")
                        End If
                    End If
                Next
            Else
                newLogEvent(LogTypes.WARN, "readProgramFile: Program file '" & sFilePath & "' does not exist!", "")
                Return False
            End If
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "readProgramFile error: " & ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>Write configuration file (e.g. NGCONFIG.ini)</summary>
    Friend Function writeConfigFile() As Boolean
        Try
            ' DataFile is written only when the program file is new; an existing file keeps its
            ' DataFile, which setConfigurationFile updates separately when asked to.
            If Not File.Exists(Me.ProgramFile) Then
                'empty definition mode (will be created new without warning)
                newLogEvent(LogTypes.WARN, "Program file 'ngcf' did not exist; writeConfigFile creates a new one... ", "")
                WriteIniFile(Me.ProgramFile, "NGCONFIG", "DataFile", Me.ConfigurationFileDefinition)
            End If
            ' Version and both library guesses are rewritten on every save, so readProgramFile
            ' later sees the last values held in memory.
            WriteIniFile(Me.ProgramFile, "NGCONFIG", "Version", sDisplayVersion)
            WriteIniFile(Me.ProgramFile, "NGCONFIG", "GuessLibraryKey", Me.LibraryKey)
            WriteIniFile(Me.ProgramFile, "NGCONFIG", "GuessLibraryName", Me.LibraryName)
            Dim sIniValue As String
            ' Each group becomes "1" or "0", plus "/CLN" when the trimmed name is not blank, the
            ' same form readProgramFile parses: an enabled group named "Pumps" is saved as
            ' "1/Pumps".
            For Each cls As ClassCLS In Me.CLSList.Values
                If cls.Enabled Then
                    sIniValue = "1"
                Else
                    sIniValue = "0"
                End If
                If Not IsNothing(cls.CLN) Then
                    If cls.CLN.Trim.Length > 0 Then
                        'if no CLN is a valid entry, do not add "/"
                        sIniValue &= "/" & cls.CLN.Trim
                    End If
                End If
                WriteIniFile(Me.ProgramFile, "GROUPS", cls.CLC, sIniValue)
            Next
            'write DESCRIPTIONS vars
            For Each cls As ClassCLS In Me.CLSList.Values
                If IsNothing(cls.Description) Then
                    WriteIniFile(Me.ProgramFile, "DESCRIPTIONS", cls.CLC, "")
                Else
                    WriteIniFile(Me.ProgramFile, "DESCRIPTIONS", cls.CLC, cls.Description)
                End If
            Next
            ' A negative index means no column was chosen, so the VIEW key is left out rather than
            ' stored as -1.
            If Me.CLSOrderColIdx >= 0 Then
                WriteIniFile(Me.ProgramFile, "VIEW", "CLSOrderColIdx", CStr(Me.CLSOrderColIdx))
            End If
            If Me.CLSOrderBy >= 0 Then
                WriteIniFile(Me.ProgramFile, "VIEW", "CLSOrderBy", CStr(Me.CLSOrderBy))
            End If
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "writeConfigFile error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one group for each character of the code string, 26 letters, 10 digits and 4 symbols,
    ''' keyed by that character. The second constructor argument is its 1-based position, from 1 for
    ''' "A" to 40 for the last symbol.
    ''' </summary>
    Private Function createEmptyCLSList() As Dictionary(Of String, ClassCLS)
        Try
            Dim empt_CLS As New Dictionary(Of String, ClassCLS)
            Dim cls As ClassCLS
            Dim idxCLC As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789@#$&"
            Dim CLC As String
            For i As Integer = 1 To idxCLC.Length()
                CLC = Mid(idxCLC, i, 1)
                ' Mid is 1-based, hence the loop runs from 1 to Length inclusive.
                cls = New ClassCLS(CLC, i)
                empt_CLS.Add(cls.CLC, cls)
            Next
            Return empt_CLS
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "createEmptyCLSList error: " & ex.Message, "")
            Return New Dictionary(Of String, ClassCLS)
        End Try
    End Function

    ''' <summary>read library info from config file and update public variables</summary>
    Friend Function getLibraryInfoFromConfigFile(ByRef sError As String) As Boolean
        Try
            Dim bRet As Boolean = False
            ' The workbook path comes from the fields set by setConfigurationFile, so that method
            ' must have succeeded first for this lookup to find the file.
            Dim sPath As String = Path.Combine(Me.ConfigurationFileDir, Me.ConfigurationFile)
            If File.Exists(sPath) Then
                ' An empty FileName after construction is taken to mean the workbook could not be
                ' opened; CloseFile is then still called in both branches.
                Dim excel As New ClassExcel(sPath, GlobalSettings.Excel_AccessType)
                If excel.FileName.Length > 0 Then
                    ' The result and any error text come from getLibraryInfo. If it takes these
                    ' properties ByRef, VB writes the returned values back through the property
                    ' setters.
                    bRet = excel.getLibraryInfo(Me.LibraryKey, Me.LibraryName, Me.LibraryUserInfo, sError)
                Else
                    sError = "Failed to open Excel file for reading Library Info (maybe editing a cell)"
                End If
                excel.CloseFile()
            Else
                sError = "File '" & sPath & "' not found."
                newLogEvent(LogTypes.EROR, "getLibraryInfoFromConfigFile error: " & sError, "")
                bRet = False
            End If
            Return bRet
        Catch ex As Exception
            sError = ex.Message
            newLogEvent(LogTypes.EROR, "getLibraryInfoFromConfigFile error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>search ngcc files for all relevant libraries and parse all definitions into ClassNGC_Definition</summary>
    Friend Shared Function SeachNGCCFiles(ByRef PG5Vers As PG5Version) As List(Of ClassNGC_Definition)
        ' Any exception, including a missing App folder, is logged and returns an empty list.
        Try
            ' Returns one entry per "*.ngcc" file found in the App folder under LibsDir, and an
            ' empty list when LibsDir is empty.
            Dim List As New List(Of ClassNGC_Definition)
            If PG5Vers.LibsDir.Length > 0 Then
                newLogEvent(LogTypes.INFO, "Start searching ngcc files in '" & Path.Combine(PG5Vers.LibsDir, "App") & "'...", "")
                Dim num As Integer = 0
                ' Only the App folder is searched, not its subfolders; a missing folder raises an
                ' exception, and the Catch turns it into an empty list.
                Dim af As String() = Directory.GetFiles(Path.Combine(PG5Vers.LibsDir, "App"), "*.ngcc")
                Dim ngcc_class As ClassDefinition
                For Each myFile As String In af
                    ' Each file gets its own throwaway ClassDefinition whose ProgramFile is the
                    ' ngcc path and whose key is its base name, so ReadNGCCFile rebuilds the same
                    ' file name from folder and key.
                    ngcc_class = New ClassDefinition(myFile)
                    ngcc_class.LibraryKey = Path.GetFileNameWithoutExtension(myFile)
                    ' The parse result is not checked, so when parsing fails DefinitionFile is
                    ' still Nothing and Nothing is added to the list.
                    ngcc_class.ReadNGCCFile(Path.GetDirectoryName(myFile))
                    List.Add(ngcc_class.DefinitionFile)
                    num += 1
                Next
                newLogEvent(LogTypes.INFO, "Found " & CStr(num) & " ngcc files", "")
            End If
            Return List
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SeachNGCCFiles error: " & ex.Message, "")
            Return New List(Of ClassNGC_Definition)
        End Try
    End Function
    ''' <summary>Search ngcc file for this library (only one library, not the whole list)</summary>
    Friend Function SearchNGCCFile(ByRef PG5Vers As PG5Version) As Boolean
        Try
            newLogEvent(LogTypes.INFO, "Start searching ngcc file for '" & Me.LibraryKey & "'...", "")
            ' Either walks the project libraries, where the first library that lists
            ' "<LibraryKey>.ngcc" and parses successfully ends the search, or tries fixed folders
            ' under LibsDir.
            If PG5Vers.UseLibrariesList Then
                newLogEvent(LogTypes.INFO, "Searching ngcc file in Project Library folder (Number of libs: " & CStr(PG5Vers.Libraries.Count) & ")", "")
                If PG5Vers.Libraries.Count > 0 Then
                    ' Libraries are visited in dictionary order; a library whose lib_config.sli is
                    ' missing or does not list this key is skipped without a log entry.
                    For Each [lib] As PG5Library In PG5Vers.Libraries.Values
                        'first, make sure the lib_config.sli file exists, search for the .ngcc file only if the lib_config.sli file exists
                        If File.Exists([lib].SaialinPath) Then
                            'strategy: first check from the lib_config.sli file if it contains an ngcc file:
                            If LibraryContainsNGCC([lib].SaialinPath) Then
                                'search ngcc file in App, Std and Usr dir
                                newLogEvent(LogTypes.INFO, "SearchNGCCFile: Parsing NGCC file of lib '" & [lib].SaialinPath & "'", "")
                                ' The ngcc file is looked for in the same folder as the
                                ' lib_config.sli that lists it; on a failed parse the loop moves
                                ' on to the next library.
                                If ReadNGCCFile(System.IO.Path.GetDirectoryName([lib].SaialinPath)) Then
                                    newLogEvent(LogTypes.INFO, "Successfully parsed NGCC file", "")
                                    Return True
                                End If
                            End If
                        End If
                    Next
                Else
                    newLogEvent(LogTypes.WARN, "Search ngcc file failed because no library definitions are present", "")
                End If
            Else
                'old strategy: search ngcc file blindly in all directories (but only one file for each directory)
                'only possible if PG5Vers.LibsDir.Length > 0
                If PG5Vers.LibsDir.Length > 0 Then
                    ' The condition tries App, then Std, then Usr, stopping at the first folder
                    ' whose file parses, because AndAlso and OrElse skip the remaining calls once
                    ' one succeeds.
                    newLogEvent(LogTypes.INFO, "Searching ngcc file in '" & PG5Vers.LibsDir & "'...", "")
                    'search ngcc file in App, Std and Usr dir
                    If Not (ReadNGCCFile(Path.Combine(PG5Vers.LibsDir, "App")) = False AndAlso
                       ReadNGCCFile(Path.Combine(PG5Vers.LibsDir, "Std")) = False) OrElse
                       ReadNGCCFile(Path.Combine(PG5Vers.LibsDir, "Usr")) Then
                        newLogEvent(LogTypes.INFO, "Successfully parsed NGCC file", "")
                        Return True
                    End If
                Else
                    newLogEvent(LogTypes.WARN, "Search ngcc file failed because PG5 LibsDir is empty", "")
                End If
            End If
            newLogEvent(LogTypes.EROR, "SearchNGCCFile error: No valid NGCC file found for this library", "")
            Return False
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SearchNGCCFile error: " & ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>Check if a lib_config.sli contains the ngcc file by this libraries Key</summary>
    Private Function LibraryContainsNGCC(ByVal sSaiaLinPath As String) As Boolean
        Try
            If File.Exists(sSaiaLinPath) Then
                ' A missing Count key defaults to "0" and skips the loop; non-numeric text also
                ' gives 0 through Val.
                Dim num As Integer = Val(ReadIniFile(sSaiaLinPath, "Files", "Count", "0"))
                Dim sPath As String
                ' Entries are read as File0 to File(Count-1), so a list numbered from 1 would miss
                ' its last entry.
                For k As Integer = 0 To num - 1
                    'Search the saialin.ini to find out if there is a files!fileX=labKey.ngcc
                    sPath = ReadIniFile(sSaiaLinPath, "Files", "File" & CStr(k), "")
                    ' The comparison ignores case and needs the whole entry to be exactly
                    ' "<LibraryKey>.ngcc"; an entry with a folder prefix does not match.
                    If String.Compare(sPath, Me.LibraryKey & ".ngcc", True) = 0 Then
                        'library Contains ngcc file
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "LibraryContainsNGCC error: " & ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>search and read alle ngcc files in dir and create definitions for LibraryName</summary>
    Private Function ReadNGCCFile(ByVal ngcDir As String) As Boolean
        Try
            ' The file name is always built from LibraryKey, so an empty key looks for a file
            ' named just ".ngcc".
            Dim sFile As String = Path.Combine(ngcDir, Me.LibraryKey & ".ngcc")

            If File.Exists(sFile) Then
                ' Returns False without changing m_NGCDefinition when the file is missing or
                ' ClassBINI cannot parse it; only a parsed file creates a new definition.
                Dim bini As New ClassBINI(sFile, True)
                If bini.ParseFile() Then
                    'check if AppName matches
                    Dim sAppName As String = bini.getValue("BELRAREX_Configurator", "AppName")
                    newLogEvent(LogTypes.INFO, "Found NGCC file for AppName: " & sAppName, "")
                    ' The new definition replaces any earlier one at once, so an exception later
                    ' in this method leaves a partly filled definition in DefinitionFile.
                    m_NGCDefinition = New ClassNGC_Definition(sFile)

                    Dim Sheet As ClassNGConfigSourceSheet
                    Dim DR As DATA_ROW
                    Dim VDR As VAR_DATA_ROW
                    Dim buf As String, sValues As String()
                    Dim ClsDef As ClassNGC_Definition = m_NGCDefinition
                    ClsDef.AppName = bini.getValue("BELRAREX_Configurator", "AppName")
                    ClsDef.Version = bini.getValue("BELRAREX_Configurator", "NGCVersion")
                    ClsDef.HelpFile = bini.getValue("BELRAREX_Configurator", "HelpFile")
                    'read Generic variables
                    buf = bini.getValue("SourceFile", "Versions")
                    sValues = buf.Split(",")
                    If sValues.Length > 1 Then
                        ClsDef.Configuration.MinVersion = Val(sValues(0))
                        ClsDef.Configuration.MaxVersion = Val(sValues(1))
                    End If
                    ClsDef.Configuration.ConfigurationFileName = bini.getValue("SourceFile", "DataFileName")
                    ' DataSheet gives the number of DataPoint sections to read; a missing or
                    ' non-numeric value becomes 0 and no sheet is read.
                    ClsDef.Configuration.DataSheetNbr = Val(bini.getValue("SourceFile", "DataSheet"))
                    ' The general IncludeFile is added first, before any sheet-level ones appended
                    ' inside the loop.
                    buf = bini.getValue("SourceFile", "IncludeFile")
                    If buf.Length > 0 Then
                        ClsDef.Configuration.IncludeFiles.Add(buf)
                    End If
                    ClsDef.Configuration.TemplateFile = bini.getValue("SourceFile", "Template")

                    ' StartMacro is split on commas without trimming, so spaces after commas stay
                    ' part of the macro names.
                    buf = bini.getValue("DataGeneral", "StartMacro")
                    If buf.Length > 0 Then
                        sValues = buf.Split(",")
                        For Each macro As String In sValues
                            ClsDef.Configuration.StartMacros.Add(macro)
                        Next
                    End If
                    ClsDef.Configuration.EndMacro = bini.getValue("DataGeneral", "EndMacro")

                    Dim sSection As String
                    'read Data Configuration variables
                    For i As Integer = 1 To ClsDef.Configuration.DataSheetNbr
                        ' The two-digit format gives section names "DataPoint01" up to
                        ' "DataPoint10" and beyond, matching i from 1.
                        sSection = "DataPoint" & i.ToString("00")
                        buf = bini.getValue(sSection, "DataTableName")
                        ' A section without DataTableName is skipped entirely and never added, so
                        ' Sheets keys run 1 to n over the sheets actually read, not over section
                        ' numbers.
                        If buf.Length = 0 Then
                            newLogEvent(LogTypes.WARN, "No DataTableName for section '" & sSection & "'", "")
                        Else
                            Sheet = New ClassNGConfigSourceSheet(buf)

                            ' A sheet's IncludeFile is used twice: added to the configuration's
                            ' IncludeFiles here and, further down, stored as this sheet's
                            ' MacroFile.
                            buf = bini.getValue(sSection, "IncludeFile")
                            If buf.Length > 0 Then
                                ClsDef.Configuration.IncludeFiles.Add(buf)
                            End If
                            Sheet.Orientation = Val(bini.getValue(sSection, "Orientation"))
                            Sheet.ExcelIndex = Val(bini.getValue(sSection, "ExcelIndex"))

                            ' MaxLines is read as "LastLine,MaxLines"; with fewer than two values
                            ' both keep the sheet's defaults.
                            buf = bini.getValue(sSection, "MaxLines")
                            sValues = buf.Split(",")
                            If sValues.Length > 1 Then
                                Sheet.LastLine = Val(sValues(0))
                                Sheet.MaxLines = Val(sValues(1))
                            End If

                            ' Each symbol is checked for a "\RAM" marker; TextInRAM changes the
                            ' array element through ByRef, so TextSymbol receives the name with
                            ' the marker removed.
                            buf = bini.getValue(sSection, "TextSymbol")
                            Dim bTextInRAM As Boolean
                            If buf.Length > 0 Then
                                sValues = buf.Split(",")
                                For k As Integer = 1 To sValues.Length
                                    bTextInRAM = TextInRAM(sValues(k - 1))
                                    Sheet.TextRAM.Add(k, bTextInRAM)
                                    Sheet.TextSymbol.Add(k, sValues(k - 1))
                                Next
                            End If
                            ' Column keys follow the 1-based position in the list, and empty
                            ' entries are skipped but still use up a position: "A,,B" gives keys 1
                            ' and 3.
                            buf = bini.getValue(sSection, "FixDataRow")
                            If buf.Length > 0 Then
                                sValues = buf.Split(",")
                                For j As Integer = 1 To sValues.Length
                                    DR = New DATA_ROW
                                    DR.Name = sValues(j - 1).Trim
                                    If DR.Name.Length > 0 Then
                                        SearchFormat(DR)
                                        Sheet.DataRow.Add(j, DR)
                                    End If
                                Next
                            End If
                            ' Each entry has the form "Name#Var%fmt": SearchFormatVar strips and
                            ' returns the text after "%", and the rest is split on "#" into the
                            ' row name and the key of its range entry.
                            buf = bini.getValue(sSection, "VariableDataRow")
                            If buf.Length > 0 Then
                                sValues = buf.Split(",")
                                For j As Integer = 1 To sValues.Length
                                    buf = sValues(j - 1).Trim
                                    VDR = New VAR_DATA_ROW
                                    VDR.Form = SearchFormatVar(buf)
                                    ' An entry without "#" keeps the default Name and vari of a
                                    ' new VAR_DATA_ROW and is still added to the sheet.
                                    Dim vals As String() = buf.Split("#")
                                    If vals.Length > 1 Then
                                        VDR.Name = vals(0).Trim
                                        VDR.vari = vals(1)
                                        VDR.NbVa = 0
                                    End If
                                    Sheet.VariDataRow.Add(j, VDR)
                                Next
                            End If
                            ' Each variable row's range comes from the section key named by its
                            ' vari part and must have exactly four values, nmin, nmax, vmin and
                            ' vmax, for example "1,8,0,100"; any other count is logged and Used
                            ' stays unset.
                            For Each var As KeyValuePair(Of Integer, VAR_DATA_ROW) In Sheet.VariDataRow
                                buf = bini.getValue(sSection, var.Value.vari)
                                sValues = buf.Split(",")
                                If sValues.Length = 4 Then
                                    var.Value.nmin = CInt(Val(sValues(0)))
                                    var.Value.nmax = CInt(Val(sValues(1)))
                                    var.Value.vmin = CInt(Val(sValues(2)))
                                    var.Value.vmax = CInt(Val(sValues(3)))
                                    var.Value.Used = True
                                Else
                                    newLogEvent(LogTypes.EROR, "NbVariDataRow definition invalid", "")
                                End If
                            Next
                            ' Indexed rows are accepted only for the repeat-call orientation;
                            ' unlike FixDataRow, empty names are not skipped here.
                            buf = bini.getValue(sSection, "IndexedDataRow")
                            If buf.Length > 0 Then
                                If Sheet.Orientation = Orientations.RowData_RepeatCall Then
                                    sValues = buf.Split(",")
                                    For j As Integer = 1 To sValues.Length
                                        DR = New DATA_ROW
                                        DR.Name = sValues(j - 1).Trim
                                        SearchFormat(DR)
                                        Sheet.IndexDataRow.Add(j, DR)
                                    Next
                                Else
                                    newLogEvent(LogTypes.WARN, "IndexedDataRow with Orientation not equals 3", "")
                                End If
                            End If
                            ' Index gives "min,max" for the repeated index and, like
                            ' IndexedDataRow, is used only with the repeat-call orientation.
                            buf = bini.getValue(sSection, "Index")
                            If buf.Length > 0 Then
                                If Sheet.Orientation = Orientations.RowData_RepeatCall Then
                                    sValues = buf.Split(",")
                                    If sValues.Length > 1 Then
                                        Sheet.IndexMin = Val(sValues(0))
                                        Sheet.IndexMax = Val(sValues(1))
                                    End If
                                Else
                                    newLogEvent(LogTypes.WARN, "Index with Orientation not equals 3", "")
                                End If
                            End If

                            buf = bini.getValue(sSection, "MacroIdxStart")
                            If buf.Length > 0 Then
                                Sheet.MacroIdxStart = buf
                            End If
                            buf = bini.getValue(sSection, "MacroIdxEnd")
                            If buf.Length > 0 Then
                                Sheet.MacroIdxEnd = buf
                            End If
                            'read MacroPlus
                            buf = bini.getValue(sSection, "MacroPlus")
                            ' Each comma item is passed on alone, so ReadMacroExtraParam receives
                            ' one "prefix%flag" item per call.
                            If buf.Length > 0 Then
                                sValues = buf.Split(",")
                                For k As Integer = 1 To sValues.Length
                                    ReadMacroExtraParam(Sheet, sValues(k - 1).Trim)
                                Next
                            End If
                            ' Before and after macros are trimmed and keyed from 1; the split runs
                            ' before the length check but is used only when text is present.
                            buf = bini.getValue(sSection, "BeforeMacro")
                            sValues = buf.Split(",")
                            If buf.Length > 0 Then
                                For k As Integer = 1 To sValues.Length
                                    Sheet.MacroBM.Add(k, sValues(k - 1).Trim)
                                Next
                            End If
                            buf = bini.getValue(sSection, "AfterMacro")
                            sValues = buf.Split(",")
                            If buf.Length > 0 Then
                                For k As Integer = 1 To sValues.Length
                                    Sheet.MacroAM.Add(k, sValues(k - 1).Trim)
                                Next
                            End If

                            buf = bini.getValue(sSection, "MacroName")
                            If buf.Length > 0 Then
                                Sheet.MacroName = buf
                            End If
                            Sheet.MacroVers = Val(bini.getValue(sSection, "MacroVersion"))

                            ' Reads the same IncludeFile key as at the top of the section, so
                            ' MacroFile matches the file already added to IncludeFiles.
                            buf = bini.getValue(sSection, "IncludeFile")
                            If buf.Length > 0 Then
                                Sheet.MacroFile = buf
                            End If
                            ' Init lines are kept as trimmed strings keyed from 1 in the order
                            ' written.
                            buf = bini.getValue(sSection, "Init")
                            If buf.Length > 0 Then
                                sValues = buf.Split(",")
                                For k As Integer = 1 To sValues.Length
                                    Sheet.InitLine.Add(k, sValues(k - 1).Trim)
                                Next
                            End If

                            ' Val then CInt turns a missing entry into 0; the finished sheet is
                            ' then added under the next free key, Count + 1.
                            Sheet.Required = CInt(Val(bini.getValue(sSection, "Required")))

                            'add this sheet to the list
                            ClsDef.Configuration.Sheets.Add(ClsDef.Configuration.Sheets.Count + 1, Sheet)

                        End If
                    Next
                    ' Clears only the local alias; the definition itself stays reachable through
                    ' m_NGCDefinition and DefinitionFile.
                    ClsDef = Nothing

                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SearchNGCCFiles error: " & ex.Message, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Finds "\RAM" ignoring case; when present, Symb is cut to the trimmed text before it and True
    ''' is returned, so "TXT1 \RAM" becomes "TXT1".
    ''' </summary>
    Private Function TextInRAM(ByRef Symb As String) As Boolean
        Dim iPos As Integer

        Try
            iPos = InStr(1, Symb, "\RAM", 1)
            If iPos > 0 Then
                Symb = Trim(Left$(Symb, iPos - 1))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "TextInRAM error: " & ex.Message, "")
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Reads the markers in DR.Name and then cuts the name at the first "\", "%" or "$", so for
    ''' "Temp %5.2f \TL8 \RJ" it sets Righ, TLen 8 and Form "5.2f" and leaves the name "Temp".
    ''' </summary>
    Private Sub SearchFormat(ByRef DR As DATA_ROW)
        Dim i As Integer, b As Integer, c As Integer, d As Integer, e As Integer
        Try
            DR.Name = DR.Name.Trim
            ' The marker searches ignore case, and "\LC" is checked first, so a name holding both
            ' "\LC" and "\UC" is set to lower case.
            If InStr(1, DR.Name, "\LC", 1) <> 0 Then DR.Row_Case = RowCase.Lower Else If InStr(1, DR.Name, "\UC", 1) <> 0 Then DR.Row_Case = RowCase.Upper
            If InStr(1, DR.Name, "\RJ", 1) <> 0 Then DR.Righ = True
            If InStr(1, DR.Name, "\FZ", 1) <> 0 Then DR.Zero = True
            ' Gives 0 when "\TL" is absent, 4 when it has no digits, otherwise the digits that
            ' follow it.
            DR.TLen = SearchParameterValue(DR.Name, "\TL", 4)
            ' The format runs from just after "%" to the nearest following space, "\" or "$", or
            ' to the end of the name when none follows.
            i = InStr(1, DR.Name, "%", 1)
            If i <> 0 Then
                ' In the example "%" is at position 6, the space at 11 and "\" at 12; b becomes
                ' 11, so Mid takes 4 characters from position 7, "5.2f".
                b = 0 : c = InStr(i, DR.Name, " ", 1) : d = InStr(i, DR.Name, "\", 1) : e = InStr(i, DR.Name, "$", 1)
                If c <> 0 Then b = c
                If d <> 0 Then If b = 0 Or b > d Then b = d
                If e <> 0 Then If b = 0 Or b > e Then b = e
                If b <> 0 Then
                    DR.Form = Trim$(Mid$(DR.Name, i + 1, b - (i + 1)))
                Else
                    DR.Form = Trim$(Mid$(DR.Name, i + 1))
                End If
            Else
                DR.Form = ""
            End If
            If InStr(1, DR.Name, "$opt", 1) <> 0 Then DR.Opti = True
            ' Must run before the name is cut below, because the "$n" marker sits after the "$"
            ' that ends the name.
            SearchParameterNbr(DR)
            ' These cuts use binary comparison, while the marker tests above ignore case; each
            ' applies to the result of the previous cut.
            i = InStr(1, DR.Name, "\", vbBinaryCompare)
            If i <> 0 Then DR.Name = Trim(Left$(DR.Name, i - 1))
            i = InStr(1, DR.Name, "%", vbBinaryCompare)
            If i <> 0 Then DR.Name = Trim(Left$(DR.Name, i - 1))
            i = InStr(1, DR.Name, "$", vbBinaryCompare)
            If i <> 0 Then DR.Name = Trim(Left$(DR.Name, i - 1))
            ' Used is set only when some name text remains, so a token made only of markers, such
            ' as "%5d", is left unused.
            If Len(DR.Name) <> 0 Then DR.Used = True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SearchFormat error: " & ex.Message, "")
            GoTo ExitFunction
        End Try
ExitFunction:
    End Sub
    Private Function SearchParameterValue(ByVal Param As String, ByVal SearchId As String, ByVal DefVal As Long) As Long
        Dim i As Integer
        Dim c As Integer
        Dim st As String
        Try
            ' Text comparison makes the search ignore case, and only the first occurrence of
            ' SearchId is read.
            c = InStr(1, Param, SearchId, 1)
            If c <> 0 Then
                ' Digits are collected from just after the marker until the first non-digit, so
                ' "\TL12x" gives 12.
                c = c + Len(SearchId)
                st = ""
                For i = c To Len(Param)
                    If IsNumeric(Mid$(Param, i, 1)) Then
                        st = st & Mid$(Param, i, 1)
                    Else
                        Exit For
                    End If
                Next
                ' A marker followed by no digit gives DefVal, while a missing marker gives 0,
                ' letting callers tell "marker without value" from "no marker".
                If Len(st) <> 0 Then
                    SearchParameterValue = Val(st)
                Else
                    SearchParameterValue = DefVal
                End If
            Else
                SearchParameterValue = 0
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SearchParameterValue error: " & ex.Message, "")
            SearchParameterValue = 0
        End Try
    End Function

    '****************************************
    Private Sub SearchParameterNbr(ByRef DR As DATA_ROW)
        ' Sets the separator to "," by default; "$n<digits>" gives the parameter count, and an
        ' optional "s" after it sets the separator to the trimmed rest of the name.
        Dim i As Integer, j As Integer, k As Integer, st As String
        Try
            DR.ParSep = ","
            ' Searched on the full, still uncut name, so for "Val $n3s;" the digits start right
            ' after "$n".
            i = InStr(1, DR.Name, "$n", 1)
            If i <> 0 Then
                i = i + Len("$n")
                ' The "s" search also ignores case; it finds the first "s" or "S" after "$n",
                ' which in the example gives a separator of ";".
                j = InStr(i, DR.Name, "s", 1)
                If j <> 0 Then DR.ParSep = Trim$(Mid$(DR.Name, j + 1)) Else j = Len(DR.Name)
                ' Digits are gathered from after "$n" up to the "s" or the end, stopping at the
                ' first non-digit: "$n3s;" gives 3, and "$n" alone gives 0.
                st = "" : For k = i To j
                    If IsNumeric(Mid$(DR.Name, k, 1)) Then
                        st = st & Mid$(DR.Name, k, 1)
                    Else
                        Exit For
                    End If
                Next
                If Len(st) <> 0 Then
                    DR.NbPa = Val(st)
                Else
                    DR.NbPa = 0
                End If
            Else
                DR.NbPa = 0
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SearchParameterNbr error: " & ex.Message, "")
        End Try
    End Sub

    '****************************************
    Private Function SearchFormatVar(ByRef Data As String) As String
        ' Splits at the first "%": returns the trimmed text after it as the format and leaves the
        ' trimmed text before it in Data through ByRef, so "Count%3d" gives "3d" and "Count".
        Dim i As Integer, Form As String
        Try
            Form = ""
            i = InStr(1, Data, "%", 1)
            If i > 0 Then
                Form = Trim(Mid$(Data, i + 1))
                Data = Trim(Left$(Data, i - 1))
            Else
                Data = Trim(Data)
            End If
            SearchFormatVar = Form
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "SearchFormatVar error: " & ex.Message, "")
            SearchFormatVar = ""
        End Try
    End Function

    ''' <summary>
    ''' Each item is "prefix%flag": flag "i" (any case) sets Index and "r" sets RowNr, and any other
    ''' flag keeps only the prefix.
    ''' </summary>
    Private Sub ReadMacroExtraParam(ByRef sheet As ClassNGConfigSourceSheet, ByVal txt As String)
        Dim valList As String(), sVal As String
        Dim idx As Integer
        Dim item As String, prefix As String
        Dim ex As ExPar
        If txt.Length > 0 Then
            valList = txt.Split(","c)
            For Each item In valList
                ex = New ExPar
                'get positions
                idx = InStr(1, item, "%", 1)
                prefix = ""
                If idx > 0 Then
                    ' The prefix is everything before the first "%" and the flag is the trimmed
                    ' rest, so "Row %r" gives prefix "Row " and RowNr; the prefix is trimmed when
                    ' stored.
                    sVal = Trim$(Mid$(item, idx + 1)) : prefix = Left$(item, idx - 1)
                    Select Case sVal.ToLower
                        Case "i"
                            ex.Index = True
                        Case "r"
                            ex.RowNr = True
                    End Select
                End If
                ' An item without "%" keeps an empty prefix and neither flag, so only an empty
                ' entry is stored for it.
                ex.Prefix = prefix.Trim
                ' Keys count up from 0 by the current Count, unlike the other sheet lists, which
                ' start at 1.
                sheet.MacroExtrList.Add(sheet.MacroExtrList.Count, ex)
            Next
        End If
    End Sub
    Private Sub ReadNGCAppName(ByVal num As Integer)
    End Sub


End Class
