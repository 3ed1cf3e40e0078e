' Builds one sales receipt add request from mapped import data, sends it to QuickBooks through the
' QBFC session, and returns whether it succeeded. Header fields come from the dtHeaders mappings
' evaluated against the first row of dtItems, and each row of dtItems becomes one receipt line
' filled from the dtItemsFields mappings. The function depends on form-level state: it resets and
' fills the shared msgSetRequest, writes msgSetResponse, sets strCustID and bTryAgain, and reads
' colLockedAccounts. After the send it passes the outcome to HandleTransactionRespone, then writes
' header custom fields through UpdateTxnCustomFields.
Imports QBFC13Lib
Imports System.Collections.Generic
Imports System.Data

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Sales Receipt

    Private Function AddNewSalesReceipt(ByVal dtItems As DataTable, ByVal dtHeaders As DataTable, ByVal dtItemsFields As DataTable) As Boolean
        ' Turns True when a CustomerListID mapping yields a value. The full name is used unless
        ' that mapping row comes before CustomerFullName in dtHeaders.
        Dim bHasListID As Boolean = False
        Dim CurrentRow As DataRow
        ' All header values are read from the first items row, so dtItems must hold at least one
        ' row; an empty table makes Rows(0) throw before any request is built.
        CurrentRow = dtItems.Rows(0)
        WriteInfoLog("preparing headers ....." & vbNewLine)
        'create request message
        msgSetRequest.ClearRequests()

        'to add a sales receipt 
        Dim SalesReceiptAdd As ISalesReceiptAdd
        ' ClearRequests above empties the shared message set first, so this receipt is the only
        ' request DoRequests sends later; without it, requests left from an earlier call would go
        ' out again, including one abandoned by an early Return False.
        SalesReceiptAdd = msgSetRequest.AppendSalesReceiptAddRq()

        'map the headers from the headers mapping table
        For Each dr As DataRow In dtHeaders.Rows
            ' The same first row feeds every header field, since each mapping's source is
            ' evaluated against CurrentRow.
            Dim expressionValue As String = getExpressionValue(dr("source"), CurrentRow)

            ' Each header field has its own Try. A failed date or number conversion is logged and
            ' fails the receipt unsent; any other failing field is logged and skipped.
            Try
                ' Targets matched by no Case are ignored. Text cases skip empty values, and under
                ' VB string comparison a Nothing value also equals "", so such fields stay unset
                ' in the request.
                Select Case dr("target")
                    Case "RefNumber"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.RefNumber.SetValue(expressionValue)
                        End If
                    Case "CustomerListID"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.CustomerRef.ListID.SetValue(expressionValue)
                            bHasListID = True
                            'If a customer ListID exists then calling CustomerFullName would throw an exception because it is harder 
                            'to find a customer using full name. So, list ID is given preference if it has a value.
                        Else
                            ' An empty ListID clears the flag, so a CustomerFullName row after it
                            ' sets the full name even if an earlier CustomerListID row had a
                            ' value.
                            bHasListID = False
                        End If
                    Case "CustomerFullName"
                        If Not expressionValue = ("") Then
                            If bHasListID = False Then
                                SalesReceiptAdd.CustomerRef.FullName.SetValue(expressionValue)
                            End If
                            'collect CustID for AR and AP Monitor Job
                            strCustID = expressionValue

                            ' strCustID is recorded even when the ListID took precedence. If that
                            ' customer is in colLockedAccounts, bTryAgain is set and the function
                            ' returns False with the receipt built but unsent, skipping later
                            ' header rows, all lines and the custom field update.
                            If colLockedAccounts.Contains(strCustID) Then
                                bTryAgain = True
                                Return False
                            End If
                        End If
                    Case "TxnDate"
                        If Not expressionValue = ("") Then
                            ' CDate parses with the current culture, unlike the numeric fields;
                            ' text it cannot read raises InvalidCastException, which the Catch
                            ' turns into a failed receipt. DueDate and ShipDate behave the same.
                            SalesReceiptAdd.TxnDate.SetValue(CDate(expressionValue))
                        End If
                    Case "DueDate"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.DueDate.SetValue(CDate(expressionValue))
                        End If
                    Case "DiscPercent"
                        If Not expressionValue = ("") Then
                            Dim discountLineAdd As IDiscountLineAdd
                            discountLineAdd = SalesReceiptAdd.DiscountLineAdd
                            ' The text is parsed with the invariant culture and the number is set
                            ' as-is, so "10" sets 10; unreadable text raises FormatException and
                            ' fails the receipt.
                            discountLineAdd.ORDiscountLineAdd.RatePercent.SetValue(Convert.ToDouble(expressionValue, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "SalesRep"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.SalesRepRef.FullName.SetValue(expressionValue)
                        End If
                    Case "ShipDate"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipDate.SetValue(CDate(expressionValue))
                        End If
                    Case "Memo"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.Memo.SetValue(expressionValue)
                        End If
                    Case "ShipAddress"
                        If Not expressionValue = ("") Then
                            ' Each address part is its own target, so Addr1 through Addr4, city,
                            ' state, country and postal code each need a separate mapping row for
                            ' both the ship and bill addresses.
                            SalesReceiptAdd.ShipAddress.Addr1.SetValue(expressionValue)
                        End If

                    Case "ShipAddress2"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipAddress.Addr2.SetValue(expressionValue)
                        End If
                    Case "ShipAddress3"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipAddress.Addr3.SetValue(expressionValue)
                        End If
                    Case "ShipAddress4"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipAddress.Addr4.SetValue(expressionValue)
                        End If
                    Case "ShipCity"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipAddress.City.SetValue(expressionValue)
                        End If
                    Case "ShipCountry"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipAddress.Country.SetValue(expressionValue)
                        End If
                    Case "ShipState"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipAddress.State.SetValue(expressionValue)
                        End If
                    Case "BillAddress"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.Addr1.SetValue(expressionValue)
                        End If
                    Case "BillAddress2"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.Addr2.SetValue(expressionValue)
                        End If
                    Case "BillAddress3"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.Addr3.SetValue(expressionValue)
                        End If
                    Case "BillAddress4"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.Addr4.SetValue(expressionValue)
                        End If
                    Case "BillCity"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.City.SetValue(expressionValue)
                        End If
                    Case "BillCountry"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.Country.SetValue(expressionValue)
                        End If
                    Case "BillState"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.State.SetValue(expressionValue)
                        End If
                    Case "PostalCodeBill"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.BillAddress.PostalCode.SetValue(expressionValue)
                        End If
                    Case "PostalCodeShip"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ShipAddress.PostalCode.SetValue(expressionValue)
                        End If
                    Case "PaymentTerms"
                        If Not expressionValue = ("") Then
                            ' TermsRef and PONumber are reached by late binding through CObj, so
                            ' these member names are resolved at run time; a failure there is
                            ' logged and the field skipped, like any other non-conversion error.
                            CObj(SalesReceiptAdd).TermsRef.FullName.SetValue(expressionValue)
                        End If
                    Case "PONumber"
                        If Not expressionValue = ("") Then
                            CObj(SalesReceiptAdd).PONumber.SetValue(expressionValue)
                            ' PONumber is the only header field that also writes a debug log entry
                            ' with its value.
                            WriteDebugLog("updated PONumber field : " & expressionValue)
                        End If
                    Case "FOB"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.FOB.SetValue(expressionValue)
                        End If
                    Case "ShipMethodRef"
                        If Not expressionValue = ("") Then
                            ' ShipMethodRef, PaymentMethodRef, ClassRef and the line site
                            ' references are filled by ListID only; this function offers no
                            ' full-name mapping for them.
                            SalesReceiptAdd.ShipMethodRef.ListID.SetValue(expressionValue)
                        End If
                    Case "IsToBePrinted"
                        ' Only "1" or "0" after trimming sets the flag; any other text, such as
                        ' "true" or "", leaves it unset. IsToBeEmailed and IsPending follow the
                        ' same rule.
                        Select Case expressionValue.Trim
                            Case "1"
                                SalesReceiptAdd.IsToBePrinted.SetValue(True)
                            Case "0"
                                SalesReceiptAdd.IsToBePrinted.SetValue(False)
                        End Select
                    Case "IsToBeEmailed"
                        Select Case expressionValue.Trim
                            Case "1"
                                SalesReceiptAdd.IsToBeEmailed.SetValue(True)
                            Case "0"
                                SalesReceiptAdd.IsToBeEmailed.SetValue(False)
                        End Select
                    Case "IsPending"
                        Select Case expressionValue.Trim
                            Case "1"
                                SalesReceiptAdd.IsPending.SetValue(True)
                            Case "0"
                                SalesReceiptAdd.IsPending.SetValue(False)
                        End Select
                    Case "PaymentMethodRef"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.PaymentMethodRef.ListID.SetValue(expressionValue)
                        End If
                    Case "CheckNumber"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.CheckNumber.SetValue(expressionValue)
                        End If
                    Case "TermsRef"
                        If Not expressionValue = ("") Then
                            ' PaymentTerms sets the terms by full name and TermsRef sets them by
                            ' ListID; if both are mapped, each writes its own part of the same
                            ' reference.
                            CObj(SalesReceiptAdd).TermsRef.ListID.SetValue(expressionValue)
                        End If
                    Case "ClassRef"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.ClassRef.ListID.SetValue(expressionValue)
                        End If
                    Case "Other"
                        If Not expressionValue = ("") Then
                            SalesReceiptAdd.Other.SetValue(expressionValue)
                        End If
                End Select

            Catch exc As Exception
                ' The log names the failing target before the exception type decides whether the
                ' receipt is abandoned or the loop moves on to the next header row.
                WriteErrorLog("Error updating " + dr("target") + vbNewLine + exc.ToString)
                If TypeOf exc Is InvalidCastException OrElse TypeOf exc Is FormatException Then Return False
            End Try
        Next

        For Each dr As DataRow In dtItems.Rows
            ' Each items row appends exactly one line, in row order, so a source with three rows
            ' yields a receipt with three lines.
            Dim rowItemAdd As IORSalesReceiptLineAdd = SalesReceiptAdd.ORSalesReceiptLineAddList.Append

            WriteInfoLog("inserting line...")
            'map each field from the items fields mapping table
            For Each drField As DataRow In dtItemsFields.Rows
                ' Line fields have no Try. A value Convert cannot parse throws out of the
                ' function before anything is sent.
                Dim expressionValue As String = getExpressionValue(drField("source"), dr)
                ' Unlike the header, a line's expressions are evaluated against its own row dr,
                ' not CurrentRow.
                Select Case drField("target")
                    Case "ItemListID"
                        If Not expressionValue = ("") Then
                            ' ItemListID and ItemName both write ItemRef, but with no preference
                            ' flag as the customer fields have; if both are mapped, both parts are
                            ' set.
                            rowItemAdd.SalesReceiptLineAdd.ItemRef.ListID.SetValue(expressionValue)
                        End If
                    Case "ItemName"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.ItemRef.FullName.SetValue(expressionValue)
                        End If
                    Case "Price"
                        If Not expressionValue = ("") Then
                            ' Price is parsed with the invariant culture, so "12.50" gives 12.5
                            ' whatever the machine locale; so are Quantity and Amount.
                            Dim price As Decimal = CDec(Convert.ToDouble(expressionValue, System.Globalization.CultureInfo.InvariantCulture))
                            ' The invariant-culture Double passes through Decimal and back to
                            ' Double before it is set as the line's Rate.
                            rowItemAdd.SalesReceiptLineAdd.ORRatePriceLevel.Rate.SetValue(Convert.ToDouble(price))
                        End If
                    Case "Quantity"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.Quantity.SetValue(Convert.ToDouble(expressionValue, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "Description"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.Desc.SetValue(expressionValue)
                        End If
                    Case "Amount"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.Amount.SetValue(Convert.ToDouble(expressionValue, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "UnitOfMeasure"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.UnitOfMeasure.SetValue(expressionValue)
                        End If
                    Case "Other1"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.Other1.SetValue(expressionValue)
                        End If
                    Case "Other2"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.Other2.SetValue(expressionValue)
                        End If
                    Case "InventorySiteRef"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.InventorySiteRef.ListID.SetValue(expressionValue)
                        End If
                    Case "InventorySiteLocationRef"
                        If Not expressionValue = ("") Then
                            rowItemAdd.SalesReceiptLineAdd.InventorySiteLocationRef.ListID.SetValue(expressionValue)
                        End If

                    Case Else
                        Dim targetString As String = CStr(drField("target"))
                        ' Any other target containing "custom_" becomes a line custom field named
                        ' by everything after its first seven characters, so "custom_Color"
                        ' creates a field named "Color". The match ignores case but the name keeps
                        ' its case, and unlike the named cases an empty value is still written.
                        If targetString.ToLower.Contains("custom_") Then
                            Dim customFieldName As String = targetString.Substring(7, targetString.Length - 7)
                            Dim oDataExt As IDataExt = rowItemAdd.SalesReceiptLineAdd.DataExtList.Append()
                            oDataExt.OwnerID.SetValue("0")
                            oDataExt.DataExtName.SetValue(customFieldName)
                            oDataExt.DataExtValue.SetValue(expressionValue)
                            WriteDebugLog("writing custom field. name: " & customFieldName & "  value: " & expressionValue)
                        End If
                End Select
            Next
        Next

        ' Every request in msgSetRequest goes out in this one DoRequests call; the response is
        ' kept in the form-level msgSetResponse rather than passed on, and an exception here is
        ' not caught by this function.
        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
        ' The value in the row's InternalID column identifies the source record to
        ' HandleTransactionRespone, whose Boolean becomes this function's result.
        Dim result As Boolean = HandleTransactionRespone("Sales Receipt", CurrentRow(InternalID).ToString)

        'update custom fields in header
        UpdateTxnCustomFields(CurrentRow, dtHeaders)

        ' Header custom fields were updated just above whether or not the receipt succeeded; only
        ' after that is the send result returned.
        Return result
    End Function

End Class
