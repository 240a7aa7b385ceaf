Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Sifrar na privilegii za koncepti: koncept (sifra i ime) i dali grupata korisnici ima
''' privilegija za nego (D/N). Klucot e grupa + koncept; zapisot se podiga koga klucot e polen.
''' </summary>
Public Class BazaPrivKoncept
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised only through DodatnoRaise, after every load; DrugoReset here raises nothing.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' The key has two parts: the group code and the concept.
    ''' </summary>
    Private bSifra_GrKor As String = ""
    Private bKoncept As String = ""
    Private bImeKoncept As String = ""
    Private bDozvola As String = ""

    Public Overrides Function InternoIme() As String
        Return "PrivKoncept"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_GrKor = ""
        bKoncept = ""
    End Sub

    ''' <summary>
    ''' Leaves the key as it is, so a missing key becomes a new record that keeps both parts.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeKoncept = ""
        bDozvola = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Both key parts always come from the fields, for load, save and delete alike.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand, ByVal Proc As String)
        With MojCmd
            .CommandText = Proc
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_GrKor", bSifra_GrKor))
            .Parameters.Add(New SqlParameter("@Koncept", bKoncept))
        End With
    End Sub

    ''' <summary>
    ''' SebePodigni is ignored; the key is always taken from the fields.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        ParamKluc(MojCmd, "arh_PodigniPrivKoncept")
    End Sub

    ''' <summary>
    ''' DaliSifra is ignored because the key is never read from the row.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        bImeKoncept = Konv.ObjVoStr(sqlRead.Item("ImeKoncept")).Trim
        bDozvola = Konv.ObjVoStr(sqlRead.Item("Dozvola")).Trim
    End Sub

    ''' <summary>
    ''' Update uses this too, so arh_ZacuvajPrivKoncept receives the key, the name and Dozvola for
    ''' both insert and update.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        ParamKluc(MojCmd, "arh_ZacuvajPrivKoncept")
        MojCmd.Parameters.Add(New SqlParameter("@ImeKoncept", bImeKoncept))
        MojCmd.Parameters.Add(New SqlParameter("@Dozvola", bDozvola))
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        ParamNov(MojCmd)
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        ParamKluc(MojCmd, "arh_BrisiPrivKoncept")
    End Sub

    ''' <summary>
    ''' GledajBroj is ignored; both parts must be non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return bSifra_GrKor <> "" AndAlso bKoncept <> ""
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
            ' Once the key is complete, every set reloads, even with the same value. A completed
            ' load clears Cepnat and replaces unsaved ImeKoncept and Dozvola values. Value must
            ' not be Nothing, since Trim is called on it.
            bSifra_GrKor = Value.Trim
            KlucPromenet()
        End Set
    End Property
    Public Property Koncept() As String
        Get
            Return bKoncept
        End Get
        Set(ByVal Value As String)
            bKoncept = Value.Trim
            KlucPromenet()
        End Set
    End Property
    Public Property ImeKoncept() As String
        Get
            Return bImeKoncept
        End Get
        Set(ByVal Value As String)
            ' The trimmed value is compared with the stored one, so only a real change sets
            ' Cepnat.
            If Value.Trim <> bImeKoncept Then
                bImeKoncept = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Dozvola() As String
        Get
            Return bDozvola
        End Get
        Set(ByVal Value As String)
            If Value.Trim <> bDozvola Then
                bDozvola = Value.Trim
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region
End Class
