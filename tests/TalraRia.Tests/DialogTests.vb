Imports System.Windows.Forms
Imports TalraRia

''' <summary>The dialogs of the main window and its tabs, shown and answered as a user would.</summary>
Public Class DialogTests

    ''' <summary>
    ''' A library is listed as its name with the key in parentheses. Creating a program from it
    ''' writes a DataFile line named after the program file (Plant.ngcf gives Plant.xlsx) and
    ''' creates that workbook. The new tab then shows the library key BLXDEMO.
    ''' </summary>
    <Fact>
    Public Sub A_new_program_is_made_from_the_chosen_library()
        Dim sNgcf As String = NewSample()
        Dim sNew As String = Path.Combine(Path.GetDirectoryName(sNgcf), "Plant.ngcf")
        Using main As frmMainMDIContainer = NewMainWindow(sNew)
            Using selector As New frmSelectLibrary(main.PG5Vers)
                selector.Show()
                Assert.Equal({"Demo Library (BLXDEMO)"}, selector.lstLibraries.Items.Cast(Of String))
                selector.btnSelect.PerformClick()
                Assert.Equal(DialogResult.OK, selector.DialogResult)
                CallPrivate(main, "CreateNewProgram", selector.SelectedDefinition)
            End Using
            Assert.Contains("DataFile=Plant.xlsx", File.ReadAllText(sNew))
            Assert.True(File.Exists(Path.ChangeExtension(sNew, ".xlsx")))
            CallPrivate(main, "addProgramFileTab", sNew)
            Assert.Equal("Plant.ngcf", main.TabCtrlPrograms.SelectedTab.Text)
            Assert.Equal("BLXDEMO", TabOf(main).txbConfigType.Text)
        End Using
    End Sub

    <Fact>
    Public Sub The_chosen_workbook_is_stored_relative_to_the_program_file()
        Dim sNgcf As String = NewSample()
        Dim sDir As String = Path.GetDirectoryName(sNgcf)
        Dim sParent As String = Path.GetDirectoryName(sDir)
        File.Copy(Path.ChangeExtension(sNgcf, ".xlsx"), Path.Combine(sParent, "Shared.xlsx"))
        Dim def As New ClassDefinition(sNgcf)
        Assert.True(def.readProgramFile())
        ' The dialog opens with the DataFile value exactly as the program file holds it.
        Using dlg As New frmSelectConfigurationFile(def)
            dlg.Show()
            Assert.Equal("Demo.xlsx", dlg.txbConfigurationFile.Text)
            ' bare name beside the program file, ..\name one folder up, else the full path
            Assert.Equal("Demo.xlsx", CallPrivate(dlg, "getConfigFileName", Path.Combine(sDir, "Demo.xlsx")))
            Assert.Equal("..\Shared.xlsx", CallPrivate(dlg, "getConfigFileName", Path.Combine(sParent, "Shared.xlsx")))
            Assert.Equal(Path.Combine(TempRoot, "x.xlsx"), CallPrivate(dlg, "getConfigFileName", Path.Combine(TempRoot, "x.xlsx")))
            ' The workbook one folder up is stored as typed, ConfigurationFileDir resolves to the
            ' parent folder, and the library key is then read from that shared workbook.
            dlg.txbConfigurationFile.Text = "..\Shared.xlsx"
            dlg.btnSelect.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
        End Using
        Assert.Contains("DataFile=..\Shared.xlsx", File.ReadAllText(sNgcf))
        Assert.Equal(sParent, def.ConfigurationFileDir)
        Dim sError As String = ""
        Assert.True(def.getLibraryInfoFromConfigFile(sError))
        Assert.Equal("BLXDEMO", def.LibraryKey)
        ' a path into a subfolder is kept
        Directory.CreateDirectory(Path.Combine(sDir, "Data"))
        File.Copy(Path.ChangeExtension(sNgcf, ".xlsx"), Path.Combine(sDir, "Data", "Sub.xlsx"))
        ' With forward slashes the text reaches the program file unchanged, while the folder
        ' resolves to the Data subfolder.
        Assert.True(def.setConfigurationFile("Data/Sub.xlsx", True))
        Assert.Equal(Path.Combine(sDir, "Data"), def.ConfigurationFileDir)
        Assert.Contains("DataFile=Data/Sub.xlsx", File.ReadAllText(sNgcf))
    End Sub

    ''' <summary>
    ''' ACE OLE DB is the default access type. Cancel leaves the file at AccessType=0 and
    ''' SaveBeforeCompile=0. Only OK stores the three choices, as a fresh ClassSettings reads back.
    ''' </summary>
    <Fact>
    Public Sub Settings_are_stored_on_OK_and_kept_on_Cancel()
        Init()
        ' With no settings file, readFromFile still succeeds and starts from defaults.
        File.Delete(SettingsFile)
        Assert.True(GlobalSettings.readFromFile())
        Using dlg As New frmSettings(GlobalSettings)
            dlg.Show()
            Assert.True(dlg.rbnACEOLEDB.Checked)
            dlg.rbnExcelApp.Checked = True
            dlg.chkSaveBeforeCompile.Checked = True
            dlg.btnCancel.PerformClick()
        End Using
        Assert.Contains("AccessType=0", File.ReadAllText(SettingsFile))
        Assert.Contains("SaveBeforeCompile=0", File.ReadAllText(SettingsFile))
        Using dlg As New frmSettings(GlobalSettings)
            dlg.Show()
            dlg.rbnExcelApp.Checked = True
            dlg.chkSaveBeforeCompile.Checked = True
            dlg.chkCloseAfterSuccess.Checked = True
            dlg.btnOK.PerformClick()
        End Using
        Dim stored As New ClassSettings
        Assert.True(stored.readFromFile())
        Assert.Equal(AccessTypes.ExcelApp, stored.Excel_AccessType)
        Assert.True(stored.Excel_SaveBeforeCompile)
        Assert.True(stored.FrmCompile_CloseAfterSuccess)
        ' the versions probed at start are stored beside them
        Using main As New frmMainMDIContainer()
            ' Assigned after the window is built and before the probes, so the probes work on the
            ' instance read back above.
            GlobalSettings = stored
            CallPrivate(main, "checkExcel")
            CallPrivate(main, "checkOLEDB")
        End Using
        ' The probe results end up in the settings file; this run expects Excel version 16 and ACE
        ' OLE DB version 0.
        Assert.Contains("FoundExcelAutoVersion=16", File.ReadAllText(SettingsFile))
        Assert.Contains("FoundACEOLEDBVersion=0", File.ReadAllText(SettingsFile))
        UseExcelApp()
    End Sub

    <Fact>
    Public Sub About_shows_name_and_version()
        Init()
        Using dlg As New frmAbout
            dlg.Show()
            Assert.Equal("TalraRia", dlg.lblName.Text)
            Assert.Equal("Version 3.0.000", dlg.lblVersion.Text)
        End Using
    End Sub

End Class
