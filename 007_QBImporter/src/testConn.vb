Public Class testConn
    Private booConnected As Boolean
    Private qbSessionManager As QBFC13Lib.QBSessionManager
    Private msgSetRequest As QBFC13Lib.IMsgSetRequest
    Private msgSetResponse As QBFC13Lib.IMsgSetResponse

    Dim cAppID As Object = ""

    Dim cAppName As Object = ""

    Public Function QBFCLatestVersion(ByVal SessionManager As QBFC13Lib.QBSessionManager) As String
        Dim varSupportedVersions As String()
        varSupportedVersions = SessionManager.QBXMLVersionsForSession

        ' loop vars
        Dim nVersions As Long
        Dim nTmpVersion As Double

        Dim nLatestVersion As Double = 0
        Dim strLatestVersion As String

        ' Val reads only the leading number, so text that does not start with a number counts as 0
        ' and is never chosen.
        For nVersions = LBound(varSupportedVersions) To UBound(varSupportedVersions)
            nTmpVersion = Val(varSupportedVersions(nVersions))
            ' A strict comparison keeps the first of equal versions. If no entry is above 0, the
            ' result stays Nothing.
            If nTmpVersion > nLatestVersion Then
                nLatestVersion = nTmpVersion
                strLatestVersion = varSupportedVersions(nVersions)
            End If
        Next nVersions

        Return strLatestVersion
    End Function

    ' Purpose: This function determines the highest supported QBFC version and then
    ' creates a MsgSetRequest based on this version. It is important to target the
    ' highest version supported by the qbFC API and the user's installation of Quickbooks.
    ' Otherwise, the latest versions of qbFC requests and fields are not available to the
    ' developer.
    Public Function GetLatestMsgSetRequest(ByVal SessionManager As QBFC13Lib.QBSessionManager) As QBFC13Lib.IMsgSetRequest
        ' store the latest version as a string in format #.#
        Dim strLatestVersion As String

        ' Val turns the chosen version into a number, such as "13.0" into 13, which is stored back
        ' as text. The comparisons below convert that text to a number again.
        strLatestVersion = Val(QBFCLatestVersion(SessionManager))

        ' check the latest version and use the constructor >=4.0 so we can
        ' use the full set of functionality in version 4.0 or updated.
        If strLatestVersion >= 12 Then
            Return SessionManager.CreateMsgSetRequest("US", 12, 0)
        ElseIf strLatestVersion >= 11 Then
            Return SessionManager.CreateMsgSetRequest("US", 11, 0)
        ElseIf strLatestVersion >= 6 Then
            Return SessionManager.CreateMsgSetRequest("US", 6, 0)
        ElseIf strLatestVersion >= 5 Then
            Return SessionManager.CreateMsgSetRequest("US", 5, 0)
        ElseIf strLatestVersion >= 4 Then
            Return SessionManager.CreateMsgSetRequest("US", 4, 0)
        ElseIf strLatestVersion >= 3 Then
            Return SessionManager.CreateMsgSetRequest("US", 3, 0)
        ElseIf strLatestVersion >= 2 Then
            Return SessionManager.CreateMsgSetRequest("US", 2, 0)
        ElseIf strLatestVersion = 1.1 Then
            Return SessionManager.CreateMsgSetRequest("US", 1, 1)
        Else
            Return SessionManager.CreateMsgSetRequest("US", 1, 0)
        End If

    End Function
    Public Function Connect() As Boolean
        ' Create the session manager object
        On Error GoTo err

        cAppName = "Zendanor_QB_Importer"

        qbSessionManager = New QBFC13Lib.QBSessionManager

        Dim enConnectionType As QBFC13Lib.ENConnectionType = QBFC13Lib.ENConnectionType.ctLocalQBD

        'Open a connection and start a session with QuickBooks
        qbSessionManager.OpenConnection2(cAppID, cAppName, enConnectionType)
        ' use the native company file
        qbSessionManager.BeginSession("C:\Users\Public\Documents\Intuit\QuickBooks\Sample Company Files\QuickBooks 2013\sample_wholesale-distribution business.QBW", QBFC13Lib.ENOpenMode.omDontCare)

        booConnected = True

        'Create the message set request object to hold our request
        msgSetRequest = GetLatestMsgSetRequest(qbSessionManager)
        Return True

err:
        ' Any failure in Connect jumps here. Two codes get their own message, and any other shows
        ' the code in decimal and hex with its description.
        If Err.Number = &H80040416 Then
            Throw New Exception("You must have QuickBooks running to run this program.")
        ElseIf Err.Number = &H80040422 Then
            Throw New Exception("The company file is open in single user mode and there is already another application accessing it.  You need to have the other application end its session with the company file before this program can be run successfully.")
        Else
            Throw New Exception("HRESULT = " & Err.Number & " (" & Hex(Err.Number) & ") " & vbCrLf & vbCrLf & Err.Description)
        End If
    End Function
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            ' Connect never returns False, because it throws instead, and those messages are shown
            ' by the Catch.
            If Connect() = True Then
                '            Warning!!! If you recreate the request set after
                '            you perform a request, the generateXML will fail!
                'Set Attributes for the request
                msgSetRequest.ClearRequests()
                msgSetRequest.Attributes.OnError = QBFC13Lib.ENRqOnError.roeContinue

                'Now add the host query to the request set msgSetRequest
                Dim hostRq As QBFC13Lib.IHostQuery
                hostRq = msgSetRequest.AppendHostQueryRq()


                'Perform the request and receive a response
                msgSetResponse = qbSessionManager.DoRequests(msgSetRequest)

                ' Success is judged by finding "status ok" anywhere in the lowercased response
                ' XML.
                If msgSetResponse.ToXMLString.ToLower.IndexOf("status ok") > -1 Then
                    MsgBox("connection is ok!")
                Else
                    MsgBox("not good..")
                    MsgBox(msgSetResponse.ToXMLString)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Each click opens its own connection; its session and the connection end here.
            If booConnected Then qbSessionManager.EndSession() : booConnected = False
            If qbSessionManager IsNot Nothing Then qbSessionManager.CloseConnection()
        End Try
    End Sub
End Class
