''' <summary>
''' Holds configuration settings and its source sheets, which are kept sorted by integer key. The
''' sheet list is exposed only through a read-only property, so callers change the returned list
''' instead of replacing it.
''' </summary>
Friend Class ClassNGConfigurationFile
    Private m_Sheets As SortedList(Of Integer, ClassNGConfigSourceSheet)
    Friend Property MinVersion As Integer
    Friend Property MaxVersion As Integer
    Friend Property ConfigurationFileName As String
    Friend Property DataSheetNbr As Integer
    Friend Property IncludeFiles As List(Of String)
    Friend Property TemplateFile As String
    Friend Property StartMacros As List(Of String)
    Friend Property EndMacro As String
    Friend ReadOnly Property Sheets As SortedList(Of Integer, ClassNGConfigSourceSheet)
        Get
            Return m_Sheets
        End Get
    End Property

    Friend Sub New()

        ' The default version range is exactly 1 to 1.
        Me.MinVersion = 1
        Me.MaxVersion = 1
        Me.ConfigurationFileName = ""
        Me.DataSheetNbr = 0
        Me.IncludeFiles = New List(Of String)
        Me.TemplateFile = ""
        Me.StartMacros = New List(Of String)
        Me.EndMacro = ""

        Me.m_Sheets = New SortedList(Of Integer, ClassNGConfigSourceSheet)
    End Sub

End Class
