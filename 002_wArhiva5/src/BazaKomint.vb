Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Komintent (delovni partneri) so negovite bankarski smetki (KBankiSite); smetkite se podigaat
''' po zapisot i se zapisuvaat odnovo pri sekoe zacuvuvanje.
''' </summary>
Public Class BazaKomint
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised from DrugoReset and from DodatnoRaise, so subscribers hear of every reset and of
    ''' every finished load, whether the record was found, was missing or failed.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' One bank account of the partner as read by arh_PodigniKomintBanki. ImeBanka is filled only
    ''' on load, while saving sends RbrBan, Sifra_Ban, Smetka and ImeKor.
    ''' </summary>
    Public Structure KBankiStr
        Public RbrBan As Integer
        Public Sifra_Ban As String
        Public ImeBanka As String
        Public Smetka As String
        Public ImeKor As String
    End Structure

    ''' <summary>
    ''' Nothing after DrugoReset, and an empty array after a load that found no account rows.
    ''' Callers change it directly, so edits here do not set Cepnat. On save the whole array
    ''' replaces the stored accounts.
    ''' </summary>
    Public KBankiSite() As KBankiStr

    ''' <summary>
    ''' The partner code. SmestiKluc sets it, Smesti sets it when the row carries the key, and only
    ''' KlucReset clears it.
    ''' </summary>
    Private bSif_Komint As String = ""
    ''' <summary>
    ''' Field values keyed by the names in ImiNaPolinja. It starts empty, and the getters and
    ''' Postavi index it by name, so DrugoReset or a successful load must have filled every key
    ''' first.
    ''' </summary>
    Private bPolinja As New Dictionary(Of String, String)
    ''' <summary>
    ''' This one list drives the reset, the columns Smesti reads and the parameters ParamOpst sends
    ''' as "@" plus the name. A name added here must exist as a column in arh_PodigniKomint and as a
    ''' parameter of both save procedures.
    ''' </summary>
    Private Shared ImiNaPolinja() As String = {"Ime_Komint", "Adresa", "Mesto", "Posta", "Danocen", "Smetka", "Banka", _
        "Smetka2", "Banka2", "Zemja", "Sopst_Mat", "Telefon", "Fax", "AdrWeb", "ImaBanka"}

    Public Overrides Function InternoIme() As String
        Return "Komint"
    End Function

    Protected Overrides Sub KlucReset()
        bSif_Komint = ""
    End Sub

    ''' <summary>
    ''' Clears every listed field to an empty string and drops the account list. Odnovo calls it,
    ''' and so does Zavrsi when a missing code becomes a new record.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        For Each Ime As String In ImiNaPolinja
            bPolinja(Ime) = ""
        Next
        KBankiSite = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' The base Podigni uses this when the code was not found under PostoiNepostoi, so the new
    ''' record keeps the requested code, trimmed.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_Komint = Sifra.Trim
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Only the parameter is trimmed; the caller's Sifra is left as passed.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef Sifra As String)
        With MojCmd
            .CommandText = "arh_PodigniKomint"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_Komint", Sifra.Trim))
        End With
    End Sub

    ''' <summary>
    ''' DaliSifra is True on the Podigni(String) path, so the stored code comes from the row rather
    ''' than from the request. Every value is trimmed after conversion.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        If DaliSifra Then bSif_Komint = Konv.ObjVoStr(sqlRead.Item("Sif_Komint")).Trim
        For Each Ime As String In ImiNaPolinja
            bPolinja(Ime) = Konv.ObjVoStr(sqlRead.Item(Ime)).Trim
        Next
    End Sub

    ''' <summary>Smetkite na komintentot, po redosled.</summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand("arh_PodigniKomintBanki", cnTek)
        MojCmd.CommandType = CommandType.StoredProcedure
        MojCmd.Parameters.Add(New SqlParameter("@Sif_Komint", bSif_Komint))
        Dim Lista As New List(Of KBankiStr)
        Using r As SqlDataReader = MojCmd.ExecuteReader()
            While r.Read()
                Dim b As KBankiStr
                b.RbrBan = Konv.ObjVoInt(r("RbrBan"))
                b.Sifra_Ban = Konv.ObjVoStr(r("Sifra_Ban")).Trim
                b.ImeBanka = Konv.ObjVoStr(r("ImeBanka")).Trim
                b.Smetka = Konv.ObjVoStr(r("Smetka")).Trim
                b.ImeKor = Konv.ObjVoStr(r("ImeKor")).Trim
                Lista.Add(b)
            End While
        End Using
        KBankiSite = Lista.ToArray()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "arh_ZacuvajKomint"
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        MojCmd.CommandText = "arh_IzmeniKomint"
        ParamOpst(MojCmd)
    End Sub

    ''' <summary>
    ''' Insert and update share this and differ only in the procedure name. The key comes first,
    ''' then one parameter per listed field in list order. Empty fields are sent as empty strings,
    ''' not as DBNull.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_Komint", bSif_Komint))
            For Each Ime As String In ImiNaPolinja
                .Parameters.Add(New SqlParameter("@" & Ime, bPolinja(Ime)))
            Next
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiKomint"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_Komint", bSif_Komint))
        End With
    End Sub

    ''' <summary>
    ''' Runs on the same command after the main delete, so it is inside the transaction Izvrsi
    ''' opened. It removes every account row of the partner and always returns True.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "arh_BrisiKomintBanki"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_Komint", bSif_Komint))
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' When KBankiSite is Nothing, nothing is written. Each account is one procedure call on the
    ''' shared command. An exception from any call reaches Izvrsi, which then rolls back the partner
    ''' row too.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        If KBankiSite Is Nothing Then Return True
        For Each b As KBankiStr In KBankiSite
            With MojCmd
                .CommandText = "arh_ZacuvajKomintBanka"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sif_Komint", bSif_Komint))
                .Parameters.Add(New SqlParameter("@RbrBan", b.RbrBan))
                .Parameters.Add(New SqlParameter("@Sifra_Ban", b.Sifra_Ban))
                .Parameters.Add(New SqlParameter("@Smetka", b.Smetka))
                .Parameters.Add(New SqlParameter("@ImeKor", b.ImeKor))
                .ExecuteNonQuery()
            End With
        Next
        Return True
    End Function

    ''' <summary>Smetkite se brisat i se zapisuvaat odnovo od KBankiSite.</summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoBrisi(MojCmd) AndAlso DodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Izvrsi does not call this check, so the caller must run it before Zacuvaj. An empty name is
    ''' refused; the other fields may stay empty.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bPolinja("Ime_Komint") = "" Then
            NasaGreska.Poraka = resTek.GetString("nevneseno") & resTek.GetString("pole") & resTek.GetString("m-imekomint")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The value is trimmed before the comparison, so setting " abc " over a stored "abc" changes
    ''' nothing and leaves Cepnat as it was. Only a real change sets Cepnat to True.
    ''' </summary>
    Private Sub Postavi(ByVal Ime As String, ByVal Vrednost As String)
        Vrednost = Trim(Vrednost)
        If Vrednost <> bPolinja(Ime) Then
            bPolinja(Ime) = Vrednost
            ObrabCepnat(True)
        End If
    End Sub

#Region " Properties "
    ''' <summary>
    ''' There is no setter: the code changes only through Podigni or Odnovo.
    ''' </summary>
    Public ReadOnly Property Sif_Komint() As String
        Get
            Return bSif_Komint
        End Get
    End Property
    Public Property Ime_Komint() As String
        Get
            Return bPolinja("Ime_Komint")
        End Get
        Set(ByVal Value As String)
            Postavi("Ime_Komint", Value)
        End Set
    End Property
    Public Property Adresa() As String
        Get
            Return bPolinja("Adresa")
        End Get
        Set(ByVal Value As String)
            Postavi("Adresa", Value)
        End Set
    End Property
    Public Property Mesto() As String
        Get
            Return bPolinja("Mesto")
        End Get
        Set(ByVal Value As String)
            Postavi("Mesto", Value)
        End Set
    End Property
    Public Property Posta() As String
        Get
            Return bPolinja("Posta")
        End Get
        Set(ByVal Value As String)
            Postavi("Posta", Value)
        End Set
    End Property
    Public Property Danocen() As String
        Get
            Return bPolinja("Danocen")
        End Get
        Set(ByVal Value As String)
            Postavi("Danocen", Value)
        End Set
    End Property
    Public Property Smetka() As String
        Get
            Return bPolinja("Smetka")
        End Get
        Set(ByVal Value As String)
            Postavi("Smetka", Value)
        End Set
    End Property
    Public Property Banka() As String
        Get
            Return bPolinja("Banka")
        End Get
        Set(ByVal Value As String)
            Postavi("Banka", Value)
        End Set
    End Property
    Public Property Smetka2() As String
        Get
            Return bPolinja("Smetka2")
        End Get
        Set(ByVal Value As String)
            Postavi("Smetka2", Value)
        End Set
    End Property
    Public Property Banka2() As String
        Get
            Return bPolinja("Banka2")
        End Get
        Set(ByVal Value As String)
            Postavi("Banka2", Value)
        End Set
    End Property
    Public Property Zemja() As String
        Get
            Return bPolinja("Zemja")
        End Get
        Set(ByVal Value As String)
            Postavi("Zemja", Value)
        End Set
    End Property
    Public Property Sopst_Mat() As String
        Get
            Return bPolinja("Sopst_Mat")
        End Get
        Set(ByVal Value As String)
            Postavi("Sopst_Mat", Value)
        End Set
    End Property
    Public Property Telefon() As String
        Get
            Return bPolinja("Telefon")
        End Get
        Set(ByVal Value As String)
            Postavi("Telefon", Value)
        End Set
    End Property
    Public Property Fax() As String
        Get
            Return bPolinja("Fax")
        End Get
        Set(ByVal Value As String)
            Postavi("Fax", Value)
        End Set
    End Property
    Public Property AdrWeb() As String
        Get
            Return bPolinja("AdrWeb")
        End Get
        Set(ByVal Value As String)
            Postavi("AdrWeb", Value)
        End Set
    End Property
    Public Property ImaBanka() As String
        Get
            Return bPolinja("ImaBanka")
        End Get
        Set(ByVal Value As String)
            Postavi("ImaBanka", Value)
        End Set
    End Property
#End Region
End Class
