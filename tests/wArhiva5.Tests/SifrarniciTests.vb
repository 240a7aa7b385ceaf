Imports wArhiva5

''' <summary>
''' The jobs of issue 5, each opened as MeniAktSite.MeniAkt opens it and driven through its fields
''' and the base's save/delete: partners, employees, org. units, privileges (per option, per org.
''' unit and type, per concept), about, password, current options; then the rules they rest on.
''' </summary>
<TestFixture>
Public Class SifrarniciTests

    ''' <summary>
    ''' Runs once before every test here. It opens the shared connection and main window, clears
    ''' rows that an earlier run may have left under this fixture's test codes, then inserts the
    ''' reference rows the tests look codes up in.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Podgotvi()
        TestForma.Pocni()
        ' Pocni sets the user only when it builds a new main window, so this covers an existing
        ' window with no user set.
        If modPrv.TekKorisnik Is Nothing Then modPrv.TekKorisnik = New Korisnik("arhiva")
        ' A partner's bank rows go before the partner, and users and group privileges before the
        ' group 'tst9'. The INSERTs below would otherwise meet rows that already carry the same
        ' codes.
        For Each t As String In New String() {"KomintBanki WHERE Sif_Komint = 9901", "Komint WHERE Sif_Komint = 9901",
                "Rabotnik WHERE Sifra_Rab = 9901", "OrgEd WHERE Sifra_Oe = 9901", "Banki WHERE Sifra_Ban = 'B9'",
                "Operatori WHERE Sifraoper = 'OP9'", "Firmi WHERE Sifra_Firma = 99", "GrOrg WHERE Sif_GrOrg = 'G9'",
                "TipDok WHERE Sifra_Dok = 9901", "Privilegii WHERE Sifra_GrKor = 'tst9'", "PrivOrgTip WHERE Sifra_GrKor = 'tst9'",
                "PrivKoncept WHERE Sifra_GrKor = 'tst9'", "Korisnici WHERE Korisnik = 'tst9kor'", "GrupiKor WHERE Sifra_GrKor = 'tst9'"}
            Sql("DELETE FROM " & t)
        Next
        ' Bank B9 serves the partner and employee tests, OP9 the employee's operator, G9 the org.
        ' unit's group and type 9901 the per-type privilege. Group 'tst9' with user 'tst9kor'
        ' backs the privilege tests.
        Sql("INSERT INTO Banki VALUES ('B9', @p0)", "Тест банка")
        Sql("INSERT INTO Operatori VALUES ('OP9', @p0)", "Тест оператор")
        Sql("INSERT INTO Firmi VALUES (99, @p0)", "Тест фирма")
        Sql("INSERT INTO GrOrg VALUES ('G9', @p0)", "Тест група ОЕ")
        Sql("INSERT INTO TipDok VALUES (9901, @p0)", "Тест тип")
        Sql("INSERT INTO GrupiKor VALUES ('tst9', @p0)", "Тест група")
        Sql("INSERT INTO Korisnici VALUES ('tst9kor', 'tst9')")
    End Sub

    ''' <summary>The option's modal window as MeniAkt shows it: Dejstvo runs inside it, then it is closed.</summary>
    Private Shared Sub Dijalog(Of T As Form)(ByVal Kluc As String, ByVal Dejstvo As Action(Of T))
        ' The timer in SoDijalozi hands over the top modal form on every 50 ms tick while it stays
        ' open. The set makes Dejstvo run once per window.
        Dim Videni As New HashSet(Of Form)
        ' MeniAkt runs as the action and blocks while its window is modal, so the ticks fire
        ' inside that modal loop.
        SoDijalozi(Sub(f)
                       If TypeOf f IsNot T OrElse Not Videni.Add(f) Then Return
                       Dejstvo(CType(f, T))
                       ' Dejstvo may already have closed the window, as the password dialog does
                       ' after a successful change.
                       If f.Visible Then f.Close()
                   End Sub, Sub() MeniAktSite.MeniAkt(Kluc))
        ' Exactly one window of type T must have come up. Zero means MeniAkt showed none modally.
        Assert.AreEqual(1, Videni.Count)
    End Sub

    <Test>
    Public Sub Komintenti()
        ' MeniAkt opens the window, and messages are pumped before it is cast to the mask type.
        Dim f = OtvoriOpcija(Of MaskKomint)("a-komint")
        ' Vnesi leaves the field through SelectNextControl, so typing a code runs the same
        ' validation as a user moving on.
        Vnesi(f, "txtSifra", "9901")
        Vnesi(f, "txtIme", "Тест коминтент")
        Vnesi(f, "txtMesto", "Скопје")
        ' The bank tab and the focused bank list make the bank code and account go into the list,
        ' checked below as row RbrBan = 1.
        Pole(Of TabControl)(f, "MojTabCel").SelectedIndex = 1
        Pole(Of Control)(f, "lstBanki").Focus()
        Vnesi(f, "txtSifBan", "B9")
        Vnesi(f, "txtZSmetka", "300-123")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("Скопје", Sql("SELECT Mesto FROM Komint WHERE Sif_Komint = 9901 AND ImaBanka = 'D'"))
        Assert.AreEqual("B9 300-123", Sql("SELECT CONCAT(Sifra_Ban, ' ', Smetka) FROM KomintBanki WHERE Sif_Komint = 9901 AND RbrBan = 1"))
        ' Typing the saved code again loads the record. The bank's name comes from Banki through
        ' code B9.
        Vnesi(f, "txtSifra", "9901")
        Assert.AreEqual("Тест коминтент", Pole(Of TextBox)(f, "txtIme").Text)
        Assert.AreEqual("Тест банка", Pole(Of NasLstEd)(f, "lstBanki").Pole("Ime", 1))
        ' Odgovori answers Yes to the delete confirmation while Brisi waits on it.
        Odgovori(DialogResult.Yes, Sub() Assert.IsTrue(f.Brisi()))
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Komint k, KomintBanki b WHERE k.Sif_Komint = 9901 OR b.Sif_Komint = 9901"))
        ' A wrong bank code cancelled with Esc does not keep the user on the bank tab.
        Pole(Of TabControl)(f, "MojTabCel").SelectedIndex = 1
        Pole(Of Control)(f, "lstBanki").Focus()
        ' Z9 is not a bank set up here, so validation keeps the focus in txtSifBan and Vnesi
        ' returns False.
        Assert.IsFalse(Vnesi(f, "txtSifBan", "Z9"))
        f.Otkazi()
        Pole(Of TabControl)(f, "MojTabCel").SelectedIndex = 0
        Osvezi()
        Assert.IsTrue(Pole(Of Control)(f, "txtIme").Focused)
        f.Close()
    End Sub

    <Test>
    Public Sub Rabotnici()
        ' The pre-existing row carries bank B9, which no field sets below. The save must keep it,
        ' as the later CONCAT asserts.
        Sql("INSERT INTO Rabotnik (Sifra_Rab, ImeRab, Sifraoper, Sif_Banka) VALUES (9901, @p0, 'OP9', 'B9')", "Стар")
        Dim Poraki As String = ""
        Dim f As MaskRabotnik = Nothing
        ' Messages shown while the window opens are answered OK and collected, and none are
        ' expected. f is set inside the lambda.
        Poraki = Odgovori(DialogResult.OK, Sub() f = OtvoriOpcija(Of MaskRabotnik)("a-rabotnici"))
        Assert.AreEqual("", Poraki)
        ' Firm 99 from the setup is in Firmi when the window opens.
        Assert.IsTrue(Pole(Of Boolean)(f, "bImaFirmi"))
        Vnesi(f, "txtSifra", "9901")
        ' Loading the employee fills the operator combo with the code followed by the operator's
        ' name from Operatori.
        Assert.AreEqual("OP9 Тест оператор", Pole(Of ComboBox)(f, "lstSifraOper").Text)
        Vnesi(f, "txtIme", "Тест работник")
        Vnesi(f, "txtemail_adr", "rab@arhiva.test")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("Тест работник rab@arhiva.test B9", Sql("SELECT CONCAT(ImeRab, ' ', email_Adr, ' ', Sif_Banka) FROM Rabotnik WHERE Sifra_Rab = 9901"))
        Vnesi(f, "txtSifra", "9901")
        Assert.AreEqual("rab@arhiva.test", Pole(Of TextBox)(f, "txtemail_adr").Text)
        Odgovori(DialogResult.Yes, Sub() Assert.IsTrue(f.Brisi()))
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM Rabotnik WHERE Sifra_Rab = 9901"))
        f.Close()
    End Sub

    <Test>
    Public Sub OrganizacioniEdinici()
        Dim f = OtvoriOpcija(Of MaskOrgEd)("a-orged")
        Vnesi(f, "txtSifra", "9901")
        Vnesi(f, "txtIme", "Тест единица")
        ' Leaving the group field looks G9 up and shows its name in the label.
        Vnesi(f, "txtSif_GrOrg", "G9")
        Assert.AreEqual("Тест група ОЕ", Pole(Of Label)(f, "lblImeGrOrg").Text)
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("G9", Sql("SELECT Sif_GrOrg FROM OrgEd WHERE Sifra_Oe = 9901"))
        ' The saved name is read back through the document-type lookups, and after the rename and
        ' the delete as well.
        Assert.AreEqual("Тест единица", BazaArhVidDokum.ImeDaj("9901"))
        Vnesi(f, "txtSifra", "9901")
        Vnesi(f, "txtIme", "Нов назив")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("Нов назив", BazaArhSostDokum.ImeDaj("9901"))
        Vnesi(f, "txtSifra", "9901")
        Odgovori(DialogResult.Yes, Sub() Assert.IsTrue(f.Brisi()))
        Assert.AreEqual("", BazaArhVidDokum.ImeDaj("9901"))
        ' cmdKraj must close and dispose the window.
        Pole(Of Button)(f, "cmdKraj").PerformClick()
        Assert.IsTrue(f.IsDisposed)
    End Sub

    ''' <summary>A privilege taken away in MaskPriv makes ImaDozvola refuse that option at the next log-in;
    ''' deleting the group's privileges gives the defaults back.</summary>
    <Test>
    Public Sub Privilegii()
        ' Builds the menu definitions whose options the privilege grid lists.
        MeniDef.InicDefMenija()
        Dim f = OtvoriOpcija(Of MaskPriv)("a-privil")
        ' 'tst9' has no Privilegii rows after the setup, so the grid shows defaults with entry
        ' allowed.
        Vnesi(f, "txtSifra", "tst9")
        Dim Mreza = Pole(Of NasLstEd)(f, "lstPriv")
        Dim Red As Integer = 1
        ' Grid rows count from 1. Red ends on the row whose option is a-komint.
        While Mreza.Pole("Moznost", Red) <> "a-komint"
            Red += 1
        End While
        Assert.AreEqual("D", Mreza.Pole("Vleguvanje", Red))
        Mreza.Focus()
        ' The edit field starts on row 1, and each Down moves it one row. For Red = 4 that makes
        ' three presses.
        For i As Integer = 2 To Red
            Pritisni(Pole(Of Control)(f, "txtVleguvanje"), Keys.Down)
        Next
        ' A lowercase n is typed, and the reload shows it stored as "N".
        Vnesi(f, "txtVleguvanje", "n")
        Assert.IsTrue(f.Zacuvaj())
        ' A new Korisnik reads the privileges afresh, as a log-in does. Only the changed option is
        ' refused.
        Assert.IsFalse(New Korisnik("tst9kor").ImaDozvola("a-komint", Korisnik.TipOperacija.Vleguvanje))
        Assert.IsTrue(New Korisnik("tst9kor").ImaDozvola("a-orged", Korisnik.TipOperacija.Vleguvanje))
        Vnesi(f, "txtSifra", "tst9")
        Assert.AreEqual("N", Mreza.Pole("Vleguvanje", Red))
        Odgovori(DialogResult.Yes, Sub() Assert.IsTrue(f.Brisi()))
        Assert.IsTrue(New Korisnik("tst9kor").ImaDozvola("a-komint", Korisnik.TipOperacija.Vleguvanje))
        ' No group 'nema9' exists, so the save is refused with a message naming the code.
        Vnesi(f, "txtSifra", "nema9")
        Assert.That(Odgovori(DialogResult.OK, Sub() Assert.IsFalse(f.Zacuvaj())), Does.Contain("nema9"))
        f.Close()
        modPrv.TekKorisnik = New Korisnik("arhiva")
    End Sub

    <Test>
    Public Sub PrivilegiiPoOrgEdTip()
        ' Unit 9902 is not cleared by the setup, so IGNORE keeps a second run from failing on its
        ' key.
        Sql("INSERT IGNORE INTO OrgEd (Sifra_Oe, ImeOE) VALUES (9902, @p0)", "ОЕ за привилегии")
        Dim f = OtvoriOpcija(Of MaskPrivOrgTip)("a-privorgtip")
        Vnesi(f, "txtSifra_GrKor", "tst9")
        Vnesi(f, "txtSifra_Oe", "9902")
        Vnesi(f, "txtSifra_Dok", "9901")
        Vnesi(f, "txtDozvola", "N")
        Assert.IsTrue(f.Zacuvaj())
        Assert.AreEqual("N", Sql("SELECT Dozvola FROM PrivOrgTip WHERE Sifra_GrKor = 'tst9' AND Sifra_Oe = 9902 AND Sifra_Dok = 9901"))
        Vnesi(f, "txtSifra_GrKor", "tst9")
        Vnesi(f, "txtSifra_Oe", "9902")
        Vnesi(f, "txtSifra_Dok", "9901")
        Assert.AreEqual("N", Pole(Of TextBox)(f, "txtDozvola").Text)
        Odgovori(DialogResult.Yes, Sub() Assert.IsTrue(f.Brisi()))
        Assert.AreEqual(0, Sql("SELECT COUNT(*) FROM PrivOrgTip WHERE Sifra_GrKor = 'tst9'"))
        f.Close()
    End Sub

    <Test>
    Public Sub PrivilegiiZaKoncepti()
        ' OdMeni clicks the main menu item and takes the active MDI child rather than calling
        ' MeniAkt. Row 'tst9'/FAKT is cleared by the next run's setup.
        Dim f = OdMeni(Of MaskPrivKoncept)("a-priv-koncept")

        Vnesi(f, "txtSifra_GrKor", "tst9")
        Vnesi(f, "txtKoncept", "FAKT")
        Vnesi(f, "txtImeKoncept", "Концепт фактура")
        Vnesi(f, "txtDozvola", "D")
        Assert.IsTrue(f.Zacuvaj())
        Vnesi(f, "txtSifra_GrKor", "tst9")
        Vnesi(f, "txtKoncept", "FAKT")
        Assert.AreEqual("Концепт фактура", Pole(Of TextBox)(f, "txtImeKoncept").Text)
        Assert.AreEqual("D", Sql("SELECT Dozvola FROM PrivKoncept WHERE Sifra_GrKor = 'tst9' AND Koncept = 'FAKT'"))
        f.Close()
    End Sub

    <Test>
    Public Sub ZaProgramata()
        Dim Korisnik As String = ""
        ' The label is read while the About dialog is still open.
        Dijalog(Of frmAbout)("a-about", Sub(f) Korisnik = Pole(Of Label)(f, "txtKorisnik").Text)
        Assert.AreEqual(modPrv.TekKorisnik.Ime & " (" & wArhiva5.Korisnik.OdrGrupaKorisnici & ")", Korisnik)
    End Sub

    ''' <summary>A wrong old password and a mismatched repeat are refused; a change makes the next log-in
    ''' need the new password.</summary>
    <Test>
    Public Sub PromenaLozinka()
        ' A user left from an earlier run would make CREATE USER fail.
        Sql("DROP USER IF EXISTS 'tst9loz'@'%'")
        Sql("CREATE USER 'tst9loz'@'%' IDENTIFIED BY @p0", "stara9")
        Sql("GRANT ALL PRIVILEGES ON arhiva.* TO 'tst9loz'@'%'")
        ' The dialog works on modPrv.cn and TekKorisnik, so both are switched to the test login
        ' and kept for the Finally.
        Dim cnArhiva = modPrv.cn, KorArhiva = modPrv.TekKorisnik
        modPrv.cn = TestBaza.Otvori("tst9loz", "stara9")
        modPrv.TekKorisnik = New Korisnik("tst9loz")
        Try
            Dim Poraki As New List(Of String)
            Dim Zatvorena As Boolean = False
            Dijalog(Of PromLozinka)("a-password",
                Sub(f)
                    ' Three attempts: a wrong old password, a mismatched repeat, then a correct
                    ' change. Each message is answered Yes and its text kept in order.
                    For Each Obid As String() In {({"pogresna", "nova9", "nova9"}), ({"stara9", "nova9", "nova8"}), ({"stara9", "nova9", "nova9"})}
                        Pole(Of TextBox)(f, "txtStara").Text = Obid(0)
                        Pole(Of TextBox)(f, "txtNova").Text = Obid(1)
                        Pole(Of TextBox)(f, "txtPovtori").Text = Obid(2)
                        Poraki.Add(Odgovori(DialogResult.Yes, Sub() Pole(Of Button)(f, "cmdPotvrdi").PerformClick()))
                    Next
                    Zatvorena = Not f.Visible
                End Sub)
            Assert.That(Poraki(0), Does.Contain("Старата лозинка"))
            Assert.That(Poraki(1), Does.Contain("повторената"))
            Assert.That(Poraki(2), Does.Contain("променета"))
            Assert.IsTrue(Zatvorena)
            ' The new password must open a connection, and the old one must be refused.
            TestBaza.Otvori("tst9loz", "nova9").Close()
            Assert.Throws(Of SqlClient.SqlException)(Sub() TestBaza.Otvori("tst9loz", "stara9"))
        Finally
            ' Restores the main connection and user and drops the login even when an assert
            ' failed.
            modPrv.cn.Close()
            modPrv.cn = cnArhiva
            modPrv.TekKorisnik = KorArhiva
            Sql("DROP USER IF EXISTS 'tst9loz'@'%'")
        End Try
    End Sub

    <Test>
    Public Sub TekovniOpcii()
        ' The report language is kept so the Finally can put it back through the same dialog.
        Dim Jazik As String = Zemi.JazikIzv
        Try
            Dijalog(Of PromTekOpcii)("a-tekopc", Sub(f)
                                                     Vnesi(f, "txtJazikIzv", "al")
                                                     Pole(Of Button)(f, "cmdPotvrdi").PerformClick()
                                                 End Sub)
            ' The typed "al" is stored uppercased.
            Assert.AreEqual("AL", Zemi.JazikIzv)
        Finally
            Dijalog(Of PromTekOpcii)("a-tekopc", Sub(f)
                                                     Vnesi(f, "txtJazikIzv", Jazik)
                                                     Pole(Of Button)(f, "cmdPotvrdi").PerformClick()
                                                 End Sub)
        End Try

    End Sub
End Class
