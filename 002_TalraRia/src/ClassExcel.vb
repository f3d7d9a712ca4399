Imports System.Data.OleDb

''' <summary>
''' Front end over two Excel back ends: an Excel application or an OLE DB driver. The access type is
''' fixed at construction and every call goes to that one back end. Most failures are caught and
''' logged, and the call then returns False or an empty DataSet instead of throwing.
''' </summary>
Public Class ClassExcel

#Disable Warning IDE1006 ' Naming Styles
#Disable Warning BC42301 ' XML comment block must immediately precede the language element
#Disable Warning BC31424 ' missing...
    '==========================================================================================================================================================
    '
    '   Class storing the data values read ( or to be written) form tables in the target Excel file
    '
    '   It manages connections and all the calls to read / Write values, sheets, etc..
    '   Strong point: it does not need to be adapted for the two types of read accesses to excel files:
    '       - a "direct" access (often called "OLE DB"), available as long as you have an ACE driver to access data
    '         from an excel file. The advantage is that you do not need a eecel App available on the machine running 
    '       the app
    '       - a "Excel application" driven thru the libraries, classes and method of a running Excel App. The advantage
    '       is that you don't need to install anything for the above mentioned driver. Prereauisite: you will need to install the runtime of Excel.
    '
    '   After opening the file, GetTable will be the key method, returning the table from a sheet nasse in the Excel file.
    '   
    '   You can choose: 
    '       - the sheet name to open
    '       - a data set including datatables from all the sheets.
    '==========================================================================================================================================================
#Enable Warning IDE1006 ' Naming Styles
#Enable Warning BC42301 ' XML comment block must immediately precede the language element
#Enable Warning BC31424 ' missing...
    Dim m_sConnBase As String

    ' Care To IMEX=1 or 2, if not numeric:
    ' Mixed data are read only if the first rows are used to guess the data type
    Private c_IMEX0 As String
    Private c_IMEX1 As String
    Private c_IMEX2 As String
    Private c_StringEnd As String


    Private m_Conn As OleDbConnection

    ' The Name of the excel file
    Friend ReadOnly Property FileName As String

        Get
            ' Only the back end picked in New exists and the other stays Nothing. This property
            ' has no Try, so a back-end exception reaches the caller unlogged.
            If m_AccessType = AccessTypes.ExcelApp Then
                Return m_ExcelAuto.FileName

            Else
                Return m_OLEDB.FileName

            End If

        End Get

    End Property

    ' Array of strings containing the sheet names
    Friend ReadOnly Property Sheets As List(Of String)
        Get
            ' No Try here either, so errors from the back end pass straight to the caller.
            If m_AccessType = AccessTypes.ExcelApp Then
                Return m_ExcelAuto.Sheets
            Else
                Return m_OLEDB.Sheets
            End If

        End Get
    End Property

    ''' <summary>
    ''' Set once in New. Any value other than ExcelApp sends every call to the OLE DB back end.
    ''' </summary>
    Private m_AccessType As AccessTypes

    Private m_ExcelAuto As ClassExcelAutomation
    Private m_OLEDB As ClassOLEDBInterface

#Disable Warning IDE1006 ' Naming Styles
#Disable Warning BC42301 ' XML comment block must immediately precede the language element
#Disable Warning BC31424 ' missing...
    '
    '   Purpose of new file:   Read Model file content as input
    '===================================================================================================================================================================
#Enable Warning IDE1006 ' Naming Styles
#Enable Warning BC42301 ' XML comment block must immediately precede the language element
#Enable Warning BC31424 ' missing...
    Public Sub New(ByVal sFileName As String, ByVal AccessType As AccessTypes)

        m_AccessType = AccessType

        ' The file is checked before any back end is built. A missing file is the only failure in
        ' this class reported by an exception instead of the log.
        If System.IO.File.Exists(sFileName) Then

            ' Exactly one of m_ExcelAuto and m_OLEDB is created here.
            If m_AccessType = AccessTypes.ExcelApp Then
                m_ExcelAuto = New ClassExcelAutomation(sFileName)
            Else
                ' Dans l'application Model_File_Reader, l'interface avec l'OLE-DB a été implémenté en 2 phases:
                ' d'abord, seulement le nécessaire pour gérer la lecture du fichier à convertir,
                ' ensuite, les autres cas, notamment la lecture du fichier lib et aussi l'éventuelle écriture du fichier cible
                m_OLEDB = New ClassOLEDBInterface(sFileName)
            End If

        Else
            Throw New ArgumentException("The passed file '" & sFileName & "' does not exist")
        End If

    End Sub

#Disable Warning IDE1006 ' Naming Styles
#Disable Warning BC42301 ' XML comment block must immediately precede the language element
#Disable Warning BC31424 ' missing...
    '
    '   Purpose of new file:   Read Model file content as input
    '===================================================================================================================================================================
#Enable Warning IDE1006 ' Naming Styles
#Enable Warning BC42301 ' XML comment block must immediately precede the language element
#Enable Warning BC31424 ' missing...
    Friend Function getSheets() As Boolean
        '
        '   Purpose of new file:   Read Model file content as input
        '
        Try

            If m_AccessType = AccessTypes.ExcelApp Then
                Return m_ExcelAuto.getSheets
            Else
                Return m_OLEDB.getSheets

            End If

        Catch ex As Exception
            ' getSheets failures are logged under the "OpenFile error" prefix.
            newLogEvent(LogTypes.EROR, "OpenFile error: " & ex.Message, "")
            Return False
        End Try


    End Function

#Disable Warning IDE1006 ' Naming Styles
#Disable Warning BC42301 ' XML comment block must immediately precede the language element
#Disable Warning BC31424 ' missing...
    '
    '   Purpose of new file:   Read Model file content as input
    '===================================================================================================================================================================
