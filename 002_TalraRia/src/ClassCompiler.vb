' Compiles a configuration workbook into a macro source file. Execute first locates the NGCC
' definition file; compileConfig then opens the workbook through ClassExcel and walks the
' configured sheets in dictionary order. Each sheet goes to a row-oriented (vertical) or
' column-oriented (horizontal) parser, which feeds cell values into that sheet object's macro
' parameter and call lists. After each sheet, checkForSheetErrors merges its messages into the
' class-wide lists, and the first sheet with errors stops compilation. If no sheet stops it,
' writeOutputfile emits the header, includes, start macros, each present sheet's macros and the
' end macro, and ReportResult turns the collected counts into ResultCode and the events the caller
' listens to.
Option Explicit On

Public Class ClassCompiler
    ''' <summary>
    ''' Sets the progress bar bounds. The vertical parser uses 1 to LastParsedRow + 1; the
    ''' horizontal parser uses 0 to the number of compilable data columns.
    ''' </summary>
    Friend Event SetProgressRangeEvent(ByVal iMin As Integer, ByVal iMax As Integer)
    Friend Event SetProgressEvent(ByVal iProgress As Integer)
    Friend Event ReportActionEvent(ByVal sSheet As String, ByVal sMessage As String)
    ''' <summary>
    ''' iType is 0 for a clean success, 1 for success with warnings and 2 for failure, as chosen in
    ''' ReportResult.
    ''' </summary>
    Friend Event ReportResultEvent(ByVal iType As Integer, ByVal sMessage As String)

    ''' <summary>
    ''' Supplies the file paths, the CLS list used by CLC_IsCompileLine and the parsed definition
    ''' file whose sheets are compiled and written.
    ''' </summary>
    Private _Definition As ClassDefinition
    Private _PG5Vers As PG5Version
    Private _StartTime As Date

    ''' <summary>
    ''' True only while compileConfig runs; its Finally block resets it on every exit path.
    ''' </summary>
    Private _Compiling As Boolean
    ''' <summary>
    ''' Created by OpenConfigurationFile and closed in compileConfig's Finally block. Every sheet
    ''' parser reads through it, so they can only run after OpenConfigurationFile has returned True.
    ''' </summary>
    Private _DataFile As ClassExcel
    ''' <summary>
    ''' Any entry here makes ReportResult report FatalErrors. Entries come from sheet errors, from a
    ''' save failure and from Execute itself.
    ''' </summary>
    Private _FatalErrors As List(Of String)
    Private _Warnings As List(Of String)
    ''' <summary>
    ''' Stays Undefined until ReportResult runs. The exception path of Execute never calls it, so it
    ''' can still be Undefined after Execute returns CatchErrorLoad.
    ''' </summary>
    Private _ResultCode As ResultCodes

    ''' <summary>
    ''' Exposes the code set by the most recent ReportResult call.
    ''' </summary>
    Friend ReadOnly Property ResultCode() As ResultCodes
        Get
            ResultCode = _ResultCode
        End Get
    End Property

    ''' <summary>
    ''' Error and warning lists start empty here and Execute never clears them. Calling Execute
    ''' twice on one instance therefore counts the first run's messages in the second result.
    ''' </summary>
    Public Sub New(ByRef Config As ClassDefinition, ByRef PG5Vers As PG5Version)
        _Definition = Config
        _PG5Vers = PG5Vers
        _Compiling = False

        _FatalErrors = New List(Of String)
        _Warnings = New List(Of String)

        _ResultCode = ResultCodes.Undefined
    End Sub

    ''' <summary>
    ''' Returns the code from ReportResult after a compile attempt, NGCCNotPresent when the NGCC
    ''' search fails, or CatchErrorLoad when an exception escapes. In the exception case no
    ''' ReportResultEvent is raised.
    ''' </summary>
    Friend Function Execute() As ResultCodes
        Dim CompileTime As Date = Now
        Dim TimeDiff As TimeSpan

        Try
            ' The start time is taken before the NGCC search, so the reported duration includes
            ' that search as well as compilation and writing.
            _StartTime = Now
            If _Definition.SearchNGCCFile(_PG5Vers) Then
                newLogEvent(LogTypes.SYST, "Successfully loaded NGCC file")

                'Build final file
                reportToGUI("-", "Ready to compile")

                ' compileConfig returns True only when every sheet passed and the output file was
                ' written.
                If compileConfig() Then
                    CompileTime = Now
                    ' TimeSpan.TotalSeconds gives fractional seconds, e.g. 2.35 for a 2350 ms run.
                    TimeDiff = CompileTime.Subtract(_StartTime)
                    newLogEvent(LogTypes.SYST, "Compilation finished after " & TimeDiff.TotalSeconds & " s")
                Else
                    newLogEvent(LogTypes.EROR, "Compilation failed")
                    ' A failure that no sheet recorded (data file, output file) still counts as
                    ' an error.
                    If _FatalErrors.Count = 0 Then _FatalErrors.Add("Compilation failed")
                    ' A writeOutputfile failure can leave a partly written file. Deleting it here
                    ' means an output file only remains on disk after a successful run.
                    If IO.File.Exists(IO.Path.Combine(_Definition.ProgramFileDir, _Definition.OutputFile)) Then
                        IO.File.Delete(IO.Path.Combine(_Definition.ProgramFileDir, _Definition.OutputFile))
                    End If
                End If

                ' ReportResult sets _ResultCode from the error and warning lists, so the following
                ' Return yields FatalErrors or OK.
                Call ReportResult()
                Return ResultCode
            Else
                ' Recording the error makes ReportResult report a failure. The function still
                ' returns NGCCNotPresent rather than the ResultCode property.
                _FatalErrors.Add("Searching NGCC file failed")
                reportToGUI("-", "Error: Searching NGCC file failed")

                Call ReportResult()
                Return ResultCodes.NGCCNotPresent
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "frmCompiler_Load error: " & ex.Message)
            Return ResultCodes.CatchErrorLoad
        End Try
    End Function

#Region "Report progress to GUI"
    ''' <summary>
    ''' Logs the message at INFO level and forwards it to the GUI. Exceptions thrown by event
    ''' handlers are swallowed, so a failing display never aborts compilation.
    ''' </summary>
    Private Sub reportToGUI(ByVal sTable As String, ByVal sMessage As String)
        Try
            ' Log message
            newLogEvent(LogTypes.INFO, sMessage)

            ' Report message to the GUI
            RaiseEvent ReportActionEvent(sTable, sMessage)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Errors take precedence over warnings, and warnings alone still give OK. For example, 2
    ''' errors and 3 warnings produce iResult 2, the text "Compilation failed with 2 errors and 3
    ''' warnings" and FatalErrors; 0 errors and 3 warnings produce iResult 1 and OK.
    ''' </summary>
    Private Sub ReportResult()
        Dim sMessage As String
        Dim iResult As Integer

        Try
            If _FatalErrors.Count > 0 Then
                iResult = 2
                If _Warnings.Count > 0 Then
                    sMessage = "Compilation failed with " & _FatalErrors.Count & " errors and " & _Warnings.Count & " warnings"
                Else
                    sMessage = "Compilation failed with " & _FatalErrors.Count & " errors"
                End If
                _ResultCode = ResultCodes.FatalErrors
            ElseIf _Warnings.Count > 0 Then
                iResult = 1
                sMessage = "Compilation successfully finished with " & _Warnings.Count & " warnings"
                _ResultCode = ResultCodes.OK
            Else
                iResult = 0
                sMessage = "Compilation finished successfully"
                _ResultCode = ResultCodes.OK
            End If

            newLogEvent(LogTypes.INFO, sMessage)
            RaiseEvent ReportResultEvent(iResult, sMessage)
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Definelimits for GUI progress bar"
    ''' <summary>
    ''' Wrapped so that an exception in a progress handler cannot interrupt parsing.
    ''' </summary>
    Private Sub onDefineProgress(ByVal iMin As Integer, ByVal iMax As Integer)
        Try
            RaiseEvent SetProgressRangeEvent(iMin, iMax)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub onProgress(ByVal iValue As Integer)
        Try
            RaiseEvent SetProgressEvent(iValue)
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Deletes any old output, opens the workbook and parses sheets until one reports errors. The
    ''' output file is written only when all sheets pass. The workbook is closed in the Finally
    ''' block whatever the outcome.
    ''' </summary>
    Private Function compileConfig() As Boolean
        Dim SheetID As Integer
        Dim SheetCnfg As ClassNGConfigSourceSheet
        Dim sFileName As String

        Try
            _Compiling = True
            newLogEvent(LogTypes.INFO, "Start compilation of configuration '" & _Definition.ConfigurationFile & "'")

            ' The output goes to ProgramFileDir under OutputFile, the same path Execute deletes
            ' after a failure.
            sFileName = IO.Path.Combine(_Definition.ProgramFileDir, _Definition.OutputFile)
            ' Removing the old file first ensures a stale output from an earlier run never
            ' survives a failed compile.
            If IO.File.Exists(sFileName) Then
                Call reportToGUI("Compiled file", "Deleting compiled file '" & sFileName & "'")
                IO.File.Delete(sFileName)
            End If

            If OpenConfigurationFile() Then
                ' The dictionary key serves only as the sheet ID in log messages. Sheets are
                ' processed in the order the dictionary enumerates them.
                For Each SheetKvp As KeyValuePair(Of Integer, ClassNGConfigSourceSheet) In _Definition.DefinitionFile.Configuration.Sheets
                    SheetID = SheetKvp.Key
                    SheetCnfg = SheetKvp.Value
                    With SheetCnfg
                        newLogEvent(LogTypes.INFO, "Processing sheet " & SheetID & ": " & SheetCnfg.TableName)

                        Call reportToGUI(SheetCnfg.TableName, "***** Start processing sheet '" & SheetCnfg.TableName & "'")

                        ' RowData and RowData_RepeatCall both use the vertical parser. RepeatCall
                        ' additionally enables indexed columns inside compileSheetVertical.
                        If .Orientation = Orientations.RowData Or .Orientation = Orientations.RowData_RepeatCall Then
                            ' Read config table, vertical parameters in a line
                            If Not compileSheetVertical(SheetCnfg) Then
                                ' A False return adds this generic message on top of any specific
                                ' errors the parser recorded. This guarantees checkForSheetErrors
                                ' sees at least one error and stops compilation.
                                SheetCnfg.Errors.Add("Failed to compile sheet '" & SheetCnfg.TableName & "' (vertical compile)")
                            End If

                        ElseIf .Orientation = Orientations.ColData Then
                            ' Read config table, parameters in an column
                            If Not compileSheetHorizontal(SheetCnfg) Then
                                SheetCnfg.Errors.Add("Failed to compile sheet '" & SheetCnfg.TableName & "' (horizontal compile)")
                            End If

                        Else
                            ' Error...
                            SheetCnfg.Errors.Add("Unknown orientation specified for sheet '" & SheetCnfg.TableName & "': " & CInt(.Orientation))

                        End If

                        ' Only errors stop here; warnings are merged and compilation continues.
                        ' Sheets after the failing one are never parsed, and nothing is written.
                        If checkForSheetErrors(SheetCnfg) Then
                            Return False
                        End If

                    End With
                Next

                newLogEvent(LogTypes.INFO, "Finished reading datafile")

                ' Reached only when every sheet passed checkForSheetErrors.
                If writeOutputfile(sFileName) Then
                    Call reportToGUI("Compiled file", "Written compiled file '" & sFileName & "'")
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "compileConfig error: " & ex.Message)
            Return False
        Finally
            _Compiling = False
            ' Runs after every early Return as well, so the workbook handle is released even when
            ' a sheet fails or an exception occurs.
            If Not IsNothing(_DataFile) Then _DataFile.CloseFile()
        End Try
    End Function

