' Creates or updates one customer record in the accounting host from an account XML document
' through the QBFC13 session. The form's shared msgSetRequest, msgSetResponse, qbSessionManager
' and allOk carry state between the calls. First a name query is sent and its reply is inspected.
' A modify or add request is then built in the same cleared request set and sent.
' HandleTransactionRespone then judges whatever reply msgSetResponse holds last.
Imports System.Xml

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Class Level Variables"
#End Region

    ''' <summary>
    ''' Looks up a customer by the Prop_Name text. If one is found, it updates the address, contact,
    ''' notes and resale number. Otherwise it adds a new customer with the same fields plus the
    ''' name. A rejected request or any uncaught failure clears allOk and is logged.
    ''' </summary>
    Private Sub AddUpdateCustomer(ByVal tmpXml As XmlDocument)
        Dim lCustomerQuery As QBFC13Lib.ICustomerQuery
        Dim lResponseList As QBFC13Lib.IResponseList
        Dim lResponse As QBFC13Lib.IResponse
        ' Stays Nothing unless the query reply carries a customer list, and that Nothing is what
        ' sends the method to the add branch below.
        Dim lCustomerRetList As QBFC13Lib.ICustomerRetList
        Try
            ' msgSetRequest is a form-wide set, so earlier requests are cleared first; otherwise
            ' DoRequests would resend them along with this query.
            msgSetRequest.ClearRequests()
            lCustomerQuery = msgSetRequest.AppendCustomerQueryRq()
            ' FromName and ToName get the same text, narrowing the range to that one name, e.g.
            ' "Acme" to "Acme". A missing Prop_Name makes the indexer return Nothing, and
            ' InnerText then throws into the outer Catch.
            lCustomerQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameRangeFilter.FromName.SetValue(tmpXml.SelectNodes("//Account/Prop_Name")(0).InnerText)
            lCustomerQuery.ORCustomerListQuery.CustomerListFilter.ORNameFilter.NameRangeFilter.ToName.SetValue(tmpXml.SelectNodes("//Account/Prop_Name")(0).InnerText)

            ' The reply is kept in the shared msgSetResponse, where HandleTransactionRespone reads
            ' it if no later request replaces it.
            msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
            lResponseList = msgSetResponse.ResponseList

            ' Only one request was appended, so index 0 is the query's reply.
            lResponse = lResponseList.GetAt(0)
            Dim responseType As QBFC13Lib.ENResponseType = lResponse.Type.GetValue()
            ' A reply without Detail leaves lCustomerRetList Nothing, which leads to adding a new
            ' customer.
            If Not lResponse.Detail Is Nothing Then
                Dim objectType As QBFC13Lib.ENObjectType = lResponse.Detail.Type.GetValue()
                ' Both the response type and the detail object type must match before the detail
                ' is treated as a customer list.
                If responseType = QBFC13Lib.ENResponseType.rtCustomerQueryRs And objectType = QBFC13Lib.ENObjectType.otCustomerRetList Then
                    lCustomerRetList = lResponse.Detail
                Else
                End If
            End If

            If Not lCustomerRetList Is Nothing Then

                ' Only the first returned customer is modified.
                Dim customerRet As QBFC13Lib.ICustomerRet = lCustomerRetList.GetAt(0)

                ' If this test fails, no modify request is sent, and msgSetResponse still holds
                ' the query reply for HandleTransactionRespone to judge.
                If customerRet IsNot Nothing And customerRet.FullName IsNot Nothing And customerRet.ListID IsNot Nothing Then
                    msgSetRequest.ClearRequests()
                    Dim lCustomerMod As QBFC13Lib.ICustomerMod = msgSetRequest.AppendCustomerModRq()
                    ' ListID picks the record, and EditSequence must match the host's current
                    ' version of it or the modification is rejected.
                    lCustomerMod.ListID.SetValue(customerRet.ListID.GetValue())
                    lCustomerMod.EditSequence.SetValue(customerRet.EditSequence.GetValue())
                    ' Each field sits in its own Try, so a missing element (Nothing from the
                    ' indexer, then a throw on InnerText) drops only that field. The request still
                    ' goes out with the rest, and fields never set are left out of it.
                    Try
                        lCustomerMod.BillAddress.Addr1.SetValue(tmpXml.SelectNodes("//Account/Prop_Street")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.BillAddress.City.SetValue(tmpXml.SelectNodes("//Account/Prop_City")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.ShipAddress.Addr1.SetValue(tmpXml.SelectNodes("//Account/Prop_Street")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.ShipAddress.City.SetValue(tmpXml.SelectNodes("//Account/Prop_City")(0).InnerText)
                    Catch ex As Exception

                    End Try

                    Try
                        lCustomerMod.Email.SetValue(tmpXml.SelectNodes("//Account/Prop_Email")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.Fax.SetValue(tmpXml.SelectNodes("//Account/Prop_Fax")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.Phone.SetValue(tmpXml.SelectNodes("//Account/Prop_Phone")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.Mobile.SetValue(tmpXml.SelectNodes("//Account/Prop_Cellular")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.Notes.SetValue(tmpXml.SelectNodes("//Account/Prop_Comments")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.ResaleNumber.SetValue(tmpXml.SelectNodes("//Account/Prop_GovIssuedID")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    ' Billing and shipping country share one element and one Try, so both are set
                    ' or neither is; the postal code and state blocks below work the same way.
                    Try
                        lCustomerMod.BillAddress.Country.SetValue(tmpXml.SelectNodes("//Account/Prop_Country")(0).InnerText)
                        lCustomerMod.ShipAddress.Country.SetValue(tmpXml.SelectNodes("//Account/Prop_Country")(0).InnerText)
                    Catch ex As Exception

                    End Try

                    Try
                        lCustomerMod.BillAddress.PostalCode.SetValue(tmpXml.SelectNodes("//Account/Prop_ZipCode")(0).InnerText)
                        lCustomerMod.ShipAddress.PostalCode.SetValue(tmpXml.SelectNodes("//Account/Prop_ZipCode")(0).InnerText)
                    Catch ex As Exception

                    End Try
                    Try
                        lCustomerMod.BillAddress.State.SetValue(tmpXml.SelectNodes("//Account/Prop_State")(0).InnerText)
                        lCustomerMod.ShipAddress.State.SetValue(tmpXml.SelectNodes("//Account/Prop_State")(0).InnerText)
                    Catch ex As Exception

                    End Try


                    ' Sends only the modify request, because the set was cleared at the start of
                    ' this branch.
                    msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
                End If
            Else
                ' Clears the query request so that only the add request is sent.
                msgSetRequest.ClearRequests()
                Dim lCustomerAdd As QBFC13Lib.ICustomerAdd = msgSetRequest.AppendCustomerAddRq()
                Try
                    ' Prop_Name must already exist here, because the query above read it without
                    ' throwing, so the new customer always gets the name that was searched.
                    lCustomerAdd.Name.SetValue(tmpXml.SelectNodes("//Account/Prop_Name")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.BillAddress.Addr1.SetValue(tmpXml.SelectNodes("//Account/Prop_Street")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.BillAddress.City.SetValue(tmpXml.SelectNodes("//Account/Prop_City")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.ShipAddress.Addr1.SetValue(tmpXml.SelectNodes("//Account/Prop_Street")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.ShipAddress.City.SetValue(tmpXml.SelectNodes("//Account/Prop_City")(0).InnerText)
                Catch ex As Exception

                End Try

                Try
                    lCustomerAdd.Email.SetValue(tmpXml.SelectNodes("//Account/Prop_Email")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.Fax.SetValue(tmpXml.SelectNodes("//Account/Prop_Fax")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.Phone.SetValue(tmpXml.SelectNodes("//Account/Prop_Phone")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.Mobile.SetValue(tmpXml.SelectNodes("//Account/Prop_Cellular")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.Notes.SetValue(tmpXml.SelectNodes("//Account/Prop_Comments")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.BillAddress.Country.SetValue(tmpXml.SelectNodes("//Account/Prop_Country")(0).InnerText)
                    lCustomerAdd.ShipAddress.Country.SetValue(tmpXml.SelectNodes("//Account/Prop_Country")(0).InnerText)
                Catch ex As Exception

                End Try

                Try
                    lCustomerAdd.BillAddress.PostalCode.SetValue(tmpXml.SelectNodes("//Account/Prop_ZipCode")(0).InnerText)
                    lCustomerAdd.ShipAddress.PostalCode.SetValue(tmpXml.SelectNodes("//Account/Prop_ZipCode")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    lCustomerAdd.BillAddress.State.SetValue(tmpXml.SelectNodes("//Account/Prop_State")(0).InnerText)
                    lCustomerAdd.ShipAddress.State.SetValue(tmpXml.SelectNodes("//Account/Prop_State")(0).InnerText)
                Catch ex As Exception

                End Try
                Try
                    ' The resale number comes from Prop_GovIssuedID, the same element the modify
                    ' branch uses.
                    lCustomerAdd.ResaleNumber.SetValue(tmpXml.SelectNodes("//Account/Prop_GovIssuedID")(0).InnerText)
                Catch ex As Exception

                End Try
                ' This reply replaces the query reply in msgSetResponse, so the result check below
                ' judges the add rather than the lookup.
                msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)
            End If
            ' A modification or add the host rejects fails the account, like any error below.
            If Not HandleTransactionRespone("Customer") Then allOk = False
        Catch ex As Exception
            ' Any exception not caught by the per-field blocks, including one from the query or
            ' DoRequests, marks the account as failed.
            allOk = False
            ' The name may be the missing element that failed above, so it is read without throwing here.
            WriteInfoLog("Error updating customer details of: " & tmpXml.SelectSingleNode("//Account/Prop_Name")?.InnerText & vbCrLf & ex.ToString)
            ' The full exception text goes to the error log as well as the info log entry above.
            WriteErrorLog(ex.ToString)
        End Try
    End Sub

End Class
