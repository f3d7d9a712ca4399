''' <summary>
''' Shared enumerations: the spreadsheet access method, data orientation states, result codes (zero
''' on success, negative otherwise) and row letter-case options.
''' </summary>
Public Enum AccessTypes
    ACE_OLEDB = 0
    ExcelApp = 1
End Enum

Public Enum Orientations
    RowData = 0
    ColData = 1
    NotYetFound = 2
    RowData_RepeatCall = 3
End Enum

Public Enum ResultCodes
    OK = 0
    NGCCNotPresent = -1
    CompileError = -2
    CatchErrorLoad = -101
    FatalErrors = -102
    Undefined = -999
End Enum

Public Enum RowCase
    AsEntry = 0
    Lower = 1
    Upper = 2
End Enum