#Region "Read data file, vertical parameters"
    ''' <summary>
    ''' Row 0 of the loaded table holds the header names. Each header is matched in a fixed order:
    ''' first the CLC, CLN and CLF keywords, then DataRow names, then VariDataRow name-plus-number,
    ''' then indexed names when RepeatCall is active. After the required columns are validated, the
    ''' *End* row bounds the data, the CLF column is cleared, and getVerticalMacroCalls builds the
    ''' calls and CLF statuses.
    ''' </summary>
    Private Function compileSheetVertical(ByRef sheet As ClassNGConfigSourceSheet) As Boolean
        Dim bUseCLN As Boolean      'To tell if sheet contains a CLN column
        Dim bIndexed As Boolean     'To tell if the sheet contains an index 
        Dim iNumLines As Integer
        Dim iLastLine As Integer
        Dim i As Integer
        Dim j As Integer

        Try
            sheet.Data = False
            bUseCLN = False

            'Check if there are rows with alternate values
            If sheet.IndexDataRow.Count > 0 Then
                ' bIndexed stays False whenever IndexDataRow is empty, even for RepeatCall sheets,
                ' so indexed headers are then never matched.
                bIndexed = If(sheet.Orientation = Orientations.RowData_RepeatCall, True, False)
            End If

            ' Workbook sheet names are listed with a trailing "$", so the table name is matched
            ' with "$" appended, case-insensitively.
            If _DataFile.Sheets.Contains(sheet.TableName & "$", StringComparer.OrdinalIgnoreCase) Then
                sheet.Present = True
            Else
                ' A missing optional sheet returns True with Present still False and Data False.
                ' writeOutputfile then skips it entirely.
                If sheet.Required > 0 Then
                    sheet.Errors.Add("Sheet '" & sheet.TableName & "' missing in Datafile")
                    Call reportToGUI(sheet.TableName, "Error: Datasheet '" & sheet.TableName & "' not found!")
                    Return False
                Else
                    Call reportToGUI(sheet.TableName, "Optional datasheet '" & sheet.TableName & "' not present!")
                    Return True
                End If
            End If

            Call reportToGUI(sheet.TableName, "Check vertical columns names...")
            ' Data is set True only once the sheet has been found in the workbook.
            sheet.Data = True

            For Each VaDtRowKvp As KeyValuePair(Of Integer, VAR_DATA_ROW) In sheet.VariDataRow
                ' Resets the per-compile counter on each variable row definition before columns
                ' are mapped.
                VaDtRowKvp.Value.NbVa = 0
            Next

            'Get dataset for the config table
            Dim ds As DataSet = _DataFile.getTable(sheet.TableName, True)
            Dim sColValue As String
            Dim sElement As String
            Dim bColFound As Boolean

            'Check column names
            For j = 0 To ds.Tables(0).Columns.Count - 1
                bColFound = False
                ' Matching uses the header text in the first row. Later lookups use the table's
                ' own ColumnName for that position.
                sElement = ds.Tables(0).Rows(0).Item(j).ToString.Trim

                If String.Compare(sElement, "CLC", True) = 0 Then
                    sheet.CLCExcelName = ds.Tables(0).Columns(j).ColumnName
                    ' Check for CLN column
                ElseIf String.Compare(sElement, "CLN", True) = 0 Then
                    sheet.CLNExcelName = ds.Tables(0).Columns(j).ColumnName
                    ' Check for CLF column
                ElseIf String.Compare(sElement, "CLF", True) = 0 Then
                    sheet.CLFExcelName = ds.Tables(0).Columns(j).ColumnName
                Else

                    With sheet
                        ' Compare DataRow columns
                        For i = 1 To .DataRow.Count()
                            If String.Compare(.DataRow.Item(i).Name, sElement, True) = 0 Then
                                ' Standard columns are always stored under key 1, which is the key
                                ' getVerticalMacroCalls reads back.
                                .DataRow.Item(i).ExcelColNames.Add(1, ds.Tables(0).Columns(j).ColumnName)
                                Call reportToGUI(sheet.TableName, "Standard column found: " & sElement)
                                bColFound = True
                            End If

                        Next

                        ' A standard match skips the variable and indexed checks for this header.
                        If bColFound Then GoTo Jump

                        ' Compare VariDataRow columns
                        For i = 1 To .VariDataRow.Count()
                            For k As Integer = .VariDataRow.Item(i).vmin To .VariDataRow.Item(i).vmax
                                bColFound = False
                                ' Example: with a definition named "Par", the header "Par 3"
                                ' leaves "3" after the prefix, so IdVa is 3. The column is kept
                                ' when vmin ≤ 3 ≤ vmax and fewer than nmax columns are already
                                ' mapped. A non-numeric suffix leaves bColFound False.
                                If sElement.StartsWith(.VariDataRow.Item(i).Name) Then
                                    sColValue = sElement.Substring(.VariDataRow.Item(i).Name.Length).Trim
                                    If IsNumeric(sColValue) Then
                                        Dim IdVa As Integer = CInt(Val(sColValue))
                                        If IdVa >= .VariDataRow.Item(i).vmin And IdVa <= .VariDataRow.Item(i).vmax Then
                                            ' nmax caps how many header columns map to one
                                            ' variable definition. Extra matching headers are
                                            ' logged and ignored.
                                            If .VariDataRow.Item(i).ExcelColNames.Count < .VariDataRow.Item(i).nmax Then
                                                ' A repeated index replaces the earlier column name
                                                ' with the later one and logs a warning.
                                                If .VariDataRow.Item(i).ExcelColNames.ContainsKey(IdVa) Then
                                                    .VariDataRow.Item(i).ExcelColNames.Item(IdVa) = ds.Tables(0).Columns(j).ColumnName
                                                    Call newLogEvent(LogTypes.WARN, "Duplicated Variable column for col " & sElement)
                                                    Call reportToGUI(sheet.TableName, "Variable column ignored: " & sElement)
                                                Else
                                                    Call reportToGUI(sheet.TableName, "Variable column found: " & sElement)
                                                    .VariDataRow.Item(i).ExcelColNames.Add(IdVa, ds.Tables(0).Columns(j).ColumnName)
                                                End If
                                            Else
                                                Call newLogEvent(LogTypes.WARN, "Variable colummn nmax reached for " & sElement)
                                                Call reportToGUI(sheet.TableName, "Variable column ignored: " & sElement)
                                            End If
                                        Else
                                            Call newLogEvent(LogTypes.WARN, "Variable colummn index '" & IdVa & "' out of bound for for " & sElement)
                                            Call reportToGUI(sheet.TableName, "Variable column ignored: " & sElement)
                                        End If
                                        bColFound = True
                                    End If
                                End If

                                If bColFound Then Exit For
                            Next
                        Next

                        If bColFound Then GoTo Jump

                        ' Compare with IndexedDataRow columns
                        If bIndexed Then
                            For i = 1 To .IndexDataRow.Count()
                                If sElement.StartsWith(.IndexDataRow.Item(i).Name) Then
                                    ' Mid is 1-based, so this takes the text after the name. Val
                                    ' reads its leading digits: with name "Alt", "Alt12" gives 12,
                                    ' and a suffix without digits gives 0.
                                    Dim iCurIndex As Integer = CInt(Val(Mid(sElement, .IndexDataRow.Item(i).Name.Length + 1)))
                                    If iCurIndex <= .IndexMax Then
                                        ' Only an index larger than the highest one accepted so
                                        ' far is taken, so indexed headers must appear left to
                                        ' right in increasing order. Example: Alt1 then Alt2 set
                                        ' IndexNumber to 2, and getVerticalMacroCalls makes two
                                        ' passes.
                                        If iCurIndex > .IndexDataRow.Item(i).IdxNbr Then
                                            .IndexDataRow.Item(i).IdxNbr = iCurIndex
                                            .IndexNumber = iCurIndex
                                            If .IndexDataRow.Item(i).ExcelColNames.ContainsKey(iCurIndex) Then
                                                .IndexDataRow.Item(i).ExcelColNames.Item(iCurIndex) = ds.Tables(0).Columns(j).ColumnName
                                                Call newLogEvent(LogTypes.WARN, "Duplicated IndexRow index for col " & ds.Tables(0).Columns(j).ColumnName)
                                            Else
                                                .IndexDataRow.Item(i).ExcelColNames.Add(iCurIndex, ds.Tables(0).Columns(j).ColumnName)
                                            End If
                                            Call reportToGUI(sheet.TableName, "Indexed column found: " & sElement)
                                            bColFound = True
                                        Else
                                        End If
                                    Else
                                    End If
                                Else
                                End If
                            Next
                        End If

' Single target for both earlier GoTo statements and the indexed path; a matched or unmatched
' header both continue with the next column.
Jump:
                        If bColFound Then GoTo NextCol

                    End With

NextCol:
                End If
            Next j

            ' CLC is the only mandatory keyword column; CLN and CLF remain optional.
            If sheet.CLCExcelName.Length = 0 Then
                sheet.Errors.Add("No CLC column in Configuration file, sheet '" & sheet.TableName & "'")
                Call reportToGUI(sheet.TableName, "No CLC column in Configuration file, sheet '" & sheet.TableName & "'")
                Return False
            End If

            ' Every non-optional standard definition must have mapped at least one header. The
            ' first missing one fails the sheet.
            For Each DtRwCol As KeyValuePair(Of Integer, DATA_ROW) In sheet.DataRow
                If Not DtRwCol.Value.Opti Then
                    If DtRwCol.Value.ExcelColNames.Count = 0 Then
                        sheet.Errors.Add("Column '" & DtRwCol.Value.Name & "' not found in Configuration file, sheet '" & sheet.TableName & "'")
                        Call reportToGUI(sheet.TableName, "Column '" & DtRwCol.Value.Name & "' not found in Configuration file, sheet '" & sheet.TableName & "'")
                        Return False
                    End If
                End If
            Next

            'Get number of lines in sheet, ignoring green lines at the end
            iNumLines = ds.Tables(0).Rows.Count
            ' In a DataTable filter, square brackets escape the asterisks, so the pattern matches
            ' the literal text "*End*" in the CLC column.
            Dim FoundRows As DataRow() = ds.Tables(0).Select(sheet.CLCExcelName & " LIKE '[*]End[*]'")
            If FoundRows.Count = 0 Then
                sheet.Errors.Add("No *End* mark found in CLC in sheet '" & sheet.TableName & "'")
                Call reportToGUI(sheet.TableName, "Error: No *End* mark found in CLC in sheet: " & sheet.TableName)
            ElseIf FoundRows.Count < 1 Then
                sheet.Errors.Add("No usable *End* mark found in CLC in sheet '" & sheet.TableName & "'")
                Call reportToGUI(sheet.TableName, "Error: No usable *End* mark found in CLC in sheet '" & sheet.TableName & "'")
            Else
                ' Finds the 1-based position of the first *End* row. Example: with *End* in the
                ' seventh row, iLastLine reaches 7, and iNumLines becomes 7 and then 6.
                iLastLine = 1
                For Each CLCrow As DataRow In ds.Tables(0).Rows
                    If FoundRows(0) Is CLCrow Then
                        iNumLines = iLastLine
                        Exit For
                    End If
                    iLastLine += 1
                Next
                ' Subtracting one excludes the *End* row itself from the count; counts of 2 or
                ' less are kept as they are.
                If iNumLines > 2 Then iNumLines -= 1

                If FoundRows.Count > 1 Then
                    Call reportToGUI(sheet.TableName, "Warning: More than 1 *End* mark found in CLC in sheet: " & sheet.TableName)
                End If
            End If

            ' LastParsedRow bounds the progress range, the CLF clearing and the CLF write-back.
            sheet.LastParsedRow = iNumLines
            Call reportToGUI(sheet.TableName, "sheet contains " & iNumLines & " lines")

            ' Any CLN column name longer than one character counts as present, and CLN values are
            ' then read for every row.
            If sheet.CLNExcelName.Length > 1 Then
                Call reportToGUI(sheet.TableName, "Sheet '" & sheet.TableName & "' " &
                                               "contains a CLN column")
                bUseCLN = True
            Else
                Call reportToGUI(sheet.TableName, "Sheet '" & sheet.TableName & "' " &
                                               "doesn't contain a CLN column")
            End If

            If sheet.CLFExcelName.Length > 1 Then
                Call reportToGUI(sheet.TableName, "Sheet '" & sheet.TableName & "' " &
                                 "contains a CLF column, clearing its content...")

                ' The status column is cleared over iNumLines rows before the new statuses from
                ' CLFList are written.
                If Not _DataFile.ClearCLF(sheet.TableName, sheet.CLFExcelName, iNumLines) Then
                    sheet.Errors.Add("Failed to clear CLF column in sheet '" & sheet.TableName & "'")
                    Return False
                End If
            End If

            ' The progress range spans LastParsedRow + 1 steps, while getVerticalMacroCalls
            ' reports one step per row it reads.
            onDefineProgress(1, sheet.LastParsedRow + 1)

            'Loop the lines
            Call onDefineProgress(1, sheet.LastParsedRow + 1)

            Call reportToGUI(sheet.TableName, "Start reading lines from Configuration file")

            ' Keyed by the row's 1-based position in the table, header included. Each value is the
            ' status text WriteCLF puts into the CLF column.
            Dim CLFList As New SortedDictionary(Of Integer, String)
            If getVerticalMacroCalls(sheet, ds, bUseCLN, CLFList) Then
                ' Write the info "treated" in CLF
                _DataFile.WriteCLF(sheet.TableName, CLFList, sheet.LastParsedRow)
            Else
                Return False
            End If

            Return True

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "compileSheetVertical error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes one full pass over all rows for each index from 1 to IndexNumber, so IndexNumber must
    ''' be at least 1 for any row to compile. Each pass emits one macro call per compilable row. CLF
    ''' statuses and the extra parameters from MacroExtrList are produced only in the last pass,
    ''' which keeps CLFList keys unique.
    ''' </summary>
    Private Function getVerticalMacroCalls(ByRef sheet As ClassNGConfigSourceSheet,
                                           ByRef ds As DataSet,
                                           ByVal bUseCLN As Boolean,
                                           ByRef CLFList As SortedDictionary(Of Integer, String)) As Boolean
        Try

            'Initializations
            Dim iLn As Integer = 0
            Dim iNbProc As Integer = 0
            ' These baselines are refreshed for every row, so a row's CLF status counts only the
            ' messages added while that row was compiled.
            Dim ErrCnt As Integer = sheet.Errors.Count
            Dim WarCnt As Integer = sheet.Warnings.Count

            'Loop for the indexed lines
            For idx As Integer = 1 To sheet.IndexNumber
                ' Select without a filter returns all rows in table order, the header row
                ' included.
                Dim dRow() As DataRow = ds.Tables(0).Select()

                'Loop the lines
                iLn = 0
                Dim iNbCpLn As Integer = 0

                For Each VaDtRowKvp As KeyValuePair(Of Integer, VAR_DATA_ROW) In sheet.VariDataRow
                    'Check the Nmin
                    Dim VaRw As VAR_DATA_ROW = VaDtRowKvp.Value
                    ' Checked once per pass, so a shortfall against nmin adds one error per pass.
                    If VaRw.ExcelColNames.Count < VaRw.nmin Then
                        sheet.Errors.Add("Less than nmin variable data rows for " & VaRw.Name)
                    End If
                Next

                For Each DatRow As DataRow In dRow
                    ' iLn is the row's 1-based position. It is the key into CLFList and the row
                    ' number passed to AddMacroParameter.
                    iLn += 1
                    onProgress(iLn)
                    ErrCnt = sheet.Errors.Count
                    WarCnt = sheet.Warnings.Count

                    ' Get Command from CLC column
                    Dim sLineComand = DatRow.Item(sheet.CLCExcelName).ToString

                    ' The first row shall contain the "CLC", in case it is repeated, simply ignore
                    If String.Compare(sLineComand, "CLC", True) = 0 And iLn < 2 Then
                        ' Only the first row may repeat the CLC keyword. A later row containing
                        ' "CLC" is treated like any other command.
                        GoTo NextRow

                    ElseIf String.Compare(sLineComand, "*End*", True) = 0 Then
                        Call newLogEvent(LogTypes.TRCE, "Found *End* on line " & iLn)
                        Exit For

                    ElseIf iLn > sheet.LastLine + 2 Then
                        ' Applied in every pass. Rows after the limit are neither compiled nor
                        ' given a CLF status.
                        sheet.Warnings.Add("Max row number (" & iLn & ") has been reached, subsequent rows are not parsed.")
                        Exit For
                    End If

                    ' Get the CLN command
                    Dim sLineCLN As String
                    ' Without a CLN column, an empty CLN is passed and CLC_IsCompileLine ignores
                    ' it.
                    If bUseCLN Then
                        sLineCLN = DatRow.Item(sheet.CLNExcelName).ToString
                    Else
                        sLineCLN = ""
                    End If

                    ' Check the command
                    If Not CLC_IsCompileLine(sLineComand, bUseCLN, sLineCLN) Then
                        ' Rows that are not compiled receive a status only in the last pass. Blank
                        ' and "__EMPTY__" rows get an empty status; anything else gets "Disabled".
                        If (idx = sheet.IndexNumber) Then
                            If sLineComand.Length > 0 Then
                                If String.Compare(sLineComand, "__EMPTY__", True) = 0 Then
                                    CLFList.Add(iLn, "")
                                Else
                                    CLFList.Add(iLn, "Disabled")
                                End If
                            Else
                                CLFList.Add(iLn, "")
                            End If
                        End If
                        GoTo NextRow

                    ElseIf iNbCpLn >= sheet.MaxLines Then
                        ' MaxLines caps the compiled rows per pass, because iNbCpLn restarts at 0
                        ' each pass. iNbProc keeps counting across all passes.
                        sheet.Warnings.Add("Max compile row number (" & iNbCpLn & ") has been reached, rows are not any more compiled.")
                        Exit For
                    End If

                    ' We have a line to compile
                    ' Reinit the local counters & vars
                    iNbProc += 1
                    iNbCpLn += 1

                    ' Scan the others columns to write the macro
                    Dim sNextCol As String

                    ' First scan the standard parameters
                    For Each DtRwCol As KeyValuePair(Of Integer, DATA_ROW) In sheet.DataRow
                        ' An optional column with no mapped header contributes an empty value. A
                        ' missing required column only logs an error but still adds an empty
                        ' parameter.
                        sNextCol = ""

                        ' If parameter alternate, always take the first column (much easier to manage)
                        ' Also "real" optional column are managed with 1
                        If DtRwCol.Value.Opti Then
                            If DtRwCol.Value.ExcelColNames.Count > 0 Then
                                sNextCol = DatRow(DtRwCol.Value.ExcelColNames(1)).ToString
                            End If
                        Else
                            If DtRwCol.Value.ExcelColNames.Count > 0 Then
                                sNextCol = DatRow(DtRwCol.Value.ExcelColNames(1)).ToString
                            Else
                                Call newLogEvent(LogTypes.EROR, "Cannot find Column '" & DtRwCol.Value.Name & "' in data file.")
                            End If
                        End If

                        ' Standard parameters are added in DataRow order, one value each.
                        sheet.AddMacroParameter(DtRwCol.Value, iLn, True, sNextCol, False)
                    Next

                    ' Then scan the multiple parameters
                    Dim VaDtRw As VAR_DATA_ROW
                    For Each VaDtRwKvp As KeyValuePair(Of Integer, VAR_DATA_ROW) In sheet.VariDataRow
                        VaDtRw = VaDtRwKvp.Value

                        ' A vmin of -1 or lower turns the variable definition off for every row.
                        If VaDtRw.vmin > -1 Then
                            Dim icp As Integer = 0
                            For Each DtRwCol As KeyValuePair(Of Integer, String) In VaDtRw.ExcelColNames
                                sNextCol = DatRow(DtRwCol.Value).ToString
                                ' Each mapped column contributes its index and then its cell
                                ' value, in ExcelColNames enumeration order.
                                sheet.AddMacroParameter(VaDtRw, iLn, True, CStr(DtRwCol.Key), True)
                                sheet.AddMacroParameter(VaDtRw, iLn, True, sNextCol, False)
                                icp += 1
                            Next

                            ' Set the remaining items
                            For i As Integer = icp To VaDtRw.nmax - 1
                                sheet.AddMacroParameter(VaDtRw, iLn, True, "", True)
                                sheet.AddMacroParameter(VaDtRw, iLn, True, "", False)
                            Next
                        End If
                    Next

                    ' "Indexed data row" handling
                    For Each ItDtRowKvp As KeyValuePair(Of Integer, DATA_ROW) In sheet.IndexDataRow
                        ' Find alt index value in CLC to check index and act accordingly
                        Dim ItDtRow = ItDtRowKvp.Value
                        ' In pass idx, only the column registered under index idx contributes, as
                        ' the pair (idx, cell value).
                        If ItDtRow.ExcelColNames.ContainsKey(idx) = True Then
                            sNextCol = DatRow.Item(ItDtRow.ExcelColNames(idx)).ToString
                            sheet.AddMacroParameter(ItDtRow, iLn, True, CStr(idx), True)
                            sheet.AddMacroParameter(ItDtRow, iLn, True, sNextCol, False)
                        End If
                    Next

                    ' Finally add these parameters to first index only
                    If idx = sheet.IndexNumber Then
                        ' Runs in the last pass only. Index parameters use MacroCalls.Count before
                        ' this row's call is added, counting calls from all earlier passes. With
                        ' two calls already stored, the prefix gets 2; RowNr parameters get the
                        ' row position iLn.
                        For Each mePar As ExPar In sheet.MacroExtrList.Values
                            If mePar.Index Then
                                sheet.AddMacroParameter(mePar.Prefix & sheet.MacroCalls.Count)
                            ElseIf mePar.RowNr Then
                                sheet.AddMacroParameter(mePar.Prefix & iLn)
                            End If
                        Next
                    End If

                    ' Add the final EndMacro
                    sheet.AddMacroCall()

                    ' Update the written file
                    If idx = sheet.IndexNumber Then
                        Dim Out As String
                        ' An error outranks a warning. Example: one new error and two new warnings
                        ' on this row give "Error (1)".
                        If sheet.Errors.Count > ErrCnt Then
                            Out = "Error (" & sheet.Errors.Count - ErrCnt & ")"
                        ElseIf sheet.Warnings.Count > WarCnt Then
                            Out = "Warning (" & sheet.Warnings.Count - WarCnt & ")"
                        Else
                            Out = "OK"
                        End If
                        CLFList.Add(iLn, Out)
                    End If
NextRow:
                Next
            Next

            ' The line count is the last pass's count, while the compiled count totals all passes.
            Call reportToGUI(sheet.TableName, "Read " & iLn & " lines (compiled: " & iNbProc & ")")
            Return True

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "getMacroCalls error: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Read data file, parameters in a column"
    ''' <summary>
    ''' The table is loaded without a header, so row 0 holds the CLC keyword of each column and
    ''' column 0 holds the parameter names. Columns before the *End* mark that CLC_IsCompileLine
    ''' accepts each become one macro call. That call's parameters are looked up by name in column
    ''' 0, for every used DataRow definition.
    ''' </summary>
    Private Function compileSheetHorizontal(ByRef sheet As ClassNGConfigSourceSheet) As Boolean
        Dim sLineCLC As String
        Dim lColIdx As Integer

        Dim sLine As String = "line"
        Dim sColumn As String = "column"
        ' Bounds the column scan. An *End* at this column or later, or no *End* at all, fails the
        ' sheet.
        Const iMaxColumn As Integer = 255

        Try
            sheet.Data = False

            Call reportToGUI(sheet.TableName, "Start reading " & sColumn & "s from Configuration file")

            'Check if the required sheet is present
            If _DataFile.Sheets.Contains(sheet.TableName & "$", StringComparer.OrdinalIgnoreCase) Then
                sheet.Present = True
            Else
                If sheet.Required > 0 Then
                    sheet.Errors.Add("Sheet '" & sheet.TableName & "' missing in Datafile")
                    Call reportToGUI(sheet.TableName, "Error: Datasheet '" & sheet.TableName & "' not found!")
                    Return False
                Else
                    Call reportToGUI(sheet.TableName, "Optional datasheet '" & sheet.TableName & "' not present!")
                    Return True
                End If
            End If

            Call reportToGUI(sheet.TableName, "Check " & sLine & "s names (horizontal)...")

            sheet.Data = True

            For Each VaDtRowKvp As KeyValuePair(Of Integer, VAR_DATA_ROW) In sheet.VariDataRow
                VaDtRowKvp.Value.NbVa = 0
            Next


            'Get dataset for the config table
            Dim ds As DataSet = _DataFile.getTable(sheet.TableName, False)

            Dim iProgress As Integer = 0

            'Find the index of the lines to be checked
            Dim dtRw As DataRow           ' Used to handle rows one by one
            Dim lstColID As New List(Of Integer)
            Dim CLCModulo As Integer = iMaxColumn

            'Loop the column
            lColIdx = 0
            ' Row 0 is the CLC row whose cells decide which columns are compiled.
            dtRw = ds.Tables(0).Rows(0)

            For Each fld As Object In dtRw.ItemArray
                ' Compare with CLC column (should first with the CLC column)
                sLineCLC = fld.ToString()

                ' First check if it is the *End* mark...
                If String.Compare(sLineCLC, "*End*", True) = 0 Then
                    ' CLCModulo stays at iMaxColumn when no *End* is found. Both that case and an
                    ' *End* at column iMaxColumn or later are rejected below.
                    CLCModulo = lColIdx
                    Call reportToGUI(sheet.TableName, "*End* mark found in column '" & lColIdx & "'")
                    ' Columns after *End* are never examined.
                    Exit For
                End If

                ' The first cell must be exactly "CLC", ignoring case, or the sheet fails.
                If lColIdx = 0 Then
                    If String.Compare(sLineCLC, "CLC", True) <> 0 Then
                        sheet.Errors.Add("CLC Column not found in '" & sheet.TableName & "'")
                        Call reportToGUI(sheet.TableName, "CLC Column not found in '" & sheet.TableName & "'")
                        Return False
                    End If
                Else
                    ' Deal with empty file, cmd=COMMENT, and not first line repeating "CLC"
                    If CLC_IsCompileLine(sLineCLC, False, "") Then
                        Call reportToGUI(sheet.TableName, "Valid data column detected in column '" & lColIdx & "'")
                        lstColID.Add(lColIdx)
                    End If

                    If String.Compare(sLineCLC, "CLC", True) = 0 Then
                        sheet.Warnings.Add("CLC Row seems to have keyword CLC repeated in '" & sheet.TableName & "'")
                        Call reportToGUI(sheet.TableName, "Warning: CLC row seems to have keyword CLC repeated in sheet '" & sheet.TableName & "'")
                    End If

                End If

                lColIdx += 1
            Next

            'First check if mark *End* was present
            If CLCModulo >= iMaxColumn Then
                ' Example: *End* in column 5 leaves CLCModulo at 5 and passes; without *End*,
                ' CLCModulo stays at 255 and the sheet fails.
                sheet.Errors.Add("No *End* mark in columns in Configuration file, sheet '" & sheet.TableName & "'")
                Call reportToGUI(sheet.TableName, "Error: No *End* mark in sheet '" & sheet.TableName & "'")
                Return False
            End If

            onDefineProgress(0, lstColID.Count)
            iProgress = 0

            Dim sDataSheetValue As String
            Dim sUsrSheetValue As String
            Dim iRowNr As Integer
            Dim bFound As Boolean
            ' iLn holds a column index here, not a line number.
            For Each iLn As Integer In lstColID
                Call reportToGUI(sheet.TableName, "Parse column " & iProgress & " from '" & sheet.TableName & "'")

                'Loop definition rows
                For Each DtRow As KeyValuePair(Of Integer, DATA_ROW) In sheet.DataRow
                    ' Leave if no compile line...
                    If DtRow.Value.Used Then
                        bFound = False
                        sUsrSheetValue = ""
                        sDataSheetValue = ""
                        iRowNr = 0

                        'Loop lines in data sheet
                        For Each dsRow As DataRow In ds.Tables(0).Rows
                            'Parameter name, defined in data sheet
                            sUsrSheetValue = dsRow.Item(0).ToString
                            ' iRowNr becomes the 1-based row of the match. Without a match it ends
                            ' at the table's row count.
                            iRowNr += 1

                            ' The first row whose name cell matches, ignoring case, wins. Later
                            ' rows with the same name are ignored.
                            If String.Compare(DtRow.Value.Name, sUsrSheetValue, True) = 0 Then
                                'Found parameter, so get value from sheet
                                sDataSheetValue = dsRow.Item(iLn).ToString  'row(0)=name, row(1)=first column with data
                                bFound = True
                                Exit For
                            End If
                        Next

                        ' A missing optional row contributes an empty value silently. A missing
                        ' required row adds an error, but an empty parameter is still added.
                        If Not DtRow.Value.Opti Then
                            If Not bFound Then
                                sheet.Errors.Add("Row '" & DtRow.Value.Name & "' not found in Configuration file, sheet " & sheet.TableName)
                                Call reportToGUI(sheet.TableName, "Error: Row '" & DtRow.Value.Name & "' not found in Configuration file, sheet " & sheet.TableName)
                            End If
                        End If

                        ' Add the corresponding parameter to the macro
                        sheet.AddMacroParameter(DtRow.Value, iRowNr, True, sDataSheetValue, False)

                    End If
                Next

                ' Add the final EndMacro
                sheet.AddMacroCall()

                ' One progress step per compiled column, matching the 0-to-count range set above.
                iProgress += 1
                onProgress(iProgress)
            Next

            Return True

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "compileSheetHorizontal error: " & ex.Message)
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns True when compilation must stop: the sheet has errors, or an exception occurred
    ''' while merging. Errors are reported one by one; in that case warnings are merged without
    ''' being shown. Warnings alone are shown, merged and return False.
    ''' </summary>
    Private Function checkForSheetErrors(ByRef sheet As ClassNGConfigSourceSheet) As Boolean
        Try
            With sheet
                If .Errors.Count > 0 Then
                    newLogEvent(LogTypes.EROR, "Error in sheet '" & .TableName & "'")
                    For Each s As String In .Errors
                        _FatalErrors.Add(s)
                        reportToGUI(.TableName, "Error: " & s)
                    Next
                    If .Errors.Count > 0 Then
                        Call reportToGUI(.TableName, .Errors.Count & " errors in sheet '" & .TableName & "'")
                    End If
                    For Each s As String In .Warnings
                        _Warnings.Add(s)
                    Next
                    ' Any error makes compileConfig abandon the whole compilation.
                    Return True
                ElseIf .Warnings.Count > 0 Then
                    newLogEvent(LogTypes.WARN, .Warnings.Count & " warnings in sheet '" & .TableName & "'")
                    For Each s As String In .Warnings
                        _Warnings.Add(s)
                        reportToGUI(.TableName, "Warning: " & s)
                    Next
                    If .Warnings.Count > 0 Then
                        Call reportToGUI(.TableName, .Warnings.Count & " warnings in sheet '" & .TableName & "'")
                    End If
                Else
                    newLogEvent(LogTypes.TRCE, "Sheet '" & .TableName & "' parsed successfully")
                End If
            End With
            ' Also reached after the warnings-only branch, so warnings never stop compilation.
            Return False

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "checkForErrors error: " & ex.Message)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the file, since append is False, using the system default encoding. The sections
    ''' are written in a fixed order: header comment, version constant, include lines, start macros,
    ''' one block per present sheet, and the end macro.
    ''' </summary>
    Private Function writeOutputfile(ByVal sOutFile As String) As Boolean
        Dim FS As IO.StreamWriter

        Try
            newLogEvent(LogTypes.INFO, "Start writing to compiled file '" & sOutFile & "'")

            FS = New IO.StreamWriter(sOutFile, False, System.Text.Encoding.Default)

            ' Write Header to output file
            FS.WriteLine(";; ".PadRight(81, "-"c))
            FS.WriteLine(";; File generated by BELRAREX Configurator version " & sDisplayVersion)
            ' Date as day.month.year and time in 24-hour form, both taken from the clock at write
            ' time.
            FS.WriteLine(";; Compile time:" & vbTab & vbTab & Format(Now.Date, "dd.MM.yyyy") & "  " & Format(Now, "HH:mm:ss"))
            FS.WriteLine(";; Library definition file:" & vbTab & _Definition.DefinitionFile.FileName & " version " & _Definition.DefinitionFile.Version)
            FS.WriteLine(";; Configuration file:" & vbTab & vbTab & _Definition.ConfigurationFile)
            FS.WriteLine(";; Configuration reader:" & vbTab & GlobalSettings.Excel_AccessType.ToString)
            FS.WriteLine(";; ".PadRight(81, "-"c))
            FS.WriteLine("")

            ' Emits the configurator version as an assembler EQU constant.
            FS.WriteLine("NGC__Version" & vbTab & "EQU " & iDisplayVersion)
            FS.WriteLine("")

            ' Write include files
            If _Definition.DefinitionFile.Configuration.IncludeFiles.Count > 0 Then
                For Each sIncludeFile As String In _Definition.DefinitionFile.Configuration.IncludeFiles
                    FS.WriteLine("$include " & sIncludeFile)
                Next
            Else
                FS.WriteLine(";; No $include file specified")
            End If
            FS.WriteLine("")

            ' Write the startup macro(s)
            If _Definition.DefinitionFile.Configuration.StartMacros.Count > 0 Then
                For Each sLine As String In _Definition.DefinitionFile.Configuration.StartMacros
                    FS.WriteLine(sLine)
                Next
            Else
                FS.WriteLine(";; No StartMacro defined")
            End If
            FS.WriteLine("")

            ' Write the compiled file
            Dim SheetID As Integer
            Dim SheetCnfg As ClassNGConfigSourceSheet
            Dim sSheetName As String
            For Each SheetKvp As KeyValuePair(Of Integer, ClassNGConfigSourceSheet) In _Definition.DefinitionFile.Configuration.Sheets
                SheetID = SheetKvp.Key
                SheetCnfg = SheetKvp.Value
                With SheetCnfg
                    ' Only write sheet if really present in the config file...
                    If SheetCnfg.Present Then
                        Call newLogEvent(LogTypes.INFO, "Writing compiled file for sheet " & SheetID & ": " & SheetCnfg.TableName)
                        sSheetName = ";;Sheet " & SheetCnfg.TableName
                        FS.WriteLine()
                        FS.WriteLine(sSheetName)                            ' Must start with ";;"
                        ' The underline has the same length as the sheet line. For example,
                        ' ";;Sheet IO" has 10 characters, so the underline is ";;" followed by 8
                        ' asterisks.
                        FS.WriteLine(";;".PadRight(sSheetName.Length, "*"c))

                        ' Write the begin macros
                        For Each sLine As KeyValuePair(Of Integer, String) In SheetCnfg.MacroBM
                            FS.WriteLine(sLine.Value)
                        Next

                        ' Write the main macros
                        Dim iCtr As Integer = 0
                        For Each sLine As String In SheetCnfg.MacroCalls
                            ' CallText is keyed by the call's zero-based position. When present, a
                            ' symbol EQU line, a TEXT line and the quoted text go before that
                            ' call, followed by a blank line.
                            If SheetCnfg.CallText.ContainsKey(iCtr) Then
                                sSheetName = SheetCnfg.CallText(iCtr).TextSymb & vbTab & "EQU" & vbTab & "X"
                                FS.WriteLine(sSheetName)
                                sSheetName = "TEXT" & vbTab & SheetCnfg.CallText(iCtr).TextSymb & vbTab & """"""
                                FS.WriteLine(sSheetName)
                                sSheetName = vbTab & vbTab & vbTab & """" & SheetCnfg.CallText(iCtr).Text & """"
                                FS.WriteLine(sSheetName)

                                FS.WriteLine()
                            End If
                            ' With an empty MacroName, no call lines are written; only the call
                            ' texts and the begin and end macros appear.
                            If SheetCnfg.MacroName.Length > 0 Then
                                sSheetName = SheetCnfg.MacroName & "(" & sLine & ")"
                                FS.WriteLine(sSheetName)
                            End If
                            iCtr += 1
                        Next

                        ' Write the end macros
                        For Each sLine As KeyValuePair(Of Integer, String) In SheetCnfg.MacroAM
                            FS.WriteLine(sLine.Value)
                        Next

                    End If
                End With
            Next

            ' Write the end macros
            If _Definition.DefinitionFile.Configuration.EndMacro.Length > 0 Then
                FS.WriteLine(_Definition.DefinitionFile.Configuration.EndMacro)
            Else
                FS.WriteLine(";; No EndMacro defined")
            End If

            newLogEvent(LogTypes.INFO, "Finished writing to compiled file")

            ' The Finally block closes the writer again on every path; a second Close on a
            ' StreamWriter has no effect.
            FS.Close()
            Return True

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "writeOutputfile error: " & ex.Message)
            Return False
        Finally
            ' FS stays Nothing when the constructor throws, for example when the path cannot be
            ' opened; the check covers that case.
            If Not IsNothing(FS) Then FS.Close()
        End Try
    End Function

    ''' <summary>
    ''' Builds the workbook path and creates the reader with the configured access type. With the
    ''' ExcelApp access type and save-before-compile set, the workbook is saved first. getSheets
    ''' then fills the sheet list the parsers check. Only the save failure records a fatal error
    ''' here; other failures make Execute add its generic "Compilation failed".
    ''' </summary>
    Private Function OpenConfigurationFile() As Boolean
        Try
            Dim sFileName As String = IO.Path.Combine(_Definition.ConfigurationFileDir, _Definition.ConfigurationFile)
            'Open the file
            _DataFile = New ClassExcel(sFileName, GlobalSettings.Excel_AccessType)

            Call reportToGUI("-", "Using " & GlobalSettings.Excel_AccessType.ToString & " for accessing Excel file ' " & sFileName & "'")

            ' "And" evaluates both settings; saving is attempted only for the ExcelApp access
            ' type.
            If GlobalSettings.Excel_SaveBeforeCompile And GlobalSettings.Excel_AccessType = AccessTypes.ExcelApp Then
                ' Attempt to save file if asked to do so
                If _DataFile.saveExcelFile Then
                    Call reportToGUI("-", "Configuration file successfully saved (or it is not open)")
                Else
                    Call reportToGUI("-", "Error: Configuration file could not be saved!")
                    _FatalErrors.Add("Configuration file could not be saved!")
                    Return False
                End If
            Else
                Call reportToGUI("-", "Configuration file will not be saved due to option...")
            End If


            ' Fills _DataFile.Sheets, which both parsers search with a trailing "$".
            If _DataFile.getSheets Then
                newLogEvent(LogTypes.INFO, "Configuration file has " & _DataFile.Sheets.Count & " sheets")
            Else
                newLogEvent(LogTypes.EROR, "Configuration file could not be opened!")
                Return False
            End If

            Return True

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OpenConfigurationFile error: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decides in order: an empty or "__EMPTY__" CLC never compiles, and "*" always compiles.
    ''' Otherwise the first enabled CLS whose key occurs in the uppercased CLC text decides. Without
    ''' CLN that match returns True; with CLN the CLS's CheckCLN result is returned. For example, "
    ''' * " trims to "*" and compiles whatever the CLN says.
    ''' </summary>
    Private Function CLC_IsCompileLine(ByVal sFileCLC As String, ByVal bUseCLN As Boolean, ByVal sFileCLN As String) As Boolean
        Try
            Dim sUseCLC As String = sFileCLC.Trim.ToUpper
            ' The trimmed, uppercased CLC is compared, so "__empty__" with surrounding spaces also
            ' counts as empty.
            If String.Compare(sUseCLC, "__EMPTY__".ToUpper) = 0 Then
                sUseCLC = ""
            End If
            Dim sUseCLN As String
            ' CLN is compared as given, without trimming or uppercasing.
            If String.Compare(sFileCLN, "__EMPTY__".ToUpper) = 0 Then
                sUseCLN = ""
            Else
                sUseCLN = sFileCLN
            End If

            If sUseCLC.Length = 0 Then
                Return False
            End If
            If String.Compare(sUseCLC, "*") = 0 Then
                Return True
            End If

            ' Check CLC
            For Each C As KeyValuePair(Of String, ClassCLS) In _Definition.CLSList
                ' Skip disabled CLS
                If Not C.Value.Enabled Then
                    Continue For
                End If
                ' CLC and no CLN
                If sFileCLC.ToUpper.Contains(C.Key) Then
                    If bUseCLN Then
                        ' The first matching enabled key settles the result. A False from CheckCLN
                        ' is returned without trying later keys.
                        Return C.Value.CheckCLN(sUseCLN)
                    Else
                        Return True
                    End If
                End If
            Next

            ' A CLC that matches no enabled key is not compiled.
            Return False

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "CLC_IsCompileLine error: " & ex.Message)
            Return False
        End Try
    End Function

End Class
