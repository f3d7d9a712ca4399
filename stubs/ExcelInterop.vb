' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel): Excel is not on this
' machine, so these few types do the reading and writing of .xlsx workbooks themselves, through the
' NuGet package ClosedXML. Only the members that classExcelAutomation and ClassExcelApplication
' call are here.
Imports ClosedXML.Excel

Namespace Global.Microsoft.Office.Interop.Excel

    Public Class Application
        ''' <summary>The Excel release this stand-in answers for (Excel 2016).</summary>
        Public Const StandInVersion As String = "16.0"

        ''' <summary>
        ''' Fixed at 16.0 in this stub, whereas Excel reports the release that is actually
        ''' installed.
        ''' </summary>
        Public ReadOnly Property Version As String = StandInVersion
        ''' <summary>
        ''' Visible and DisplayAlerts are only stored here; in Excel they show the window and the
        ''' prompts.
        ''' </summary>
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean
        Public ReadOnly Property Workbooks As New Workbooks

        Public Sub Quit()
            ' Only closes the open books, while Excel's Quit also ends the Excel process.
            For i As Integer = Workbooks.Count To 1 Step -1
                Workbooks(i).Close()
            Next
        End Sub
    End Class

    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Private ReadOnly m_Books As New List(Of Workbook)

        Public ReadOnly Property Count As Integer
            Get
                Return m_Books.Count
            End Get
        End Property

        ''' <summary>1-based, as in Excel.</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Workbook
            Get
                Return m_Books(index - 1)
            End Get
        End Property

        Public Function Open(ByVal Filename As String) As Workbook
            Dim book As New Workbook(Me, IO.Path.GetFullPath(Filename))
            m_Books.Add(book)
            Return book
        End Function

        Friend Sub Remove(ByVal book As Workbook)
            m_Books.Remove(book)
        End Sub
    End Class

    Public Class Workbook
        Private ReadOnly m_Owner As Workbooks
        Private ReadOnly m_Book As XLWorkbook

        Public ReadOnly Property FullName As String

        Public ReadOnly Property Sheets As List(Of Worksheet)
            Get
                ' Returns a zero-based List, unlike Excel's Sheets collection, which counts from
                ' 1.
                Return m_Book.Worksheets.Select(Function(ws) New Worksheet(ws)).ToList
            End Get
        End Property

        Friend Sub New(ByVal owner As Workbooks, ByVal sFullName As String)
            m_Owner = owner
            FullName = sFullName
            m_Book = New XLWorkbook(sFullName)
        End Sub

        Public Sub Save()
            m_Book.Save()
        End Sub

        ''' <summary>Closes without saving, as Close with alerts off does for a saved book.</summary>
        Public Sub Close()
            m_Book.Dispose()
            m_Owner.Remove(Me)
        End Sub
    End Class

    Public Class Worksheet
        Private ReadOnly m_Sheet As IXLWorksheet

        Friend Sub New(ByVal sheet As IXLWorksheet)
            m_Sheet = sheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_Sheet.Name
            End Get
        End Property

        Public Sub Activate()
            m_Sheet.SetTabActive()
        End Sub

        Public Function Range(ByVal Cell1 As String, ByVal Cell2 As String) As Range
            Return New Range(m_Sheet.Range(Cell1, Cell2))
        End Function
    End Class

    Public Class Range
        Private ReadOnly m_Range As IXLRange

        Friend Sub New(ByVal range As IXLRange)
            m_Range = range
        End Sub

        ''' <summary>
        ''' The cells as a 1-based (row, column) array: numbers as Double, text as String, booleans
        ''' and dates as such, empty cells as Nothing. Setting it writes the array back, "" or
        ''' Nothing as an empty cell.
        ''' </summary>
        Public Property Value As Object(,)
            Get
                ' Always returns an array, even for one cell, whereas Excel gives a single value
                ' for a one-cell range.
                Dim iRows As Integer = m_Range.RowCount
                Dim iCols As Integer = m_Range.ColumnCount
                Dim values As Object(,) = CType(Array.CreateInstance(GetType(Object), New Integer() {iRows, iCols}, New Integer() {1, 1}), Object(,))
                For r As Integer = 1 To iRows
                    For c As Integer = 1 To iCols
                        Dim cell As XLCellValue = m_Range.Cell(r, c).Value
                        Select Case cell.Type
                            Case XLDataType.Blank
                                values(r, c) = Nothing
                            Case XLDataType.Number
                                values(r, c) = cell.GetNumber
                            Case XLDataType.Boolean
                                values(r, c) = cell.GetBoolean
                            Case XLDataType.DateTime
                                values(r, c) = cell.GetDateTime
                            Case Else
                                values(r, c) = cell.ToString
                        End Select
                    Next
                Next
                Return values
            End Get
            Set(ByVal values As Object(,))
                For r As Integer = 1 To values.GetLength(0)
                    For c As Integer = 1 To values.GetLength(1)
                        Dim v As Object = values(values.GetLowerBound(0) + r - 1, values.GetLowerBound(1) + c - 1)
                        Dim cell As IXLCell = m_Range.Cell(r, c)
                        If v Is Nothing OrElse (TypeOf v Is String AndAlso CStr(v).Length = 0) Then
                            cell.Clear(XLClearOptions.Contents)
                        ElseIf TypeOf v Is String Then
                            cell.Value = CStr(v)
                        Else
                            cell.Value = XLCellValue.FromObject(v)
                        End If
                    Next
                Next
            End Set
        End Property
    End Class

End Namespace
