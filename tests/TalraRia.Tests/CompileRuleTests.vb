Imports ClosedXML.Excel
Imports TalraRia

''' <summary>The rules the compile jobs rest on: line selection by CLC and CLN, and parameter formats.</summary>
Public Class CompileRuleTests

    ''' <summary>
    ''' CLN "3,10..20" mixes single numbers with ranges that include both ends, so 10 and 20 pass
    ''' while 9 and 21 fail. An empty line number passes and a non-numeric one fails. A class given
    ''' no CLN passes no numbered line.
    ''' </summary>
    <Fact>
    Public Sub CheckCLN_takes_lists_and_ranges_and_passes_lines_without_CLN()
        ' The code "a" is stored upper-cased, as the next assertion reads "A".
        Dim cls As New ClassCLS("a", 1) With {.CLN = "3,10..20"}
        Assert.Equal("A", cls.CLC)
        Assert.True(cls.CheckCLN("3"))
        Assert.True(cls.CheckCLN("10"))
        Assert.True(cls.CheckCLN("20"))
        Assert.False(cls.CheckCLN("9"))
        Assert.False(cls.CheckCLN("21"))
        Assert.True(cls.CheckCLN(""))
        Assert.False(cls.CheckCLN("x"))
        Assert.False(New ClassCLS("B", 2).CheckCLN("1"))
        ' A code of more than one character is refused when the object is built.
        Assert.Throws(Of ArgumentException)(Function() New ClassCLS("AB", 3))
    End Sub

    ''' <summary>
    ''' Each row tests one selection case against the sample's classes, where A is enabled with CLN
    ''' 1..10 and C is off. "*" compiles, "CA" with 5 compiles through A, and lower-case "a" with 2
    ''' compiles. "C" is off, the "__EMPTY__" row is skipped with a blank status, and "x" fails the
    ''' CLN check. An empty CLN compiles, and 11 lies outside 1..10.
    ''' </summary>
    <Fact>
    Public Sub Lines_are_compiled_by_enabled_CLC_and_matching_CLN()
        Dim sNgcf As String = NewSample()
        Dim rows As Object()() = {
            New Object() {"*", 99, "Star"}, New Object() {"CA", 5, "Both"}, New Object() {"a", 2, "Lower"},
            New Object() {"C", 1, "Off"}, New Object() {"__EMPTY__", 1, "Empty"}, New Object() {"B", "x", "Text"},
            New Object() {"A", "", "NoCln"}, New Object() {"A", 11, "Out"}}
        Using wb As New XLWorkbook(Path.ChangeExtension(sNgcf, ".xlsx"))
            Dim ws As IXLWorksheet = wb.Worksheet("Points")
            ' Only rows 2 to 7 hold sample lines. The eight test rows run to row 9 and the *End*
            ' mark lands on row 10, which is why the status check below reads nine rows.
            ws.Range("A2:J7").Clear()
            For r As Integer = 0 To rows.Length - 1
                ws.Cell(r + 2, 1).Value = XLCellValue.FromObject(rows(r)(0))
                ' Numbers and text go in as different cell types, so "x" and "" reach the compiler
                ' as text rather than as numbers.
                If TypeOf rows(r)(1) Is Integer Then ws.Cell(r + 2, 2).Value = CInt(rows(r)(1)) Else ws.Cell(r + 2, 2).Value = CStr(rows(r)(1))
                ws.Cell(r + 2, 4).Value = CStr(rows(r)(2))
            Next
            ws.Cell(rows.Length + 2, 1).Value = "*End*"
            wb.Save()
        End Using
        Dim def As New ClassDefinition(sNgcf)
        Assert.True(def.readProgramFile())
        Assert.True(def.getLibraryInfoFromConfigFile(""))

        Assert.Equal(ResultCodes.OK, New ClassCompiler(def, PG5Of(sNgcf)).Execute())

        ' The second field of each BLX_Point call is the text from column 4, so the array lists
        ' the compiled rows in sheet order.
        Dim calls As String() = File.ReadAllLines(Path.ChangeExtension(sNgcf, ".ngcs")).Where(Function(l) l.StartsWith("BLX_Point(")).Select(Function(l) l.Split(","c)(1)).ToArray
        Assert.Equal({"Star", "Both", "Lower", "NoCln"}, calls)
        Using wb As New XLWorkbook(Path.ChangeExtension(sNgcf, ".xlsx"))
            Dim clf As String() = Enumerable.Range(2, 9).Select(Function(r) wb.Worksheet("Points").Cell(r, 3).GetString).ToArray
            ' "Disabled" is written both for a class that is off and for a line number outside the
            ' CLN. The *End* row gets "End".
            Assert.Equal({"OK", "OK", "OK", "Disabled", "", "Disabled", "OK", "Disabled", "End"}, clf)
        End Using
    End Sub

    Private Function Formatted(ByVal sForm As String, ByVal sValue As String, Optional ByVal sheet As ClassNGConfigSourceSheet = Nothing) As String
        If sheet Is Nothing Then sheet = New ClassNGConfigSourceSheet("S")
        ' Set even on a sheet passed in, so every call text begins with the digit the helper
        ' strips.
        sheet.MacroVers = 1
        Dim dr As DATA_ROW_BASE = New DATA_ROW With {.Name = "P", .Form = sForm, .Used = True}
        sheet.AddMacroParameter(dr, 2, True, sValue, False)
        Return sheet.MacroCallParam.Substring(1)
    End Function

    ''' <summary>
    ''' Int2 multiplies by 100 and drops the fraction, so 12.345 gives 1234. Int drops the fraction
    ''' (7.9 gives 7) and yields nothing for non-numbers. h adds a leading 0 and a trailing h, or
    ''' gives a single space when empty. A quotes at most four characters. IP turns a dotted address
    ''' into eight hex digits wrapped in 0 and h, and passes other text unchanged. TechTalk splits
    ''' ten characters 3, 2, 3 and 2 into four fields.
    ''' </summary>
    <Fact>
    Public Sub Parameter_formats()
        Assert.Equal(",1234", Formatted("Int2", "12.345"))
        Assert.Equal(",-1234", Formatted("Int2", "-12.345"))
        Assert.Equal(",7", Formatted("Int", "7.9"))
        Assert.Equal(",", Formatted("Int", "abc"))
        Assert.Equal(",0FFh", Formatted("h", "FF"))
        Assert.Equal(", ", Formatted("h", ""))
        Assert.Equal(",'ABCD'", Formatted("A", "ABCDE"))
        Assert.Equal(",00A000001h", Formatted("IP", "10.0.0.1"))
        Assert.Equal(",C0A8", Formatted("IP", "C0A8"))
        Assert.Equal(",4276803,1,123,45", Formatted("TechTalk", "ABC0112345"))
        Assert.Equal(",plain", Formatted("", "plain"))
        Assert.Equal(",", Formatted("", "__EMPTY__"))
        ' a text parameter takes its symbol from the Txt_s row before it
        Dim texts As New ClassNGConfigSourceSheet("S")
        ' A Txt_s row sets the symbol MSG. The next Txt_pi parameter becomes that symbol with its
        ' text's index, MSG0, and the text itself is kept in CallText.
        texts.AddMacroParameter(New DATA_ROW With {.Name = "S", .Form = "Txt_s", .Used = True}, 2, True, "MSG", False)
        Assert.Equal(",MSG0", Formatted("Txt_pi", "Hello", texts))
        Assert.Equal("Hello", texts.CallText(0).Text)
        Assert.Empty(texts.Errors)
    End Sub

    ''' <summary>
    ''' 99999999 times 100 would need ten digits, so the value is held at 999999999 and a warning is
    ''' kept rather than an error.
    ''' </summary>
    <Fact>
    Public Sub Parameter_errors_and_warnings_are_kept_on_the_sheet()
        Dim sheet As New ClassNGConfigSourceSheet("S")
        Assert.Equal(",999999999", Formatted("Int2", "99999999", sheet))
        Assert.Single(sheet.Warnings)
        sheet = New ClassNGConfigSourceSheet("S")
        Formatted("", "a,b", sheet)
        Formatted("TechTalk", "ABC", sheet)
        Formatted("Zz", "1", sheet)
        ' A row whose Used flag is left unset counts as invisible.
        Dim invisible As DATA_ROW_BASE = New DATA_ROW With {.Name = "P"}
        sheet.AddMacroParameter(invisible, 2, True, "1", False)
        ' Errors pile up in call order, one per bad parameter. They come from a comma in a plain
        ' value, a three-character TechTalk value, an unknown form and an invisible row.
        Assert.Equal({"Value contains comma on line 2: 'a,b':", "Bad TechTalk Format in row ", "Unknown format for row 'P': Zz (line 2)", "Invisible macro parameters are not supported"}, sheet.Errors)
    End Sub

    ''' <summary>
    ''' NbPa 3 with ParSep ";" splits "a;b" into two values and Row_Case upper-cases them. The third
    ''' field stays empty, giving "1,A,B,".
    ''' </summary>
    <Fact>
    Public Sub Parameter_lists_case_and_line_breaks()
        Dim sheet As New ClassNGConfigSourceSheet("S") With {.MacroVers = 1}
        Dim multi As DATA_ROW_BASE = New DATA_ROW With {.Name = "P", .Used = True, .NbPa = 3, .ParSep = ";", .Row_Case = RowCase.Upper}
        sheet.AddMacroParameter(multi, 2, True, "a;b", False)
        Assert.Equal("1,A,B,", sheet.MacroCallParam)
        Dim one As DATA_ROW_BASE = New DATA_ROW With {.Name = "Q", .Used = True}
        For i As Integer = 3 To 20
            sheet.AddMacroParameter(one, 2, True, CStr(i), False)
        Next
        ' After the version digit, the three list fields and the values 3 to 19, the call text
        ' breaks to a new tab-indented line before 20.
        Assert.EndsWith(",19," & vbCrLf & vbTab & "20", sheet.MacroCallParam)
        ' AddMacroCall files the gathered text as one call and clears MacroCallParam for the next
        ' one.
        sheet.AddMacroCall()
        Assert.Single(sheet.MacroCalls)
        Assert.Equal("", sheet.MacroCallParam)
    End Sub

End Class
