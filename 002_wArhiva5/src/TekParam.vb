Imports System.Data.SqlClient

''' <summary>
''' Parametri na firmata od konfiguraciskata tabela vo bazata (se citaat po najavata so Podigni).
''' </summary>
Public Class TekParam
    ''' <summary>
    ''' Every column of the configuration row is stored under its column name, trimmed; lookups
    ''' ignore letter case.
    ''' </summary>
    Private Shared Polinja As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Shared Drzava As String = "MK"
    Public Shared DelovGod As String = ""
    Public Shared DaliFtp As String = "N"
    Public Shared ResetirajPodvid As String = "N"
    Public Shared StazVoMeseci As String = "N"
    Public Shared DefTimeOutIzv As Integer = 60

    ''' <summary>Vrednosta na poleto od konfiguracijata; "" ako go nema.</summary>
    Public Shared Function ZemiStr(ByVal Kod As String) As String
        Dim Vred As String = Nothing
        ' An unknown column name gives "".
        If Polinja.TryGetValue(Kod, Vred) Then Return Vred
        Return ""
    End Function

    Private Shared Function Pole(ByVal Kod As String, ByVal Inaku As String) As String
        Dim Vred As String = ZemiStr(Kod)
        ' An empty value is treated like a missing column, so the default applies.
        If Vred = "" Then Return Inaku
        Return Vred
    End Function

    ''' <summary>Go cita redot od konfiguracijata (arh_ZemiKonfig) na otvorenata cn.</summary>
    Public Shared Sub Podigni()
        Dim MojCmd As New SqlCommand("arh_ZemiKonfig", cn)
        MojCmd.CommandType = CommandType.StoredProcedure
        ' Cleared before reading, so when the procedure returns no row, no values from an earlier
        ' call remain and every field falls back to its default.
        Polinja.Clear()
        Using r As SqlDataReader = MojCmd.ExecuteReader()
            ' Only the first row is read; any further rows are ignored.
            If r.Read() Then
                For i As Integer = 0 To r.FieldCount - 1
                    Polinja(r.GetName(i)) = Konv.ObjVoStr(r(i)).Trim
                Next
            End If
        End Using
        Drzava = Pole("Drzava", "MK")
        DelovGod = Pole("DelovGod", "")
        DaliFtp = Pole("DaliFtp", "N")
        ResetirajPodvid = Pole("ResetirajPodvid", "N")
        StazVoMeseci = Pole("StazVoMeseci", "N")
        ' The text is converted with Konv.TxtVoInt; when the column is absent or empty, the string
        ' "60" is converted.
        DefTimeOutIzv = Konv.TxtVoInt(Pole("DefTimeOutIzv", "60"))
    End Sub
End Class
