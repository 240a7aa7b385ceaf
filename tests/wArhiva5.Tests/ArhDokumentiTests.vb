Imports System.IO
Imports System.Reflection
Imports wArhiva5

''' <summary>
''' Archive documents (issue 6): the entry form MaskArhDokumenti over BazaArhDokumenti as
''' MeniAktSite.MeniAkt opens it, with its picture, attached files (database and FTP) and links;
''' the fill run; the report drill-down; the viewer given G=/B=/P=. Year 2087 is theirs alone.
''' </summary>
<TestFixture>
Public Class ArhDokumentiTests
    Private Const God As Integer = 2087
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
        Sql("DELETE FROM Dokr WHERE Sifra_Oe = 701")
        Sql("INSERT INTO Dokr (Sifra_Oe, Sifra_Dok, Broj_Dok, Godina, Datum_Dok, Sifra_Kup, Iznos, Opis, Sifra_Nal, Broj_Nal) VALUES " &
            "(701, 7010, 1, 2087, '2087-02-01', 701, 100, 'prva', 30, 7), (701, 7010, 2, 2087, '2087-02-03', 701, 250.5, 'vtora', 30, 7), " &
            "(701, 7020, 5, 2087, '2087-02-05', 701, 80, 'treta', NULL, NULL), (701, 7010, 3, 2087, '2087-02-04', 702, 9, 'drug kupuvac', NULL, NULL)")
        Sql("DELETE FROM Nalog WHERE Sifra_Nal = 30 AND Broj_Nal = 7")
        Sql("INSERT INTO Nalog (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (30, 7, '2087-04-01')")
        Sql("DELETE FROM ArhSostDok WHERE Sif_SostDok = 71")
        Sql("INSERT INTO ArhSostDok (Sif_SostDok, ImeSostDok) VALUES (71, @p0)", "Во архива")
    End Sub

    <SetUp, OneTimeTearDown>
    Public Sub Isprazni()
        For Each t As String In New String() {"Arh_Dokumenti", "Arh_DocSlika", "Arh_DrugiDoc", "Arh_DokrVrska"}
            Sql("DELETE FROM " & t & " WHERE Delov_God IN (0, " & God & ")")
        Next
        Sql("DELETE FROM KonfArhDokAvt WHERE Sifra_Dok IN (7010, 7011, 7020)")
        Sql("DELETE FROM Dokr WHERE Sifra_Dok = 7011")
        Sql("DELETE FROM KonfArhDozvBr WHERE Sifra_GrKor = 'db_owner' OR Sifra_Oe = 701")
        Korisnik.OdrGrupaKorisnici = "db_owner"
    End Sub

    <OneTimeTearDown>
    Public Sub VratiKonfig()
        Sql("UPDATE Konfig SET DelovGod = YEAR(CURDATE()), SlikaDocPodigni = 'B', ArhivaSoCFMA = 'D', DaliFtp = 'N', patekaFtp = '', username = '', pass = ''")
        TekParam.Podigni()
    End Sub

    ''' <summary>The entry form as MeniAkt opens it, with the configuration's modes.</summary>
    Private Function Otvori(ByVal Mod1 As String, Optional ByVal Ftp As String = "N") As MaskArhDokumenti
        Konfig(Mod1, Ftp)
        Return OtvoriOpcija(Of MaskArhDokumenti)("a-arhdokumenti")
    End Function

    Private Shared Sub Konfig(ByVal Mod1 As String, ByVal Ftp As String)
        Sql("UPDATE Konfig SET DelovGod = " & God & ", SlikaDocPodigni = @p0, ArhivaSoCFMA = 'D', DaliFtp = @p1, patekaFtp = @p2, username = 'arhiva', pass = 'arhiva'", Mod1, Ftp, FtpPateka)
        TekParam.Podigni()
    End Sub

    Private Shared Function Txt(ByVal f As Form, ByVal Ime As String) As TextBox
        Return Pole(Of TextBox)(f, Ime)
    End Function

    ''' <summary>
    ''' The entry form: the year fixed, the next number and sub-number offered; a new record typed with
    ''' every field and lookup (validity from the sub-kind, then typed; path from "..."), saved,
    ''' loaded, changed and deleted.
    ''' </summary>
    <Test>
    Public Sub VnesIzmenaBrisenje()
        Dim Dogovor As String = Datoteka("dogovor.pdf", 100)
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi, Predmet) VALUES (" & God & ", 5, 1, 'prv')")
        Dim f = Otvori("N")
        Assert.AreEqual(God.ToString(), Txt(f, "txtDelovGod").Text)
        Assert.IsTrue(Txt(f, "txtDelovGod").ReadOnly)
        Assert.AreEqual("6", Txt(f, "txtArhBroj").Text)
        Vnesi(f, "txtArhBroj", "5")
        Assert.AreEqual("2", Txt(f, "txtPodBroevi").Text)
        Vnesi(f, "txtPodBroevi", "2")
        Vnesi(f, "txtPredmet", "Договор за закуп")
        ' Enter goes on in the order of the fields, not into the links grid (its own TabIndex 1).
        Assert.IsTrue(Txt(f, "txtDatumDok").Focused)
        Vnesi(f, "txtDatumDok", "15.03.2087")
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
        ' The state's name beside its code does not cover the field to its right.
        Dim Traen As TextBox = Txt(f, "txtTraenDok")
        Assert.AreSame(Traen, Traen.Parent.GetChildAtPoint(New Point(Traen.Left + 2, Traen.Top + 2)))
        Klik(f, "cmdBrowse", Dogovor)
        Vnesi(f, "txtVaznost_Dok", "31.12.2099")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_Dokumenti WHERE Delov_God = @p0 AND Arh_Broj = 5 AND PodBroevi = 2 AND Predmet = @p1 AND Datum_Dok = '2087-03-15' AND Ime_Lice = @p2 AND Sifra_Kup = 701 AND BrojDok = '12/91' AND Sifra_Oe = 701 AND Sif_PodVid = '7001' AND Br_Lista_Dok = 3 AND Iznos_Dok = 1500.50 AND Sif_SostDok = 71 AND Traen_Dok = 'D' AND Vaznost_Dok = '2099-12-31' AND PatekaDok = @p3", God, "Договор за закуп", "Петре", Dogovor))
        Assert.AreEqual("", Txt(f, "txtPredmet").Text)

        Vnesi(f, "txtArhBroj", "5")
        Vnesi(f, "txtPodBroevi", "2")
        Assert.AreEqual("Договор за закуп", Txt(f, "txtPredmet").Text)
        Assert.AreEqual("Во архива", Pole(Of Label)(f, "lblImeSostDok").Text)
        Assert.AreEqual("31.12.2099", Txt(f, "txtVaznost_Dok").Text)
        ' A file attached on a workstation in browser mode stays when this one (neither mode) changes the record.
        Sql("INSERT INTO Arh_DrugiDoc (Delov_God, Arh_Broj, PodBroevi, PatekaDoc) VALUES (@p0, 5, 2, 'sken.pdf')", God)
        Vnesi(f, "txtPredmet", "Анекс")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("Анекс", Sql("SELECT Predmet FROM Arh_Dokumenti WHERE Delov_God = @p0 AND Arh_Broj = 5 AND PodBroevi = 2", God))
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = @p0 AND Arh_Broj = 5", God))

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
        Dim Izbrana As Boolean = False
        SoDijalozi(Sub(m)
                       If TypeOf m IsNot frmMatic OrElse Izbrana Then Return
                       Izbrana = True
                       Red(Pole(Of ListView)(m, "lsvMatic"))
                       Pritisni(m, Keys.Enter)
                   End Sub, Dejstvo)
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
    Private Shared Function Datoteka(ByVal Ime As String, ByVal Golemina As Integer) As String
        Dim Pateka As String = Path.Combine(Papka, Ime)
        Directory.CreateDirectory(Path.GetDirectoryName(Pateka))
        Dim Bajti(Golemina - 1) As Byte
        Call New Random(Golemina).NextBytes(Bajti)
        File.WriteAllBytes(Pateka, Bajti)
        Return Pateka
    End Function

    ''' <summary>
    ''' Runs the action; the file dialog it opens is answered with Ime (as typed into its name box),
    ''' the program's messages with their button. Returns the messages.
    ''' </summary>
    Private Shared Function Dijalog(ByVal Ime As String, ByVal Dejstvo As Action) As String
        Dim Poraki As String = ""
        Dim Odgovoreni As New HashSet(Of Form)
        SoDijalozi(Sub(m)
                       If TypeOf m Is MsgOsnova Then
                           Poraki &= CType(m, MsgOsnova).Poraka & "|"
                           m.DialogResult = DialogResult.Yes
                       ElseIf m.GetType().Name = "DialogForm" AndAlso Odgovoreni.Add(m) Then
                           Dim d As Object = Pole(Of Object)(m, "owner")
                           Pole(Of ComboBox)(d, "fileNameComboBox").Text = Ime
                           ' Clicked from the queue, not inside this tick, so that a message it shows is answered too.
                           m.BeginInvoke(New Action(Sub() Pole(Of Button)(d, "openSaveButton").PerformClick()))
                       Else
                           ' A file dialog that refused the name, or Mono's own message: closed, so the test fails instead of waiting.
                           Poraki &= m.Text & "|"
                           m.DialogResult = DialogResult.Cancel
                       End If
                   End Sub, Dejstvo)
        Return Poraki
    End Function

    Private Shared Function Klik(ByVal f As Form, ByVal Kopce As String, Optional ByVal Ime As String = "") As String
        Return Dijalog(Ime, Sub() Pole(Of Button)(f, Kopce).PerformClick())
    End Function

    Private Shared Function Bajti(ByVal Sql1 As String) As Byte()
        Return CType(Sql(Sql1), Byte())
    End Function

    ''' <summary>Picture mode: a click on the picture box picks the scan; it is stored with the record.</summary>
    <Test>
    Public Sub SlikaNaDokumentot()
        Dim Sken As String = Path.Combine(Papka, "sken.png")
        Using b As New Bitmap(40, 30)
            b.Save(Sken, Imaging.ImageFormat.Png)
        End Using
        Dim f = Otvori("D")
        Vnesi(f, "txtArhBroj", "30")
        Vnesi(f, "txtPodBroevi", "1")
        Dim Slika As PictureBox = Pole(Of PictureBox)(f, "pboxSlika")
        Dijalog(Sken, Sub() GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Slika, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)}))
        Assert.IsNotNull(Slika.Image)
        Assert.IsTrue(f.Zacuvaj())
        Assert.IsNull(Slika.Image)
        CollectionAssert.AreEqual(File.ReadAllBytes(Sken), Bajti("SELECT SlikaDoc FROM Arh_DocSlika WHERE Delov_God = 2087 AND Arh_Broj = 30 AND PodBroevi = 1"))
        Vnesi(f, "txtArhBroj", "30")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual(New Size(40, 30), Slika.Image.Size)
        Slika.ContextMenu.MenuItems(1).PerformClick()
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_DocSlika WHERE Delov_God = 2087 AND Arh_Broj = 30"))
        f.Close()
    End Sub

    ''' <summary>
    ''' Browser mode, files in the database: attach two, save; loaded again they are written to the
    ''' temp folder and stepped through; the shown one is saved to disk, opened in its program,
    ''' enlarged, removed. Another record's file of the same name shows its own bytes.
    ''' </summary>
    <Test>
    Public Sub PriloziVoBazata()
        Dim A As String = Datoteka("a/skenA.pdf", 3000), B As String = Datoteka("a/skenB.pdf", 1200), B2 As String = Datoteka("b/skenB.pdf", 700)
        Dim Temp As String = modPrv.PatekaExe & "ArhTempDoc" & Path.DirectorySeparatorChar
        Dim f = Otvori("B")
        Dim Ime As Label = Pole(Of Label)(f, "lblImeDok")
        Vnesi(f, "txtArhBroj", "20")
        Vnesi(f, "txtPodBroevi", "1")
        Klik(f, "wbPostavi", A)
        ' A file another program holds open for reading is still attached.
        Using Otvoren As New FileStream(B, FileMode.Open, FileAccess.Read, FileShare.Read)
            Klik(f, "wbPostavi", B)
        End Using
        Assert.AreEqual("skenB.pdf", Ime.Text)
        Assert.IsTrue(f.Zacuvaj())
        Vnesi(f, "txtArhBroj", "21")
        Vnesi(f, "txtPodBroevi", "1")
        Klik(f, "wbPostavi", B2)
        Assert.IsTrue(f.Zacuvaj())
        CollectionAssert.AreEqual(File.ReadAllBytes(B), Bajti("SELECT SlikaDoc FROM Arh_DrugiDoc WHERE Delov_God = 2087 AND Arh_Broj = 20 AND PatekaDoc LIKE '%skenB.pdf'"))

        Vnesi(f, "txtArhBroj", "20")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("skenA.pdf", Ime.Text)
        CollectionAssert.AreEqual(File.ReadAllBytes(A), File.ReadAllBytes(Temp & "skenA.pdf"))
        Klik(f, "wbNazad")
        Assert.AreEqual("skenA.pdf", Ime.Text)
        Klik(f, "wbNapred")
        Klik(f, "wbNapred")
        Assert.AreEqual("skenB.pdf", Ime.Text)
        CollectionAssert.AreEqual(File.ReadAllBytes(B), File.ReadAllBytes(Temp & "skenB.pdf"))
        Dim Kopija As String = Path.Combine(Papka, "kopija-" & Guid.NewGuid().ToString("N") & ".pdf")
        StringAssert.Contains(ResNasi.ResPorDaj.GetStrRob("p-uspehprevzemiDok"), Klik(f, "wbSpusti", Kopija))
        CollectionAssert.AreEqual(File.ReadAllBytes(B), File.ReadAllBytes(Kopija))
        ' Mono 6.8 hands a file that is not executable to no program (its shell-open gives up after
        ' the direct start fails), so the program's own message for an unopened document shows.
        Assert.AreEqual(ResNasi.ResPorDaj.GetStrRob("PrikError") & "|", Klik(f, "wbPrikazi"))
        ' Zoom: placed on the form, it opens the enlarged view (its browser has no engine here either).
        Assert.AreSame(f, Pole(Of Button)(f, "wbZoom").Parent)
        Klik(f, "wbZoom")
        Application.OpenForms.OfType(Of GolemBrowser)().Single().Close()
        Klik(f, "wbBrisi")
        Assert.AreEqual("skenA.pdf", Ime.Text)
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = 2087 AND Arh_Broj = 20"))

        Vnesi(f, "txtArhBroj", "21")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("skenB.pdf", Ime.Text)
        CollectionAssert.AreEqual(File.ReadAllBytes(B2), File.ReadAllBytes(Temp & "skenB.pdf"))
        f.Close()
    End Sub

    ''' <summary>
    ''' Browser mode with TekParam.DaliFtp = "D": the file goes to the FTP server under
    ''' year_number_sub-number_name and only its address to the database; loaded again it is
    ''' downloaded, saved to disk, and removing the only file saves the record without it; an upload
    ''' the server refuses fails the save.
    ''' </summary>
    <Test>
    Public Sub PriloziNaFtp()
        Dim A As String = Datoteka("ftp/nalog.pdf", 2500)
        Dim NaServer As String = Path.Combine(FtpPapka, "arhdok", "2087_40_1_nalog.pdf")
        File.Delete(NaServer)
        Dim f = Otvori("B", "D")
        Vnesi(f, "txtArhBroj", "40")
        Vnesi(f, "txtPodBroevi", "1")
        Klik(f, "wbPostavi", A)
        Assert.IsTrue(f.Zacuvaj())
        CollectionAssert.AreEqual(File.ReadAllBytes(A), File.ReadAllBytes(NaServer))
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = 2087 AND Arh_Broj = 40 AND SlikaDoc IS NULL AND PatekaDoc = @p0", FtpPateka & "2087_40_1_nalog.pdf"))
        File.Delete(modPrv.PatekaExe & "ArhTempDoc" & Path.DirectorySeparatorChar & "2087_40_1_nalog.pdf")

        Vnesi(f, "txtArhBroj", "40")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("2087_40_1_nalog.pdf", Pole(Of Label)(f, "lblImeDok").Text)
        Dim Kopija As String = Path.Combine(Papka, "ftp-kopija-" & Guid.NewGuid().ToString("N") & ".pdf")
        StringAssert.Contains(ResNasi.ResPorDaj.GetStrRob("p-uspehprevzemiDok"), Klik(f, "wbSpusti", Kopija))
        CollectionAssert.AreEqual(File.ReadAllBytes(A), File.ReadAllBytes(Kopija))
        Klik(f, "wbBrisi")
        Assert.AreEqual("", Pole(Of Label)(f, "lblImeDok").Text)
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = 2087 AND Arh_Broj = 40"))

        ' A file kept in the database before FTP was switched on is shown, and kept beside a file added on FTP.
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi) VALUES (2087, 41, 1)")
        Sql("INSERT INTO Arh_DrugiDoc (Delov_God, Arh_Broj, PodBroevi, SlikaDoc, PatekaDoc) VALUES (2087, 41, 1, @p0, @p1)", File.ReadAllBytes(A), A)
        Vnesi(f, "txtArhBroj", "41")
        Assert.AreEqual(0, Dijalozi(Sub() Vnesi(f, "txtPodBroevi", "1")))
        Assert.AreEqual("nalog.pdf", Pole(Of Label)(f, "lblImeDok").Text)
        File.Delete(Path.Combine(FtpPapka, "arhdok", "2087_41_1_nov.pdf"))
        Klik(f, "wbPostavi", Datoteka("ftp/nov.pdf", 900))
        Assert.AreEqual(0, Dijalozi(Sub() Assert.IsTrue(f.Zacuvaj())))
        CollectionAssert.AreEqual(File.ReadAllBytes(A), Bajti("SELECT SlikaDoc FROM Arh_DrugiDoc WHERE Delov_God = 2087 AND Arh_Broj = 41 AND PatekaDoc NOT LIKE 'ftp%'"))
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = 2087 AND Arh_Broj = 41 AND SlikaDoc IS NULL AND PatekaDoc = @p0", FtpPateka & "2087_41_1_nov.pdf"))
        f.Close()

        ' An upload the server refuses (its folder is missing) fails the save, and no record is stored.
        Sql("UPDATE Konfig SET patekaFtp = @p0", FtpPateka.Replace("/arhdok/", "/nema/"))
        TekParam.Podigni()
        f = OtvoriOpcija(Of MaskArhDokumenti)("a-arhdokumenti")
        Vnesi(f, "txtArhBroj", "42")
        Vnesi(f, "txtPodBroevi", "1")
        Klik(f, "wbPostavi", A)
        Dijalozi(Sub() Assert.IsFalse(f.Zacuvaj()))
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_Dokumenti WHERE Delov_God = 2087 AND Arh_Broj = 42"))
        f.Close()
    End Sub
    ''' <summary>Runs the action, closing the dialogs it shows (of any kind); returns how many there were.</summary>
    Private Shared Function Dijalozi(ByVal Dejstvo As Action) As Integer
        Dim Videni As New HashSet(Of Form)
        SoDijalozi(Sub(m)
                       Videni.Add(m)
                       m.DialogResult = DialogResult.OK
                   End Sub, Dejstvo)
        Return Videni.Count
    End Function
    Private Shared Function Redici(ByVal f As Form) As String
        Dim Lista As ListView = Pole(Of ListView)(f, "lsvStavkiCFMA")
        Return String.Join(";", Lista.Items.Cast(Of ListViewItem)().Select(Function(r) String.Join(",", r.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(c) c.Text))))
    End Function

    ''' <summary>
    ''' Links: "Izbor" lists the partner's accounting documents (frmSelektArhDokr); the rows marked
    ''' with "+" replace the record's links, are saved with it and come back on load; a record
    ''' without links loaded next shows none and keeps none.
    ''' </summary>
    <Test>
    Public Sub VrskiSoSmetkovodstvenDokumenti()
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi, Sifra_Kup, Datum_Dok) VALUES (2087, 12, 1, 701, '2087-03-01'), (2087, 13, 1, 701, '2087-03-01')")
        Sql("INSERT INTO Arh_DokrVrska (Delov_God, Arh_Broj, PodBroevi, Sifra_Oe, Sifra_Dok, Broj_Dok) VALUES (2087, 12, 1, 701, 7010, 1)")
        Dim f = Otvori("N")
        Vnesi(f, "txtArhBroj", "12")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("701,7010,1,30,7,01/04/2087", Redici(f))
        Dim Dijalog As frmSelektArhDokr = Nothing
        SoDijalozi(Sub(m)
                       If TypeOf m IsNot frmSelektArhDokr OrElse Dijalog IsNot Nothing Then Return
                       Dijalog = m
                       Dim Plus As TextBox = Pole(Of TextBox)(Dijalog, "txtPlus")
                       For Each Znak As Char In "-++"
                           GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Plus, New Object() {New KeyPressEventArgs(Znak)})
                       Next
                       Pole(Of Button)(Dijalog, "cmdObrabotka").PerformClick()
                   End Sub, Sub() Pole(Of Button)(f, "cmdDajListaCFMA").PerformClick())
        Assert.AreEqual(3, Pole(Of ListView)(Dijalog, "lsvMatic").Items.Count)
        Assert.AreEqual("701,7010,2,30,7,01/04/2087;701,7020,5,0,0,", Redici(f))
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("7010-2,7020-5", Sql("SELECT GROUP_CONCAT(CONCAT(Sifra_Dok, '-', Broj_Dok) ORDER BY Sifra_Dok) FROM Arh_DokrVrska WHERE Delov_God = 2087 AND Arh_Broj = 12 AND PodBroevi = 1 AND Sifra_Oe = 701"))
        Vnesi(f, "txtArhBroj", "12")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("701,7010,2,30,7,01/04/2087;701,7020,5,0,0,", Redici(f))
        Vnesi(f, "txtArhBroj", "13")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual(",,,,,", Redici(f))
        Vnesi(f, "txtPredmet", "bez vrski")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_DokrVrska WHERE Delov_God = 2087 AND Arh_Broj = 13"))
        f.Close()
    End Sub
    Private Shared Function Polni(ByRef Poraki As String) As Form
        Dim f = OtvoriOpcija(Of ObrPolniArhDokrVrski)("a-polniarhsodok")
        Vnesi(f, "txtDatumOd", "01.02.2087")
        Vnesi(f, "txtDatumDO", "28.02.2087")
        Poraki = Odgovori(DialogResult.OK, Sub() Pole(Of Button)(f, "cmdObrabotka").PerformClick())
        Poraki &= Pole(Of TextBox)(f, "TekstPoraki").Text
        Return f
    End Function

    ''' <summary>
    ''' The fill run: each accounting document of the period that a configuration row covers gets an
    ''' archive record (the next number, or the row's fixed number with the next sub-number), the
    ''' sub-kind's validity (today where the sub-kind does not exist) and a link; the run lists them.
    ''' </summary>
    <Test>
    Public Sub PolnenjeOdSmetkovodstvo()
        Sql("INSERT INTO KonfArhDokAvt (Sifra_Dok, Sif_GrOrg, Sifra_Nal, Arh_Broj, Delov_God, Sif_PodVid) VALUES (7010, '0', 0, 0, 2087, '7001'), (7020, '0', 0, 77, 2087, '7099')")
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi) VALUES (2087, 77, 1)")
        Dim Poraki As String = ""
        Dim f = Polni(Poraki)
        StringAssert.Contains("Postapkata e uspesno zavrsena", Poraki)
        StringAssert.Contains("Dokument :701-7020/5Arhivski dokument : 2087-77/2", Poraki)
        Assert.AreEqual("77/2:7020-5,78/1:7010-1,79/1:7010-2,80/1:7010-3", Sql("SELECT GROUP_CONCAT(CONCAT(a.Arh_Broj, '/', a.PodBroevi, ':', v.Sifra_Dok, '-', v.Broj_Dok) ORDER BY a.Arh_Broj, a.PodBroevi) " &
            "FROM Arh_Dokumenti a JOIN Arh_DokrVrska v ON v.Delov_God = a.Delov_God AND v.Arh_Broj = a.Arh_Broj AND v.PodBroevi = a.PodBroevi WHERE a.Delov_God = 2087"))
        Assert.AreEqual(3, Sql("SELECT COUNT(*) FROM Arh_Dokumenti WHERE Delov_God = 2087 AND Sif_PodVid = '7001' AND Vaznost_Dok = @p0 AND Sifra_Oe = 701", Date.Today.AddYears(5)))
        Assert.AreEqual(Date.Today, Sql("SELECT Vaznost_Dok FROM Arh_Dokumenti WHERE Delov_God = 2087 AND Arh_Broj = 77 AND PodBroevi = 2 AND Sif_PodVid = '7099'"))

        Assert.AreEqual(250.5D, Sql("SELECT Iznos_Dok FROM Arh_Dokumenti WHERE Delov_God = 2087 AND Arh_Broj = 79"))
        f.Close()
    End Sub

    ''' <summary>One failing document rolls the whole run back: no record or link of it stays.</summary>
    <Test>
    Public Sub PolnenjeSeVrakjaPriGreska()
        Sql("INSERT INTO KonfArhDokAvt (Sifra_Dok, Sif_GrOrg, Sifra_Nal, Arh_Broj, Delov_God, Sif_PodVid) VALUES (7010, '0', 0, 0, 2087, '7001'), (7011, '0', 0, 0, 0, '7001')")
        ' Two documents without a year: both would be archive record 0/0/0.
        Sql("INSERT INTO Dokr (Sifra_Oe, Sifra_Dok, Broj_Dok, Godina, Datum_Dok, Sifra_Kup, Iznos) VALUES (701, 7011, 1, NULL, '2087-02-10', 701, 1), (701, 7011, 2, NULL, '2087-02-11', 701, 2)")
        Dim Poraki As String = ""
        Dim f = Polni(Poraki)
        StringAssert.EndsWith("Greska", Poraki)
        Assert.AreEqual(Color.Red, Pole(Of TextBox)(f, "TekstPoraki").BackColor)
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_Dokumenti WHERE Delov_God IN (0, 2087)"))
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_DokrVrska WHERE Delov_God IN (0, 2087)"))
        f.Close()
    End Sub
    Private Shared Sub DvaPrilozi(ByVal A As String, ByVal B As String)
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi) VALUES (2087, 50, 1)")
        Sql("INSERT INTO Arh_DrugiDoc (Delov_God, Arh_Broj, PodBroevi, SlikaDoc, PatekaDoc) VALUES (2087, 50, 1, @p0, @p1)", File.ReadAllBytes(A), A)
        File.Copy(B, Path.Combine(FtpPapka, "arhdok", "2087_50_1_izv-b.pdf"), True)
        Sql("INSERT INTO Arh_DrugiDoc (Delov_God, Arh_Broj, PodBroevi, SlikaDoc, PatekaDoc) VALUES (2087, 50, 1, NULL, @p0)", FtpPateka & "2087_50_1_izv-b.pdf")
    End Sub

    ''' <summary>
    ''' Report drill-down: the record's stored files, from the database and from FTP, are written
    ''' whole to the temp folder of the setting PatekaTemp (over a longer file of the same name)
    ''' and handed to their program, which Mono 6.8 does not start here (its message shows).
    ''' </summary>
    <Test>
    Public Sub IzvestajGiOtvoraZacuvaniteDatoteki()
        Dim A As String = Datoteka("izv/izv-a.pdf", 900), B As String = Datoteka("izv/izv-b.pdf", 1300)
        DvaPrilozi(A, B)
        Konfig("B", "D")
        Dim Temp As String = Zemi.ZemiKonfig("PatekaTemp") & "ArhTempDoc/"
        Directory.CreateDirectory(Temp)
        File.WriteAllBytes(Temp & "izv-a.pdf", New Byte(4999) {})
        Odgovori(DialogResult.OK, Sub() UnvPreglarhBroj.PodigniArhivskiDokument(God.ToString(), "50", "1", modPrv.cn, ""))
        CollectionAssert.AreEqual(File.ReadAllBytes(A), File.ReadAllBytes(Temp & "izv-a.pdf"))
        CollectionAssert.AreEqual(File.ReadAllBytes(B), File.ReadAllBytes(Temp & "2087_50_1_izv-b.pdf"))
    End Sub

    ''' <summary>The viewer started with G=, B=, P= shows the record's files from the database.</summary>
    <Test>
    Public Sub PregleduvacSoGodinaBrojPodbroj()
        Dim A As String = Datoteka("pregled/pregled-a.pdf", 600), B As String = Datoteka("pregled/pregled-b.pdf", 800)
        DvaPrilozi(A, B)
        Sql("UPDATE Arh_DrugiDoc SET SlikaDoc = @p0 WHERE Delov_God = 2087 AND Arh_Broj = 50 AND SlikaDoc IS NULL", File.ReadAllBytes(B))
        Dim Temp As String = Path.Combine(Path.GetTempPath(), "ArhTempDoc")
        File.Delete(Path.Combine(Temp, "pregled-a.pdf"))
        Dim Naslov As String = "Arhiva-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim Exe As String = Path.GetDirectoryName(GetType(ArhDokumentiTests).Assembly.Location) & "/wArhDokPregled.exe"
        Dim Pr As Process = Process.Start(New ProcessStartInfo(Process.GetCurrentProcess().MainModule.FileName,
            """" & Exe & """ G=2087 B=50 P=1 ""N=" & Naslov & """") With {.UseShellExecute = False})
        Try
            Dim Baraj As Process = Process.Start(New ProcessStartInfo("xdotool", "search --sync --name " & Naslov) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Assert.IsTrue(Baraj.WaitForExit(30000), "no window titled " & Naslov)
            CollectionAssert.AreEqual(File.ReadAllBytes(A), File.ReadAllBytes(Path.Combine(Temp, "pregled-a.pdf")))
            CollectionAssert.AreEqual(File.ReadAllBytes(B), File.ReadAllBytes(Path.Combine(Temp, "2087_50_1_izv-b.pdf")))
        Finally
            If Not Pr.HasExited Then Pr.Kill()
        End Try
    End Sub
End Class
