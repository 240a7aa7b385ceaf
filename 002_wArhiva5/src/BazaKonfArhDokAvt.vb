' Maps one archive configuration row onto the stored procedures arh_ZacuvajKonfArh (insert),
' arh_IzmeniKonfArh (update), arh_BrisiKonfArh (delete) and arh_PodigniKonfArh (load) through the
' BazaOpstObj overrides. The row is keyed by document code, group/organisation code, order code,
' year and archive number. Each key property setter trims its value and reloads the row through
' SebePodigni once a document or order code is present, so the order of assignments decides how
' many loads happen. The public Podigni overload instead loads by codes held in the p-fields.
' Smesti fills the fields from a reader, turning stored "0" key values into empty strings.
Option Strict Off
Option Explicit On 
Public Class BazaKonfArhDokAvt
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after each load, by both SebePodigni and the public Podigni overload, and also from
    ''' DodatnoRaise, so listeners can copy the freshly filled fields.
    ''' </summary>
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    Public Overrides Function InternoIme() As String
        InternoIme = "KonfArhDokAvt"
    End Function

    ''' <summary>
    ''' Clears the five key fields only; the non-key Sif_podVid is cleared separately in DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_GrOe = ""
        bSifra_Dok = ""
        bSifra_Nal = ""
        bDelov_god = ""
        bArh_Broj = ""
    End Sub

    Public Overrides Sub DrugoReset()
        bSif_PodVid = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_ZacuvajKonfArh"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_IzmeniKonfArh"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiKonfArh"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            ' An empty Sif_podVid is sent as the fixed code "0504", so insert and update never
            ' send an empty value for it.
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_podVid", IIf(bSif_PodVid = "", "0504", bSif_PodVid)))
        End With
    End Sub
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.TxtVoInt(bSifra_Dok)))
            ' An empty group code goes out as "0", and Smesti maps a stored "0" back to an empty
            ' string, so the field stays empty across a save and a load.
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(Konv.ObjVoStr(bSifra_GrOe) = "", "0", Konv.ObjVoStr(bSifra_GrOe))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(bSifra_Nal)))  'ova vo sitacija 2
            .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", Konv.ObjVoInt(bArh_Broj)))
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", Konv.ObjVoInt(bDelov_god)))
        End With
    End Sub
    ''' <summary>
    ''' Used when loading through the public Podigni overload. Document, group and order codes come
    ''' from the p-fields set there. Year and archive number still come from the current b-fields,
    ''' because that overload takes no values for them.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.TxtVoInt(pSifra_Dok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(Konv.ObjVoStr(pSifra_GrOe) = "", "0", Konv.ObjVoStr(pSifra_GrOe))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.TxtVoInt(pSifra_Nal)))  'ova vo sitacija 2
            .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", Konv.ObjVoInt(bArh_Broj)))
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", Konv.ObjVoInt(bDelov_god)))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim msgNevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim msgPole As String = modPrv.resTek.GetStrRob("pole")

        Dim StrGreska As String = ""
        ' The result is False only when eSostojba is Nedefiniran, with the message "Nedefiniran".
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        ElseIf StrGreska <> "" Then
            NasaGreska.Poraka = msgNevneseno + msgPole + StrGreska
            VoRed = False
            Exit Function
        Else
            VoRed = True
        End If
    End Function

    ''' <summary>
    ''' Copies one reader row into the fields. The key columns are read whatever DaliSifra says, and
    ''' each stored "0" becomes an empty string. For example, Sifra_Nal 0 gives "", which
    ''' KompletenKluc then treats as absent. Sif_podVid is kept as read. An exception is shown in a
    ''' message box, and the fields assigned before it keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If True Then
                bSifra_Dok = System.Convert.ToString(sqlRead.Item("sifra_dok"))
                If bSifra_Dok.Trim = "0" Then bSifra_Dok = ""

                bSifra_GrOe = System.Convert.ToString(sqlRead.Item("Sif_GrOrg"))
                If bSifra_GrOe.Trim = "0" Then bSifra_GrOe = ""

                bSifra_Nal = System.Convert.ToString(sqlRead.Item("Sifra_Nal"))
                If bSifra_Nal.Trim = "0" Then bSifra_Nal = ""
            End If
            bDelov_god = Konv.ObjVoStr(sqlRead.Item("Delov_God"))
            If bDelov_god.Trim = "0" Then bDelov_god = ""

            bArh_Broj = Konv.ObjVoStr(sqlRead.Item("Arh_Broj"))
            If bArh_Broj.Trim = "0" Then bArh_Broj = ""

            bSif_PodVid = Konv.ObjVoStr(sqlRead.Item("Sif_podVid"))


        Catch E As Exception
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' With SebePodigni True the load is keyed on the current fields (the property-driven reloads);
    ''' with False it is keyed on the values passed to the public Podigni overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "arh_PodigniKonfArh"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        ' A row has a document or an order code; the other key parts may stay empty (0).
        If bSifra_Dok <> "" OrElse bSifra_Nal <> "" Then
            KompletenKluc = True
        Else
            KompletenKluc = False
        End If
    End Function

    ''' <summary>
    ''' Stores the codes in the p-fields, which ParamPodigni reads when SebePodigni is False. It
    ''' then loads and raises DodeliOdObj whatever the outcome.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Dok As String, ByVal Sifra_GrOe As String, ByVal Sifra_Nal As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_Dok = Sifra_Dok
        pSifra_GrOe = Sifra_GrOe
        pSifra_Nal = Sifra_Nal
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Reload triggered by the key setters, using PostoiNepostoi. Errors land in a local Greski
    ''' that is never read, and the setters ignore the returned flag, so a failed auto-load gives no
    ''' sign.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim go As Greski 'fiktivno
        Dim sp As Boolean
        sp = Podigni(True, PodigniOpcii.PostoiNepostoi, go)
        RaiseEvent DodeliOdObj()
        Return sp
    End Function

#Region " Propertis "
    Private bSifra_Dok As String
    Public Property Sifra_Dok() As String
        Get
            Return bSifra_Dok
        End Get
        Set(ByVal Value As String)
            ' Every key setter works this way. For example, setting Sifra_Dok to "12" while the
            ' other parts are empty already completes the key and loads with group "0". Setting
            ' Sifra_GrOe afterwards loads again with both values.
            bSifra_Dok = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Private bSifra_GrOe As String
    Public Property Sifra_GrOe() As String
        Get
            Return bSifra_GrOe
        End Get
        Set(ByVal Value As String)
            bSifra_GrOe = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Private bSifra_Nal As String
    Public Property Sifra_Nal() As String
        Get
            Return bSifra_Nal
        End Get
        Set(ByVal Value As String)
            bSifra_Nal = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Private bDelov_god As String
    Public Property Delov_God() As String
        Get
            Return bDelov_god
        End Get
        Set(ByVal Value As String)
            bDelov_god = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Private bArh_Broj As String
    Public Property Arh_Broj() As String
        Get
            Return bArh_Broj
        End Get
        Set(ByVal Value As String)
            bArh_Broj = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Private bSif_PodVid As String
    Public Property Sif_podVid() As String
        Get
            Return bSif_PodVid
        End Get
        Set(ByVal Value As String)
            ' Only a real change reaches ObrabCepnat; assigning the same value does nothing.
            If Value <> bSif_PodVid Then
                bSif_PodVid = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

#Region " Obrab Vrednost "
    ''' <summary>
    ''' Codes handed to the public Podigni overload. They are kept apart from the b-fields, so
    ''' storing them runs no setter and triggers no reload.
    ''' </summary>
    Private pSifra_Dok As String
    Private pSifra_GrOe As String
    Private pSifra_Nal As String
#End Region

End Class
