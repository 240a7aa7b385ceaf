''' <summary>Delovodnik za period (od - do datum).</summary>
Public Class PodgDelovodnik
    Inherits PodgOpst

    Private lblDatumOD As New Label
    Private lblDatumDO As New Label
    Private txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDO As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
    End Sub

    ''' <summary>
    ''' True lets Esc close the form.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("", 110, fontTekNum, 9, 600)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NadoluTekMe(0.5)
        DodPoleMe("m-datumod", 8, lblDatumOD, txtDatumOd)
        DodPoleMe("m-datumdo", 8, lblDatumDO, txtDatumDO)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' The period defaults to the range from the date DatVre.PrvDatumGod gives for now up to
        ' today.
        txtDatumOd.Value = DatVre.PrvDatumGod(Now)
        txtDatumDO.Value = Today
        ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After each report the focus returns to the start date, ready for the next period.
        ActiveControl = txtDatumOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' A blank date field passes Konv.DefDatum through Value.
        IzvIzvestai.Delovodnik(KadeIzv, txtDatumOd.Value, txtDatumDO.Value)
    End Sub

End Class
