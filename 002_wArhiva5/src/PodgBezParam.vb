''' <summary>Pecatenje na sifrarnik bez parametri: samo izborot kade odi pregledot.</summary>
Public Class PodgBezParam
    Inherits PodgOpst

    ''' <summary>
    ''' Passed with the chosen destination to IzvMatic.PregledMatic.
    ''' </summary>
    Private KodTabela As String

    Public Sub New(ByVal KodTabela As String, ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        Me.KodTabela = KodTabela
    End Sub

    ''' <summary>
    ''' True lets Esc close this form.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' Only the form's general data is drawn; there are no parameter fields.
        OpstiPodatociForma("", 40, fontTekNum, 9, 600)
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        IzvMatic.PregledMatic(KadeIzv, KodTabela)
    End Sub

End Class
