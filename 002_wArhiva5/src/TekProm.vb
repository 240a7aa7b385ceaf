''' <summary>
''' Tekovni postavki na ekranite: fontovi, gustina na maskite, sredeni sifri.
''' </summary>
Public Module TekProm
    Public fontTek As String = "Tahoma"
    Public fontTekNum As String = "Tahoma"
    Public fontTekLat As String = "Arial"
    Public fontGol As Single = 9

    Public Enum TipoviMaski
        Mala
        Sredna
        Gusta
    End Enum

    ''' <summary>Sifra dopolneta so nuli odlevo do Dolzina ("5", 2 dava "05"); prazna ostanuva prazna.</summary>
    Public Function SrediSifra(ByVal Sifra As String, ByVal Dolzina As Integer) As String
        If Sifra Is Nothing OrElse Sifra.Trim = "" Then Return ""
        Return Sifra.Trim.PadLeft(Dolzina, "0"c)
    End Function
End Module
