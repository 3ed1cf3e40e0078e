' Sends new estimates and customer custom-field updates to QuickBooks through QBFC message sets,
' and records what QuickBooks returns. AddNewEstimate fills one EstimateAdd request from mapping
' tables and sends it through the shared msgSetRequest and qbSessionManager.
' HandleTransactionRespone then reads the reply from the shared msgSetResponse. On success it
' copies IDs and totals into form fields and records them with SaveWrntyIdFile. On failure it
' fills sFailedReason and may add the customer to colLockedAccounts, so later estimates for that
' customer stop before sending and set bTryAgain. Because every method reuses msgSetRequest and
' msgSetResponse, each reply must be handled before the next request is built.
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports QBFC13Lib
Imports Microsoft.Win32
Imports System.Data.OleDb
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "variables"

#End Region

#Region "Update quickbooks transactions"

    ''' <summary>
    ''' Sends each mapped custom_ field as its own DataExtMod request against the customer ListID.
    ''' Each field is a separate round trip, and a failing field does not stop the others.
    ''' </summary>
    Private Sub UpdateCustomerCustomFields(ByVal rowHeader As DataRow, ByVal dtMappingHeaders As DataTable, ByVal CustomerListId As String)
        ' This method does nothing unless the shared sTxnID holds a value;
        ' HandleTransactionRespone sets sTxnID after a committed non-customer transaction.
        If sTxnID <> "" Then
            For Each rowFields As DataRow In dtMappingHeaders.Rows
                Dim ColValue As String = getExpressionValue(rowFields("source"), rowHeader)
                Dim sTargetField As String = rowFields("target").ToString.Trim
                Try


                    WriteDebugLog(ColValue)
                    WriteDebugLog(sTargetField)

                    ' The test runs on the untrimmed, lower-cased target, so "Custom_Color"
                    ' matches as well as "custom_color".
                    If rowFields("target").ToLower.Contains("custom_") Then

                        ' Drops the first seven characters of the trimmed target; for example,
                        ' "custom_Region" (length 13) gives Substring(7, 6) = "Region", the data
                        ' extension name.
                        Dim sCustom As String = sTargetField.Substring(7, (sTargetField.Length - 7))

                        WriteDebugLog(sCustom)

                        If ColValue <> "" Then
                            ' Clearing the request set discards anything still queued in
                            ' msgSetRequest, so this must not run between building another request
                            ' and sending it.
                            msgSetRequest.ClearRequests()
                            Dim DataExtMod As IDataExtMod = msgSetRequest.AppendDataExtModRq()
                            DataExtMod.DataExtName.SetValue(sCustom)
                            DataExtMod.DataExtValue.SetValue(ColValue)
                            ' OwnerID "0" is passed as a fixed value for every field written here,
                            ' and the same value is used for estimate line fields below.
                            DataExtMod.OwnerID.SetValue("0")
                            DataExtMod.ORListTxn.ListDataExt.ListDataExtType.SetValue(ENListDataExtType.ldetCustomer)
                            DataExtMod.ORListTxn.ListDataExt.ListObjRef.ListID.SetValue(CustomerListId)

                            WriteDebugLog("writing custom field. name: " & sCustom & "  value: " & ColValue)
                            ' Overwrites the shared msgSetResponse, so the transaction reply must
                            ' already have been handled before this runs.
                            msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
                            ' Only an "Error" severity is logged; warnings pass without a message.
                            If msgSetResponse.ResponseList.GetAt(0).StatusSeverity = "Error" Then WriteErrorLog("Error updating custom field " & sCustom & " ,Reason: " & msgSetResponse.ToXMLString)
                        End If
                    End If
                Catch ex As Exception
                    ' Catches per field, so an exception on one mapping row is logged with its
                    ' target and the loop moves to the next row.
                    WriteErrorLog(rowFields("target") + "  " + ex.ToString)
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Interprets the reply in msgSetResponse and returns True when QuickBooks accepted the
    ''' request. On success it sets sTxnNumber, sTxnID and the total fields for transactions, or
    ''' sCustListID for customers. On error it sets sFailedReason and may mark strCustID as locked.
    ''' </summary>
    Private Function HandleTransactionRespone(ByVal sType As String, Optional ByVal strWrntyId As String = "") As Boolean
        Dim responseList As IResponseList
        Dim rowResponse As IResponse
        Dim StatusCode As Integer
        Dim StatusSeverity As String

        responseList = msgSetResponse.ResponseList
        ' Only the first response is read, because the callers in this file send exactly one
        ' request per message set.
        rowResponse = responseList.GetAt(0) 'Get the only row response
        StatusCode = rowResponse.StatusCode
        StatusSeverity = rowResponse.StatusSeverity

        WriteDebugLog("QB response: " & vbCrLf & msgSetResponse.ToXMLString)

        ' A non-zero code whose severity is not "Error" still counts as success; it is logged as a
        ' warning further down.
        If StatusCode = 0 Or StatusSeverity <> "Error" Then

            ' Any sType other than "Customer" is treated as a transaction, and its reply is
            ' searched for RefNumber and TxnID anywhere in the XML.
            If sType <> "Customer" Then
                Try
                ' for invoices and estimates
                    Dim xmlReturn As New XmlDocument()
                    ' The ID file is written after the six tags are read. The amount tags are not in
                    ' every reply (a payment has no Subtotal), so a missing one reads as "".
                    xmlReturn.LoadXml(msgSetResponse.ToXMLString)
                    ' Item(0) is Nothing when the tag is absent, so a missing RefNumber or TxnID
                    ' throws here and falls to the Catch below.
                    sTxnNumber = xmlReturn.SelectNodes("//RefNumber").Item(0).InnerText
                    sTxnID = xmlReturn.SelectNodes("//TxnID").Item(0).InnerText
                    ' The ?. and & "" pair turns a missing tag into "" instead of throwing, unlike
                    ' the two lines above.
                    sTotal = xmlReturn.SelectNodes("//Subtotal").Item(0)?.InnerText & ""
                    sGrandTotal = xmlReturn.SelectNodes("//TotalAmount").Item(0)?.InnerText & ""
                    sTaxAmount = xmlReturn.SelectNodes("//SalesTaxTotal").Item(0)?.InnerText & ""
                    sTaxPercentage = xmlReturn.SelectNodes("//SalesTaxPercentage").Item(0)?.InnerText & ""

                    WriteInfoLog("Transaction comitted! TxnNum: " & sTxnNumber)

                    ' Records the pair keyed by the QuickBooks RefNumber, with the caller's id as
                    ' the value, even when strWrntyId is "".
                    SaveWrntyIdFile(sTxnNumber, strWrntyId, "trn_wrntyidfile", "\trn_wrntyid.xml")
                Catch ex As Exception
                    ' The method still returns True here, because QuickBooks already committed the
                    ' transaction and only the local bookkeeping failed.
                    WriteErrorLog("Transaction committed, but its ID was not saved: " & ex.ToString)
                End Try
            ElseIf strWrntyId <> "" Then
                'if added customer add to the wrnty id file
                Dim xmlReturn As New XmlDocument()
                ' This customer branch has no Try, so malformed XML or a reply without
                ' CustomerRet/ListID throws out of this method.
                xmlReturn.LoadXml(msgSetResponse.ToXMLString)
                sCustListID = xmlReturn.SelectNodes("//CustomerRet/ListID").Item(0).InnerText

                ' Uses a separate settings key and default file from the transaction branch, so
                ' customer and transaction ids are kept in different files.
                SaveWrntyIdFile(sCustListID, strWrntyId, "wrntyidfile", "\wrntyid.xml")
            End If
            ' Reached on both success paths; a non-zero code here means the reply was a warning.
            If StatusCode <> 0 Then
                WriteInfoLog("QB updated but there is a Warning , Reason: " & msgSetResponse.ToXMLString)
            Else
                WriteDebugLog(msgSetResponse.ToXMLString)
            End If
            Return True
        Else
            ' Must run while msgSetResponse still holds the failed reply, since it reads the
            ' status from it.
            Call SetFailedReason()
            WriteErrorLog("Error updating " & sType & " ,Reason: " & msgSetResponse.ToXMLString)
            ' For these four status codes, the failure is recorded for a later retry rather than
            ' treated as final.
            If StatusCode = 3180 Or StatusCode = 3175 Or StatusCode = 3176 Or StatusCode = 127 Then
                bTryAgain = True
                ' The Contains check keeps the same customer from being added twice;
                ' AddNewEstimate checks this collection by customer full name and stops early.
                If Not colLockedAccounts.Contains(strCustID) Then colLockedAccounts.Add(strCustID, strCustID)
            End If

            Return False
        End If
    End Function
    ''' <summary>
    ''' Upserts one erpid-to-wrntyid pair into an XML file that holds one DataSet table. An existing
    ''' file is read, changed and rewritten whole; a missing file is created with a new two-column
    ''' table.
    ''' </summary>
    Public Sub SaveWrntyIdFile(ByVal sKey As String, ByVal sValue As String, ByVal fileNameKey As String, ByVal defaultPathValue As String)
        Dim filepath As String
        Dim ds As New DataSet
        Dim nrowNumber As Integer

        ' The path comes from the setting named by fileNameKey, with defaultPathValue used in its
        ' place when that setting is not found.
        filepath = GetFilePath(GetSettings(fileNameKey, defaultPathValue))

        If IO.File.Exists(filepath) = True Then
            ds.ReadXml(filepath)

            Dim datatable As System.Data.DataTable = ds.Tables(0)

            ' Sorting the view on erpid is what lets Find locate a row by key; Find returns the
            ' row's index in the sorted view, or -1.
            Dim dv As DataView = New DataView(datatable, "", "erpid", DataViewRowState.CurrentRows)

            ' For example, if the file holds erpid "1001" and sKey is "1001", Find returns its
            ' index and the value is replaced; for "1002" it returns -1 and a row is appended.
            nrowNumber = dv.Find(sKey)
            ' Now you have found the specific row.
            If nrowNumber > -1 Then
                ' Editing through the view changes the underlying table row. Only updated values
                ' are stripped of CRLF and trimmed; a newly added value is stored as given.
                dv(nrowNumber)("wrntyid") = sValue.Replace(vbCrLf, "").Trim
            Else
                ' add a new row
                Dim Dr As DataRow = ds.Tables(0).NewRow()
                ' New rows go into the first table of the file, whatever that table is named.
                Dr("erpid") = sKey
                Dr("wrntyid") = sValue
                ds.Tables(0).Rows.Add(Dr)
            End If

            ' AcceptChanges marks every row as unchanged before writing, so the file holds plain
            ' current values.
            ds.AcceptChanges()
            ' Writing the schema with the data lets the next ReadXml rebuild the same columns,
            ' even when the file has a single row.
            ds.WriteXml(filepath, XmlWriteMode.WriteSchema)
        Else

            ' A new file starts with table "erptowrnty" and two string columns, which the update
            ' branch above expects to find.
            Dim TempTable As DataTable = New DataTable("erptowrnty")
            TempTable.Columns.Add("erpid")
            TempTable.Columns.Add("wrntyid")

            ' add row to datatable
            Dim Dr As DataRow = TempTable.NewRow()
            Dr("erpid") = sKey
            Dr("wrntyid") = sValue

            TempTable.Rows.Add(Dr)
            ds.Tables.Add(TempTable)
            ds.WriteXml(filepath, XmlWriteMode.WriteSchema)
        End If
    End Sub
    ''' <summary>
    ''' Builds a multi-line text from the first response's message, code and severity. The result is
    ''' kept in sFailedReason for use outside this method.
    ''' </summary>
    Private Sub SetFailedReason()
        sFailedReason = "Failed Reason: " & vbCrLf & "================" & vbCrLf & _
        "Status Message:" & vbCrLf & _
            msgSetResponse.ResponseList.GetAt(0).StatusMessage & _
            vbCrLf & "Status Code:" & vbCrLf & msgSetResponse.ResponseList.GetAt(0).StatusCode & vbCrLf & _
            "Status Severity:" & vbCrLf & _
            msgSetResponse.ResponseList.GetAt(0).StatusSeverity
    End Sub

