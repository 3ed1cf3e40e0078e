' Pushes one imported data row into QuickBooks as a customer through the QBFC 13 request and
' response objects, either modifying the customer whose name matches or adding a new one.
' AddUpdateCustomerFromDataRow first sends a name-range query, reads the single response, and uses
' whether a customer list came back to pick a CustomerMod or a CustomerAdd. Both are filled from a
' mapping table whose rows pair a source expression with a QuickBooks target field, then sent
' through the same session manager. The request set, response set, session manager, allOk flag and
' customer-name variables are declared outside this method and overwritten on every call, so calls
' on one form must run one at a time. After the send, HandleTransactionRespone supplies the return
' value and UpdateCustomerCustomFields runs for the same row.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports log4net

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Add Functions"


    ' TEMPLATE FOR MUTLIPLE RECORD TYPES
    ' CUSTOM FIELDS CAN BE ADDED LIKE CUSTOMERADD

    Private Function AddUpdateCustomerFromDataRow(ByVal custRow As DataRow, ByVal dtCustFileds As DataTable) As Boolean
        ' custAdded starts True and becomes False only when the lookup returns a customer list.
        ' After the branch it tells whether the add path ran, which decides whether tranID gets a
        ' value. It is then reused to hold the result of HandleTransactionRespone.
        Dim custAdded As Boolean = True
        ' Declared outside the Try so the Catch can put the customer name in its log message. If
        ' the failure happens before the name is read, the variable is still Nothing and
        ' concatenation turns it into an empty name in the message.
        Dim strActName As String


        ' Any exception that escapes the per-field handlers, such as a missing name column or a
        ' failing DoRequests call, lands in the Catch at the end. That Catch logs it and the
        ' function returns False.
        Try

            'Quick Bail Out If Ignore Is Set
            If custRow.Table.Columns.Contains("ignore") Then
                ' A DBNull cell becomes an empty string so the comparison below never sees DBNull.
                ' IIf evaluates both arguments before choosing one, which is harmless here because
                ' reading the cell does not throw. A numeric 1 in the cell also ends up as the
                ' text "1" once assigned to the String.
                Dim ignore As String = IIf(IsDBNull(custRow("ignore")) = True, "", custRow("ignore"))

                ' Only the exact text "1" skips the row. Values such as "true", "Y" or " 1" fall
                ' through, and the row is processed. A skipped row is reported as success, and
                ' allOk is set to match, without any request being sent to QuickBooks.
                If ignore = "1" Then
                    allOk = True
                    Return allOk
                End If
            End If

            'ADD - This sets up the message request for Customers.
            msgSetRequest.ClearRequests()

            ' Look up Customer
            Dim custQuery As QBFC13Lib.ICustomerQuery
            ' Left unassigned on purpose. It is set only when the response carries a customer
            ' list, and its staying Nothing is what sends control to the add branch further down.
            Dim custRetList As QBFC13Lib.ICustomerRetList
            ' ClearRequests just above leaves this query as the only request in the set. That is
            ' why the response is later read from index 0 and why nothing from an earlier call
            ' leaks into this one.
            custQuery = msgSetRequest.AppendCustomerQueryRq

            ' The name column is chosen on each call. "Name" is used if the input table has it,
            ' otherwise "Prop_Name". The choice is stored in a variable declared outside this
            ' method, so it reflects the most recent row processed.
            strCustNameElement = "Name"

            ' If the table has neither column, the read below throws ArgumentException from the
            ' DataRow indexer. The Catch then logs it and the function returns False.
            If Not custRow.Table.Columns.Contains(strCustNameElement) Then
                strCustNameElement = "Prop_Name"
            End If

            ' A null name becomes an empty string, and that empty string is still used as the
            ' lookup value in the range filter below.
            If IsDBNull(custRow(strCustNameElement)) = True Then
                strActName = ""
            Else
                strActName = custRow(strCustNameElement).ToString
            End If

            ' The lookup name is kept in strCustID for UpdateCustomerCustomFields, which runs
            ' after the add or mod request has been sent.
            strCustID = strActName

            ' FromName and ToName are set to the same value, which narrows the name range to that
            ' one name and turns the query into a lookup by name. For example, a row whose name
            ' column holds "Smith Co" produces a range from "Smith Co" to "Smith Co".
            custQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameRangeFilter.FromName.SetValue(strActName)
            custQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameRangeFilter.ToName.SetValue(strActName)

            ' QuickBooks Send Request
            msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)


            ' QuickBooks Receive Response

            Dim respList As QBFC13Lib.IResponseList = msgSetResponse.ResponseList
            ' Only one request was appended, so the first entry in the response list is the answer
            ' to the customer query.
            Dim resp As QBFC13Lib.IResponse = respList.GetAt(0)

            ' resp.Type identifies which kind of request this response answers. It is not the
            ' success or error status of that request.
            Dim stat As QBFC13Lib.ENResponseType = resp.Type.GetValue


            ' typ records what kind of object the response detail holds. It is only assigned and
            ' read when a detail is present.
            Dim typ As QBFC13Lib.ENObjectType

            ' Detail is checked first because reading Detail.Type on a missing detail would throw
            ' NullReferenceException. When there is no detail, custRetList stays Nothing and the
            ' row is handled as a new customer.
            If Not (resp.Detail Is Nothing) Then
                typ = resp.Detail.Type.GetValue


                ' A response counts as a match only when it answers a customer query and its
                ' detail is a customer list. Any other combination leaves custRetList Nothing and
                ' leads to the add path.
                Select Case stat
                    Case QBFC13Lib.ENResponseType.rtCustomerQueryRs
                        If typ = QBFC13Lib.ENObjectType.otCustomerRetList Then
                            ' The detail arrives typed as a general object interface. The type
                            ' check just above is what makes assigning it to an ICustomerRetList
                            ' valid.
                            custRetList = resp.Detail
                        End If
                End Select

            End If


            ' A non-Nothing lookup result selects the modify path. Otherwise the Else branch
            ' builds a CustomerAdd from the same mapping table.
            If Not (custRetList Is Nothing) Then

                ' Marks that no new customer is being created, which later keeps tranID empty when
                ' the response is handled.
                custAdded = False

                ' Only the first returned customer is modified, even if the name range matched
                ' more than one record.
                Dim custRet As QBFC13Lib.ICustomerRet = custRetList.GetAt(0)

                'Only Edit Customer If Info is not Nothing
                If (Not custRet Is Nothing) And (Not custRet.FullName Is Nothing) And (Not custRet.ListID Is Nothing) Then

                    ' We are editing the customer using the build-in modRq on the session manager.
                    msgSetRequest.ClearRequests()

                    ' We appended the request message and retrieve the return object, which is CustomerMod.
                    'so we appende CustomerModRq to the msgSetRequest and we get an ICustomerMod in Custom Mod
                    Dim CustomerMod As QBFC13Lib.ICustomerMod = msgSetRequest.AppendCustomerModRq



                    ' ListID and EditSequence come from QuickBooks
                    CustomerMod.ListID.SetValue(custRet.ListID.GetValue)
                    ' EditSequence must equal QuickBooks' current value for the mod to be
                    ' accepted, so it is copied straight from the query result. If the customer is
                    ' edited in QuickBooks between the query and the mod, QuickBooks rejects the
                    ' mod, and that outcome reaches HandleTransactionRespone.
                    CustomerMod.EditSequence.SetValue(custRet.EditSequence.GetValue)

                    ' Each mapping row names a source expression and a target QuickBooks field.
                    ' Targets not listed in the Select below are skipped without any log entry.
                    ' This path has no Name case, so a modify never renames the customer.
                    For Each custModRow As DataRow In dtCustFileds.Rows
                        ' getExpressionValue resolves the mapping's source against the current
                        ' input row. Its result is stored as a String, so every field, including
                        ' references and enumerations, is set from text.
                        Dim qbSource As String = getExpressionValue(custModRow("source"), custRow)
                        ' The target is kept as an Object and compared without trimming. A target
                        ' with surrounding spaces therefore matches no Case here, although the add
                        ' branch trims the same column and would match it.
                        Dim qbDest As Object = custModRow("target")

                        ' Every case wraps its SetValue in its own Try. A value QBFC rejects is
                        ' logged, and the loop moves on to the next mapping row rather than
                        ' abandoning the whole record.
                        Select Case qbDest

                            ' FirstName is the one field set without the empty-string check, so an
                            ' empty source still sets the first name to an empty value on the mod.
                            Case "FirstName"
                                Try
                                    CustomerMod.FirstName.SetValue(qbSource)
                                Catch ex As Exception
                                    ' ex.ToString includes the exception type, message and stack
                                    ' trace, so the error log shows which SetValue failed.
                                    WriteErrorLog(ex.ToString)
                                End Try

                            Case "MiddleName"
                                ' An empty source leaves the field unset. QBFC sends only fields
                                ' that were set, so QuickBooks keeps the customer's existing
                                ' value. A mapping therefore cannot clear this field, or any other
                                ' guarded field, by supplying an empty value.
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.MiddleName.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "LastName"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.LastName.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' CompanyName follows the same rule: it is changed only when the
                            ' source yields non-empty text.
                            Case "CompanyName"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.CompanyName.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "Salutation"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Salutation.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "Suffix"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Suffix.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' Contact and AltContact are plain text fields, handled exactly like
                            ' the name fields above.
                            Case "Contact"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Contact.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "AltContact"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.AltContact.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' The phone-type fields are passed through as text with no formatting
                            ' or validation in this method. A value QBFC refuses in SetValue is
                            ' logged and skipped.
                            Case "Phone"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Phone.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "Fax"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Fax.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "AltPhone"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.AltPhone.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "Pager"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Pager.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "Mobile"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Mobile.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' The email address is not checked here. Whatever text the source
                            ' produces is sent as is.
                            Case "Email"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Email.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ResaleNumber"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ResaleNumber.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "Notes"
                                ' Notes is replaced as a whole when mapped. The new text is not
                                ' appended to the existing notes.
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.Notes.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' ParentRef and the other Ref targets take a QuickBooks ListID, not a
                            ' display name, so the source expression must produce the ListID of
                            ' the referenced record.
                            Case "ParentRef.ListID"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ParentRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If

                            ' The payment method, class, terms and job type references below all
                            ' use the same ListID rule and empty-source skip.
                            Case "PreferredPaymentMethodRef.ListID"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.PreferredPaymentMethodRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ClassRef.ListID"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ClassRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "TermsRef.ListID"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.TermsRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "JobTypeRef.ListID"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.JobTypeRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' This mapping key is "CustomerTypeRef", without the ".ListID" suffix
                            ' the other references use, even though it still sets the ListID.
                            ' Mapping tables must use this exact spelling for the field to be
                            ' reached.
                            Case "CustomerTypeRef"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.CustomerTypeRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' Each BillAddress target fills one part of the billing address. Parts
                            ' with empty sources stay unset, so only mapped, non-empty parts are
                            ' sent and the other parts keep their QuickBooks values.
                            Case "BillAddress.Addr1"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.Addr1.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "BillAddress.Addr2"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.Addr2.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "BillAddress.Addr3"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.Addr3.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "BillAddress.Addr4"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.Addr4.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' Country, State, City and PostalCode are each set as free text. No
                            ' cross-checking between them happens here.
                            Case "BillAddress.Country"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.Country.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "BillAddress.State"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.State.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "BillAddress.City"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.City.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "BillAddress.Note"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.Note.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "BillAddress.PostalCode"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.BillAddress.PostalCode.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' The ShipAddress targets mirror the BillAddress ones for the shipping
                            ' address, with the same empty-source skip.
                            Case "ShipAddress.Addr1"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.Addr1.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.Addr2"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.Addr2.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.Addr3"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.Addr3.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.Addr4"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.Addr4.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.Country"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.Country.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.State"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.State.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.City"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.City.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.Note"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.Note.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "ShipAddress.PostalCode"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.ShipAddress.PostalCode.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' The source must be exactly "EMAIL", "FAX" or "PRINT" as written. Any
                            ' other text matches no inner Case, and the field is left unset
                            ' without an error being logged.
                            Case "DeliveryMethod"
                                If Not qbSource = "" Then
                                    Try
                                        ' The inner Select maps the import's text onto the QBFC
                                        ' enumeration. SetValue is never called with a raw string
                                        ' for this field.
                                        Select Case qbSource
                                            Case "EMAIL"
                                                CustomerMod.DeliveryMethod.SetValue(QBFC13Lib.ENDeliveryMethod.dmEmail)
                                            Case "FAX"
                                                CustomerMod.DeliveryMethod.SetValue(QBFC13Lib.ENDeliveryMethod.dmFax)
                                            Case "PRINT"
                                                CustomerMod.DeliveryMethod.SetValue(QBFC13Lib.ENDeliveryMethod.dmPrint)
                                        End Select
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' PreferredDeliveryMethod accepts "EMAIL", "FAX" or "NONE" instead.
                            ' "PRINT" is not among its cases, so that value is ignored for this
                            ' field.
                            Case "PreferredDeliveryMethod"
                                If Not qbSource = "" Then
                                    Try
                                        Select Case qbSource
                                            Case "EMAIL"
                                                CustomerMod.PreferredDeliveryMethod.SetValue(QBFC13Lib.ENPreferredDeliveryMethod.pdmEmail)
                                            Case "FAX"
                                                CustomerMod.PreferredDeliveryMethod.SetValue(QBFC13Lib.ENPreferredDeliveryMethod.pdmFax)
                                            Case "NONE"
                                                CustomerMod.PreferredDeliveryMethod.SetValue(QBFC13Lib.ENPreferredDeliveryMethod.pdmNone)
                                        End Select
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            ' PriceLevelRef takes a ListID like the other references and is
                            ' skipped when the source is empty.
                            Case "PriceLevelRef.ListID"
                                If Not qbSource = "" Then
                                    Try
                                        CustomerMod.PriceLevelRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If
                            Case "SalesRepRef.ListID"
                                If Not qbSource = "" Then
                                    Try
                                        ' The value is written to the debug log before SetValue,
                                        ' so the SalesRep ListID attempted for each customer can
                                        ' be traced even if SetValue then throws.
                                        WriteDebugLog("updating SalesRepRef.ListID field. value is: " & qbSource)
                                        CustomerMod.SalesRepRef.ListID.SetValue(qbSource)
                                    Catch ex As Exception
                                        WriteErrorLog(ex.ToString)
                                    End Try
                                End If


                        End Select
                    Next
                    ' QuickBooks Send Request
                    msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
                End If

            Else

                ' Customer doesn't exist - create it.

                msgSetRequest.ClearRequests()

                ' We are adding a customer using the build in addRq on the session mamanger.
                Dim CustomerAdd As QBFC13Lib.ICustomerAdd = msgSetRequest.AppendCustomerAddRq

                ' The add loop uses the same mapping table and the same per-field Try pattern as
                ' the modify loop. Its differences are a Name case and trimming of the target
                ' column.
                For Each custModRow As DataRow In dtCustFileds.Rows
                    Dim qbSource As String = getExpressionValue(custModRow("source"), custRow)
                    ' Trimmed here, so a target of " Phone " still matches its Case on the add
                    ' path.
                    Dim qbDest As String = custModRow("target").ToString.Trim


                    Select Case qbDest

                        ' Name exists only on the add path. It becomes the new customer's name,
                        ' which QuickBooks requires when adding a customer. For a later import to
                        ' find this customer through the name lookup above, the value should match
                        ' the row's name column.
                        Case "Name"

                            ' An empty source leaves Name unset, so the add request goes out
                            ' without a name, and HandleTransactionRespone deals with QuickBooks'
                            ' reply.
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Name.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try

                            End If

                        ' As in the modify path, FirstName is set even when the source is empty.
                        Case "FirstName"
                            Try
                                CustomerAdd.FirstName.SetValue(qbSource)
                            Catch ex As Exception
                                WriteErrorLog(ex.ToString)
                            End Try
                        ' The remaining personal and contact fields behave like their modify-path
                        ' counterparts: they are set only when non-empty, and failures are logged
                        ' per field.
                        Case "MiddleName"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.MiddleName.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "LastName"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.LastName.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "CompanyName"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.CompanyName.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Salutation"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Salutation.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Suffix"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Suffix.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Contact"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Contact.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "AltContact"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.AltContact.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Phone"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Phone.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Fax"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Fax.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "AltPhone"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.AltPhone.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Pager"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Pager.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Mobile"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Mobile.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Email"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Email.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ResaleNumber"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ResaleNumber.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "Notes"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.Notes.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        ' On a new customer, ParentRef places it under an existing customer
                        ' identified by ListID.
                        Case "ParentRef.ListID"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ParentRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If

                        Case "PreferredPaymentMethodRef.ListID"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.PreferredPaymentMethodRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ClassRef.ListID"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ClassRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "TermsRef.ListID"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.TermsRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        ' The delivery method values follow the same exact-text rules as the
                        ' modify path. Unknown text is dropped without logging.
                        Case "DeliveryMethod"
                            If Not qbSource = "" Then
                                Try
                                    Select Case qbSource
                                        Case "EMAIL"
                                            CustomerAdd.DeliveryMethod.SetValue(QBFC13Lib.ENDeliveryMethod.dmEmail)
                                        Case "FAX"
                                            CustomerAdd.DeliveryMethod.SetValue(QBFC13Lib.ENDeliveryMethod.dmFax)
                                        Case "PRINT"
                                            CustomerAdd.DeliveryMethod.SetValue(QBFC13Lib.ENDeliveryMethod.dmPrint)
                                    End Select
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        ' The same "EMAIL", "FAX" or "NONE" choices apply as in the modify path.
                        Case "PreferredDeliveryMethod"
                            If Not qbSource = "" Then
                                Try
                                    Select Case qbSource
                                        Case "EMAIL"
                                            CustomerAdd.PreferredDeliveryMethod.SetValue(QBFC13Lib.ENPreferredDeliveryMethod.pdmEmail)
                                        Case "FAX"
                                            CustomerAdd.PreferredDeliveryMethod.SetValue(QBFC13Lib.ENPreferredDeliveryMethod.pdmFax)
                                        Case "NONE"
                                            CustomerAdd.PreferredDeliveryMethod.SetValue(QBFC13Lib.ENPreferredDeliveryMethod.pdmNone)
                                    End Select
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "JobTypeRef.ListID"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.JobTypeRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        ' Uses the same "CustomerTypeRef" key spelling as the modify path.
                        Case "CustomerTypeRef"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.CustomerTypeRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        ' The billing address parts for a new customer are set only when the
                        ' source is non-empty. Unmapped parts are simply absent from the new
                        ' record.
                        Case "BillAddress.Addr1"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.Addr1.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.Addr2"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.Addr2.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.Addr3"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.Addr3.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.Addr4"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.Addr4.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.Country"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.Country.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.State"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.State.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.City"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.City.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.Note"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.Note.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "BillAddress.PostalCode"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.BillAddress.PostalCode.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        ' The shipping address parts mirror the billing ones.
                        Case "ShipAddress.Addr1"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.Addr1.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If

                        Case "ShipAddress.Addr2"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.Addr2.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ShipAddress.Addr3"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.Addr3.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ShipAddress.Addr4"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.Addr4.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ShipAddress.Country"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.Country.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ShipAddress.State"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.State.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ShipAddress.City"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.City.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ShipAddress.Note"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.Note.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "ShipAddress.PostalCode"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.ShipAddress.PostalCode.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If

                        ' The price level reference is set by ListID, as on the modify path.
                        Case "PriceLevelRef.ListID"
                            If Not qbSource = "" Then
                                Try
                                    CustomerAdd.PriceLevelRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If
                        Case "SalesRepRef.ListID"
                            If Not qbSource = "" Then
                                Try
                                    ' Logged before SetValue, as on the modify path.
                                    WriteDebugLog("updating SalesRepRef.ListID field. value is: " & qbSource)
                                    CustomerAdd.SalesRepRef.ListID.SetValue(qbSource)
                                Catch ex As Exception
                                    WriteErrorLog(ex.ToString)
                                End Try
                            End If


                    End Select

                Next

                ' QuickBooks Send Request
                msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)

            End If

            ' tranID stays empty for a modified customer. It carries the row's InternalID value
            ' only when a new customer was added, and it is passed to HandleTransactionRespone
            ' together with the record type "Customer".
            Dim tranID As String = ""
            If custAdded Then tranID = custRow(InternalID).ToString

            ' Called on both paths, including when the found customer failed the Nothing checks
            ' and no mod was sent. In that case msgSetResponse still holds the query response. The
            ' returned value becomes this function's result.
            custAdded = HandleTransactionRespone("Customer", tranID)
            ' Custom fields are updated after the main request regardless of its outcome. They are
            ' keyed by the lookup name saved in strCustID and use the same mapping table.
            UpdateCustomerCustomFields(custRow, dtCustFileds, strCustID)

            ' The shared allOk flag mirrors the return value, so it reflects the last processed
            ' row.
            allOk = custAdded


            Return allOk
        Catch ex As Exception
            ' allOk is cleared for this row. Because the Catch has no Return, the function runs to
            ' its end and returns Boolean's default, False.
            allOk = False
            ' The info log gets the customer name for context, while the error log gets only the
            ' full exception text.
            WriteInfoLog("Error updating customer details of: " & strActName & vbNewLine & ex.ToString)
            WriteErrorLog(ex.ToString)
        End Try
    End Function

#End Region



End Class
