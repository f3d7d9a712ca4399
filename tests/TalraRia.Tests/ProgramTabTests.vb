Imports System.Windows.Forms
Imports TalraRia

''' <summary>The main window with its program tabs, as a PG5 launch opens them.</summary>
Public Class ProgramTabTests

    ''' <summary>
    ''' The grid holds one row per class code, 40 in all, starting at A. txbSelectedCLC counts the
    ''' enabled codes, two in the sample, and compiling is offered once the library is found.
    ''' </summary>
    <Fact>
    Public Sub The_tab_shows_the_program_file()
        Dim sNgcf As String = NewSample()
        Using main As frmMainMDIContainer = NewMainWindow(sNgcf)
            CallPrivate(main, "addProgramFileTab", sNgcf)
            Dim prog As frmProgram = TabOf(main)
            Assert.Equal("Demo.ngcf", main.TabCtrlPrograms.SelectedTab.Text)
            Assert.Equal("Demo.xlsx", prog.txbConfigFile.Text)
            Assert.Equal("BLXDEMO", prog.txbConfigType.Text)
            Assert.Equal("Demo Library", prog.txbConfigLib.Text)
            Assert.Equal("Demo.ngcs", prog.txbOutputFile.Text)
            Assert.Equal(40, prog.dgvCLS.Rows.Count)
            Dim rowA As DataGridViewRow = prog.dgvCLS.Rows(0)
            Assert.Equal({"A", "True", "1..10", "Main points"}, {rowA.Cells("CLS_CLCode").Value, rowA.Cells("CLS_Enabled").Value, rowA.Cells("CLS_CLN").Value, rowA.Cells("CLS_Description").Value}.Select(Function(v) CStr(v)))
            ' Row 2 is class C, which the sample leaves disabled.
            Assert.Equal(False, prog.dgvCLS.Rows(2).Cells("CLS_Enabled").Value)
            Assert.Equal("2", prog.txbSelectedCLC.Text)
            Assert.True(prog.tsbCompile.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' Grid edits, and a checkbox edit not yet committed, all reach the program file when the main
    ''' window closes.
    ''' </summary>
    <Fact>
    Public Sub Grid_edits_and_sorting_are_written_to_the_program_file_on_close()
        Dim sNgcf As String = NewSample()
        Using main As frmMainMDIContainer = NewMainWindow(sNgcf)
            CallPrivate(main, "addProgramFileTab", sNgcf)
            Dim prog As frmProgram = TabOf(main)
            Dim rowC As DataGridViewRow = prog.dgvCLS.Rows(2)
            rowC.Cells("CLS_Enabled").Value = True
            rowC.Cells("CLS_CLN").Value = "3,7..9"
            rowC.Cells("CLS_Description").Value = "Reserve"
            ' Enabling C raises the count of enabled codes from 2 to 3 straight away.
            Assert.Equal("3", prog.txbSelectedCLC.Text)
            ' The hidden CLS_Enabled_Sort column mirrors the checkbox as text, "1" for enabled.
            Assert.Equal("1", rowC.Cells("CLS_Enabled_Sort").Value)
            ' a click on the Enabled header sorts by its hidden key, the next one the other way
            Dim click As New DataGridViewCellMouseEventArgs(prog.dgvCLS.Columns("CLS_Enabled").Index, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            CallPrivate(prog, "dgSortColumns", prog.dgvCLS, click)
            ' The first click sorts ascending by the hidden key, so disabled rows come first.
            Assert.Equal(False, prog.dgvCLS.Rows(0).Cells("CLS_Enabled").Value)
            CallPrivate(prog, "dgSortColumns", prog.dgvCLS, click)
            ' After the second click the three enabled codes lead. Their order among themselves is
            ' not fixed, hence the OrderBy.
            Assert.Equal({"A", "B", "C"}, Enumerable.Range(0, 3).Select(Function(i) CStr(prog.dgvCLS.Rows(i).Cells("CLS_CLCode").Value)).OrderBy(Function(c) c))
            ' a checkbox click still in edit when the window closes
            prog.dgvCLS.CurrentCell = prog.dgvCLS.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells("CLS_CLCode").Value) = "D").Cells("CLS_Enabled")
            ' Opening an edit on D's checkbox and marking its value changed leaves an uncommitted
            ' edit, which closing must still save as enabled.
            prog.dgvCLS.BeginEdit(False)
            Dim editing As IDataGridViewEditingCell = prog.dgvCLS.CurrentCell
            editing.EditingCellFormattedValue = True
            editing.EditingCellValueChanged = True

            main.Close()
        End Using
        Dim def As New ClassDefinition(sNgcf)
        Assert.True(def.readProgramFile())
        Assert.True(def.CLSList("C").Enabled)
        Assert.Equal("3,7..9", def.CLSList("C").CLN)
        Assert.Equal("Reserve", def.CLSList("C").Description)
        Assert.True(def.CLSList("A").Enabled)
        Assert.True(def.CLSList("D").Enabled)
    End Sub

    ''' <summary>
    ''' Grid values are applied before compiling. Enabling C with CLN 3 stores "C=1/3" in the
    ''' program file and adds P4 to the output, while P3 stays out.
    ''' </summary>
    <Fact>
    Public Sub Compile_applies_the_grid_and_reports_in_the_main_window()
        Dim sNgcf As String = NewSample()
        Using main As frmMainMDIContainer = NewMainWindow(sNgcf)
            CallPrivate(main, "addProgramFileTab", sNgcf)
            Dim prog As frmProgram = TabOf(main)
            prog.dgvCLS.Rows(2).Cells("CLS_Enabled").Value = True
            prog.dgvCLS.Rows(2).Cells("CLS_CLN").Value = "3"
            ' The outcome is reported on the main window through the message box, the status label
            ' and CompileResult.
            CallPrivate(main, "LaunchCompilation")
            Assert.Contains("Written compiled file", main.rtxbMessages.Text)
            Assert.Equal("Compilation finished successfully", main.lblCurrentSheet.Text)
            Assert.Equal(DialogResult.OK, main.CompileResult)
        End Using
        Assert.Contains("C=1/3", File.ReadAllText(sNgcf))
        Dim sOut As String = File.ReadAllText(Path.ChangeExtension(sNgcf, ".ngcs"))
        Assert.Contains("BLX_Point(1,P4,100,00h,'Z',", sOut)
        Assert.DoesNotContain("P3", sOut)
    End Sub

    ''' <summary>
    ''' Arguments handed to a running window open the named program file in a new tab. The output
    ''' name follows the program file, Other.ngcs, while the copied DataFile still points at
    ''' Demo.xlsx.
    ''' </summary>
    <Fact>
    Public Sub Arguments_handed_on_open_another_program_file_of_the_folder_in_a_new_tab()
        Dim sNgcf As String = NewSample()
        Dim sOther As String = Path.Combine(Path.GetDirectoryName(sNgcf), "Other.ngcf")
        File.Copy(sNgcf, sOther)
        Using main As frmMainMDIContainer = NewMainWindow(sNgcf)
            CallPrivate(main, "addProgramFileTab", sNgcf)
            main.NewArgumentsReceived({"PG5=23100", sOther})
            Assert.Equal({"Demo.ngcf", "Other.ngcf"}, main.TabCtrlPrograms.TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
            main.TabCtrlPrograms.SelectedIndex = 1
            Assert.Equal("Demo.xlsx", TabOf(main).txbConfigFile.Text)
            Assert.Equal("Other.ngcs", TabOf(main).txbOutputFile.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Application help is looked for beside the program's assembly, and library help as key.chm
    ''' under the library's App folder. A missing file is logged rather than raised.
    ''' </summary>
    <Fact>
    Public Sub Help_files_are_looked_up_beside_the_program_and_the_library()
        Dim sNgcf As String = NewSample()
        Using main As frmMainMDIContainer = NewMainWindow(sNgcf)
            CallPrivate(main, "addProgramFileTab", sNgcf)
            ' The log length is taken first, so only the lines these two calls add are checked.
            Dim iLog As Integer = LogText().Length
            CallPrivate(main, "showAppHelp")
            CallPrivate(main, "showLibHelp")
            Dim sLog As String = LogText().Substring(iLog)
            Assert.Contains("Could not show application help, file '" & Path.Combine(Path.GetDirectoryName(GetType(frmProgram).Assembly.Location), "TalraRia.chm"), sLog)
            Assert.Contains("Could not show library help, file '" & Path.Combine(HomeOf(sNgcf), "SBC", "PG5 V2.3.1xx", "Libs", "App", "BLXDEMO.chm") & "' does not exist", sLog)
        End Using
    End Sub

End Class
