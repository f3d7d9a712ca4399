' Automates Excel through COM for one workbook path, which must exist when the object is built.
' The shared probe starts a new Excel instance, reads its version number, then quits and releases
' it. saveExcelFile instead attaches to an Excel instance that is already running and saves any
' open workbook whose full path matches FileName, ignoring case. Failures are logged through
' newLogEvent and turned into return values; only the constructor throws.
Imports Microsoft.Office.Interop
Public Class ClassExcelApplication
    Friend ReadOnly Property FileName()
        Get
            Return _FileName
        End Get
    End Property
    Private _FileName
    ''' <summary>
    ''' Throws ArgumentException for a path that does not exist, so an instance never holds a
    ''' missing file name at construction time.
    ''' </summary>
    Public Sub New(ByVal sFileName As String)
        If System.IO.File.Exists(sFileName) Then
            _FileName = sFileName
        Else
            Throw New ArgumentException("ClassExcelApplication New error: The passed file '" & sFileName & "' does not exist")
        End If
    End Sub
    Friend Shared Function testExcelApplication() As Integer
        Dim res As Integer = 0
        Dim oExcelApplication As Excel.Application = Nothing
        Try
            System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
            oExcelApplication = CType(CreateObject("Excel.application", ""), Excel.Application)
            ' Val reads the leading number of the version string, so "16.0" yields 16; any
            ' exception returns -1 instead.
            res = Val(oExcelApplication.Version)
            Return res
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ClassExcelApplication Could not find Excel Application : " & ex.Message, "")
            Return -1
        Finally
            If Not oExcelApplication Is Nothing Then
                Try
                    oExcelApplication.Quit()
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(oExcelApplication)
                    oExcelApplication = Nothing
                Catch ex As Exception
                    newLogEvent(LogTypes.EROR, "ClassExcelApplication Cleanup error : " & ex.Message, "")
                    oExcelApplication = Nothing
                Finally
                    GC.Collect()
                End Try
            End If
        End Try
    End Function
    Friend Function saveExcelFile() As Boolean
        Try
            Dim oExcel As Excel.Application = Nothing

            Try
                ' GetObject without a path attaches to a running Excel and throws when none is
                ' running; the Catch below treats that as nothing to save.
                oExcel = CType(GetObject(, "Excel.Application"), Excel.Application)
                ' The Workbooks collection is indexed from 1.
                For nCounter As Integer = 1 To oExcel.Workbooks.Count
                    If (String.Compare(oExcel.Workbooks(nCounter).FullName, FileName, True) = 0) Then
                        newLogEvent(LogTypes.INFO, "Saving Excel file '" & FileName & "'", "")
                        Try
                            oExcel.Workbooks(nCounter).Save()
                        Catch ex As Exception
                            ' A failed save returns False at once, and the Finally still releases
                            ' the COM reference.
                            Return False
                        End Try
                    End If
                Next
                ' Returns True even when no open workbook matched.
                Return True
            Catch ex As Exception
                newLogEvent(LogTypes.INFO, "Excel Workbook does not appear to be open, so no save is required", "")
                Return True
            Finally
                If Not IsNothing(oExcel) Then
                    releaseObject(oExcel)
                End If
            End Try
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ClassExcelApplication saveExcelFile error : " & ex.Message, "")
            Return False
        End Try
    End Function
    Private Sub releaseObject(ByVal obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ClassExcelApplication releaseObject error : " & ex.Message, "")
            obj = Nothing
        Finally
            ' Runs whether or not the release succeeded.
            GC.Collect()
        End Try
    End Sub
End Class
