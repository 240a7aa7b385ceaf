Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Rabotnik: site polinja sto gi vrzuva MaskRabotnik. So ImeTugaSifra se podigaat i iminjata na
''' tugite sifri (org. edinica, operator, opstina, ...), so DigniSlikaDali i slikata.
''' </summary>
Public Class BazaRabotnik
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after DrugoReset has cleared all fields, and from DodatnoRaise, so that listeners
    ''' re-read the values from this object.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' Read when Smesti runs: when False, every name listed in ImiNaTugi is stored as an empty
    ''' string instead of the value from the row.
    ''' </summary>
    Public ImeTugaSifra As Boolean
    ''' <summary>
    ''' Sent to arh_PodigniRabotnik as "D" or "N", and also decides whether Smesti takes the Slika
    ''' column; when it is False, or the column is DBNull, bSlika keeps whatever it held before.
    ''' </summary>
    Public DigniSlikaDali As Boolean

    ''' <summary>
    ''' The key, always stored trimmed; Prazni does not touch it, only KlucReset does.
    ''' </summary>
    Private bSifra_Rab As String = ""
    ''' <summary>
    ''' A single dictionary holds both the ImiNaPolinja and the ImiNaTugi names; Prazni adds every
    ''' key up front, so each getter finds its key, while a name missing from both arrays would
    ''' throw KeyNotFoundException on read.
    ''' </summary>
    Private bPolinja As New Dictionary(Of String, String)
    Private bDecimali As New Dictionary(Of String, Decimal)
    ''' <summary>
    ''' Konv.DefDatum stands for "no date"; ParamOpst turns it into NULL.
    ''' </summary>
    Private bDatumRag As Date = Konv.DefDatum
    Private bStaz_Vk As Integer
    ''' <summary>
    ''' Filled only by Smesti and never sent back by ParamOpst, so saving leaves the stored picture
    ''' untouched.
    ''' </summary>
    Private bSlika As Byte()

    ''' <summary>
    ''' Each name serves at once as a dictionary key, a column of the reader in Smesti and, with "@"
    ''' in front, a parameter of arh_ZacuvajRabotnik; a new name must exist in all three places.
    ''' </summary>
    Private Shared ImiNaPolinja() As String = {"ImeRab", "Sifra_Firma", "Sifra_Oe", "Sifraoper", _
        "Sif_Opst_Zivee", "Sif_Progr", "Sif_RabMesto", "Sif_StrSprema", "Sif_Obraz", "Sif_StsRabMesto", _
        "Sif_Banka", "Adresa", "Adresa2", "Telefon_Doma", "Telefon_Mob", "email_Adr", "Br_Obleka", "Br_Cevli", _
        "Br_Kapa", "Br_Dogovor_Rab", "Bracen_Sts", "Krvna_Grupa", "MestoRag", "Mat_Br", "Reg_Br", "Dali_Danok", _
        "RabMesto", "Smeni_Rab", "Nacin_Ispl", "Rab_Smetka", "Invalid", "Br_ZdrLeg", "Pov_Smetka", "Pol", _
        "Vid_Staz", "IdCard"}
    ''' <summary>
    ''' Read-only display names: these are loaded by Smesti but are not among the parameters
    ''' ParamOpst sends.
    ''' </summary>
    Private Shared ImiNaTugi() As String = {"ImeOrg", "ImeOper", "ImeOpstZivee", "ImeProgr", "ImeRabMesto", _
        "ImeStrSprema", "ImeObraz", "ImeStsRabMesto", "ImeBanka"}
    ''' <summary>
    ''' Unlike the strings, these are always sent as numbers, so a zero is saved as 0 and not as
    ''' NULL.
    ''' </summary>
    Private Shared ImiNaDecimali() As String = {"Br_Boda", "Koef_Sloz", "Proc_0047", "Proc_BenStaz", _
        "Dog_brutoplata"}

    Public Sub New()
        MyBase.New()
        ' Must run before any property is read, because the getters index the dictionaries and
        ' depend on every key being present.
        Prazni()
    End Sub

    ''' <summary>
    ''' Clears only the data fields; the key and the two public flags keep their values.
    ''' </summary>
    Private Sub Prazni()
        For Each Ime As String In ImiNaPolinja
            bPolinja(Ime) = ""
        Next
        For Each Ime As String In ImiNaTugi
            bPolinja(Ime) = ""
        Next
        For Each Ime As String In ImiNaDecimali
            bDecimali(Ime) = 0
        Next
        bDatumRag = Konv.DefDatum
        bStaz_Vk = 0
        bSlika = Nothing
    End Sub

    Public Overrides Function InternoIme() As String
        Return "Rabotnik"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Rab = ""
    End Sub

    Public Overrides Sub DrugoReset()
        ' Clearing comes first so that DodeliOdObj handlers already see the empty values.
        Prazni()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Trimmed, so that " 12 " and "12" give the same key.
        bSifra_Rab = Sifra.Trim
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef Sifra As String)
        With MojCmd
            .CommandText = "arh_PodigniRabotnik"
            ' The command object can be reused between calls, so parameters from an earlier call
            ' are removed before new ones are added.
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Rab", Sifra.Trim))
            .Parameters.Add(New SqlParameter("@DigniSlika", IIf(DigniSlikaDali, "D", "N")))
        End With
    End Sub

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        ' When DaliSifra is False the current key is kept and the row only fills in the other
        ' fields.
        If DaliSifra Then bSifra_Rab = Konv.ObjVoStr(sqlRead.Item("Sifra_Rab")).Trim
        For Each Ime As String In ImiNaPolinja
            ' Every listed column has to be present in the result; the reader raises an exception
            ' for a missing column name.
            bPolinja(Ime) = Konv.ObjVoStr(sqlRead.Item(Ime)).Trim
        Next
        For Each Ime As String In ImiNaTugi
            ' IIf evaluates both of its arguments, so the column is read even when ImeTugaSifra is
            ' False and must therefore exist in the result either way.
            bPolinja(Ime) = IIf(ImeTugaSifra, Konv.ObjVoStr(sqlRead.Item(Ime)).Trim, "")
        Next
        For Each Ime As String In ImiNaDecimali
            bDecimali(Ime) = Konv.ObjVoDec(sqlRead.Item(Ime))
        Next
        bDatumRag = Konv.ObjVoDate(sqlRead.Item("DatumRag"))
        bStaz_Vk = Konv.ObjVoInt(sqlRead.Item("Staz_Vk"))
        ' AndAlso makes sure the Slika column is only looked at when DigniSlikaDali is set, so
        ' results without a picture still load.
        If DigniSlikaDali AndAlso Not IsDBNull(sqlRead.Item("Slika")) Then bSlika = sqlRead.Item("Slika")
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        ' The same procedure handles both insert and update; "D" marks a new record and "N" a
        ' change.
        ParamOpst(MojCmd, "D")
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        ' The same save parameters are sent as for a new record; only @Nov differs.
        ParamOpst(MojCmd, "N")
    End Sub

    ''' <summary>Prazna sifra ili tekst i prazen datum odat kako NULL; slikata ostanuva.</summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand, ByVal Nov As String)
        With MojCmd
            .CommandText = "arh_ZacuvajRabotnik"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Nov", Nov))
            ' The key is sent as it is, even when empty, unlike the other text fields.
            .Parameters.Add(New SqlParameter("@Sifra_Rab", bSifra_Rab))
            For Each Ime As String In ImiNaPolinja
                ' Values are already trimmed by Postavi, so a field set to "  " ends up as "" and
                ' is saved as NULL.
                .Parameters.Add(New SqlParameter("@" & Ime, IIf(bPolinja(Ime) = "", DBNull.Value, bPolinja(Ime))))
            Next
            For Each Ime As String In ImiNaDecimali
                .Parameters.Add(New SqlParameter("@" & Ime, bDecimali(Ime)))
            Next
            ' Example: after Prazni, bDatumRag equals Konv.DefDatum, so @DatumRag goes out as
            ' DBNull.Value rather than that date.
            .Parameters.Add(New SqlParameter("@DatumRag", IIf(bDatumRag = Konv.DefDatum, DBNull.Value, bDatumRag)))
            .Parameters.Add(New SqlParameter("@Staz_Vk", bStaz_Vk))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        ' Only the key identifies the row to delete; the other fields are not sent.
        With MojCmd
            .CommandText = "arh_BrisiRabotnik"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Rab", bSifra_Rab))
        End With
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first failure, which leaves exactly one message in
    ''' NasaGreska; cnTek is not used.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Because ImeRab is stored trimmed, a name made only of spaces counts as not entered.
        If bPolinja("ImeRab") = "" Then
            ' The message is built from three resource strings put together in this order.
            NasaGreska.Poraka = resTek.GetString("nevneseno") & resTek.GetString("pole") & resTek.GetString("m-imerab")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Trims first and then compares, so only a real change calls ObrabCepnat; example: current
    ''' "Skopje", new value " Skopje " trims to an equal string, so nothing is marked as changed.
    ''' </summary>
    Private Sub Postavi(ByVal Ime As String, ByVal Vrednost As String)
        Vrednost = Trim(Vrednost)
        If Vrednost <> bPolinja(Ime) Then
            bPolinja(Ime) = Vrednost
            ObrabCepnat(True)
        End If
    End Sub

    Private Sub PostaviDec(ByVal Ime As String, ByVal Vrednost As Decimal)
        ' Compared by decimal value, so setting 1.50 when 1.5 is stored counts as no change.
        If Vrednost <> bDecimali(Ime) Then
            bDecimali(Ime) = Vrednost
            ObrabCepnat(True)
        End If
    End Sub

#Region " Properties "
    ''' <summary>
    ''' Set only through SmestiKluc or Smesti; there is no public setter.
    ''' </summary>
    Public ReadOnly Property Sifra_Rab() As String
        Get
            Return bSifra_Rab
        End Get
    End Property
    Public Property DatumRag() As Date
        Get
            Return bDatumRag
        End Get
        Set(ByVal Value As Date)
            ' Only a different date marks the object as changed; assigning Konv.DefDatum clears
            ' the date, which is then saved as NULL.
            If Value <> bDatumRag Then
                bDatumRag = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Staz_Vk() As Integer
        Get
            Return bStaz_Vk
        End Get
        Set(ByVal Value As Integer)
            ' An equal value does not mark the object as changed; zero is sent as 0.
            If Value <> bStaz_Vk Then
                bStaz_Vk = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The only field that VoRed requires.
    ''' </summary>
    Public Property ImeRab() As String
        Get
            Return bPolinja("ImeRab")
        End Get
        Set(ByVal Value As String)
            Postavi("ImeRab", Value)
        End Set
    End Property
    ''' <summary>
    ''' Holds a code; the matching name comes back through ImeOrg only when ImeTugaSifra was set at
    ''' load time.
    ''' </summary>
    Public Property Sifra_Firma() As String
        Get
            Return bPolinja("Sifra_Firma")
        End Get
        Set(ByVal Value As String)
            Postavi("Sifra_Firma", Value)
        End Set
    End Property
    Public Property Sifra_Oe() As String
        Get
            Return bPolinja("Sifra_Oe")
        End Get
        Set(ByVal Value As String)
            Postavi("Sifra_Oe", Value)
        End Set
    End Property
    Public Property Sifraoper() As String
        Get
            Return bPolinja("Sifraoper")
        End Get
        Set(ByVal Value As String)
            Postavi("Sifraoper", Value)
        End Set
    End Property
    Public Property Sif_Opst_Zivee() As String
        Get
            Return bPolinja("Sif_Opst_Zivee")
        End Get
        Set(ByVal Value As String)
            Postavi("Sif_Opst_Zivee", Value)
        End Set
    End Property
    Public Property Sif_Progr() As String
        Get
            Return bPolinja("Sif_Progr")
        End Get
        Set(ByVal Value As String)
            Postavi("Sif_Progr", Value)
        End Set
    End Property
    Public Property Sif_RabMesto() As String
        Get
            Return bPolinja("Sif_RabMesto")
        End Get
        Set(ByVal Value As String)
            Postavi("Sif_RabMesto", Value)
        End Set
    End Property
    Public Property Sif_StrSprema() As String
        Get
            Return bPolinja("Sif_StrSprema")
        End Get
        Set(ByVal Value As String)
            Postavi("Sif_StrSprema", Value)
        End Set
    End Property
    Public Property Sif_Obraz() As String
        Get
            Return bPolinja("Sif_Obraz")
        End Get
        Set(ByVal Value As String)
            Postavi("Sif_Obraz", Value)
        End Set
    End Property
    Public Property Sif_StsRabMesto() As String
        Get
            Return bPolinja("Sif_StsRabMesto")
        End Get
        Set(ByVal Value As String)
            Postavi("Sif_StsRabMesto", Value)
        End Set
    End Property
    Public Property Sif_Banka() As String
        Get
            Return bPolinja("Sif_Banka")
        End Get
        Set(ByVal Value As String)
            Postavi("Sif_Banka", Value)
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
    Public Property Adresa2() As String
        Get
            Return bPolinja("Adresa2")
        End Get
        Set(ByVal Value As String)
            Postavi("Adresa2", Value)
        End Set
    End Property
    Public Property Telefon_Doma() As String
        Get
            Return bPolinja("Telefon_Doma")
        End Get
        Set(ByVal Value As String)
            Postavi("Telefon_Doma", Value)
        End Set
    End Property
    Public Property Telefon_Mob() As String
        Get
            Return bPolinja("Telefon_Mob")
        End Get
        Set(ByVal Value As String)
            Postavi("Telefon_Mob", Value)
        End Set
    End Property
    Public Property email_Adr() As String
        Get
            Return bPolinja("email_Adr")
        End Get
        Set(ByVal Value As String)
            Postavi("email_Adr", Value)
        End Set
    End Property
    Public Property Br_Obleka() As String
        Get
            Return bPolinja("Br_Obleka")
        End Get
        Set(ByVal Value As String)
            Postavi("Br_Obleka", Value)
        End Set
    End Property
    Public Property Br_Cevli() As String
        Get
            Return bPolinja("Br_Cevli")
        End Get
        Set(ByVal Value As String)
            Postavi("Br_Cevli", Value)
        End Set
    End Property
    Public Property Br_Kapa() As String
        Get
            Return bPolinja("Br_Kapa")
        End Get
        Set(ByVal Value As String)
            Postavi("Br_Kapa", Value)
        End Set
    End Property
    Public Property Br_Dogovor_Rab() As String
        Get
            Return bPolinja("Br_Dogovor_Rab")
        End Get
        Set(ByVal Value As String)
            Postavi("Br_Dogovor_Rab", Value)
        End Set
    End Property
    Public Property Bracen_Sts() As String
        Get
            Return bPolinja("Bracen_Sts")
        End Get
        Set(ByVal Value As String)
            Postavi("Bracen_Sts", Value)
        End Set
    End Property
    Public Property Krvna_Grupa() As String
        Get
            Return bPolinja("Krvna_Grupa")
        End Get
        Set(ByVal Value As String)
            Postavi("Krvna_Grupa", Value)
        End Set
    End Property
    Public Property MestoRag() As String
        Get
            Return bPolinja("MestoRag")
        End Get
        Set(ByVal Value As String)
            Postavi("MestoRag", Value)
        End Set
    End Property
    Public Property Mat_Br() As String
        Get
            Return bPolinja("Mat_Br")
        End Get
        Set(ByVal Value As String)
            Postavi("Mat_Br", Value)
        End Set
    End Property
    Public Property Reg_Br() As String
        Get
            Return bPolinja("Reg_Br")
        End Get
        Set(ByVal Value As String)
            Postavi("Reg_Br", Value)
        End Set
    End Property
    Public Property Dali_Danok() As String
        Get
            Return bPolinja("Dali_Danok")
        End Get
        Set(ByVal Value As String)
            Postavi("Dali_Danok", Value)
        End Set
    End Property
    Public Property RabMesto() As String
        Get
            Return bPolinja("RabMesto")
        End Get
        Set(ByVal Value As String)
            Postavi("RabMesto", Value)
        End Set
    End Property
    Public Property Smeni_Rab() As String
        Get
            Return bPolinja("Smeni_Rab")
        End Get
        Set(ByVal Value As String)
            Postavi("Smeni_Rab", Value)
        End Set
    End Property
    Public Property Nacin_Ispl() As String
        Get
            Return bPolinja("Nacin_Ispl")
        End Get
        Set(ByVal Value As String)
            Postavi("Nacin_Ispl", Value)
        End Set
    End Property
    Public Property Rab_Smetka() As String
        Get
            Return bPolinja("Rab_Smetka")
        End Get
        Set(ByVal Value As String)
            Postavi("Rab_Smetka", Value)
        End Set
    End Property
    Public Property Invalid() As String
        Get
            Return bPolinja("Invalid")
        End Get
        Set(ByVal Value As String)
            Postavi("Invalid", Value)
        End Set
    End Property
    Public Property Br_ZdrLeg() As String
        Get
            Return bPolinja("Br_ZdrLeg")
        End Get
        Set(ByVal Value As String)
            Postavi("Br_ZdrLeg", Value)
        End Set
    End Property
    Public Property Pov_Smetka() As String
        Get
            Return bPolinja("Pov_Smetka")
        End Get
        Set(ByVal Value As String)
            Postavi("Pov_Smetka", Value)
        End Set
    End Property
    Public Property Pol() As String
        Get
            Return bPolinja("Pol")
        End Get
        Set(ByVal Value As String)
            Postavi("Pol", Value)
        End Set
    End Property
    Public Property Vid_Staz() As String
        Get
            Return bPolinja("Vid_Staz")
        End Get
        Set(ByVal Value As String)
            Postavi("Vid_Staz", Value)
        End Set
    End Property
    Public Property IdCard() As String
        Get
            Return bPolinja("IdCard")
        End Get
        Set(ByVal Value As String)
            Postavi("IdCard", Value)
        End Set
    End Property
    ''' <summary>
    ''' Filled only by Smesti, and only when ImeTugaSifra is True; otherwise it is empty, and a
    ''' setter that changes the code does not update it.
    ''' </summary>
    Public ReadOnly Property ImeOrg() As String
        Get
            Return bPolinja("ImeOrg")
        End Get
    End Property
    Public ReadOnly Property ImeOper() As String
        Get
            Return bPolinja("ImeOper")
        End Get
    End Property
    Public ReadOnly Property ImeOpstZivee() As String
        Get
            Return bPolinja("ImeOpstZivee")
        End Get
    End Property
    Public ReadOnly Property ImeProgr() As String
        Get
            Return bPolinja("ImeProgr")
        End Get
    End Property
    Public ReadOnly Property ImeRabMesto() As String
        Get
            Return bPolinja("ImeRabMesto")
        End Get
    End Property
    Public ReadOnly Property ImeStrSprema() As String
        Get
            Return bPolinja("ImeStrSprema")
        End Get
    End Property
    Public ReadOnly Property ImeObraz() As String
        Get
            Return bPolinja("ImeObraz")
        End Get
    End Property
    Public ReadOnly Property ImeStsRabMesto() As String
        Get
            Return bPolinja("ImeStsRabMesto")
        End Get
    End Property
    Public ReadOnly Property ImeBanka() As String
        Get
            Return bPolinja("ImeBanka")
        End Get
    End Property
    ''' <summary>
    ''' Like every decimal property, this goes through PostaviDec, which marks the object as changed
    ''' only when the value differs.
    ''' </summary>
    Public Property Br_Boda() As Decimal
        Get
            Return bDecimali("Br_Boda")
        End Get
        Set(ByVal Value As Decimal)
            PostaviDec("Br_Boda", Value)
        End Set
    End Property
    Public Property Koef_Sloz() As Decimal
        Get
            Return bDecimali("Koef_Sloz")
        End Get
        Set(ByVal Value As Decimal)
            PostaviDec("Koef_Sloz", Value)
        End Set
    End Property
    Public Property Proc_0047() As Decimal
        Get
            Return bDecimali("Proc_0047")
        End Get
        Set(ByVal Value As Decimal)
            PostaviDec("Proc_0047", Value)
        End Set
    End Property
    Public Property Proc_BenStaz() As Decimal
        Get
            Return bDecimali("Proc_BenStaz")
        End Get
        Set(ByVal Value As Decimal)
            PostaviDec("Proc_BenStaz", Value)
        End Set
    End Property
    Public Property Dog_brutoplata() As Decimal
        Get
            Return bDecimali("Dog_brutoplata")
        End Get
        Set(ByVal Value As Decimal)
            PostaviDec("Dog_brutoplata", Value)
        End Set
    End Property
#End Region
End Class
