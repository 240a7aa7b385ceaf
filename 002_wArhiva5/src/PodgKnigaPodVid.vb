''' <summary>
''' Gathers report parameters on a form and hands them to IzvIzvestai.KnigaPodVidDok: a start and
''' end date, an ArhPodVidDok code, a Komint code range, a number range and a checked list of OrgEd
''' entries. The constructor creates the field controls, NacrtajEkran places them on pnlLev, and
''' DrugoLoad sizes the list, fills it and sets a default start date. IzvrsiPrikaz checks that both
''' dates fall in the same year before calling the report.
''' </summary>
Public Class PodgKnigaPodVid

    ''' <summary>
    ''' Shared with txtSif_PodVidDok so lookup errors on that field show on this form; its
    ''' ContainerControl is set in NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        ' The fields are assigned here, before InitializeComponent, so the layout calls in
        ' NacrtajEkran get controls that already exist.
        lblDatumOD = New Label
        lblDatumDO = New Label
        lblBrojOd = New Label
        lblBrojDo = New Label

        txtDatumOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatumDO = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblSifra_Oe = New Label
        lblIme_Oe = New Label
        lstSifra_Oe = New OpstChkListBox
        grboxOe = New GroupBox

        lblSif_PodVidDok = New Label
        lblImePodVidDok = New Label
        ' Of the lookup fields, only this one gets GreskaProv; both Komint fields below pass
        ' Nothing.
        txtSif_PodVidDok = New TugaSifra("ArhPodVidDok", 4, lblImePodVidDok, GreskaProv)


        lblKomintOd = New Label
        lblImeKomintOd = New Label
        txtKomintOd = New TugaSifra("Komint", 6, lblImeKomintOd, Nothing)

        lblKomintDo = New Label
        lblImeKomintDo = New Label
        txtKomintDo = New TugaSifra("Komint", 6, lblImeKomintDo, Nothing)

        ' NulaKakoBlank makes a zero number display as empty, so an unset bound is sent to the
        ' report as blank text.
        txtBrojOd = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 5)
        txtBrojDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 5)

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

    Protected Overrides Function ImeIzvestaj() As String

        Return "KNIGA PO PODVIDOVI DOKUMENTI"

    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Without this the ErrorProvider has no form to draw its error icons on.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, fontTekNum, 9, 880) '9
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(1)
        DodPoleMe("m-datumod", 8, lblDatumOD, txtDatumOd)
        DodPoleMe("m-datumdo", 8, lblDatumDO, txtDatumDO)

        DodPoleOpisMe("m-sifpodviddok", 6, lblSif_PodVidDok, txtSif_PodVidDok, lblImePodVidDok, 30)
        DodPoleOpisMe("m-komintod", 6, lblKomintOd, txtKomintOd, lblImeKomintOd, 10)
        DodPoleOpisMe("m-komintdo", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)

        DodPoleMe("m-broj_od", 6, lblBrojOd, txtBrojOd)
        DodPoleMe("m-broj_do", 6, lblBrojDo, txtBrojDo)

        ZavrsiNovBezGroup()
        ' The OrgEd list sits in its own group box under the fields above, closed at width 390.
        NovGroup(grboxOe, pnlLev, "m-sifoe")
        DodPole("", 5, lblSifra_Oe, lstSifra_Oe)
        ZavrsiGroup(390)

        NovContainer(pnlDesen)
        DefContainer()


    End Sub

    Protected Overrides Sub DrugoLoad()

        ' These sizes are set after layout, so they replace whatever NacrtajEkran gave the list
        ' and its group.
        lstSifra_Oe.Width = 205
        lstSifra_Oe.Height = 100
        grboxOe.Height = 120


        lstSifra_Oe.PopolniLista("OrgEd")

        ' Only the start date gets a default, the first day of the current year; the end date
        ' keeps its constructed value.
        txtDatumOd.Value = DatVre.PrvDatumGod(Now)

        ActiveControl = txtDatumOd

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

        Dim BrCekirani As Integer

        ' Both dates must be in the same year; otherwise the "IstaGodina" message is shown and no
        ' report runs.
        If UnvFunkcii.DaliIstaGodina(txtDatumOd.Value, txtDatumDO.Value) = False Then

            Msg.Por("IstaGodina")
            Exit Sub

        End If


        Dim sOe As String = lstSifra_Oe.DajCekiraniPoNovo

        Dim ImeCek As String = ""

        BrCekirani = lstSifra_Oe.KolkuImaCekirani

        ' With 0, 1 or 2 entries checked, the report caption uses their names; with 3 or more it
        ' uses DajCekirani instead.
        If BrCekirani < 3 Then
            ImeCek = lstSifra_Oe.DajImeCekirani
        Else
            ImeCek = lstSifra_Oe.DajCekirani
        End If


        ' The code and range fields go to the report as raw text, so empty fields arrive as empty
        ' strings.
        IzvIzvestai.KnigaPodVidDok(KadeIzv, txtDatumOd.Value, txtDatumDO.Value, txtSif_PodVidDok.Text, _
        sOe, ImeCek, txtKomintOd.Text, txtKomintDo.Text, txtBrojOd.Text, txtBrojDo.Text)

    End Sub


    '***************
    '*** MENI LEVO
    '***************
    Protected Overrides Function DefMeniLevo() As String()

        ' Side menu entries; the first is empty, then "a-" and "h-" keys.
        Return New String() {"", "a-vlizl", "a-prisutnost", "a-popravivlizl", "a-rabkalendar", "a-pregvlzil", "a-rekapsati", "a-edenkod", "h-F8p", "h-F11", "h-F12"}

    End Function

End Class
