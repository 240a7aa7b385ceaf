' Edits one BazaKomint partner record in a form with two tabs: general data in text boxes, and a
' grid of bank accounts. The form is filled from the object whenever it raises DodeliOdObj or
' OdPocetok resets it. Each text box copies its text back to the object on Validated. The bank
' grid is rebuilt from KBankiSite on every fill and gathered back into a new array in
' DrugoProveriAkc, which also sets ImaBanka. bGridAktiven records whether focus is inside the
' grid, so that MozePreviewNavig can turn off record navigation while rows are being edited.
Partial Public Class MaskKomint

    ''' <summary>
    ''' Set True when txtSifBan, txtZSmetka or txtImeKor gets focus, and reset to False on every tab
    ''' change.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private WithEvents Moikomint As BazaKomint
    ''' <summary>
    ''' Cleared by OdPocetok; while True, DrugoProveriAkc shows a message and rejects the record.
    ''' </summary>
    Private PonistiPriPotvrda As Boolean = False

    '*******************************************
    'Ime: MaskKomint
    'Opis: Konstruktor za klasata
    '*******************************************

    Public Sub New(ByVal LokObj As BazaKomint, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Moikomint = LokObj
        ' The designer's txtSifra is replaced by a Kluc bound to Moikomint and the four navigation
        ' buttons. This needs InitializeComponent to have created the buttons and Moikomint to be
        ' assigned first. Its length of 6 matches the layout width given to the field in
        ' NacrtajEkran.
        txtSifra = New Kluc("Komint", 6, Moikomint, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    '*******************************************
    'Ime: NacrtajEkran
    'Opis: Ja crta ekranot
    '*******************************************

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim FormFnt As New Font(TekProm.fontTekNum, 10)
        Dim GridFnt As New Font(TekProm.fontTek, 10)

        OpstiPodatociForma("meni-komint", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovTabCelAnchorGore(MojTabCel, 440)

        NovTabEden("p-osn_pod", MojTabOsnPod, MojTabCel)
        NovContainer(MojTabOsnPod)
        KonfPrvGoreY = 5
        NovGroup(grboxOsn)

        DodPole("m-sifkomint", 6, Me.lblSifra, txtSifra)
        DodPole("m-imekomint", 30, Me.lblIme, txtIme)
        DodPole("m-adresa", 30, Me.lblAdresa, txtAdresa)
        DodPole("m-posta", 5, Me.lblPosta, txtPosta)
        DodPole("m-mesto", 15, Me.lblMesto, txtMesto)
        DodPole("m-danbr", 13, Me.lblDanocen, txtDanocen)
        ' When the parameter kom_banki_sifr is "D", the four single-bank boxes are not laid out,
        ' and bank data is entered only through the grid on the second tab.
        If TekParam.ZemiStr("kom_banki_sifr") <> "D" Then
            DodPole("m-banka", 15, Me.lblBanka, txtBanka)
            DodPole("m-smetka", 16, Me.lblSmetka, txtSmetka)
            DodPole("m-banka2", 16, Me.lblBanka2, txtBanka2)
            DodPole("m-smetka2", 16, Me.lblSmetka2, txtSmetka2)
        End If
        DodPole("m-zemja", 15, Me.lblZemja, txtZemja)
        DodPoleDesno("matbr", 15, Me.lblMatBr, txtMatBr)
        DodPole("m-tel", 15, Me.lblTelefon, txtTelefon)
        DodPoleDesno("m-fax", 15, Me.lblFaks, txtFaks)
        DodPole("m-web", 20, Me.lblWebStrana, txtWebStrana)
        ZavrsiGroup(750)

        NovTabEden("m-banka", MojTabBanki, MojTabCel)
        NovContainer(MojTabBanki)
        NovBezGroup()
        lstBanki = New NasLstEd("lpop", 12, 20, 510, 300, Nothing, True, FormFnt, GridFnt)
        With lstBanki
            .PocniCrtanje()
            ' The keys "Sifra", "m-smetka" and "p-korisnik" are the names DrugoProveriAkc passes
            ' to Pole when reading rows back, so renaming a key breaks saving. The "Ime" column is
            ' not read back.
            .DodajKolona("Sifra", modPrv.resTek.GetStrRob("m-sifra"), txtSifBan, 75, False, Nothing)
            .DodajKolona("Ime", modPrv.resTek.GetStrRob("p-ime_banka"), txtImeBan, 170, True, Nothing)
            .DodajKolona("m-smetka", modPrv.resTek.GetStrRob("m-smetka"), txtZSmetka, 145, False, Nothing)
            .DodajKolona("p-korisnik", modPrv.resTek.GetStrRob("p-korisnik"), txtImeKor, 200, False, Nothing)
            ' Starts the grid with a single empty row for input; DodeliBankiStavki also appends
            ' one after the loaded rows.
            .DodajRedica()
            .ZavrsiCrtanje()
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            ' Handlers are attached before Pocni so that the first focus on a grid editor already
            ' sets bGridAktiven.
            DodajHandleri()
            .Pocni()
        End With
        lstBanki.MozeBrisenjeRed = True
        MojTabBanki.Controls.AddRange(New Control() {lstBanki, txtSifBan, txtImeBan, txtZSmetka, txtImeKor})
        ZavrsiNovBezGroup()
    End Sub

    Private Sub DodajHandleri()
        AddHandler txtSifBan.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtZSmetka.Enter, AddressOf Me.Pole_Enter1
        AddHandler txtImeKor.Enter, AddressOf Me.Pole_Enter1
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Blocks record navigation preview while a grid editor has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Lets the grid move to any new row without a check.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal Red As Integer) As Boolean
        Return True
    End Function

    '*******************************************
    'Ime: DrugoLoad
    'Opis: Ja crta ekranot
    '*******************************************

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra
        Width = 800
        ' The form is widened to 800 here, and the right-hand column (registration number and fax)
        ' is moved 50 pixels to use the extra room.
        lblMatBr.Left += 50
        txtMatBr.Left += 50
        lblFaks.Left += 50
        txtFaks.Left += 50
    End Sub

    '*******************************************
    'Ime: OdPocetok
    '*******************************************

    Protected Overrides Sub OdPocetok()
        ' Resets the object first so that the fill below shows an empty record, then shows the
        ' general tab with the code box focused if it can be edited.
        Moikomint.Odnovo()
        PonistiPriPotvrda = False
        MoiKomint_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            MojTabCel.SelectedTab = MojTabOsnPod
            ActiveControl = txtSifra
        End If
    End Sub

    '*******************************************
    'Ime: MoiKomint_DodeliOdObj
    '*******************************************

    Private Sub MoiKomint_DodeliOdObj() Handles Moikomint.DodeliOdObj
        With Moikomint
            txtSifra.Text = .Sif_Komint
            txtIme.Text = .Ime_Komint
            txtAdresa.Text = .Adresa
            txtMesto.Text = .Mesto
            txtSmetka.Text = .Smetka
            txtBanka.Text = .Banka
            txtSmetka2.Text = .Smetka2
            txtBanka2.Text = .Banka2
            txtDanocen.Text = .Danocen
            txtPosta.Text = .Posta
            txtZemja.Text = .Zemja
            txtMatBr.Text = .Sopst_Mat
            txtTelefon.Text = .Telefon
            txtFaks.Text = .Fax
            txtWebStrana.Text = .AdrWeb
            DodeliBankiStavki()
        End With
    End Sub

    '*******************************************
    'Ime: DodeliBankiStavki
    '*******************************************

    Private Sub DodeliBankiStavki()
        ' BrojVoGrid is the last index to load; it is -1 when KBankiSite is Nothing, so the loop
        ' does not run. For example, three banks give UBound 2, loop over 0..2, and with the
        ' trailing empty row the grid has 4 rows.
        Dim BrojVoGrid As Integer
        If Moikomint.KBankiSite Is Nothing Then
            BrojVoGrid = -1
        Else : BrojVoGrid = UBound(Moikomint.KBankiSite)
        End If
        ' The list is cleared inside PocniCrtanje/ZavrsiCrtanjeBezFokus, and the no-focus variants
        ' stop the reload from pulling focus into the grid.
        lstBanki.PocniCrtanje()
        lstBanki.BrisiLista()
        For cnt As Integer = 0 To BrojVoGrid
            With Moikomint.KBankiSite(cnt)
                Dim MojiNodovi() As String = {.Sifra_Ban, .ImeBanka, .Smetka, .ImeKor}
                lstBanki.DodajRedica(MojiNodovi)
            End With
        Next
        lstBanki.DodajRedica()
        lstBanki.ZavrsiCrtanjeBezFokus()
        lstBanki.PocniBezFokus()
    End Sub

    '********************************************
    'Ime: DrugoProveriAkc()
    '********************************************
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If PonistiPriPotvrda Then
            Msg.Kazi("nedozv-ovoj-obj", PrefixDaKod + "otkazi-go-podatokot")
            Return False
        End If
        ' Pole takes a 1-based row, hence r + 1. Rows with a blank code are skipped and RbrBan is
        ' renumbered consecutively. For example, codes "A", "", "B" produce two entries with
        ' RbrBan 1 and 2. ImeBanka is not filled from the grid.
        Dim BrRed As Integer = lstBanki.BrojNaRedici - 1, BrojVoGrid As Integer
        Dim NivBanki() As BazaKomint.KBankiStr
        ' An empty array lets UBound return -1 below even when the grid has no rows. In that case
        ' KBankiSite keeps its old value, but ImaBanka still becomes "N".
        ReDim NivBanki(-1)
        If BrRed >= 0 Then
            BrojVoGrid = -1
            For r As Integer = 0 To BrRed
                If lstBanki.Pole("Sifra", r + 1).Trim = "" Then Continue For
                BrojVoGrid += 1
                ReDim Preserve NivBanki(BrojVoGrid)
                With NivBanki(BrojVoGrid)
                    .RbrBan = BrojVoGrid + 1
                    .Sifra_Ban = lstBanki.Pole("Sifra", r + 1).Trim
                    .Smetka = lstBanki.Pole("m-smetka", r + 1).Trim
                    .ImeKor = lstBanki.Pole("p-korisnik", r + 1).Trim
                End With
            Next
            Moikomint.KBankiSite = NivBanki
        End If
        ' ImaBanka is "D" only when at least one grid row had a non-blank code.
        If UBound(NivBanki) > -1 Then
            Moikomint.ImaBanka = "D"
        Else
            Moikomint.ImaBanka = "N"
        End If
        Return True
    End Function
    '********************************************

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' Each Validated handler copies the box text into the matching property as entered,
        ' without trimming or checks. The object is therefore up to date once focus leaves the
        ' field.
        Moikomint.Ime_Komint = txtIme.Text
    End Sub

    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        Moikomint.Adresa = txtAdresa.Text
    End Sub

    Private Sub txtMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        Moikomint.Mesto = txtMesto.Text
    End Sub

    Private Sub txtSmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSmetka.Validated
        Moikomint.Smetka = txtSmetka.Text
    End Sub

    Private Sub txtBanka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBanka.Validated
        Moikomint.Banka = txtBanka.Text
    End Sub

    Private Sub txtSmetka2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSmetka2.Validated
        Moikomint.Smetka2 = txtSmetka2.Text
    End Sub

    Private Sub txtBanka2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBanka2.Validated
        Moikomint.Banka2 = txtBanka2.Text
    End Sub

    Private Sub txtDanocen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanocen.Validated
        Moikomint.Danocen = txtDanocen.Text
    End Sub

    Private Sub txtPosta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosta.Validated
        Moikomint.Posta = txtPosta.Text
    End Sub

    Private Sub txtZemja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZemja.Validated
        Moikomint.Zemja = txtZemja.Text
    End Sub

    Private Sub txtMatBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMatBr.Validated
        Moikomint.Sopst_Mat = txtMatBr.Text
    End Sub

    Private Sub txtTelefon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon.Validated
        Moikomint.Telefon = txtTelefon.Text
    End Sub

    Private Sub txtFaks_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFaks.Validated
        Moikomint.Fax = txtFaks.Text
    End Sub

    Private Sub txtWebStrana_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWebStrana.Validated
        Moikomint.AdrWeb = txtWebStrana.Text
    End Sub

    ''' <summary>
    ''' No entries in the left menu for this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim LokMeni(-1) As String
        Return LokMeni
    End Function

    ''' <summary>
    ''' Returning to the general tab focuses the name if it is editable, otherwise the code.
    ''' Pole_Enter then clears bGridAktiven on any tab switch, so navigation is allowed again after
    ''' leaving the grid tab.
    ''' </summary>
    Private Sub MojTabCel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MojTabCel.SelectedIndexChanged
        If MojTabCel.SelectedTab Is MojTabOsnPod Then
            If txtIme.Enabled AndAlso Not txtIme.ReadOnly Then
                ActiveControl = txtIme
            ElseIf txtSifra.Enabled Then
                ActiveControl = txtSifra
            End If
        End If
        Pole_Enter(Nothing, Nothing)
    End Sub
End Class
