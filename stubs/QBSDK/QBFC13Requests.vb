' Stand-in for the accounting host's QBFC13Lib (as 007_QBImporter calls it), part 2: the requests a
' message set can hold (customer query/add/mod, the transaction adds, custom field mods, host
' query), each writing its qbXML element through the shared core.

Namespace Global.QBFC13Lib

#Region "Customers"
    ''' <summary>
    ''' Mimics the QBFC13 request objects by binding each property, through Value, Ref or Address,
    ''' to its element in a QBSDK.QBNode tree, while the OR wrapper classes share their parent's
    ''' node instead of adding an element of their own. TxnAddRq backs every transaction add
    ''' interface and appends its lines under an element name derived from its own, and TxnLineAdd
    ''' backs every line interface, so one object answers to many request types.
    ''' </summary>
    Public Interface ICustomerQuery
        ReadOnly Property ORCustomerListQuery As ORCustomerListQuery
    End Interface

    ''' <summary>
    ''' Only the filter branch exists here; QBFC's ORCustomerListQuery also offers ListIDList and
    ''' FullNameList.
    ''' </summary>
    Public Class ORCustomerListQuery
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property CustomerListFilter As New CustomerListFilter(Node)
    End Class

    Public Class CustomerListFilter
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property ORNameFilter As New ORNameFilter(Node)
    End Class

    ''' <summary>
    ''' NameRangeFilter is the only branch here; QBFC's ORNameFilter also offers NameFilter.
    ''' </summary>
    Public Class ORNameFilter
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property NameRangeFilter As New NameRangeFilter(Node.Child("NameRangeFilter"))
    End Class

    Public Class NameRangeFilter
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property FromName As IQBStringType = Value("FromName")
        Public ReadOnly Property ToName As IQBStringType = Value("ToName")
    End Class

    Public Class CustomerQueryRq
        Inherits QBObject
        Implements ICustomerQuery
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property ORCustomerListQuery As New ORCustomerListQuery(Node) Implements ICustomerQuery.ORCustomerListQuery
    End Class

    Public Interface ICustomerFields
        ReadOnly Property FirstName As IQBStringType
        ReadOnly Property MiddleName As IQBStringType
        ReadOnly Property LastName As IQBStringType
        ReadOnly Property CompanyName As IQBStringType
        ReadOnly Property Salutation As IQBStringType
        ReadOnly Property Suffix As IQBStringType
        ReadOnly Property Contact As IQBStringType
        ReadOnly Property AltContact As IQBStringType
        ReadOnly Property Phone As IQBStringType
        ReadOnly Property Fax As IQBStringType
        ReadOnly Property AltPhone As IQBStringType
        ReadOnly Property Pager As IQBStringType
        ReadOnly Property Mobile As IQBStringType
        ReadOnly Property Email As IQBStringType
        ReadOnly Property ResaleNumber As IQBStringType
        ReadOnly Property Notes As IQBStringType
        ReadOnly Property ParentRef As IQBBaseRef
        ReadOnly Property PreferredPaymentMethodRef As IQBBaseRef
        ReadOnly Property ClassRef As IQBBaseRef
        ReadOnly Property TermsRef As IQBBaseRef
        ReadOnly Property JobTypeRef As IQBBaseRef
        ReadOnly Property CustomerTypeRef As IQBBaseRef
        ReadOnly Property PriceLevelRef As IQBBaseRef
        ReadOnly Property SalesRepRef As IQBBaseRef
        ReadOnly Property BillAddress As IAddress
        ReadOnly Property ShipAddress As IAddress
        ReadOnly Property DeliveryMethod As IQBENType(Of ENDeliveryMethod)
        ReadOnly Property PreferredDeliveryMethod As IQBENType(Of ENPreferredDeliveryMethod)
    End Interface

    Public Interface ICustomerAdd
        Inherits ICustomerFields
        ReadOnly Property Name As IQBStringType
    End Interface

    Public Interface ICustomerMod
        Inherits ICustomerFields
        ReadOnly Property ListID As IQBIDType
        ReadOnly Property EditSequence As IQBStringType
    End Interface

    ''' <summary>The body of a CustomerAddRq or CustomerModRq.</summary>
    Public Class CustomerRq
        Inherits QBObject
        Implements ICustomerAdd, ICustomerMod
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property Name As IQBStringType = Value("Name") Implements ICustomerAdd.Name
        Public ReadOnly Property ListID As IQBIDType = Value("ListID") Implements ICustomerMod.ListID
        Public ReadOnly Property EditSequence As IQBStringType = Value("EditSequence") Implements ICustomerMod.EditSequence
        Public ReadOnly Property FirstName As IQBStringType = Value("FirstName") Implements ICustomerFields.FirstName
        Public ReadOnly Property MiddleName As IQBStringType = Value("MiddleName") Implements ICustomerFields.MiddleName
        Public ReadOnly Property LastName As IQBStringType = Value("LastName") Implements ICustomerFields.LastName
        Public ReadOnly Property CompanyName As IQBStringType = Value("CompanyName") Implements ICustomerFields.CompanyName
        Public ReadOnly Property Salutation As IQBStringType = Value("Salutation") Implements ICustomerFields.Salutation
        Public ReadOnly Property Suffix As IQBStringType = Value("Suffix") Implements ICustomerFields.Suffix
        Public ReadOnly Property Contact As IQBStringType = Value("Contact") Implements ICustomerFields.Contact
        Public ReadOnly Property AltContact As IQBStringType = Value("AltContact") Implements ICustomerFields.AltContact
        Public ReadOnly Property Phone As IQBStringType = Value("Phone") Implements ICustomerFields.Phone
        Public ReadOnly Property Fax As IQBStringType = Value("Fax") Implements ICustomerFields.Fax
        Public ReadOnly Property AltPhone As IQBStringType = Value("AltPhone") Implements ICustomerFields.AltPhone
        Public ReadOnly Property Pager As IQBStringType = Value("Pager") Implements ICustomerFields.Pager
        Public ReadOnly Property Mobile As IQBStringType = Value("Mobile") Implements ICustomerFields.Mobile
        Public ReadOnly Property Email As IQBStringType = Value("Email") Implements ICustomerFields.Email
        Public ReadOnly Property ResaleNumber As IQBStringType = Value("ResaleNumber") Implements ICustomerFields.ResaleNumber
        Public ReadOnly Property Notes As IQBStringType = Value("Notes") Implements ICustomerFields.Notes
        Public ReadOnly Property ParentRef As IQBBaseRef = Ref("ParentRef") Implements ICustomerFields.ParentRef
        Public ReadOnly Property PreferredPaymentMethodRef As IQBBaseRef = Ref("PreferredPaymentMethodRef") Implements ICustomerFields.PreferredPaymentMethodRef
        Public ReadOnly Property ClassRef As IQBBaseRef = Ref("ClassRef") Implements ICustomerFields.ClassRef
        Public ReadOnly Property TermsRef As IQBBaseRef = Ref("TermsRef") Implements ICustomerFields.TermsRef
        Public ReadOnly Property JobTypeRef As IQBBaseRef = Ref("JobTypeRef") Implements ICustomerFields.JobTypeRef
        Public ReadOnly Property CustomerTypeRef As IQBBaseRef = Ref("CustomerTypeRef") Implements ICustomerFields.CustomerTypeRef
        Public ReadOnly Property PriceLevelRef As IQBBaseRef = Ref("PriceLevelRef") Implements ICustomerFields.PriceLevelRef
        Public ReadOnly Property SalesRepRef As IQBBaseRef = Ref("SalesRepRef") Implements ICustomerFields.SalesRepRef
        Public ReadOnly Property BillAddress As IAddress = Address("BillAddress") Implements ICustomerFields.BillAddress
        Public ReadOnly Property ShipAddress As IAddress = Address("ShipAddress") Implements ICustomerFields.ShipAddress
        Public ReadOnly Property DeliveryMethod As IQBENType(Of ENDeliveryMethod) = New QBEnumValue(Of ENDeliveryMethod)(Node.Child("DeliveryMethod")) Implements ICustomerFields.DeliveryMethod
        Public ReadOnly Property PreferredDeliveryMethod As IQBENType(Of ENPreferredDeliveryMethod) = New QBEnumValue(Of ENPreferredDeliveryMethod)(Node.Child("PreferredDeliveryMethod")) Implements ICustomerFields.PreferredDeliveryMethod
    End Class
#End Region

#Region "Custom fields"
    Public Interface IDataExt
        ReadOnly Property OwnerID As IQBGUIDType
        ReadOnly Property DataExtName As IQBStringType
        ReadOnly Property DataExtValue As IQBStringType
    End Interface

    Public Interface IDataExtMod
        Inherits IDataExt
        ReadOnly Property ORListTxn As ORListTxn
    End Interface

    Public Class ORListTxn
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property TxnDataExt As New TxnDataExt(Node)
        Public ReadOnly Property ListDataExt As New ListDataExt(Node)
    End Class

    Public Class TxnDataExt
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property TxnDataExtType As IQBENType(Of ENTxnDataExtType) = New QBEnumValue(Of ENTxnDataExtType)(Node.Child("TxnDataExtType"))
        Public ReadOnly Property TxnID As IQBIDType = Value("TxnID")
    End Class

    Public Class ListDataExt
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property ListDataExtType As IQBENType(Of ENListDataExtType) = New QBEnumValue(Of ENListDataExtType)(Node.Child("ListDataExtType"))
        Public ReadOnly Property ListObjRef As IQBBaseRef = Ref("ListObjRef")
    End Class

    ''' <summary>A DataExt of a line, or the body of a DataExtModRq.</summary>
    Public Class DataExtRq
        Inherits QBObject
        Implements IDataExtMod
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property OwnerID As IQBGUIDType = Value("OwnerID") Implements IDataExt.OwnerID
        Public ReadOnly Property DataExtName As IQBStringType = Value("DataExtName") Implements IDataExt.DataExtName
        Public ReadOnly Property ORListTxn As New ORListTxn(Node) Implements IDataExtMod.ORListTxn
        Public ReadOnly Property DataExtValue As IQBStringType = Value("DataExtValue") Implements IDataExt.DataExtValue
    End Class
