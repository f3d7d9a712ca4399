' Drives Excel through COM so the program can work with one workbook. The constructor attaches to
' a running Excel or starts a new one. It reuses the workbook if that file is already open, or
' else opens it, and it records every workbook open at that moment as one to keep open.
' SelectSheet sets the shared current worksheet and range that the readers and writers then
' overwrite. getTableVertical and getTableHorizontal copy a block bounded by a "CLC" header and an
' "*End*" marker into a DataSet of string columns, and ClearCLF and WriteCLF overwrite the column
' headed "CLF" and flag the workbook for saving. Callers construct the object, check Ready, do
' their work, then call CloseFile, which saves and closes only a workbook this object opened and
' quits Excel only if nothing else was open.
Option Explicit On
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Globalization
Imports System.Data.OleDb


''' <summary>
''' Apart from the constructor and the shared helpers, every member works on the workbook opened
''' here and checks Ready, either directly or through SelectSheet, so it does nothing useful after
''' construction fails or after CloseFile has cleared FileName.
''' </summary>
Public Class ClassExcelAutomation

    ' *******************************************************
    ' General Declarations and Constructor Code for Class
    Dim m_Sheets As New List(Of String)
    ''' <summary>
    ''' This can be the user's own running Excel rather than an instance created here, which is why
    ''' CloseFile quits it only when no workbooks were open at construction.
    ''' </summary>
    Dim m_xlApp As Excel.Application
    ''' <summary>
    ''' The target workbook, either reused from the running instance or opened by the constructor.
    ''' </summary>
    Dim m_Workbook As Workbook
    ''' <summary>
    ''' m_Worksheet and m_Range are shared cursor state. SelectSheet sets them and each reader or
    ''' writer overwrites them, so every method selects its own sheet before using them.
    ''' </summary>
    Dim m_Worksheet As Worksheet
    Dim m_Range As Range

    ' Class globals for automation control
    Dim m_WorkBooksToKeepOpen As New List(Of String)
    ''' <summary>
    ''' ClearCLF and WriteCLF set this to True. CloseFile reads it only for a workbook it is about
    ''' to close, so a kept-open workbook is never saved there and needs saveExcelFile instead.
    ''' </summary>
    Dim m_SaveBeforeClosing As Boolean = False
    ' File handle
    Friend ReadOnly Property FileName As String = ""

    ' Ready flag; checks to make sure the file is open 
    Friend ReadOnly Property Ready() As Boolean
        Get
            ' Ready reflects only whether FileName is non-empty. The constructor sets it, and it
            ' is cleared on constructor failure and by CloseFile. It does not check that the
            ' workbook is still open in Excel.
            If FileName.Length > 0 Then Return True
            Return False
        End Get
    End Property
    ' Read-only list of the current sheets in the opened workbook
    Friend ReadOnly Property Sheets As List(Of String)
        Get
            ' Returns the current list object. getSheets replaces it with a new list, so a
            ' reference taken earlier keeps the old names.
            Return m_Sheets
        End Get
    End Property
    ''' <summary>
    ''' Setting this to False after a write makes CloseFile close the workbook without calling Save.
    ''' </summary>
    Friend Property SaveBeforeClosing As Boolean
        Get
            Return m_SaveBeforeClosing
        End Get
        Set(value As Boolean)
            m_SaveBeforeClosing = value
        End Set
    End Property
    ' Constructor; initializes class-level
    ' variables, and opens Excel (if needed)
    ' to access the named workbook
    Public Sub New(ByVal sFileName As String)
        ' Only a missing file throws. Any other failure below is logged and leaves the object with
        ' Ready False, so callers must check Ready after construction.
        If System.IO.File.Exists(sFileName) Then
            ' The backing field is assigned because the property is read-only. It is set before
            ' the open attempt so the name can be logged, and it is reset on failure.
            _FileName = sFileName
            newLogEvent(LogTypes.INFO, "Opening Excel file '" & FileName & "'...", "")
            Try
                ' See if Excel is running -- if not, create instance 
                Try
                    ' GetObject with no path attaches to a running instance and throws when none
                    ' exists, which leaves m_xlApp Nothing.
                    m_xlApp = GetObject(, "Excel.Application")
                Catch ex As Exception
                    newLogEvent(LogTypes.INFO, "ExcelAuto didn't find a running Excel.Application instance", "")
                End Try
                If IsNothing(m_xlApp) Then
                    ' This culture change is applied only when a new instance is created, and it
                    ' persists for the rest of the thread, affecting later formatting and parsing
                    ' on it.
                    System.Threading.Thread.CurrentThread.CurrentCulture = _
                        New System.Globalization.CultureInfo("en-US")
                    m_xlApp = New Excel.ApplicationClass
                End If

                m_xlApp.DisplayAlerts = True
                ' This hides even an attached user instance. CloseFile and the error path below
                ' make it visible again when workbooks remain open.
                m_xlApp.Visible = False
                ' Check to see if a WB with the same name is already open
                ' If it is, use that WB; otherwise, open it
                Dim iWBCount = m_xlApp.Workbooks.Count
                ' Every workbook open at this point, including the target if it was already open,
                ' is added to the keep-open list. A workbook opened later on by Workbooks.Open is
                ' not in the list, so it is the only kind CloseFile will close.
                For iWB = 1 To iWBCount
                    ' The comparison is on full path text, ignoring case. The passed name must be
                    ' in the same absolute form Excel reports, or no match is found and the file
                    ' is opened through Workbooks.Open.
                    If String.Compare(m_xlApp.Workbooks(iWB).FullName, FileName, True) = 0 Then
                        Try
                            m_Workbook = m_xlApp.Workbooks(iWB)
                        Catch ex As Exception
                            Exit Sub
                        End Try
                    End If
                    ' Now that it is open (or created) add the WB to the list to keep open
                    m_WorkBooksToKeepOpen.Add(m_xlApp.Workbooks(iWB).FullName)
                Next
                If IsNothing(m_Workbook) Then
                    m_Workbook = m_xlApp.Workbooks.Open(FileName)
                End If
                newLogEvent(LogTypes.INFO, "Detected " & m_WorkBooksToKeepOpen.Count & " workbooks to keep open...", "")
            Catch ex As Exception
                newLogEvent(LogTypes.EROR, "ExcelAuto.New error (file is not open): " & ex.Message, "")
                Try
                    ' Excel is quit only when no workbook is open in it, as in CloseFile; a running
                    ' instance with the user's workbooks is shown again instead.
                    If Not IsNothing(m_xlApp) Then
                        If m_xlApp.Workbooks.Count = 0 Then m_xlApp.Quit() Else m_xlApp.Visible = True
                    End If
                Catch
                End Try
                ' FileName is cleared after the releases, so Ready returns False and all later
                ' calls do nothing.
                ReleaseObject(m_xlApp)
                ReleaseObject(m_Workbook)
                _FileName = ""
            End Try
        Else
            Throw New ArgumentException("ExcelAuto New error: The passed file '" & sFileName & "' does not exist")
        End If
    End Sub
    ''' <summary>
    ''' Performs a case-insensitive linear search of the names captured by the constructor. Any
    ''' exception is treated as "not kept open".
    ''' </summary>
    Private Function IsWBToKeepOpen(ByVal sTestFile As String) As Boolean
        Try
            For Each wb As String In m_WorkBooksToKeepOpen
                If String.Compare(wb, sTestFile, True) = 0 Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads name/value pairs from the "NGC-Global" sheet into the ByRef arguments. Arguments whose
    ''' names are absent keep whatever value the caller passed.
    ''' </summary>
    Friend Function getLibraryInfo(ByRef LibKey As String, ByRef LibName As String, ByRef LibUserInfo As String, ByRef sError As String) As Boolean
        Try
            Dim sParam As String
            Dim sValue As String
            Dim bFileFound As Boolean = False
            If SelectSheet("NGC-Global") Then
                m_Range = m_Worksheet.Range("A1", "B10")
                Dim arrayValue As Object(,) = m_Range.Value
                ' A1:B10 yields 20 cells, so Length / 2 gives 10 rows, with the name in column A
                ' and the value in column B.
                For i As Integer = 1 To arrayValue.Length / 2
                    If IsNothing(arrayValue(i, 1)) Then sParam = "" Else sParam = arrayValue(i, 1).ToString
                    If IsNothing(arrayValue(i, 2)) Then sValue = "" Else sValue = arrayValue(i, 2).ToString
                    ' Only names of 1 to 19 characters before trimming are matched, after trimming
                    ' and lowercasing. A later row with the same name overwrites an earlier one.
                    If sParam.Length > 0 And sParam.Length < 20 Then
                        Select Case sParam.Trim.ToLower
                            Case "filename"
                                LibKey = sValue
                                bFileFound = True
                            Case "appname"
                                LibName = sValue
                            Case "userinfo"
                                LibUserInfo = sValue
                        End Select
                    End If
                Next
            End If
            ' Returns True only when a "filename" row was seen. A missing sheet returns False
            ' without setting sError.
            Return bFileFound
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.getLibraryInfo error: " & ex.Message, "")
            sError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other methods, this one throws on a COM failure, and its callers in this class
    ''' catch it.
    ''' </summary>
    Public Function SelectSheet(ByVal SheetName As String) As Boolean

        Dim wsSheet As Worksheet
        ' Loops through worsheets looking for a name match.  If found, that
        ' worksheet becomes the current sheet, cell A1 is selected, and the
        ' function returns true on success.
        '
        ' The passed SheetName excludes the "$" (e.g. Sheet1, instead of Sheet1$)
        Try
            If Not Me.Ready() Then Return False
            For Each wsSheet In m_Workbook.Sheets
                ' Case is ignored, as Excel does for sheet names.
                If String.Compare(wsSheet.Name, SheetName, True) = 0 Then
                    ' The first matching sheet becomes the shared current sheet that the table
                    ' readers and CLF writers use after this call returns.
                    m_Worksheet = wsSheet
                    m_Worksheet.Activate()
                    m_Range = m_Worksheet.Range("A1", "A1")
                    Return True
                End If
            Next

            Return False

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto SelectSheet error: " & ex.Message, "")
            Throw New Exception("ExcelAuto SelectSheet error: " & ex.Message)
        End Try

    End Function

    Friend Function getSheets() As Boolean
        ' Lists the worksheets in the current workbook
        Dim wsSheet As Worksheet
        Try
            ' reset the Sheets list
            m_Sheets = New List(Of String)
            ' Return False if the worksheet is not ready
            If Me.Ready() = False Then Return False
            ' Each name gets a trailing "$", so an entry must have it stripped before being passed
            ' to SelectSheet.
            For Each wsSheet In m_Workbook.Sheets
                m_Sheets.Add(wsSheet.Name & "$")
            Next
            ' When Ready is False the list has already been emptied before False is returned.
            If m_Sheets.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.getSheets error: " & ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads a table whose columns are defined by the headers in row 1 and whose length is set by
    ''' an "*End*" marker in the column headed "CLC".
    ''' </summary>
    Friend Function getTableVertical(ByVal sSheet As String) As DataSet
        Try
            If Me.Ready = False Then Return New DataSet
            Dim iParamCol As Integer = -1
            Dim MaxCols As Integer = 1
            Dim MaxDataRows As Integer = 10000
            Dim iRegMax As Integer = 1
            Dim thiscol As Integer = 1
            Dim thisrow As Integer = 1
            Dim sTemp As String
            Dim sAddr1, sAddr2, sCell, sValue As String
            Dim sData As New DataSet
            Dim dt As New DataTable
            Dim dc As DataColumn
            Dim dr As DataRow
            Dim dColumnEncoder As New Dictionary(Of Integer, String)

            ' Access the "parameter names" sheet to collect register names
            If SelectSheet(sSheet) Then
                ' Get maximum count of registers that are defined
                ' in the definitions sheet
                m_Range = m_Worksheet.Range("A1", "AZ1")
                ' A1:AZ1 yields 52 header cells, indexed as arrayValue(1, column).
                Dim arrayValue As Object(,) = m_Range.Value
                iRegMax = 1
                ' iRegMax ends on the last non-empty header. Blank headers before it still count
                ' as columns.
                For thiscol = 1 To arrayValue.Length
                    If Not IsNothing(arrayValue(1, thiscol)) Then
                        iRegMax = thiscol
                    End If
                Next
                ' Loop through names one by one and load them into the datatable column
                For thiscol = 1 To iRegMax
                    ' Every column up to iRegMax is named F<n> by position, blank or not, so the
                    ' header text is never the DataTable column name. MaxCols also ends equal to
                    ' iRegMax.
                    dc = New DataColumn("F" & thiscol)
                    dt.Columns.Add(dc)
                    If IsNothing(arrayValue(1, thiscol)) Then
                    Else
                        sTemp = arrayValue(1, thiscol).ToString
                        MaxCols = thiscol
                        ' The header is not trimmed and the loop doesn't stop, so the last column
                        ' headed "CLC" wins.
                        If String.Compare(sTemp, "CLC", True) = 0 Then
                            iParamCol = thiscol
                        End If
                    End If
                    ' The key is the column count after the add, which equals thiscol, so it
                    ' doubles as the array column index below.
                    dColumnEncoder.Add(dt.Columns.Count, "F" & thiscol)
                Next

                ' Process the command line table rows; look for the "end of table" marker
                If iParamCol > 0 Then
                    ' This scans the CLC column from row 2 down to row 10000, and array index
                    ' thisrow corresponds to sheet row thisrow + 1.
                    sAddr1 = GetCellAddressA1(2, iParamCol)
                    sAddr2 = GetCellAddressA1(MaxDataRows, iParamCol)
                    m_Range = m_Worksheet.Range(sAddr1, sAddr2)
                    Dim arrCLCValue As Object(,) = m_Range.Value
                    For thisrow = 1 To arrCLCValue.Length
                        If Not IsNothing(arrCLCValue(thisrow, 1)) Then
                            sValue = arrCLCValue(thisrow, 1).ToString
                            If String.Compare(sValue.Trim, "*End*", True) = 0 Then
                                ' For example, a marker at sheet row 6 gives thisrow 5, so
                                ' MaxDataRows is 5 and the read below ends at row 6. Without a
                                ' marker it stays 10000 and the read runs to row 10001.
                                MaxDataRows = thisrow
                                Exit For
                            End If
                        End If
                    Next

                    ' Read the table from the spreadsheet
                    sAddr1 = GetCellAddressA1(1, 1)
                    ' The read starts at row 1 and ends on the marker row. The first DataTable row
                    ' therefore holds the header texts, and the last one holds the marker row.
                    sAddr2 = GetCellAddressA1(MaxDataRows + 1, MaxCols)
                    m_Range = m_Worksheet.Range(sAddr1, sAddr2)
                    Dim arrTableValue As Object(,) = m_Range.Value
                    ' populate the datatable object 
                    Dim iMaxRow As Integer = arrTableValue.Length / MaxCols
                    For thisrow = 1 To iMaxRow
                        dr = dt.NewRow
                        For Each col As KeyValuePair(Of Integer, String) In dColumnEncoder
                            If IsNothing(arrTableValue(thisrow, col.Key)) Then
                                sCell = ""
                            Else
                                sCell = CType(arrTableValue(thisrow, col.Key), String)
                            End If
                            dr(col.Value) = sCell
                        Next
                        dt.Rows.Add(dr)
                    Next
                End If
            End If
            ' A missing sheet yields a table with no columns, and a missing CLC header yields
            ' columns with no rows. An exception instead returns a DataSet with no table at all,
            ' so callers should check Tables.Count.
            sData.Tables.Add(dt)
            Return sData
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.getTable error: " & ex.Message, "")
            Return New DataSet
        End Try
    End Function
    ''' <summary>
    ''' Reads a table laid out in rows: the row whose column A is "CLC" holds the marker that limits
    ''' the width, and the last non-empty cell in column A limits the height.
    ''' </summary>
    Friend Function getTableHorizontal(ByVal sSheet As String) As DataSet
        Try
            If Me.Ready = False Then Return New DataSet
            Dim iParamRow As Integer = 1
            Dim MaxCols As Integer = 26
            Dim iRegMax As Integer = 1
            Dim thiscol As Integer = 1
            Dim thisrow As Integer = 1
            Dim sTemp, sParam, sValue, sCell As String
            Dim sAddr1, sAddr2 As String
            Dim sData As New DataSet
            Dim dt As New DataTable
            Dim dc As DataColumn
            Dim dr As DataRow
            Dim dColumnEncoder As New Dictionary(Of Integer, String)

            ' Access the "parameter names" sheet to collect register names
            If SelectSheet(sSheet) Then
                ' Get maximum count of registers that are defined
                ' in the definitions sheet
                m_Range = m_Worksheet.Range("A1", "A1000")
                ' A1:A1000 yields 1000 cells. iParamRow ends on the last "CLC" row and iRegMax on
                ' the last non-empty row. iParamRow defaults to 1, so the test below is always
                ' true and row 1 is scanned when no "CLC" exists.
                Dim arrayValue As Object(,) = m_Range.Value
                For thisrow = 1 To arrayValue.Length
                    If Not IsNothing(arrayValue(thisrow, 1)) Then
                        sTemp = arrayValue(thisrow, 1).ToString
                        If String.Compare(sTemp, "CLC", True) = 0 Then
                            iParamRow = thisrow
                        End If
                        iRegMax = thisrow
                    End If
                Next
                ' Loop through names one by one and load them into the datatable column
                If iParamRow > 0 Then
                    ' This scans columns A to Z of the CLC row, because MaxCols starts at 26.
                    sAddr1 = GetCellAddressA1(iParamRow, 1)
                    sAddr2 = GetCellAddressA1(iParamRow, MaxCols)
                    m_Range = m_Worksheet.Range(sAddr1, sAddr2)
                    Dim arrCLCValue As Object(,) = m_Range.Value
                    For thiscol = 1 To arrCLCValue.Length
                        ' A column L<n> is added for each cell scanned, including the marker cell.
                        ' Without a marker all 26 are added and MaxCols stays 26.
                        sParam = "L" & thiscol
                        dc = New DataColumn(sParam)
                        dt.Columns.Add(dc)
                        dColumnEncoder.Add(dt.Columns.Count, sParam)
                        If IsNothing(arrCLCValue(1, thiscol)) Then
                        Else
                            sValue = arrCLCValue(1, thiscol).ToString
                            If String.Compare(sValue.Trim, "*End*", True) = 0 Then
                                MaxCols = thiscol
                                Exit For
                            End If
                        End If
                    Next

                    ' Read the table from the spreadsheet
                    sAddr1 = GetCellAddressA1(1, 1)
                    ' For example, with CLC at row 3, "*End*" in E3 and the last non-empty A cell
                    ' at row 8, the range is A1:E9, giving 9 rows of columns L1 to L5. The extra
                    ' row past the last non-empty A cell is included.
                    sAddr2 = GetCellAddressA1(iRegMax + 1, MaxCols)
                    m_Range = m_Worksheet.Range(sAddr1, sAddr2)
                    Dim arrTableValue As Object(,) = m_Range.Value
                    ' populate the datatable object 
                    For thisrow = 1 To arrTableValue.Length / MaxCols
                        dr = dt.NewRow
                        For Each col As KeyValuePair(Of Integer, String) In dColumnEncoder
                            If IsNothing(arrTableValue(thisrow, col.Key)) Then
                                sCell = ""
                            Else
                                sCell = CType(arrTableValue(thisrow, col.Key), String)
                            End If
                            dr(col.Value) = sCell
                        Next
                        dt.Rows.Add(dr)
                    Next
                End If
            End If
            sData.Tables.Add(dt)
            Return sData
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.getTable error: " & ex.Message, "")
            Return New DataSet
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing when either index is below 1, which makes a later Range call fail inside the
    ''' caller's Try. Returns "A1" if an exception occurs here.
    ''' </summary>
    Friend Shared Function GetCellAddressA1(ByVal iRow As Integer, ByVal iCol As Integer) As String
        ' Convert real values to an address reference
        ' numerical row value to numeric column value
        Try
            If iRow < 1 OrElse iCol < 1 Then Return Nothing

            If iCol < 27 Then
                Dim sChar As New Char
                ' Column 1 plus 64 gives character code 65, which is "A", so column 3 becomes "C"
                ' and row 5 gives "C5".
                sChar = Convert.ToChar(iCol + 64)
                Return String.Format("{0}{1}", sChar.ToString, iRow)
            Else
                Dim iCol1 As Integer
                Dim iCol2 As Integer
                ' Compute the lead and trail letters
                iCol1 = Math.DivRem(iCol - 1, 26, iCol2)
                ' Create string of <lead-letter><trail-letter>
                Return String.Format("{0}{1}{2}", Convert.ToChar(iCol1 + 64).ToString, Convert.ToChar(iCol2 + 65).ToString, iRow)
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.GetCellAddressA1 error: " & ex.Message, "")
            Return "A1"
        End Try
    End Function
    ''' <summary>
    ''' Blanks the cells below the first "CLF" header in A1:Z1, covering rows 2 to iLastLine + 1.
    ''' </summary>
    Friend Function ClearCLF(ByVal sTableName As String, ByVal sColExcelName As String, ByVal iLastLine As Integer) As Boolean
        Try
            Dim sParam As String
            Dim sAddr1, sAddr2 As String
            Dim iParamCol = 0
            If SelectSheet(sTableName) Then
                m_Range = m_Worksheet.Range("A1", "Z1")
                Dim arrCLCValue As Object(,) = m_Range.Value
                For thiscol = 1 To arrCLCValue.Length
                    If Not IsNothing(arrCLCValue(1, thiscol)) Then
                        sParam = arrCLCValue(1, thiscol).ToString
                        If String.Compare(sParam, "CLF", True) = 0 Then
                            iParamCol = thiscol
                            Exit For
                        End If
                    End If
                Next
                If iParamCol > 0 Then
                    sAddr1 = GetCellAddressA1(2, iParamCol)
                    sAddr2 = GetCellAddressA1(iLastLine + 1, iParamCol)
                    m_Range = m_Worksheet.Range(sAddr1, sAddr2)
                    ' A one-cell range gives a single value, not an array.
                    Dim oValue As Object = m_Range.Value
                    ' The fallback array uses lower bound 1 to match the 1-based arrays Excel
                    ' returns, so index (1, 1) is valid for a single cell.
                    Dim arrValue As Object(,) = If(TypeOf oValue Is Object(,), oValue, Array.CreateInstance(GetType(Object), {1, 1}, {1, 1}))
                    For row = 1 To arrValue.Length
                        arrValue(row, 1) = ""
                    Next
                    ' The whole block is written back in one COM call. The save flag makes
                    ' CloseFile save it if CloseFile closes the workbook.
                    m_Range.Value = arrValue
                    m_SaveBeforeClosing = True
                End If
            End If
            ' Returns True even when the sheet or the CLF column is missing. Only an exception
            ' gives False.
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.ClearCLF error: " & ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' CLFList keys are sheet row numbers, with row 2 as the first data row. The dictionary is read
    ''' but not changed.
    ''' </summary>
    Friend Function WriteCLF(ByVal sTableName As String, ByRef CLFList As SortedDictionary(Of Integer, String), iLastLine As Integer) As Boolean
        ' Writes a column of data to the CLF table.
        ' This data is in the form of a sorted dictionary (hence the ordering)
        Dim sParam As String
        Dim sValue, sAddr1, sAddr2 As String
        Dim iParamCol As Integer
        Try
            If SelectSheet(sTableName) Then
                m_Range = m_Worksheet.Range("A1", "Z1")
                Dim arrCLCValue As Object(,) = m_Range.Value
                For thiscol = 1 To arrCLCValue.Length
                    If Not IsNothing(arrCLCValue(1, thiscol)) Then
                        sParam = arrCLCValue(1, thiscol).ToString
                        If String.Compare(sParam, "CLF", True) = 0 Then
                            iParamCol = thiscol
                            Exit For
                        End If
                    End If
                Next
                If iParamCol > 0 Then
                    sAddr1 = GetCellAddressA1(2, iParamCol)
                    sAddr2 = GetCellAddressA1(iLastLine + 1, iParamCol)
                    m_Range = m_Worksheet.Range(sAddr1, sAddr2)
                    ' A one-cell range gives a single value, not an array.
                    Dim oValue As Object = m_Range.Value
                    Dim arrValue As Object(,) = If(TypeOf oValue Is Object(,), oValue, Array.CreateInstance(GetType(Object), {1, 1}, {1, 1}))
                    ' For example, with iLastLine 3 and CLFList {2:"a", 4:"b"}, rows 2 to 4 get
                    ' "a", "" and "b". "End" goes into row 4 only when there is no key for it.
                    ' Keys outside this range are ignored.
                    For row = 2 To iLastLine + 1
                        If CLFList.ContainsKey(row) Then
                            sValue = CLFList.Item(row)
                        Else
                            If row = iLastLine + 1 Then sValue = "End" Else sValue = ""
                        End If
                        ' Array row 1 is sheet row 2, hence row - 1.
                        arrValue(row - 1, 1) = sValue
                    Next
                    m_Range.Value = arrValue
                    m_SaveBeforeClosing = True
                Else
                    ' A missing CLF column returns False, while a missing sheet falls through and
                    ' returns True.
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.WriteCLF error: " & ex.Message, "")
            Return False
        End Try
    End Function

    Friend Function saveExcelFile() As Boolean
        Try
            Try
                If Not Ready Then Return False
                ' Check to see if the filename matches; if so save it
                ' otherwise it automatically saves to a different filename
                Dim iWBCount = m_xlApp.Workbooks.Count
                ' Returns True even when no open workbook matches FileName and nothing is saved.
                For iWB = 1 To iWBCount
                    If String.Compare(m_xlApp.Workbooks(iWB).FullName, FileName, True) = 0 Then
                        Try
                            newLogEvent(LogTypes.INFO, "Saving Excel file '" & FileName & "'", "")
                            ' Alerts are turned off only around Save, so Excel prompts nothing
                            ' while saving.
                            m_xlApp.DisplayAlerts = False
                            m_xlApp.Workbooks(iWB).Save()
                            m_xlApp.DisplayAlerts = True
                        Catch ex As Exception
                            newLogEvent(LogTypes.EROR, "saveExcelFile error:  " & ex.Message, "")
                            Return False
                        End Try
                    End If
                Next
                Return True
            Catch ex As Exception
                newLogEvent(LogTypes.EROR, "ExcelAuto.saveExcelFile error while saving: " & ex.Message, "")
                Return False
            End Try
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.saveExcelFile error : " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Releases a COM wrapper and forces a garbage collection, which is needed to let Excel's
    ''' process end once all references are gone.
    ''' </summary>
    Private Sub ReleaseObject(ByVal obj As Object)
        Try
            If Not IsNothing(obj) Then
                ' ReleaseComObject decrements the wrapper's reference count. The caller's field
                ' still refers to the released wrapper and must not be used afterwards.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
                obj = Nothing
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.releaseObject error : " & ex.Message, "")
            obj = Nothing
        Finally
            ' A collection runs on every call, even when obj is Nothing.
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Saves and closes the workbook if this object opened it, releases the COM references, and
    ''' quits or re-shows Excel. The object is unusable afterwards.
    ''' </summary>
    Friend Function CloseFile() As Boolean
        Try
            If Not IsNothing(m_xlApp) Then
                Try
                    If Not IsNothing(m_Workbook) Then
                        ' Only close the workbook if it isn't in the list of things to skip
                        If IsWBToKeepOpen(m_Workbook.FullName) = False Then
                            m_xlApp.DisplayAlerts = False
                            If m_SaveBeforeClosing Then
                                newLogEvent(LogTypes.INFO, "Saving file " & m_Workbook.FullName & " (SaveBeforeClosing is set)", "")
                                m_Workbook.Save()
                            End If
                            newLogEvent(LogTypes.INFO, "Closing file " & m_Workbook.FullName, "")
                            ' Alerts are off here, so Excel shows no prompt on close.
                            m_Workbook.Close()
                            m_xlApp.DisplayAlerts = True
                        Else
                            newLogEvent(LogTypes.INFO, "Keep file " & m_Workbook.FullName & " open", "")
                        End If
                    End If
                    ReleaseObject(m_Workbook)
                    ReleaseObject(m_Worksheet)
                    ReleaseObject(m_Range)
                    ' Close Excel if there is no book still open from any source
                    If Ready Then
                        ' if there are no workbooks that you want to keep open then close the session
                        If m_WorkBooksToKeepOpen.Count = 0 Then
                            newLogEvent(LogTypes.INFO, "Closing Excel Automation", "")
                            m_xlApp.Quit()
                        Else
                            m_xlApp.Visible = True
                            newLogEvent(LogTypes.INFO, "Release Excel Auomation references (keep " & m_WorkBooksToKeepOpen.Count & " files open", "")
                        End If
                    End If
                    ReleaseObject(m_xlApp)

                Catch ex As Exception
                    newLogEvent(LogTypes.EROR, "ClassExcelApplication Cleanup error : " & ex.Message, "")
                    m_xlApp = Nothing
                Finally
                    GC.Collect()
                    ' Clearing FileName makes Ready False for every later call.
                    _FileName = ""
                End Try

            End If
            ' Errors in the inner block are logged and still return True.
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ExcelAuto.CloseFile error: " & ex.Message, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns Excel's major version as an integer, or 0 when Excel can't be started.
    ''' </summary>
    Friend Shared Function testExcelApplication() As Integer
        ' Launches Excel to find out if it is valid
        ' If it is, grab the version number
        Dim iVers As Integer = 0
        Dim xlApp As Excel.Application = Nothing
        Try
            ' CreateObject starts a new instance rather than attaching to a running one, so a
            ' user's open Excel is not quit in the Finally block.
            xlApp = CreateObject("Excel.application")
            ' Val reads the leading number of the Version text and gives 0 if the text doesn't
            ' start with a number.
            iVers = Val(xlApp.Version)
            Return iVers
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "testExcelApplication: Could not find Excel Application : " & ex.Message, "")
            Return 0
        Finally
            ' Finally runs after the Return, so the instance is quit and released on success as
            ' well as on failure.
            If Not xlApp Is Nothing Then
                Try
                    xlApp.Quit()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(xlApp)
                    xlApp = Nothing
                Catch ex As Exception
                    newLogEvent(LogTypes.EROR, "ExcelAuto.testExcelApplication Cleanup error : " & ex.Message, "")
                    xlApp = Nothing
                Finally
                    GC.Collect()
                End Try
            End If
        End Try
    End Function

End Class
