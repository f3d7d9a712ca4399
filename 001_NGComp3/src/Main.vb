''' <summary>
''' Exit codes: -1 setup, -8 no spreadsheet access, -2 stand-alone, -3 to -5 program file, -6
''' configuration, -7 library info, -101 an unexpected error; otherwise the compiler's result.
''' </summary>
Module Main
    ''' <summary>
    ''' Set to True by setFiles when any command-line argument starts with "PG5=" (any letter case);
    ''' if it stays False, RunApplication exits with -2.
    ''' </summary>
    Dim _PG5AddOn As Boolean
    ''' <summary>
    ''' Built in setFiles from the five digits after "PG5=", or from 0 when no argument matches that
    ''' pattern.
    ''' </summary>
    Dim _PG5Vers As PG5Version

    Dim _Definition As ClassDefinition
    Dim _Compiler As ClassCompiler

    ''' <summary>
    ''' Path of the last command-line argument ending in ".ngcf" (any letter case); empty when there
    ''' is none.
    ''' </summary>
    Friend Property ProgramFile As String

    Public Sub Main()
        RunApplication()
    End Sub

    <STAThread()>
    Public Sub RunApplication()
        ' Any exception that is not handled inside ends the process with
        ' ResultCodes.CatchErrorLoad, which is -101.
        Try
            Dim iRes As ResultCodes = ResultCodes.Undefined

            GlobalSettings = New ClassSettings

            ProgramFile = ""

            ' setFiles must run before any newLogEvent call, because newLogEvent waits on the
            ' semaphore that only setLogFile creates; that is why this failure goes to the
            ' console.
            If setFiles() = False Then
                Console.WriteLine("Unable to setup basic environment")
                Environment.Exit(-1)
            End If

            ' Here really start it all
            newLogEvent(LogTypes.SYST, "****************")
            newLogEvent(LogTypes.SYST, "Starting " & sDisplayName & " version " & sDisplayVersion)

            ' A failed settings read is logged but not fatal; the run goes on with whatever values
            ' GlobalSettings already holds.
            If GlobalSettings.readFromFile() = True Then
                newLogEvent(LogTypes.SYST, "Application settings OK")
            Else
                newLogEvent(LogTypes.EROR, "Failed to read application settings")
            End If

            ' get access to excel
            Dim iExcel As Integer = 0
            Try
                Select Case GlobalSettings.Excel_AccessType
                Case AccessTypes.ExcelApp
                    iExcel = ClassExcelAutomation.testExcelApplication()
                Case AccessTypes.ACE_OLEDB
                    iExcel = ClassOLEDBInterface.testOLEDBVersion()
                End Select
            Catch ex As Exception
                newLogEvent(LogTypes.EROR, "Failed to get ExcelApp / ACE_OLECB version:  " & ex.Message)
            End Try

            ' Any reported version of 12 or higher passes; for example 11, or the default 0,
            ' closes the application.
            If iExcel >= 12 Then
                newLogEvent(LogTypes.SYST, "Found " & GlobalSettings.Excel_AccessType.ToString & " version is: " & iExcel)
            Else
                newLogEvent(LogTypes.EROR, "Closing application because Excel file cannot be accessed. (You might want to change the Excel access type in Settings")
                Environment.Exit(-8)
            End If

            ' now check whether we started as a standalone, or as a PG5 add-on
            If _PG5AddOn = True Then
                ' An empty Version is logged as an error but does not stop the run.
                If _PG5Vers.Version.Length > 0 Then
                    newLogEvent(LogTypes.SYST, "Launched as PG5 Add-on from PG5 version '" & _PG5Vers.Version & "' for user '" & _PG5Vers.UserName & "'")
                Else
                    newLogEvent(LogTypes.EROR, "Launched as PG5 Add-on but PG5 executable could not be found for PG5 version '" & _PG5Vers.IntVers & "'")
                End If

                newLogEvent(LogTypes.INFO, "Scanning for Library definition files")

                ' The scan is given ProgramFile before its existence is checked below; the Boolean
                ' result does not change the flow, and the message that follows depends only on
                ' UseLibrariesList.
                If _PG5Vers.ScanProjectLibraries(ProgramFile) Then
                End If

                If _PG5Vers.UseLibrariesList Then
                    newLogEvent(LogTypes.INFO, "Found " & _PG5Vers.Libraries.Count & " Library definition files specified in saia5pj file")
                Else
                    newLogEvent(LogTypes.INFO, "Using default libraries from PG5 installation")
                End If


            Else
                newLogEvent(LogTypes.SYST, "Launched stand-alone")

                ' close
                Console.WriteLine("This application cannot be run as stand-alone application.")
                Console.WriteLine("Please open PG5 and add a new file of type 'NG-Configuration' to your PG5 project")
                newLogEvent(LogTypes.SYST, "Closing application. Good bye")
                Environment.Exit(-2)
            End If

            ' check whether passed project file exists and can be read
            If IO.File.Exists(ProgramFile) = False Then
                newLogEvent(LogTypes.WARN, "Passed program file '" & ProgramFile & "' does not exist")
                Environment.Exit(-3)
            End If

            If ProgramFile.Length > 0 Then
                If IO.File.Exists(ProgramFile) Then
                    newLogEvent(LogTypes.SYST, "Passed program file '" & ProgramFile & "'")

                    ' Reading the program file and then its library info must both succeed, in
                    ' that order; the failures exit with -6 and -7.
                    _Definition = New ClassDefinition(ProgramFile)
                    If _Definition.readProgramFile() Then
                        ' file has been read. Now open excel file and check if everything's there...

                        Dim sErr As String = ""

                        newLogEvent(LogTypes.INFO, "Successfully read configuration file")
                        ' should read library info
                        If _Definition.getLibraryInfoFromConfigFile(sErr) Then
                            newLogEvent(LogTypes.INFO, "Successfully read library info from configuration file")
                        Else
                            newLogEvent(LogTypes.EROR, "Error reading library info from configuration file")
                            Environment.Exit(-7)
                        End If

                    Else
                        newLogEvent(LogTypes.EROR, "Error reading configuration file")
                        Environment.Exit(-6)
                    End If


                Else
                    newLogEvent(LogTypes.EROR, "Passed program file '" & ProgramFile & "' does not exist")
                    Environment.Exit(-5)
                End If
            Else
                newLogEvent(LogTypes.EROR, "Passed program file '" & ProgramFile & "' does not exist")
                Environment.Exit(-4)
            End If

            ' now set up some classes
            _Compiler = New ClassCompiler(_Definition, _PG5Vers)
            iRes = _Compiler.Execute()

            Environment.Exit(iRes)
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "RunApplication error: " & ex.Message)
            Environment.Exit(ResultCodes.CatchErrorLoad)
        End Try
    End Sub

    ''' <summary>
    ''' sets the basic directories and file names
    ''' </summary>
    Private Function setFiles() As Boolean
        ' Any exception here returns False, and RunApplication then exits with -1.
        Try
            Dim assemblyInfo As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
            Dim versInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(assemblyInfo.Location)
            Dim strResults() As String
            ' The first space-separated word of the assembly's company name becomes a folder name
            ' under the common application data folder.
            strResults = Split(versInfo.CompanyName)

            Dim sTemp As String
            sTemp = My.Application.Info.AssemblyName
            sDisplayName = sTemp
            ' Packs the version into one integer, for example 3.2.15 gives 3*1000000 + 2*1000 + 15
            ' = 3002015; this stays unambiguous only while Minor and Build stay below 1000.
            iDisplayVersion = My.Application.Info.Version.Major * 1000000 + _
            My.Application.Info.Version.Minor * 1000 + _
            My.Application.Info.Version.Build
            If My.Application.Info.Version.Revision = 0 Then
                sDisplayVersion = String.Format("{0}.{1}.{2:000}", My.Application.Info.Version.Major, _
                My.Application.Info.Version.Minor, My.Application.Info.Version.Build)
            Else
                sDisplayVersion = String.Format("{0}.{1}.{2:000}.{3}", _
                My.Application.Info.Version.Major, My.Application.Info.Version.Minor, _
                My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
            End If

            ' set logfile location
            Dim sLogFolder = System.Environment.GetFolderPath( _
                Environment.SpecialFolder.CommonApplicationData)

            '  "c:/ProgramData"

            sLogFolder = IO.Path.Combine(sLogFolder, strResults(0))
            ' The log file, its backup and Settings.ini all live in this folder, which is created
            ' when missing.
            sLogFolder = IO.Path.Combine(sLogFolder, "TalraRia")

            If IO.Directory.Exists(sLogFolder) = False Then
                IO.Directory.CreateDirectory(sLogFolder)
            End If

            ' set log file
            modLogFile.setLogFile(IO.Path.Combine(sLogFolder, sDisplayName & ".log"), IO.Path.Combine(sLogFolder, sTemp & ".bac"))
            ' set the settings file
            SettingsFile = IO.Path.Combine(sLogFolder, "Settings.ini")

            ' Arguments can come in any order; of several ".ngcf" arguments the last wins, and
            ' unknown ones are ignored.
            ProgramFile = ""

            Dim iPG5Version As Integer = 0
            For Each sArg As String In My.Application.CommandLineArgs

                If sArg.EndsWith(".ngcf", StringComparison.OrdinalIgnoreCase) Then
                    ' project file
                    ProgramFile = sArg
                ElseIf sArg.StartsWith("PG5=", StringComparison.OrdinalIgnoreCase) Then
                    Dim m As System.Text.RegularExpressions.Match

                    ' The pattern is case-sensitive and only anchors the start, so "PG5=20100x"
                    ' yields 20100, while "pg5=20100" or "PG5=2.1" marks an add-on launch but
                    ' leaves the version at 0.
                    m = System.Text.RegularExpressions.Regex.Match(sArg, "^PG5=[0-9][0-9][0-9][0-9][0-9]")
                    If m.Success Then
                        iPG5Version = Val(sArg.Substring(4, 5))
                    End If

                    _PG5AddOn = True
                Else
                    ' unknown incoming info
                End If
            Next


            ' Created after the loop, so it takes the last matching version; setPG5Files runs
            ' here, before RunApplication reads Version.
            _PG5Vers = New PG5Version(iPG5Version)
            _PG5Vers.setPG5Files()

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ' this is a a trial function to check if mutex is still there
    ' (only one instance may run at the very same time...)
    Private Function CheckMutex() As Boolean

        ' WaitOne with a zero timeout does not block, so the function returns True when another
        ' holder already owns the mutex named "NGComp3".
        Dim appSingleton As New System.Threading.Mutex(False, _
              "NGComp3")
        Dim IsAppRunning As Boolean = Not appSingleton.WaitOne(0, False)

        Return IsAppRunning

    End Function


End Module
