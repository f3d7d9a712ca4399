Imports System.Reflection
Imports System.Windows.Forms
Imports TalraRia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the programs set up at start, made for the tests: the log, the settings (access type
''' Excel application, the one that can run here), a sample installation and project laid out by
''' the PG5 stand-in, and the built programs run as processes the way PG5 starts them.
''' </summary>
Friend Module TestEnvironment

    Friend ReadOnly TempRoot As String = Path.Combine(Path.GetTempPath(), "TalraRia.Tests." & Process.GetCurrentProcess().Id)
    ''' <summary>The data folder both programs share (CommonApplicationData is /usr/share here).</summary>
    Friend ReadOnly DataFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Belrarex", "TalraRia")

    Private m_Ready As Boolean

    Friend Sub Init()
        ' the stand-in logs through the same module, so the log is set again after each layout
        setLogFile(Path.Combine(TempRoot, "TalraRia.log"), Path.Combine(TempRoot, "TalraRia.bac"))
        If m_Ready Then Return
        Directory.CreateDirectory(TempRoot)
        sDisplayName = "TalraRia"
        sDisplayVersion = "3.0.000"
        iDisplayVersion = 3000000
        SettingsFile = Path.Combine(TempRoot, "Settings.ini")
        UseExcelApp()
        m_Ready = True
    End Sub

    ''' <summary>GlobalSettings as the programs hold them after reading AccessType=1.</summary>
    Friend Sub UseExcelApp()
        GlobalSettings = New ClassSettings With {.Excel_AccessType = AccessTypes.ExcelApp}
    End Sub

    Friend Function LogText() As String
        Return File.ReadAllText(Path.Combine(TempRoot, "TalraRia.log"))
    End Function

    ''' <summary>A new home with the stand-in's installation and sample project; returns the sample .ngcf.</summary>
    Friend Function NewSample() As String
        Init()
        Dim sHome As String = Path.Combine(TempRoot, "home" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Dim sProject As String = PG5StandIn.PG5StandIn.Layout(sHome)
        Init()
        Return Path.Combine(sProject, "Demo.ngcf")
    End Function

    Friend Function HomeOf(ByVal sProgramFile As String) As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(sProgramFile), "..", "..", ".."))
    End Function

    ''' <summary>
    ''' The PG5 2.3 installation of the sample's home, found as setPG5Files finds it under the user
    ''' profile, and the project's libraries scanned.
    ''' </summary>
    Friend Function PG5Of(ByVal sProgramFile As String) As PG5Version
        Dim pg5 As New PG5Version(23100)
        Dim bFound As Boolean = CBool(CallPrivate(pg5, "findGlobalIni", Path.Combine(HomeOf(sProgramFile), "SBC", "PG5 V2.3.1xx")))
        Assert.True(bFound)
        pg5.ScanProjectLibraries(sProgramFile)
        Return pg5
    End Function

    Friend Function CallPrivate(ByVal target As Object, ByVal sName As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Friend Sub SetPrivate(ByVal target As Object, ByVal sName As String, ByVal value As Object)
        target.GetType().GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' The main window shown as a PG5 launch leaves it before its first tab: PG5 version found and
    ''' the passed program file kept, its start-up (which reads this process's command line) left
    ''' out. Its tabs are added by its own addProgramFileTab.
    ''' </summary>
    Friend Function NewMainWindow(ByVal sProgramFile As String) As frmMainMDIContainer
        Dim main As New frmMainMDIContainer()
        Dim startUp As MethodInfo = GetType(frmMainMDIContainer).GetMethod("frmMDIContainer_Load", BindingFlags.NonPublic Or BindingFlags.Instance)
        GetType(Form).GetEvent("Load").RemoveEventHandler(main, [Delegate].CreateDelegate(GetType(EventHandler), main, startUp))
        UseExcelApp()
        SetPrivate(main, "_PG5Vers", PG5Of(sProgramFile))
        SetPrivate(main, "sPassedFile", sProgramFile)
        main.Show()
        Return main
    End Function

    Friend Function TabOf(ByVal main As frmMainMDIContainer) As frmProgram
        Return main.TabCtrlPrograms.SelectedTab.Controls.OfType(Of frmProgram).First
    End Function

#Region "Programs run as processes"
    Friend Function ProgramPath(ByVal sProject As String, ByVal sExe As String) As String
        Dim dir As New DirectoryInfo(Path.GetDirectoryName(New Uri(GetType(TestEnvironment).Assembly.CodeBase).LocalPath))
        Dim sConfig As String = dir.Parent.Name
        While Not Directory.Exists(Path.Combine(dir.FullName, "001_NGComp3"))
            dir = dir.Parent
        End While
        Return Path.Combine(dir.FullName, sProject, "src", "bin", sConfig, "net48", sExe)
    End Function

    ''' <summary>Writes the shared Settings.ini with the given access type (1 Excel application, 0 OLE DB).</summary>
    Friend Sub WriteSharedSettings(ByVal iAccessType As Integer)
        Directory.CreateDirectory(DataFolder)
        File.WriteAllLines(Path.Combine(DataFolder, "Settings.ini"), {"[Excel]", "AccessType=" & iAccessType})
    End Sub

    Friend Function StartProgram(ByVal sExe As String, ByVal sHome As String, ParamArray args As String()) As Process
        Dim psi As New ProcessStartInfo("mono", """" & sExe & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.EnvironmentVariables("HOME") = sHome
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(psi)
    End Function

    ''' <summary>Runs NGComp3 as PG5 would and returns its exit code (the low byte that Unix keeps, as signed).</summary>
    Friend Function RunNGComp3(ByVal sHome As String, ParamArray args As String()) As Integer
        Using p As Process = StartProgram(ProgramPath("001_NGComp3", "NGComp3.exe"), sHome, args)
            p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(120000))
            Return If(p.ExitCode > 127, p.ExitCode - 256, p.ExitCode)
        End Using
    End Function

    ''' <summary>Waits until the program's log holds the text (the window itself waits for the user).</summary>
    Friend Function WaitForLog(ByVal sLog As String, ByVal sText As String, ByVal iFromLength As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While sw.ElapsedMilliseconds < 60000
            Dim sNow As String = If(File.Exists(sLog), File.ReadAllText(sLog), "")
            If sNow.Length > iFromLength AndAlso sNow.Substring(iFromLength).Contains(sText) Then Return True
            Threading.Thread.Sleep(250)
        End While
        Return False
    End Function
#End Region

End Module
