Imports System.Data.SqlClient

''' <summary>
''' Start na programata (Sub Main) i globalni vrednosti: najavata ja otvora cn preku KonString i
''' go postavuva TekKorisnik; glavniot prozorec e oForm.
''' </summary>
Public Module modPrv
    Public cn As SqlConnection
    Public oForm As Form
    Public TekKorisnik As Korisnik
    Public resTek As ResN = ResNasi.ResTekDaj()
    Public PatekaExe As String = Application.StartupPath & "\"
    Public PatekaKonfig As String = PatekaExe
    Public ImeNaBazata As String = "arhiva"

    <STAThread()>
    Sub Main()
        Application.EnableVisualStyles()
        ' Papkata na programata so separatorot na platformata (slikite gi cita i GDI+ direktno).
        PatekaExe = Application.StartupPath & IO.Path.DirectorySeparatorChar
        PatekaKonfig = PatekaExe
        If Not Najava() Then Exit Sub
        MeniDef.InicDefMenija()
        MeniDef.InicSlikiMap()
        oForm = New frmGlaven
        Application.Run(oForm)
    End Sub

    ''' <summary>
    ''' Najava dodeka ne uspee: ja otvora cn, go postavuva TekKorisnik (i grupata) i go cita
    ''' TekParam. Pogresna lozinka se javuva i se bara povtorno; False koga korisnikot otkaze.
    ''' </summary>
    Public Function Najava() As Boolean
        Dim f As New frmNajava
        Do
            If f.ShowDialog() <> DialogResult.OK Then Return False
            Dim cnNova As New SqlConnection(KonString(f.txtKorisnik.Text, f.txtLozinka.Text))
            Try
                cnNova.Open()
            Catch ex As SqlException
                Msg.Por("p-greskanajava")
                f.txtLozinka.Text = ""
                Continue Do
            End Try
            cn = cnNova
            TekKorisnik = New Korisnik(f.txtKorisnik.Text)
            TekParam.Podigni()
            If oForm IsNot Nothing Then oForm.Text = "ARHIVA - " & TekKorisnik.Ime
            Return True
        Loop
    End Function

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

    ''' <summary>Odjava (gi zatvora prozorcite i konekcijata) i nova najava; bez najava programata zavrsuva.</summary>
    Public Sub LogOffOn()
        For Each f As Form In oForm.MdiChildren
            f.Close()
        Next
        cn.Close()
        If Not Najava() Then oForm.Close()
    End Sub
End Module
