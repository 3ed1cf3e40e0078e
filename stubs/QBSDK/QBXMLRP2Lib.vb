' Stand-in for the accounting host's QBXMLRP2Lib (raw qbXML through RequestProcessor2), as
' 003_QBExporter calls it; the work is done by the shared core in CompanyFile.vb.
Namespace Global.QBXMLRP2Lib

    ''' <summary>
    ''' Imitates RequestProcessor2 by passing each call on to one QBSDK.Session core.
    ''' </summary>
    Public Enum QBFileMode
        qbFileOpenSingleUser = 0
        qbFileOpenMultiUser = 1
        qbFileOpenDoNotCare = 2
    End Enum

    Public Enum QBXMLRPUnattendedModePrefType
        umpOptional = 0
        umpRequired = 1
    End Enum

    Public Enum QBXMLRPPersonalDataPrefType
        pdpOptional = 0
        pdpRequired = 1
        pdpNotNeeded = 2
    End Enum

    ''' <summary>The access the application asks for; recorded in the company file at its first session.</summary>
    Public Class AuthPreferences
        Private ReadOnly prefs As QBSDK.AccessPrefs

        Friend Sub New(p As QBSDK.AccessPrefs)
            prefs = p
        End Sub

        Public Sub PutIsReadOnly(isReadOnly As Boolean)
            prefs.IsReadOnly = isReadOnly
        End Sub

        Public Sub PutUnattendedModePref(pref As QBXMLRPUnattendedModePrefType)
            prefs.UnattendedMode = pref.ToString.Substring(3)
        End Sub

        Public Sub PutPersonalDataPref(pref As QBXMLRPPersonalDataPrefType)
            prefs.PersonalData = pref.ToString.Substring(3)
        End Sub
    End Class

    Public Class RequestProcessor2
        Private ReadOnly core As New QBSDK.Session
        Private ReadOnly prefs As New AuthPreferences(core.Prefs)

        Public ReadOnly Property AuthPreferences As AuthPreferences
            Get
                Return prefs
            End Get
        End Property

        Public Sub OpenConnection(appID As String, appName As String)
            core.OpenConnection(appID, appName)
        End Sub

        Public Function BeginSession(qbFileName As String, reqFileMode As QBFileMode) As String
            Return core.BeginSession(qbFileName, CType(reqFileMode, QBSDK.OpenMode))
        End Function

        Public Function ProcessRequest(ticket As String, inputRequest As String) As String
            Return core.ProcessRequest(ticket, inputRequest)
        End Function

        ''' <summary>
        ''' The ticket is ignored here, whereas the real EndSession uses it to identify the session
        ''' to end.
        ''' </summary>
        Public Sub EndSession(ticket As String)
            core.EndSession()
        End Sub

        Public Sub CloseConnection()
            core.CloseConnection()
        End Sub
    End Class

End Namespace
