' Builds a QuickBooks sales order from mapped import data, sends it through the QBFC session, and
' then writes the header custom fields onto the new transaction. AddNewSalesOrder fills one
' SalesOrderAdd request. Header mappings pair a source expression with a target field and are
' evaluated against the first item row. Line mappings are evaluated once per item row, and each
' row becomes one order line. UpdateTxnCustomFields then sends one DataExtMod request per
' non-empty header "custom_" mapping. Both methods share the form's msgSetRequest and
' msgSetResponse, so the sales-order response has to be handled before the custom-field pass
' overwrites them.
Imports QBFC13Lib

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False without sending when a header value fails to convert or the customer is in
    ''' colLockedAccounts. Otherwise it returns the status from HandleTransactionRespone. dtItems
    ''' must have at least one row, because Rows(0) is read first and an empty table throws before
    ''' any request is built.
    ''' </summary>
    Private Function AddNewSalesOrder(ByVal dtItems As DataTable, ByVal dtHeaders As DataTable, ByVal dtItemsFields As DataTable) As Boolean
        Dim bStatus As Boolean
        Dim bHasListID As Boolean = False
        ' The first item row supplies every header value and also the InternalID passed on with
        ' the response.
        Dim rowItem As DataRow = dtItems.Rows(0)
        Dim strTargetColumn As String = ""
        Dim strPutValue As String = ""
        WriteInfoLog("preparing headers .....")

        ' msgSetRequest is shared with UpdateTxnCustomFields and can still hold a request left by
        ' an early return below, so it is emptied before the new add is appended.
        msgSetRequest.ClearRequests()

        Dim SalesOrderAdd As ISalesOrderAdd
        SalesOrderAdd = msgSetRequest.AppendSalesOrderAddRq

        For Each dtRow As DataRow In dtHeaders.Rows
            ' This is evaluated outside the Try, so an error in the expression escapes the method
            ' instead of being logged and skipped. Every setter below skips an empty value, which
            ' leaves that field out of the request.
            strPutValue = getExpressionValue(dtRow("source"), rowItem)
            ' A failing header field is logged and skipped, and the rest of the header still
            ' builds and is sent; a value that fails to convert fails the order unsent.
            Try
                strTargetColumn = dtRow("target")
                Select Case strTargetColumn
                    Case "RefNumber"
                        If strPutValue <> "" Then
                            SalesOrderAdd.RefNumber.SetValue(strPutValue)
                        End If
                    ' A ListID sets bHasListID, and CustomerFullName then leaves the name out. With
                    ' no ListID, or the name mapped before it, the name is put on the order.
                    Case "CustomerListID"
                        If strPutValue <> "" Then
                            SalesOrderAdd.CustomerRef.ListID.SetValue(strPutValue)
                            bHasListID = True
                        Else
                            bHasListID = False
                        End If
                    Case "CustomerFullName"
                        If strPutValue <> "" Then
                            If Not bHasListID Then
                                SalesOrderAdd.CustomerRef.FullName.SetValue(strPutValue)
                            End If
                            ' strCustID keeps the name even when a ListID identified the customer,
                            ' and the locked-account check uses that name.
                            strCustID = strPutValue
                            If colLockedAccounts.Contains(strCustID) Then
                                ' A locked customer raises bTryAgain and returns before
                                ' DoRequests, so nothing is sent. The partly built request stays
                                ' in msgSetRequest until the next ClearRequests.
                                bTryAgain = True
                                Return False
                            End If

                        End If
                    Case "TxnDate"
                        If strPutValue <> "" Then
                            SalesOrderAdd.TxnDate.SetValue(strPutValue)
                        End If
                    Case "DueDate"
                        If strPutValue <> "" Then
                            SalesOrderAdd.DueDate.SetValue(strPutValue)
                        End If
                    Case "DiscPercent"
                    Case "SalesRep"
                        If strPutValue <> "" Then
                            SalesOrderAdd.SalesRepRef.FullName.SetValue(strPutValue)
                        End If
                    Case "ShipDate"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipDate.SetValue(strPutValue)
                        End If
                    Case "Memo"
                        If strPutValue <> "" Then
                            SalesOrderAdd.Memo.SetValue(strPutValue)
                        End If
                    Case "ShipAddress"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.Addr1.SetValue(strPutValue)
                        End If
                    Case "ShipAddress2"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.Addr2.SetValue(strPutValue)
                        End If
                    Case "ShipAddress3"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.Addr3.SetValue(strPutValue)
                        End If
                    Case "ShipAddress4"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.Addr4.SetValue(strPutValue)
                        End If
                    Case "ShipCity"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.City.SetValue(strPutValue)
                        End If
                    Case "ShipCountry"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.Country.SetValue(strPutValue)
                        End If
                    Case "ShipState"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.State.SetValue(strPutValue)
                        End If
                    Case "BillAddress"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.Addr1.SetValue(strPutValue)
                        End If
                    Case "BillAddress2"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.Addr2.SetValue(strPutValue)
                        End If
                    Case "BillAddress3"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.Addr3.SetValue(strPutValue)
                        End If
                    Case "BillAddress4"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.Addr4.SetValue(strPutValue)
                        End If
                    Case "BillCity"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.City.SetValue(strPutValue)
                        End If
                    Case "BillCountry"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.Country.SetValue(strPutValue)
                        End If
                    Case "BillState"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.State.SetValue(strPutValue)
                        End If
                    Case "PostalCodeBill"
                        If strPutValue <> "" Then
                            SalesOrderAdd.BillAddress.PostalCode.SetValue(strPutValue)
                        End If
                    Case "PostalCodeShip"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipAddress.PostalCode.SetValue(strPutValue)
                        End If
                    ' PaymentTerms fills TermsRef by name, while TermsRef below fills it by
                    ' ListID. Mapping both sets both parts of the same reference.
                    Case "PaymentTerms"
                        If strPutValue <> "" Then
                            SalesOrderAdd.TermsRef.FullName.SetValue(strPutValue)
                        End If
                    Case "PONumber"
                        If strPutValue <> "" Then
                            SalesOrderAdd.PONumber.SetValue(strPutValue)
                            WriteDebugLog("updated PONumber field : " & strPutValue)
                        End If
                    Case "FOB"
                        If strPutValue <> "" Then
                            SalesOrderAdd.FOB.SetValue(strPutValue)
                        End If
                    Case "ShipMethodRef"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ShipMethodRef.ListID.SetValue(strPutValue)
                        End If
                    Case "IsToBePrinted"
                        ' Only a trimmed "1" or "0" sets the flag. Any other value, including an
                        ' empty one, leaves it out of the request.
                        Select Case strPutValue.Trim
                            Case "1"
                                SalesOrderAdd.IsToBePrinted.SetValue(True)
                            Case "0"
                                SalesOrderAdd.IsToBePrinted.SetValue(False)
                        End Select
                    Case "IsToBeEmailed"
                        Select Case strPutValue.Trim
                            Case "1"
                                SalesOrderAdd.IsToBeEmailed.SetValue(True)
                            Case "0"
                                SalesOrderAdd.IsToBeEmailed.SetValue(False)
                        End Select
                    Case "TermsRef"
                        If strPutValue <> "" Then
                            SalesOrderAdd.TermsRef.ListID.SetValue(strPutValue)
                        End If
                    Case "ClassRef"
                        If strPutValue <> "" Then
                            SalesOrderAdd.ClassRef.ListID.SetValue(strPutValue)
                        End If
                    Case "Other"
                        ' The > "" test holds for any non-empty string, so it behaves like the <>
                        ' "" test used elsewhere.
                        If strPutValue > "" Then
                            SalesOrderAdd.Other.SetValue(strPutValue)
                        End If
                End Select


            Catch ex As Exception
                WriteErrorLog("Error updating " & strTargetColumn & vbCrLf & ex.ToString)
                If TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException Then Return False
            End Try


        Next



        For Each ItemRow As DataRow In dtItems.Rows
            ' Each item row appends exactly one line, even when none of its mapped values is
            ' non-empty.
            Dim SalesOrderLineAdd As IORSalesOrderLineAdd = SalesOrderAdd.ORSalesOrderLineAddList.Append
            WriteInfoLog("inserting line...")
            For Each ItemFieldsRow As DataRow In dtItemsFields.Rows
                ' Line values come from the current item row, whereas all header values come from
                ' row 0. No Try wraps this loop, so any exception here ends the method before
                ' anything is sent.
                strPutValue = getExpressionValue(ItemFieldsRow("source"), ItemRow)
                strTargetColumn = ItemFieldsRow("target")

                Select Case strTargetColumn
                    Case "ItemListID"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.ItemRef.ListID.SetValue(strPutValue)
                        End If
                    Case "ItemName"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.ItemRef.FullName.SetValue(strPutValue)
                        End If
                    Case "Price"
                        If strPutValue <> "" Then
                            ' The invariant culture makes "12.50" parse to 12.5 whatever the
                            ' machine's regional settings are, and the Double is then converted to
                            ' Decimal for the rate. Text such as "abc" throws FormatException,
                            ' which this loop does not catch.
                            Dim salesOrderPrice As Decimal = Convert.ToDouble(strPutValue, System.Globalization.CultureInfo.InvariantCulture)
                            SalesOrderLineAdd.SalesOrderLineAdd.ORRatePriceLevel.Rate.SetValue(salesOrderPrice)
                        End If
                    ' Quantity and Amount are parsed with the invariant culture too.
                    Case "Quantity"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.Quantity.SetValue(Convert.ToDouble(strPutValue, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "Description"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.Desc.SetValue(strPutValue)
                        End If
                    Case "Amount"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.Amount.SetValue(Convert.ToDouble(strPutValue, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "UnitOfMeasure"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.UnitOfMeasure.SetValue(strPutValue)
                        End If
                    Case "Other1"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.Other1.SetValue(strPutValue)
                        End If
                    Case "Other2"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.Other2.SetValue(strPutValue)
                        End If
                    Case "InventorySiteRef"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.InventorySiteRef.ListID.SetValue(strPutValue)
                        End If
                    Case "InventorySiteLocationRef"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.InventorySiteLocationRef.ListID.SetValue(strPutValue)
                        End If
                    Case "LotNumber"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.ORSerialLotNumber.LotNumber.SetValue(strPutValue)
                        End If
                    Case "SalesTaxCodeRef"
                        If strPutValue <> "" Then
                            SalesOrderLineAdd.SalesOrderLineAdd.SalesTaxCodeRef.ListID.SetValue(strPutValue)
                        End If
                    Case Else
                        ' Any other target containing "custom_" becomes a line-level custom field,
                        ' and all remaining unknown targets are ignored.
                        If strTargetColumn.ToLower.Contains("custom_") Then
                            ' This drops the first seven characters, the length of "custom_", so
                            ' "custom_Color" gives the field name "Color".
                            Dim CustomFieldName As String = strTargetColumn.Substring(7, strTargetColumn.Length - 7)
                            Dim SalesOrderDataExt As IDataExt = SalesOrderLineAdd.SalesOrderLineAdd.DataExtList.Append
                            SalesOrderDataExt.OwnerID.SetValue("0")
                            SalesOrderDataExt.DataExtName.SetValue(CustomFieldName)
                            SalesOrderDataExt.DataExtValue.SetValue(strPutValue)
                            WriteDebugLog("writing custom field. name: " & CustomFieldName & "  value: " & strPutValue)
                        End If
                End Select

            Next

        Next

        ' One round trip sends the sales order together with all its lines.
        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
        ' The response is handled before UpdateTxnCustomFields, which clears msgSetRequest and
        ' replaces msgSetResponse. That pass reads sTxnID and does nothing when it is empty.
        bStatus = HandleTransactionRespone("Sales Order", rowItem(InternalID).ToString)
        ' Header "custom_" targets, which the header Select above ignores, are written here
        ' against rowItem. Their failures set allOk but do not change the returned bStatus.
        UpdateTxnCustomFields(rowItem, dtHeaders)
        Return bStatus

    End Function

    ''' <summary>
    ''' Writes each header "custom_" mapping to the transaction sTxnID as its own DataExtMod
    ''' request, skipping empty values. A rejected field clears allOk.
    ''' </summary>
    Private Sub UpdateTxnCustomFields(ByVal rowHeader As DataRow, ByVal dtMappingHeaders As DataTable)
        ' With no transaction ID there is nothing to attach the fields to, so no request is made.
        If sTxnID = "" Then Return

        For Each dtRow As DataRow In dtMappingHeaders.Rows
            ' This is evaluated for every mapping before the Try, so a failing expression escapes
            ' the loop even when the target is not a custom field.
            Dim strPutValue As String = getExpressionValue(dtRow("source"), rowHeader)
            Dim strTargetColumn = dtRow("target").ToString().Trim()
            Try
                WriteDebugLog(strPutValue)
                WriteDebugLog(strTargetColumn)
                If dtRow("target").ToLower.Contains("custom_") Then
                    ' This uses the same seven-character cut as the sales-order lines.
                    Dim CustomFieldName As String = strTargetColumn.Substring(7, strTargetColumn.Length - 7)
                    WriteDebugLog(CustomFieldName)
                    If strPutValue <> "" Then
                        ' Each field goes in its own request set, so one rejected field does not
                        ' stop the others, and GetAt(0) is always that field's own response.
                        msgSetRequest.ClearRequests()
                        Dim DataExtMod As IDataExtMod = msgSetRequest.AppendDataExtModRq
                        DataExtMod.OwnerID.SetValue("0")
                        ' The record type follows the transaction just added, e.g. "Credit Memo" -> tdetCreditMemo.
                        DataExtMod.ORListTxn.TxnDataExt.TxnDataExtType.SetValue([Enum].Parse(GetType(ENTxnDataExtType), "tdet" & trnType.Replace(" ", "")))
                        DataExtMod.ORListTxn.TxnDataExt.TxnID.SetValue(sTxnID)
                        DataExtMod.DataExtName.SetValue(CustomFieldName)
                        DataExtMod.DataExtValue.SetValue(strPutValue)
                        WriteDebugLog("writing custom field. name: " & CustomFieldName & "  value: " & strPutValue)
                        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
                        ' A field the host rejects, e.g. one it does not define, fails the file.
                        If msgSetResponse.ResponseList.GetAt(0).StatusSeverity = "Error" Then
                            allOk = False
                            Call SetFailedReason()
                            WriteErrorLog("Error updating custom field " & CustomFieldName & " ,Reason: " & msgSetResponse.ToXMLString)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Errors caught here, whether from the enum lookup or from the request itself, are
                ' logged and the next mapping still runs. allOk is not cleared on this path.
                WriteErrorLog(dtRow("target") + "  " + ex.ToString)
            End Try

        Next

    End Sub

End Class
