Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices

''' <summary>
''' Module to write log messages to a log file
'''
''' It can be called as module without any variables to create a single log file
''' (call setlogfile).
'''
''' </summary>
Module modLogFile

    ''' <summary>
    ''' This is the variable containing the log file
    ''' </summary>
    Dim LogFileName As String

    ''' <summary>
    ''' This is the backup log file name
    ''' </summary>
    Dim LogFileBack As String

    ''' <summary>
    ''' This semaphore ensures that no two users can log information simultaneously
    ''' </summary>
    Dim LogSemaphore As Threading.Semaphore

    ''' <summary>
    ''' This type describes the different possible log levels
    ''' </summary>
    Public Enum LogTypes
        ''' <summary>
        ''' Each member's name is written verbatim into every log line via ToString, so renaming a
        ''' member changes the log text.
        ''' </summary>
        SYST
        EROR
        WARN
        INFO
        COMM
        TRCE
    End Enum

    ''' <summary>
    ''' Log every Logtext with the function newLogEvent into one file
    ''' </summary>
    Public Sub setLogFile(ByVal logFile As String, ByVal logBack As String)
        LogFileName = logFile
        LogFileBack = logBack

        ' A count of one lets a single writer in at a time; newLogEvent waits on this semaphore,
        ' so setLogFile must have run first.
        LogSemaphore = New Threading.Semaphore(1, 1)
    End Sub

    ''' <summary>
    ''' Limit in thousands of bytes: 1000 * 1000 = 1,000,000 bytes before the file is rolled over.
    ''' </summary>
    Dim LogFileSize As Integer = 1000

    ''' <summary>
    ''' This function writes a new log line to the file specified when the logfile was set.
    ''' </summary>
    ''' <param name="LogType">Which level shall the log entry be assigned to?</param>
    ''' <param name="LogText">The text to log.</param>
    Public Sub newLogEvent(ByVal LogType As LogTypes, ByVal LogText As String, Optional ByVal sTime As String = "")

        Dim LogStreamWriter As StreamWriter
        Dim LogNewFile As Boolean

        LogSemaphore.WaitOne()

        Try
            Dim LogTime As String
            If sTime.Length = 0 Then
                LogTime = Format(DateTime.Now, "dd.MM.yy HH:mm:ss.fff")
            Else
                LogTime = sTime
            End If

            If LogFileName.Length = 0 Then LogFileName = "UnknownLogFile.txt"

            ' check for file existence
            Dim LogFIO As FileInfo
            ' The backup is overwritten on each rollover, so only one previous log is kept.
            If File.Exists(LogFileName) = True Then
                LogFIO = New FileInfo(LogFileName)
                ' check for filesize
                If LogFIO.Length > LogFileSize * 1000 Then
                    ' copy logfile to backup file (overwrite!)
                    LogFIO.CopyTo(LogFileBack, True)
                    ' delete original logfile
                    LogFIO.Delete()
                    LogNewFile = True
                End If
            Else
                LogNewFile = True
            End If

            ' Opened in append mode with the system ANSI code page.
            LogStreamWriter = New StreamWriter(LogFileName, True, Encoding.Default)
            Dim LogEvent As String
            If LogNewFile = True Then
                LogStreamWriter.WriteLine("* * * * * * * * * * * * * * * * * * * *")
                LogStreamWriter.WriteLine("* Belrarex " + sDisplayName + " version " + sDisplayVersion + " Log File")
                LogStreamWriter.WriteLine("* * * * * * * * * * * * * * * * * * * *")
                ' An empty text on a new file writes only the header; Exit Sub still runs Finally,
                ' so the semaphore is released.
                If LogText.Length = 0 Then
                    ' it was just a new logfile!!
                    LogStreamWriter.Close()
                    Exit Sub
                End If

            End If

            LogEvent = LogTime + " " + LogType.ToString + " " + LogText
            ' Only CRLF pairs get the 20-space continuation indent; a bare LF is left as it is.
            LogEvent = LogEvent.Replace(vbCrLf, vbCrLf + "                    ")

            LogStreamWriter.WriteLine(LogEvent)

            LogStreamWriter.Close()
        Catch ex As Exception
            ' The writer is closed so the log file is not left open.
            Try
                If Not IsNothing(LogStreamWriter) Then LogStreamWriter.Close()
            Catch
            End Try
        Finally
            Try
                ' Release throws SemaphoreFullException if the count is already at its maximum of
                ' one; that case is ignored.
                LogSemaphore.Release()
            Catch caughtObj As Threading.SemaphoreFullException
            End Try

        End Try
    End Sub

#Region "INI Access Functions"
    Friend Function ReadIniFile(ByVal strIniFile As String, ByVal SectionName As String, ByVal KeyName As String, Optional ByVal sDefValue As String = "") As String
        Dim buf As IntPtr
        Dim ret As String = ""
        Dim ret2 As Integer

        Try
            ' Buffer of 1024 bytes, matching the nSize passed below.
            buf = Marshal.StringToHGlobalAnsi(New String(Chr(0), 1024)) ' Allocate memory to hold the return string in unmanaged memory before passing to GetPrivateProfileString
            ret2 = GetPrivateProfileString(SectionName, KeyName, "", buf, 1024, strIniFile)
            ' A zero count covers both a missing key and an empty value; either way the default is
            ' returned and, if non-empty, written back into the file.
            If ret2 <> 0 Then
                ret = Marshal.PtrToStringAnsi(buf, ret2) 'Return the string without any leading null characters
            Else
                ret = sDefValue
                If sDefValue.Length Then
                    WritePrivateProfileString(SectionName, KeyName, sDefValue, strIniFile)
                End If
            End If

            Marshal.FreeHGlobal(buf)
        Catch ex As Exception
            ret = ""
        End Try

        Return ret
    End Function

    Friend Function ReadIniSection(ByVal strIniFile As String, ByVal strSection As String) As String

        Dim uRes As Long
        Dim strTemp As String

        Try

            strTemp = Space$(32767) ' Allocate memory

            uRes = GetPrivateProfileSection(strSection, strTemp, 32767, strIniFile) ' uRes contains number of bytes in return string excluding a final null terminator.

            ' A truncated section returns nSize minus two, so 32765 or more is treated as
            ' unusable.
            If uRes > 0 And uRes < 32765 Then
                ' For "a=1\0b=2\0\0" the last null is at 9; Left keeps 7 characters, "a=1\0b=2",
                ' dropping both terminators.
                strTemp = Microsoft.VisualBasic.Left$(strTemp, InStrRev(strTemp, vbNullChar) - 2) ' what we get back is an array of null terminated strings. housekeeping needed, see below 
                ReadIniSection = Replace(strTemp, vbNullChar, vbCr) ' final house-keeping to make it user friendly 
            Else
                ReadIniSection = ""
            End If

        Catch ex As Exception
            ReadIniSection = ""
        End Try

    End Function

    Friend Function WriteIniFile(ByVal strIniFile As String, ByVal strSection As String, ByVal strKey As String, ByVal strValue As String) As Integer

        Try
            ' The API returns nonzero on success and zero on failure.
            WriteIniFile = WritePrivateProfileString(strSection, strKey, strValue, strIniFile)
        Catch ex As Exception
            WriteIniFile = 0 ' Error;
        End Try

    End Function

    Friend Function WriteIniSection(ByVal strIniFile As String, ByVal strSection As String, Optional ByVal strValue As String = "") As Integer
        Try
            WriteIniSection = WritePrivateProfileSection(strSection, strValue, strIniFile)
        Catch ex As Exception
            WriteIniSection = 0 ' Error;
        End Try

    End Function

#End Region

End Module
