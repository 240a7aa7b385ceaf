Option Strict Off
Option Explicit On

Public Class BazaArhSostDokum
Inherits BazaOpstObj


    Public Event DodeliOdObj()

    Private bOstaviVrednosti As Boolean
    Private bEdnasResetiran As Boolean

    Private bSif_SostDok As String
    Private bImeSostDok As String


    Public Overrides Function InternoIme() As String
        Return "ArhSostDok"
    End Function


    Public WriteOnly Property OstaviVrednosti() As Boolean
        Set(ByVal Value As Boolean)
            bOstaviVrednosti = Value
        End Set
    End Property

    Protected Overrides Sub KlucReset()
        bSif_SostDok = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_SostDok = Sifra
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSif_SostDok = Konv.ObjVoStr(Sifra)
    End Sub


    Public Overrides Sub DrugoReset()
        bImeSostDok = ""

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
            .CommandText = "arh_ZacuvajArhSostDok"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_IzmeniArhSostDok"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_SostDok", bSif_SostDok))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeSostDok", bImeSostDok))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSif_SostDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ArhSostDok"))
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

        If bImeSostDok = "" Then
            sNedostPole = resTek.GetString("m-ImeSostDok")
            VoRed = True
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSif_SostDok = Konv.ObjVoStr(sqlRead.Item("Sif_SostDok"))

            bImeSostDok = Convert.ToString(sqlRead.Item("ImeSostDok")).Trim


        Catch myEX As Exception
            MsgBox(myEX.Message & myEX.Source & myEX.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_SostDok As Integer)
        With MojCmd
            .CommandText = "arh_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSif_SostDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ArhSostDok"))
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_SostDok As String)
        With MojCmd
            .CommandText = "arh_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Convert.ToInt16(pSif_SostDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ArhSostDok"))
        End With
    End Sub
    Public ReadOnly Property Sif_SostDok() As String
        Get
            Sif_SostDok = bSif_SostDok
        End Get
    End Property

    Public Property ImeSostDok() As String
        Get
            ImeSostDok = bImeSostDok
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bImeSostDok Then
                bImeSostDok = tmpMark
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Shared Function ImeDaj(ByVal wSifOe As String) As String
        Dim pGreska As Greski
        Dim wOe As BazaOrgEd
        wOe = New BazaOrgEd
        If wOe.Podigni(wSifOe, PodigniOpcii.Postoecki, pGreska) Then
            ImeDaj = wOe.ImeOE
        Else
            ImeDaj = ""
        End If
    End Function
End Class
