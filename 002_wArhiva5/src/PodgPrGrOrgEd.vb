''' <summary>Pregledi po grupi: KojPreg "Kor" = korisnicite po grupi.</summary>
Public Class PodgPrGrOrgEd
    Inherits PodgOpst

    Public KojPreg As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    ''' <summary>
    ''' Always returns True for this screen.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("", 40, fontTekNum, 9, 600)
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Only the exact, case-sensitive value "Kor" produces output, sent to KadeIzv; any other
        ' KojPreg leaves the report empty.
        If KojPreg = "Kor" Then IzvIzvestai.PregGrKor(KadeIzv)
    End Sub

End Class
