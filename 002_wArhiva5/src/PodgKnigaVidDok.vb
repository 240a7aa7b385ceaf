''' <summary>
''' Gathers report parameters on a form and hands them to IzvIzvestai.KnigaVidDok: a start and end
''' date, an ArhVidDokum code, and an optional second date range limited by a checkbox. DrugoLoad
''' sets that second range to the current year and ticks chSite. Editing either date of that range
''' unticks it. IzvrsiPrikaz passes the second range only when chSite is unticked, and first checks
''' that the main dates fall in the same year.
''' </summary>
Public Class PodgKnigaVidDok

    Private GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        lblDatumOD = New Label
        lblDatumDO = New Label

        txtDatumOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatumDO = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblSif_VidDok = New Label
        lblImeVidDok = New Label
        txtSif_VidDok = New TugaSifra("ArhVidDokum", 2, lblImeVidDok, GreskaProv)


        lblOd = New Label
        lblDo = New Label
        ' This second date pair is separate from txtDatumOd/txtDatumDO; chSite decides whether it
        ' reaches the report.
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        chSite = New OpstCheckBox
        lblch = New Label

        '-----------------------------------------------------------------

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    '%% DA LI FORMATA MOZE DA SE PREKINE VO KONSTRUKTOR
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeInterno() As String

        Return ImeNaUserot & ""

    End Function


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, fontTekNum, 9, 880) '9
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(1)
        DodPoleMe("m-datumod", 8, lblDatumOD, txtDatumOd)
        DodPoleMe("m-datumdo", 8, lblDatumDO, txtDatumDO)

        DodPoleOpisMe("m-sifviddok", 6, lblSif_VidDok, txtSif_VidDok, lblImeVidDok, 30)
        DodPoleMe("m-dat_vaznost", 8, lblOd, txtOd)
        ' txtDo goes to the right of txtOd and shares label lblOd, so the pair reads as one range.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()

        txtDatumOd.Value = DatVre.PrvDatumGod(Now)
        ActiveControl = txtDatumOd
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' The range ends one day before the same date next year, which is the last day of the
        ' current year.
        txtDo.Value = DatVre.PrvDatumGod(Now).AddYears(1).AddDays(-1)
        ' This is set after the two dates because setting them fires txtOd_ValueChanged, which
        ' unticks chSite. Set last, the box stays ticked.
        chSite.Checked = True


        IminjataPostavi()

    End Sub


    Private Sub IminjataPostavi()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return ZgolemenaVisina(2.9)

    End Function

    Protected Overrides Sub NaknPoPotv()

        ActiveControl = txtDatumOd

    End Sub


    Protected Overrides Sub IzvrsiPrikaz()

        Dim DatDo As String
        Dim DatOd As String

        ' While chSite is ticked, DatOd and DatDo stay Nothing and are passed to the report that
        ' way.
        If chSite.Checked = False Then
            DatOd = txtOd.Text
            DatDo = txtDo.Text
        End If

        If UnvFunkcii.DaliIstaGodina(txtDatumOd.Value, txtDatumDO.Value) = False Then

            Msg.Por("IstaGodina")
            Exit Sub

        End If


        IzvIzvestai.KnigaVidDok(KadeIzv, txtDatumOd.Value, txtDatumDO.Value, txtSif_VidDok.Text, DatOd, DatDo)


    End Sub

    ''' <summary>
    ''' Any change to either date of the second range unticks chSite, so the edited range is used on
    ''' the next run.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

        chSite.Checked = False

    End Sub


    '***************
    '*** MENI LEVO
    '***************
    Protected Overrides Function DefMeniLevo() As String()

        ' Same side menu list as the other report form; the first entry is empty.
        Return New String() {"", "a-vlizl", "a-prisutnost", "a-popravivlizl", "a-rabkalendar", "a-pregvlzil", "a-rekapsati", "a-edenkod", "h-F8p", "h-F11", "h-F12"}

    End Function

End Class
