Option Strict Off
Option Explicit On

Public Class BazaArhVidDokum
Inherits BazaOpstObj


    Public Event DodeliOdObj()

    Private bOstaviVrednosti As Boolean
    Private bEdnasResetiran As Boolean

    Private bSif_VidDok As String
    Private bImeVidDok As String


    Public Overrides Function InternoIme() As String
        Return "ArhVidDokum"
    End Function


    Public WriteOnly Property OstaviVrednosti() As Boolean
        Set(ByVal Value As Boolean)
            bOstaviVrednosti = Value
        End Set
    End Property

    Protected Overrides Sub KlucReset()
        bSif_VidDok = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_VidDok = Sifra
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSif_VidDok = Konv.ObjVoStr(Sifra)
    End Sub


    Public Overrides Sub DrugoReset()
        bImeVidDok = ""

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
            .CommandText = "arh_ZacuvajArhVidDokum"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_IzmeniArhVidDokum"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_VidDok", bSif_VidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeVidDok", bImeVidDok))

        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSif_VidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ARHVIDDOKUM"))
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

        If bImeVidDok = "" Then
            sNedostPole = resTek.GetString("m-ImeVidDok")
            VoRed = True
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then bSif_VidDok = Konv.ObjVoStr(sqlRead.Item("Sif_VidDok"))

            bImeVidDok = Convert.ToString(sqlRead.Item("ImeVidDok")).Trim


        Catch myEX As Exception
            MsgBox(myEX.Message & myEX.Source & myEX.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_VidDok As String)
        With MojCmd
            pSif_VidDok = TekProm.SrediSifra(pSif_VidDok, 2)
            .CommandText = "arh_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSif_VidDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "ArhVidDokum"))
        End With
    End Sub

    Public ReadOnly Property Sif_VidDok() As String
        Get
            Sif_VidDok = bSif_VidDok
        End Get
    End Property

    Public Property ImeVidDok() As String
        Get
            ImeVidDok = bImeVidDok
        End Get
        Set(ByVal Value As String)
            Dim tmpMark As String
            tmpMark = Trim(Value)

            If tmpMark <> bImeVidDok Then
                bImeVidDok = tmpMark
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
