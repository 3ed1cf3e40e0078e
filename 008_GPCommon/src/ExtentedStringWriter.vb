' Reports a caller-chosen encoding through Encoding while the text itself still builds in memory
' as a StringWriter does.
Imports System.IO
Imports System.Text

Public NotInheritable Class ExtentedStringWriter
    Inherits StringWriter

    Private ReadOnly stringWriterEncoding As Encoding
    Public Sub New(ByVal desiredEncoding As Encoding)
        stringWriterEncoding = desiredEncoding
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return stringWriterEncoding
        End Get
    End Property
End Class
