Imports System.Data.SqlClient

''' <summary>
''' Najaveniot korisnik: negovata grupa i privilegiite na grupata po opcija od menito
''' (tabelata Privilegii; bez red vazi MeniDef.PoDefaultDozvolenaOpcija).
''' </summary>
Public Class Korisnik

    Public Enum TipOperacija
        Vleguvanje
    End Enum

    ' Grupata na tekovniot korisnik.
    Public Shared OdrGrupaKorisnici As String = ""

    Private sIme As String
    Private Privilegii As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Ja cita grupata i privilegiite na korisnikot od otvorenata cn.</summary>
    Public Sub New(ByVal ImeKorisnik As String)
        sIme = ImeKorisnik
        Dim MojCmd As New SqlCommand("arh_ZemiGrupaKorisnik", cn)
        MojCmd.CommandType = CommandType.StoredProcedure
        MojCmd.Parameters.Add(New SqlParameter("@Korisnik", ImeKorisnik))
        OdrGrupaKorisnici = Konv.ObjVoStr(MojCmd.ExecuteScalar()).Trim
        MojCmd = New SqlCommand("arh_ZemiPrivilegii", cn)
        MojCmd.CommandType = CommandType.StoredProcedure
        MojCmd.Parameters.Add(New SqlParameter("@Sifra_GrKor", OdrGrupaKorisnici))
        Using r As SqlDataReader = MojCmd.ExecuteReader()
            While r.Read()
                Privilegii(Konv.ObjVoStr(r("Moznost")).Trim) = Konv.ObjVoStr(r("Vleguvanje")).Trim
            End While
        End Using
    End Sub

    Public ReadOnly Property Ime() As String
        Get
            Return sIme
        End Get
    End Property

    Public Function ImaDozvola(ByVal AktMoznost As String, ByVal Tip As TipOperacija) As Boolean
        Dim Dozvola As String = Nothing
        If Not Privilegii.TryGetValue(AktMoznost, Dozvola) Then Dozvola = MeniDef.PoDefaultDozvolenaOpcija(AktMoznost)
        Return Dozvola = "D"
    End Function
End Class
