Imports wArhiva5

''' <summary>
''' The six code-table jobs of the framework issue, each through its mask and data object as
''' MeniAktSite.MeniAkt joins them: fields typed, the record saved through the base's save action,
''' then loaded again by its key.
''' </summary>
<TestFixture>
Public Class MaskSifrarniciTests

    ''' <summary>
    ''' The parent rows the masks look up are made once for all tests: unit 771, worker 771, group
    ''' T7, document type 771, kind 76 and subkind 7602, each deleted first so repeated runs insert
    ''' cleanly.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Podgotvi()
        TestForma.Pocni()
        Sql("DELETE FROM OrgEd WHERE Sifra_Oe = 771")
        ' The names go in through @p0 and are later compared with the labels the masks fill from
        ' these rows.
        Sql("INSERT INTO OrgEd (Sifra_Oe, ImeOE) VALUES (771, @p0)", "Тест ОЕ")
        Sql("DELETE FROM Rabotnik WHERE Sifra_Rab = 771")
        Sql("INSERT INTO Rabotnik (Sifra_Rab, ImeRab) VALUES (771, @p0)", "Тест Работник")
        Sql("DELETE FROM GrOrg WHERE Sif_GrOrg = 'T7'")
        Sql("INSERT INTO GrOrg (Sif_GrOrg, ImeGrOrg) VALUES ('T7', @p0)", "Тест група")
        Sql("DELETE FROM TipDok WHERE Sifra_Dok = 771")
        Sql("INSERT INTO TipDok (Sifra_Dok, ImeDok) VALUES (771, @p0)", "Тест документ")
        ' Kind 77 is deleted so VidoviDokumenti saves it as new; 76 is recreated as the parent of
        ' the subkinds.
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok IN ('76', '77')")
        Sql("INSERT INTO ArhVidDokum (Sif_VidDok, ImeVidDok) VALUES ('76', @p0)", "Вид за подвидови")
        ' 7601 is deleted for PodvidoviDokumenti to create; 7602 is inserted with Trajnost 3 for
        ' the configuration test to choose.
        Sql("DELETE FROM ArhPodVidDok WHERE Sif_PodVid IN ('7601', '7602')")
        Sql("INSERT INTO ArhPodVidDok (Sif_PodVid, ImePodVid, Sif_VidDok, Trajnost) VALUES ('7602', @p0, '76', 3)", "Подвид за конфигурација")
    End Sub

    <Test>
    Public Sub VidoviDokumenti()
        Dim f = OtvoriOpcija(Of MaskArhVidDokum)("a-arhviddokum")
        Vnesi(f, "txtSifra", "77")
        Vnesi(f, "txtIme", "Тест вид")
        ' A successful save empties the form: txtIme is blank afterwards, and typing the key again
        ' fills it from the saved row.
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("Тест вид", Sql("SELECT ImeVidDok FROM ArhVidDokum WHERE Sif_VidDok = '77'"))
        Assert.AreEqual("", Pole(Of TextBox)(f, "txtIme").Text)
        Vnesi(f, "txtSifra", "77")
        Assert.AreEqual("Тест вид", Pole(Of TextBox)(f, "txtIme").Text)
        f.Close()
    End Sub

    <Test>
    Public Sub PodvidoviDokumenti()
        Dim f = OtvoriOpcija(Of MaskArhPodVidDok)("a-arhpodviddok")
        Vnesi(f, "txtSifra", "7601")
        Vnesi(f, "txtImePodVid", "Тест подвид")
        ' Leaving the kind field looks up kind 76 and shows its name in lblDodImeArhVid.
        Vnesi(f, "txtSif_ArhVidDok", "76")
        Assert.AreEqual("Вид за подвидови", Pole(Of Label)(f, "lblDodImeArhVid").Text)
        Vnesi(f, "txtTrajnost", "5")
        Vnesi(f, "txtPecPodBroevi", "D")
        Vnesi(f, "txtNaslov1", "Наслов")
        Assert.IsTrue(f.Zacuvaj())
        ' One query checks Trajnost 5, kind 76 and Pec_PodBroevi 'D' together, so all three typed
        ' fields must reach the same row.
        Assert.AreEqual(5, Sql("SELECT Trajnost FROM ArhPodVidDok WHERE Sif_PodVid = '7601' AND Sif_VidDok = '76' AND Pec_PodBroevi = 'D'"))
        Vnesi(f, "txtSifra", "7601")
        Assert.AreEqual("Тест подвид", Pole(Of TextBox)(f, "txtImePodVid").Text)
        Assert.AreEqual("76", Pole(Of TextBox)(f, "txtSif_ArhVidDok").Text)
        Assert.AreEqual("Наслов", Pole(Of TextBox)(f, "txtNaslov1").Text)
        f.Close()
    End Sub

    <Test>
    Public Sub SostojbiDokumenti()
        Sql("DELETE FROM ArhSostDok WHERE Sif_SostDok = 77")
        Dim f = OtvoriOpcija(Of MaskArhSostDokum)("a-sostdok")
        Vnesi(f, "txtSifra", "77")
        Vnesi(f, "txtIme", "Тест состојба")
        Assert.IsTrue(f.Zacuvaj())
        ' Typing the key of the saved state loads it back with both key and name.
        Vnesi(f, "txtSifra", "77")
        Assert.AreEqual("Тест состојба", Pole(Of TextBox)(f, "txtIme").Text)
        Assert.AreEqual("77", Pole(Of TextBox)(f, "txtSifra").Text)
        f.Close()
    End Sub

    <Test>
    Public Sub DefinicijaPotpisi()
        Sql("DELETE FROM ArhDefPotpis WHERE Sifra_Oe = 771")
        Dim f = OtvoriOpcija(Of MaskArhDefPotpis)("a-arhdefpotpis")
        Vnesi(f, "txtSifra_Oe", "771")
        ' Typing the unit code fills lblImeOrg from OrgEd row 771.
        Assert.AreEqual("Тест ОЕ", Pole(Of Label)(f, "lblImeOrg").Text)
        Vnesi(f, "txtRbr_Potpis", "2")
        Vnesi(f, "txtSifra_rab", "771")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual(771, Sql("SELECT Sifra_rab FROM ArhDefPotpis WHERE Sifra_Oe = 771 AND Rbr_Potpis = 2"))
        ' After the save the serial-number box is reset to "0", not left blank.
        Assert.AreEqual("0", Pole(Of TextBox)(f, "txtRbr_Potpis").Text)
        ' Unit 771 and serial 2 together load the saved row, filling the worker code and the
        ' worker's name label.
        Vnesi(f, "txtSifra_Oe", "771")
        Vnesi(f, "txtRbr_Potpis", "2")
        Assert.AreEqual("771", Pole(Of TextBox)(f, "txtSifra_rab").Text)
        Assert.AreEqual("Тест Работник", Pole(Of Label)(f, "lblImeRab").Text)
        f.Close()
    End Sub

    <Test>
    Public Sub KonfiguracijaAvtomatskoArhiviranje()
        Sql("DELETE FROM KonfArhDokAvt WHERE Sifra_Dok = 771")
        Dim f = OtvoriOpcija(Of MaskKonfArhDokAvt)("a-konfarhdok")
        ' No order code is typed, so the row is saved with Sifra_Nal 0, as the query below
        ' requires.
        Vnesi(f, "txtSifGrOe", "T7")
        Vnesi(f, "txtSifDok", "771")
        Vnesi(f, "txtDelovGod", "2024")
        Vnesi(f, "txtArhBroj", "15")
        Vnesi(f, "txtSif_PodVidDok", "7602")
        Assert.AreEqual("Подвид за конфигурација", Pole(Of Label)(f, "lblImePodVidDok").Text)
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("7602", Sql("SELECT Sif_PodVid FROM KonfArhDokAvt WHERE Sifra_Dok = 771 AND Sif_GrOrg = 'T7' AND Sifra_Nal = 0 AND Arh_Broj = 15 AND Delov_God = 2024"))
        ' Group, document, year and number typed again are enough to load the saved row back with
        ' subkind 7602.
        Vnesi(f, "txtSifGrOe", "T7")
        Vnesi(f, "txtSifDok", "771")
        Vnesi(f, "txtDelovGod", "2024")
        Vnesi(f, "txtArhBroj", "15")
        Assert.AreEqual("7602", Pole(Of TextBox)(f, "txtSif_PodVidDok").Text)
        f.Close()
    End Sub

    <Test>
    Public Sub DozvoleniArhivskiBroevi()
        Sql("DELETE FROM KonfArhDozvBr WHERE Sifra_Oe = 771")
        ' Operator op771 is recreated so txtOperator gets a known code; the insert has no column
        ' list, so it relies on Operatori having just these two columns in this order.
        Sql("DELETE FROM Operatori WHERE Sifraoper = 'op771'")
        Sql("INSERT INTO Operatori VALUES ('op771', @p0)", "Тест оператор")
        Dim f = OdMeni(Of MaskKonfArhDozvBr)("a-konfarhdozvbr")

        Vnesi(f, "txtSifra_GrKor", "db_owner")
        Vnesi(f, "txtSifra_Oe", "771")
        Vnesi(f, "txtDelov_God", "2024")
        Vnesi(f, "txtArh_Broj", "100")
        Vnesi(f, "txtOperator", "op771")
        Assert.IsTrue(f.Zacuvaj())
        ' Group and unit alone load the saved row, filling number and operator, so the year need
        ' not be typed to find it.
        Vnesi(f, "txtSifra_GrKor", "db_owner")
        Vnesi(f, "txtSifra_Oe", "771")
        Assert.AreEqual("100", Pole(Of TextBox)(f, "txtArh_Broj").Text)
        Assert.AreEqual("op771", Pole(Of TextBox)(f, "txtOperator").Text)
        ' The year is changed on the loaded record and saved again; the query then needs a row
        ' with Delov_God 2025 under the same group, unit, number and operator.
        Vnesi(f, "txtDelov_God", "2025")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("2025", Sql("SELECT Delov_God FROM KonfArhDozvBr WHERE Sifra_GrKor = 'db_owner' AND Sifra_Oe = 771 AND Arh_Broj = '100' AND Sifraoper = 'op771'"))
        f.Close()
        ' The row would restrict db_owner's numbers in the entry form after the tests.
        Sql("DELETE FROM KonfArhDozvBr WHERE Sifra_Oe = 771")
    End Sub
End Class
