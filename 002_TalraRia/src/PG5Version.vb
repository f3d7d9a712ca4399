' Finds the installed PG5 tool's configuration for an encoded version number, reads its
' directories, user name and exact version, and then loads the library list of the current
' project. A caller builds an instance with the integer version and calls setPG5Files, which fills
' AppDir, LibsDir, LocalDir, GlobalIni, ChannelsIni, UserName and Version. The caller then calls
' ScanProjectLibraries with a program file path. Library paths are expanded from LibsDir and
' ProjectDir, so setPG5Files must run first, or "<$LibsDir>" expands to an empty string. Failures
' are logged through newLogEvent and returned as False rather than thrown.
Imports System.IO
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Public Class PG5Version
    'THIS CLASS HANDLE THE PG FILES AND FOLDER

    Public ReadOnly Property IntVers As Integer 'Example 21204 for version 2.1.204
    Public Property AppDir As String
    Public Property LibsDir As String
    Public ReadOnly Property ProjectDir As String
    ''' <summary>
    ''' Gives the last folder name of ProjectDir, but only while that folder exists on disk. Before
    ''' ScanProjectLibraries finds a project file, ProjectDir is empty and this returns "".
    ''' </summary>
    Public ReadOnly Property ProjectName As String
        Get
            If System.IO.Directory.Exists(ProjectDir) Then
                Return Path.GetFileName(ProjectDir)
            Else
                Return ""
            End If
        End Get
    End Property
    Public Property LocalDir As String
    Public Property Version As String
    Public Property PublicDir As String
    Public Property GlobalIni As String
    Public Property ChannelsIni As String
    Public Property UserName As String
    ''' <summary>
    ''' Set to True only when FillLibraryList has read a project file whose NumberOfLibs is zero or
    ''' more.
    ''' </summary>
    Public ReadOnly Property UseLibrariesList As Boolean
    ''' <summary>
    ''' Keyed by the uppercased second field of each library definition. FillLibraryList replaces it
    ''' with a new dictionary on every call.
    ''' </summary>
    Public ReadOnly Property Libraries As Dictionary(Of String, PG5Library)

    ''' <summary>
    ''' Every string starts empty rather than Nothing, so ProjectName and the placeholder
    ''' replacement in addLibraryFileToList work before any search succeeds.
    ''' </summary>
    Public Sub New(ByVal iIntVers As Integer)
        _IntVers = iIntVers
        AppDir = ""
        LibsDir = ""
        _ProjectDir = ""
        LocalDir = ""
        Version = ""
        PublicDir = ""
        GlobalIni = ""
        ChannelsIni = ""
        UserName = ""
        _UseLibrariesList = False
        _Libraries = New Dictionary(Of String, PG5Library) 'List of libraries for current project
    End Sub

    ''' <summary>
    ''' Picks a search root and folder pattern from the decoded major and minor version, and returns
    ''' True once a configuration is found. Versions 2.0 to 2.2 search under the shared path from
    ''' getAppPath, and 2.3 searches under the user profile. Major 1 is only handled for minor 4;
    ''' other 1.x minors fall through to False without a log entry.
    ''' </summary>
    Friend Function setPG5Files() As Boolean
        Try
            Dim sAppPath As String
            Dim sUserPath As String
            sAppPath = Me.getAppPath()
            sUserPath = Me.getUserPath()

            Dim iMajor As Integer
            Dim iMinor As Integer
            Dim iBuild As Integer
            ' IntVers is decoded as major*10000 + minor*1000 + build. For example, 22315 gives
            ' major 2, minor 2315\1000 = 2 and build 315, so the minor is always a single digit.
            iMajor = Me.IntVers \ 10000
            iMinor = (Me.IntVers Mod 10000) \ 1000
            iBuild = Me.IntVers Mod 1000

            Select Case iMajor
                Case 1 'Version 1
                    Select Case iMinor
                        Case 4
                            Return Me.findGlobalIniPG514()
                    End Select

                Case 2 'Version 2.x.x
                    Select Case iMinor
                        Case 0 'Version 2.0.x
                            If Me.findGlobalIni(Path.Combine(sAppPath, "Saia-Burgess" & "\" & "PG5_20")) Then
                                Return True
                            End If

                        Case 1 'Version 2.1.x
                            If Me.findGlobalIni(Path.Combine(sAppPath, "SBC" & "\" & "PG5_21")) Then
                                Return True
                            End If

                        Case 2 'Version 2.2.x
                            Dim iBuild_Refined As Integer
                            ' For 22315, build 315 gives 3, so the first search is "SBC\PG5
                            ' V2.2.3xx" under the shared path and the fallback is "SBC\PG5
                            ' 2.2.3xx".
                            iBuild_Refined = iBuild \ 100 'Take only first number e.g. 2.2.3=223
                            If Me.findGlobalIni(Path.Combine(sAppPath, "SBC" & "\" & "PG5" & " " & "V2." & iMinor & "." & iBuild_Refined & "xx")) Then
                                Return True
                                'Some PG5 2.2.xx don't have the 'V' char
                            ElseIf Me.findGlobalIni(Path.Combine(sAppPath, "SBC" & "\" & "PG5" & " " & "2." & iMinor & "." & iBuild_Refined & "xx")) Then
                                Return True
                            End If

                        ' Same folder pattern as 2.2, but rooted at the user profile from
                        ' getUserPath instead of the shared path.
                        Case 3 ''Version 2.3.x
                            Dim iBuild_Refined As Integer
                            iBuild_Refined = iBuild \ 100 'Take only first number e.g. 2.3.2=232
                            If Me.findGlobalIni(Path.Combine(sUserPath, "SBC" & "\" & "PG5" & " " & "V2." & iMinor & "." & iBuild_Refined & "xx")) Then
                                Return True
                                'Some PG5 2.3.xx don't have the 'V' char
                            ElseIf Me.findGlobalIni(Path.Combine(sUserPath, "SBC" & "\" & "PG5" & " " & "2." & iMinor & "." & iBuild_Refined & "xx")) Then
                                Return True
                            End If

                        ' Minors other than 0 to 3 are not searched at all; only a warning is
                        ' logged before returning False.
                        Case Else
                            newLogEvent(LogTypes.WARN, "PG5 Version " & Me.IntVers.ToString & " is not supported")
                    End Select
                Case Else
                    newLogEvent(LogTypes.WARN, "PG5 Version " & Me.IntVers.ToString & " is not supported")
            End Select

            Return False 'PG5 files not found

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "setPG5Files error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stops at the first subfolder, in GetDirectories order, that holds PG5Global.ini, and fills
    ''' all paths from it. It returns True even when User.key or Spm52.exe is missing, and in that
    ''' case UserName or Version keeps its earlier value.
    ''' </summary>
    Private Function findGlobalIni(ByVal sFolder As String) As Boolean
        'Set the PG5 files for a specified application directory.
        'Return true if PG5Global.ini is found in a subfolder of sFolder.
        Try
            'Check for valid path
            'e.g.  \USER\SBC\PG5 V2.2.xx\
            'e.g.  \PROGRAM FILES\Saia-Burgess\PG5_20\
            Dim sGlobalIni As String

            If Not IO.Directory.Exists(sFolder) Then Return False

            'Obtain dirs inside parent folder
            For Each subfolder As String In Directory.GetDirectories(sFolder)
                'e.g. V2.2.107 or 2.53.158 or 2.1
                sGlobalIni = Path.Combine(subfolder, "PG5Global.ini")

                If File.Exists(sGlobalIni) Then
                    Dim sUserkey As String
                    Dim sSpm52Exe As String
                    Dim sProductVer As String

                    Me.GlobalIni = sGlobalIni
                    ' ChannelSettings.ini is assumed to sit beside PG5Global.ini. Its existence is
                    ' not checked here.
                    Me.ChannelsIni = Path.Combine(Path.GetDirectoryName(Me.GlobalIni), "ChannelSettings.ini")
                    Me.AppDir = ReadIniFile(Me.GlobalIni, "Global", "AppsDir", "")
                    Me.LibsDir = ReadIniFile(Me.GlobalIni, "Global", "LibsDir", "")
                    ' LocalDir must be read before the User.key lookup below, because the key file
                    ' is looked up inside it.
                    Me.LocalDir = ReadIniFile(Me.GlobalIni, "Global", "LocalDir", "")

                    'Read current USERNAME
                    sUserkey = Path.Combine(Me.LocalDir, "User.key")
                    If File.Exists(sUserkey) Then
                        Me.UserName = ReadIniFile(sUserkey, "User", "UserName", "")
                    End If

                    'Read current VERSION
                    sSpm52Exe = Path.Combine(Me.AppDir, "Spm52.exe")
                    If File.Exists(sSpm52Exe) Then
                        Dim oVersionInfo As System.Diagnostics.FileVersionInfo
                        oVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(sSpm52Exe)
                        sProductVer = oVersionInfo.FileVersion
                        Dim oMatch As System.Text.RegularExpressions.Match
                        'I hope this RegEx works with any PG5 version..:)
                        oMatch = Regex.Match(sProductVer, "2\.[0-9].[0-9][0-9][0-9]")
                        If oMatch.Success() Then
                            Me.Version = oMatch.Value
                        End If
                    End If
                    Return True

                End If

            Next

            Return False
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "findGlobalIni error: " & ex.Message)
            Return False 'Folder doesn't exists's
        End Try

    End Function

    ''' <summary>
    ''' Reads PG5 1.4 paths from the local machine registry instead of an INI file. It returns True
    ''' only when Spm.exe exists in AppsDir. AppDir is already set before that check, so it can
    ''' change even when the result is False.
    ''' </summary>
    Private Function findGlobalIniPG514() As Boolean
        'Set the PG5 1.4 files from the registry.
        'Return true if Spm.exe is found in the application directory.
        Try
            'e.g.  '\PROGRAM FILES\SAIA-Burgess\PG5\1.4\
            Dim sSubKeyPath As String
            Dim oRegKey As RegistryKey
            Dim sAppsDir As String
            Dim sUserkey As String
            Dim sLibDir As String
            Dim sSpmExe As String
            Dim sProductVer As String

            sSubKeyPath = "Software\SAIA-Burgess\PG5\1.4\Global"
            oRegKey = Registry.LocalMachine.OpenSubKey(sSubKeyPath)

            If Not IsNothing(oRegKey) Then
                sAppsDir = CStr(oRegKey.GetValue("AppsDir"))

                If sAppsDir.Length = 0 Then Return False
                Me.AppDir = sAppsDir

                'Read current VERSION
                sSpmExe = Path.Combine(sAppsDir, "Spm.exe")
                If File.Exists(sSpmExe) Then
                    Dim oVersionInfo As System.Diagnostics.FileVersionInfo
                    oVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(sSpmExe)
                    sProductVer = oVersionInfo.FileVersion
                    Dim oMatch As System.Text.RegularExpressions.Match
                    oMatch = Regex.Match(sProductVer, "1\.4.[0-9][0-9][0-9]")
                    If oMatch.Success() Then
                        Me.Version = oMatch.Value
                    End If

                    ' LocalDir is read before the User.key lookup, which depends on it.
                    Me.LocalDir = CStr(oRegKey.GetValue("LocalDir"))

                    sLibDir = CStr(oRegKey.GetValue("AppLibDir")) 'e.g. 'c:\program files\' or 'd:\program files\' or .....
                    ' GetDirectoryName drops the trailing separator. For example, "c:\program
                    ' files\" becomes "c:\program files".
                    If sLibDir.Length > 0 Then Me.LibsDir = Path.GetDirectoryName(sLibDir)

                    'Read current USERNAME
                    sUserkey = Path.Combine(Me.LocalDir, "User.key")
                    If File.Exists(sUserkey) Then
                        Me.UserName = ReadIniFile(sUserkey, "User", "UserName", "")
                    End If

                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "findGlobalIniPG514 error: " & ex.Message)
            Return False 'Folder doesn't exists's
        End Try

    End Function

    ''' <summary>
    ''' Chooses a shared folder by Windows major version, then cuts off its last path segment to get
    ''' the parent. Any major other than 5 or 6 returns "". The 2.0 to 2.2 searches then combine
    ''' onto a relative "SBC\..." path, which resolves against the current directory.
    ''' </summary>
    Private Function getAppPath() As String
        Try
            Dim sPath As String = ""
            Dim os As OperatingSystem = Environment.OSVersion

            'Examples OS Versions:
            ' Major Minor Build  Revision
            '   5     0   2195        0      Win2000
            '   5     1   2600  131072      WinXP
            '   5     2   1280        0      WinServ2003
            '   6     0   6000        0      WinVista
            '   6     1   7600        0      Win7

            Select Case os.Version.Major
                Case 5 'Win2000, WinXP, WinServ2003
                    'sPath = C:\documents and settings\All Users\Application Data\
                    sPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                    ' For example, "C:\documents and settings\All Users\Application Data" is cut
                    ' at its last backslash.
                    sPath = sPath.Substring(0, sPath.LastIndexOf("\")) 'Return  C:\documents and settings\All Users\

                Case 6 'WinVista and Win7
                    sPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
                    sPath = sPath.Substring(0, sPath.LastIndexOf("\")) 'Return C:\Users\Public\

            End Select

            Return sPath
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "getAppPath error: " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Used only by the 2.3 search in setPG5Files.
    ''' </summary>
    Private Function getUserPath() As String
        Try
            Dim sPath As String = ""

            sPath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile)

            Return sPath
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "getUserPath error: " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Looks for a project file in the program file's folder and, if none is there, in its parent,
    ''' and takes the first file GetFiles returns. ProjectDir is only updated when a project file is
    ''' found, so a failed scan keeps the previous value. The FillLibraryList result is ignored, so
    ''' this returns True unless an exception is thrown here.
    ''' </summary>
    Friend Function ScanProjectLibraries(ByVal sProgFile As String) As Boolean
        'Scan *.saia5pj files for list of libraries in current project.
        '
        'sProgFile = STL File fullname
        Try
            Dim sProgDir As String
            Dim sProjFileName() As String
            Dim sProjectFile As String

            sProgDir = Path.GetDirectoryName(sProgFile)
            sProjFileName = Directory.GetFiles(sProgDir, "*.saia5pj")
            sProjectFile = ""
            If sProjFileName.Count = 0 Then
                'search in parent directory
                sProgDir = Path.GetDirectoryName(sProgDir)
                sProjFileName = Directory.GetFiles(sProgDir, "*.saia5pj")
            End If
            ' When no project file is found, the empty name makes FillLibraryList clear the list
            ' and leave UseLibrariesList False.
            If sProjFileName.Count > 0 Then 'Can be 0 for opening any ST file
                sProjectFile = sProjFileName(0)
                Me._ProjectDir = Path.GetDirectoryName(sProjectFile)
            End If

            'FILL LIBRARY LIST
            If Me.FillLibraryList(sProjectFile) Then

            End If
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ScanProjectLibraries error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets the dictionary and the flag on every call, then reads entries Lib0 through Lib(n-1)
    ''' from the LibraryFiles section. It returns True even when the project file does not exist.
    ''' </summary>
    Private Function FillLibraryList(ByVal sProjectFile As String) As Boolean
        'Fill class with libraries found in current project.
        '
        'sProjectFile = Project file (*.saia5pj)
        Try
            Dim iNumberOfLibs As Integer
            Dim i As Integer
            Dim sLibDef As String

            _Libraries = New Dictionary(Of String, PG5Library)
            _UseLibrariesList = False

            If File.Exists(sProjectFile) Then
                ' Val reads the leading number, so a missing or non-numeric value gives 0. A count
                ' of 0 still sets UseLibrariesList to True, with an empty list.
                iNumberOfLibs = CInt(Val(ReadIniFile(sProjectFile, "LibraryFiles", "NumberOfLibs", "0")))

                If iNumberOfLibs >= 0 Then
                    Me._UseLibrariesList = True
                    'Disable CPU selection and select all libraries
                    For i = 0 To iNumberOfLibs - 1
                        sLibDef = ReadIniFile(sProjectFile, "LibraryFiles", "Lib" & i, "")
                        addLibraryFileToList(sLibDef)
                    Next
                Else
                    'Enable CPU selection
                End If

            End If

            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "FillLibraryList error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Needs at least six ';'-separated fields. With the first example, the key is "PASSIV", the
    ''' name "COP", the version "154" and the path has LibsDir substituted. The first definition
    ''' with a given key wins, and later duplicates are dropped silently.
    ''' </summary>
    Private Sub addLibraryFileToList(ByVal sLibDef As String)
        'Add a libraryfile to list/dictionary
        '
        'sLibDef = String with definitions of library like on saia5pj file
        '           e.g.Lib1=<$LibsDir>\Paf\3.1.016\Saialin\Saialin.asm;Passiv;COP;154;Name;/;C0,l0;TM35N
        '               or <$ProjDir>\Cop\1.97.012e1e\Saialin\Saialin.asm;Passiv;COP;154;Name;;C0,l0;TM35N
        Try
            If sLibDef.Length > 0 Then
                Dim aLibDef() As String 'Array of CopLib definitions
                Dim sLibFile As String
                Dim sLibVers As String
                Dim sKey As String
                Dim sPath As String
                Dim sLibProperty As String
                Dim sLibCONFpg5 As String
                Dim sLibName As String

                aLibDef = sLibDef.Split(";"c) 'Max 8 array's
                If aLibDef.Length > 5 Then
                    sLibFile = aLibDef(0)
                    sKey = aLibDef(1).ToUpper
                    sLibName = aLibDef(2)
                    sLibVers = aLibDef(3)
                    sLibProperty = aLibDef(4)
                    sLibCONFpg5 = aLibDef(5)

                    If Not Me.Libraries.ContainsKey(sKey) Then
                        sPath = ""
                        ' Only one placeholder is expanded, with "<$LibsDir>" checked before
                        ' "<$ProjDir>". The match is case-sensitive, so any other text is stored
                        ' as it is.
                        If sLibFile.Contains("<$LibsDir>") Then
                            sPath = sLibFile.Replace("<$LibsDir>", Me.LibsDir)
                        ElseIf sLibFile.Contains("<$ProjDir>") Then
                            sPath = sLibFile.Replace("<$ProjDir>", Me.ProjectDir)
                        Else
                            sPath = sLibFile
                        End If

                        Dim oLibrary As New PG5Library(sKey, sPath, sLibVers, sLibName)
                        Me.Libraries.Add(oLibrary.LibID, oLibrary)
                    End If
                End If
            End If
        Catch ex As Exception
            ' A malformed definition is logged and skipped, and FillLibraryList goes on with the
            ' next entry.
            newLogEvent(LogTypes.EROR, "addLibraryFileToList error: " & ex.Message)

        End Try
    End Sub

End Class
