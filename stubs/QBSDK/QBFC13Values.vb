' Stand-in for the accounting host's QBFC13Lib (as 007_QBImporter calls it), part 1: the value
' objects of requests and Rets. Each one reads or writes its element of the qbXML through the
' shared core (CompanyFile.vb: QBSDK.QBNode, which makes an element when a value is set).
Namespace Global.QBFC13Lib

    ''' <summary>
    ''' Imitates QBFC13 value objects: each QBObject wraps a QBSDK.QBNode, and its values, refs and
    ''' addresses read or write child nodes of that element, so setting fields on a request fills
    ''' its qbXML directly.
    ''' </summary>
    Public Enum ENDeliveryMethod
        dmPrint
        dmEmail
        dmFax
    End Enum

    Public Enum ENPreferredDeliveryMethod
        pdmNone
        pdmEmail
        pdmFax
    End Enum

    Public Enum ENTxnDataExtType
        tdetCreditMemo
        tdetEstimate
        tdetInvoice
        tdetSalesOrder
        tdetSalesReceipt
        tdetTransferInventory
    End Enum

    Public Enum ENListDataExtType
        ldetCustomer
    End Enum

    Public Interface IQBStringType
        Sub SetValue(ByVal val As String)
        Function GetValue() As String
    End Interface

    Public Interface IQBIDType
        Sub SetValue(ByVal val As String)
        Function GetValue() As String
    End Interface

    Public Interface IQBGUIDType
        Sub SetValue(ByVal val As String)
    End Interface

    ''' <summary>
    ''' These value interfaces offer only SetValue here (strings and IDs also GetValue), whereas the
    ''' real ones also have GetValue, IsSet and Unset.
    ''' </summary>
    Public Interface IQBDateType
        Sub SetValue(ByVal val As Date)
    End Interface

    Public Interface IQBBoolType
        Sub SetValue(ByVal val As Boolean)
    End Interface

    Public Interface IQBAmountType
        Sub SetValue(ByVal val As Double)
    End Interface

    Public Interface IQBPriceType
        Sub SetValue(ByVal val As Double)
    End Interface

    Public Interface IQBQuanType
        Sub SetValue(ByVal val As Double)
    End Interface

    Public Interface IQBPercentType
        Sub SetValue(ByVal val As Double)
    End Interface

    ''' <summary>An enum-valued field: qbXML writes the member name without its lower-case prefix.</summary>
    Public Interface IQBENType(Of T As Structure)
        Sub SetValue(ByVal val As T)
        Function GetValue() As T
    End Interface
    ''' <summary>
    ''' A QBFC object over one element of a request or Ret. Choice and filter groups (OR...,
    ''' CustomerListFilter) share the node of the element they sit in: qbXML has no element for them.
    ''' </summary>
    Public Class QBObject
        Friend ReadOnly Node As QBSDK.QBNode

        Friend Sub New(ByVal node As QBSDK.QBNode)
            Me.Node = node
        End Sub

        Protected Function Value(ByVal name As String) As QBValue
            Return New QBValue(Node.Child(name))
        End Function

        Protected Function Ref(ByVal name As String) As QBBaseRef
            Return New QBBaseRef(Node.Child(name))
        End Function

        Protected Function Address(ByVal name As String) As QBAddress
            Return New QBAddress(Node.Child(name))
        End Function
    End Class

    Public Class QBValue
        Inherits QBObject
        Implements IQBStringType, IQBIDType, IQBGUIDType, IQBDateType, IQBBoolType, IQBAmountType, IQBPriceType, IQBQuanType, IQBPercentType

        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub

        ''' <summary>
        ''' Any length is written here, whereas the real string types throw when a value exceeds the
        ''' field's maximum length.
        ''' </summary>
        Public Sub SetValue(ByVal val As String) Implements IQBStringType.SetValue, IQBIDType.SetValue, IQBGUIDType.SetValue
            Node.SetValue(val)
        End Sub

        Public Function GetValue() As String Implements IQBStringType.GetValue, IQBIDType.GetValue
            Return Node.GetValue()
        End Function

        Private Sub SetDate(ByVal val As Date) Implements IQBDateType.SetValue
            Node.SetValue(val)
        End Sub

        Private Sub SetBool(ByVal val As Boolean) Implements IQBBoolType.SetValue
            Node.SetValue(val)
        End Sub

        Private Sub SetNumber(ByVal val As Double) Implements IQBAmountType.SetValue, IQBPriceType.SetValue, IQBQuanType.SetValue, IQBPercentType.SetValue
            Node.SetValue(val)
        End Sub
    End Class

    Public Class QBEnumValue(Of T As Structure)
        Implements IQBENType(Of T)
        Private ReadOnly node As QBSDK.QBNode
        Private current As T

        Friend Sub New(ByVal node As QBSDK.QBNode)
            Me.node = node
        End Sub

        ''' <summary>A value the host reports (the type of a response or of its detail).</summary>
        Friend Sub New(ByVal value As T)
            current = value
        End Sub

        Public Sub SetValue(ByVal val As T) Implements IQBENType(Of T).SetValue
            current = val
            node.SetValue(val)
        End Sub

        Public Function GetValue() As T Implements IQBENType(Of T).GetValue
            Return current
        End Function
    End Class

    Public Interface IQBBaseRef
        ReadOnly Property ListID As IQBIDType
        ReadOnly Property FullName As IQBStringType
    End Interface

    Public Class QBBaseRef
        Inherits QBObject
        Implements IQBBaseRef

        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub

        Public ReadOnly Property ListID As IQBIDType = Value("ListID") Implements IQBBaseRef.ListID
        Public ReadOnly Property FullName As IQBStringType = Value("FullName") Implements IQBBaseRef.FullName
    End Class

    Public Interface IAddress
        ReadOnly Property Addr1 As IQBStringType
        ReadOnly Property Addr2 As IQBStringType
        ReadOnly Property Addr3 As IQBStringType
        ReadOnly Property Addr4 As IQBStringType
        ReadOnly Property City As IQBStringType
        ReadOnly Property State As IQBStringType
        ReadOnly Property PostalCode As IQBStringType
        ReadOnly Property Country As IQBStringType
        ReadOnly Property Note As IQBStringType
    End Interface

    Public Class QBAddress
        Inherits QBObject
        Implements IAddress

        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub

        Public ReadOnly Property Addr1 As IQBStringType = Value("Addr1") Implements IAddress.Addr1
        Public ReadOnly Property Addr2 As IQBStringType = Value("Addr2") Implements IAddress.Addr2
        Public ReadOnly Property Addr3 As IQBStringType = Value("Addr3") Implements IAddress.Addr3
        Public ReadOnly Property Addr4 As IQBStringType = Value("Addr4") Implements IAddress.Addr4
        Public ReadOnly Property City As IQBStringType = Value("City") Implements IAddress.City
        Public ReadOnly Property State As IQBStringType = Value("State") Implements IAddress.State
        Public ReadOnly Property PostalCode As IQBStringType = Value("PostalCode") Implements IAddress.PostalCode
        Public ReadOnly Property Country As IQBStringType = Value("Country") Implements IAddress.Country
        Public ReadOnly Property Note As IQBStringType = Value("Note") Implements IAddress.Note
    End Class

    ''' <summary>A repeated part of a request (lines, custom fields): Append adds one entry.</summary>
    Public Interface IQBList(Of T)
        Function Append() As T
    End Interface

    ''' <summary>
    ''' Only Append is offered here, whereas the real list types also have Count and GetAt.
    ''' </summary>
    Public Class QBList(Of T)
        Implements IQBList(Of T)
        Private ReadOnly makeEntry As Func(Of T)

        Friend Sub New(ByVal makeEntry As Func(Of T))
            Me.makeEntry = makeEntry
        End Sub

        Public Function Append() As T Implements IQBList(Of T).Append
            Return makeEntry()
        End Function
    End Class

End Namespace
