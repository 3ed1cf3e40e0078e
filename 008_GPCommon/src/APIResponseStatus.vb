''' <summary>
''' Holds an API response's code and message in a nested ResponseStatus field.
''' </summary>
Public Class APIResponseStatus

  Public Class APIResponse
    Public Code As String
    Public Message As String
  End Class

  Public ResponseStatus As APIResponse

End Class
