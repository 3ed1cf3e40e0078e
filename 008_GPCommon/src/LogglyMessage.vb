''' <summary>
''' One instance is reused per Loggly object: the first three fields are set once, the rest are
''' overwritten by every SendLog call.
''' </summary>
Public Class LogglyMessage

  'properties
  '   - inserted in the constructor ( these extra fields can be used for the customer to "tag" his logs - for example when the same client has more than one parallel server ) & API User for all clients to use 
  Public ApplicationName As String
  Public ClientName As String 'ea : customer name
  Public ApiUser As String 'from webservice (sync) / from config (export)
  '  - inserted when making the log entry
  Public LogLevel As String  'error / info 
  Public Action As String 'ea : import items
  Public Message As String 'the error object / message
  '  - must be asked as optional in the log call ( could be empty )
  Public DebugMessage As String
  Public SourceObject As String  'ea : file name 
  Public TargetObject As String  'ea : document number 

End Class
