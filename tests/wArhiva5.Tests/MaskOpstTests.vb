Imports wArhiva5

''' <summary>
''' The record cycle the code-table jobs rest on (MaskOpst, BazaOpstObj, Kluc, TugaSifra) and the
''' privileges of the current account.
''' </summary>
<TestFixture>
Public Class MaskOpstTests

    ''' <summary>A document kind whose extra step after the insert fails, and whose delete names a table arh_BrisiMatic does not know.</summary>
    Private Class VidDokSoGreska
        Inherits BazaArhVidDokum
        ''' <summary>
        ''' Returning False from the extra step after the insert is what makes Zacuvaj fail in
        ''' NeuspesenDodatenCekorGoVrakaZapisot, where ArhVidDokum must then hold no row 73 and the
        ''' object must still be Nov.
        ''' </summary>
        Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
            Return False
        End Function
        Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
            MyBase.ParamBrisi(MojCmd)
            MojCmd.Parameters("@Tabela").Value = "ArhNema"
        End Sub
    End Class

    ''' <summary>
    ''' Runs once before all tests of the fixture; every helper used below (OtvoriOpcija, Vnesi,
    ''' Sql) relies on what TestForma.Pocni prepares.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Podgotvi()
        TestForma.Pocni()
    End Sub

    <Test>
    Public Sub PraznoPotrebnoPoleSeOdbiva()
        ' The row is removed first, so key 75 is new whatever an earlier run left behind.
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok = '75'")
        Dim f = OtvoriOpcija(Of MaskArhVidDokum)("a-arhviddokum")
        Vnesi(f, "txtSifra", "75")
        ' Only the key is typed and txtIme stays empty, so the save must stop on that required
        ' field before any row is written.
        Assert.IsFalse(f.Zacuvaj())
        Dim txtIme As Control = Pole(Of Control)(f, "txtIme")
        ' The refusal is shown on txtIme through the form's ErrorProvider, with the text of the
        ' "mora" resource.
        Assert.AreEqual(resTek.GetString("mora"), Pole(Of ErrorProvider)(f, "GreskaProv").GetError(txtIme))
        Assert.AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM ArhVidDokum WHERE Sif_VidDok = '75'")))
        f.Close()
    End Sub

    <Test>
    Public Sub ObjektotOdbivaZapisBezKluc()
        Dim f = OtvoriOpcija(Of MaskArhDefPotpis)("a-arhdefpotpis")
        ' Ok starts True, so the IsFalse assertion can only pass if Zacuvaj really ran and
        ' returned False.
        Dim Ok As Boolean = True
        ' The dialog raised during the save is answered Yes and its text returned; nothing was
        ' typed, so the data object meets the save without a key.
        Dim Poraka As String = Odgovori(DialogResult.Yes, Sub() Ok = f.Zacuvaj())
        Assert.IsFalse(Ok)
        StringAssert.Contains("Nedefiniran", Poraka)
        f.Close()
    End Sub

    <Test>
    Public Sub DrugoProveriAkcGoOtkazuvaZacuvuvanjeto()
        Sql("DELETE FROM KonfArhDokAvt WHERE Sifra_Dok = 772")
        ' The configuration rows for 772 go first, then the document type is recreated, so
        ' repeated runs insert cleanly.
        Sql("DELETE FROM TipDok WHERE Sifra_Dok = 772")
        Sql("INSERT INTO TipDok (Sifra_Dok, ImeDok) VALUES (772, 'Док')")
        Sql("DELETE FROM TipNal WHERE Sifra_Nal = 772")
        ' TipDok and TipNal both hold code 772, so the codes typed below are known and the save
        ' gets past the lookups to its later check.
        Sql("INSERT INTO TipNal (Sifra_Nal, ImeNal) VALUES (772, 'Нал')")
        Dim f = OtvoriOpcija(Of MaskKonfArhDokAvt)("a-konfarhdok")
        Vnesi(f, "txtSifDok", "772")
        Vnesi(f, "txtSifNal", "772")
        Vnesi(f, "txtDelovGod", "2024")
        Dim Ok As Boolean = True
        ' Even with the dialog answered OK, the save must report False and leave no KonfArhDokAvt
        ' row for 772.
        Odgovori(DialogResult.OK, Sub() Ok = f.Zacuvaj())
        Assert.IsFalse(Ok)
        Assert.AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM KonfArhDokAvt WHERE Sifra_Dok = 772")))
        f.Close()
    End Sub

    <Test>
    Public Sub IzmenaPaBrisenjeSoPotvrda()
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok = '74'")
        ' The row exists before the form opens, so typing key 74 loads it and the save below
        ' updates ImeVidDok rather than inserting.
        Sql("INSERT INTO ArhVidDokum (Sif_VidDok, ImeVidDok) VALUES ('74', 'Старо')")
        Dim f = OtvoriOpcija(Of MaskArhVidDokum)("a-arhviddokum")
        Vnesi(f, "txtSifra", "74")
        Vnesi(f, "txtIme", "Ново")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("Ново", Sql("SELECT ImeVidDok FROM ArhVidDokum WHERE Sif_VidDok = '74'"))
        ' The key is typed again because a successful save empties the form, as VidoviDokumenti
        ' also checks.
        Vnesi(f, "txtSifra", "74")
        ' Answering No to the delete question must leave the row in place; only the Yes answer
        ' below removes it.
        Odgovori(DialogResult.No, Sub() f.Brisi())
        Assert.AreEqual(1, CInt(Sql("SELECT COUNT(*) FROM ArhVidDokum WHERE Sif_VidDok = '74'")))
        Dim Prasanje As String = Odgovori(DialogResult.Yes, Sub() f.Brisi())
        StringAssert.Contains("избрише", Prasanje)
        Assert.AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM ArhVidDokum WHERE Sif_VidDok = '74'")))
        ' After the delete the key box is empty, and once Osvezi has run it holds the focus again,
        ' ready for the next key.
        Assert.AreEqual("", Pole(Of Control)(f, "txtSifra").Text)
        Osvezi()
        Assert.IsTrue(Pole(Of Control)(f, "txtSifra").Focused)
        f.Close()
    End Sub

    <Test>
    Public Sub OtkaziGoVrakaFokusotNaKlucot()
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok = '71'")
        Sql("INSERT INTO ArhVidDokum (Sif_VidDok, ImeVidDok) VALUES ('71', 'Вид')")
        Dim f = OtvoriOpcija(Of MaskArhVidDokum)("a-arhviddokum")
        ' Loading an existing key moves the focus on to txtIme, so Otkazi has to bring it back to
        ' txtSifra.
        Vnesi(f, "txtSifra", "71")
        Assert.IsTrue(Pole(Of Control)(f, "txtIme").Focused)
        f.Otkazi()
        Osvezi()
        Assert.IsTrue(Pole(Of Control)(f, "txtSifra").Focused)
        ' Cancelling also clears any error left on txtIme.
        Assert.AreEqual("", Pole(Of ErrorProvider)(f, "GreskaProv").GetError(Pole(Of Control)(f, "txtIme")))
        f.Close()
    End Sub

    ''' <summary>A failed extra step rolls the insert back; a delete the procedure refuses keeps the record and shows its error.</summary>
    <Test>
    Public Sub NeuspesenDodatenCekorGoVrakaZapisot()
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok = '73'")
        ' The subclass is driven directly, without a form, so the save and delete paths of the
        ' data object are checked on their own.
        Dim Obj As New VidDokSoGreska
        Dim g As Greski
        ' The same PodigniOpcii.PostoiNepostoi load is used here with key 73 absent and below with
        ' it present; the state asserted after each step tells the two cases apart.
        Obj.Podigni("73", PodigniOpcii.PostoiNepostoi, g)
        Obj.ImeVidDok = "Се враќа"
        Assert.IsFalse(Obj.Zacuvaj(g))
        Assert.AreNotEqual("", g.Poraka)
        ' After the failed extra step the object is still Nov and no row 73 exists, so the insert
        ' and the extra step succeed or fail together.
        Assert.AreEqual(SostDataObj.Nov, Obj.Sostojba)
        Assert.AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM ArhVidDokum WHERE Sif_VidDok = '73'")))

        Sql("INSERT INTO ArhVidDokum (Sif_VidDok, ImeVidDok) VALUES ('73', 'Останува')")
        Obj.Podigni("73", PodigniOpcii.PostoiNepostoi, g)
        Assert.IsFalse(Obj.Brisi(g))
        ' The message starts with "Nepoznata tabela", the refusal for ArhNema set in ParamBrisi,
        ' and the object stays Postoecki with its row kept.
        StringAssert.StartsWith("Nepoznata tabela", g.Poraka)
        Assert.AreEqual(SostDataObj.Postoecki, Obj.Sostojba)
        Assert.AreEqual(1, CInt(Sql("SELECT COUNT(*) FROM ArhVidDokum WHERE Sif_VidDok = '73'")))
        ' Row 73 is removed at the end, so the next run starts without it.
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok = '73'")
    End Sub

    <Test>
    Public Sub NavigacijaDoKraevite()
        ' The test assumes no other key sorts before '00' or after 'ZZ', so these two rows are the
        ' ends of the table.
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok IN ('00', 'ZZ')")
        Sql("INSERT INTO ArhVidDokum (Sif_VidDok, ImeVidDok) VALUES ('00', 'Прв'), ('ZZ', 'Последен')")
        Dim f = OtvoriOpcija(Of MaskArhVidDokum)("a-arhviddokum")
        Dim txtSifra As Control = Pole(Of Control)(f, "txtSifra")
        Dim txtIme As Control = Pole(Of Control)(f, "txtIme")
        Pole(Of Button)(f, "cmdPrv").PerformClick()
        Assert.AreEqual("00", txtSifra.Text)
        Assert.AreEqual("Прв", txtIme.Text)
        ' Back from the first record stays on '00', and forward from the last (below) stays on
        ' 'ZZ': navigation stops at the ends instead of wrapping.
        Pole(Of Button)(f, "cmdNazad").PerformClick()
        Assert.AreEqual("00", txtSifra.Text)
        Pole(Of Button)(f, "cmdNapred").PerformClick()
        ' The key after '00' is read from the table with the same string ordering, so the test
        ' holds whatever other rows exist.
        Assert.AreEqual(Sql("SELECT MIN(Sif_VidDok) FROM ArhVidDokum WHERE Sif_VidDok > '00'"), txtSifra.Text)
        Pole(Of Button)(f, "cmdPosleden").PerformClick()
        Assert.AreEqual("Последен", txtIme.Text)
        Pole(Of Button)(f, "cmdNapred").PerformClick()
        Assert.AreEqual("ZZ", txtSifra.Text)
        f.Close()
    End Sub

    <Test>
    Public Sub NepostoeckaTugaSifraSeOdbiva()
        ' Key 72 is removed, so the kind typed into txtSif_ArhVidDok below is unknown.
        Sql("DELETE FROM ArhVidDokum WHERE Sif_VidDok = '72'")
        Dim f = OtvoriOpcija(Of MaskArhPodVidDok)("a-arhpodviddok")
        Vnesi(f, "txtSifra", "7603")
        Vnesi(f, "txtImePodVid", "Подвид")
        ' Vnesi is expected to return False for the unknown code, and the asserts below require
        ' the "nepostoi-sifra" error on the field and an empty Sif_VidDok on the data object.
        Dim Izleze As Boolean = Vnesi(f, "txtSif_ArhVidDok", "72")
        Dim txtVid As Control = Pole(Of Control)(f, "txtSif_ArhVidDok")
        Assert.AreEqual(resTek.GetString("nepostoi-sifra"), Pole(Of ErrorProvider)(f, "GreskaProv").GetError(txtVid))
        Assert.AreEqual("", Pole(Of BazaArhPodVidDok)(f, "MojPodVidDok").Sif_VidDok)
        Assert.IsFalse(Izleze)
        txtVid.Text = ""
        f.Close()
    End Sub

    <Test>
    Public Sub PoIzborotSoF12FokusotOstanuvaVoPoleto()
        Dim f = OtvoriOpcija(Of MaskArhPodVidDok)("a-arhpodviddok")
        Vnesi(f, "txtSifra", "7603")
        Vnesi(f, "txtImePodVid", "Подвид")
        Dim txtVid As Control = Pole(Of Control)(f, "txtSif_ArhVidDok")
        ' After the name field the focus is already on the kind field, where F12 is pressed.
        Assert.IsTrue(txtVid.Focused)
        ' The dialog F12 brings up is answered Cancel; after Osvezi the focus must be back in
        ' txtVid.
        Odgovori(DialogResult.Cancel, Sub() Pritisni(txtVid, Keys.F12))
        Osvezi()
        Assert.IsTrue(txtVid.Focused)
        f.Close()
    End Sub

    ''' <summary>An option without a row in Privilegii takes the default, which refuses the options it lists.</summary>
    <Test>
    Public Sub DozvolaBezRedPoDefault()
        ' Nothing more is asked than the entry right of the account "arhiva" on the option "qwe".
        Assert.IsFalse(New Korisnik("arhiva").ImaDozvola("qwe", Korisnik.TipOperacija.Vleguvanje))
    End Sub

End Class
