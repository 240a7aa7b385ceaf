' Maps one archive number permission row onto arh_ZacuvajKonfArhDozvBr, arh_IzmeniKonfArhDozvBr,
' arh_BrisiKonfArhDozvBr and arh_PodigniKonfArhDozvBr through the BazaOpstObj overrides. The row
' is keyed by a group code and a unit code. Setting either key property trims it and, once both
' are non-empty, reloads the row via SebePodigni; the public Podigni overload loads by codes held
' in the p-fields instead. Year, archive number and operator are plain data whose setters only
' call ObrabCepnat. Smesti reads the row back and touches the key fields only when DaliSifra is
' True.
Option Strict Off
Option Explicit On 
Public Class BazaKonfArhDozvBr
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after every load, by both SebePodigni and the public Podigni overload, and also from
    ''' DodatnoRaise.
    ''' </summary>
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        InternoIme = "KonfArhDozvBr"
    End Function

    ''' <summary>
    ''' Clears the two key fields and also the three data fields, which leaves DrugoReset nothing to
    ''' clear.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_GrKor = ""
        bSifra_Oe = ""
        bDelov_God = ""
        bArh_Broj = ""
        bSifraoper = ""
    End Sub

    Public Overrides Sub DrugoReset()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_ZacuvajKonfArhDozvBr"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_IzmeniKonfArhDozvBr"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Delete sends only the two key parameters.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiKonfArhDozvBr"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ' Only the unit is converted, to Int16. The group, year, number and operator go as
            ' strings, so SqlParameter infers a string type and the procedure must accept or convert
            ' it. An empty field is sent as ''.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", bSifra_GrKor))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.TxtVoInt16(bSifra_Oe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", bDelov_God))
            .Parameters.Add(New SqlClient.SqlParameter("@Arh_Broj", bArh_Broj))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifraoper", bSifraoper))
        End With
    End Sub

    ''' <summary>
    ''' Key parameters for delete and for property-driven loads. The group code goes as a string,
    ''' and the unit goes through Konv.TxtVoInt16, matching ParamOpst.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", bSifra_GrKor))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.TxtVoInt16(bSifra_Oe)))
        End With
    End Sub

    ''' <summary>
    ''' The same two key parameters, but taken from the p-fields set by the public Podigni overload.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_GrKor", pSifra_GrKor))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.TxtVoInt16(pSifra_Oe)))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim msgNevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim msgPole As String = modPrv.resTek.GetStrRob("pole")

        Dim StrGreska As String = ""
        ' The result is False only when eSostojba is Nedefiniran, with the message "Nedefiniran";
        ' no field is checked.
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
    ''' Copies a reader row into the fields. With DaliSifra False the key fields keep their current
    ''' values, and only year, number and operator are replaced. A whitespace-only value becomes "".
    ''' For example, "  " for sifra_oe gives "", which leaves KompletenKluc False. Sifraoper is kept
    ''' as read. Errors are shown in a message box, and the fields read so far keep their new
    ''' values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_GrKor = Konv.ObjVoStr(sqlRead.Item("sifra_grkor"))
                If bSifra_GrKor.Trim = "" Then bSifra_GrKor = ""

                bSifra_Oe = Konv.ObjVoStr(sqlRead.Item("sifra_oe"))
                If bSifra_Oe.Trim = "" Then bSifra_Oe = ""
            End If
            bDelov_God = Konv.ObjVoStr(sqlRead.Item("delov_god"))
            If bDelov_God.Trim = "" Then bDelov_God = ""
            bArh_Broj = Konv.ObjVoStr(sqlRead.Item("arh_broj"))
            If bArh_Broj.Trim = "" Then bArh_Broj = ""
            bSifraoper = Konv.ObjVoStr(sqlRead.Item("sifraoper"))
        Catch E As Exception
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' With SebePodigni True the load is keyed on the current fields; with False it is keyed on the
    ''' p-fields from the public overload.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "arh_PodigniKonfArhDozvBr"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Both key parts must be non-empty, unlike the either-or rule in BazaKonfArhDokAvt; GledajBroj
    ''' is not consulted.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_GrKor <> "" AndAlso bSifra_Oe <> "" Then
            KompletenKluc = True
        Else
            KompletenKluc = False
        End If
    End Function

    ''' <summary>
    ''' Stores the codes in the p-fields read by ParamKluc_OdParam, loads with SebePodigni False,
    ''' and raises DodeliOdObj whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_GrKor As String, ByVal Sifra_Oe As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_GrKor = Sifra_GrKor
        pSifra_Oe = Sifra_Oe
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Reload used by the key setters. Errors go into a local Greski that is never read, and the
    ''' setters ignore the returned flag.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim go As Greski 'fiktivno
        Dim sp As Boolean
        sp = Podigni(True, PodigniOpcii.PostoiNepostoi, go)
        RaiseEvent DodeliOdObj()
        Return sp
    End Function

#Region " Propertis "
    Private bSifra_GrKor As String
    Public Property Sifra_GrKor() As String
        Get
            Return bSifra_GrKor
        End Get
        Set(ByVal Value As String)
            ' Setting one key part alone does not load. For example, Sifra_GrKor "3" with Sifra_OE
            ' empty waits. A later Sifra_OE "7" completes the key and loads the row for both.
            bSifra_GrKor = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Private bSifra_Oe As String
    Public Property Sifra_OE() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            bSifra_Oe = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Private bDelov_God As String
    Public Property Delov_God() As String
        Get
            Return bDelov_God
        End Get
        Set(ByVal Value As String)
            ' Data fields are not part of the key, so they never trigger a reload. ObrabCepnat is
            ' called even when the value is unchanged, unlike Sif_podVid in BazaKonfArhDokAvt.
            bDelov_God = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Private bArh_Broj As String
    Public Property Arh_Broj() As String
        Get
            Return bArh_Broj
        End Get
        Set(ByVal Value As String)
            bArh_Broj = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
    Private bSifraoper As String
    Public Property Sifraoper() As String
        Get
            Return bSifraoper
        End Get
        Set(ByVal Value As String)
            bSifraoper = Value.Trim
            ObrabCepnat(True)
        End Set
    End Property
#End Region

#Region " Obrab Vrednost "
    ''' <summary>
    ''' Codes passed to the public Podigni overload. They are kept apart from the b-fields, so
    ''' storing them runs no key setter and causes no reload.
    ''' </summary>
    Private pSifra_GrKor As String
    Private pSifra_Oe As String
#End Region

End Class