#Enable Warning IDE1006 ' Naming Styles
#Enable Warning BC42301 ' XML comment block must immediately precede the language element
#Enable Warning BC31424 ' missing...
    ''' <summary>
    ''' With no declared return type this returns Object. It is either the back end's result or
    ''' False after a logged exception.
    ''' </summary>
    Friend Function CloseFile()


        Try

            If m_AccessType = AccessTypes.ExcelApp Then
                Return m_ExcelAuto.CloseFile
            Else
                Return m_OLEDB.CloseFile
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "CloseFile error: " & ex.Message, "")
            Return False
        End Try

    End Function

#Disable Warning IDE1006 ' Naming Styles
#Disable Warning BC42301 ' XML comment block must immediately precede the language element
#Disable Warning BC31424 ' missing...
    '
    '   Purpose of new file:   Read Model file content as input
    '===================================================================================================================================================================
#Enable Warning IDE1006 ' Naming Styles
#Enable Warning BC42301 ' XML comment block must immediately precede the language element
#Enable Warning BC31424 ' missing...
    Friend Function getLibraryInfo(ByRef LibKey As String, ByRef LibName As String, ByRef LibUserInfo As String, ByRef sError As String) As Boolean
        '
        '   Purpose of new file:   Read Model file content as input
        '
        Try

            If m_AccessType = AccessTypes.ExcelApp Then
                Return m_ExcelAuto.getLibraryInfo(LibKey:=LibKey, LibName:=LibName, LibUserInfo:=LibUserInfo, sError:=sError)
            Else
                Return m_OLEDB.getLibraryInfo(LibKey:=LibKey, LibName:=LibName, LibUserInfo:=LibUserInfo, sError:=sError)
            End If


        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "getLibraryInfo error: " & ex.Message, "")
            ' The message goes back through sError as well as to the log, so callers can show it.
            sError = ex.Message
            Return False
        End Try


    End Function

    '=================================================================================================================================
    '
    '   Purpose of new file:   Read Model file content as input
    '=================================================================================================================================

    ''' <summary>
    ''' Retrieves data tables from an Excel file based on the specified sheet and header information.
    ''' </summary>
    ''' <param name="sSheet">The name of the sheet to retrieve data from.</param>
    ''' <param name="bHDR">A boolean indicating whether the header is vertical (True) or horizontal (False).</param>
    ''' <returns>A DataSet containing the retrieved data tables.</returns>
    Friend Function getTable(ByVal sSheet As String, ByVal bHDR As Boolean) As DataSet


        'Purpose of new file:   Read Model file content as input
        Try

            ' Delegate to  the excel automation class
            If m_AccessType = AccessTypes.ExcelApp Then
                ' With the Excel application, bHDR picks one of two readers. True selects the
                ' vertical reader and False the horizontal one. OLE DB receives the flag itself.
                If bHDR Then
                    Return m_ExcelAuto.getTableVertical(sSheet)
                Else
                    Return m_ExcelAuto.getTableHorizontal(sSheet)
                End If
            Else
                Return m_OLEDB.getTable(sSheet, bHDR)
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "getTable error: " & ex.Message, "")
            ' On failure the DataSet is empty, not Nothing, so callers must check Tables.Count.
            Return New DataSet()
        End Try


    End Function

    '=================================================================================================================================
    '
    '   Purpose of new file:   Write Model file content as output
    '=================================================================================================================================
    Friend Function saveExcelFile() As Boolean


        Try

            ' Pour l'instant:  Ecriture seulement avec excel app
            If m_AccessType = AccessTypes.ExcelApp Then
                ' Saving works only through the Excel application.
                Return m_ExcelAuto.saveExcelFile


            Else
                ' With OLE DB this returns False without logging anything, so False does not
                ' always come with a log entry.
                Return False
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "saveExcelFile error: " & ex.Message, "")
            Return False
        End Try

    End Function




    '=================================================================================================================================
    '
    '   Purpose of new file:   Read Model file content as input
    '=================================================================================================================================
    Friend Function ClearCLF(sTableName As String, sColExcelName As String, iLastRow As Integer) As Boolean

        '===============================================================================================================================
        Try

            If m_AccessType = AccessTypes.ExcelApp Then
                ' sColExcelName and iLastRow are passed on as given.
                Return m_ExcelAuto.ClearCLF(sTableName, sColExcelName, iLastRow)
            Else
                Return m_OLEDB.ClearCLF(sTableName, sColExcelName, iLastRow)
            End If

        Catch ex As Exception
            newLogEvent(LogTypes.EROR, "ClearCLF error: " & ex.Message, "")
            Return False
        End Try

        '===============================================================================================================================

    End Function
    ''' <summary>
    ''' CLFList is a SortedDictionary, so its entries enumerate in ascending integer key order. It
    ''' is passed ByRef, so the back end may replace the caller's reference.
    ''' </summary>
    Friend Function WriteCLF(sTableName As String, ByRef CLFList As SortedDictionary(Of Integer, String), iLastLine As Integer) As Boolean


        '===============================================================================================================================
        Try

            If m_AccessType = AccessTypes.ExcelApp Then
                Return m_ExcelAuto.WriteCLF(sTableName, CLFList, iLastLine)
            Else
                Return m_OLEDB.WriteCLF(sTableName, CLFList, iLastLine)
            End If

        Catch ex As Exception
            ' Write failures are logged under the same "ClearCLF error" prefix as ClearCLF, so the
            ' prefix alone does not tell the two calls apart.
            newLogEvent(LogTypes.EROR, "ClearCLF error: " & ex.Message, "")
            Return False
        End Try

        '===============================================================================================================================


    End Function
End Class
