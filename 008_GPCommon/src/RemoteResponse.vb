''' <summary>
''' Outcome of an export: success or failure, the exported file text, log details, and task and
''' client identifiers.
''' </summary>
Public Class RemoteResponse
    Public Enum ResultType
        ExportResponse_Success = 1
        ExportResponse_Failure = 2
    End Enum
    Public Result As ResultType
    Public FileContent As String
    Public LogDetails As String
    Public TaskLogId As String
    Public ClientId As String
End Class
