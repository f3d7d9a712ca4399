Option Explicit On
Imports System.Data.OleDb
Imports System.Text.RegularExpressions

''' <summary>
''' Reads and writes one workbook through the Microsoft ACE OLE DB provider, without Excel: open it
''' in New, read sheets and tables, write the CLF column, then call CloseFile. Failures are logged
''' and give False or an empty DataSet, as in ClassExcelAutomation.
''' </summary>
Public Class ClassOLEDBInterface

    ' The 12.0 provider name is registered by every ACE release (12 to 16).
    Private Const c_Provider As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source="

    Dim m_Sheets As New List(Of String)
    Dim m_Conn As OleDbConnection
    Dim m_sConnBase As String

    ' File handle
    Friend ReadOnly Property FileName As String = ""

    ' Read-only list of the sheets of the workbook, each name with its trailing "$"
    Friend ReadOnly Property Sheets As List(Of String)
        Get
            Return m_Sheets
        End Get
    End Property

    ''' <summary>
    ''' Opens the connection. Only a missing file throws; a connection that cannot be opened is
    ''' logged and leaves FileName empty.
    ''' </summary>
    Public Sub New(ByVal sFileName As String)
        If System.IO.File.Exists(sFileName) Then
            _FileName = sFileName
            newLogEvent(LogTypes.INFO, "Opening Excel file '" & FileName & "' through OLE DB...", "")
            ' HDR=NO keeps the header row as the first data row and names the columns F1, F2, ...
            ' IMEX=1 reads mixed columns as text; writing needs IMEX=0.
            If String.Compare(System.IO.Path.GetExtension(sFileName), ".xls", True) = 0 Then
                m_sConnBase = c_Provider & sFileName & ";Extended Properties=""Excel 8.0;HDR=NO;IMEX="
            Else
                m_sConnBase = c_Provider & sFileName & ";Extended Properties=""Excel 12.0 Xml;HDR=NO;IMEX="
            End If
            Try
                m_Conn = New OleDbConnection(m_sConnBase & "1""")
                m_Conn.Open()
            Catch ex As Exception
                newLogEvent(LogTypes.EROR, "OLEDB.New error (file is not open): " & ex.Message, "")
                m_Conn = Nothing
                _FileName = ""
            End Try
        Else
            Throw New ArgumentException("OLEDB New error: The passed file '" & sFileName & "' does not exist")
        End If
    End Sub

    Friend Function getSheets() As Boolean
        Try
            m_Sheets = New List(Of String)
            If FileName.Length = 0 Then Return False
            Dim dt As DataTable = m_Conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
            For Each dr As DataRow In dt.Rows
                ' Names with blanks or dashes come quoted, e.g. 'NGC-Global$'; named ranges have
                ' no trailing "$" and are left out.
                Dim sName As String = dr("TABLE_NAME").ToString.Trim("'"c)
                If sName.EndsWith("$") Then m_Sheets.Add(sName)
            Next
            Return m_Sheets.Count > 0
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OLEDB.getSheets error: " & ex.Message, "")
            Return False
        End Try
    End Function

    Friend Function CloseFile() As Boolean
        Try
            If Not IsNothing(m_Conn) Then m_Conn.Close()
            m_Conn = Nothing
            _FileName = ""
            Return True
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OLEDB.CloseFile error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same rules as the Excel reader: rows 1 to 10 of NGC-Global, name in A and value in B; True
    ''' only when a "filename" row was seen.
    ''' </summary>
    Friend Function getLibraryInfo(ByRef LibKey As String, ByRef LibName As String, ByRef LibUserInfo As String, ByRef sError As String) As Boolean
        Try
            Dim bFileFound As Boolean = False
            If FileName.Length = 0 Then
                sError = "Excel file is not open"
                Return False
            End If
            Dim dt As DataTable = readTable("[NGC-Global$A1:B10]")
            For Each dr As DataRow In dt.Rows
                Dim sParam As String = dr(0).ToString
                Dim sValue As String = If(dt.Columns.Count > 1, dr(1).ToString, "")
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
            Return bFileFound
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OLEDB.getLibraryInfo error: " & ex.Message, "")
            sError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The whole sheet, header row first, columns named F1, F2, ... by the provider. Both layouts
    ''' (bHDR True for vertical, False for horizontal) read the same table; the compiler finds the
    ''' CLC row or column and the *End* mark in it.
    ''' </summary>
    Friend Function getTable(ByVal sSheet As String, ByVal bHDR As Boolean) As DataSet
        Try
            Dim sData As New DataSet
            If FileName.Length = 0 Then Return sData
            sData.Tables.Add(readTable("[" & sSheet & "$]"))
            Return sData
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OLEDB.getTable error: " & ex.Message, "")
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Blanks the CLF cells of sheet rows 2 to iLastLine + 1. sColExcelName is the provider's
    ''' column name (F3 is column C).
    ''' </summary>
    Friend Function ClearCLF(ByVal sTableName As String, ByVal sColExcelName As String, ByVal iLastLine As Integer) As Boolean
        Try
            Dim values As New SortedDictionary(Of Integer, String)
            For row As Integer = 2 To iLastLine + 1
                values.Add(row, "")
            Next
            Return updateColumn(sTableName, sColExcelName, values)
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OLEDB.ClearCLF error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the statuses keyed by sheet row into the CLF column, rows 2 to iLastLine + 1; the
    ''' last row gets "End" when the list has no entry for it.
    ''' </summary>
    Friend Function WriteCLF(ByVal sTableName As String, ByRef CLFList As SortedDictionary(Of Integer, String), iLastLine As Integer) As Boolean
        Try
            Dim sColExcelName As String = findCLFColumn(sTableName)
            If sColExcelName.Length = 0 Then Return False
            Dim values As New SortedDictionary(Of Integer, String)
            For row As Integer = 2 To iLastLine + 1
                If CLFList.ContainsKey(row) Then
                    values.Add(row, CLFList.Item(row))
                Else
                    values.Add(row, If(row = iLastLine + 1, "End", ""))
                End If
            Next
            Return updateColumn(sTableName, sColExcelName, values)
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "OLEDB.WriteCLF error: " & ex.Message, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The ACE provider's major version (12 to 16), 0 when no provider can be had.
    ''' </summary>
    Friend Shared Function testOLEDBVersion() As Integer
        Dim iVers As Integer = 0
        Try
            Dim dt As DataTable = New OleDbEnumerator().GetElements()
            For Each dr As DataRow In dt.Rows
                Dim m As Match = Regex.Match(dr("SOURCES_NAME").ToString, "^Microsoft\.ACE\.OLEDB\.([0-9]+)\.", RegexOptions.IgnoreCase)
                If m.Success Then iVers = Math.Max(iVers, CInt(m.Groups(1).Value))
            Next
            Return iVers
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "testOLEDBVersion: Could not find ACE OLE DB provider : " & ex.Message, "")
            Return 0
        End Try
    End Function

    Private Function readTable(ByVal sSource As String) As DataTable
        Dim dt As New DataTable
        Using da As New OleDbDataAdapter("SELECT * FROM " & sSource, m_Conn)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>The provider's name (F1, F2, ...) of the column headed "CLF" in row 1, or "".</summary>
    Private Function findCLFColumn(ByVal sTableName As String) As String
        Dim dt As DataTable = readTable("[" & sTableName & "$A1:Z1]")
        For Each dc As DataColumn In dt.Columns
            If dt.Rows.Count > 0 AndAlso String.Compare(dt.Rows(0)(dc).ToString.Trim, "CLF", True) = 0 Then Return dc.ColumnName
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Writes each value into its sheet row of the column, one single-cell UPDATE a row, through a
    ''' connection opened for writing (IMEX=0).
    ''' </summary>
    Private Function updateColumn(ByVal sTableName As String, ByVal sColExcelName As String, ByVal values As SortedDictionary(Of Integer, String)) As Boolean
        If FileName.Length = 0 Then Return False
        Dim iCol As Integer = CInt(Val(sColExcelName.Substring(1)))
        Using conn As New OleDbConnection(m_sConnBase & "0""")
            conn.Open()
            For Each kvp As KeyValuePair(Of Integer, String) In values
                Dim sCell As String = ClassExcelAutomation.GetCellAddressA1(kvp.Key, iCol)
                ' A single-cell range with HDR=NO has the one column F1.
                Using cmd As New OleDbCommand("UPDATE [" & sTableName & "$" & sCell & ":" & sCell & "] SET F1 = ?", conn)
                    cmd.Parameters.AddWithValue("@value", kvp.Value)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return True
    End Function

End Class
