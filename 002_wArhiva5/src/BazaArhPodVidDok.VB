Option Strict Off
Option Explicit On

Public Class BazaArhPodVidDok
Inherits BazaOpstObj


    Public Event DodeliOdObj()

    Private bOstaviVrednosti As Boolean
    Private bEdnasResetiran As Boolean

    Private bSif_PodVidDok As String
    Private bImePodVidDok As String
    Private bSif_VidDok As String
    Private bTrajnost As Integer
    Private bPec_PodBroevi As String
    Private bNaslov1 As String
    Private bNaslov2 As String
    Private bNaslov3 As String

    Public Overrides Function InternoIme() As String
        Return "ArhPodVidDok"
    End Function


    Public WriteOnly Property OstaviVrednosti() As Boolean
        Set(ByVal Value As Boolean)
            bOstaviVrednosti = Value
        End Set
    End Property

    Protected Overrides Sub KlucReset()
        bSif_PodVidDok = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_PodVidDok = Sifra
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSif_PodVidDok = Konv.ObjVoStr(Sifra)
    End Sub


    Public Overrides Sub DrugoReset()
        bImePodVidDok = ""
        bSif_VidDok = ""
        bTrajnost = 0
        bPec_PodBroevi = ""
        bNaslov1 = ""
        bNaslov2 = ""
        bNaslov3 = ""

        If bOstaviVrednosti AndAlso bEdnasResetiran Then
        Else
            bEdnasResetiran = True
        End If


        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub


    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_ZacuvajPodVidDok"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_IzmeniPodVidDok"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_PodVid", bSif_PodVidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@ImePodVid", bImePodVidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_VidDok", bSif_VidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Trajnost", bTrajnost))
            .Parameters.Add(New SqlClient.SqlParameter("@Pec_PodBroevi", bPec_PodBroevi))
            .Parameters.Add(New SqlClient.SqlParameter("@Naslov1", bNaslov1))
            .Parameters.Add(New SqlClient.SqlParameter("@Naslov2", bNaslov2))
            .Parameters.Add(New SqlClient.SqlParameter("@Naslov3", bNaslov3))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSif_PodVidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ARHPODVIDDOK"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        VoRed = False
        Dim sNedostPole As String
        Dim sPole As String = resTek.GetString("nevneseno")
        Dim sImePole As String = resTek.GetString("pole")
        sNedostPole = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bImePodVidDok = "" Then
            sNedostPole = resTek.GetString("m-ImeVidDok")
            VoRed = True
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSif_PodVidDok = Konv.ObjVoStr(sqlRead.Item("Sif_PodVid"))

            bImePodVidDok = Konv.ObjVoStr(sqlRead.Item("ImePodVid")).Trim
            bSif_VidDok = Konv.ObjVoStr(sqlRead.Item("Sif_VidDok")).Trim
            bTrajnost = Konv.ObjVoInt(sqlRead.Item("Trajnost"))
            bPec_PodBroevi = Konv.ObjVoStr(sqlRead.Item("Pec_PodBroevi"))
            bNaslov1 = Konv.ObjVoStr(sqlRead.Item("Naslov1"))
            bNaslov2 = Konv.ObjVoStr(sqlRead.Item("Naslov2"))
            bNaslov3 = Konv.ObjVoStr(sqlRead.Item("Naslov3"))


        Catch myEX As Exception
            MsgBox(myEX.Message & myEX.Source & myEX.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_PodVidDok As String)
        With MojCmd
            pSif_PodVidDok = TekProm.SrediSifra(pSif_PodVidDok, 4)
            .CommandText = "arh_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSif_PodVidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ArhPodVidDok"))
        End With
    End Sub

    Public ReadOnly Property Sif_PodVidDok() As String
        Get
            Sif_PodVidDok = bSif_PodVidDok
        End Get
    End Property

    Public Property ImePodVidDok() As String
        Get
            ImePodVidDok = bImePodVidDok
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bImePodVidDok Then
                bImePodVidDok = tmpMark
                ObrabCepnat(True)
            End If
        End Set
    End Property



    Public Property Sif_VidDok() As String
        Get
            Sif_VidDok = bSif_VidDok
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bSif_VidDok Then
                bSif_VidDok = tmpMark
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Trajnost() As Integer
        Get
            Trajnost = bTrajnost
        End Get
        Set(ByVal Value As Integer)
            bTrajnost = Value
        End Set
    End Property

    Public Property Pec_PodBroevi() As String
        Get
            Pec_PodBroevi = bPec_PodBroevi
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bPec_PodBroevi Then
                bPec_PodBroevi = tmpMark
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Naslov1() As String
        Get
            Naslov1 = bNaslov1
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bNaslov1 Then
                bNaslov1 = tmpMark
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Naslov2() As String
        Get
            Naslov2 = bNaslov2
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bNaslov2 Then
                bNaslov2 = tmpMark
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Naslov3() As String
        Get
            Naslov3 = bNaslov3
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bNaslov3 Then
                bNaslov3 = tmpMark
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
