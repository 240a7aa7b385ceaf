''' <summary>
''' Izvestuvanje na korisnikot od edna forma: kolku e opasno (Nivo) i sto moze da napravi (DodOpc).
''' </summary>
Public Class JaviPor
    Public Enum OpasNivo
        Pregled
    End Enum

    Public Enum JaviDodOpc
        Prekin
    End Enum

    Public ReadOnly Nivo As OpasNivo
    Public ReadOnly Forma As Form
    Public ReadOnly DodOpc As JaviDodOpc

    Public Sub New(ByVal Nivo As OpasNivo, ByVal Forma As Form, ByVal DodOpc As JaviDodOpc)
        Me.Nivo = Nivo
        Me.Forma = Forma
        Me.DodOpc = DodOpc
    End Sub
End Class
