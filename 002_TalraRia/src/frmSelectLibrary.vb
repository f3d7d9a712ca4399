''' <summary>
''' Lets the user pick one library definition of a PG5 installation and hands it back through
''' SelectedDefinition. Load fills _Definitions and the list box side by side, so a list index is
''' also an index into _Definitions. Select copies the entry at that index and sets DialogResult to
''' OK, while Cancel and Escape only close the form. Errors are logged with newLogEvent, not raised.
''' </summary>
Public Class frmSelectLibrary

#Region "Membervariablen"
    Private _PG5Vers As PG5Version
    ''' <summary>
    ''' Runs parallel to lstLibraries.Items, so entry i of the list box shows _Definitions(i).
    ''' </summary>
    Private _Definitions As List(Of ClassNGC_Definition)
#End Region

#Region "Construction/Destruction"
    Public Sub New(ByVal PG5Vers As PG5Version)

        InitializeComponent()

        _PG5Vers = PG5Vers
        _Definitions = New List(Of ClassNGC_Definition)

    End Sub
#End Region

#Region "Properties"
    ''' <summary>The library definition chosen with Select; Nothing until then.</summary>
    Friend ReadOnly Property SelectedDefinition As ClassNGC_Definition
#End Region

#Region "Methods"

    Private Sub frmSelectLibrary_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '---list the library definitions of the PG5 installation; files that failed to parse
            ' come back as Nothing and are left out
            For Each def As ClassNGC_Definition In ClassDefinition.SeachNGCCFiles(_PG5Vers)
                If Not IsNothing(def) Then
                    _Definitions.Add(def)
                    Me.lstLibraries.Items.Add(def.AppName & " (" & def.AppKey & ")")
                End If
            Next
            ' Preselects the first library so Select works without a click; with no definitions
            ' the index stays -1.
            If Me.lstLibraries.Items.Count > 0 Then Me.lstLibraries.SelectedIndex = 0
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSelectLibrary Load error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '---dialog canceled, no library chosen
        Try
            Me.Close()
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSelectLibrary btnCancel_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            ' With nothing selected the click does nothing and the dialog stays open.
            If Me.lstLibraries.SelectedIndex >= 0 Then
                ' This is correct only while the list box and _Definitions were filled together in
                ' Load.
                _SelectedDefinition = _Definitions(Me.lstLibraries.SelectedIndex)
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            Call newLogEvent(LogTypes.EROR, "frmSelectLibrary btnSelect_Click error: " & ex.Message, "")
        End Try
    End Sub

    Private Sub frmSelectLibrary_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '---ecape: Close
        Try
            ' Closes without setting DialogResult to OK, so SelectedDefinition stays Nothing;
            ' exceptions here are ignored.
            If e.KeyCode = Keys.Escape Then Me.Close()
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class
