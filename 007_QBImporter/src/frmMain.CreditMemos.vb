' Builds and sends a QuickBooks credit memo from mapped DataTable rows through the form's shared
' QBFC request set. AddNewCreditMemo takes two mapping tables. In each mapping row, source is a
' DataColumn expression and target names a credit memo field. getExpressionValue evaluates every
' source: header sources against the first item row, line sources against each item row in turn.
' The request set is cleared, filled with one CreditMemoAdd that carries one line per item row,
' and sent through the session manager, and the response decides the result. Option Strict Off
' lets the untyped DataRow values compare with strings and pass as String without casts.
Option Strict Off

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False without sending in two cases: the customer name is in colLockedAccounts
    ''' (bTryAgain is then set), or a header value fails to convert. Otherwise the result comes from
    ''' HandleTransactionRespone after DoRequests.
    ''' </summary>
    Private Function AddNewCreditMemo(ByVal dtItems As DataTable, ByVal dtHeaders As DataTable, ByVal dtItemsFields As DataTable) As Boolean
        ' Reflects only the latest CustomerListID mapping. An empty value resets it, so a FullName
        ' mapping after that sets FullName again.
        Dim bHasListID As Boolean = False
        ' Every header value comes from this first item row. An empty dtItems throws here, before
        ' any request is built.
        Dim row As DataRow = dtItems.Rows(0)
        WriteInfoLog("preparing headers .....")
        ' msgSetRequest is form state, so clearing it drops anything left from an earlier memo or
        ' an earlier early return. DoRequests below then sends only this add.
        msgSetRequest.ClearRequests()
        Dim CreditMemoAdd As QBFC13Lib.ICreditMemoAdd = msgSetRequest.AppendCreditMemoAddRq
        For Each dr As DataRow In dtHeaders.Rows
            ' If the expression fails, value is Nothing. VB compares Nothing as equal to "", so
            ' the If value <> "" guards skip it, and only the Trim cases below trip on it.
            Dim value As String = getExpressionValue(dr("source"), row)
            Try
                Select Case dr("target")
                    Case "RefNumber"
                        If value <> "" Then
                            CreditMemoAdd.RefNumber.SetValue(value)
                        End If
                    Case "CustomerListID"
                        If value <> "" Then
                            CreditMemoAdd.CustomerRef.ListID.SetValue(value)
                            bHasListID = True
                        Else
                            bHasListID = False
                        End If
                    Case "CustomerFullName"
                        If value <> "" Then
                            ' FullName is set unless a CustomerListID value came earlier in
                            ' dtHeaders.
                            If bHasListID = False Then
                                CreditMemoAdd.CustomerRef.FullName.SetValue(value)
                            End If
                            'Lock Customer
                            strCustID = value

                            ' The lock check uses the FullName value even when a ListID was also
                            ' set. It runs only when a CustomerFullName mapping yields text, and
                            ' returning here leaves the request unsent.
                            If colLockedAccounts.Contains(strCustID) Then
                                bTryAgain = True
                                Return False
                            End If
                        End If
                    Case "TxnDate"
                        If value <> "" Then
                            ' CDate parses with the current culture. An unparsable date raises
                            ' InvalidCastException, which the Catch turns into a False return.
                            CreditMemoAdd.TxnDate.SetValue(CDate(value))
                        End If
                    Case "DueDate"
                        If value <> "" Then
                            CreditMemoAdd.DueDate.SetValue(CDate(value))
                        End If
                    Case "DiscPercent"
                        If value <> "" Then
                            Dim DiscountLineAdd As QBFC13Lib.IDiscountLineAdd = CreditMemoAdd.DiscountLineAdd
                            ' The rate is parsed with the invariant culture, so "5" gives
                            ' RatePercent 5.0 and "abc" raises FormatException, which fails the
                            ' memo.
                            DiscountLineAdd.ORDiscountLineAdd.RatePercent.SetValue(Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "SalesRep"
                        If value <> "" Then
                            CreditMemoAdd.SalesRepRef.FullName.SetValue(value)
                        End If
                    Case "ShipDate"
                        If value <> "" Then
                            CreditMemoAdd.ShipDate.SetValue(CDate(value))
                        End If
                    Case "Memo"
                        If value <> "" Then
                            CreditMemoAdd.Memo.SetValue(value)
                        End If
                    Case "ShipAddress"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.Addr1.SetValue(value)
                        End If
                    Case "ShipAddress2"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.Addr2.SetValue(value)
                        End If
                    Case "ShipAddress3"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.Addr3.SetValue(value)
                        End If
                    Case "ShipAddress4"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.Addr4.SetValue(value)
                        End If
                    Case "ShipCity"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.City.SetValue(value)
                        End If
                    Case "ShipCountry"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.Country.SetValue(value)
                        End If
                    Case "ShipState"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.State.SetValue(value)
                        End If
                    Case "BillAddress"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.Addr1.SetValue(value)
                        End If
                    Case "BillAddress2"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.Addr2.SetValue(value)
                        End If
                    Case "BillAddress3"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.Addr3.SetValue(value)
                        End If
                    Case "BillAddress4"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.Addr4.SetValue(value)
                        End If
                    Case "BillCity"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.City.SetValue(value)
                        End If
                    Case "BillCountry"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.Country.SetValue(value)
                        End If
                    Case "BillState"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.State.SetValue(value)
                        End If
                    Case "PostalCodeBill"
                        If value <> "" Then
                            CreditMemoAdd.BillAddress.PostalCode.SetValue(value)
                        End If
                    Case "PostalCodeShip"
                        If value <> "" Then
                            CreditMemoAdd.ShipAddress.PostalCode.SetValue(value)
                        End If
                    ' PaymentTerms and TermsRef both fill TermsRef, here by full name and below by
                    ' ListID, so both parts are set if both are mapped.
                    Case "PaymentTerms"
                        If value <> "" Then
                            CreditMemoAdd.TermsRef.FullName.SetValue(value)
                        End If
                    Case "PONumber"
                        If value <> "" Then
                            CreditMemoAdd.PONumber.SetValue(value)
                            WriteDebugLog("updated PONumber field : " & value)
                        End If
                    Case "FOB"
                        If value <> "" Then
                            CreditMemoAdd.FOB.SetValue(value)
                        End If
                    Case "ShipMethodRef"
                        If value <> "" Then
                            CreditMemoAdd.ShipMethodRef.ListID.SetValue(value)
                        End If
                    Case "IsToBePrinted"
                        ' Only a trimmed "1" or "0" sets the flag. Any other text, including "",
                        ' leaves the flag out of the request.
                        Select Case value.Trim
                            Case "1"
                                CreditMemoAdd.IsToBePrinted.SetValue(True)
                            Case "0"
                                CreditMemoAdd.IsToBePrinted.SetValue(False)
                        End Select
                    Case "IsToBeEmailed"
                        Select Case value.Trim
                            Case "1"
                                CreditMemoAdd.IsToBeEmailed.SetValue(True)
                            Case "0"
                                CreditMemoAdd.IsToBeEmailed.SetValue(False)
                        End Select
                    Case "IsPending"
                        Select Case value.Trim
                            Case "1"
                                CreditMemoAdd.IsPending.SetValue(True)
                            Case "0"
                                CreditMemoAdd.IsPending.SetValue(False)
                        End Select
                    Case "TermsRef"
                        If value <> "" Then
                            CreditMemoAdd.TermsRef.ListID.SetValue(value)
                        End If
                    Case "ClassRef"
                        If value <> "" Then
                            CreditMemoAdd.ClassRef.ListID.SetValue(value)
                        End If
                    Case "Other"
                        ' value > "" holds for every non-empty string, so this guard acts like the
                        ' <> "" checks elsewhere.
                        If value > "" Then
                            CreditMemoAdd.Other.SetValue(value)
                        End If
                End Select

            Catch ex As Exception
                ' A bad header value, such as a Nothing reaching Trim, is logged and skipped. The
                ' memo is still sent without that field, unless the value failed to convert, such
                ' as an unparsable date: that fails the memo unsent.
                WriteErrorLog("Error updating " + dr("target") + vbNewLine + ex.ToString)
                If TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException Then Return False
            End Try
        Next


        ' Each item row becomes one appended line, in table order. The line mappings have no Try,
        ' so a conversion error here escapes this function before anything is sent.
        For Each lineRow As DataRow In dtItems.Rows
            Dim CreditMemoLineAdd As QBFC13Lib.IORCreditMemoLineAdd = CreditMemoAdd.ORCreditMemoLineAddList.Append
            WriteInfoLog("inserting line..." & vbNewLine)
            For Each dr As DataRow In dtItemsFields.Rows
                Dim value As String = getExpressionValue(dr("source"), lineRow)
                ' Targets not named below fall to Case Else, where only names containing "custom_"
                ' are used and the rest are ignored.
                Select Case dr("target")
                    Case "ItemListID"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.ItemRef.ListID.SetValue(value)
                        End If
                    Case "ItemName"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.ItemRef.FullName.SetValue(value)
                        End If
                    Case "Price"
                        If value <> "" Then
                            ' Price is parsed with the invariant culture, so "12.50" always means
                            ' twelve and a half; so do Quantity and Amount.
                            Dim price As Decimal = Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture)
                            ' price holds the parsed Double converted to Decimal, and CDbl turns
                            ' it back into a Double for Rate, so "12.50" arrives as 12.5.
                            CreditMemoLineAdd.CreditMemoLineAdd.ORRatePriceLevel.Rate.SetValue(CDbl(price))
                        End If
                    Case "Quantity"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.Quantity.SetValue(Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "Description"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.Desc.SetValue(value)
                        End If
                    Case "Amount"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.Amount.SetValue(Convert.ToDouble(value, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "UnitOfMeasure"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.UnitOfMeasure.SetValue(value)
                        End If
                    Case "Other1"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.Other1.SetValue(value)
                        End If
                    Case "Other2"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.Other2.SetValue(value)
                        End If
                    Case "InventorySiteRef"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.InventorySiteRef.ListID.SetValue(value)
                        End If
                    Case "InventorySiteLocationRef"
                        If value <> "" Then
                            CreditMemoLineAdd.CreditMemoLineAdd.InventorySiteLocationRef.ListID.SetValue(value)
                        End If
                    Case Else
                        'write Custom fields to Line
                        Dim strName As String
                        strName = dr("target")
                        ' The match ignores case, and Substring drops the first seven characters.
                        ' For example, target "Custom_Color" writes a data extension named "Color"
                        ' carrying the line row's value.
                        If strName.ToLower.Contains("custom_") Then
                            Dim strFieldName As String
                            strFieldName = strName.Substring(7, strName.Length - 7)

                            ' Each custom mapping appends its own DataExt to this line, so two
                            ' custom mappings give two entries on it.
                            Dim CustomDataExtAdd As QBFC13Lib.IDataExt = CreditMemoLineAdd.CreditMemoLineAdd.DataExtList.Append
                            CustomDataExtAdd.OwnerID.SetValue("0")
                            CustomDataExtAdd.DataExtName.SetValue(strFieldName)
                            CustomDataExtAdd.DataExtValue.SetValue(value)
                            WriteDebugLog("writing custom field. name: " + strFieldName + "  value: " + value)
                        End If
                End Select

            Next
        Next

        'Interact with QB      
        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)

        ' The return value is fixed here, before the header custom fields are written.
        ' UpdateTxnCustomFields then runs whether the add succeeded or not, and it does not change
        ' that value.
        AddNewCreditMemo = HandleTransactionRespone("Credit Memo", row(InternalID).ToString)

        'write Custom fields to Header
        UpdateTxnCustomFields(row, dtHeaders)

        'End Interact with QB
    End Function

    ''' <summary>
    ''' Evaluates an ADO.NET DataColumn expression for one row by pointing a scratch String column,
    ''' temp_exp_col, at it and reading that row's cell. For example, "[Qty] * 2" on a row with Qty
    ''' 3 returns "6", and a plain column name returns that column's text. A DBNull result becomes
    ''' "".
    ''' </summary>
    Public Function getExpressionValue(ByVal expression As String, ByVal row As DataRow) As String
        Try
            WriteDebugLog("entered getExpressionValue expression: " & expression)
            Dim tempColExp As DataColumn
            ' The scratch column stays in the table after the call and is reused, so header and
            ' line evaluations on dtItems share it. Setting Expression recomputes it for every row
            ' of the table.
            If row.Table.Columns.Contains("temp_exp_col") Then
                row.Table.Columns("temp_exp_col").Expression = expression
            Else
                tempColExp = New DataColumn("temp_exp_col")
                tempColExp.Expression = expression
                tempColExp.DataType = GetType(String)
                row.Table.Columns.Add(tempColExp)
            End If
            ' AcceptChanges commits pending changes on every row of the table, not just this one,
            ' and marks them all Unchanged.
            row.Table.AcceptChanges()
            WriteDebugLog("getExpressionValue returned : " & row("temp_exp_col").ToString)
            Return row("temp_exp_col").ToString
        Catch ex As Exception
            ' No Return follows, so after logging the function yields Nothing, for example on a
            ' bad expression or an unknown column name.
            WriteErrorLog(ex.ToString)
        End Try
    End Function

End Class
