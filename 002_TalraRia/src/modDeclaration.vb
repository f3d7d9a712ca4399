''' <summary>
''' Values shared by the whole program: the application settings with the file they are kept in,
''' and the program name and version shown to the user and written into generated files.
''' </summary>
Module modDeclaration
    Friend GlobalSettings As ClassSettings
    Friend SettingsFile As String = ""
    Friend sDisplayName As String = ""
    Friend sDisplayVersion As String = ""
    Friend iDisplayVersion As Integer = 0
End Module
