Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Privilegiite na edna grupa korisnici po opcija od menito (tabelata Privilegii, sto ja cita
''' Korisnik za TekKorisnik.ImaDozvola). Grupata mora da postoi; zacuvuvanjeto gi zapisuva
''' site redovi odnovo, a brisenjeto gi vraka opciite na MeniDef.PoDefaultDozvolenaOpcija.
''' </summary>
Public Class BazaPriv
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised from DrugoReset and after every load, so after a missing group it can fire twice.
    ''' </summary>
    Public Event DodeliOdObj()

    Public Structure PrivStr
        Public Moznost As String
        Public Vleguvanje As String
    End Structure

    ''' <summary>
    ''' The group's rows from arh_ZemiPrivilegii, or Nothing after a reset. With Nothing, a save
    ''' deletes the group's rows and writes none. Changing it does not set Cepnat.
    ''' </summary>
    Public Privilegii() As PrivStr

    ''' <summary>
    ''' Group code and name come from arh_PodigniPriv. Neither has a setter, so the group is chosen
    ''' only by loading.
    ''' </summary>
    Private bSifra_GrKor As String = ""
    Private bImeGrKor As String = ""

    Public Overrides Function InternoIme() As String
        Return "Priv"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_GrKor = ""
    End Sub

    Public Overrides Sub DrugoReset()
        bImeGrKor = ""
        Privilegii = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_GrKor = Sifra.Trim
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Resets the procedure name and the parameter list on every call, which lets DodatnoNov reuse
    ''' one command for every row.
    ''' </summary>
    Private Sub ParamGrupa(ByVal MojCmd As SqlCommand, ByVal Proc As String)
        MojCmd.CommandText = Proc
        MojCmd.Parameters.Clear()
        MojCmd.Parameters.Add(New SqlParameter("@Sifra_GrKor", bSifra_GrKor))
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef Sifra As String)
        MojCmd.CommandText = "arh_PodigniPriv"
        MojCmd.Parameters.Clear()
        MojCmd.Parameters.Add(New SqlParameter("@Sifra_GrKor", Sifra.Trim))
    End Sub

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        If DaliSifra Then bSifra_GrKor = Konv.ObjVoStr(sqlRead.Item("Sifra_GrKor")).Trim
        bImeGrKor = Konv.ObjVoStr(sqlRead.Item("ImeGrKor")).Trim
    End Sub

    ''' <summary>
    ''' Runs after the group row was found, on the connection Zavrsi passes and outside any
    ''' transaction. Rows keep the procedure's order.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim MojCmd As New SqlCommand
        MojCmd.Connection = cnTek
        MojCmd.CommandType = CommandType.StoredProcedure
        ParamGrupa(MojCmd, "arh_ZemiPrivilegii")
        Dim Lista As New List(Of PrivStr)
        Using r As SqlDataReader = MojCmd.ExecuteReader()
            While r.Read()
                Dim p As PrivStr
                p.Moznost = Konv.ObjVoStr(r("Moznost")).Trim
                p.Vleguvanje = Konv.ObjVoStr(r("Vleguvanje")).Trim
                Lista.Add(p)
            End While
        End Using
        Privilegii = Lista.ToArray()
    End Sub

    ''' <summary>
    ''' Insert, update and delete all start by removing the group's rows. For a save, DodatnoNov
    ''' then writes Privilegii anew. For a delete, the base DodatnoBrisi adds nothing, so only the
    ''' removal happens.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        ParamGrupa(MojCmd, "arh_BrisiPrivilegii")
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        ParamGrupa(MojCmd, "arh_BrisiPrivilegii")
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        ParamGrupa(MojCmd, "arh_BrisiPrivilegii")
    End Sub

    ''' <summary>
    ''' Example: the group had three rows and Privilegii now holds two. Saving deletes the three and
    ''' inserts the two in the same transaction, and an exception on any row rolls back the removal
    ''' too.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        If Privilegii Is Nothing Then Return True
        For Each p As PrivStr In Privilegii
            ParamGrupa(MojCmd, "arh_ZacuvajPrivilegija")
            MojCmd.Parameters.Add(New SqlParameter("@Moznost", p.Moznost))
            MojCmd.Parameters.Add(New SqlParameter("@Vleguvanje", p.Vleguvanje))
            MojCmd.ExecuteNonQuery()
        Next
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNov(MojCmd)
    End Function

    ''' <summary>Privilegii se davaat samo na postoecka grupa korisnici.</summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If eSostojba = SostDataObj.Nov Then
            NasaGreska.Poraka = resTek.GetString("nepostoi-sifra") & ": " & bSifra_GrKor
            Return False
        End If
        Return True
    End Function

    Public ReadOnly Property Sifra_GrKor() As String
        Get
            Return bSifra_GrKor
        End Get
    End Property

    Public ReadOnly Property ImeGrKor() As String
        Get
            Return bImeGrKor
        End Get
    End Property
End Class
