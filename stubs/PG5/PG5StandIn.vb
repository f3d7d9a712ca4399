' Stand-in for PG5, the host program that installs the libraries and launches the add-on: it lays
' out a PG5 2.3 installation with one sample library and one sample project under a home folder,
' then starts TalraRia or NGComp3 with "PG5=23100 <project>\<name>.ngcf" the way PG5 does.
' Usage: PG5StandIn <home> [<TalraRia.exe or NGComp3.exe> [<name>.ngcf]]
Imports ClosedXML.Excel
Imports TalraRia

Public Module PG5StandIn

    Public Const LibraryKey As String = "BLXDEMO"
    Public Const PG5Argument As String = "PG5=23100"

    ''' <summary>The sample library definition, read by ClassDefinition.ReadNGCCFile once encrypted.</summary>
    Private ReadOnly LibraryDefinition As String() = {
        ";; Sample library definition of the PG5 stand-in",
        "[BELRAREX_Configurator]",
        "AppName=Demo Library",
        "NGCVersion=1.0",
        "HelpFile=" & LibraryKey & ".chm",
        "[SourceFile]",
        "Versions=1,1",
        "DataFileName=" & LibraryKey & ".xlsx",
        "DataSheet=2",
        "IncludeFile=" & LibraryKey & ".inc",
        "Template=" & LibraryKey & ".ngctx",
        "[DataGeneral]",
        "StartMacro=BLX_Start",
        "EndMacro=BLX_End",
        "[DataPoint01]",
        "DataTableName=Points",
        "Orientation=0",
        "MaxLines=100,500",
        "FixDataRow=Name,Value %Int2,Mask %h,Code %A,Address %IP",
        "VariableDataRow=Limit#LimitRange %Int",
        "LimitRange=0,3,1,3",
        "MacroName=BLX_Point",
        "MacroVersion=1",
        "BeforeMacro=;; points begin",
        "AfterMacro=;; points end",
        "Required=1",
        "[DataPoint02]",
        "DataTableName=Options",
        "Orientation=0",
        "FixDataRow=Option",
        "MacroName=BLX_Option",
        "MacroVersion=1",
        "Required=0"}

    Public Function Main(ByVal args As String()) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Usage: PG5StandIn <home> [<TalraRia.exe or NGComp3.exe> [<name>.ngcf]]")
            Return 2
        End If
        Dim sHome As String = Path.GetFullPath(args(0))
        Dim sProject As String = Layout(sHome)
        If args.Length < 2 Then
            Console.WriteLine(sProject)
            Return 0
        End If
        Return Launch(sHome, args(1), Path.Combine(sProject, If(args.Length > 2, args(2), "Demo.ngcf")))
    End Function

    ''' <summary>
    ''' Writes the installation and the library under sHome (always anew) and the sample project
    ''' (only the files that are missing); returns the folder of the sample program file.
    ''' </summary>
    Public Function Layout(ByVal sHome As String) As String
        Dim sPG5 As String = Path.Combine(sHome, "SBC", "PG5 V2.3.1xx")
        Dim sLocal As String = Path.Combine(sPG5, "V2.3.100")
        Dim sLibs As String = Path.Combine(sPG5, "Libs")
        Dim sApp As String = Path.Combine(sLibs, "App")
        For Each sDir As String In {sLocal, sApp, Path.Combine(sPG5, "Apps")}
            Directory.CreateDirectory(sDir)
        Next
        File.WriteAllLines(Path.Combine(sLocal, "PG5Global.ini"), {"[Global]", "AppsDir=" & Path.Combine(sPG5, "Apps"), "LibsDir=" & sLibs, "LocalDir=" & sLocal})
        File.WriteAllLines(Path.Combine(sLocal, "User.key"), {"[User]", "UserName=" & Environment.UserName})

        ' the library: its definition made into .ngcc by the program's own encryption
        Dim sNgcd As String = Path.Combine(sApp, LibraryKey & ".ngcd")
        File.WriteAllLines(sNgcd, LibraryDefinition)
        setLogFile(Path.Combine(sHome, "PG5StandIn.log"), Path.Combine(sHome, "PG5StandIn.bac"))
        Dim sMessage As String = ""
        If Not New ClassBINI(sNgcd, False).encryptFile(sMessage) Then Throw New IOException(sMessage)
        File.WriteAllLines(Path.Combine(sApp, "lib_config.sli"), {"[Files]", "Count=1", "File0=" & LibraryKey & ".ngcc"})
        WriteWorkbook(Path.Combine(sApp, LibraryKey & ".ngctx"), False)

        ' the project: library list, program file and configuration workbook
        Dim sProject As String = Path.Combine(sHome, "PG5Projects", "Demo")
        Dim sDevice As String = Path.Combine(sProject, "Device1")
        Directory.CreateDirectory(sDevice)
        writeIfMissing(Path.Combine(sProject, "Demo.saia5pj"), {"[LibraryFiles]", "NumberOfLibs=1",
                       "Lib0=<$LibsDir>\App\lib_config.sli;" & LibraryKey & ";Demo Library;1.0.000;Passiv;/"})
        writeIfMissing(Path.Combine(sDevice, "Demo.ngcf"), {"[NGCONFIG]", "Version=3.0.000", "DataFile=Demo.xlsx",
                       "[GROUPS]", "A=1/1..10", "B=1", "C=0", "[DESCRIPTIONS]", "A=Main points", "B=Spare points"})
        If Not File.Exists(Path.Combine(sDevice, "Demo.xlsx")) Then WriteWorkbook(Path.Combine(sDevice, "Demo.xlsx"), True)
        Return sDevice
    End Function

    ''' <summary>
    ''' The configuration workbook of the library: NGC-Global and the two data sheets, with the
    ''' sample lines or (for the template) none.
    ''' </summary>
    Public Sub WriteWorkbook(ByVal sFile As String, ByVal bSampleLines As Boolean)
        Using wb As New XLWorkbook
            Dim wsGlobal As IXLWorksheet = wb.Worksheets.Add("NGC-Global")
            fillRows(wsGlobal, {New Object() {"FileName", LibraryKey}, New Object() {"AppName", "Demo Library"}, New Object() {"UserInfo", "Sample of the PG5 stand-in"}})
            Dim points As New List(Of Object()) From {New Object() {"CLC", "CLN", "CLF", "Name", "Value", "Mask", "Code", "Address", "Limit 1", "Limit 2"}}
            Dim options As New List(Of Object()) From {New Object() {"CLC", "Option"}}
            If bSampleLines Then
                points.Add(New Object() {"A", 1, "", "P1", 12.5, "FF", "ABCDE", "192.168.1.10", 5, 6})
                points.Add(New Object() {"B", "", "", "P2", 3, "1A", "XY", "10.0.0.1", 7, ""})
                points.Add(New Object() {"A", 12, "", "P3", 1, "0", "Z", "", "", ""})
                points.Add(New Object() {"C", 3, "", "P4", 1, "0", "Z", "", "", ""})
                points.Add(New Object() {""})
                options.Add(New Object() {"*", "Fast"})
            End If
            points.Add(New Object() {"*End*"})
            options.Add(New Object() {"*End*"})
            fillRows(wb.Worksheets.Add("Points"), points)
            fillRows(wb.Worksheets.Add("Options"), options)
            Using fs As New FileStream(sFile, FileMode.Create)
                wb.SaveAs(fs)
            End Using
        End Using
    End Sub

    ''' <summary>Starts the program as PG5 does and returns its exit code.</summary>
    Public Function Launch(ByVal sHome As String, ByVal sProgram As String, ByVal sProgramFile As String) As Integer
        Dim psi As New ProcessStartInfo("mono", """" & Path.GetFullPath(sProgram) & """ " & PG5Argument & " """ & sProgramFile & """")
        psi.UseShellExecute = False
        psi.EnvironmentVariables("HOME") = sHome
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    Private Sub fillRows(ByVal ws As IXLWorksheet, ByVal rows As IEnumerable(Of Object()))
        Dim r As Integer = 1
        For Each row As Object() In rows
            For c As Integer = 0 To row.Length - 1
                If Not (TypeOf row(c) Is String AndAlso CStr(row(c)).Length = 0) Then ws.Cell(r, c + 1).Value = XLCellValue.FromObject(row(c))
            Next
            r += 1
        Next
    End Sub

    Private Sub writeIfMissing(ByVal sFile As String, ByVal lines As String())
        If Not File.Exists(sFile) Then File.WriteAllLines(sFile, lines)
    End Sub

End Module
