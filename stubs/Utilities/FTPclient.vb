' Stand-in for the FTP part of the Utilities library that the program was built against, which
' is not to be had. A small client on System.Net.FtpWebRequest: each call is one request to
' ftp://hostname/path, where hostname may carry ":port".
Imports System.IO
Imports System.Net

Namespace Utilities.FTP

    Public Class FTPclient
        Private ReadOnly m_Hostname As String
        Private ReadOnly m_Credentials As NetworkCredential

        Public Property UsePassive As Boolean = True

        Public Sub New(hostname As String, username As String, password As String)
            m_Hostname = hostname
            m_Credentials = New NetworkCredential(username, password)
        End Sub

        Private Function CreateRequest(path As String, method As String) As FtpWebRequest
            Dim request As FtpWebRequest = CType(WebRequest.Create("ftp://" & m_Hostname & "/" & path.TrimStart("/"c)), FtpWebRequest)
            request.Method = method
            request.Credentials = m_Credentials
            request.UsePassive = UsePassive
            Return request
        End Function

        Private Function Run(request As FtpWebRequest) As String
            Using response As WebResponse = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
                Return reader.ReadToEnd()
            End Using
        End Function

        ''' <summary>
        ''' Makes the folder. A folder that is already there gives False; an unreachable server or
        ''' a refused login throws.
        ''' </summary>
        Public Function FtpCreateDirectory(path As String) As Boolean
            Try
                Run(CreateRequest(path, WebRequestMethods.Ftp.MakeDirectory))
                Return True
            Catch ex As WebException
                Dim response As FtpWebResponse = TryCast(ex.Response, FtpWebResponse)
                If response IsNot Nothing AndAlso response.StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable Then Return False
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Looks the file's name up in the listing of its folder.
        ''' </summary>
        Public Function FtpFileExists(path As String) As Boolean
            Dim slash As Integer = path.LastIndexOf("/"c)
            Dim fileName As String = path.Substring(slash + 1)
            Dim listing As String = Run(CreateRequest(path.Substring(0, slash + 1), WebRequestMethods.Ftp.ListDirectory))
            For Each line As String In listing.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                If line.Substring(line.LastIndexOf("/"c) + 1) = fileName Then Return True
            Next
            Return False
        End Function

        Public Function FtpDelete(path As String) As Boolean
            Run(CreateRequest(path, WebRequestMethods.Ftp.DeleteFile))
            Return True
        End Function

        Public Function Upload(localFile As String, remotePath As String) As Boolean
            Dim request As FtpWebRequest = CreateRequest(remotePath, WebRequestMethods.Ftp.UploadFile)
            request.UseBinary = True
            Using source As FileStream = File.OpenRead(localFile), target As Stream = request.GetRequestStream()
                source.CopyTo(target)
            End Using
            Run(request)
            Return True
        End Function
    End Class

End Namespace
