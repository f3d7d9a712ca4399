Imports TalraRia

''' <summary>The files the jobs read and write: INI program and settings files, the encrypted library definition, the PG5 installation and project.</summary>
Public Class FileFormatTests

    ''' <summary>
    ''' A missing settings file is created with defaults under a ";; ---" comment header. Written
    ''' values read back, unset ones such as SaveBeforeCompile stay False, and the header survives
    ''' both writes.
    ''' </summary>
    <Fact>
    Public Sub Settings_are_created_with_defaults_and_read_back()
        Init()
        File.Delete(SettingsFile)
        Dim settings As New ClassSettings
        Assert.True(settings.readFromFile())
        Assert.StartsWith(";; ---", File.ReadAllLines(SettingsFile)(0))
        settings.Excel_AccessType = AccessTypes.ExcelApp
        settings.FrmCompile_CloseAfterSuccess = True
        settings.FoundExcelAutoVersion = 16
        Assert.True(settings.writeToFile())
        settings.writeExcelVers()
        Dim stored As New ClassSettings
        Assert.True(stored.readFromFile())
        Assert.Equal(AccessTypes.ExcelApp, stored.Excel_AccessType)
        Assert.True(stored.FrmCompile_CloseAfterSuccess)
        Assert.False(stored.Excel_SaveBeforeCompile)
        Assert.Equal(16, stored.FoundExcelAutoVersion)
        Assert.StartsWith(";; ---", File.ReadAllLines(SettingsFile)(0))
        File.Delete(SettingsFile)
        ' Once the file is deleted, writeToFile reports failure instead of making a new one.
        Assert.False(stored.writeToFile())
    End Sub

    ''' <summary>
    ''' Class codes are single characters, "&amp;" among them. A CLN written as " 4 " comes back
    ''' trimmed to "4". Enabled flags, descriptions, the sort column and direction, and the library
    ''' key all survive a write and a read.
    ''' </summary>
    <Fact>
    Public Sub Program_file_groups_descriptions_and_view_round_trip()
        Dim sNgcf As String = NewSample()
        Dim def As New ClassDefinition(sNgcf)
        Assert.True(def.readProgramFile())
        Assert.Equal("Demo.xlsx", def.ConfigurationFile)
        Assert.Equal("Demo.ngcs", def.OutputFile)
        Assert.True(def.CLSList("A").Enabled)
        Assert.Equal("1..10", def.CLSList("A").CLN)
        Assert.Equal("Spare points", def.CLSList("B").Description)
        Assert.False(def.CLSList("C").Enabled)
        def.CLSList("B").Enabled = False
        def.CLSList("&").Enabled = True
        def.CLSList("&").CLN = " 4 "
        def.CLSList("&").Description = "Last"
        def.CLSOrderColIdx = 2
        def.CLSOrderBy = 1
        def.LibraryKey = "BLXDEMO"
        Assert.True(def.writeConfigFile())

        Dim back As New ClassDefinition(sNgcf)
        Assert.True(back.readProgramFile())
        Assert.False(back.CLSList("B").Enabled)
        Assert.True(back.CLSList("&").Enabled)
        Assert.Equal("4", back.CLSList("&").CLN)
        Assert.Equal("Last", back.CLSList("&").Description)
        Assert.Equal(2, back.CLSOrderColIdx)
        Assert.Equal(1, back.CLSOrderBy)
        Assert.Equal("BLXDEMO", back.LibraryKey)
        Assert.Equal("Demo.xlsx", back.ConfigurationFile)
        ' Lines whose key is one character are counted and halved; the test expects two such lines
        ' per code, 80 for the 40 codes the grid shows.
        Assert.Equal(40, File.ReadAllLines(sNgcf).Count(Function(l) l.Contains("=") AndAlso Not l.StartsWith("Version") AndAlso l.Split("="c)(0).Length = 1) \ 2)
    End Sub

    ''' <summary>
    ''' encryptFile turns a .ngcd into a .ngcc beside it whose text no longer shows the values.
    ''' ParseFile reads it back with sections and keys matched regardless of case, and gives "" for
    ''' a missing key.
    ''' </summary>
    <Fact>
    Public Sub Library_definition_encryption_round_trip_and_refusals()
        Init()
        Dim sNgcd As String = Path.Combine(TempRoot, "Round.ngcd")
        File.WriteAllLines(sNgcd, {"; comment", "[Section]", "Key=Value with spaces, commas % and \RAM", "Long=first", " second", "[Other]", "Key=2"})
        Dim sMessage As String = ""
        ' The second argument is False for the plain .ngcd and True for the encrypted file parsed
        ' below.
        Assert.True(New ClassBINI(sNgcd, False).encryptFile(sMessage))
        Dim sNgcc As String = Path.ChangeExtension(sNgcd, ".ngcc")
        Assert.DoesNotContain("Value", File.ReadAllText(sNgcc))
        Dim bini As New ClassBINI(sNgcc, True)
        Assert.True(bini.ParseFile())
        Assert.Equal("Value with spaces, commas % and \RAM", bini.getValue("section", "KEY"))
        ' A line starting with a space continues the previous value and the space is dropped, so
        ' "first" and " second" give "firstsecond".
        Assert.Equal("firstsecond", bini.getValue("Section", "Long"))
        Assert.Equal("2", bini.getValue("Other", "Key"))
        Assert.Equal("", bini.getValue("Other", "Missing"))

        ' Refusals return False with a message for a file already encrypted and for a source whose
        ' extension is not .ngcd. A file that does not exist is refused by an exception at
        ' construction.
        Assert.False(bini.encryptFile(sMessage))
        Assert.Contains("already encrypted", sMessage)
        Dim sTxt As String = Path.Combine(TempRoot, "Round.txt")
        File.Copy(sNgcd, sTxt, True)
        Assert.False(New ClassBINI(sTxt, False).encryptFile(sMessage))
        Assert.Contains("wrong extension", sMessage)
        Assert.Throws(Of ArgumentException)(Function() New ClassBINI(Path.Combine(TempRoot, "None.ngcd"), False))
    End Sub

    ''' <summary>
    ''' The installation folder "PG5 V2.3.1xx" yields a Libs folder and a local folder V2.3.100
    ''' inside it. The project Demo lists BLXDEMO, whose library file lies under Libs\App.
    ''' </summary>
    <Fact>
    Public Sub PG5_installation_and_project_libraries_are_found()
        Dim sNgcf As String = NewSample()
        Dim sPG5 As String = Path.Combine(HomeOf(sNgcf), "SBC", "PG5 V2.3.1xx")
        Dim pg5 As PG5Version = PG5Of(sNgcf)
        Assert.Equal(Path.Combine(sPG5, "Libs"), pg5.LibsDir)
        Assert.Equal(Path.Combine(sPG5, "V2.3.100"), pg5.LocalDir)
        Assert.Equal(Environment.UserName, pg5.UserName)
        Assert.Equal("Demo", pg5.ProjectName)
        Assert.True(pg5.UseLibrariesList)
        Assert.Equal(Path.Combine(sPG5, "Libs") & "\App\lib_config.sli", pg5.Libraries("BLXDEMO").SaialinPath)

        Dim def As New ClassDefinition(sNgcf) With {.LibraryKey = "BLXDEMO"}
        Assert.True(def.SearchNGCCFile(pg5))
        Assert.Equal("Demo Library", def.DefinitionFile.AppName)
        Dim points As ClassNGConfigSourceSheet = def.DefinitionFile.Configuration.Sheets(1)
        ' The library's points sheet holds five data rows whose forms are the ones the parameter
        ' format tests cover.
        Assert.Equal({"Name", "Value", "Mask", "Code", "Address"}, points.DataRow.Values.Select(Function(d) d.Name))
        Assert.Equal({"", "Int2", "h", "A", "IP"}, points.DataRow.Values.Select(Function(d) d.Form))
        ' VariDataRow(1) allows at most three values.
        Assert.Equal(3, points.VariDataRow(1).nmax)
        Assert.Equal("BLX_Point", points.MacroName)
        Assert.Equal(1, points.Required)
        Assert.Equal({"BLX_Start"}, def.DefinitionFile.Configuration.StartMacros)

        ' a key whose library is not listed is not found; without a project file the installation's App folder is searched
        Assert.False(New ClassDefinition(sNgcf) With {.LibraryKey = "NOLIB"}.SearchNGCCFile(pg5))
        File.Delete(Path.Combine(HomeOf(sNgcf), "PG5Projects", "Demo", "Demo.saia5pj"))
        Assert.True(pg5.ScanProjectLibraries(sNgcf))
        Assert.False(pg5.UseLibrariesList)
        Assert.True(New ClassDefinition(sNgcf) With {.LibraryKey = "BLXDEMO"}.SearchNGCCFile(pg5))

        ' an installation folder whose name lacks the 'V' is found too
        Dim sNoV As String = Path.Combine(HomeOf(sNgcf), "SBC", "PG5 2.3.1xx")
        Directory.Move(sPG5, sNoV)
        Dim sIni As String = Path.Combine(sNoV, "V2.3.100", "PG5Global.ini")
        ' The moved PG5Global.ini still names the old folder, so its paths are rewritten before
        ' NGComp3 runs. Exit code 0 then shows the renamed installation was found.
        File.WriteAllText(sIni, File.ReadAllText(sIni).Replace(sPG5, sNoV))
        WriteSharedSettings(1)
        Assert.Equal(0, RunNGComp3(HomeOf(sNgcf), "PG5=23100", sNgcf))
    End Sub

End Class
