''' <summary>
''' Describes one definition file: the constructor splits the given full path into its parts, starts
''' every text setting empty and attaches a fresh configuration.
''' </summary>
Friend Class ClassNGC_Definition
    Friend ReadOnly Property FileName As String

    Friend ReadOnly Property FilePath As String

    Friend ReadOnly Property AppKey As String

    Friend Property AppName As String

    Friend Property Version As String

    Friend Property MinConfVers As String

    Friend Property HelpFile As String

    Friend Property UserInfo As String

    Friend Property Configuration As ClassNGConfigurationFile

    Friend Sub New(ByVal sFileNameFull As String)

        ' The read-only parts are written through their backing fields, so only the constructor
        ' sets them; for dir\App.ngc, FileName is App.ngc, FilePath is dir and AppKey is App.
        Me._FileName = System.IO.Path.GetFileName(sFileNameFull)
        Me._FilePath = System.IO.Path.GetDirectoryName(sFileNameFull)
        Me._AppKey = System.IO.Path.GetFileNameWithoutExtension(sFileNameFull)

        Me.AppName = ""
        Me.Version = ""
        Me.MinConfVers = ""
        Me.HelpFile = ""
        Me.UserInfo = ""
        Me.Configuration = New ClassNGConfigurationFile
    End Sub

End Class
