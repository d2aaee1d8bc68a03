' Stand-in for edtFTPnet (EnterpriseDT.Net.Ftp), which no package registry here serves: only the
' members that Form1 uses. The FTP work is done by the framework's FtpWebRequest.
Imports System.IO
Imports System.Net

Namespace EnterpriseDT.Net.Ftp

    Public Enum FTPConnectMode
        PASV
    End Enum

    Public Enum FTPTransferType
        BINARY
    End Enum

    Public Class BytesTransferredEventArgs
        Inherits EventArgs
    End Class

    Public Class FTPFileTransferEventArgs
        Inherits EventArgs

        Public ReadOnly Property Succeeded As Boolean

        Public Sub New(ByVal succeeded As Boolean)
            Me.Succeeded = succeeded
        End Sub
    End Class

    Public Class FTPConnection
        Private connected As Boolean

        Public Property ConnectMode As FTPConnectMode
        Public Property TransferType As FTPTransferType
        Public Property ServerAddress As String
        Public Property ServerPort As Integer = 21
        Public Property UserName As String
        Public Property Password As String

        Public Event BytesTransferred(ByVal sender As Object, ByVal e As BytesTransferredEventArgs)
        Public Event Uploaded(ByVal sender As Object, ByVal e As FTPFileTransferEventArgs)
        Public Event Downloaded(ByVal sender As Object, ByVal e As FTPFileTransferEventArgs)

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return connected
            End Get
        End Property

        ''' <summary>
        ''' Logs in with a PWD command; throws when the server cannot be reached or refuses the login.
        ''' </summary>
        Public Sub Connect()
            Request("/", WebRequestMethods.Ftp.PrintWorkingDirectory).GetResponse().Close()
            connected = True
        End Sub

        Public Sub Close()
            ' Only clears the flag, since no connection stays open here; edtFTPnet's Close ends
            ' the session with the server.
            connected = False
        End Sub

        ''' <summary>
        ''' Sends localPath to remoteFile, whose folders may be separated by "\". Uploaded tells
        ''' whether the transfer succeeded; a failed transfer is then thrown.
        ''' </summary>
        Public Sub UploadFile(ByVal localPath As String, ByVal remoteFile As String)
            ' Each call builds a fresh FtpWebRequest with KeepAlive off, so every transfer opens
            ' its own control connection and logs in again, unlike edtFTPnet, where one logged-in
            ' session lasts from Connect to Close.
            If Not connected Then Throw New InvalidOperationException("FTP not connected")
            Try
                Dim req As FtpWebRequest = Request(remoteFile, WebRequestMethods.Ftp.UploadFile)
                Using source As FileStream = File.OpenRead(localPath), target As Stream = req.GetRequestStream()
                    Dim buffer(65535) As Byte
                    Dim count As Integer = source.Read(buffer, 0, buffer.Length)
                    Do While count > 0
                        target.Write(buffer, 0, count)
                        RaiseEvent BytesTransferred(Me, New BytesTransferredEventArgs())
                        count = source.Read(buffer, 0, buffer.Length)
                    Loop
                End Using
                req.GetResponse().Close()
            Catch
                RaiseEvent Uploaded(Me, New FTPFileTransferEventArgs(False))
                Throw
            End Try
            RaiseEvent Uploaded(Me, New FTPFileTransferEventArgs(True))
        End Sub

        Private Function Request(ByVal path As String, ByVal method As String) As FtpWebRequest
            Dim req As FtpWebRequest = CType(WebRequest.Create("ftp://" & ServerAddress & ":" & ServerPort & path.Replace("\", "/")), FtpWebRequest)
            req.Method = method
            req.Credentials = New NetworkCredential(UserName, Password)
            req.UsePassive = ConnectMode = FTPConnectMode.PASV
            req.UseBinary = TransferType = FTPTransferType.BINARY
            req.KeepAlive = False
            Return req
        End Function
    End Class

End Namespace
