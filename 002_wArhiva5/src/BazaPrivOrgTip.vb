Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Privilegija na grupa korisnici za dokumentite od eden tip (TipDok) na edna org. edinica:
''' Dozvola D/N. Klucot e grupa + org. edinica + tip; zapisot se podiga koga klucot e polen.
''' </summary>
Public Class BazaPrivOrgTip
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised only through DodatnoRaise after every load; DrugoReset here raises nothing.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' The key has three parts: group, organizational unit and document type code.
    ''' </summary>
    Private bSifra_GrKor As String = ""
    Private bSifra_Oe As String = ""
    Private bSifra_Dok As String = ""
    Private bDozvola As String = ""

    Public Overrides Function InternoIme() As String
        Return "PrivOrgTip"
    End Function

    ''' <summary>
    ''' Odnovo clears all three key parts together.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_GrKor = ""
        bSifra_Oe = ""
        bSifra_Dok = ""
    End Sub

    ''' <summary>
    ''' Only Dozvola is data. The key stays, so a missing combination becomes Nov with all three
    ''' parts kept.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDozvola = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Load, save and delete share this, so all three procedures get the same three parameters in
    ''' the same order.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand, ByVal Proc As String)
        With MojCmd
            .CommandText = Proc
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_GrKor", bSifra_GrKor))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", bSifra_Dok))
        End With
    End Sub

    ''' <summary>
    ''' SebePodigni is ignored; the key is always the current fields.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        ParamKluc(MojCmd, "arh_PodigniPrivOrgTip")
    End Sub

    ''' <summary>
    ''' Only Dozvola is read from the row.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        bDozvola = Konv.ObjVoStr(sqlRead.Item("Dozvola")).Trim
    End Sub

    ''' <summary>
    ''' Update also goes through here, so arh_ZacuvajPrivOrgTip serves both insert and update.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        ParamKluc(MojCmd, "arh_ZacuvajPrivOrgTip")
        MojCmd.Parameters.Add(New SqlParameter("@Dozvola", bDozvola))
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        ParamNov(MojCmd)
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        ParamKluc(MojCmd, "arh_BrisiPrivOrgTip")
    End Sub

    ''' <summary>
    ''' GledajBroj is ignored; all three parts must be non-empty before a load happens.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return bSifra_GrKor <> "" AndAlso bSifra_Oe <> "" AndAlso bSifra_Dok <> ""
    End Function

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        Return True
    End Function

    ''' <summary>Del od klucot: koga klucot e polen, zapisot se podiga (nepostoecki stanuva nov).</summary>
    Private Sub KlucPromenet()
        Dim g As Greski
        If KompletenKluc(True) Then Podigni(True, PodigniOpcii.PostoiNepostoi, g)
    End Sub

#Region " Properties "
    Public Property Sifra_GrKor() As String
        Get
            Return bSifra_GrKor
        End Get
        Set(ByVal Value As String)
            ' Once the key is complete, setting any part reloads, even when the value is
            ' unchanged. A completed load replaces an unsaved Dozvola. Value must not be Nothing,
            ' since Trim is called on it.
            bSifra_GrKor = Value.Trim
            KlucPromenet()
        End Set
    End Property
    Public Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            bSifra_Oe = Value.Trim
            KlucPromenet()
        End Set
    End Property
    Public Property Sifra_Dok() As String
        Get
            Return bSifra_Dok
        End Get
        Set(ByVal Value As String)
            bSifra_Dok = Value.Trim
            KlucPromenet()
        End Set
    End Property
    Public Property Dozvola() As String
        Get
            Return bDozvola
        End Get
        Set(ByVal Value As String)
            ' The trimmed value is compared with the stored one, so only a real change sets
            ' Cepnat.
            If Value.Trim <> bDozvola Then
                bDozvola = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region
End Class
