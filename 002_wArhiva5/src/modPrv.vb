Imports System.Data.SqlClient

''' <summary>
''' Globalni vrednosti na programata. Startot (Sub Main), najavata i glavniot prozorec se vo
''' issue 9; tie ja otvoraat cn preku KonString i go postavuvaat TekKorisnik.
''' </summary>
Public Module modPrv
    Public cn As SqlConnection
    Public oForm As Form
    Public TekKorisnik As Korisnik
    Public resTek As ResN = ResNasi.ResTekDaj()
    Public PatekaExe As String = Application.StartupPath & "\"
    Public PatekaKonfig As String = PatekaExe
    Public ImeNaBazata As String = "arhiva"

    ''' <summary>
    ''' Konekcijata od postavkata KonString so korisnikot i lozinkata od najavata; ARHIVA_TDS_PORT
    ''' ja prenasocuva na druga porta na ovaa masina.
    ''' </summary>
    Public Function KonString(ByVal ImeKorisnik As String, ByVal Lozinka As String) As String
        Dim b As New SqlConnectionStringBuilder(My.Settings.KonString)
        Dim Porta As String = Environment.GetEnvironmentVariable("ARHIVA_TDS_PORT")
        If Not String.IsNullOrEmpty(Porta) Then b.DataSource = b.DataSource.Split(","c)(0) & "," & Porta
        b.UserID = ImeKorisnik
        b.Password = Lozinka
        ImeNaBazata = b.InitialCatalog
        Return b.ConnectionString
    End Function

    ''' <summary>Opcijata ne e dozvolena za grupata na korisnikot.</summary>
    Public Sub JaviNeMoze()
        Msg.Por("p-nemapriv")
    End Sub

    ''' <summary>Odjava i nova najava: ja dopisuva issue 9 (najavata e tamu).</summary>
    Public Sub LogOffOn()
    End Sub
End Module
