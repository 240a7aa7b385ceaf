Imports System.IO
Imports System.Net

Namespace Utilities.FTP

    ''' <summary>
    ''' The archive's attachments on FTP: FTPclient with upload and delete. Pateka/Cel/Izvor are
    ''' "folder/file" under Host; server errors come out as WebException.
    ''' </summary>
    Public Class wFtpClient
        Inherits FTPclient

        Public Sub New(ByVal Host As String, ByVal User As String, ByVal Pass As String)
            MyBase.New(Host, User, Pass)
        End Sub

        ''' <summary>Datoteka sto ja nema na serverot (dodadena, a uste neprenesena) nema sto da se brise.</summary>
        Public Sub FtpDelete(ByVal Pateka As String)
            Try
                Baranje(Pateka, WebRequestMethods.Ftp.DeleteFile).GetResponse().Close()
            Catch ex As WebException When TypeOf ex.Response Is FtpWebResponse AndAlso
                CType(ex.Response, FtpWebResponse).StatusCode = FtpStatusCode.ActionNotTakenFileUnavailable
            End Try
        End Sub

        Public Function Upload(ByVal Lokalno As String, ByVal Cel As String) As Boolean
            Dim ftpBaranje As FtpWebRequest = Baranje(Cel, WebRequestMethods.Ftp.UploadFile)
            Using vlez As New FileStream(Lokalno, FileMode.Open, FileAccess.Read), izlez As Stream = ftpBaranje.GetRequestStream()
                vlez.CopyTo(izlez)
            End Using
            ftpBaranje.GetResponse().Close()
            Return True
        End Function
    End Class

End Namespace
