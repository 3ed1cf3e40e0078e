''' <summary>
''' Result record for a transaction call: a success, failure or warning outcome, user and debug
''' messages, identifiers, a link, the object concerned and a retry flag. IsNewClient is held as
''' text, not Boolean.
''' </summary>
Public Class TransactionResponse
    Public Enum ResultType
        OnlineResponse_Success = 1
        OnlineResponse_Failure = 2
        OnlineResponse_Warning = 3

    End Enum
    Public TargetObject As Object
    Public Result As ResultType
    Public Message As String
    Public TxnNumber As String
    Public PepperiID As String
    Public DebugMessage As String
    Public ExternalLink As String
    Public TransactionId As String
    Public IsNewClient As String
    Public ClientExternalId As String
    Public IsRetry As Boolean
End Class
