' Builds one QuickBooks invoice-add request from mapped import data and sends it through the QBFC
' request set shared by the form. Header values are read from the first item row. Each row of
' dtHeaders pairs a source expression with a target invoice field, and each row of dtItems becomes
' one invoice line filled by the mappings in dtItemsFields. The request set is cleared first, the
' invoice is appended and sent in one DoRequests call, and the response is handled before the
' transaction custom fields are updated. A customer listed in colLockedAccounts stops the build
' early and sets bTryAgain, so nothing is sent for it.
Option Explicit On 

#Region "Imports"

Imports QBFC13Lib
Imports System.IO
Imports System.Xml.XPath
Imports log4net
Imports System.Globalization

#End Region

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "New Code"


    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''   Add new invoice to QuickBooks.
    ''' </summary>
    ''' <param name="dtItems">
    '''   sorted datatable containing new transaction line items.
    ''' </param>
    ''' <param name="dtHeaders">
    '''   sorted datatable containing new transaction header fields.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Function AddNewInvoice(ByVal dtItems As DataTable, ByVal dtHeaders As DataTable, _
                                   ByVal dtItemsFields As DataTable) As Boolean

        'indicator of customer being on file
        Dim bFound As Boolean = False

        ' The header row is the first item row, so dtItems must hold at least one row; an empty
        ' table throws here before any request is built. This same row is also written as the
        ' first invoice line below.
        Dim drH As DataRow = dtItems.Rows.Item(0)
        Dim Value As String = ""
        Dim strTargetField As String = ""

        WriteInfoLog("preparing headers ....." & vbNewLine)

        ' msgSetRequest is shared form state. Clearing it drops requests left from an earlier
        ' call, so DoRequests sends only this invoice.
        msgSetRequest.ClearRequests()

        Dim objInvoice As IInvoiceAdd = msgSetRequest.AppendInvoiceAddRq()

        ' -- Iterate through HEADERS filling in appropriate quickbooks fields --

        For Each drF As DataRow In dtHeaders.Rows
            ' The source expression is evaluated against the header row, and target names the
            ' invoice field. Targets not listed in the Select Case are ignored, and for most
            ' targets an empty Value leaves the field unset.
            Value = getExpressionValue(drF("source"), drH)
            strTargetField = drF("target")

            ' A failing header field is logged and skipped, and the remaining fields are still
            ' applied; a value that fails to convert fails the invoice unsent. Line items below
            ' have no such guard, so their errors leave this method.
            Try
                Select Case strTargetField

                    Case "RefNumber"
                        If Value <> "" Then objInvoice.RefNumber.SetValue(Value)
                    ' An empty value here clears bFound, so a later CustomerFullName row will
                    ' still set the name.
                    Case "CustomerListID"
                        ' bFound is set when CustomerListID maps to a value; a CustomerFullName
                        ' mapping row after this one then leaves the name out.
                        If Value <> "" Then objInvoice.CustomerRef.ListID.SetValue(Value) : bFound = True Else bFound = False
                    Case "CustomerFullName"
                        If Value <> "" Then 'alternate customer list value - by name
                            If Not bFound Then objInvoice.CustomerRef.FullName.SetValue(Value) 'no list id
                            ' strCustID keeps the name even when the ListID was used instead. If
                            ' the name is in colLockedAccounts, the method sets bTryAgain and
                            ' returns False before DoRequests, so the partly built invoice is
                            ' never sent.
                            strCustID = Value
                            'test for locked customer
                            If colLockedAccounts.Contains(strCustID) Then bTryAgain = True : Return False
                        End If
                    Case "TxnDate"
                        If Value <> "" Then objInvoice.TxnDate.SetValue(Value)
                    Case "DueDate"
                        If Value <> "" Then objInvoice.DueDate.SetValue(Value)
                    Case "DiscPercent"
                        If Value <> "" Then
                            Dim addDis As IDiscountLineAdd
                            addDis = objInvoice.DiscountLineAdd
                            ' A percent such as "5" is read as 5.0 under the invariant culture. A
                            ' non-numeric value raises FormatException, which the Catch turns into
                            ' a False return.
                            addDis.ORDiscountLineAdd.RatePercent.SetValue(Convert.ToDouble(Value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "SalesRep"
                        If Value <> "" Then objInvoice.SalesRepRef.FullName.SetValue(Value)
                    Case "ShipDate"
                        If Value <> "" Then objInvoice.ShipDate.SetValue(Value)
                    Case "Memo"
                        If Value <> "" Then objInvoice.Memo.SetValue(Value)
                    Case "ShipAddress"
                        If Value <> "" Then objInvoice.ShipAddress.Addr1.SetValue(Value)
                    Case "ShipAddress2"
                        If Value <> "" Then objInvoice.ShipAddress.Addr2.SetValue(Value)
                    Case "ShipAddress3"
                        If Value <> "" Then objInvoice.ShipAddress.Addr3.SetValue(Value)
                    Case "ShipAddress4"
                        If Value <> "" Then objInvoice.ShipAddress.Addr4.SetValue(Value)
                    Case "ShipCity"
                        If Value <> "" Then objInvoice.ShipAddress.City.SetValue(Value)
                    Case "ShipCountry"
                        If Value <> "" Then objInvoice.ShipAddress.Country.SetValue(Value)
                    Case "ShipState"
                        If Value <> "" Then objInvoice.ShipAddress.State.SetValue(Value)
                    Case "BillAddress"
                        If Value <> "" Then objInvoice.BillAddress.Addr1.SetValue(Value)
                    Case "BillAddress2"
                        If Value <> "" Then objInvoice.BillAddress.Addr2.SetValue(Value)
                    Case "BillAddress3"
                        If Value <> "" Then objInvoice.BillAddress.Addr3.SetValue(Value)
                    Case "BillAddress4"
                        If Value <> "" Then objInvoice.BillAddress.Addr4.SetValue(Value)
                    Case "BillCity"
                        If Value <> "" Then objInvoice.BillAddress.City.SetValue(Value)
                    Case "BillCountry"
                        If Value <> "" Then objInvoice.BillAddress.Country.SetValue(Value)
                    Case "BillState"
                        If Value <> "" Then objInvoice.BillAddress.State.SetValue(Value)
                    Case "PostalCodeBill"
                        If Value <> "" Then objInvoice.BillAddress.PostalCode.SetValue(Value)
                    Case "PostalCodeShip"
                        If Value <> "" Then objInvoice.ShipAddress.PostalCode.SetValue(Value)
                    Case "PaymentTerms"
                        ' PaymentTerms sets the terms reference by full name, while TermsRef below
                        ' sets it by ListID. Both write to objInvoice.TermsRef, so mapping both
                        ' fills both parts of the same reference.
                        If Value <> "" Then objInvoice.TermsRef.FullName.SetValue(Value)
                    Case "PONumber"
                        If Value <> "" Then
                            objInvoice.PONumber.SetValue(Value)
                            WriteDebugLog("updated PONumber field : " + Value)
                        End If
                    Case "FOB"
                        If Value <> "" Then objInvoice.FOB.SetValue(Value)
                    Case "ShipMethodRef"
                        If Value <> "" Then objInvoice.ShipMethodRef.ListID.SetValue(Value)
                    Case "IsToBePrinted"
                        ' Only "1" or "0" after trimming sets the flag. An empty value, or any
                        ' other value such as "true", leaves IsToBePrinted unset.
                        Select Case Value.Trim()
                            Case "1"
                                objInvoice.IsToBePrinted.SetValue(True)
                            Case "0"
                                objInvoice.IsToBePrinted.SetValue(False)
                        End Select
                    Case "IsToBeEmailed"
                        ' Same "1"/"0" rule as IsToBePrinted.
                        Select Case Value.Trim
                            Case "1"
                                objInvoice.IsToBeEmailed.SetValue(True)
                            Case "0"
                                objInvoice.IsToBeEmailed.SetValue(False)
                        End Select
                    Case "IsPending"
                        ' Same "1"/"0" rule as IsToBePrinted.
                        Select Case Value.Trim
                            Case "1"
                                objInvoice.IsPending.SetValue(True)
                            Case "0"
                                objInvoice.IsPending.SetValue(False)
                        End Select
                    Case "TermsRef"
                        If Value <> "" Then objInvoice.TermsRef.ListID.SetValue(Value)
                    Case "ClassRef"
                        If Value <> "" Then objInvoice.ClassRef.ListID.SetValue(Value)
                    Case "Other"
                        If Value <> "" Then objInvoice.Other.SetValue(Value)

                End Select
            Catch ex As Exception
                WriteErrorLog("Error updating " & strTargetField & vbNewLine & ex.ToString())
                ' The conversion failures that abort the invoice are InvalidCastException and
                ' FormatException. Every other exception type falls through to the next header
                ' mapping.
                If TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException Then Return False
            End Try

        Next

        ' -- Iterate through ITEM rows filling in appropriate quickbooks fields --
        For Each drI As DataRow In dtItems.Rows 'loop through line items
            'Create invoice line object
            Dim oInvoiceLine As IORInvoiceLineAdd = objInvoice.ORInvoiceLineAddList.Append

            ' Every row of dtItems appends one line before its fields are mapped, including the
            ' first row used for the headers. A row whose mappings all yield empty values still
            ' adds an empty line.
            WriteInfoLog("inserting line...")

            For Each drF As DataRow In dtItemsFields.Rows
                ' Line values come from the current item row drI, using the same source/target
                ' scheme as the headers.
                Value = getExpressionValue(drF("source"), drI)
                strTargetField = drF("target")

                Select Case strTargetField

                    Case "ItemListID"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.ItemRef.ListID.SetValue(Value)
                    Case "ItemName"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.ItemRef.FullName.SetValue(Value)
                    Case "Price"
                        If Value <> "" Then
                            ' Price is parsed with the invariant culture, so "12.50" is 12.5 on
                            ' any locale, as are Quantity and Amount. A comma decimal such as
                            ' "12,50" does not parse as 12.5.
                            Dim d As Decimal = Convert.ToDouble(Value, System.Globalization.CultureInfo.InvariantCulture)
                            ' The parsed Double passes through Decimal d and back to Double for
                            ' SetValue, so "12.50" sets a rate of 12.5.
                            oInvoiceLine.InvoiceLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(d))
                        End If
                    Case "Quantity"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.Quantity.SetValue(Convert.ToDouble(Value, System.Globalization.CultureInfo.InvariantCulture))
                    Case "Description"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.Desc.SetValue(Value)
                    Case "Amount"
                        ' Amount is set independently of Price and Quantity, and nothing here
                        ' checks that it equals their product.
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.Amount.SetValue(Convert.ToDouble(Value, System.Globalization.CultureInfo.InvariantCulture))
                    Case "UnitOfMeasure"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.UnitOfMeasure.SetValue(Value)
                    Case "Other1"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.Other1.SetValue(Value)
                    Case "Other2"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.Other2.SetValue(Value)
                    Case "InventorySiteRef"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.InventorySiteRef.ListID.SetValue(Value)
                    Case "InventorySiteLocationRef"
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.InventorySiteLocationRef.ListID.SetValue(Value)
                    Case "LotNumber"
                        ' LotNumber fills the lot branch of ORSerialLotNumber, and no
                        ' serial-number target is mapped.
                        If Value <> "" Then oInvoiceLine.InvoiceLineAdd.ORSerialLotNumber.LotNumber.SetValue(Value)
                    Case Else
                        ' Any unlisted target containing "custom_", in any letter case, becomes a
                        ' custom field on the line. All other unlisted targets are ignored.
                        If strTargetField.ToLower.Contains("custom_") Then
                            ' The field name is everything after the first seven characters, so
                            ' "custom_Color" gives "Color". This relies on the prefix starting the
                            ' target.
                            Dim DataCustName As String = strTargetField.Substring(7, strTargetField.Length - 7)
                            Dim qbDataExt As IDataExt = oInvoiceLine.InvoiceLineAdd.DataExtList.Append()
                            qbDataExt.OwnerID.SetValue("0")
                            qbDataExt.DataExtName.SetValue(DataCustName)
                            ' Unlike the built-in fields above, the custom field is appended even
                            ' when Value is empty, so an empty string is sent as its value.
                            qbDataExt.DataExtValue.SetValue(Value)
                            WriteDebugLog("writing custom field. name: " & DataCustName & "  value: " & Value)
                        End If
                End Select
            Next

        Next

        ' DoRequests sends the whole request set in one call and stores the response in the
        ' form-level msgSetResponse. An exception from this call leaves the method.
        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)

        ' The result comes from HandleTransactionRespone, which receives the transaction type and
        ' the header row's InternalID value.
        Dim bOK As Boolean = HandleTransactionRespone("Invoice", drH(InternalID).ToString())

        ' UpdateTxnCustomFields runs whether or not the add succeeded, using the header row and
        ' the header mappings. It is not reached on the early locked-customer or
        ' conversion-failure returns.
        UpdateTxnCustomFields(drH, dtHeaders)

        Return bOK

    End Function

#End Region

End Class
