''' <summary>
''' Pairs a display name with a code and a checked flag, as one list entry. Name and code are set
''' only through a constructor and are read-only afterwards.
''' </summary>
Public Class ArrListBox

    Dim sIme As String
    Dim sKod As String
    Dim sCekiran As Boolean

    ''' <summary>
    ''' The checked flag is left at False.
    ''' </summary>
    Public Sub New(ByVal Ime As String, ByVal Kod As String)
        sIme = Ime
        sKod = Kod
    End Sub
    Public Sub New(ByVal Ime As String, ByVal Kod As String, ByVal Cekiran As Boolean)
        sIme = Ime
        sKod = Kod
        sCekiran = Cekiran
    End Sub

    Public ReadOnly Property getIme() As String
        Get
            getIme = sIme
        End Get
    End Property

    Public ReadOnly Property getKod() As String
        Get
            getKod = sKod
        End Get
    End Property

    Public Property Cekiran() As Boolean
        Get
            Cekiran = sCekiran
        End Get
        Set(ByVal Value As Boolean)
            sCekiran = Value
        End Set
    End Property
End Class
