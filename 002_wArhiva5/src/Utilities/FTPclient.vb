Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Namespace Utilities.FTP

    ''' <summary>
    ''' FTP client on FtpWebRequest. Host is the server as in an ftp:// address without the prefix
    ''' ("host", "host:port", optionally followed by a folder); paths are relative to it. Without a
    ''' user the log-in is anonymous. Server errors come out as WebException.
    ''' </summary>
    Public Class FTPclient
        Private bHost As String
        Private bUser As String
        Private bPass As String

        Public Sub New(ByVal Host As String)
            bHost = Host
        End Sub
        Public Sub New(ByVal Host As String, ByVal User As String, ByVal Pass As String)
            bHost = Host
            bUser = User
            bPass = Pass
        End Sub

        Protected Function Baranje(ByVal Pateka As String, ByVal Metod As String) As FtpWebRequest
            Dim ftpBaranje As FtpWebRequest = CType(WebRequest.Create("ftp://" & bHost & "/" & Pateka), FtpWebRequest)
            If Not bUser Is Nothing Then ftpBaranje.Credentials = New NetworkCredential(bUser, bPass)
            ftpBaranje.Method = Metod
            ftpBaranje.UseBinary = True
            Return ftpBaranje
        End Function

        '------------- Lista na folderot (Unix "ls -l" ili MS-DOS format) -------------
        Public Function ListDirectoryDetail(ByVal Dir As String) As FTPdirectory
            Dim lista As New FTPdirectory
            Dim red As String
            Using odgovor As WebResponse = Baranje(Dir, WebRequestMethods.Ftp.ListDirectoryDetails).GetResponse(), _
                  citac As New StreamReader(odgovor.GetResponseStream())
                red = citac.ReadLine()
                Do While Not red Is Nothing
                    Dim m As Match = Regex.Match(red, "^(?<tip>[-dl])\S{9}\S*(\s+\S+){3}\s+\d+(\s+\S+){3}\s+(?<ime>.+)$|^\S+\s+\S+\s+(?<tip><DIR>|\d+)\s+(?<ime>.+)$")
                    If m.Success Then
                        lista.Add(New FTPfileInfo(m.Groups("ime").Value, m.Groups("tip").Value = "d" Or m.Groups("tip").Value = "<DIR>"))
                    End If
                    red = citac.ReadLine()
                Loop
            End Using
            Return lista
        End Function

        '------------- Prezemi fajl; postoecki lokalen fajl se prepisuva samo so Prepisi -------------
        Public Function Download(ByVal Izvor As String, ByVal Cel As String, ByVal Prepisi As Boolean) As Boolean
            If File.Exists(Cel) And Not Prepisi Then Return False
            Using odgovor As WebResponse = Baranje(Izvor, WebRequestMethods.Ftp.DownloadFile).GetResponse(), _
                  vlez As Stream = odgovor.GetResponseStream(), izlez As New FileStream(Cel, FileMode.Create)
                vlez.CopyTo(izlez)
            End Using
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The entries of one listed folder.
    ''' </summary>
    Public Class FTPdirectory
        Inherits List(Of FTPfileInfo)

        '------------- Samo fajlovite (bez folderi); ext "" = site, inaku so taa ekstenzija -------------
        Public Function GetFiles(ByVal ext As String) As FTPdirectory
            Dim fajlovi As New FTPdirectory
            For Each fajl As FTPfileInfo In Me
                If Not fajl.DaliFolder And (ext = "" OrElse fajl.Filename.ToLower.EndsWith("." & ext.TrimStart("."c).ToLower)) Then
                    fajlovi.Add(fajl)
                End If
            Next
            Return fajlovi
        End Function
    End Class

    Public Class FTPfileInfo
        Private bFilename As String
        Friend DaliFolder As Boolean

        Friend Sub New(ByVal Ime As String, ByVal Folder As Boolean)
            bFilename = Ime
            DaliFolder = Folder
        End Sub
        Public ReadOnly Property Filename() As String
            Get
                Return bFilename
            End Get
        End Property
    End Class

End Namespace
