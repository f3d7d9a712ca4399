Imports ClosedXML.Excel
Imports TalraRia

''' <summary>The configuration workbook read and written through ClassExcel, by either access type.</summary>
Public Class WorkbookTests

    <Fact>
    Public Sub Excel_application_reads_sheets_library_info_and_tables()
        ' The .xlsx has the same name as the sample program file, and the Columns sheet is
        ' appended after the sample's three sheets.
        Dim sXlsx As String = Path.ChangeExtension(NewSample(), ".xlsx")
        Using wb As New XLWorkbook(sXlsx)
            Dim ws As IXLWorksheet = wb.Worksheets.Add("Columns")
            ' Row 1 holds the row codes across the columns, and "*End*" closes that row.
            ws.Cell(1, 1).Value = "CLC" : ws.Cell(1, 2).Value = "A" : ws.Cell(1, 3).Value = "*End*"
            ws.Cell(2, 1).Value = "Name" : ws.Cell(2, 2).Value = "X1"
            wb.Save()
        End Using
        Dim excel As New ClassExcel(sXlsx, AccessTypes.ExcelApp)
        Try
            Assert.True(excel.getSheets())
            ' Sheet names come back in workbook order, each with a trailing "$".
            Assert.Equal({"NGC-Global$", "Points$", "Options$", "Columns$"}, excel.Sheets)
            Dim sKey As String = "", sName As String = "", sInfo As String = "", sError As String = ""
            Assert.True(excel.getLibraryInfo(sKey, sName, sInfo, sError))
            Assert.Equal({"BLXDEMO", "Demo Library", "Sample of the PG5 stand-in"}, {sKey, sName, sInfo})

            ' When reading vertically, the columns are named F1 to F10 and the header row is row
            ' 0, so the 7 rows run from the header to the "*End*" row at index 6.
            Dim vertical As DataTable = excel.getTable("Points", True).Tables(0)
            Assert.Equal(7, vertical.Rows.Count)
            Assert.Equal("F1", vertical.Columns(0).ColumnName)
            Assert.Equal(10, vertical.Columns.Count)
            Assert.Equal({"CLC", "CLN", "CLF", "Name"}, vertical.Rows(0).ItemArray.Take(4).Select(Function(o) CStr(o)))
            ' Cell values come back as text, so the number 12.5 is read as "12.5".
            Assert.Equal("12.5", vertical.Rows(1)("F5"))
            Assert.Equal("*End*", vertical.Rows(6)("F1"))
            ' Sheet names are matched regardless of case.
            Assert.Equal(7, excel.getTable("POINTS", True).Tables(0).Rows.Count)

            ' When reading horizontally, the columns are named L1, L2 and L3, one for each used
            ' sheet column.
            Dim horizontal As DataTable = excel.getTable("Columns", False).Tables(0)
            Assert.Equal({"L1", "L2", "L3"}, horizontal.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            Assert.Equal({"CLC", "A", "*End*"}, horizontal.Rows(0).ItemArray.Select(Function(o) CStr(o)))
            Assert.Equal("X1", horizontal.Rows(1)("L2"))
            ' A sheet that does not exist gives an empty table, not an exception.
            Assert.Equal(0, excel.getTable("Missing", True).Tables(0).Rows.Count)
        Finally
            excel.CloseFile()
        End Try
    End Sub

    <Fact>
    Public Sub Excel_application_clears_and_writes_the_CLF_column_into_the_saved_file()
        Dim sXlsx As String = Path.ChangeExtension(NewSample(), ".xlsx")
        Using wb As New XLWorkbook(sXlsx)
            ' Row 5 of column C, the CLF column F3, is filled beforehand so that the clearing can
            ' be seen.
            wb.Worksheet("Points").Cell(5, 3).Value = "old"
            wb.Save()
        End Using
        Dim excel As New ClassExcel(sXlsx, AccessTypes.ExcelApp)
        Assert.True(excel.ClearCLF("Points", "F3", 5))
        ' The dictionary keys are sheet rows; the read-back shows that rows 2 and 3 are written,
        ' while row 9, which lies past the limit of 5, is not written.
        Assert.True(excel.WriteCLF("Points", New SortedDictionary(Of Integer, String) From {{2, "OK"}, {3, "Disabled"}, {9, "ignored"}}, 5))
        Assert.False(excel.WriteCLF("Options", New SortedDictionary(Of Integer, String), 2))
        excel.CloseFile()
        Using wb As New XLWorkbook(sXlsx)
            ' The cells are read back through ClosedXML after CloseFile, which shows the writes
            ' reached the saved file: row 5 is now empty and row 6 still holds "End".
            Assert.Equal({"CLF", "OK", "Disabled", "", "", "End", ""}, Enumerable.Range(1, 7).Select(Function(r) wb.Worksheet("Points").Cell(r, 3).GetString))
        End Using
    End Sub

    <Fact>
    Public Sub OLE_DB_without_the_ACE_provider_ends_as_the_code_says()
        Dim sXlsx As String = Path.ChangeExtension(NewSample(), ".xlsx")
        ' The log length is noted so that only messages added by this test are checked.
        Dim iLog As Integer = LogText().Length
        Assert.Equal(0, ClassOLEDBInterface.testOLEDBVersion())
        Assert.Contains("testOLEDBVersion: Could not find ACE OLE DB provider", LogText().Substring(iLog))

        ' With OLE DB and no ACE provider, the constructor accepts an existing file but leaves
        ' FileName empty, and each later call below then fails without throwing.
        Dim excel As New ClassExcel(sXlsx, AccessTypes.ACE_OLEDB)
        Assert.Equal("", excel.FileName)
        Assert.False(excel.getSheets())
        Dim sKey As String = "", sName As String = "", sInfo As String = "", sError As String = ""
        Assert.False(excel.getLibraryInfo(sKey, sName, sInfo, sError))
        Assert.Equal(0, excel.getTable("Points", True).Tables.Count)
        Assert.False(excel.ClearCLF("Points", "F3", 5))
        ' CloseFile still reports success on a file that was never opened.
        Assert.True(CBool(excel.CloseFile()))
        Assert.Contains("OLEDB.New error (file is not open)", LogText().Substring(iLog))
        ' A path that does not exist makes the constructor itself throw.
        Assert.Throws(Of ArgumentException)(Function() New ClassExcel(sXlsx & ".missing", AccessTypes.ACE_OLEDB))
    End Sub

End Class
