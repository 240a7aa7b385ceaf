Option Strict Off
Option Explicit On

''' <summary>
''' Organizaciona edinica (OrgEd): maskata MaskOrgEd i prebaruvanjata po sifra (ImeDaj).
''' </summary>
Public Class BazaOrgEd
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised from DrugoReset and after every load, whether the unit was found or not.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' The unit's code, which is the key. It is set from the row or by SmestiKluc, never through a
    ''' property.
    ''' </summary>
    Private bSifra_Oe As String = ""
    Private bImeOE As String = ""
    Private bSif_GrOrg As String = ""

    Public Overrides Function InternoIme() As String
        Return "OrgEd"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
    End Sub

    ''' <summary>
    ''' Odnovo calls this, and so does Zavrsi when a missing code becomes a new unit. It raises the
    ''' event itself, so a load that ends as Nov raises it twice: once here and once from
    ''' DodatnoRaise.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeOE = ""
        bSif_GrOrg = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Sifra.Trim
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef Sifra As String)
        With MojCmd
            .CommandText = "arh_PodigniOrgEd"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra.Trim))
        End With
    End Sub

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        If DaliSifra Then bSifra_Oe = Konv.ObjVoStr(sqlRead.Item("Sifra_Oe")).Trim
        bImeOE = Konv.ObjVoStr(sqlRead.Item("ImeOE")).Trim
        bSif_GrOrg = Konv.ObjVoStr(sqlRead.Item("Sif_GrOrg")).Trim
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        MojCmd.CommandText = "arh_ZacuvajOrgEd"
        ParamOpst(MojCmd)
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        MojCmd.CommandText = "arh_IzmeniOrgEd"
        ParamOpst(MojCmd)
    End Sub

    ''' <summary>
    ''' An empty Sif_GrOrg is sent as DBNull, so a unit without a group is stored with a NULL group
    ''' code. The name is always sent as a string.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeOE", bImeOE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(bSif_GrOrg = "", DBNull.Value, bSif_GrOrg)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiOrgEd"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
        End With
    End Sub

    ''' <summary>
    ''' Only the name is required. Izvrsi does not call this check, so the caller runs it before
    ''' Zacuvaj.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bImeOE = "" Then
            NasaGreska.Poraka = resTek.GetString("nevneseno") & resTek.GetString("pole") & resTek.GetString("m-imeoe")
            Return False
        End If
        Return True
    End Function

    Public ReadOnly Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
    End Property

    ''' <summary>
    ''' The trimmed value is compared with the stored one, so a value that differs only in
    ''' surrounding spaces does not set Cepnat.
    ''' </summary>
    Public Property ImeOE() As String
        Get
            Return bImeOE
        End Get
        Set(ByVal Value As String)
            If Trim(Value) <> bImeOE Then
                bImeOE = Trim(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sif_GrOrg() As String
        Get
            Return bSif_GrOrg
        End Get
        Set(ByVal Value As String)
            If Trim(Value) <> bSif_GrOrg Then
                bSif_GrOrg = Trim(Value)
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