#End Region

#Region "Transactions"
    Public Interface ITxnHeader
        ReadOnly Property RefNumber As IQBStringType
        ReadOnly Property TxnDate As IQBDateType
        ReadOnly Property Memo As IQBStringType
    End Interface

    Public Interface ISalesHeader
        Inherits ITxnHeader
        ReadOnly Property CustomerRef As IQBBaseRef
        ReadOnly Property ClassRef As IQBBaseRef
        ReadOnly Property DueDate As IQBDateType
        ReadOnly Property SalesRepRef As IQBBaseRef
        ReadOnly Property FOB As IQBStringType
        ReadOnly Property Other As IQBStringType
        ReadOnly Property BillAddress As IAddress
        ReadOnly Property ShipAddress As IAddress
        ReadOnly Property IsToBeEmailed As IQBBoolType
    End Interface

    Public Interface IEstimateAdd
        Inherits ISalesHeader
        ReadOnly Property TermsRef As IQBBaseRef
        ReadOnly Property PONumber As IQBStringType
        ReadOnly Property OREstimateLineAddList As IQBList(Of IOREstimateLineAdd)
    End Interface

    Public Interface ISalesOrderAdd
        Inherits ISalesHeader
        ReadOnly Property TermsRef As IQBBaseRef
        ReadOnly Property PONumber As IQBStringType
        ReadOnly Property ShipDate As IQBDateType
        ReadOnly Property ShipMethodRef As IQBBaseRef
        ReadOnly Property IsToBePrinted As IQBBoolType
        ReadOnly Property ORSalesOrderLineAddList As IQBList(Of IORSalesOrderLineAdd)
    End Interface

    Public Interface ICreditMemoAdd
        Inherits ISalesHeader
        ReadOnly Property TermsRef As IQBBaseRef
        ReadOnly Property PONumber As IQBStringType
        ReadOnly Property ShipDate As IQBDateType
        ReadOnly Property ShipMethodRef As IQBBaseRef
        ReadOnly Property IsToBePrinted As IQBBoolType
        ReadOnly Property IsPending As IQBBoolType
        ReadOnly Property DiscountLineAdd As IDiscountLineAdd
        ReadOnly Property ORCreditMemoLineAddList As IQBList(Of IORCreditMemoLineAdd)
    End Interface

    Public Interface IInvoiceAdd
        Inherits ISalesHeader
        ReadOnly Property TermsRef As IQBBaseRef
        ReadOnly Property PONumber As IQBStringType
        ReadOnly Property ShipDate As IQBDateType
        ReadOnly Property ShipMethodRef As IQBBaseRef
        ReadOnly Property IsToBePrinted As IQBBoolType
        ReadOnly Property IsPending As IQBBoolType
        ReadOnly Property DiscountLineAdd As IDiscountLineAdd
        ReadOnly Property ORInvoiceLineAddList As IQBList(Of IORInvoiceLineAdd)
    End Interface

    Public Interface ISalesReceiptAdd
        Inherits ISalesHeader
        ReadOnly Property ShipDate As IQBDateType
        ReadOnly Property ShipMethodRef As IQBBaseRef
        ReadOnly Property IsToBePrinted As IQBBoolType
        ReadOnly Property IsPending As IQBBoolType
        ReadOnly Property DiscountLineAdd As IDiscountLineAdd
        ReadOnly Property PaymentMethodRef As IQBBaseRef
        ReadOnly Property CheckNumber As IQBStringType
        ReadOnly Property ORSalesReceiptLineAddList As IQBList(Of IORSalesReceiptLineAdd)
    End Interface

    Public Interface ITransferInventoryAdd
        Inherits ITxnHeader
        ReadOnly Property FromInventorySiteRef As IQBBaseRef
        ReadOnly Property ToInventorySiteRef As IQBBaseRef
        ReadOnly Property ExternalGUID As IQBGUIDType
        ReadOnly Property TransferInventoryLineAddList As IQBList(Of ITransferInventoryLineAdd)
    End Interface

    Public Interface IReceivePaymentAdd
        Inherits ITxnHeader
        ReadOnly Property CustomerRef As IQBBaseRef
        ReadOnly Property TotalAmount As IQBAmountType
        ReadOnly Property PaymentMethodRef As IQBBaseRef
        ReadOnly Property ORApplyPayment As ORApplyPayment
    End Interface

    ''' <summary>
    ''' Only IsAutoApply exists here; QBFC's ORApplyPayment also offers AppliedToTxnAddList for
    ''' applying the payment to chosen transactions.
    ''' </summary>
    Public Class ORApplyPayment
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property IsAutoApply As IQBBoolType = Value("IsAutoApply")
    End Class

    Public Interface IDiscountLineAdd
        ReadOnly Property ORDiscountLineAdd As IORDiscountLineAdd
    End Interface

    Public Interface IORDiscountLineAdd
        ReadOnly Property RatePercent As IQBPercentType
    End Interface

    Public Class DiscountLineAdd
        Inherits QBObject
        Implements IDiscountLineAdd
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property ORDiscountLineAdd As IORDiscountLineAdd = New ORDiscountLineAdd(Node) Implements IDiscountLineAdd.ORDiscountLineAdd
    End Class

    Public Class ORDiscountLineAdd
        Inherits QBObject
        Implements IORDiscountLineAdd
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property RatePercent As IQBPercentType = Value("RatePercent") Implements IORDiscountLineAdd.RatePercent
    End Class

    ''' <summary>
    ''' The body of a transaction add request (SalesOrderAdd, InvoiceAdd, ...); its lines are
    ''' elements named after it (SalesOrderLineAdd, ...).
    ''' </summary>
    Public Class TxnAddRq
        Inherits QBObject
        Implements ISalesOrderAdd, IEstimateAdd, ICreditMemoAdd, IInvoiceAdd, ISalesReceiptAdd, ITransferInventoryAdd, IReceivePaymentAdd
        Private ReadOnly lineName As String

        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
            lineName = node.Name.Replace("Add", "LineAdd")
        End Sub

        Private Function NewLine() As TxnLineAdd
            Return New TxnLineAdd(Node.Append(lineName))
        End Function

        Public ReadOnly Property RefNumber As IQBStringType = Value("RefNumber") Implements ITxnHeader.RefNumber
        Public ReadOnly Property CustomerRef As IQBBaseRef = Ref("CustomerRef") Implements ISalesHeader.CustomerRef, IReceivePaymentAdd.CustomerRef
        Public ReadOnly Property ClassRef As IQBBaseRef = Ref("ClassRef") Implements ISalesHeader.ClassRef
        Public ReadOnly Property TxnDate As IQBDateType = Value("TxnDate") Implements ITxnHeader.TxnDate
        Public ReadOnly Property BillAddress As IAddress = Address("BillAddress") Implements ISalesHeader.BillAddress
        Public ReadOnly Property ShipAddress As IAddress = Address("ShipAddress") Implements ISalesHeader.ShipAddress
        Public ReadOnly Property IsPending As IQBBoolType = Value("IsPending") Implements ICreditMemoAdd.IsPending, IInvoiceAdd.IsPending, ISalesReceiptAdd.IsPending
        Public ReadOnly Property CheckNumber As IQBStringType = Value("CheckNumber") Implements ISalesReceiptAdd.CheckNumber
        Public ReadOnly Property PaymentMethodRef As IQBBaseRef = Ref("PaymentMethodRef") Implements ISalesReceiptAdd.PaymentMethodRef, IReceivePaymentAdd.PaymentMethodRef
        Public ReadOnly Property PONumber As IQBStringType = Value("PONumber") Implements ISalesOrderAdd.PONumber, IEstimateAdd.PONumber, ICreditMemoAdd.PONumber, IInvoiceAdd.PONumber
        Public ReadOnly Property TermsRef As IQBBaseRef = Ref("TermsRef") Implements ISalesOrderAdd.TermsRef, IEstimateAdd.TermsRef, ICreditMemoAdd.TermsRef, IInvoiceAdd.TermsRef
        Public ReadOnly Property DueDate As IQBDateType = Value("DueDate") Implements ISalesHeader.DueDate
        Public ReadOnly Property SalesRepRef As IQBBaseRef = Ref("SalesRepRef") Implements ISalesHeader.SalesRepRef
        Public ReadOnly Property FOB As IQBStringType = Value("FOB") Implements ISalesHeader.FOB
        Public ReadOnly Property ShipDate As IQBDateType = Value("ShipDate") Implements ISalesOrderAdd.ShipDate, ICreditMemoAdd.ShipDate, IInvoiceAdd.ShipDate, ISalesReceiptAdd.ShipDate
        Public ReadOnly Property ShipMethodRef As IQBBaseRef = Ref("ShipMethodRef") Implements ISalesOrderAdd.ShipMethodRef, ICreditMemoAdd.ShipMethodRef, IInvoiceAdd.ShipMethodRef, ISalesReceiptAdd.ShipMethodRef
        Public ReadOnly Property IsToBePrinted As IQBBoolType = Value("IsToBePrinted") Implements ISalesOrderAdd.IsToBePrinted, ICreditMemoAdd.IsToBePrinted, IInvoiceAdd.IsToBePrinted, ISalesReceiptAdd.IsToBePrinted
        Public ReadOnly Property IsToBeEmailed As IQBBoolType = Value("IsToBeEmailed") Implements ISalesHeader.IsToBeEmailed
        Public ReadOnly Property Memo As IQBStringType = Value("Memo") Implements ITxnHeader.Memo
        Public ReadOnly Property Other As IQBStringType = Value("Other") Implements ISalesHeader.Other
        Public ReadOnly Property ExternalGUID As IQBGUIDType = Value("ExternalGUID") Implements ITransferInventoryAdd.ExternalGUID
        Public ReadOnly Property FromInventorySiteRef As IQBBaseRef = Ref("FromInventorySiteRef") Implements ITransferInventoryAdd.FromInventorySiteRef
        Public ReadOnly Property ToInventorySiteRef As IQBBaseRef = Ref("ToInventorySiteRef") Implements ITransferInventoryAdd.ToInventorySiteRef
        Public ReadOnly Property TotalAmount As IQBAmountType = Value("TotalAmount") Implements IReceivePaymentAdd.TotalAmount
        Public ReadOnly Property ORApplyPayment As New ORApplyPayment(Node) Implements IReceivePaymentAdd.ORApplyPayment
        Public ReadOnly Property DiscountLineAdd As IDiscountLineAdd = New DiscountLineAdd(Node.Child("DiscountLineAdd")) Implements ICreditMemoAdd.DiscountLineAdd, IInvoiceAdd.DiscountLineAdd, ISalesReceiptAdd.DiscountLineAdd

        Public ReadOnly Property ORSalesOrderLineAddList As IQBList(Of IORSalesOrderLineAdd) = New QBList(Of IORSalesOrderLineAdd)(AddressOf NewLine) Implements ISalesOrderAdd.ORSalesOrderLineAddList
        Public ReadOnly Property OREstimateLineAddList As IQBList(Of IOREstimateLineAdd) = New QBList(Of IOREstimateLineAdd)(AddressOf NewLine) Implements IEstimateAdd.OREstimateLineAddList
        Public ReadOnly Property ORCreditMemoLineAddList As IQBList(Of IORCreditMemoLineAdd) = New QBList(Of IORCreditMemoLineAdd)(AddressOf NewLine) Implements ICreditMemoAdd.ORCreditMemoLineAddList
        Public ReadOnly Property ORInvoiceLineAddList As IQBList(Of IORInvoiceLineAdd) = New QBList(Of IORInvoiceLineAdd)(AddressOf NewLine) Implements IInvoiceAdd.ORInvoiceLineAddList
        Public ReadOnly Property ORSalesReceiptLineAddList As IQBList(Of IORSalesReceiptLineAdd) = New QBList(Of IORSalesReceiptLineAdd)(AddressOf NewLine) Implements ISalesReceiptAdd.ORSalesReceiptLineAddList
        Public ReadOnly Property TransferInventoryLineAddList As IQBList(Of ITransferInventoryLineAdd) = New QBList(Of ITransferInventoryLineAdd)(AddressOf NewLine) Implements ITransferInventoryAdd.TransferInventoryLineAddList
    End Class
