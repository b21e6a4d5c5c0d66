Imports System.IO
Imports System.Net

''' <summary>
''' Downloads and uploads the supplier files by FTP. The setting MONITOROC_FTPHOST (host or
''' host:port), when set, replaces the host of the URLs it is given.
''' </summary>
Public Class DescargaFTP

    Private Function FtpRequest(strUrl As String, strUser As String, strPassword As String, strMethod As String) As FtpWebRequest
        Dim ubUrl As New UriBuilder(strUrl)
        Dim strHost As String = Environment.GetEnvironmentVariable("MONITOROC_FTPHOST")
        If Not String.IsNullOrEmpty(strHost) Then
            Dim arrHost() As String = strHost.Split(":"c)
            ubUrl.Host = arrHost(0)
            ubUrl.Port = If(arrHost.Length > 1, CInt(arrHost(1)), 21)
        End If
        Dim ftpReq As FtpWebRequest = CType(WebRequest.Create(ubUrl.Uri), FtpWebRequest)
        ftpReq.Method = strMethod
        ftpReq.Credentials = New NetworkCredential(strUser, strPassword)
        Return ftpReq
    End Function

    ''' <summary>
    ''' Saves the URL's file into the folder under its own name. A file that can't be had leaves
    ''' nothing behind, and the caller looks for the file.
    ''' </summary>
    Public Sub DownloadFile(strUrl As String, strUser As String, strPassword As String, strFolder As String)
        Dim strFile As String = strFolder & "\" & Path.GetFileName(New Uri(strUrl).LocalPath)
        Try
            Using ftpResp As WebResponse = FtpRequest(strUrl, strUser, strPassword, WebRequestMethods.Ftp.DownloadFile).GetResponse(),
                  ftpStream As Stream = ftpResp.GetResponseStream(), fsFile As FileStream = File.Create(strFile)
                ftpStream.CopyTo(fsFile)
            End Using
        Catch ex As WebException
            If File.Exists(strFile) Then File.Delete(strFile)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the file at the URL; True when the server took it.
    ''' </summary>
    Public Function UploadFile(strFile As String, strUser As String, strPassword As String, strUrl As String) As Boolean
        Try
            Dim ftpReq As FtpWebRequest = FtpRequest(strUrl, strUser, strPassword, WebRequestMethods.Ftp.UploadFile)
            Using ftpStream As Stream = ftpReq.GetRequestStream(), fsFile As FileStream = File.OpenRead(strFile)
                fsFile.CopyTo(ftpStream)
            End Using
            Using ftpResp As FtpWebResponse = CType(ftpReq.GetResponse(), FtpWebResponse)
                Return ftpResp.StatusCode = FtpStatusCode.ClosingData
            End Using
        Catch ex As WebException
            Return False
        End Try
    End Function

End Class
