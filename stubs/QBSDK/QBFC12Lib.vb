' Stand-in for the accounting host's QBFC12Lib (session and HostQuery through QBFC), as
' 004_QBImporterConfig calls it; the work is done by the shared core in CompanyFile.vb.
Namespace Global.QBFC12Lib

    ''' <summary>
    ''' Mimics QBFC's session manager by forwarding each call to a shared QBSDK.Session; DoRequests
    ''' turns the request's builder into XML, sends it and wraps the reply.
    ''' </summary>
    Public Enum ENConnectionType
        ctUnknown = 0
        ctLocalQBD = 1
        ctLocalQBDLaunchUI = 2
        ctRemoteQBD = 3
        ctRemoteQBOE = 4
    End Enum

    Public Enum ENOpenMode
        omSingleUser = 0
        omMultiUser = 1
        omDontCare = 2
    End Enum

    Public Enum ENRqOnError
        roeStop = 0
        roeContinue = 1
        roeRollback = 2
    End Enum

    Public Class QBSessionManager
        Private ReadOnly core As New QBSDK.Session

        ''' <summary>
        ''' connType is ignored here, whereas QBFC uses it to choose a local or remote connection.
        ''' </summary>
        Public Sub OpenConnection2(appID As String, appName As String, connType As ENConnectionType)
            core.OpenConnection(appID, appName)
        End Sub

        Public Sub BeginSession(qbFile As String, openMode As ENOpenMode)
            core.BeginSession(qbFile, CType(openMode, QBSDK.OpenMode))
        End Sub

        Public ReadOnly Property QBXMLVersionsForSession As String()
            Get
                If Not core.IsSessionBegun Then Throw QBSDK.HResults.Fail(QBSDK.HResults.NoSession, "There is no open session.")
                Return CType(QBSDK.Session.HostVersions.Clone, String())
            End Get
        End Property

        ''' <summary>
        ''' country is ignored here, unlike QBFC, which uses it to choose the US, CA or UK request
        ''' format.
        ''' </summary>
        Public Function CreateMsgSetRequest(country As String, qbXMLMajorVersion As Short, qbXMLMinorVersion As Short) As IMsgSetRequest
            Return New MsgSetRequest(New QBSDK.MsgSetBuilder(qbXMLMajorVersion, qbXMLMinorVersion, 12))
        End Function

        Public Function DoRequests(request As IMsgSetRequest) As IMsgSetResponse
            Return New MsgSetResponse(New QBSDK.MsgSetResult(core.ProcessRequest(DirectCast(request, MsgSetRequest).Builder.ToXMLString)))
        End Function

        Public Sub EndSession()
            core.EndSession()
        End Sub

        Public Sub CloseConnection()
            core.CloseConnection()
        End Sub
    End Class

    Public Interface IAttributes
        Property OnError As ENRqOnError
    End Interface

    Public Interface IHostQuery
    End Interface

    Public Interface IMsgSetRequest
        ReadOnly Property Attributes As IAttributes
        Sub ClearRequests()
        Function AppendHostQueryRq() As IHostQuery
    End Interface

    Public Interface IMsgSetResponse
        Function ToXMLString() As String
    End Interface

    Friend Class MsgSetRequest
        Implements IMsgSetRequest, IAttributes
        Public ReadOnly Builder As QBSDK.MsgSetBuilder

        Public Sub New(b As QBSDK.MsgSetBuilder)
            Builder = b
        End Sub

        Public ReadOnly Property Attributes As IAttributes Implements IMsgSetRequest.Attributes
            Get
                Return Me
            End Get
        End Property

        Public Property OnError As ENRqOnError Implements IAttributes.OnError
            Get
                Return CType(Array.IndexOf({"stopOnError", "continueOnError", "rollbackOnError"}, Builder.OnError), ENRqOnError)
            End Get
            Set(value As ENRqOnError)
                Builder.OnError = {"stopOnError", "continueOnError", "rollbackOnError"}(value)
            End Set
        End Property

        Public Sub ClearRequests() Implements IMsgSetRequest.ClearRequests
            Builder.Clear()
        End Sub

        Public Function AppendHostQueryRq() As IHostQuery Implements IMsgSetRequest.AppendHostQueryRq
            Builder.Append("HostQueryRq")
            Return New HostQuery
        End Function
    End Class

    Friend Class HostQuery
        Implements IHostQuery
    End Class

    Friend Class MsgSetResponse
        Implements IMsgSetResponse
        Private ReadOnly result As QBSDK.MsgSetResult

        Public Sub New(r As QBSDK.MsgSetResult)
            result = r
        End Sub

        Public Function ToXMLString() As String Implements IMsgSetResponse.ToXMLString
            Return result.Xml
        End Function
    End Class

End Namespace
