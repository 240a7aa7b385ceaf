''' <summary>
''' Postavki na rabotnata stanica (My.Settings na proektot).
''' </summary>
Public Class Zemi
    ''' <summary>Postavka so toa ime; "" ako ja nema.</summary>
    Public Shared Function ZemiKonfig(ByVal Kod As String) As String
        ' Searches all defined settings by name, ignoring case, so "patekascan" finds PatekaScan;
        ' the value is then read under its exact name.
        For Each p As System.Configuration.SettingsProperty In My.Settings.Properties
            If String.Equals(p.Name, Kod, StringComparison.OrdinalIgnoreCase) Then Return Konv.ObjVoStr(My.Settings(p.Name))
        Next
        ' An unknown name gives "" instead of the exception the My.Settings indexer would raise.
        Return ""
    End Function

    ''' <summary>
    ''' Reads the current in-memory setting, so a value set in PromTekOpcii is seen immediately.
    ''' </summary>
    Public Shared ReadOnly Property JazikIzv() As String
        Get
            Return My.Settings.JazikIzv
        End Get
    End Property

    Public Shared ReadOnly Property MeniProdMatDok() As String
        Get
            Return My.Settings.MeniProdMatDok
        End Get
    End Property

    Public Shared ReadOnly Property VerServer() As String
        Get
            Return My.Settings.VerServer
        End Get
    End Property
End Class
