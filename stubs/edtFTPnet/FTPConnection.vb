' Stand-in for the edtFTPnet library (EnterpriseDT.Net.Ftp, not served by any package registry
' here): an FTP client with only the members this repo calls. The framework's FtpWebRequest does
' the transfers; ServerAddress may carry a port as "host:port".

Namespace EnterpriseDT.Net.Ftp

    Public Enum FTPTransferType
        ASCII
        BINARY
    End Enum

    Public Class FTPReply
        Public Sub New(ByVal code As Integer, ByVal text As String)
            ReplyCode = code
            ReplyText = text
        End Sub
        Public ReadOnly Property ReplyCode As Integer
        Public ReadOnly Property ReplyText As String
    End Class

    Public Class FTPException
        Inherits Exception
        Public Sub New(ByVal message As String, ByVal code As Integer, ByVal inner As Exception)
            MyBase.New(message, inner)
            ReplyCode = code
        End Sub
        Public ReadOnly Property ReplyCode As Integer
    End Class

    Public Class FTPConnection
        Private folder As String = ""

        Public Property ServerAddress As String
        Public Property UserName As String
        Public Property Password As String
        Public Property TransferType As FTPTransferType = FTPTransferType.BINARY
        ''' <summary>Milliseconds; 0 keeps the framework's default.</summary>
        Public Property Timeout As Integer
        Public Property LastValidReply As FTPReply

        ''' <summary>Logs in and reads the working directory, so wrong credentials fail here.</summary>
        Public Sub Connect()
            Run(WebRequestMethods.Ftp.PrintWorkingDirectory, "", Nothing, Nothing)
        End Sub

        ''' <summary>Ends the session. Each call here is its own request with KeepAlive off, so no connection is left to close.</summary>
        Public Sub Close()
        End Sub

        ''' <summary>A folder starting with "/" replaces the current one, any other is entered below it.</summary>
        Public Sub ChangeWorkingDirectory(ByVal dir As String)
            If dir Is Nothing OrElse dir = "" Then Return
            Dim target As String = If(dir.StartsWith("/"), dir.Trim("/"c), (folder & "/" & dir).Trim("/"c))
            Dim previous As String = folder
            folder = target
            Try
                Run(WebRequestMethods.Ftp.ListDirectory, "", Nothing, Nothing)
            Catch
                folder = previous
                Throw
            End Try
        End Sub

        Public Sub UploadFile(ByVal localPath As String, ByVal remoteFile As String)
            Run(WebRequestMethods.Ftp.UploadFile, remoteFile, File.ReadAllBytes(localPath), Nothing)
        End Sub

        Public Function DownloadByteArray(ByVal remoteFile As String) As Byte()
            Dim data As New MemoryStream()
            Run(WebRequestMethods.Ftp.DownloadFile, remoteFile, Nothing, data)
            Return data.ToArray()
        End Function

        Public Sub DeleteFile(ByVal remoteFile As String)
            Run(WebRequestMethods.Ftp.DeleteFile, remoteFile, Nothing, Nothing)
        End Sub

        Private Sub Run(ByVal method As String, ByVal remoteFile As String, ByVal upload As Byte(), ByVal download As Stream)
            Dim uri As String = "ftp://" & ServerAddress & "/" & If(folder = "", "", folder & "/") & remoteFile
            Dim request As FtpWebRequest = CType(WebRequest.Create(uri), FtpWebRequest)
            request.Method = method
            request.Credentials = New NetworkCredential(UserName, Password)
            request.UseBinary = (TransferType = FTPTransferType.BINARY)
            request.KeepAlive = False
            If Timeout > 0 Then request.Timeout = Timeout
            Try
                If upload IsNot Nothing Then
                    request.ContentLength = upload.Length
                    Using s As Stream = request.GetRequestStream()
                        s.Write(upload, 0, upload.Length)
                    End Using
                End If
                Using response As FtpWebResponse = CType(request.GetResponse(), FtpWebResponse)
                    If download IsNot Nothing Then
                        Using s As Stream = response.GetResponseStream()
                            s.CopyTo(download)
                        End Using
                    End If
                    LastValidReply = New FTPReply(CInt(response.StatusCode), response.StatusDescription)
                End Using
            Catch ex As WebException
                Dim failed As FtpWebResponse = TryCast(ex.Response, FtpWebResponse)
                If failed Is Nothing Then Throw
                Throw New FTPException(failed.StatusDescription, CInt(failed.StatusCode), ex)
            End Try
        End Sub
    End Class

End Namespace
