Imports System.IO
Imports System.Reflection
Imports wArhiva5

''' <summary>
''' Archive documents (issue 6): the entry form MaskArhDokumenti over BazaArhDokumenti as
''' MeniAktSite.MeniAkt opens it, with its picture, attached files (database and FTP) and links;
''' the fill run; the report drill-down; the viewer given G=/B=/P=. Year 2091 is theirs alone.
''' </summary>
<TestFixture>
Public Class ArhDokumentiTests
    Private Const God As Integer = 2091
    Private Shared ReadOnly Papka As String = Path.Combine(Path.GetTempPath(), "arhdok-tests")
    Private Shared ReadOnly FtpPapka As String = If(Environment.GetEnvironmentVariable("ARHIVA_FTP_DIR"), "/tmp/arhiva-ftp")
    Private Shared ReadOnly FtpPateka As String = "ftp://127.0.0.1:" & If(Environment.GetEnvironmentVariable("ARHIVA_FTP_PORT"), "2121") & "/arhdok/"

    <OneTimeSetUp>
    Public Sub Podgotvi()
        TestForma.Pocni()
        Directory.CreateDirectory(Papka)
        Directory.CreateDirectory(Path.Combine(FtpPapka, "arhdok"))
        modPrv.PatekaExe = Path.GetDirectoryName(GetType(MaskArhDokumenti).Assembly.Location) & Path.DirectorySeparatorChar
        Sql("DELETE FROM OrgEd WHERE Sifra_Oe = 701")
        Sql("INSERT INTO OrgEd (Sifra_Oe, ImeOE) VALUES (701, @p0)", "Архива ОЕ")
        Sql("DELETE FROM Komint WHERE Sif_Komint = 701")
        Sql("INSERT INTO Komint (Sif_Komint, Ime_Komint) VALUES (701, @p0)", "Тест купувач")
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok = '70'")
        Sql("INSERT INTO ArhVidDokum (Sif_VidDok, ImeVidDok) VALUES ('70', @p0)", "Договори")
        Sql("DELETE FROM ArhPodVidDok WHERE Sif_PodVid = '7001'")
        Sql("INSERT INTO ArhPodVidDok (Sif_PodVid, ImePodVid, Sif_VidDok, Trajnost) VALUES ('7001', @p0, '70', 5)", "Закуп")
        Sql("DELETE FROM ArhSostDok WHERE Sif_SostDok = 71")
        Sql("INSERT INTO ArhSostDok (Sif_SostDok, ImeSostDok) VALUES (71, @p0)", "Во архива")
    End Sub

    <SetUp>
    Public Sub Isprazni()
        For Each t As String In New String() {"Arh_Dokumenti", "Arh_DocSlika", "Arh_DrugiDoc", "Arh_DokrVrska"}
            Sql("DELETE FROM " & t & " WHERE Delov_God = " & God)
        Next
        Sql("DELETE FROM KonfArhDozvBr WHERE Sifra_GrKor = 'db_owner' OR Sifra_Oe = 701")
        Korisnik.OdrGrupaKorisnici = "db_owner"
    End Sub

    <OneTimeTearDown>
    Public Sub Vrati()
        Sql("UPDATE Konfig SET DelovGod = YEAR(CURDATE()), SlikaDocPodigni = 'B', ArhivaSoCFMA = 'D', DaliFtp = 'N', patekaFtp = '', username = '', pass = ''")
        TekParam.Podigni()
    End Sub

    ''' <summary>The entry form as MeniAkt opens it, with the configuration's modes.</summary>
    Private Function Otvori(ByVal Mod1 As String, Optional ByVal Ftp As String = "N") As MaskArhDokumenti
        Sql("UPDATE Konfig SET DelovGod = " & God & ", SlikaDocPodigni = @p0, ArhivaSoCFMA = 'D', DaliFtp = @p1, patekaFtp = @p2, username = 'arhiva', pass = 'arhiva'", Mod1, Ftp, FtpPateka)
        TekParam.Podigni()
        Return OtvoriMaska(New MaskArhDokumenti(New BazaArhDokumenti, "a-arhdokumenti"))
    End Function

    Private Shared Function Txt(ByVal f As Form, ByVal Ime As String) As TextBox
        Return Pole(Of TextBox)(f, Ime)
    End Function

    ''' <summary>A key pressed in a control, as its KeyDown handlers receive it.</summary>
    Private Shared Sub Pritisni(ByVal c As Control, ByVal Kopce As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {New KeyEventArgs(Kopce)})
        Osvezi()
    End Sub

    Public Shared Sub Slikaj(ByVal f As Form, ByVal Ime As String)
        Osvezi()
        Process.Start("import", "-window root /tmp/dok-" & Ime & ".png").WaitForExit()
    End Sub

    <Test>
    Public Sub VnesIzmenaBrisenje()
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi, Predmet) VALUES (" & God & ", 5, 1, 'prv')")
        Dim f = Otvori("N")
        Assert.AreEqual(God.ToString(), Txt(f, "txtDelovGod").Text)
        Assert.IsTrue(Txt(f, "txtDelovGod").ReadOnly)
        Assert.AreEqual("6", Txt(f, "txtArhBroj").Text)
        Vnesi(f, "txtArhBroj", "5")
        Assert.AreEqual("2", Txt(f, "txtPodBroevi").Text)
        Vnesi(f, "txtPodBroevi", "2")
        Vnesi(f, "txtPredmet", "Договор за закуп")
        Vnesi(f, "txtDatumDok", "15.03.2091")
        Vnesi(f, "txtImeLice", "Петре")
        Vnesi(f, "txtSifra_Kup", "701")
        Assert.AreEqual("Тест купувач", Pole(Of Label)(f, "lblImeKup").Text)
        Vnesi(f, "txtBrojDok", "12/91")
        Vnesi(f, "txtSifra_Oe", "701")
        Vnesi(f, "txtSif_PodVidDok", "7001")
        Assert.AreEqual(Date.Today.AddYears(5).ToString("dd.MM.yyyy"), Txt(f, "txtVaznost_Dok").Text)
        Vnesi(f, "txtBr_ListaDok", "3")
        Vnesi(f, "txtIznos_Dok", "1500.50")
        Vnesi(f, "txtSif_SostDok", "71")
        Vnesi(f, "txtTraenDok", "D")
        Vnesi(f, "txtPatekaDok", "/arhiva/dogovor.pdf")
        Vnesi(f, "txtVaznost_Dok", "31.12.2099")
        Slikaj(f, "vnes")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_Dokumenti WHERE Delov_God = @p0 AND Arh_Broj = 5 AND PodBroevi = 2 AND Predmet = @p1 AND Datum_Dok = '2091-03-15' AND Ime_Lice = @p2 AND Sifra_Kup = 701 AND BrojDok = '12/91' AND Sifra_Oe = 701 AND Sif_PodVid = '7001' AND Br_Lista_Dok = 3 AND Iznos_Dok = 1500.50 AND Sif_SostDok = 71 AND Traen_Dok = 'D' AND Vaznost_Dok = '2099-12-31' AND PatekaDok = '/arhiva/dogovor.pdf'", God, "Договор за закуп", "Петре"))
        Assert.AreEqual("", Txt(f, "txtPredmet").Text)

        Vnesi(f, "txtArhBroj", "5")
        Vnesi(f, "txtPodBroevi", "2")
        Assert.AreEqual("Договор за закуп", Txt(f, "txtPredmet").Text)
        Assert.AreEqual("Во архива", Pole(Of Label)(f, "lblImeSostDok").Text)
        Assert.AreEqual("31.12.2099", Txt(f, "txtVaznost_Dok").Text)
        Vnesi(f, "txtPredmet", "Анекс")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("Анекс", Sql("SELECT Predmet FROM Arh_Dokumenti WHERE Delov_God = @p0 AND Arh_Broj = 5 AND PodBroevi = 2", God))

        Vnesi(f, "txtArhBroj", "5")
        Vnesi(f, "txtPodBroevi", "2")
        Odgovori(DialogResult.Yes, Sub() Assert.IsTrue(f.Brisi()))
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_Dokumenti WHERE Delov_God = @p0 AND Arh_Broj = 5 AND PodBroevi = 2", God))
        f.Close()
    End Sub
    ''' <summary>
    ''' The group's allowed number replaces the offered one; another number is refused with
    ''' p-nemapriv and the form starts over; a group other than db_owner without a list may use none.
    ''' </summary>
    <Test>
    Public Sub DozvoleniBroeviNaGrupata()
        Sql("INSERT INTO KonfArhDozvBr (Sifra_GrKor, Sifra_Oe, Delov_God, Arh_Broj) VALUES ('arhgr1', 701, @p0, '40')", God.ToString())
        Dim NemaPriv As String = ResNasi.ResPorDaj.GetStrRob("p-nemapriv")
        Korisnik.OdrGrupaKorisnici = "arhgr1"
        Dim f = Otvori("N")
        Assert.AreEqual("40", Txt(f, "txtArhBroj").Text)
        StringAssert.Contains(NemaPriv, Odgovori(DialogResult.Yes, Sub() Vnesi(f, "txtArhBroj", "41")))
        Assert.AreEqual("", Txt(f, "txtArhBroj").Text)
        Assert.AreEqual("", Odgovori(DialogResult.Yes, Sub() Vnesi(f, "txtArhBroj", "40")))
        Assert.AreEqual("1", Txt(f, "txtPodBroevi").Text)
        f.Close()
        Korisnik.OdrGrupaKorisnici = "arhgr2"
        StringAssert.Contains(NemaPriv, Odgovori(DialogResult.Yes, Sub()
                                                                        f = Otvori("N")
                                                                        Vnesi(f, "txtArhBroj", "1")
                                                                        f.Close()
                                                                    End Sub))
    End Sub

    ''' <summary>F12 on the number lists the year's records (frmMatic); the pick loads number and sub-number.</summary>
    <Test>
    Public Sub F12_PregledNaBroeviIPodbroevi()
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi, Predmet) VALUES (@p0, 8, 1, 'osum'), (@p0, 8, 2, 'osum-dva'), (@p0, 9, 1, 'devet')", God)
        Dim f = Otvori("N")
        Izberi(Sub(l) l.Items(1).Selected = True, Sub() Pritisni(Txt(f, "txtArhBroj"), Keys.F12))
        Assert.AreEqual("8", Txt(f, "txtArhBroj").Text)
        Assert.AreEqual("2", Txt(f, "txtPodBroevi").Text)
        Assert.AreEqual("osum-dva", Txt(f, "txtPredmet").Text)
        Izberi(Sub(l) l.Items(0).Selected = True, Sub() Pritisni(Txt(f, "txtPodBroevi"), Keys.F12))
        Assert.AreEqual("1", Txt(f, "txtPodBroevi").Text)
        f.Close()
    End Sub

    ''' <summary>Runs the action and picks a row in the frmMatic list it opens.</summary>
    Private Shared Sub Izberi(ByVal Red As Action(Of ListView), ByVal Dejstvo As Action)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each m As Form In Application.OpenForms
                                   If TypeOf m Is frmMatic Then
                                       t.Stop()
                                       Red(Pole(Of ListView)(m, "lsvMatic"))
                                       Pritisni(m, Keys.Enter)
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Dejstvo()
        t.Dispose()
    End Sub

    ''' <summary>End in the number opens the pop-up panel; the picked row fills number and sub-number.</summary>
    <Test>
    Public Sub End_PanelGiPolniBrojotIPodbrojot()
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi, Predmet) VALUES (@p0, 3, 1, 'tri'), (@p0, 3, 2, 'tri-dva')", God)
        Dim f = Otvori("N")
        Pritisni(Txt(f, "txtArhBroj"), Keys.End)
        Dim Panel As NasPanelPopUpArhDok = modPrv.oForm.Controls.OfType(Of NasPanelPopUpArhDok)().Single()
        Dim Lista As ListView = Pole(Of ListView)(Panel, "lsvDok")
        Assert.AreEqual(2, Lista.Items.Count)
        Lista.Items(1).Selected = True
        Pritisni(Lista, Keys.Enter)
        Assert.AreEqual(0, modPrv.oForm.Controls.OfType(Of NasPanelPopUpArhDok)().Count())
        Assert.AreEqual("3", Txt(f, "txtArhBroj").Text)
        Assert.AreEqual("2", Txt(f, "txtPodBroevi").Text)
        Assert.AreEqual("3", Pole(Of BazaArhDokumenti)(f, "MojarhDokumenti").Arh_Broj)
        Assert.AreSame(Txt(f, "txtPodBroevi"), f.ActiveControl)
        f.SelectNextControl(f.ActiveControl, True, True, True, True)
        Osvezi()
        Assert.AreEqual("tri-dva", Txt(f, "txtPredmet").Text)
        f.Close()
    End Sub
End Class
