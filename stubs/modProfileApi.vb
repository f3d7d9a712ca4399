' Stand-in for the Windows profile (INI) functions of kernel32 that modLogFile calls
' (GetPrivateProfileString, GetPrivateProfileSection, WritePrivateProfileString,
' WritePrivateProfileSection): that DLL is not to be had here, so this module reads and writes
' the INI files itself. Sections and keys match without regard to case; other lines are kept.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Friend Module modProfileApi

    ''' <summary>
    ''' Copies the value of the key (or lpDefault) as ANSI text into the unmanaged buffer, cut to
    ''' nSize - 1 characters and null terminated; returns the number of characters copied.
    ''' </summary>
    Friend Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedBuffer As IntPtr, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim sValue As String = If(lpDefault, "")
        Dim lines As List(Of String) = readLines(lpFileName)
        Dim iKey As Integer = findKey(lines, findSection(lines, lpApplicationName), lpKeyName)
        If iKey >= 0 Then sValue = splitEntry(lines(iKey))(1)
        Dim bytes As Byte() = Encoding.Default.GetBytes(sValue)
        Dim iCount As Integer = Math.Max(0, Math.Min(bytes.Length, nSize - 1))
        Marshal.Copy(bytes, 0, lpReturnedBuffer, iCount)
        Marshal.WriteByte(lpReturnedBuffer, iCount, 0)
        Return iCount
    End Function

    ''' <summary>
    ''' Hands back the section's key=value entries, each ended by a null and the list by a second
    ''' one, written over the start of lpReturnedString; returns the count without the final null.
    ''' </summary>
    Friend Function GetPrivateProfileSection(ByVal lpAppName As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lines As List(Of String) = readLines(lpFileName)
        Dim iSection As Integer = findSection(lines, lpAppName)
        Dim sb As New StringBuilder
        For i As Integer = iSection + 1 To sectionEnd(lines, iSection) - 1
            If isEntry(lines(i)) Then
                Dim entry As String() = splitEntry(lines(i))
                sb.Append(entry(0)).Append("="c).Append(entry(1)).Append(vbNullChar)
            End If
        Next
        If sb.Length = 0 Then Return 0
        If sb.Length > nSize - 2 Then sb.Length = nSize - 2
        sb.Append(vbNullChar)
        Dim sResult As String = sb.ToString
        lpReturnedString = sResult & If(lpReturnedString.Length > sResult.Length, lpReturnedString.Substring(sResult.Length), "")
        Return sResult.Length - 1
    End Function

    ''' <summary>
    ''' Sets the key to lpString, creating the file, the section or the key as needed.
    ''' </summary>
    Friend Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lplFilename As String) As Integer
        Try
            Dim lines As List(Of String) = readLines(lplFilename)
            Dim iSection As Integer = addSection(lines, lpAppName)
            Dim sLine As String = lpKeyName & "=" & lpString
            Dim iKey As Integer = findKey(lines, iSection, lpKeyName)
            If iKey >= 0 Then
                lines(iKey) = sLine
            Else
                lines.Insert(lastEntry(lines, iSection) + 1, sLine)
            End If
            File.WriteAllLines(lplFilename, lines, Encoding.Default)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Replaces the entries of the section with the null separated key=value list of lpString.
    ''' </summary>
    Friend Function WritePrivateProfileSection(ByVal lpAppName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Try
            Dim lines As List(Of String) = readLines(lpFileName)
            Dim iSection As Integer = addSection(lines, lpAppName)
            For i As Integer = sectionEnd(lines, iSection) - 1 To iSection + 1 Step -1
                If isEntry(lines(i)) Then lines.RemoveAt(i)
            Next
            Dim iInsert As Integer = iSection + 1
            For Each sEntry As String In If(lpString, "").Split(CChar(vbNullChar))
                If sEntry.Length > 0 Then
                    lines.Insert(iInsert, sEntry)
                    iInsert += 1
                End If
            Next
            File.WriteAllLines(lpFileName, lines, Encoding.Default)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function readLines(ByVal sFile As String) As List(Of String)
        If File.Exists(sFile) Then Return New List(Of String)(File.ReadAllLines(sFile, Encoding.Default))
        Return New List(Of String)
    End Function

    Private Function isEntry(ByVal sLine As String) As Boolean
        Dim s As String = sLine.Trim
        Return s.IndexOf("="c) > 0 AndAlso Not s.StartsWith(";")
    End Function

    Private Function splitEntry(ByVal sLine As String) As String()
        Dim i As Integer = sLine.IndexOf("="c)
        Return New String() {sLine.Substring(0, i).Trim, sLine.Substring(i + 1).Trim}
    End Function

    Private Function findSection(ByVal lines As List(Of String), ByVal sSection As String) As Integer
        For i As Integer = 0 To lines.Count - 1
            Dim s As String = lines(i).Trim
            If s.StartsWith("[") AndAlso s.IndexOf("]"c) > 0 AndAlso String.Compare(s.Substring(1, s.IndexOf("]"c) - 1).Trim, sSection, True) = 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>Index of the section's header, appended at the end when the section is missing.</summary>
    Private Function addSection(ByVal lines As List(Of String), ByVal sSection As String) As Integer
        If findSection(lines, sSection) < 0 Then lines.Add("[" & sSection & "]")
        Return findSection(lines, sSection)
    End Function

    ''' <summary>Index of the next section header after iSection, or the line count.</summary>
    Private Function sectionEnd(ByVal lines As List(Of String), ByVal iSection As Integer) As Integer
        If iSection < 0 Then Return 0
        For i As Integer = iSection + 1 To lines.Count - 1
            If lines(i).Trim.StartsWith("[") Then Return i
        Next
        Return lines.Count
    End Function

    Private Function findKey(ByVal lines As List(Of String), ByVal iSection As Integer, ByVal sKey As String) As Integer
        If iSection < 0 Then Return -1
        For i As Integer = iSection + 1 To sectionEnd(lines, iSection) - 1
            If isEntry(lines(i)) AndAlso String.Compare(splitEntry(lines(i))(0), sKey, True) = 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>Index of the last non-blank line of the section (its header when it is empty).</summary>
    Private Function lastEntry(ByVal lines As List(Of String), ByVal iSection As Integer) As Integer
        Dim iLast As Integer = iSection
        For i As Integer = iSection + 1 To sectionEnd(lines, iSection) - 1
            If lines(i).Trim.Length > 0 Then iLast = i
        Next
        Return iLast
    End Function

End Module
