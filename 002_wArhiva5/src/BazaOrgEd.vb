Option Strict Off
Option Explicit On

''' <summary>
''' Organizaciona edinica (OrgEd) za prebaruvanjata po sifra; maskata i ostanatoto se so issue 5.
''' </summary>
Public Class BazaOrgEd
    Inherits BazaOpstObj

    Private bSifra_Oe As String = ""
    Private bImeOE As String = ""

    Public Overrides Function InternoIme() As String
        Return "OrgEd"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Oe = ""
    End Sub

    Public Overrides Sub DrugoReset()
        bImeOE = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Sifra
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef Sifra As String)
        With MojCmd
            .CommandText = "arh_SifraIme"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "OrgEd"))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Sifra))
        End With
    End Sub

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        If DaliSifra Then bSifra_Oe = Konv.ObjVoStr(sqlRead.Item("Sifra")).Trim
        bImeOE = Konv.ObjVoStr(sqlRead.Item("Ime")).Trim
    End Sub

    Public ReadOnly Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
    End Property

    Public ReadOnly Property ImeOE() As String
        Get
            Return bImeOE
        End Get
    End Property
End Class
