Imports System.Data
Imports System.Data.SqlClient
Imports wArhiva5.Utilities.FTP

Public Class ObrNovaVerzija
    Inherits ObrOpst

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Created in PrevzemiFajlovi and reused there for every download.
    ''' </summary>
    Private wFtp As FTPclient
    Public bMesec As String
    Public bGodina As String
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()


    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", Me.TocnaVisina(), TekProm.fontTekNum, 9, 1100)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)


        DefContainer()


    End Sub
    Protected Overrides Sub DrugoLoad()
        ' TekstPoraki is moved down and serves as the running log of downloads, copies and errors.
        TekstPoraki.Top += 330
        TekstPoraki.Font = New Font(TekProm.fontTekNum, 10)

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function
    ''' <summary>
    ''' Runs three stages in order: download the server files into TempFolder, unpack a zip there,
    ''' then copy everything into the startup folder. Each stage returns False on failure, which
    ''' skips the later stages. Greska becomes True only after a full success, so any failure leads
    ''' to the ProveriLozinkaPriGreska prompt.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim Greska As Boolean = False

        Dim wsp As Boolean = PrevzemiFajlovi()

        If wsp Then
            If NajdiZIPOtpakuvaj() Then
                If CopyOdTemp() Then
                    TekstPoraki.AppendText("Uspesno Zavrsena Postapkata.")
                    TekstPoraki.BackColor = Color.LightGreen
                    Greska = True
                    ' DoEvents lets the green success text paint before Restart relaunches the
                    ' application with the copied files.
                    Application.DoEvents()
                    Application.Restart()
                End If
            End If
        End If

        If Not Greska Then
            wsp = ProveriLozinkaPriGreska()
        End If
    End Sub
    ''' <summary>
    ''' Uses the Windows Shell COM object to copy the items of the zip, opened as a shell namespace,
    ''' into TempFolder. A missing file gives False. When the temp folder namespace is Nothing,
    ''' nothing is copied but True is still returned.
    ''' </summary>
    Private Function UnzipFile(ByVal wFile As String) As Boolean
        If Not IO.File.Exists(wFile) Then
            Return False
        End If

        Dim ShellApp As Shell32.IShellDispatch2 = CType(CreateObject("Shell.Application"), Shell32.IShellDispatch2)
        Dim fldr As Shell32.Folder

        fldr = ShellApp.NameSpace(TempFolder())

        If Not fldr Is Nothing Then
            fldr.CopyHere(ShellApp.NameSpace(wFile).Items)
        End If

        Return True

    End Function
    ''' <summary>
    ''' Only the first file whose trimmed, lower-cased name ends in ".zip" is unpacked, and its
    ''' result is returned. With no zip present it returns True, so copying still runs. The zip
    ''' itself stays in TempFolder and is copied along with the rest.
    ''' </summary>
    Private Function NajdiZIPOtpakuvaj() As Boolean
        Dim wfile As String
        For Each wfile In My.Computer.FileSystem.GetFiles(TempFolder())
            If wfile.Trim.ToLower.EndsWith(".zip") Then
                Return UnzipFile(wfile)
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Compares the trimmed entry with the current year followed by the month and day, each passed
    ''' through TekProm.SrediSifra with width 2. A match returns True; any other entry, including an
    ''' empty one, prompts again.
    ''' </summary>
    Private Function ProveriLozinkaPriGreska() As Boolean
        Dim broj As String = InputBox(resTek.GetString("greska_pri_nova_verzija"), "GRESKA!!!").Trim
        Dim wsp As Boolean
        If broj = Now.Year.ToString & TekProm.SrediSifra(Now.Month.ToString, 2) & TekProm.SrediSifra(Now.Day.ToString, 2) Then
            wsp = True
        Else
            ProveriLozinkaPriGreska()
        End If
        Return wsp
    End Function

    ''' <summary>
    ''' Copies each top-level file in TempFolder into the startup folder and stops at the first
    ''' failure. Files inside subfolders created by unpacking are not copied.
    ''' </summary>
    Private Function CopyOdTemp() As Boolean
        Dim wfile As String
        For Each wfile In My.Computer.FileSystem.GetFiles(TempFolder())
            ' CopyFile go zema imeto po posledniot "\"; GetFiles pod Mono vrakja pateki so "/".
            If Not CopyFile(Application.StartupPath, wfile.Replace("/"c, "\"c)) Then
                Return False
            End If
        Next
        Return True
    End Function
    Private Function PrevzemiFajlovi() As Boolean
        With My.Computer.FileSystem
            ' Deleting and recreating TempFolder keeps files from an earlier run out of this
            ' download and copy.
            If .DirectoryExists(TempFolder) Then
                .DeleteDirectory(TempFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            .CreateDirectory(TempFolder)
        End With

        Dim useri As String
        Dim pass As String
        Dim server As String
        Dim Lista As FTPdirectory
        Dim Fajlovi As FTPdirectory

        Try

            ' Expects user:pass@server. For "u:p@host", ':' is at 1 and '@' is at 3, giving user
            ' "u", pass Substring(2, 1) = "p" and server "host". Without both separators, the
            ' whole string goes to the one-argument constructor.
            If Zemi.VerServer.Contains(":") And Zemi.VerServer.Contains("@") Then
                useri = Zemi.VerServer.Substring(0, Zemi.VerServer.IndexOf(":"c))
                pass = Zemi.VerServer.Substring(Zemi.VerServer.IndexOf(":"c) + 1, Zemi.VerServer.IndexOf("@"c) - Zemi.VerServer.IndexOf(":"c) - 1)
                server = Zemi.VerServer.Substring(Zemi.VerServer.IndexOf("@"c) + 1)
                wFtp = New FTPclient(server, useri, pass)
            Else
                wFtp = New FTPclient(Zemi.VerServer)
            End If
            Lista = wFtp.ListDirectoryDetail("")
            Fajlovi = Lista.GetFiles("")

        Catch ex As Exception
            TekstPoraki.AppendText(ex.Message & vbCrLf)
            Return False
        End Try

        Dim ftpFile As FTPfileInfo

        ' The first file that fails to download stops the loop, and the remaining files are not
        ' fetched.
        For Each ftpFile In Fajlovi
            Try

                ' Lokalno samo imeto na fajlot, za da ostane vo TempFolder.
                wFtp.Download(ftpFile.Filename, TempFolder() & ftpFile.Filename.Substring(ftpFile.Filename.LastIndexOfAny("/\".ToCharArray) + 1), True)
                TekstPoraki.AppendText(ftpFile.Filename & vbCrLf)
            Catch ex As Exception

                TekstPoraki.BackColor = Color.Red
                TekstPoraki.AppendText(ftpFile.Filename & ">>>>>>> ERROR!!" & vbCrLf)
                TekstPoraki.AppendText(ex.Message & vbCrLf)
                Return False

            End Try
        Next

        Return True
    End Function
    ''' <summary>
    ''' The target path is wPateka plus wFile from its last backslash, which is included. For
    ''' example, "C:\app" and "C:\app\tmp\a.dll" give "C:\app\a.dll". If the error text contains
    ''' "access", the existing target is renamed aside and the copy is tried once more. Any other
    ''' error, or a failed retry, is logged in red and returns False.
    ''' </summary>
    Private Function CopyFile(ByVal wPateka As String, ByVal wFile As String) As Boolean
        Try
            My.Computer.FileSystem.CopyFile(wFile, wPateka & wFile.Substring(wFile.LastIndexOf("\"c)), True)
            TekstPoraki.AppendText("COPY TO : " & wPateka & wFile.Substring(wFile.LastIndexOf("\"c)) & vbCrLf)
        Catch ex As Exception
            Dim DaliFajl As Boolean = True

            If ex.Message.Contains("access") Then
                Try
                    If RenameFile(wPateka, wFile.Substring(wFile.LastIndexOf("\"c) + 1)) Then
                        My.Computer.FileSystem.CopyFile(wFile, wPateka & wFile.Substring(wFile.LastIndexOf("\"c)), True)
                        TekstPoraki.AppendText("COPY TO : " & wPateka & wFile.Substring(wFile.LastIndexOf("\"c)) & vbCrLf)
                    Else
                        DaliFajl = False
                    End If

                Catch exx As Exception
                    DaliFajl = False
                End Try
            Else
                DaliFajl = False
            End If

            If Not DaliFajl Then
                TekstPoraki.AppendText("COPY TO : " & wPateka & wFile.Substring(wFile.LastIndexOf("\"c)) & ">>>>>>> ERROR !!! " & vbCrLf)
                TekstPoraki.AppendText(ex.Message & vbCrLf)
                TekstPoraki.BackColor = Color.Red
                Return False
            End If
        End Try
        Return True

    End Function
    Private Function RenameFile(ByVal wPateka As String, ByVal ImeFile As String) As Boolean
        Try
            ' The new name is ImeFile followed by the day, month, year and second digits with no
            ' separators, so the original extension ends up inside the name.
            My.Computer.FileSystem.RenameFile(wPateka & "\" & ImeFile, ImeFile & Now.Day & Now.Month & Now.Year & Now.Second)
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Reads ImagePath from a service's key under HKEY_LOCAL_MACHINE, strips the surrounding quotes
    ''' and keeps the folder before the last backslash. Any error, including a missing key, returns
    ''' StartupPath instead.
    ''' </summary>
    Private Function PatekaOdServis() As String
        Try
            Dim wKey As Microsoft.Win32.RegistryKey

            wKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("System\CurrentControlSet\Services\IBPosService")
            Dim ss As String = wKey.GetValue("ImagePath").ToString
            ss = ss.TrimStart(New Char() {""""c})
            ss = ss.TrimEnd(New Char() {""""c})
            ss = ss.Substring(0, ss.LastIndexOf("\"c)).Trim()
            Return ss
        Catch ex As Exception
            Return Application.StartupPath
        End Try

    End Function

    ''' <summary>
    ''' The Substring keeps the leading backslash, so Split returns an empty first element. For
    ''' example, "C:\app\x.exe" becomes "\x.exe", then {"", "x.exe"}, and element 1 is returned.
    ''' </summary>
    Private Function ExeName() As String
        Dim ss As Integer = Application.ExecutablePath.LastIndexOf("\")
        ExeName = Application.ExecutablePath.Substring(ss)
        Dim ss1() As String
        ss1 = ExeName.Split(New Char() {"\"c})
        Return ss1(1)
    End Function
    ''' <summary>
    ''' The trailing backslash lets callers append a bare file name directly.
    ''' </summary>
    Private Function TempFolder() As String
        Return Application.StartupPath & "\tmp\"
    End Function

    Protected Overrides Sub NaknPoPotv()

    End Sub

End Class
