''' <summary>
''' Holds application-wide state shared between forms: the source kind and the text-import options,
''' kept as strings, that frmSourceText fills in, plus the flag it sets for creating new settings.
''' </summary>
Module modMain
    Public Enum SourceType
        SQL = 1
        ODBC = 2
        TXT_DELIM = 3
        TXT_FIXED = 4
        EXCEL = 5
    End Enum
    Public strSettingID As String = ""
    Public strSource As String = ""
    Public srcType As SourceType
    Public strObjectType As String = ""
    Public strDelimIn As String = ""
    Public strQualifierIn As String = ""
    Public strHasHeader As String = ""
    Public strFixedWidth As String = ""
    Public isCreateNewSettings As Boolean = False
End Module
