Imports System.Text.RegularExpressions

''' <summary>
''' One classification code (CLC) with its allowed CLN list, enabled flag and description.
''' </summary>
Public Class ClassCLS

    'Every record has a "LATCH code" (CLC)
    Friend ReadOnly Property CLC As String

    'The position in the sorted collection
    Friend ReadOnly Property CLC_SortOrder As Integer

    'Every record has a CLN (CLassification Number)
    Friend Property CLN As String

    'Every LATCH code can be enabled or disabled
    Friend Property Enabled As Boolean

    'Every record has an associated description
    Friend Property Description As String

    ''' <summary>
    ''' The code must be exactly one character. It is uppercased first, so "a" is stored as "A".
    ''' Anything else throws.
    ''' </summary>
    Friend Sub New(ByVal sCode As String, ByVal iSortPos As Integer)

        Dim oMatch As Match

        'Regex to match A-Z, 0-9 and AT symbols $@#&
        oMatch = Regex.Match(sCode.ToUpper, "^[A-Z0-9\$@#&]$")

        If oMatch.Success Then

            _CLC = oMatch.Value
            _CLC_SortOrder = iSortPos

            CLN = ""
            Enabled = False
            Description = ""

        Else

            Throw New ArgumentException("Invalid CLC passed: '" & sCode & "', valid CLC are: A-Z, 0-9, $, @, #, &")

        End If

    End Sub

    ''' <summary>
    ''' CLN is a comma-separated list of numbers or inclusive ranges. Example: for "3,10..20", a
    ''' file CLN of 15 passes and 9 fails. An empty file CLN always passes. A non-numeric CLN or any
    ''' exception fails.
    ''' </summary>
    Friend Function CheckCLN(ByVal sFileCLN As String) As Boolean

        Try

            Dim iCLN As Integer
            Dim iCLNMin As Integer
            Dim iCLNMax As Integer
            Dim asCLN() As String
            Dim scln As String

            If sFileCLN.Length > 0 Then

                If IsNumeric(sFileCLN) Then

                    ' Val reads only the leading number, and CInt rounds it.
                    iCLN = CInt(Val(sFileCLN))

                    asCLN = CLN.Split(","c)

                    For Each scln In asCLN

                        'Check for range like 56..234
                        If scln.Contains("..") Then

                            iCLNMin = CInt(Val(scln.Substring(0, scln.IndexOf(".."))))
                            iCLNMax = CInt(Val(scln.Substring(scln.IndexOf("..") + 2)))
                            If iCLN >= iCLNMin And iCLN <= iCLNMax Then
                                Return True
                            End If

                        Else

                            iCLNMin = CInt(Val(scln))
                            If iCLNMin = iCLN Then
                                Return True
                            End If

                        End If

                    Next

                End If

            Else

                'File contains no CLN, so... OK
                Return True

            End If

            Return False

        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
