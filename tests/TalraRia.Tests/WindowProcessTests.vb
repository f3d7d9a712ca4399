Imports TalraRia

''' <summary>
''' TalraRia.exe started as PG5 (or a user) starts it, watched through its log; the window and its
''' message boxes wait for a user, so each run is ended by the test.
''' </summary>
Public Class WindowProcessTests

    ''' <summary>
    ''' The launched process writes its log in the shared data folder, so this is a different file
    ''' from the TempRoot log that the in-process tests read.
    ''' </summary>
    Private ReadOnly m_Log As String = Path.Combine(DataFolder, "TalraRia.log")

    ''' <summary>
    ''' The log keeps growing across runs, so each test notes its length before starting a process
    ''' and searches only the text added after that; a missing file counts as length 0.
    ''' </summary>
    Private Function LogLength() As Integer
        Return If(File.Exists(m_Log), File.ReadAllText(m_Log).Length, 0)
    End Function

    Private Function StartWindow(ByVal sHome As String, ParamArray args As String()) As Process
        Return StartProgram(ProgramPath("002_TalraRia", "TalraRia.exe"), sHome, args)
    End Function

    ''' <summary>
    ''' The window and its message boxes wait for a user, so the test kills the process if it is
    ''' still running, then waits for it to end before disposing it.
    ''' </summary>
    Private Sub EndWindow(ByVal p As Process)
        If Not p.HasExited Then p.Kill()
        p.WaitForExit()
        p.Dispose()
    End Sub

    <Fact>
    Public Sub The_cpt_option_encrypts_a_library_definition()
        Dim sNgcf As String = NewSample()
        ' The definition is copied into TempRoot, so the .ngcc written next to it appears there
        ' and not in the sample's library folder.
        Dim sNgcd As String = Path.Combine(TempRoot, "Mine.ngcd")
        File.Copy(Path.Combine(HomeOf(sNgcf), "SBC", "PG5 V2.3.1xx", "Libs", "App", "BLXDEMO.ngcd"), sNgcd, True)
        WriteSharedSettings(1)
        Dim iLog As Integer = LogLength()
        ' The wait sits inside Try so the window is ended even when the log assertion fails.
        Dim p As Process = StartWindow(HomeOf(sNgcf), "-cpt", sNgcd)
        Try
            Assert.True(WaitForLog(m_Log, "File encryption finished OK", iLog))
        Finally
            EndWindow(p)
        End Try
        Dim bini As New ClassBINI(Path.ChangeExtension(sNgcd, ".ngcc"), True)
        Assert.True(bini.ParseFile())
        Assert.Equal("Demo Library", bini.getValue("BELRAREX_Configurator", "AppName"))
        Assert.Equal("Name,Value %Int2,Mask %h,Code %A,Address %IP", bini.getValue("DataPoint01", "FixDataRow"))
    End Sub

    <Fact>
    Public Sub A_second_launch_hands_its_arguments_to_the_open_window()
        Dim sNgcf As String = NewSample()
        Dim sHome As String = HomeOf(sNgcf)
        Dim sOther As String = Path.Combine(Path.GetDirectoryName(sNgcf), "Other.ngcf")
        File.Copy(sNgcf, sOther)
        WriteSharedSettings(1)
        Dim iLog As Integer = LogLength()
        ' The first window must log the sample's library key before a second launch is made, so
        ' that there is an open window to receive the arguments.
        Dim first As Process = StartWindow(sHome, "PG5=23100", sNgcf)
        Try
            Assert.True(WaitForLog(m_Log, "Library key/type is: BLXDEMO", iLog))
            iLog = LogLength()
            ' The second process is expected to exit on its own within 60 seconds, and the first
            ' window logs its arguments joined by a comma.
            Using second As Process = StartWindow(sHome, "PG5=23100", sOther)
                Assert.True(second.WaitForExit(60000))
            End Using
            Assert.True(WaitForLog(m_Log, "NewArgumentsReceived: PG5=23100," & sOther, iLog))
            Assert.False(File.ReadAllText(m_Log).Substring(iLog).Contains("NewArgumentsReceived invalid argument"))
            ' a program file of another device folder is refused
            iLog = LogLength()
            ' This path lies in TempRoot, outside the sample project's folder.
            Using third As Process = StartWindow(sHome, "PG5=23100", Path.Combine(TempRoot, "Elsewhere.ngcf"))
                Assert.True(third.WaitForExit(60000))
            End Using
            Assert.True(WaitForLog(m_Log, "Missmatch of device folder!", iLog))
        Finally
            EndWindow(first)
        End Try
    End Sub

    <Fact>
    Public Sub A_launch_outside_PG5_is_refused()
        Init()
        WriteSharedSettings(1)
        Dim iLog As Integer = LogLength()
        ' A launch with no arguments must be refused before any check for the Excel version is
        ' logged.
        Dim p As Process = StartWindow(TempRoot)
        Try
            Assert.True(WaitForLog(m_Log, "Launched stand-alone", iLog))
            Assert.False(File.ReadAllText(m_Log).Substring(iLog).Contains("Checking for Excel version"))
        Finally
            EndWindow(p)
        End Try
    End Sub

End Class
