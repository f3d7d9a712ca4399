''' <summary>
''' Holds the state gathered for one worksheet and turns cell values into comma-separated macro call
''' text. Cells enter through the first AddMacroParameter overload, which sends them through
''' FormatDataCell and FormatOneParameter; these choose a rendering by the row's Form (hex, quoted
''' text, scaled integer, IP address and others) and return a piece that starts with a comma. Pieces
''' build up in MacroCallParam, counted by MacroCallNbPar, until AddMacroCall moves the finished
''' text into MacroCalls and resets both. Text rows share TextSymbol, CallText and the private
''' per-index lists, so a symbol row must be formatted before the text rows that read it, and
''' problems are collected in Errors and Warnings rather than stopping the run.
''' </summary>
Class ClassNGConfigSourceSheet
    Friend ReadOnly Property TableName As String
    Friend Property CLCExcelName As String
    Friend Property CLNExcelName As String
    Friend Property CLFExcelName As String
    Friend Property Data As Boolean
    Friend Property Orientation As Orientations
    Friend Property ExcelIndex As Integer
    Friend Property LastParsedRow As Integer
    Friend Property LastLine As Integer
    Friend Property MaxLines As Integer
    Friend Property NbDataRow As Integer
    Friend Property DataRow As SortedList(Of Integer, DATA_ROW)
    Friend Property NbVariDataRow As Integer
    Friend Property VariDataRow As SortedList(Of Integer, VAR_DATA_ROW)
    Friend Property NbIndexDataRow As Integer
    Friend Property IndexDataRow As SortedList(Of Integer, DATA_ROW)
    Friend Property IndexMin As Integer
    Friend Property IndexMax As Integer
    Friend Property IndexNumber As Integer
    Friend Property MacroName As String
    Friend Property MacroVers As Integer
    Friend Property MacroNbEx As Integer
    Friend Property MacroExtrList As SortedList(Of Integer, ExPar)
    Friend Property MacroFile As String
    Friend Property MacroNbre As Integer
    Friend Property MacroNbBM As Integer
    Friend Property MacroBM As SortedList(Of Integer, String)
    Friend Property MacroNbAM As Integer
    Friend Property MacroAM As SortedList(Of Integer, String)
    Friend Property MacroCallParam As String
    ''' <summary>
    ''' Finished call texts, one for each AddMacroCall that found a non-empty MacroCallParam, kept
    ''' in call order.
    ''' </summary>
    Friend Property MacroCalls As List(Of String)
    ''' <summary>
    ''' Parameters counted so far in the call being built; zero means no call is open, and the first
    ''' piece sets it to 2.
    ''' </summary>
    Friend Property MacroCallNbPar As Integer
    ''' <summary>
    ''' Text entries keyed by CallText.Count at insertion, so keys run 0, 1, 2 with no gaps; the
    ''' Txt_l format edits the last one.
    ''' </summary>
    Friend Property CallText As SortedList(Of Integer, call_text)
    ''' <summary>
    ''' Symbol for each text index, written by the Txt_s format and read by the Txt_t and Txt_pi
    ''' formats.
    ''' </summary>
    Friend Property TextSymbol As SortedList(Of Integer, String)
    Friend Property TextRAM As SortedList(Of Integer, Boolean)
    Friend Property TextMinLen As SortedList(Of Integer, Integer)
    Friend Property TextMaxLen As SortedList(Of Integer, Integer)
    Friend Property TextConst As SortedList(Of Integer, String)
    Friend Property InitLine As SortedList(Of Integer, String)
    Friend Property InitNbre As Integer
    Friend Property MacroIdxStart As String
    Friend Property MacroIdxEnd As String
    Friend Property Warnings As List(Of String)
    Friend Property Errors As List(Of String)
    Friend Property Required As Integer
    Friend Property Present As Boolean
    '
    Friend Sub New(ByVal sSheetName As String)
        TableName = sSheetName
        CLCExcelName = ""
        CLNExcelName = ""
        CLFExcelName = ""
        Data = False
        Orientation = Orientations.RowData
        ExcelIndex = 0
        MaxLines = 500
        LastLine = 500
        LastParsedRow = 500
        NbDataRow = 0
        DataRow = New SortedList(Of Integer, DATA_ROW)
        NbVariDataRow = 0
        VariDataRow = New SortedList(Of Integer, VAR_DATA_ROW)
        NbIndexDataRow = 0
        IndexDataRow = New SortedList(Of Integer, DATA_ROW)
        IndexMin = 1
        IndexMax = 1
        IndexNumber = 1
        MacroName = ""
        MacroVers = 0
        MacroNbEx = 0
        MacroExtrList = New SortedList(Of Integer, ExPar)
        MacroFile = ""
        MacroNbre = 0
        MacroNbBM = 0
        MacroBM = New SortedList(Of Integer, String)
        MacroNbAM = 0
        MacroAM = New SortedList(Of Integer, String)
        CallText = New SortedList(Of Integer, call_text)
        TextSymbol = New SortedList(Of Integer, String)
        TextRAM = New SortedList(Of Integer, Boolean)
        ' Prefilled with zero for indexes 0 to 9, so the Txt_x format can read them before
        ' anything sets them; a zero minimum leaves text unpadded in FormatText.
        TextMinLen = initIntList(10)
        TextMaxLen = initIntList(10)
        TextConst = New SortedList(Of Integer, String)
        InitLine = New SortedList(Of Integer, String)
        InitNbre = 0
        MacroIdxStart = ""
        MacroIdxEnd = ""
        Required = 0
        Present = False
        MacroCalls = New List(Of String)
        ' MacroCallNbPar is not set here, so it starts at zero, which AddMacroParameter treats as
        ' no open call.
        MacroCallParam = ""
        Errors = New List(Of String)
        Warnings = New List(Of String)
        sTxt = initStringList(10)
        fTxt = initIntList(10)
        lTxt = initIntList(10)
        iLTx = initIntList(10)
    End Sub
    ''
    Private Function initIntList(ByVal iLength As Integer) As SortedList(Of Integer, Integer)
        Try
            ' Builds keys 0 to iLength - 1, each mapped to 0; a length of zero or less gives an
            ' empty list, and so does any failure.
            Dim IL As New SortedList(Of Integer, Integer)
            For i As Integer = 0 To iLength - 1
                IL.Add(i, 0)
            Next i
            Return IL
        Catch ex As Exception
            Return New SortedList(Of Integer, Integer)
        End Try
    End Function
    ''
    Private Function initStringList(ByVal iLength As Integer) As SortedList(Of Integer, String)
        Try
            ' Same as initIntList, but with empty strings as values.
            Dim IL As New SortedList(Of Integer, String)
            For i As Integer = 0 To iLength - 1
                IL.Add(i, "")
            Next i
            Return IL
        Catch ex As Exception
            Return New SortedList(Of Integer, String)
        End Try
    End Function
    '
    ' Macro Parameter Handling
    '
    Friend Function AddMacroParameter(ByRef DP As DATA_ROW_BASE, ByVal iLine As Integer, ByVal newParam As Boolean, ByVal NewParameter As String, ByVal bForceInt As Boolean) As Boolean
        Try
            Dim sVal As String
            Dim sTemp As String
            ' The marker __EMPTY__ stands for a deliberately blank cell and is formatted as an
            ' empty string.
            If String.Compare(NewParameter, "__EMPTY__") = 0 Then
                sTemp = ""
            Else
                sTemp = NewParameter
            End If
            sVal = FormatDataCell(sTemp, DP, iLine, bForceInt)
            ' An empty piece (comment, symbol, length, unknown format or hidden rows) adds nothing
            ' and leaves the count unchanged.
            If sVal.Length > 0 Then
                If MacroCallNbPar = 0 Then
                    MacroCallNbPar = 2
                    ' The first piece opens the call, and its leading comma joins it to the
                    ' version, so MacroVers 3 and piece ",5" give "3,5".
                    MacroCallParam = MacroVers & sVal
                Else
                    ' With newParam False the piece is appended without counting a new parameter.
                    If newParam Then MacroCallNbPar += 1
                    If MacroCallNbPar Mod 20 = 0 Then
                        ' Every 20th parameter starts a new tab-indented line, and the piece's own
                        ' leading comma is dropped because one is written before the break; going
                        ' from 19 to 20 turns ",7" into a comma, a line break, a tab and "7".
                        MacroCallParam = MacroCallParam & "," & vbCrLf & vbTab & sVal.Substring(1)
                    Else
                        MacroCallParam += sVal
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "AddMacroParameter error: " & ex.Message, "")
            Return False
        End Try
    End Function
    '
    Friend Function AddMacroParameter(ByVal sValue As String) As Boolean
        ' Takes a value that has no leading comma, so the comma is added here, and every call
        ' counts as a new parameter.
        Try
            If MacroCallNbPar = 0 Then
                MacroCallNbPar = 2
                MacroCallParam = MacroVers & "," & sValue
            Else
                MacroCallNbPar += 1
                If MacroCallNbPar Mod 20 = 0 Then
                    MacroCallParam = MacroCallParam & "," & vbCrLf & vbTab & sValue
                Else
                    MacroCallParam = MacroCallParam & "," & sValue
                End If
            End If
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "AddMacroParameter error: " & ex.Message, "")
            Return False
        End Try
    End Function
    '
    Friend Function AddMacroCall() As Boolean
        Try
            ' Only a non-empty call is kept; resetting the count makes the next parameter open a
            ' new call headed by MacroVers.
            If MacroCallParam.Length > 0 Then MacroCalls.Add(MacroCallParam)
            MacroCallParam = ""
            MacroCallNbPar = 0
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "AddMacroCall error: " & ex.Message, "")
            Return False
        End Try
    End Function
    '
    ' Create single parameter
    '
    Private Function FormatDataCell(ByVal sVal As String, ByRef Data As DATA_ROW_BASE, ByVal iLine As Integer, ByVal bForceInt As Boolean) As String
        ' On Error Resume Next makes a failing statement continue with the next one instead of
        ' raising.
        On Error Resume Next
        Dim sResult As String
        Dim params() As String
        Dim iStart As Integer, iStop As Integer
        If Data.Used Then
            ' With NbPa above zero, one cell holds several values separated by ParSep; missing
            ' values are filled with empty parameters and extra ones are dropped.
            If Data.NbPa > 0 Then
                params = Split(sVal, Data.ParSep)
                If Data.NbPa >= UBound(params) + 1 Then
                    'Less parameters in excel sheet than required for the macro
                    'We just copy the parameters
                    iStart = UBound(params)
                    ' For example, NbPa 4 and cell "1;2" with ParSep ";" formats both values and
                    ' adds two commas, which gives ",1,2,," for a row with no Form.
                    iStop = Data.NbPa - (UBound(params) + 1)
                ElseIf Data.NbPa < UBound(params) + 1 Then
                    'More parameters in excel row than required for the macro: bouh gros vilain....
                    iStart = Data.NbPa - 1
                    iStop = 0
                End If
                sResult = ""
                For i As Integer = 0 To iStart
                    sResult += FormatOneParameter(params(i), Data, iLine, bForceInt)
                Next i
                For j As Integer = 1 To iStop
                    sResult += ","
                Next j
            Else
                sResult = FormatOneParameter(sVal, Data, iLine, bForceInt)
            End If
        Else
            ' Rows that are not Used add an error and contribute nothing to the call.
            Errors.Add("Invisible macro parameters are not supported")
            Select Case Data.Form
                Case "Txt_pi", "Txt_pi4", "Txt_pi0", "Txt_pi1", "Txt_pi2", "Txt_pi3"
                Case "Txt_pi5", "Txt_pi6", "Txt_pi7", "Txt_pi8", "Txt_pi9"
                Case Else
            End Select
            'Do not write the value
            sResult = "" 'ERROR Condition
        End If
        Return sResult
    End Function
    '
    Private Function FormatOneParameter(ByVal sVal As String, ByRef Data As DATA_ROW_BASE, ByVal iLine As Integer, ByVal bForceInt As Boolean) As String
        Try
            Dim sReturned As String = ""
            Dim iIndex As Integer
            ' bForceInt bypasses the row's Form and emits the raw value after a comma.
            If bForceInt Then
                If containsComma(sVal) Then Errors.Add("Value contains comma on line " & iLine & ": '" & sVal & "':")
                sReturned = "," & sVal
            Else
                If Data.Form.Length > 0 Then
                    Select Case Data.Form
                        Case "h"
                            If containsComma(sVal) Then Errors.Add("Value contains comma on line " & iLine & ": '" & sVal & "':")
                            If Len(sVal) > 0 Then
                                ' "FF" becomes ",0FFh"; an empty cell gives a comma and a space as
                                ' a placeholder parameter.
                                sReturned = ",0" & sVal & "h"
                            Else
                                sReturned = ", "
                            End If
                        Case "A"
                            If containsComma(sVal) Then Errors.Add("Value contains comma on line " & iLine & ": '" & sVal & "':")
                            If Len(sVal) > 0 Then
                                ' Only the first four characters are kept, in quotes, so "ABCDEF"
                                ' gives ",'ABCD'".
                                sReturned = ",'" & Left(sVal, 4) & "'"
                            Else
                                sReturned = ", "
                            End If
                        Case "TechTalk"
                            If containsComma(sVal) Then Errors.Add("Value contains comma on line " & iLine & ": '" & sVal & "':")
                            ' Needs at least nine characters: the first three are packed into one
                            ' number, then characters 4 to 5, 6 to 8 and 9 onward are each read as
                            ' numbers.
                            If Len(sVal) < 9 Then
                                Errors.Add("Bad TechTalk Format in row ")
                                sReturned = ", "
                                Exit Select
                            End If
                            Dim lVal As Integer = 0
                            Dim lVar As Integer = 0
                            ' Base-256 packing, so "ABC" gives 65*65536 + 66*256 + 67 = 4276803
                            ' and "ABC010020003" yields ",4276803,1,2,3".
                            For iIdx As Integer = 1 To 3
                                lVal = Asc(Mid(sVal, iIdx, 1))
                                lVar = (lVar * 256) + lVal
                            Next
                            sReturned = "," & lVar
                            sReturned &= "," & Val(Mid(sVal, 4, 2))
                            sReturned &= "," & Val(Mid(sVal, 6, 3))
                            sReturned &= "," & Val(Mid(sVal, 9))
                        Case "Txt_t"
                            ' The index is read from the Form text after its fifth character; for
                            ' the Form "Txt_t" itself that text is empty and Val gives 0. This
                            ' case records the text and a CallText entry under the stored symbol
                            ' but emits no parameter.
                            iIndex = Val(Mid(Data.Form, 6))
                            iLTx(iIndex) += 1
                            fTxt(iIndex) = Data.TLen
                            sTxt(iIndex) = sVal
                            Dim ct As New call_text(TextSymbol(iIndex), sVal)
                            ct.Index = iIndex
                            CallText.Add(CallText.Count, ct)
                        Case "Txt_x"
                            iIndex = Val(Mid(Data.Form, 6))
                            ' Fits the text to Data.TLen when that is positive, otherwise to the
                            ' per-index limits, then wraps it in double quotes.
                            sReturned = FormatText(sVal, 0, Data.TLen, TextMinLen(iIndex), TextMaxLen(iIndex), Data.Righ, Data.Zero)
                            sReturned = ",""" & sReturned & """"
                        Case "Txt_s"
                            iIndex = Val(Mid(Data.Form, 6))
                            ' Only stores the trimmed symbol for later text rows; nothing is
                            ' emitted.
                            TextSymbol(iIndex) = Trim(sVal)
                        Case "Txt_l"
                            iIndex = Val(Mid(Data.Form, 6))
                            lTxt(iIndex) = Val(sVal)
                            ' The length goes to the most recently added text entry, so a length
                            ' row must follow the text row it belongs to.
                            If CallText.Count > 0 Then
                                CallText(CallText.Count - 1).Length = lTxt(iIndex)
                            End If
                        Case "Txt_pi"
                            ' The index is read after the sixth character, and the emitted
                            ' parameter is the generated symbol rather than the text itself.
                            iIndex = Val(Mid(Data.Form, 7))
                            iLTx(iIndex) += 1
                            fTxt(iIndex) = Data.TLen
                            sTxt(iIndex) = sVal
                            If Len(sVal) > 0 Then
                                ' Reads the symbol that the Txt_s row stored under the same index
                                ' and appends the current count, so each entry gets its own name.
                                ' For example, symbol "MSG" with 3 texts already recorded gives
                                ' "MSG3". An empty cell emits an empty parameter.
                                Dim ct As New call_text(TextSymbol(iIndex) & CallText.Count, sVal)
                                ct.Index = iIndex
                                CallText.Add(CallText.Count, ct)
                                sReturned = "," & ct.TextSymb
                            Else
                                sReturned = ","
                            End If
                        Case "IP"
                            If containsComma(sVal) Then Errors.Add("Value contains comma on line " & iLine & ": '" & sVal & "':")
                            sReturned = "," & IPAddress(sVal)
                        Case "Int", "Int0", "Int1", "Int2", "Int3", "Int4", "Int5", "Int6", "Int7", "Int8", "Int9"
                            If containsComma(sVal) Then Errors.Add("Value contains comma on line " & iLine & ": '" & sVal & "':")
                            ' The digit after Int is the number of decimal places to shift, so
                            ' Int2 with "12.345" gives ",1234", while plain Int gives Val("") = 0
                            ' places.
                            iIndex = Val(Mid(Data.Form, 4))
                            Dim sInt As String = FormatInteger(sVal, iIndex, iLine, Data.Name)
                            sReturned = "," & sInt
                        ' Comment rows emit nothing.
                        Case "Comm", "Comment"
                        Case Else
                            ' Unknown formats are reported and emit nothing, so the call loses
                            ' that parameter.
                            Errors.Add("Unknown format for row '" & Data.Name & "': " & Data.Form & " (line " & iLine & ")")
                    End Select
                Else
                    If containsComma(sVal) Then Errors.Add("Value contains comma on line " & iLine & ": '" & sVal & "':")
                    ' With no Form, the raw value is emitted after a comma.
                    sReturned = "," & sVal
                End If
            End If
            ' Case conversion applies to the whole piece, including quotes, generated symbols and
            ' the h suffix.
            Select Case Data.Row_Case
                Case RowCase.Upper
                    sReturned = sReturned.ToUpper
                Case RowCase.Lower
                    sReturned = sReturned.ToLower
                Case RowCase.AsEntry
            End Select
            Return sReturned
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "FormatOneParameter error: " & ex.Message, "")
            Errors.Add("FormatOneParameter error (line " & iLine & ") " & ex.Message)
            Return ","       'This will potentially mess macro parameters, but it is better than stopping everything
        End Try
    End Function
    '
    Private Function containsComma(ByVal sIn As String) As Boolean
        Try
            ' A comma inside a value would split it into extra macro parameters; any exception,
            ' such as a Nothing input, counts as containing one.
            If sIn.Contains(",") Then Return True
            Return False
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "checkForComma error: " & ex.Message, "")
            Return True
        End Try
    End Function
    '
    ' Basic functions
    '
    Private Function FormatInteger(ByVal sVal As String, ByVal TL As Integer, ByVal Line As Integer, ByVal var As String) As String
        Try
            Dim Valeur As Double
            Dim lVal As Long
            Dim MaxNeg As Double
            Dim MaxVal As Double
            ' Non-numeric input returns an empty string, which the caller still emits as an empty
            ' parameter after its comma.
            If IsNumeric(sVal) Then
                Valeur = CDbl(sVal)
            Else
                Return ""
            End If
            ' The limits keep the scaled value inside the 32-bit integer range, so with TL 2 the
            ' largest accepted input is 21474836.47.
            MaxVal = 2147483647.0# / (10 ^ TL)
            MaxNeg = (-2147483648.0#) / (10 ^ TL)
            If Valeur > MaxVal Then
                Warnings.Add("*** Warning : overflow in the value " & var & " of the line " & Line)
                ' Out-of-range values are replaced by 999999999 or -999999999 with a warning
                ' instead of failing.
                Return "999999999"
            ElseIf Valeur < MaxNeg Then
                Warnings.Add("*** Warning : overflow in the value " & var & " of the line " & Line)
                Return "-999999999"
            Else
                Valeur *= (10 ^ TL)
                ' Truncate drops the fraction toward zero, so with TL 2 the input "-1.239" gives
                ' -123, not -124.
                lVal = CLng(Math.Truncate(Valeur))
                Return CStr(lVal)
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "FormatInteger error: " & ex.Message, "")
            Errors.Add("*** Warning : error in the value " & var & " of the line " & Line & " Error: " & ex.Message)
            Return "999999999"
        End Try
    End Function
    '
    Private Function FormatText(ByVal txt As String, ByVal TL As Integer, ByVal lng As Integer, ByVal min As Integer, ByVal max As Integer, ByVal JR As Boolean, ByVal FZ As Boolean) As String
        Try
            ' A negative TL leaves the text untouched. A positive lng or nonzero TL fixes both
            ' bounds; otherwise the given min and max apply, and a zero min returns the text as
            ' is.
            If TL < 0 Then Return txt
            If lng > 0 Then
                min = lng
                max = lng
            ElseIf TL <> 0 Then
                min = TL
                max = TL
            ElseIf min = 0 Then
                Return txt
            End If
            ' Text that is too long is cut to max, keeping the right end when JR is set, so lng 5
            ' with JR turns "ABCDEFG" into "CDEFG".
            If Len(txt) >= max Then
                If JR Then
                    Return Right(txt, max)
                Else
                    Return Left(txt, max)
                End If
            ElseIf Len(txt) < min Then
                ' Text that is too short is padded to min with zeros when FZ is set, else with
                ' spaces; JR puts the fill after the text, otherwise before, so lng 5 with FZ and
                ' no JR turns "AB" into "000AB".
                Dim car As String
                If FZ Then
                    car = "0"
                Else
                    car = " "
                End If
                If JR Then
                    Return txt.PadRight(min, CChar(car))
                Else
                    Return txt.PadLeft(min, CChar(car))
                End If
            Else
                Return txt
            End If
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "FormatText error: " & ex.Message, "")
            Return ""
        End Try
    End Function
    '
    Private Function IPAddress(ByVal IP As String) As String
        Try
            Dim P As Integer
            Dim Value As String
            Value = ""
            P = InStr(IP, ".")
            ' Text without a dot is returned unchanged.
            If P = 0 Then
                Return IP
            End If
            Do While Len(IP) <> 0
                P = InStr(IP, ".")
                If P <> 0 Then
                    ' Each part becomes two hex digits, and parts above 255 keep only their last
                    ' two digits.
                    Value &= Right("0" & Hex(Val(Left(IP, P - 1))), 2)
                    IP = Mid(IP, P + 1)
                Else
                    Value = "0" & Value & Right("0" & Hex(Val(IP)), 2)
                    Exit Do
                End If
            Loop
            Return Value & "h"
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "IPAddress error: " & ex.Message, "")
            Return IP
        End Try
    End Function
    '
    Private sTxt As SortedList(Of Integer, String)
    Private fTxt As SortedList(Of Integer, Integer)
    Private lTxt As SortedList(Of Integer, Integer)
    Private iLTx As SortedList(Of Integer, Integer)
    '
End Class