#End Region

#Region "Add new Estimate"

    ''' <summary>
    ''' Builds and sends one EstimateAdd. Header values come from the first item row, and each item
    ''' row becomes one estimate line. The method returns False without sending if the customer is
    ''' locked or a header value fails to convert; otherwise it returns the result of
    ''' HandleTransactionRespone.
    ''' </summary>
    Private Function AddNewEstimate(ByVal dtItems As DataTable, ByVal dtHeaders As DataTable, ByVal dtItemsFields As DataTable) As Boolean
        Dim rowFirstItem As DataRow

        Dim sField As String = ""
        Dim sValue As String
        Dim bHasListID As Boolean = False
        ' Header fields are read from the first item row only, and an empty dtItems throws here
        ' before any request is built.
        rowFirstItem = dtItems.Rows(0)

        sValue = ""

        WriteInfoLog("preparing headers .....")

        ' Add the request to the message set request.
        msgSetRequest.ClearRequests()
        Dim estimateAdd As IEstimateAdd
        ' The estimate is the only request in the set, which is what HandleTransactionRespone
        ' relies on when it reads response 0.
        estimateAdd = msgSetRequest.AppendEstimateAddRq
        ' The header rows are processed in table order. That order decides the ListID/FullName
        ' choice below, and a locked-customer check can end the method partway through.
        For Each rowHeader As DataRow In dtHeaders.Rows
            sValue = getExpressionValue(rowHeader("source"), rowFirstItem)

            ' Each header field has its own Try, so a failing field is logged and skipped while the
            ' other fields are still set; a value that fails to convert, such as an unparsable date,
            ' fails the estimate unsent.
            Try
                sField = rowHeader("target")
                Select Case sField
                    Case "RefNumber"
                        If sValue <> "" Then
                            estimateAdd.RefNumber.SetValue(sValue)
                        End If
                    ' The full name is the fallback when no ListID came before it.
                    Case "CustomerListID"
                        If sValue <> "" Then
                            estimateAdd.CustomerRef.ListID.SetValue(sValue)
                            bHasListID = True
                        Else
                            bHasListID = False
                        End If
                    Case "CustomerFullName"
                        If sValue <> "" Then
                            If bHasListID = False Then
                                estimateAdd.CustomerRef.FullName.SetValue(sValue)
                            End If

                            ' strCustID is set even when a ListID was used for the reference,
                            ' because it serves as the key for the locked-account check and for
                            ' HandleTransactionRespone.
                            strCustID = sValue

                            ' A customer that an earlier failure left in colLockedAccounts gets no
                            ' request; bTryAgain marks the estimate to be tried again.
                            If colLockedAccounts.Contains(strCustID) Then
                                bTryAgain = True
                                Return False
                            End If

                        End If
                    Case "TxnDate"
                        If sValue <> "" Then
                            estimateAdd.TxnDate.SetValue(CDate(sValue))
                        End If

                    Case "DueDate"
                        If sValue <> "" Then
                            estimateAdd.DueDate.SetValue(CDate(sValue))
                        End If

                    ' DiscPercent is matched only so that it is ignored, and no estimate field is
                    ' set for it.
                    Case "DiscPercent"

                    Case "SalesRep"
                        If sValue <> "" Then
                            estimateAdd.SalesRepRef.FullName.SetValue(sValue)
                        End If

                    Case "Memo"
                        If sValue <> "" Then
                            estimateAdd.Memo.SetValue(sValue)
                        End If

                    Case "ShipAddress"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.Addr1.SetValue(sValue)
                        End If
                    Case "ShipAddress2"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.Addr2.SetValue(sValue)
                        End If
                    Case "ShipAddress3"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.Addr3.SetValue(sValue)
                        End If
                    Case "ShipAddress4"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.Addr4.SetValue(sValue)
                        End If
                    Case "ShipCity"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.City.SetValue(sValue)
                        End If
                    Case "ShipCountry"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.Country.SetValue(sValue)
                        End If
                    Case "ShipState"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.State.SetValue(sValue)
                        End If
                    Case "BillAddress"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.Addr1.SetValue(sValue)
                        End If
                    Case "BillAddress2"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.Addr2.SetValue(sValue)
                        End If
                    Case "BillAddress3"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.Addr3.SetValue(sValue)
                        End If
                    Case "BillAddress4"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.Addr4.SetValue(sValue)
                        End If
                    Case "BillCity"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.City.SetValue(sValue)
                        End If
                    Case "BillCountry"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.Country.SetValue(sValue)
                        End If
                    Case "BillState"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.State.SetValue(sValue)
                        End If
                    Case "PostalCodeBill"
                        If sValue <> "" Then
                            estimateAdd.BillAddress.PostalCode.SetValue(sValue)
                        End If
                    Case "PostalCodeShip"
                        If sValue <> "" Then
                            estimateAdd.ShipAddress.PostalCode.SetValue(sValue)
                        End If

                    ' Both PaymentTerms (by full name) and TermsRef (by ListID) write to the same
                    ' TermsRef.
                    Case "PaymentTerms"
                        If sValue <> "" Then
                            estimateAdd.TermsRef.FullName.SetValue(sValue)
                        End If
                    Case "PONumber"
                        If sValue <> "" Then
                            estimateAdd.PONumber.SetValue(sValue)
                            WriteDebugLog("updated PONumber field : " & sValue)
                        End If
                    Case "FOB"
                        If sValue <> "" Then
                            estimateAdd.FOB.SetValue(sValue)
                        End If
                    ' Only "1" or "0" after trimming set the flag; any other value, including "",
                    ' leaves it unset.
                    Case "IsToBeEmailed"
                        Select Case sValue.Trim
                            Case "1"
                                estimateAdd.IsToBeEmailed.SetValue(True)
                            Case "0"
                                estimateAdd.IsToBeEmailed.SetValue(False)
                        End Select

                    Case "TermsRef"
                        If sValue <> "" Then
                            estimateAdd.TermsRef.ListID.SetValue(sValue)
                        End If
                    Case "ClassRef"
                        If sValue <> "" Then
                            estimateAdd.ClassRef.ListID.SetValue(sValue)
                        End If

                    ' The > "" string comparison is true for any non-empty value, so this matches
                    ' the <> "" checks elsewhere.
                    Case "Other"
                        If sValue > "" Then
                            estimateAdd.Other.SetValue(sValue)
                        End If
                End Select
            Catch ex As Exception
                WriteErrorLog("Error updating " & sField & vbCrLf & ex.ToString)
                ' CDate throws InvalidCastException on an unparsable date, so a bad TxnDate or
                ' DueDate lands here.
                If TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException Then Return False
            End Try
        Next


        ' Line values have no Try around them, so a number that fails to parse throws out of this
        ' method before anything is sent.
        For Each rowItem As DataRow In dtItems.Rows
            ' Each item row appends exactly one line, in the order of dtItems.
            Dim estimateLineAdd As IOREstimateLineAdd = estimateAdd.OREstimateLineAddList.Append()
            WriteInfoLog("inserting line..." & vbCrLf)
            For Each rowField As DataRow In dtItemsFields.Rows
                sValue = getExpressionValue(rowField("source"), rowItem)
                sField = rowField("target")

                Select Case rowField("target")
                    Case "ItemListID"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.ItemRef.ListID.SetValue(sValue)
                        End If
                    Case "ItemName"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.ItemRef.FullName.SetValue(sValue)
                        End If
                    ' The text is parsed as a Double and then converted to Decimal for the rate
                    ' setters; Quantity and Amount keep the Double.
                    Case "Rate"
                        If sValue <> "" Then
                            Dim dAmount As Decimal
                            ' Invariant culture means "12.50" always parses as 12.5 whatever the
                            ' machine locale is; so do Quantity and Amount.
                            dAmount = New Decimal(Convert.ToDouble(sValue, System.Globalization.CultureInfo.InvariantCulture))

                            estimateLineAdd.EstimateLineAdd.ORRate.Rate.SetValue(dAmount)
                        End If
                    Case "RatePercent"
                        If sValue <> "" Then
                            Dim dAmount As Decimal
                            dAmount = New Decimal(Convert.ToDouble(sValue, System.Globalization.CultureInfo.InvariantCulture))

                            estimateLineAdd.EstimateLineAdd.ORRate.RatePercent.SetValue(dAmount)
                        End If

                    Case "MarkupRatePercent"
                        If sValue <> "" Then
                            Dim dAmount As Decimal
                            dAmount = New Decimal(Convert.ToDouble(sValue, System.Globalization.CultureInfo.InvariantCulture))

                            estimateLineAdd.EstimateLineAdd.ORMarkupRatePriceLevel.MarkupRatePercent.SetValue(dAmount)
                        End If
                    Case "MarkupRate"
                        If sValue <> "" Then
                            Dim dAmount As Decimal
                            dAmount = New Decimal(Convert.ToDouble(sValue, System.Globalization.CultureInfo.InvariantCulture))

                            estimateLineAdd.EstimateLineAdd.ORMarkupRatePriceLevel.MarkupRate.SetValue(dAmount)
                        End If
                    Case "Quantity"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.Quantity.SetValue(Convert.ToDouble(sValue, System.Globalization.CultureInfo.InvariantCulture))
                        End If
                    Case "Description"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.Desc.SetValue(sValue)
                        End If

                    Case "Amount"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.Amount.SetValue(Convert.ToDouble(sValue, System.Globalization.CultureInfo.InvariantCulture))
                        End If

                    Case "UnitOfMeasure"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.UnitOfMeasure.SetValue(sValue)
                        End If


                    Case "Other1"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.Other1.SetValue(sValue)
                        End If

                    Case "Other2"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.Other2.SetValue(sValue)
                        End If

                    Case "InventorySiteRef"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.InventorySiteRef.ListID.SetValue(sValue)

                        End If
                    Case "InventorySiteLocationRef"
                        If sValue <> "" Then
                            estimateLineAdd.EstimateLineAdd.InventorySiteLocationRef.ListID.SetValue(sValue)

                        End If
                    ' Any target containing "custom_" that no case above matches becomes a line
                    ' data extension.
                    Case Else
                        If sField.ToLower.Contains("custom_") Then

                            ' Strips the first seven characters in the same way as the customer
                            ' method; for example, "custom_Color" gives "Color".
                            Dim sCustom As String = sField.Substring(7, (sField.Length - 7))
                            Dim estimateDataExt As IDataExt = estimateLineAdd.EstimateLineAdd.DataExtList.Append()
                            estimateDataExt.OwnerID.SetValue("0")
                            estimateDataExt.DataExtName.SetValue(sCustom)
                            ' Unlike the named fields, the custom value is appended even when it
                            ' is "".
                            estimateDataExt.DataExtValue.SetValue(sValue)

                            WriteDebugLog("writing custom field. name: " & sCustom & "  value: " & sValue)

                        End If
                End Select
            Next
        Next
        ' Sends the whole estimate with all its lines as one request and stores the reply in the
        ' shared msgSetResponse.
        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
        ' The InternalID column of the first item row becomes the value saved against the new
        ' RefNumber in the transaction id file.
        Dim bHandle As Boolean = HandleTransactionRespone("Estimate", rowFirstItem(Me.InternalID).ToString)
        ' Runs whatever the outcome, after the handler has updated sTxnID, sTxnNumber and the
        ' total fields from this reply.
        UpdateTxnCustomFields(rowFirstItem, dtHeaders)

        Return bHandle

    End Function

#End Region

End Class
