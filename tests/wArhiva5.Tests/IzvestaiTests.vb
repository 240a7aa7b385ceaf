Imports wArhiva5
Imports CrystalDecisions.Windows.Forms

''' <summary>
''' The report jobs as MeniAktSite.MeniAkt opens them: the listing form filled in and confirmed,
''' then the report window it opens, with the title and the rows the procedure returned.
''' </summary>
<TestFixture>
Public Class IzvestaiTests

    ''' <summary>
    ''' Runs once for the fixture. It deletes, then reseeds, the rows the reports read, limited to
    ''' the test codes (931, 932, '93', '9301', 93) and the years 2092 to 2094, so every run starts
    ''' from the same data.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Podgotvi()
        TestForma.Pocni()
        ' Each entry is a table name followed by its WHERE clause, so the DELETE removes only rows
        ' in the test key ranges.
        For Each t As String In New String() {"Arh_Dokumenti WHERE Delov_God IN (2092, 2093)", "Arh_DrugiDoc WHERE Delov_God = 2093",
                                              "OrgEd WHERE Sifra_Oe IN (931, 932)", "Komint WHERE Sif_Komint IN (931, 932)",
                                              "ArhVidDokum WHERE Sif_VidDok = '93'", "ArhPodVidDok WHERE Sif_PodVid = '9301'",
                                              "ArhSostDok WHERE Sif_SostDok = 93", "Rabotnik WHERE Sifra_Rab = 931",
                                              "ArhDefPotpis WHERE Sifra_Oe = 931", "KonfArhDokAvt WHERE Delov_God IN (2093, 2094)"}
            Sql("DELETE FROM " & t)
        Next
        ' Text values are passed as @p0, @p1 in placeholder order, and the rest are written as
        ' literals in the SQL.
        Sql("INSERT INTO OrgEd (Sifra_Oe, ImeOE) VALUES (931, @p0), (932, @p1)", "ОЕ Извештаи", "ОЕ Друга")
        Sql("INSERT INTO Komint (Sif_Komint, Ime_Komint) VALUES (931, @p0), (932, @p1)", "Коминтент А", "Коминтент Б")
        Sql("INSERT INTO ArhVidDokum VALUES ('93', @p0)", "Вид Извештаи")
        ' Sub-kind 9301 carries both titles. The filtered sub-kind book expects Naslov1 as its
        ' report title and Naslov2 inside its sub-title.
        Sql("INSERT INTO ArhPodVidDok (Sif_PodVid, ImePodVid, Sif_VidDok, Naslov1, Naslov2) VALUES ('9301', @p0, '93', @p1, @p2)", "Подвид Извештаи", "КНИГА ДОГОВОРИ", "Втор наслов")
        Sql("INSERT INTO ArhSostDok VALUES (93, @p0)", "Состојба Извештаи")
        Sql("INSERT INTO Rabotnik (Sifra_Rab, ImeRab, Sifra_Oe) VALUES (931, @p0, 931)", "Работник Извештаи")
        Sql("INSERT INTO ArhDefPotpis VALUES (931, 1, 931)")
        ' There are two configuration rows, one for 2093 and one for 2094, so the configuration
        ' overview asked for 2093 must show exactly one row.
        Sql("INSERT INTO KonfArhDokAvt (Sifra_Dok, Sif_GrOrg, Sifra_Nal, Arh_Broj, Delov_God) VALUES (931, '0', 0, 0, 2093), (932, '0', 0, 0, 2094)")
        ' Three documents fall in 2093 and one falls on 31.12.2092, outside every period asked
        ' for. Record 1 has sub-kind 9301, customer 931 and validity in 2095. Record 2 has 9301
        ' but customer 932. Record 3 has no sub-kind. Each filter test below relies on these
        ' differences.
        Sql("INSERT INTO Arh_Dokumenti (Delov_God, Arh_Broj, PodBroevi, Predmet, Sifra_Kup, Sifra_Oe, Datum_Arh, Sif_PodVid, Vaznost_Dok) VALUES " &
            "(2093, 1, 1, 'Dogovor A', 931, 931, '2093-02-01', '9301', '2095-01-01'), (2093, 2, 1, 'Dogovor B', 932, 932, '2093-03-01', '9301', NULL), " &
            "(2093, 3, 1, 'Dopis', 931, 931, '2093-12-31', NULL, NULL), (2092, 9, 1, 'Star', 931, 931, '2092-12-31', '9301', NULL)")
        ' Only record 2093/1 has a stored file. Its bytes spell "dogovor", and its path's file
        ' name is what the row-pick test looks for.
        Sql("INSERT INTO Arh_DrugiDoc (Delov_God, Arh_Broj, PodBroevi, SlikaDoc, PatekaDoc) VALUES (2093, 1, 1, @p0, '/dok/dogovor931.txt')", System.Text.Encoding.ASCII.GetBytes("dogovor"))
    End Sub

    ''' <summary>Confirms the listing form with the output chosen, returns the report window it opened.</summary>
    Private Function Prikazi(ByVal Podg As PodgOpst, Optional ByVal Kade As String = "E") As IzvPreglOpst
        ' The MDI children are captured before confirming, so NovIzvestaj can tell the window this
        ' click opened from any left open by earlier tests.
        Dim Pred As New List(Of Form)(modPrv.oForm.MdiChildren)
        ' optKade maps an output code to its radio button. With "E" the rows appear inside a
        ' CrystalReportViewer, and with "G" the grid sits directly on the report form.
        Pole(Of Dictionary(Of String, RadioButton))(Podg, "optKade")(Kade).Checked = True
        Pole(Of Button)(Podg, "cmdPotvrdi").PerformClick()
        Osvezi()
        ' The result is Nothing when the form refused the request and opened no window, which the
        ' refusal tests assert.
        Return NovIzvestaj(Pred)
    End Function

    ''' <summary>
    ''' Returns the first IzvPreglOpst child missing from the snapshot, or Nothing if none appeared.
    ''' </summary>
    Private Function NovIzvestaj(ByVal Pred As List(Of Form)) As IzvPreglOpst
        For Each f As Form In modPrv.oForm.MdiChildren
            If TypeOf f Is IzvPreglOpst AndAlso Not Pred.Contains(f) Then Return f
        Next
        Return Nothing
    End Function

    ''' <summary>The report as shown: title and sub-titles, then one line per row (cells joined by |).</summary>
    Private Function Prikazano(ByVal Izv As IzvPreglOpst) As String()
        ' Single() throws unless exactly one viewer exists, so windows opened with output "G"
        ' cannot be read by this helper.
        Dim Pregled As CrystalReportViewer = Izv.Controls.OfType(Of CrystalReportViewer).Single()
        Dim Linii As New List(Of String)
        ' Labels are taken in reverse control order so the title lands at index 0 and the
        ' sub-title at index 1. Rows therefore start at index 2, which is why tests count rows as
        ' p.Length - 2.
        For Each l As Label In Pregled.Controls.OfType(Of Label).Reverse()
            Linii.Add(l.Text)
        Next
        For Each r As DataGridViewRow In Pregled.Controls.OfType(Of DataGridView).Single().Rows
            ' Convert.ToString turns empty cells into "", so a row reads like "2093|3|1|..." and
            ' tests can match on prefixes.
            Linii.Add(String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.Value))))
        Next
        Return Linii.ToArray()
    End Function

    ''' <summary>
    ''' Opens the option by its menu key and fills both date fields. It returns T so callers can
    ''' keep filling fields specific to that form.
    ''' </summary>
    Private Function Kniga(Of T As PodgOpst)(ByVal Kluc As String, ByVal Od As String, ByVal Do1 As String) As T
        Dim Podg As T = OtvoriOpcija(Of T)(Kluc)
        Vnesi(Podg, "txtDatumOd", Od)
        Vnesi(Podg, "txtDatumDO", Do1)
        Return Podg
    End Function

    <Test>
    Public Sub Delovodnik_RedoviteNaPeriodot()
        Dim Izv = Prikazi(Kniga(Of PodgDelovodnik)("a-delovodnik", "01.01.2093", "31.12.2093"))
        Dim p = Prikazano(Izv)
        Assert.AreEqual("D E L O V O D N I K", p(0))
        ' Only the three 2093 records count, because the 2092 record is outside the period.
        Assert.AreEqual(3, p.Length - 2)
        ' p(4) is the third row and holds record 3, so the ledger lists records by number in
        ' ascending order.
        StringAssert.StartsWith("2093|3|1|", p(4))
        Izv.Close()
    End Sub

    <Test>
    Public Sub KnigaPodVid_SoFiltrite()
        Dim f = Kniga(Of PodgKnigaPodVid)("a-knigapodvid", "01.01.2093", "31.12.2093")
        Vnesi(f, "txtSif_PodVidDok", "9301")
        Vnesi(f, "txtKomintOd", "931")
        Vnesi(f, "txtKomintDo", "931")
        Dim Lista = Pole(Of CheckedListBox)(f, "lstSifra_Oe")
        ' Searching for "931 " with its trailing space checks the unit whose entry begins with
        ' code 931.
        Lista.SetItemChecked(Lista.FindString("931 "), True)
        Dim p = Prikazano(Prikazi(f))
        Assert.AreEqual("КНИГА ДОГОВОРИ", p(0))
        StringAssert.Contains("Втор наслов", p(1))
        StringAssert.Contains("kom.od: Коминтент А", p(1))
        ' Only record 1 passes, because record 2 has customer 932 and record 3 has no sub-kind.
        Assert.AreEqual(1, p.Length - 2)
        StringAssert.StartsWith("2093|1|1|", p(2))
    End Sub

    ''' <summary>F12 in a code field is left to the field (its list): the report is not run.</summary>
    <Test>
    Public Sub KnigaPodVid_F12VoPoleSoSifraNeGoPustaIzvestajot()
        Dim f = Kniga(Of PodgKnigaPodVid)("a-knigapodvid", "01.01.2093", "31.12.2093")
        ' The focus is put in a code field, which is the case where F12 must not run the report.
        f.ActiveControl = Pole(Of Control)(f, "txtKomintOd")
        Dim Pred As New List(Of Form)(modPrv.oForm.MdiChildren)
        ' The form sees the key first (KeyPreview).
        Assert.IsFalse(Pritisni(f, Keys.F12).Handled)
        ' No new report window appeared, so F12 did not confirm the form.
        Assert.IsNull(NovIzvestaj(Pred))
        f.Close()
    End Sub

    ''' <summary>A sub-kind that does not exist is refused when the report is asked for: no report, the focus stays in the field.</summary>
    <Test>
    Public Sub KnigaPodVid_NepostoeckiPodvidSeOdbiva()
        Dim f = Kniga(Of PodgKnigaPodVid)("a-knigapodvid", "01.01.2093", "31.12.2093")
        Dim PodVid As Control = Pole(Of Control)(f, "txtSif_PodVidDok")
        Vnesi(f, "txtSif_PodVidDok", "9999")
        ' Prikazi returns Nothing because the unknown code 9999 stops the report from opening.
        Assert.IsNull(Prikazi(f))
        Assert.IsTrue(PodVid.Focused)
        PodVid.Text = ""
        f.Close()
    End Sub

    <Test>
    Public Sub KnigaPodVid_PrazniFiltriOdatKakoNull_SiteRedoviNaPeriodot()

        ' With no filters the generic title is used instead of a sub-kind's Naslov1, and all three
        ' 2093 records are listed.
        Dim p = Prikazano(Prikazi(Kniga(Of PodgKnigaPodVid)("a-knigapodvid", "01.01.2093", "31.12.2093")))
        Assert.AreEqual("Kniga po podvidovi dokumenti", p(0))
        Assert.AreEqual(3, p.Length - 2)
    End Sub

    <Test>
    Public Sub KnigaVidDok_SoVaznost()
        Dim f = Kniga(Of PodgKnigaVidDok)("a-knigaviddok", "01.01.2093", "31.12.2093")
        Vnesi(f, "txtSif_VidDok", "93")
        ' Kind 93 without a validity range gives records 1 and 2, because record 3 has no sub-kind
        ' and so no kind.
        Assert.AreEqual(2, Prikazano(Prikazi(f)).Length - 2)
        Vnesi(f, "txtOd", "01.01.2095")
        Vnesi(f, "txtDo", "31.12.2095")
        ' Entering a range leaves chSite unchecked, so the range 2095 applies and only record 1,
        ' valid until 01.01.2095, remains.
        Assert.IsFalse(Pole(Of CheckBox)(f, "chSite").Checked)
        Dim p = Prikazano(Prikazi(f))
        Assert.AreEqual("Вид Извештаи", p(0))
        Assert.AreEqual(1, p.Length - 2)
        StringAssert.StartsWith("2093|1|1|", p(2))
    End Sub

    <Test>
    Public Sub Kniga_DatumiVoRazlicniGodini_SeOdbiva()
        For Each Kluc As String In {"a-knigapodvid", "a-knigaviddok"}
            ' The period spans 2092 and 2093, and both forms must refuse it. The base type is
            ' enough because only the dates are filled.
            Dim f = Kniga(Of PodgOpst)(Kluc, "01.12.2092", "31.01.2093")
            Dim Izv As IzvPreglOpst = Nothing
            ' Dialogs are answered with OK and their texts gathered. The refusal message must
            ' contain the "IstaGodina" resource string, and no window may open.
            Dim Poraki = Odgovori(DialogResult.OK, Sub() Izv = Prikazi(f))
            StringAssert.Contains(ResNasi.ResPorDaj().GetStrRob("IstaGodina"), Poraki)
            Assert.IsNull(Izv)
        Next
    End Sub

    <Test>
    Public Sub KorisniciPoGrupi()
        ' The listing must include a db_owner row for the user arhiva.
        Dim p = Prikazano(Prikazi(OtvoriOpcija(Of PodgPrGrOrgEd)("a-kor_po_grupi")))
        Assert.AreEqual("PREGLED NA KORISNICI PO GRUPI", p(0))
        CollectionAssert.Contains(p, "db_owner|Sopstvenik na bazata|arhiva")
    End Sub

    <TestCase("a-pregorged", "PREGLED NA ORGANIZACIONI EDINICI", "931|ОЕ Извештаи")>
    <TestCase("a-pregarhdefpotpis", "PREGLED NA DEFINICIJA NA POTPISI", "931|ОЕ Извештаи|1|931|Работник Извештаи")>
    Public Sub PregledSifrarnik(ByVal Klic As String, ByVal Naslov As String, ByVal Red As String)
        ' Each case gives a menu key, the expected title and the start of a row seeded in setup.
        ' On failure, the assertion message prints every shown line.
        Dim p = Prikazano(Prikazi(OtvoriOpcija(Of PodgBezParam)(Klic)))
        Assert.AreEqual(Naslov, p(0))
        Assert.IsTrue(p.Any(Function(l) l.StartsWith(Red)), String.Join(vbLf, p))
    End Sub

    <Test>
    Public Sub PregledRabotnici_AlbanskiNaslov()
        ' With Drzava set to "AL" the title changes. Finally restores "MK" even if the assertion
        ' fails, so later tests keep the default.
        TekParam.Drzava = "AL"
        Try
            Assert.AreEqual("Rishikimi i Punetoreve", Prikazano(Prikazi(OtvoriOpcija(Of PodgBezParam)("a-pregrabotnik")))(0))
        Finally
            TekParam.Drzava = "MK"
        End Try
    End Sub

    <Test>
    Public Sub MaskaKopcePregled_KonfiguracijataZaGodinata()
        ' This mask opens its overview with its own cmdPregled button, so the test takes the
        ' snapshot and calls NovIzvestaj directly.
        Dim f = OtvoriOpcija(Of MaskKonfArhDokAvt)("a-konfarhdok")
        Vnesi(f, "txtDelovGod", "2093")
        Dim Pred As New List(Of Form)(modPrv.oForm.MdiChildren)
        Pole(Of Button)(f, "cmdPregled").PerformClick()
        Dim p = Prikazano(NovIzvestaj(Pred))
        Assert.AreEqual("PREGLED KONFIGURACIJA NA DOKUMENTI ZA ARHIVIRAWE", p(0))
        Assert.AreEqual(1, p.Length - 2)
        ' Only the 2093 configuration row appears, with its fields in column order.
        StringAssert.StartsWith("931|0|0|0|2093|", p(2))
        f.Close()
    End Sub

    ''' <summary>Double-clicks a cell of the shown row, as the user picks it; returns the dialogs' texts.</summary>
    Private Function Izberi(ByVal Mreza As DataGridView, ByVal Red As Integer) As String
        Dim Poraki As String = ""
        ' OnCellDoubleClick is non-public, so reflection calls it to raise the same event a user's
        ' double-click would.
        Dim Metod = GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        SoDijalozi(Sub(f)
                       ' Each dialog shown during the call has its non-public msgbox_text appended
                       ' with "|" and is closed with OK. The ?. operator yields "" for forms
                       ' without that field.
                       Poraki &= Convert.ToString(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(f)) & "|"
                       f.DialogResult = DialogResult.OK
                   End Sub, Sub() Metod.Invoke(Mreza, New Object() {New DataGridViewCellEventArgs(1, Red)}))
        Return Poraki
    End Function

    <Test>
    Public Sub IzbranRed_KnigiteGoOtvoraatDokumentot_KnigataPoVidPorakuva()
        ' Picking a row with a stored document writes it to this path under the configured temp
        ' folder.
        Dim Datoteka As String = IO.Path.Combine(Zemi.ZemiKonfig("PatekaTemp"), "ArhTempDoc", "dogovor931.txt")
        ' Deleting the file first means the later ReadAllText proves that this pick wrote it.
        IO.File.Delete(Datoteka)
        Dim Izv = Prikazi(Kniga(Of PodgDelovodnik)("a-delovodnik", "01.01.2093", "31.12.2093"))
        ' Row 0 of the ascending ledger is record 1, the only record with a stored file.
        Izberi(Izv.Controls.OfType(Of CrystalReportViewer).Single().Controls.OfType(Of DataGridView).Single(), 0)
        Assert.AreEqual("dogovor", IO.File.ReadAllText(Datoteka))
        IO.File.Delete(Datoteka)

        ' In the grid sorted by number descending, the last row shown is record 1.
        Izv = Prikazi(Kniga(Of PodgKnigaPodVid)("a-knigapodvid", "01.01.2093", "31.12.2093"), "G")
        Dim Mreza = Izv.Controls.OfType(Of DataGridView).Single()
        ' Sorted descending, the rows are records 3, 2 and 1, so index 2 is record 1.
        Mreza.Sort(Mreza.Columns("Arh_Broj"), System.ComponentModel.ListSortDirection.Descending)
        Izberi(Mreza, 2)
        Assert.AreEqual("dogovor", IO.File.ReadAllText(Datoteka))
        IO.File.Delete(Datoteka)

        Izv = Prikazi(Kniga(Of PodgKnigaVidDok)("a-knigaviddok", "01.01.2093", "31.12.2093"))

        ' Picking a row in the kind book only shows a message and writes no file.
        StringAssert.Contains("Nema nareden izvestaj", Izberi(Izv.Controls.OfType(Of CrystalReportViewer).Single().Controls.OfType(Of DataGridView).Single(), 0))
        Assert.IsFalse(IO.File.Exists(Datoteka))
    End Sub

End Class
