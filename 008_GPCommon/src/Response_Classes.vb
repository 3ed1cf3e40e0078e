''' <summary>
''' Plain data holders for login and account-creation results, plus enums for login status and
''' response codes. The only logic is in the ApiToken setter of APILoginResponse. It parses the
''' value as a GUID and stores its canonical hyphenated lower-case text, so the same GUID written in
''' another format is stored identically. Any value that does not parse, Nothing included, raises an
''' exception that wraps the parse error. The second login result class keeps its token as a Guid
''' instead.
''' </summary>
Public Class APILoginResponse
    Public Class APIResponseStatus
        Public Code As String
        Public Message As String

    End Class

    Public ResponseStatus As APIResponseStatus

    Public UserID As String

    Private _ApiToken As String
    Public Property ApiToken As String
        Get
            Return _ApiToken
        End Get
        Set(ByVal value As String)
            Try
                _ApiToken = Guid.Parse(value).ToString()
            Catch ex As Exception
                Throw New Exception("ApiToken must be a valid GUID", ex)
            End Try
        End Set
    End Property

End Class

Public Class PepperiLoginResponse
    Public ResponseStatus As PepperiLoginResponseCode
    Public ResponseMessage As String
    Public UserID As String
    Public ApiToken As Guid
    Public ClientName As String
End Class

Public Enum PepperiLoginResponseCode
    Authorized = 1
    Disabled = 2
    NoLicense = 3
    NotExists = 4
    PepperiError = 5
End Enum

Public Enum PepperiResponseCode
    OK = 0
    AuthFailure = -1
End Enum

Public Class PepperiAccountResult
    Public IsCreated As Boolean
    Public UserId As String
    Public Message As String
End Class
