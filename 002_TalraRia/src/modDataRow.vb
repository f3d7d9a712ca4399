''' <summary>
''' Row record with index data on top of the shared template fields. Opti and the Idx properties
''' start as False, 0 and "" until a reader fills them.
''' </summary>
Friend Class DATA_ROW
    Inherits DATA_ROW_BASE

    Friend Property Opti As Boolean = False
    Friend Property IdxNbr As Integer = 0
    Friend Property IdxVal As String = ""
    Friend Property IdxCol As String = "" ' Column - Variable or Parameter
End Class

Friend Class VAR_DATA_ROW
    Inherits DATA_ROW_BASE

    Friend Property vari As String = ""
    ''' <summary>
    ''' NbVa and the nmin, nmax, vmin and vmax bounds start at -1, which sets them apart from any
    ''' count or value of zero or more that a reader stores.
    ''' </summary>
    Friend Property NbVa As Integer = -1
    ''' <summary>
    ''' A VB bound of 64 gives 65 elements, indices 0 to 64, in both arrays.
    ''' </summary>
    Private m_colo(64) As Integer
    Private m_valu(64) As Integer

    Friend Property nmin As Integer = -1
    Friend Property nmax As Integer = -1
    Friend Property vmin As Integer = -1
    Friend Property vmax As Integer = -1

End Class

Friend Class DATA_ROW_BASE
    '=======================================================================================================
    '
    '   This class contains the structure of the rows from the Models tab and model patachelib tabs
    '
    '   For information, all the PTCs of the PTL - get_lib - or only those used by the model  - get_model - 
    '   are registered also in this structure
    '
    '   The specificity of this internal data structure is that, in addition of arrays - string and integer -
    '   used in the data processing, and which are either readen in the source (model or lib file) , have
    '   also information on the TARGET File structure (The Configurator File structure for these informations)
    '   that is, how fields should be fed in the target field.
    '
    '=======================================================================================================
    Friend Property Name As String = ""                     ' Parameter Template Coding (PTC), as a string
    ''' <summary>
    ''' Keyed by integer column number, giving the Excel column name for each field.
    ''' </summary>
    Friend Property ExcelColNames As New Dictionary(Of Integer, String)

    Friend Property Form As String = ""                     ' Parameter Template Value, as a string
    Friend Property Row_Case As RowCase = RowCase.AsEntry   ' Row Decoding Model
    Friend Property NbPa As Integer = 0                     ' Number
    Friend Property ParSep As String = ","                  ' Parameter Separator, for Decoding model 4)
    Friend Property Used As Boolean = False                 ' Flag for Templates not used in a model

    ' Parameters for lib management in target file
    Friend Property Righ As Boolean = False    ' if TRUE, record must be written "as is" at same position
    Friend Property Zero As Boolean = False    ' if TRUE, record must be written at position z_first - use also for Comm et bit (/)
    Friend Property TLen As Integer = 0        ' Template length for fixed length files

End Class

Friend Class ExPar

    Friend Property Prefix As String = ""
    Friend Property Index As Boolean = False
    Friend Property RowNr As Boolean = False
End Class

Friend Class call_text
    Private m_Text As String
    Friend Property TextSymb As String
    Friend Property Text As String

        Get
            ' PadRight only widens and never cuts. With Length 5, "AB" reads back as "AB   ", and
            ' a seven-character text comes back unchanged.
            If Length > 0 Then
                Return m_Text.PadRight(Length)
            Else
                Return m_Text
            End If

        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property
    ''' <summary>
    ''' Index and Length start at -1 and 0, so a new item reads back its text unpadded.
    ''' </summary>
    Friend Property Index As Integer = -1
    Friend Property Length As Integer = 0

    ' Create a new item
    Friend Sub New(Symbol As String, Value As String)
        TextSymb = Symbol
        ' The backing field is set directly, since the Text setter adds nothing here.
        m_Text = Value
    End Sub
End Class