#End Region

#Region "Transaction lines"
    Public Interface ILineFields
        ReadOnly Property ItemRef As IQBBaseRef
        ReadOnly Property Desc As IQBStringType
        ReadOnly Property Quantity As IQBQuanType
        ReadOnly Property UnitOfMeasure As IQBStringType
        ReadOnly Property Amount As IQBAmountType
        ReadOnly Property InventorySiteRef As IQBBaseRef
        ReadOnly Property InventorySiteLocationRef As IQBBaseRef
        ReadOnly Property Other1 As IQBStringType
        ReadOnly Property Other2 As IQBStringType
        ReadOnly Property DataExtList As IQBList(Of IDataExt)
    End Interface

    Public Interface ISalesOrderLineAdd
        Inherits ILineFields
        ReadOnly Property ORRatePriceLevel As ORRate
        ReadOnly Property ORSerialLotNumber As ORSerialLotNumber
        ReadOnly Property SalesTaxCodeRef As IQBBaseRef
    End Interface

    Public Interface IEstimateLineAdd
        Inherits ILineFields
        ReadOnly Property ORRate As ORRate
        ReadOnly Property ORMarkupRatePriceLevel As ORMarkupRate
    End Interface

    Public Interface ICreditMemoLineAdd
        Inherits ILineFields
        ReadOnly Property ORRatePriceLevel As ORRate
    End Interface

    Public Interface IInvoiceLineAdd
        Inherits ILineFields
        ReadOnly Property ORRatePriceLevel As ORRate
        ReadOnly Property ORSerialLotNumber As ORSerialLotNumber
    End Interface

    Public Interface ISalesReceiptLineAdd
        Inherits ILineFields
        ReadOnly Property ORRatePriceLevel As ORRate
    End Interface

    Public Interface ITransferInventoryLineAdd
        ReadOnly Property ItemRef As IQBBaseRef
        ReadOnly Property QuantityToTransfer As IQBQuanType
        ReadOnly Property FromInventorySiteLocationRef As IQBBaseRef
        ReadOnly Property ToInventorySiteLocationRef As IQBBaseRef
        ReadOnly Property ORSerialLotNumber As ORSerialLotNumber
    End Interface

    ''' <summary>
    ''' These OR line wrappers give only the plain line here, while QBFC's also offer a group line
    ''' such as InvoiceLineGroupAdd.
    ''' </summary>
    Public Interface IORSalesOrderLineAdd
        ReadOnly Property SalesOrderLineAdd As ISalesOrderLineAdd
    End Interface

    Public Interface IOREstimateLineAdd
        ReadOnly Property EstimateLineAdd As IEstimateLineAdd
    End Interface

    Public Interface IORCreditMemoLineAdd
        ReadOnly Property CreditMemoLineAdd As ICreditMemoLineAdd
    End Interface

    Public Interface IORInvoiceLineAdd
        ReadOnly Property InvoiceLineAdd As IInvoiceLineAdd
    End Interface

    Public Interface IORSalesReceiptLineAdd
        ReadOnly Property SalesReceiptLineAdd As ISalesReceiptLineAdd
    End Interface

    ''' <summary>
    ''' One class stands for both ORRate and ORRatePriceLevel here and has no PriceLevelRef branch,
    ''' which QBFC's ORRatePriceLevel offers.
    ''' </summary>
    Public Class ORRate
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property Rate As IQBPriceType = Value("Rate")
        Public ReadOnly Property RatePercent As IQBPercentType = Value("RatePercent")
    End Class

    Public Class ORMarkupRate
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property MarkupRate As IQBPriceType = Value("MarkupRate")
        Public ReadOnly Property MarkupRatePercent As IQBPercentType = Value("MarkupRatePercent")
    End Class

    ''' <summary>
    ''' Only LotNumber exists here; QBFC's ORSerialLotNumber also offers SerialNumber.
    ''' </summary>
    Public Class ORSerialLotNumber
        Inherits QBObject
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
        Public ReadOnly Property LotNumber As IQBStringType = Value("LotNumber")
    End Class

    ''' <summary>One line element of a transaction add; the OR wrapper of a line is the line itself.</summary>
    Public Class TxnLineAdd
        Inherits QBObject
        Implements ISalesOrderLineAdd, IEstimateLineAdd, ICreditMemoLineAdd, IInvoiceLineAdd, ISalesReceiptLineAdd, ITransferInventoryLineAdd,
            IORSalesOrderLineAdd, IOREstimateLineAdd, IORCreditMemoLineAdd, IORInvoiceLineAdd, IORSalesReceiptLineAdd

        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub

        Private ReadOnly Property AsSalesOrderLine As ISalesOrderLineAdd = Me Implements IORSalesOrderLineAdd.SalesOrderLineAdd
        Private ReadOnly Property AsEstimateLine As IEstimateLineAdd = Me Implements IOREstimateLineAdd.EstimateLineAdd
        Private ReadOnly Property AsCreditMemoLine As ICreditMemoLineAdd = Me Implements IORCreditMemoLineAdd.CreditMemoLineAdd
        Private ReadOnly Property AsInvoiceLine As IInvoiceLineAdd = Me Implements IORInvoiceLineAdd.InvoiceLineAdd
        Private ReadOnly Property AsSalesReceiptLine As ISalesReceiptLineAdd = Me Implements IORSalesReceiptLineAdd.SalesReceiptLineAdd

        Public ReadOnly Property ItemRef As IQBBaseRef = Ref("ItemRef") Implements ILineFields.ItemRef, ITransferInventoryLineAdd.ItemRef
        Public ReadOnly Property Desc As IQBStringType = Value("Desc") Implements ILineFields.Desc
        Public ReadOnly Property Quantity As IQBQuanType = Value("Quantity") Implements ILineFields.Quantity
        Public ReadOnly Property UnitOfMeasure As IQBStringType = Value("UnitOfMeasure") Implements ILineFields.UnitOfMeasure
        Public ReadOnly Property ORRatePriceLevel As New ORRate(Node) Implements ISalesOrderLineAdd.ORRatePriceLevel, ICreditMemoLineAdd.ORRatePriceLevel, IInvoiceLineAdd.ORRatePriceLevel, ISalesReceiptLineAdd.ORRatePriceLevel
        Public ReadOnly Property ORRate As ORRate Implements IEstimateLineAdd.ORRate
            Get
                Return ORRatePriceLevel
            End Get
        End Property
        Public ReadOnly Property ORMarkupRatePriceLevel As New ORMarkupRate(Node) Implements IEstimateLineAdd.ORMarkupRatePriceLevel
        Public ReadOnly Property Amount As IQBAmountType = Value("Amount") Implements ILineFields.Amount
        Public ReadOnly Property InventorySiteRef As IQBBaseRef = Ref("InventorySiteRef") Implements ILineFields.InventorySiteRef
        Public ReadOnly Property InventorySiteLocationRef As IQBBaseRef = Ref("InventorySiteLocationRef") Implements ILineFields.InventorySiteLocationRef
        Public ReadOnly Property ORSerialLotNumber As New ORSerialLotNumber(Node) Implements ISalesOrderLineAdd.ORSerialLotNumber, IInvoiceLineAdd.ORSerialLotNumber, ITransferInventoryLineAdd.ORSerialLotNumber
        Public ReadOnly Property SalesTaxCodeRef As IQBBaseRef = Ref("SalesTaxCodeRef") Implements ISalesOrderLineAdd.SalesTaxCodeRef
        Public ReadOnly Property Other1 As IQBStringType = Value("Other1") Implements ILineFields.Other1
        Public ReadOnly Property Other2 As IQBStringType = Value("Other2") Implements ILineFields.Other2
        Public ReadOnly Property QuantityToTransfer As IQBQuanType = Value("QuantityToTransfer") Implements ITransferInventoryLineAdd.QuantityToTransfer
        Public ReadOnly Property FromInventorySiteLocationRef As IQBBaseRef = Ref("FromInventorySiteLocationRef") Implements ITransferInventoryLineAdd.FromInventorySiteLocationRef
        Public ReadOnly Property ToInventorySiteLocationRef As IQBBaseRef = Ref("ToInventorySiteLocationRef") Implements ITransferInventoryLineAdd.ToInventorySiteLocationRef
        Public ReadOnly Property DataExtList As IQBList(Of IDataExt) = New QBList(Of IDataExt)(Function() New DataExtRq(Node.Append("DataExt"))) Implements ILineFields.DataExtList
    End Class
#End Region

    Public Interface IHostQuery
    End Interface

    Public Class HostQueryRq
        Inherits QBObject
        Implements IHostQuery
        Friend Sub New(ByVal node As QBSDK.QBNode)
            MyBase.New(node)
        End Sub
    End Class

End Namespace
