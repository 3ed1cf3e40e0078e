' Builds one QuickBooks inventory-transfer request from imported rows, sends it, and records the
' outcome. Header fields come from the first row of dtItems, and each dtItems row becomes one
' transfer line. dtHeaders and dtItemsFields are mapping tables whose "source" expression is
' evaluated against a row and whose "target" names the request field. The request is built in the
' form's shared msgSetRequest, sent through qbSessionManager, and the reply is read back from
' msgSetResponse.
Option Strict On

Imports System.Data
Imports Microsoft.Win32
Imports QBFC13Lib

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Add qb communication fields

#Region "add methods"

    Private Function AddNewTransferInventory(ByVal dtItems As DataTable, ByVal dtHeaders As DataTable, ByVal dtItemsFields As DataTable) As Boolean
        Dim success As Boolean = True
        ' dtItems must hold at least one row, because header values are read from row 0 only.
        Dim currentRowHeader As DataRow = dtItems.Rows(0)
        Dim expression As String = ""
        Dim target As String = ""
        'Create the message set request object to hold our request
        WriteInfoLog("preparing headers ....." & vbCrLf)
        ' msgSetRequest is shared with other imports, so clearing it first keeps earlier requests
        ' from being sent again with this transfer.
        msgSetRequest.ClearRequests()
        'Add the request to the message set request object
        Dim tfinvRq As ITransferInventoryAdd = msgSetRequest.AppendTransferInventoryAddRq
        ' A target that matches no case below is ignored, and an empty expression leaves that
        ' field unset rather than blank.
        For Each header As DataRow In dtHeaders.Rows
            expression = getExpressionValue(CStr(header.Item("source")), currentRowHeader)
            target = CStr(header.Item("target"))

            ' A header value that fails to convert, such as bad date text for CDate, is logged and
            ' fails the transfer, which is then not sent.
            Try
                Select Case target
                    Case "RefNumber"
                        If Not expression = "" Then tfinvRq.RefNumber.SetValue(expression)
                    Case "TxnDate"
                        If Not expression = "" Then tfinvRq.TxnDate.SetValue(CDate(expression))
                    Case "FromInventorySiteRef"
                        If Not expression = "" Then tfinvRq.FromInventorySiteRef.ListID.SetValue(expression)
                    Case "ToInventorySiteRef"
                        If Not expression = "" Then tfinvRq.ToInventorySiteRef.ListID.SetValue(expression)
                    Case "ExternalGUID"
                        If Not expression = "" Then tfinvRq.ExternalGUID.SetValue(expression)
                    Case "Memo"
                        If Not expression = "" Then tfinvRq.Memo.SetValue(expression)
                End Select
            Catch ex As Exception
                WriteErrorLog("Error updating " & target & vbCrLf & ex.ToString)
                ' Any other exception is only logged, and the loop moves on to the next header
                ' mapping.
                If TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException Then Return False
            End Try
        Next

        For Each Row As DataRow In dtItems.Rows
            ' Every item row appends a line, even when none of its mapped values are set.
            Dim lineAdd As ITransferInventoryLineAdd = tfinvRq.TransferInventoryLineAddList.Append
            WriteInfoLog("inserting line...")
            For Each lineField As DataRow In dtItemsFields.Rows
                expression = getExpressionValue(CStr(lineField.Item("source")), Row)
                target = CStr(lineField.Item("target"))
                ' Line values have no Try, so a quantity that does not parse throws out before
                ' DoRequests and nothing is sent.
                Select Case target
                    Case "ItemListID"
                        If Not expression = "" Then lineAdd.ItemRef.ListID.SetValue(expression)
                    Case "ItemName"
                        If Not expression = "" Then lineAdd.ItemRef.FullName.SetValue(expression)
                    Case "QuantityToTransfer"
                        ' Invariant culture makes "2.5" parse as 2.5 on any machine locale.
                        If Not expression = "" Then lineAdd.QuantityToTransfer.SetValue(Convert.ToDouble(expression, System.Globalization.CultureInfo.InvariantCulture))
                    Case "FromInventorySiteLocationRef"
                        If Not expression = "" Then lineAdd.FromInventorySiteLocationRef.ListID.SetValue(expression)
                    Case "ToInventorySiteLocationRef"
                        If Not expression = "" Then lineAdd.ToInventorySiteLocationRef.ListID.SetValue(expression)
                    Case "LotNumber"
                        If Not expression = "" Then lineAdd.ORSerialLotNumber.LotNumber.SetValue(expression)
                End Select
            Next
        Next

        ' The header and all lines go to QuickBooks together in this single call.
        msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)

        ' The first row's InternalID value identifies this transfer when the response is handled.
        success = HandleTransactionRespone("TransferInventoryItems", currentRowHeader(InternalID).ToString)
        ' Custom fields are updated whatever result the response handling returned.
        UpdateTxnCustomFields(currentRowHeader, dtHeaders)
        Return success
    End Function
#End Region
End Class
