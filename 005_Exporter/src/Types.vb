' Namespace-level types frmMain uses. Values and shapes come from their uses: statusCodes is
' shown in 006's progress bar (0..100, ErrorStop -1), GPAPILoginResponse follows GPCommon.Main's
' 1..4 login codes, APICodes.Success is the API's 0, and the JSON classes carry the field names
' the web API reads and writes.

Public Enum statusCodes
    Begin = 0
    ReadingData = 10
    ProcessingData = 20
    ApplySettings = 30
    CreatingCategories = 40
    ApplyMapping = 50
    CreatingFilters = 60
    WritingCSV = 70
    SendingData = 80
    Finish = 100
    ErrorStop = -1
End Enum

Public Delegate Sub ProcessStatusDelegate(ByVal status As statusCodes, ByVal Message As String)
Public Delegate Function CheckExitDelegate() As Boolean

''' <summary>Target object ids of the web service's mapping; 0 is none of them.</summary>
Public Enum TargetObjectsEnum
    Items = 1
    Accounts
    Activities
    Contacts
    User_Defined_Tables
    Transactions
    Transaction_lines
    Price_lists
    Special_price_lists
    Account_catalogs
    Account_users
    Account_inventory
    Inventory
    Item_prices
    NoMap
End Enum

Public Enum GPAPILoginResponse
    Ok = 1
    AccountExpired = 2
    MissingExportLicense = 3
    LoginDenied = 4
End Enum

Public Enum APICodes
    Success = 0
End Enum

Public Class APIUploadJobResponse
    Inherits GPCommon.APIResponseStatus
    Public jobID As String
End Class

Public Class APIGetUploadStatusResponse
    Inherits GPCommon.APIResponseStatus
    Public Class UploadJobStatus
        Public Code As String
        Public Description As String
    End Class
    Public jobStatus As UploadJobStatus
End Class

Public Class JsonUpload
    Public Class DataTypeUpload
        Public Name As String
    End Class
    Public dataType As DataTypeUpload
    Public csvData As String
End Class

Public Class JsonSetMaping
    Public Class KeyValInnerArray
        Public Key As String
        Public Value As String
    End Class
    Public Class KeyValOuterArray
        Public Key As String
        Public Value As KeyValInnerArray()
    End Class
    Public headerMappings As KeyValOuterArray()
End Class

Public Class APICreateMainCategories
    Public mainCategoryNames As String()
End Class

Public Class APICreateFilters
    Public Class APISingleFilter
        Public FilterFieldName As String
        Public FilterName As String
        Public FilterValues As String()
        Public FilterMainCategoryIds As String()
    End Class
    Public filters As APISingleFilter()
End Class

Public Class JsonSettings
    Public Class KeyValObject
        Public Key As String
        Public Value As String
    End Class
    Public settings As KeyValObject()
End Class
