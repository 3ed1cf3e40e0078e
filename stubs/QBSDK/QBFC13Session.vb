' Stand-in for the accounting host's QBFC13Lib (as 007_QBImporter and its testConn form call it),
' part 3: the session, the message set and the host's responses. DoRequests hands the message set's
' qbXML to the shared core (CompanyFile.vb), which applies it to the company file and answers.
Namespace Global.QBFC13Lib

    ''' <summary>
    ''' Imitates the QBFC13 session objects over one QBSDK.Session core: requests are built as qbXML
    ''' in a MsgSetBuilder, DoRequests sends that text to the core, and the answer is wrapped as a
    ''' MsgSetResult that the response objects read.
    ''' </summary>
    Public Enum ENConnectionType
        ctLocalQBD = 1
    End Enum

    Public Enum ENOpenMode
        omDontCare = 2
    End Enum

    Public Enum ENRqOnError
        roeContinue = 1
    End Enum

    Public Enum ENResponseType
        rtCustomerQueryRs
        rtCustomerAddRs
        rtCustomerModRs
        rtHostQueryRs
        rtSalesOrderAddRs
        rtEstimateAddRs
        rtCreditMemoAddRs
        rtInvoiceAddRs
        rtSalesReceiptAddRs
        rtTransferInventoryAddRs
        rtReceivePaymentAddRs
        rtDataExtModRs
    End Enum

    Public Enum ENObjectType
        otCustomerRetList
    End Enum

    Public Class QBSessionManager
        Private ReadOnly core As New QBSDK.Session

        ''' <summary>
        ''' The connection type is ignored here, whereas the real OpenConnection2 uses it to choose
        ''' which kind of connection to open.
        ''' </summary>
        Public Sub OpenConnection2(ByVal appID As String, ByVal appName As String, ByVal connType As ENConnectionType)
            core.OpenConnection(appID, appName)
        End Sub

        Public Sub BeginSession(ByVal qbFile As String, ByVal openMode As ENOpenMode)
            core.BeginSession(qbFile, CType(openMode, QBSDK.OpenMode))
        End Sub

        Public ReadOnly Property QBXMLVersionsForSession As String()
            Get
                If Not core.IsSessionBegun Then Throw QBSDK.HResults.Fail(QBSDK.HResults.NoSession, "There is no open session.")
                Return CType(QBSDK.Session.HostVersions.Clone, String())
            End Get
        End Property

        ''' <summary>
        ''' The country argument is ignored here, whereas the real library uses it to choose the US,
        ''' Canadian or UK message set.
        ''' </summary>
        Public Function CreateMsgSetRequest(ByVal country As String, ByVal qbXMLMajorVersion As Short, ByVal qbXMLMinorVersion As Short) As IMsgSetRequest
            Return New MsgSetRequest(New QBSDK.MsgSetBuilder(qbXMLMajorVersion, qbXMLMinorVersion, 13))
        End Function

        Public Function DoRequests(ByVal request As IMsgSetRequest) As IMsgSetResponse
            Dim answer As String = core.ProcessRequest(DirectCast(request, MsgSetRequest).Builder.ToXMLString)
            Return New MsgSetResponse(New QBSDK.MsgSetResult(answer))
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

    Public Interface IMsgSetRequest
        ReadOnly Property Attributes As IAttributes
        Sub ClearRequests()
        Function ToXMLString() As String
        Function AppendHostQueryRq() As IHostQuery
        Function AppendCustomerQueryRq() As ICustomerQuery
        Function AppendCustomerAddRq() As ICustomerAdd
        Function AppendCustomerModRq() As ICustomerMod
        Function AppendSalesOrderAddRq() As ISalesOrderAdd
        Function AppendEstimateAddRq() As IEstimateAdd
        Function AppendCreditMemoAddRq() As ICreditMemoAdd
        Function AppendInvoiceAddRq() As IInvoiceAdd
        Function AppendSalesReceiptAddRq() As ISalesReceiptAdd
        Function AppendTransferInventoryAddRq() As ITransferInventoryAdd
        Function AppendReceivePaymentAddRq() As IReceivePaymentAdd
        Function AppendDataExtModRq() As IDataExtMod
    End Interface

    Friend Class MsgSetRequest
        Implements IMsgSetRequest, IAttributes
        Public ReadOnly Builder As QBSDK.MsgSetBuilder
        Private onErrorValue As ENRqOnError

        Public Sub New(ByVal b As QBSDK.MsgSetBuilder)
            Builder = b
        End Sub

        Public ReadOnly Property Attributes As IAttributes Implements IMsgSetRequest.Attributes
            Get
                Return Me
            End Get
        End Property

        Public Property OnError As ENRqOnError Implements IAttributes.OnError
            Get
                Return onErrorValue
            End Get
            Set(ByVal value As ENRqOnError)
                onErrorValue = value
                ' Whatever value is set, the builder is given continueOnError, whereas the real
                ' library writes the chosen setting, such as stopOnError or rollbackOnError.
                Builder.OnError = "continueOnError"
            End Set
        End Property

        Public Sub ClearRequests() Implements IMsgSetRequest.ClearRequests
            Builder.Clear()
        End Sub

        Public Function ToXMLString() As String Implements IMsgSetRequest.ToXMLString
            Return Builder.ToXMLString()
        End Function

        ''' <summary>The body element of a new add or mod request, e.g. CustomerAddRq/CustomerAdd.</summary>
        Private Function Body(ByVal name As String) As QBSDK.QBNode
            Return Builder.Append(name & "Rq").Child(name)
        End Function

        Public Function AppendHostQueryRq() As IHostQuery Implements IMsgSetRequest.AppendHostQueryRq
            Return New HostQueryRq(Builder.Append("HostQueryRq"))
        End Function

        Public Function AppendCustomerQueryRq() As ICustomerQuery Implements IMsgSetRequest.AppendCustomerQueryRq
            Return New CustomerQueryRq(Builder.Append("CustomerQueryRq"))
        End Function

        Public Function AppendCustomerAddRq() As ICustomerAdd Implements IMsgSetRequest.AppendCustomerAddRq
            Return New CustomerRq(Body("CustomerAdd"))
        End Function

        Public Function AppendCustomerModRq() As ICustomerMod Implements IMsgSetRequest.AppendCustomerModRq
            Return New CustomerRq(Body("CustomerMod"))
        End Function

        Public Function AppendSalesOrderAddRq() As ISalesOrderAdd Implements IMsgSetRequest.AppendSalesOrderAddRq
            Return New TxnAddRq(Body("SalesOrderAdd"))
        End Function

        Public Function AppendEstimateAddRq() As IEstimateAdd Implements IMsgSetRequest.AppendEstimateAddRq
            Return New TxnAddRq(Body("EstimateAdd"))
        End Function

        Public Function AppendCreditMemoAddRq() As ICreditMemoAdd Implements IMsgSetRequest.AppendCreditMemoAddRq
            Return New TxnAddRq(Body("CreditMemoAdd"))
        End Function

        Public Function AppendInvoiceAddRq() As IInvoiceAdd Implements IMsgSetRequest.AppendInvoiceAddRq
            Return New TxnAddRq(Body("InvoiceAdd"))
        End Function

        Public Function AppendSalesReceiptAddRq() As ISalesReceiptAdd Implements IMsgSetRequest.AppendSalesReceiptAddRq
            Return New TxnAddRq(Body("SalesReceiptAdd"))
        End Function

        Public Function AppendTransferInventoryAddRq() As ITransferInventoryAdd Implements IMsgSetRequest.AppendTransferInventoryAddRq
            Return New TxnAddRq(Body("TransferInventoryAdd"))
        End Function

        Public Function AppendReceivePaymentAddRq() As IReceivePaymentAdd Implements IMsgSetRequest.AppendReceivePaymentAddRq
            Return New TxnAddRq(Body("ReceivePaymentAdd"))
        End Function

        Public Function AppendDataExtModRq() As IDataExtMod Implements IMsgSetRequest.AppendDataExtModRq
            Return New DataExtRq(Body("DataExtMod"))
        End Function
    End Class

    Public Interface IMsgSetResponse
        ReadOnly Property ResponseList As IResponseList
        Function ToXMLString() As String
    End Interface

    ''' <summary>
    ''' Only GetAt is offered here, whereas the real response list also has Count.
    ''' </summary>
    Public Interface IResponseList
        Function GetAt(ByVal index As Integer) As IResponse
    End Interface

    Public Interface IResponse
        ReadOnly Property StatusCode As Integer
        ReadOnly Property StatusSeverity As String
        ReadOnly Property StatusMessage As String
        ReadOnly Property Type As IQBENType(Of ENResponseType)
        ''' <summary>The records answered (a CustomerRetList for a customer query), or Nothing.</summary>
        ReadOnly Property Detail As IQBBase
    End Interface

    Public Interface IQBBase
        ReadOnly Property Type As IQBENType(Of ENObjectType)
    End Interface

    Public Interface ICustomerRetList
        Inherits IQBBase
        Function GetAt(ByVal index As Integer) As ICustomerRet
    End Interface

    Public Interface ICustomerRet
        ReadOnly Property ListID As IQBIDType
        ReadOnly Property FullName As IQBStringType
        ReadOnly Property EditSequence As IQBStringType
    End Interface

    Friend Class MsgSetResponse
        Implements IMsgSetResponse, IResponseList
        Private ReadOnly result As QBSDK.MsgSetResult

        Public Sub New(ByVal r As QBSDK.MsgSetResult)
            result = r
        End Sub

        Public Function ToXMLString() As String Implements IMsgSetResponse.ToXMLString
            Return result.Xml
        End Function

        Public ReadOnly Property ResponseList As IResponseList Implements IMsgSetResponse.ResponseList
            Get
                Return Me
            End Get
        End Property

        Public Function GetAt(ByVal index As Integer) As IResponse Implements IResponseList.GetAt
            Return New Response(result.Responses(index))
        End Function
    End Class

    Friend Class Response
        Implements IResponse
        Private ReadOnly rs As QBSDK.RsResult

        Public Sub New(ByVal r As QBSDK.RsResult)
            rs = r
        End Sub

        Public ReadOnly Property StatusCode As Integer Implements IResponse.StatusCode
            Get
                Return rs.StatusCode
            End Get
        End Property

        Public ReadOnly Property StatusSeverity As String Implements IResponse.StatusSeverity
            Get
                Return rs.StatusSeverity
            End Get
        End Property

        Public ReadOnly Property StatusMessage As String Implements IResponse.StatusMessage
            Get
                Return rs.StatusMessage
            End Get
        End Property

        Public ReadOnly Property Type As IQBENType(Of ENResponseType) Implements IResponse.Type
            Get
                ' A response name with no matching member in this short ENResponseType makes
                ' Enum.Parse throw an ArgumentException, whereas the real enum covers every
                ' response type.
                Return New QBEnumValue(Of ENResponseType)(CType([Enum].Parse(GetType(ENResponseType), "rt" & rs.Name), ENResponseType))
            End Get
        End Property

        Public ReadOnly Property Detail As IQBBase Implements IResponse.Detail
            Get
                ' Detail is Nothing for every response except a customer query that returns at
                ' least one CustomerRet, whereas in the real library add and mod responses also
                ' carry the new or changed record as their detail.
                Dim rets As List(Of Xml.XmlElement) = rs.Rets.FindAll(Function(e) e.Name = "CustomerRet")
                If rs.Name <> "CustomerQueryRs" OrElse rets.Count = 0 Then Return Nothing
                Return New CustomerRetList(rets)
            End Get
        End Property
    End Class

    Friend Class CustomerRetList
        Implements ICustomerRetList
        Private ReadOnly rets As List(Of Xml.XmlElement)

        Public Sub New(ByVal r As List(Of Xml.XmlElement))
            rets = r
        End Sub

        Public ReadOnly Property Type As IQBENType(Of ENObjectType) Implements IQBBase.Type
            Get
                Return New QBEnumValue(Of ENObjectType)(ENObjectType.otCustomerRetList)
            End Get
        End Property

        Public Function GetAt(ByVal index As Integer) As ICustomerRet Implements ICustomerRetList.GetAt
            Return New CustomerRet(New QBSDK.QBNode(rets(index)))
        End Function
    End Class

    ''' <summary>A customer record as the host answers it; a field it does not hold is Nothing.</summary>
    Friend Class CustomerRet
        Inherits QBObject
        Implements ICustomerRet

        Public Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub

        Private Function Field(ByVal name As String) As QBValue
            Return If(Node.Child(name).Exists, Value(name), Nothing)
        End Function

        Public ReadOnly Property ListID As IQBIDType Implements ICustomerRet.ListID
            Get
                Return Field("ListID")
            End Get
        End Property

        Public ReadOnly Property FullName As IQBStringType Implements ICustomerRet.FullName
            Get
                Return Field("FullName")
            End Get
        End Property

        Public ReadOnly Property EditSequence As IQBStringType Implements ICustomerRet.EditSequence
            Get
                Return Field("EditSequence")
            End Get
        End Property
    End Class

End Namespace
