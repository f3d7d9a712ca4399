''' <summary>
''' Immutable record of one project library; addLibraryFileToList passes an upper-cased key as
''' LibID, which is also its dictionary key.
''' </summary>
Public Class PG5Library

    Public ReadOnly Property LibID As String 'Usually 1 word e.g. 'Cop', 'Paf', 'Optima' and is read from ProjectFile
    Public ReadOnly Property SaialinPath As String 'Full path to saialin file from project file
    Public ReadOnly Property Version As String
    Public ReadOnly Property Name As String

    Public Sub New(ByVal sLibID As String, ByVal sSaialinPath As String, ByVal sVersion As String, ByVal sName As String)
        _LibID = sLibID
        _SaialinPath = sSaialinPath
        _Version = sVersion
        _Name = sName
    End Sub

End Class
