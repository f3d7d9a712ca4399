' Loads an INI-style file, optionally shift-encrypted, into named sections of key/value pairs, and
' can write an encrypted copy of a plain file. Callers construct the reader, call ParseFile, and
' then read values with getValue. ParseFile reads line by line, decrypting each line with
' UncryptLine when Crypted is set, and routes each line into ClassSection objects through
' AddSection, AddKey and AddKeyValue. LoadKeyWord fills the shared m_ccode shift table before any
' decryption or encryption. Both directions start each line at a key position chosen by its
' 0-based line index, so a line only decrypts correctly at the index it was written at.
Imports System.IO


Public Class ClassBINI

    ''' <summary>
    ''' Section lookup ignores case; the table is rebuilt empty by resetContent on every parse.
    ''' </summary>
    Private m_Sections As Dictionary(Of String, ClassSection)

    Private Const m_keyword = "CRYPT_KEY_PLACEHOLDER" 'KeyWord for decryption

    ''' <summary>
    ''' Shift table where entry i holds the character code of keyword character i+1; UncryptLine and
    ''' encryptFile walk it cyclically over the keyword length.
    ''' </summary>
    Private m_ccode(0 To 24) As Integer 'Code for decryption

    'TAB for sorted list of INI file's lines
    Private m_Lines As SortedList(Of Integer, String)

    Friend ReadOnly Property FileName As String

    Friend ReadOnly Property Crypted As Boolean

    ''' <summary>
    ''' Counts every stored line, including comments and blank lines; it is 0 until ParseFile has
    ''' run.
    ''' </summary>
    Friend ReadOnly Property LineNbr As Integer
        Get
            Return m_Lines.Count
        End Get
    End Property

    ''' <summary>
    ''' Only checks that the file exists and records the settings; nothing is read until ParseFile
    ''' is called.
    ''' </summary>
    Friend Sub New(ByVal sFile As String, ByVal bIsCrypted As Boolean)

        MyBase.New()

        'First test whether file does exist
        If File.Exists(sFile) Then

            _FileName = sFile
            _Crypted = bIsCrypted

            ' Creates the empty collections so LineNbr and getValue work even before any parse.
            resetContent()

        Else

            Throw New ArgumentException("The passed file '" & sFile & "' does not exist")

        End If

    End Sub

    Private Sub resetContent()

        Try

            'Initialize the empty array
            m_Sections = New Dictionary(Of String, ClassSection)(System.StringComparer.OrdinalIgnoreCase)

            'Initialize empty sorted list
            m_Lines = New SortedList(Of Integer, String)

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "resetContent error: " & ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns True after reading the whole file, and False if the file has disappeared or any step
    ''' throws; each call discards earlier content.
    ''' </summary>
    Friend Function ParseFile() As Boolean

        Try

            resetContent()


            Dim oINIsr As StreamReader
            Dim sRecord As String

            Dim sSectionName As String
            Dim sKeyCurrent As String = ""
            Dim sKey As String
            Dim sValue As String

            Dim oClassCurrent As ClassSection = Nothing

            Dim iCPos As Integer
            ' 1-based line number used as the m_Lines key; iRPos - 1 is the 0-based index that
            ' picks the starting key position, matching linePos in encryptFile.
            Dim iRPos As Integer = 1

            If File.Exists(FileName) Then

                If Crypted Then
                    'Get cryption code
                    LoadKeyWord()
                End If

                oINIsr = New StreamReader(FileName, System.Text.Encoding.Default)

                While oINIsr.Peek >= 0

                    sRecord = oINIsr.ReadLine()

                    If Crypted Then
                        ' Decryption runs before trimming because each shift depends on the
                        ' character's position in the raw line.
                        sRecord = UncryptLine(sRecord, iRPos - 1)
                    End If

                    sRecord = sRecord.Trim

                    'Save the INI file LINE
                    m_Lines.Add(iRPos, sRecord)
                    iRPos += 1

                    ' Comment lines are kept in m_Lines but add nothing to the sections.
                    If sRecord.StartsWith(";") Then

                    ElseIf sRecord.StartsWith("[") Then

                        iCPos = sRecord.IndexOf("]")

                        If iCPos > 0 Then

                            ' For "[main] x" the ']' is at index 5, so the name is Substring(1,
                            ' 4), giving "MAIN". A line with no ']' is ignored.
                            sSectionName = sRecord.Substring(1, iCPos - 1).ToUpper

                            ' On a duplicate section header AddSection returns False and
                            ' oClassCurrent stays on the previous section, so the following keys
                            ' go there.
                            If AddSection(sSectionName) Then
                                oClassCurrent = m_Sections(sSectionName)
                                sKeyCurrent = ""
                            End If

                        End If

                    ElseIf sRecord.IndexOf("=") > 0 Then


                        ' For "port=80" the '=' is at index 4, giving the key "port" and the value
                        ' "80". A line starting with '=' has index 0 and falls through to the
                        ' continuation branch.
                        iCPos = sRecord.IndexOf("=")

                        ' Key lines that appear before the first section header are dropped.
                        If Not IsNothing(oClassCurrent) Then

                            sKey = sRecord.Substring(0, iCPos)

                            sValue = ""
                            ' For "port=" the length is 5 and iCPos is 4, so Substring(5) yields
                            ' an empty value.
                            If sRecord.Length > iCPos Then
                                sValue = sRecord.Substring(iCPos + 1)
                            End If

                            ' A duplicate key is rejected, so continuation lines keep appending to
                            ' the last key that was accepted.
                            If oClassCurrent.AddKey(sKey, sValue) Then
                                sKeyCurrent = sKey
                            End If

                        End If

                    Else

                        ' A non-empty line without '=' is a continuation: "ab" following "k=x"
                        ' turns the value into "xab", with no separator added.
                        If sRecord.Length > 0 Then
                            If Not IsNothing(oClassCurrent) And sKeyCurrent.Length > 0 Then
                                oClassCurrent.AddKeyValue(sKeyCurrent, sRecord)
                            End If
                        Else
                            'Empty line here...
                        End If
                    End If

                End While

                oINIsr.Close()

                Return True

            Else

                Return False

            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ParseFile error: " & ex.Message, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Undoes encryptFile by subtracting the shift for each character. The key position starts at
    ''' LineNum mod the keyword length and wraps to 0 after the last keyword character.
    ''' </summary>
    Private Function UncryptLine(ByVal sLine As String, ByVal LineNum As Integer) As String

        Try

            Dim lCode As Int32
            Dim iReturn As Integer
            Dim sReturn As String
            Dim iKeyLen As Integer = m_keyword.Length - 1
            ' For example, with a 5-character keyword, line index 7 starts at key position 2.
            Dim keyPos As Integer = LineNum Mod (iKeyLen + 1)
            Dim linePos As Integer

            sReturn = ""
            linePos = keyPos

            For iReturn = 1 To Len(sLine)

                lCode = Asc(Mid$(sLine, iReturn))

                ' If a subtraction drops below zero, Convert.ToChar throws and the whole line
                ' comes back as an empty string.
                sReturn = sReturn & Convert.ToChar(lCode - m_ccode(linePos))

                If linePos < iKeyLen Then

                    linePos += 1

                Else

                    linePos = 0

                End If

            Next

            Return sReturn

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ParseFile error: " & ex.Message, "")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Fills m_ccode from the keyword's character codes. It stops and logs at the first character
    ''' above 127, which leaves later entries unchanged.
    ''' </summary>
    Private Sub LoadKeyWord()

        Try
            Dim lLen As Integer
            lLen = Len(m_keyword) - 1

            Dim i As Integer
            For i = 0 To lLen
                m_ccode(i) = Asc(Mid$(m_keyword, i + 1))

                If m_ccode(i) > 127 Then
                    'Error
                    newLogEvent(LogTypes.EROR, "LoadKeyWord error: 62", "")
                    Exit Sub
                End If
            Next i

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ParseFile error: " & ex.Message, "")
        End Try

    End Sub

    'Return the value of a given key of a given section
    Friend Function getValue(ByVal sSection As String, ByVal sKey As String) As String

        Try

            ' Both dictionaries ignore case. A missing section or key returns "", the same as a
            ' key whose value is empty.
            If m_Sections.ContainsKey(sSection) Then
                If m_Sections(sSection).Keys.ContainsKey(sKey) Then
                    Return m_Sections(sSection).Keys(sKey)
                End If
            End If

            Return ""

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "getValue error: " & ex.Message, "")
            Return ""
        End Try

    End Function

    'Add a section to the INI class
    Private Function AddSection(ByVal sSectionName As String) As Boolean

        Try

            ' The first occurrence of a section wins; later headers with the same name only log a
            ' warning.
            If m_Sections.ContainsKey(sSectionName) Then
                newLogEvent(LogTypes.WARN, "AddSection info: Section " & sSectionName & " already exists, ignoring this second section", "")
                Return False
            Else
                m_Sections.Add(sSectionName, New ClassSection(sSectionName))
                Return True
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "AddSection error: " & ex.Message, "")
            Return False
        End Try

    End Function


    'Encrypt the INI file into a file with same name but ext = ngcc
    Friend Function encryptFile(ByRef sMessage As String) As Boolean

        ' Writes an encrypted copy next to the source. It requires an unencrypted instance, an
        ' existing file and a .ngcd extension; sMessage is set on every outcome except an
        ' exception.
        Try

            newLogEvent(LogTypes.INFO, "File encrpytion of file '" & FileName & "' started...", "")

            If Crypted Then
                sMessage = "Source file '" & FileName & "' is already encrypted!"
                newLogEvent(LogTypes.EROR, sMessage, "")
                Return False
            End If

            If Not File.Exists(FileName) Then
                sMessage = "Source file '" & FileName & "' to encrypt does not exist"
                newLogEvent(LogTypes.EROR, sMessage, "")
                Return False
            End If

            Dim sSourceEXT As String
            Dim sTargetEXT As String = ".ngcc"

            sSourceEXT = Path.GetExtension(FileName)
            ' The extension test ignores case, so ".NGCD" is accepted as well.
            If String.Compare(sSourceEXT, ".ngcd", True) <> 0 Then
                sMessage = "Source file '" & FileName & "' has wrong extension (expected: ngcd)"
                newLogEvent(LogTypes.EROR, sMessage, "")
                Return False
            End If

            LoadKeyWord()

            Dim sFileSource As String
            Dim sFileTarget As String
            Dim sCrypteLine As String

            Dim clen As Int32
            Dim sFile As String
            Dim sFileName As String
            Dim cpos As Integer
            Dim linePos As Integer, keyPos As Integer

            Dim iKeyLen As Integer = m_keyword.Length - 1

            sFile = Path.GetDirectoryName(FileName)
            sFileName = Path.GetFileNameWithoutExtension(FileName)

            ' For example, "C:\cfg\tool.ngcd" is written to "C:\cfg\tool.ngcc"; any existing
            ' target is deleted first.
            sFileTarget = Path.Combine(sFile, sFileName & sTargetEXT)

            If File.Exists(sFileTarget) Then
                newLogEvent(LogTypes.INFO, "Deleting already present encrypted file '" & sFileTarget & "'", "")
                File.Delete(sFileTarget)
            End If

            Dim oINIsr As StreamReader
            Dim oINISw As StreamWriter

            oINIsr = New StreamReader(FileName, System.Text.Encoding.Default)
            oINISw = New StreamWriter(sFileTarget, False, System.Text.Encoding.Default)

            ' The 0-based line counter cycles over the keyword length, so line k starts at key
            ' position k mod that length, exactly as UncryptLine expects.
            linePos = 0

            While oINIsr.Peek() >= 0

                sFileSource = oINIsr.ReadLine()
                sCrypteLine = ""
                keyPos = linePos

                For cpos = 1 To Len(sFileSource)

                    clen = Asc(Mid$(sFileSource, cpos))

                    ' Characters at or above 128 are replaced by code 127 before shifting, so
                    ' after a round trip they decrypt as character 127.
                    If clen < 128 Then
                        sCrypteLine = sCrypteLine & Chr(clen + m_ccode(keyPos))
                    Else
                        sCrypteLine = sCrypteLine & Chr(&H7F + m_ccode(keyPos))
                    End If
                    If keyPos < iKeyLen Then
                        keyPos = keyPos + 1
                    Else
                        keyPos = 0
                    End If

                Next cpos

                oINISw.WriteLine(sCrypteLine)

                If linePos < iKeyLen Then
                    linePos = linePos + 1
                Else
                    linePos = 0
                End If

            End While

            oINIsr.Close()
            oINISw.Close()

            sMessage = "File encryption finished OK (" & sFileTarget & ")"

            newLogEvent(LogTypes.INFO, sMessage, "")

            Return True

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "encryptFile error: " & ex.Message, "")
            Return False
        End Try

    End Function


    ''' <summary>
    ''' One section: its name plus a key/value dictionary whose key lookups ignore case.
    ''' </summary>
    Public Class ClassSection

        Friend Property Name As String
        Friend Property Keys As Dictionary(Of String, String)

        Friend Sub New(ByVal sName As String)

            Name = sName
            Keys = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        End Sub

        ''' <summary>
        ''' The first value for a key wins; a repeated key is logged and returns False, leaving the
        ''' stored value unchanged.
        ''' </summary>
        Friend Function AddKey(ByVal sKey As String, ByVal sVal As String) As Boolean

            Try

                If Not Keys.ContainsKey(sKey) Then
                    Keys.Add(sKey, sVal)
                    Return True
                Else
                    newLogEvent(LogTypes.EROR, "AddKey error: Key " & sKey & " already exists in section " & Name, "")
                    Return False
                End If

            Catch ex As Exception
                newLogEvent(LogTypes.EROR, "AddKey error: " & ex.Message, "")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Appends text directly to an existing value to build multi-line values, and fails if the
        ''' key is absent.
        ''' </summary>
        Friend Function AddKeyValue(ByVal sKey As String, ByVal sVal As String) As Boolean

            Try

                If Keys.ContainsKey(sKey) Then
                    Keys(sKey) = Keys(sKey) & sVal
                    Return True
                Else
                    newLogEvent(LogTypes.EROR, "AddKeyValue error: Key " & sKey & " does not exists in section " & Name, "")
                    Return False
                End If

            Catch ex As Exception
                newLogEvent(LogTypes.EROR, "AddKeyValue error: " & ex.Message, "")
                Return False
            End Try

        End Function

    End Class


End Class
