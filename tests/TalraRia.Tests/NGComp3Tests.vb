Imports ClosedXML.Excel

''' <summary>NGComp3 run as PG5 runs it: "NGComp3.exe PG5=23100 file.ngcf", judged by exit code and files.</summary>
Public Class NGComp3Tests

    <Fact>
    Public Sub Compiles_the_enabled_lines_and_writes_their_status_back()
        Dim sNgcf As String = NewSample()
        WriteSharedSettings(1)

        Assert.Equal(0, RunNGComp3(HomeOf(sNgcf), "PG5=23100", sNgcf))

        Dim sOut As String = File.ReadAllText(Path.ChangeExtension(sNgcf, ".ngcs"))
        Assert.Contains("$include BLXDEMO.inc", sOut)
        Assert.Contains("BLX_Point(1,P1,1250,0FFh,'ABCD',0C0A8010Ah,1,5,2,6,,)", sOut)
        Assert.Contains("BLX_Point(1,P2,300,01Ah,'XY',00A000001h,1,7,2,,,)", sOut)
        Assert.DoesNotContain("P3", sOut)
        Assert.DoesNotContain("P4", sOut)
        Assert.Contains("BLX_Option(1,Fast)", sOut)
        Using wb As New XLWorkbook(Path.ChangeExtension(sNgcf, ".xlsx"))
            Dim clf As String() = Enumerable.Range(2, 6).Select(Function(r) wb.Worksheet("Points").Cell(r, 3).GetString).ToArray
            Assert.Equal({"OK", "OK", "Disabled", "Disabled", "", "End"}, clf)
        End Using
    End Sub

    <Fact>
    Public Sub Refusals_end_with_their_exit_codes()
        Dim sNgcf As String = NewSample()
        Dim sHome As String = HomeOf(sNgcf)
        WriteSharedSettings(1)
        ' stand-alone, missing program file
        Assert.Equal(-2, RunNGComp3(sHome, sNgcf))
        Assert.Equal(-3, RunNGComp3(sHome, "PG5=23100", Path.Combine(Path.GetDirectoryName(sNgcf), "Missing.ngcf")))
        ' a program file whose [VIEW] value cannot be read
        Dim sBad As String = Path.Combine(Path.GetDirectoryName(sNgcf), "Bad.ngcf")
        File.WriteAllLines(sBad, {"[NGCONFIG]", "DataFile=Demo.xlsx", "[VIEW]", "CLSOrderBy=1E999"})
        Assert.Equal(-6, RunNGComp3(sHome, "PG5=23100", sBad))
        ' a workbook without library info
        Dim sNoInfo As String = Path.Combine(Path.GetDirectoryName(sNgcf), "NoInfo.ngcf")
        Using wb As New XLWorkbook
            wb.Worksheets.Add("Points").Cell(1, 1).Value = "CLC"
            wb.SaveAs(Path.Combine(Path.GetDirectoryName(sNgcf), "NoInfo.xlsx"))
        End Using
        File.WriteAllLines(sNoInfo, {"[NGCONFIG]", "DataFile=NoInfo.xlsx"})
        Assert.Equal(-7, RunNGComp3(sHome, "PG5=23100", sNoInfo))
        ' no spreadsheet access: the OLE DB provider is not to be had here
        WriteSharedSettings(0)
        Assert.Equal(-8, RunNGComp3(sHome, "PG5=23100", sNgcf))
        WriteSharedSettings(1)
    End Sub

    <Fact>
    Public Sub Compile_results_become_exit_codes()
        Dim sNgcf As String = NewSample()
        Dim sHome As String = HomeOf(sNgcf)
        WriteSharedSettings(1)
        Dim sXlsx As String = Path.ChangeExtension(sNgcf, ".xlsx")
        ' a library key without .ngcc
        Using wb As New XLWorkbook(sXlsx)
            wb.Worksheet("NGC-Global").Cell(1, 2).Value = "NOLIB"
            wb.Save()
        End Using
        Assert.Equal(-1, RunNGComp3(sHome, "PG5=23100", sNgcf))
        ' a sheet error (no *End* mark) fails the compilation and leaves no compiled file
        Using wb As New XLWorkbook(sXlsx)
            wb.Worksheet("NGC-Global").Cell(1, 2).Value = "BLXDEMO"
            wb.Worksheet("Points").Cell(7, 1).Value = "A"
            wb.Save()
        End Using
        Assert.Equal(-102, RunNGComp3(sHome, "PG5=23100", sNgcf))
        Assert.False(File.Exists(Path.ChangeExtension(sNgcf, ".ngcs")))
        ' so does a compiled file that cannot be written
        Using wb As New XLWorkbook(sXlsx)
            wb.Worksheet("Points").Cell(7, 1).Value = "*End*"
            wb.Save()
        End Using
        Directory.CreateDirectory(Path.ChangeExtension(sNgcf, ".ngcs"))
        Assert.Equal(-102, RunNGComp3(sHome, "PG5=23100", sNgcf))
    End Sub

End Class
