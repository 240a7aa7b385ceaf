' Maps one record, keyed by Sifra_Oe and Rbr_Potpis with the single data field Sifra_rab, onto the
' arh_ stored procedures for insert, update, delete and load. It does this by filling the text and
' parameters of a supplied SqlCommand. Setting either key property reloads the record as soon as
' Sifra_Oe is nonzero, and each load raises DodeliOdObj so listeners can pick up the new values.
' Smesti copies a read row back into the fields.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaArhDefPotpis
	Inherits BazaOpstObj
	
    ''' <summary>
    ''' Raised after DrugoReset, from DodatnoRaise, and after each load through Podigni or
    ''' SebePodigni, whether or not the load succeeded.
    ''' </summary>
    Event DodeliOdObj()

    Dim bSifra_Oe As Int32
    Dim bRbr_Potpis As Int32

    Dim bSifra_Rab As Int32

	
    Public Sub New()
        MyBase.New()
    End Sub
	
    Public Overrides Function InternoIme() As String
        Return "ArhDefPotpis"
    End Function
	
    Protected Overrides Sub KlucReset()
        bSifra_Oe = 0
        bRbr_Potpis = 0
    End Sub

    ''' <summary>
    ''' Only Sifra_Oe is taken from the string; Rbr_Potpis keeps whatever value it had.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oe = Konv.ObjVoInt(Sifra)
    End Sub

    Public Overrides Sub DrugoReset()
        bSifra_Rab = 0
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "arh_ZacuvajArhDefPotpis"
            ParamOpst(MojCmd)
        End With
    End Sub
	
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "arh_IzmeniArhDefPotpis"
            ParamOpst(MojCmd)
        End With
    End Sub
	
    ''' <summary>
    ''' Parameters are cleared first so a reused command carries no earlier ones. Insert and update
    ''' send the same three values.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlParameter("@Sifra_rab", bSifra_Rab))
        End With
    End Sub
	
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "arh_BrisiArhDefPotpis"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean

        Dim NeZadadenoVr As String = resTek.GetString("nevneseno")
        Dim PoleVr As String = resTek.GetString("pole")
        Dim Poraka As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only Sifra_Oe is checked, so a zero Rbr_Potpis or Sifra_rab passes.
        If bSifra_Oe = 0 Then Poraka = resTek.GetString("m-satimes")

        If Poraka <> "" Then
            NasaGreska.Poraka = NeZadadenoVr & PoleVr & Poraka
            Return False
        End If

        Return True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        Try

            ' Key columns are read only when DaliSifra is set, so a load can refresh Sifra_rab
            ' without touching the key.
            If DaliSifra Then
                ' A failed read only shows a message box, and Sifra_rab is then not read.
                bSifra_Oe = System.Convert.ToInt32(sqlRead.Item("Sifra_Oe"))
                bRbr_Potpis = System.Convert.ToInt32(sqlRead.Item("Rbr_Potpis"))
            End If

            bSifra_Rab = Konv.ObjVoInt(sqlRead.Item("Sifra_rab"))

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd
            .CommandText = "arh_PodigniArhDefPotpis"
            .Parameters.Clear()
            ' Both branches bind the same two fields and differ only in the spelling of the second
            ' parameter name.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If

        End With

    End Sub

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Rbr_Potpis", bRbr_Potpis))
            .Parameters.Add(New SqlParameter("@Sifra_Oe", bSifra_Oe))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Rbr_Potpis", bRbr_Potpis))
            .Parameters.Add(New SqlParameter("@SIfra_oe", bSifra_Oe))
        End With

    End Sub

    ''' <summary>
    ''' GledajBroj is not used and Rbr_Potpis may be zero, so the key counts as complete once
    ''' Sifra_Oe is nonzero.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        If bSifra_Oe = 0 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Assigns both key parts to the fields directly, so the property setters do not trigger an
    ''' extra load. It then loads and raises DodeliOdObj whatever the result.
    ''' </summary>
    Public Overloads Function Podigni(ByVal pSifra_Oe As Int32, ByVal pRbr_Potpis As Int32, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        bSifra_Oe = pSifra_Oe
        bRbr_Potpis = pRbr_Potpis
        Dim tmp As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return tmp

    End Function

    ''' <summary>
    ''' Error details land in a local and are dropped, and the setters that call this ignore the
    ''' returned Boolean.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim tmpGreska As Greski
        Dim tmp As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, tmpGreska)
        RaiseEvent DodeliOdObj()
        Return tmp
    End Function

    Public Property Sifra_Oe() As Int32
        Get
            Sifra_Oe = bSifra_Oe
        End Get
        Set(ByVal Value As Int32)
            bSifra_Oe = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Rbr_Potpis() As Int32
        Get
            Rbr_Potpis = bRbr_Potpis
        End Get
        Set(ByVal Value As Int32)
            bRbr_Potpis = Value
            ' Example: with Sifra_Oe at 0, setting Rbr_Potpis to 3 only stores it. Setting
            ' Sifra_Oe to 7 afterwards loads with key 7 and 3.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Sifra_rab() As Int32
        Get
            Sifra_rab = bSifra_Rab
        End Get
        Set(ByVal Value As Int32)
            ' Assigning the current value returns early, so ObrabCepnat runs only on a real
            ' change.
            If Value = bSifra_Rab Then Exit Property

            bSifra_Rab = Value
            ObrabCepnat(True)
        End Set
    End Property

End Class
