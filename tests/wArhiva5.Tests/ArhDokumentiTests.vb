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
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each m As Form In Application.OpenForms
                                   If Not m.Modal Then Continue For
                                   If TypeOf m Is MsgOsnova Then
                                       Poraki &= CType(m, MsgOsnova).Poraka & "|"
                                       m.DialogResult = DialogResult.Yes
                                   ElseIf m.GetType().Name = "DialogForm" Then
                                       Dim d As Object = Pole(Of Object)(m, "owner")
                                       Pole(Of ComboBox)(d, "fileNameComboBox").Text = Ime
                                       Pole(Of Button)(d, "openSaveButton").PerformClick()
                                   End If
                                   Exit For
                               Next
                           End Sub
        t.Start()
        Try
            Dejstvo()
        Finally
            t.Dispose()
        End Try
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
        CollectionAssert.AreEqual(File.ReadAllBytes(Sken), Bajti("SELECT SlikaDoc FROM Arh_DocSlika WHERE Delov_God = 2091 AND Arh_Broj = 30 AND PodBroevi = 1"))
        Vnesi(f, "txtArhBroj", "30")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual(New Size(40, 30), Slika.Image.Size)
        Slika.ContextMenu.MenuItems(1).PerformClick()
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_DocSlika WHERE Delov_God = 2091 AND Arh_Broj = 30"))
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
        Klik(f, "wbPostavi", B)
        Assert.AreEqual("skenB.pdf", Ime.Text)
        Assert.IsTrue(f.Zacuvaj())
        Vnesi(f, "txtArhBroj", "21")
        Vnesi(f, "txtPodBroevi", "1")
        Klik(f, "wbPostavi", B2)
        Assert.IsTrue(f.Zacuvaj())
        CollectionAssert.AreEqual(File.ReadAllBytes(B), Bajti("SELECT SlikaDoc FROM Arh_DrugiDoc WHERE Delov_God = 2091 AND Arh_Broj = 20 AND PatekaDoc LIKE '%skenB.pdf'"))

        Vnesi(f, "txtArhBroj", "20")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("skenA.pdf", Ime.Text)
        Slikaj(f, "browser")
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
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = 2091 AND Arh_Broj = 20"))

        Vnesi(f, "txtArhBroj", "21")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("skenB.pdf", Ime.Text)
        CollectionAssert.AreEqual(File.ReadAllBytes(B2), File.ReadAllBytes(Temp & "skenB.pdf"))
        f.Close()
    End Sub

    ''' <summary>
    ''' Browser mode with TekParam.DaliFtp = "D": the file goes to the FTP server under
    ''' year_number_sub-number_name and only its address to the database; loaded again it is
    ''' downloaded, saved to disk, and removing the only file saves the record without it.
    ''' </summary>
    <Test>
    Public Sub PriloziNaFtp()
        Dim A As String = Datoteka("ftp/nalog.pdf", 2500)
        Dim NaServer As String = Path.Combine(FtpPapka, "arhdok", "2091_40_1_nalog.pdf")
        File.Delete(NaServer)
        Dim f = Otvori("B", "D")
        Vnesi(f, "txtArhBroj", "40")
        Vnesi(f, "txtPodBroevi", "1")
        Klik(f, "wbPostavi", A)
        Assert.IsTrue(f.Zacuvaj())
        CollectionAssert.AreEqual(File.ReadAllBytes(A), File.ReadAllBytes(NaServer))
        Assert.AreEqual(1, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = 2091 AND Arh_Broj = 40 AND SlikaDoc IS NULL AND PatekaDoc = @p0", FtpPateka & "2091_40_1_nalog.pdf"))
        File.Delete(modPrv.PatekaExe & "ArhTempDoc" & Path.DirectorySeparatorChar & "2091_40_1_nalog.pdf")

        Vnesi(f, "txtArhBroj", "40")
        Vnesi(f, "txtPodBroevi", "1")
        Assert.AreEqual("2091_40_1_nalog.pdf", Pole(Of Label)(f, "lblImeDok").Text)
        Dim Kopija As String = Path.Combine(Papka, "ftp-kopija-" & Guid.NewGuid().ToString("N") & ".pdf")
        StringAssert.Contains(ResNasi.ResPorDaj.GetStrRob("p-uspehprevzemiDok"), Klik(f, "wbSpusti", Kopija))
        CollectionAssert.AreEqual(File.ReadAllBytes(A), File.ReadAllBytes(Kopija))
        Klik(f, "wbBrisi")
        Assert.AreEqual("", Pole(Of Label)(f, "lblImeDok").Text)
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Arh_DrugiDoc WHERE Delov_God = 2091 AND Arh_Broj = 40"))
        f.Close()
    End Sub
End Class
