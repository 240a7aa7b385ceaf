Imports System.Data.SqlClient

''' <summary>
''' The rules of the archive's stored procedures that the jobs rest on, called through SqlClient
''' with the names, types and directions the program's own code sends. Each test works inside a
''' transaction that is rolled back at the end.
''' </summary>
<TestFixture>
Public Class BazaProcedureTests
    Private cnTest As SqlConnection
    Private tn As SqlTransaction

    <SetUp>
    Public Sub Otvori()
        cnTest = TestBaza.Otvori()
        tn = cnTest.BeginTransaction()
    End Sub

    <TearDown>
    Public Sub Zatvori()
        If tn IsNot Nothing Then tn.Rollback()
        cnTest.Close()
    End Sub

    Private Function Kom(ByVal Ime As String, ByVal ParamArray Par() As SqlParameter) As SqlCommand
        Dim cmd As New SqlCommand(Ime, cnTest, tn)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.Parameters.AddRange(Par)
        Return cmd
    End Function

    Private Shared Function P(ByVal Ime As String, ByVal Vrednost As Object) As SqlParameter
        Return New SqlParameter(Ime, Vrednost)
    End Function

    Private Shared Function Izlez(ByVal Ime As String, Optional ByVal Pravec As ParameterDirection = ParameterDirection.Output) As SqlParameter
        Dim par As New SqlParameter(Ime, SqlDbType.Int)
        par.Direction = Pravec
        Return par
    End Function

    Private Shared Function Tabela(ByVal cmd As SqlCommand) As DataTable
        Dim ds As New DataSet
        Dim da As New SqlDataAdapter(cmd)
        da.Fill(ds)
        Return ds.Tables(0)
    End Function

    Private Shared Function Kolona(ByVal dt As DataTable, ByVal Ime As String) As String()
        Dim Vr As New List(Of String)
        For Each r As DataRow In dt.Rows : Vr.Add(Convert.ToString(r(Ime))) : Next
        Return Vr.ToArray()
    End Function

    Private Sub Tekst(ByVal Sql As String)
        Dim cmd As New SqlCommand(Sql, cnTest, tn)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>A record saved as BazaArhDokumenti.ParamOpst sends it: the key as text.</summary>
    Private Sub ZacuvajDok(ByVal God As String, ByVal Broj As String, ByVal Pod As String, ByVal Sifra_Oe As Object, ByVal Sifra_Kup As Object, ByVal Datum_Arh As Date)
        Kom("arh_ZacuvajArhDokumenti", P("@Delov_God", God), P("@Arh_Broj", Broj), P("@PodBroevi", Pod),
            P("@Predmet", "Dogovor " & Broj), P("@Datum_Dok", Datum_Arh), P("@Sifra_Kup", Sifra_Kup), P("@Ime_Lice", ""),
            P("@BrojDok", "15/1"), P("@Sifra_Oe", Sifra_Oe), P("@Datum_Arh", Datum_Arh), P("@Sif_PodVid", DBNull.Value),
            P("@Br_Lista_Dok", 2), P("@Iznos_Dok", 10.5D), P("@Sif_SostDok", DBNull.Value), P("@Traen_Dok", "D"),
            P("@PatekaDok", DBNull.Value), P("@Vaznost_Dok", DBNull.Value)).ExecuteNonQuery()
    End Sub

    <Test>
    Public Sub SledenArhBrojIPodBroj_NajgolemiotVoGodinataINaBrojot()
        ZacuvajDok("2091", "4", "1", DBNull.Value, DBNull.Value, #3/2/2091#)
        ZacuvajDok("2091", "4", "2", DBNull.Value, DBNull.Value, #3/2/2091#)
        ZacuvajDok("2091", "3", "5", DBNull.Value, DBNull.Value, #3/2/2091#)
        ZacuvajDok("2090", "9", "1", DBNull.Value, DBNull.Value, #3/2/2090#)

        ' As BazaArhDokumenti.SledenBroj: the year as text.
        Dim cmd = Kom("arh_NajdiSleden_ArhBroj", P("@Delov_God", "2091"), Izlez("@Arh_Broj"), Izlez("@Greska", ParameterDirection.ReturnValue))
        cmd.ExecuteNonQuery()
        Assert.AreEqual(0, cmd.Parameters("@Greska").Value)
        Assert.AreEqual(4, cmd.Parameters("@Arh_Broj").Value)

        ' As ObrPolniArhDokrVrski.SledenBrojPodBroevi: year and number as integers.
        cmd = Kom("arh_NajdiSleden_PodBroj", P("@Delov_God", 2091), P("@Arh_Broj", 4), Izlez("@PodBroevi"), Izlez("@Greska", ParameterDirection.ReturnValue))
        cmd.ExecuteNonQuery()
        Assert.AreEqual(0, cmd.Parameters("@Greska").Value)
        Assert.AreEqual(2, cmd.Parameters("@PodBroevi").Value)

        ' A year without records gives 0, so the program offers 1.
        cmd = Kom("arh_NajdiSleden_ArhBroj", P("@Delov_God", "2092"), Izlez("@Arh_Broj"), Izlez("@Greska", ParameterDirection.ReturnValue))
        cmd.ExecuteNonQuery()
        Assert.AreEqual(0, cmd.Parameters("@Greska").Value)
        Assert.AreEqual(0, cmd.Parameters("@Arh_Broj").Value)
    End Sub

    <Test>
    Public Sub BrisiMatic_TabelataPoImeVoBiloKojaGolemina()
        Kom("arh_ZacuvajArhVidDokum", P("@Sif_VidDok", "91"), P("@ImeVidDok", "Dogovori")).ExecuteNonQuery()
        Kom("arh_ZacuvajArhSostDok", P("@Sif_SostDok", "91"), P("@ImeSostDok", "Aktiven")).ExecuteNonQuery()
        Kom("arh_ZacuvajPodVidDok", P("@Sif_PodVid", "9191"), P("@ImePodVid", "Kupoprodazni"), P("@Sif_VidDok", "91"), P("@Trajnost", 10),
            P("@Pec_PodBroevi", "D"), P("@Naslov1", "KNIGA"), P("@Naslov2", ""), P("@Naslov3", "")).ExecuteNonQuery()
        ' Loads as the three Baza classes' ParamPodigni send them (SostDok's String overload: Int16).
        Dim Vid = Kom("arh_PodigniMatic", P("@Sifra", "91"), P("@Tabela", "ArhVidDokum"))
        Dim Sost = Kom("arh_PodigniMatic", P("@Sifra", Convert.ToInt16("91")), P("@Tabela", "ArhSostDok"))
        Dim PodVid = Kom("arh_PodigniMatic", P("@Sifra", "9191"), P("@Tabela", "ArhPodVidDok"))
        Assert.AreEqual("Dogovori", Tabela(Vid).Rows(0)("ImeVidDok"))
        Assert.AreEqual("Aktiven", Tabela(Sost).Rows(0)("ImeSostDok"))
        Assert.AreEqual(10, Tabela(PodVid).Rows(0)("Trajnost"))

        ' Deletes with the table names as the classes' ParamBrisi spell them.
        Kom("arh_BrisiMatic", P("@Sifra", "91"), P("@Tabela", "ARHVIDDOKUM")).ExecuteNonQuery()
        Kom("arh_BrisiMatic", P("@Sifra", "91"), P("@Tabela", "ArhSostDok")).ExecuteNonQuery()
        Kom("arh_BrisiMatic", P("@Sifra", "9191"), P("@Tabela", "ARHPODVIDDOK")).ExecuteNonQuery()
        Assert.AreEqual(0, Tabela(Vid).Rows.Count)
        Assert.AreEqual(0, Tabela(Sost).Rows.Count)
        Assert.AreEqual(0, Tabela(PodVid).Rows.Count)

        ' An unknown table reaches the program as an error.
        Dim ex = Assert.Throws(Of SqlException)(Sub() Kom("arh_BrisiMatic", P("@Sifra", "91"), P("@Tabela", "ArhNema")).ExecuteNonQuery())
        Assert.AreEqual(50000, ex.Number)
    End Sub

    <Test>
    Public Sub ZemiTrajnostDok_NepostoeckiotPodvidVoGreska()
        Kom("arh_ZacuvajPodVidDok", P("@Sif_PodVid", "9191"), P("@ImePodVid", "Fakturi"), P("@Sif_VidDok", "91"), P("@Trajnost", 10),
            P("@Pec_PodBroevi", "N"), P("@Naslov1", ""), P("@Naslov2", ""), P("@Naslov3", "")).ExecuteNonQuery()
        ' As ObrPolniArhDokrVrski.PodiGniArhPodVidDok.
        For Each Slucaj In {New With {.PodVid = "9191", .Greska = False, .Trajnost = CObj(10)},
                            New With {.PodVid = "", .Greska = True, .Trajnost = CObj(DBNull.Value)}}
            Dim cmd = Kom("arh_ZemiTrajnostDok", P("@Sif_PodVidDok", Slucaj.PodVid), Izlez("@Trajnost"), Izlez("@Greska", ParameterDirection.ReturnValue))
            cmd.ExecuteNonQuery()
            Assert.AreEqual(Slucaj.Greska, Convert.ToInt32(cmd.Parameters("@Greska").Value) <> 0, Slucaj.PodVid)
            Assert.AreEqual(Slucaj.Trajnost, cmd.Parameters("@Trajnost").Value, Slucaj.PodVid)
        Next
    End Sub

    <Test>
    Public Sub Rollback_NeOstavaNistoOdZapisot()
        ZacuvajDok("2091", "8", "1", "901", DBNull.Value, #3/2/2091#)
        Dim Drugi = Kom("arh_ZacuvajDrugiDoc", P("@Delov_God", "2091"), P("@Arh_Broj", "8"), P("@PodBroevi", "1"),
                        New SqlParameter("@SlikaDoc", SqlDbType.Image), New SqlParameter("@PatekaDoc", SqlDbType.NVarChar))
        Drugi.Parameters("@SlikaDoc").Value = New Byte() {1, 2, 3}
        Drugi.Parameters("@PatekaDoc").Value = "/tmp/skan.pdf"
        Drugi.ExecuteNonQuery()
        Kom("arh_ZacuvajDokrVrska", P("@Delov_God", "2091"), P("@Arh_Broj", "8"), P("@PodBroevi", "1"),
            P("@Sifra_Oe", 901), P("@Sifra_Dok", 5), P("@Broj_Dok", 1)).ExecuteNonQuery()
        tn.Rollback()
        tn = Nothing

        For Each Proc In {"arh_PodigniArhDokumenti", "arh_PodigniDrugiDoc", "arh_PodigniArhDokrVrska"}
            Assert.AreEqual(0, Tabela(Kom(Proc, P("@Delov_God", "2091"), P("@Arh_Broj", "8"), P("@PodBroevi", "1"))).Rows.Count, Proc)
        Next
    End Sub

    <Test>
    Public Sub ZemiPrivilOrgDok_DozvoleniteBroeviNaGrupata()
        ' As BazaKonfArhDozvBr.ParamOpst / ParamKluc: group, year and number as text, the unit as Int16.
        For Each Red In {({"tgrupa", "1", "2091", "7"}), ({"tgrupa", "2", "2092", ""}), ({"drugagr", "1", "2091", "8"})}
            Kom("arh_ZacuvajKonfArhDozvBr", P("@Sifra_GrKor", Red(0)), P("@Sifra_Oe", Convert.ToInt16(Red(1))),
                P("@Delov_God", Red(2)), P("@Arh_Broj", Red(3))).ExecuteNonQuery()
        Next
        Kom("arh_IzmeniKonfArhDozvBr", P("@Sifra_GrKor", "tgrupa"), P("@Sifra_Oe", CShort(1)), P("@Delov_God", "2091"), P("@Arh_Broj", "17")).ExecuteNonQuery()
        Kom("arh_BrisiKonfArhDozvBr", P("@Sifra_GrKor", "drugagr"), P("@Sifra_Oe", CShort(1))).ExecuteNonQuery()

        ' As MaskArhDokumenti.PopolniPrivil reads them.
        Dim Parovi As New List(Of String)
        For Each Grupa In {"tgrupa", "drugagr"}
            Using dr = Kom("arh_ZemiPrivilOrgDok", P("@Sifra_GrKor", Grupa)).ExecuteReader()
                While dr.Read
                    Parovi.Add(Grupa & ":" & Convert.ToString(dr!Delov_God) & "/" & Convert.ToString(dr!Arh_Broj))
                End While
            End Using
        Next
        Assert.AreEqual({"tgrupa:2091/17", "tgrupa:2092/"}, Parovi.ToArray())
    End Sub

    <Test>
    Public Sub SlikaIDrugiDok_SeVrakjaatKakoSeZacuvani()
        ZacuvajDok("2091", "1", "1", DBNull.Value, DBNull.Value, #3/2/2091#)
        Dim Slika(300000) As Byte
        For i = 0 To Slika.Length - 1 : Slika(i) = CByte(i Mod 251) : Next

        ' As ZacuvajSlika and PodigniEdnaSlika.
        Dim Zap = Kom("arh_ZacuvajDocSlika", P("@Delov_God", "2091"), P("@Arh_Broj", "1"), P("@PodBroevi", "1"), New SqlParameter("@SlikaDoc", SqlDbType.Image))
        Zap.Parameters("@SlikaDoc").Value = Slika
        Zap.ExecuteNonQuery()
        Using dr = Kom("arh_PodigniDocSlika", P("@Delov_God", "2091"), P("@Arh_Broj", "1"), P("@PodBroevi", "1")).ExecuteReader()
            Assert.IsTrue(dr.Read)
            Assert.AreEqual(Slika, dr("SlikaDoc"))
        End Using

        ' As ZacuvajDrugiDok: one command per record, run once per file; in FTP mode @SlikaDoc stays unset.
        Dim Drugi = Kom("arh_ZacuvajDrugiDoc", P("@Delov_God", "2091"), P("@Arh_Broj", "1"), P("@PodBroevi", "1"),
                        New SqlParameter("@SlikaDoc", SqlDbType.Image), New SqlParameter("@PatekaDoc", SqlDbType.NVarChar))
        For Each Fajl In {New With {.Pateka = "/skan/dogovor.pdf", .Podatok = CObj(New Byte() {37, 80, 68, 70})},
                          New With {.Pateka = "/skan/prazen.txt", .Podatok = CObj(DBNull.Value)}}
            Drugi.Parameters("@SlikaDoc").Value = Fajl.Podatok
            Drugi.Parameters("@PatekaDoc").Value = Fajl.Pateka
            Drugi.ExecuteNonQuery()
        Next
        Dim Ftp = Kom("arh_ZacuvajDrugiDoc", P("@Delov_God", "2091"), P("@Arh_Broj", "1"), P("@PodBroevi", "1"),
                      New SqlParameter("@SlikaDoc", SqlDbType.Image), New SqlParameter("@PatekaDoc", SqlDbType.NVarChar))
        Ftp.Parameters("@PatekaDoc").Value = "ftp://127.0.0.1/arhiva/2091_1_1_slika.png"
        Ftp.ExecuteNonQuery()

        ' As PodigniDrugiDoc: in the order stored.
        Dim Red = Tabela(Kom("arh_PodigniDrugiDoc", P("@Delov_God", "2091"), P("@Arh_Broj", "1"), P("@PodBroevi", "1"))).Rows
        Assert.AreEqual(3, Red.Count)
        Assert.AreEqual("/skan/dogovor.pdf", Red(0)("PatekaDoc"))
        Assert.AreEqual(New Byte() {37, 80, 68, 70}, Red(0)("SlikaDoc"))
        Assert.AreEqual(DBNull.Value, Red(1)("SlikaDoc"))
        Assert.AreEqual("ftp://127.0.0.1/arhiva/2091_1_1_slika.png", Red(2)("PatekaDoc"))
        Assert.AreEqual(DBNull.Value, Red(2)("SlikaDoc"))
    End Sub

    <Test>
    Public Sub PolniArhDokrVrski_KonfiguracijaIDokumentiZaArhiviranje()
        Tekst("INSERT INTO GrOrg (Sif_GrOrg, ImeGrOrg) VALUES ('TG', 'Prodavnici')")
        Tekst("INSERT INTO OrgEd (Sifra_Oe, ImeOE, Sif_GrOrg) VALUES (901, 'Prodavnica 1', 'TG'), (902, 'Magacin', NULL)")
        Tekst("INSERT INTO Komint (Sif_Komint, Ime_Komint) VALUES (9001, 'Kupuvac')")
        Tekst("INSERT INTO Nalog (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (95, 12, '2091-03-05')")
        Tekst("INSERT INTO Dokr (Sifra_Oe, Sifra_Dok, Broj_Dok, Godina, Datum_Dok, Sifra_Kup, Iznos, Opis, Sifra_Nal, Broj_Nal) VALUES " &
              "(901, 95, 1, 2091, '2091-03-01', 9001, 10.55, 'Faktura', 95, 12), (902, 95, 2, 2091, '2091-03-01', 9001, 3, 'Faktura', NULL, NULL), " &
              "(901, 96, 3, 2091, '2091-03-01', 9001, 4, 'Priemnica', NULL, NULL), (901, 95, 4, 2091, '2091-04-01', 9001, 5, 'Faktura', NULL, NULL)")
        ' As BazaKonfArhDokAvt.ParamOpst: document, order, number and year as Int, the group as text.
        For Each Red In {({95, "TG", 0, "0101"}), ({95, "0", 0, "0102"}), ({96, "XX", 0, "0103"})}
            Kom("arh_ZacuvajKonfArh", P("@Sifra_Dok", Red(0)), P("@Sif_GrOrg", Red(1)), P("@Sifra_Nal", Red(2)),
                P("@Arh_Broj", 0), P("@Delov_God", 0), P("@Sif_podVid", Red(3))).ExecuteNonQuery()
        Next

        ' The mask loads one row by the whole key.
        Dim Maska = Tabela(Kom("arh_PodigniKonfArh", P("@Sifra_Dok", 95), P("@Sif_GrOrg", "TG"), P("@Sifra_Nal", 0), P("@Arh_Broj", 0), P("@Delov_God", 0)))
        Assert.AreEqual(1, Maska.Rows.Count)
        Assert.AreEqual("0101", Maska.Rows(0)("Sif_podVid"))
        ' The fill run filters by unit (its group and rows without group) and by group, as text.
        Dim Run = Tabela(Kom("arh_PodigniKonfArh", P("@Sifra_Oe", "901")))
        Assert.AreEqual({"0102", "0101"}, Kolona(Run, "Sif_PodVid"))
        Run = Tabela(Kom("arh_PodigniKonfArh", P("@Sif_GrOrg", "TG"), P("@Sifra_Dok", "95")))
        Assert.AreEqual(1, Run.Rows.Count)

        ' The documents of the period for the group's row; an archived document is left out afterwards.
        Dim Lista = Kom("arh_DajListaDokrZaArh", P("@DatumOd", #3/1/2091#), P("@DatumDo", #3/31/2091#), P("@Sif_GrOrg", "TG"), P("@Sifra_Dok", "95"))
        Dim Dok = Tabela(Lista)
        Assert.AreEqual(1, Dok.Rows.Count)
        Assert.AreEqual(1, Dok.Rows(0)("Broj_Dok"))
        Assert.AreEqual(10.55D, Dok.Rows(0)("Toc200"))
        ZacuvajDok("2091", "1", "1", "901", "9001", #3/2/2091#)
        Kom("arh_ZacuvajDokrVrska", P("@Delov_God", 2091), P("@Arh_Broj", 1), P("@PodBroevi", 1),
            P("@Sifra_Oe", 901), P("@Sifra_Dok", 95), P("@Broj_Dok", 1)).ExecuteNonQuery()
        Assert.AreEqual(0, Tabela(Lista).Rows.Count)

        ' The entry form's link grid: the document with its partner and the order that books it.
        Dim Vrska = Tabela(Kom("arh_PodigniArhDokrVrska", P("@Delov_God", "2091"), P("@Arh_Broj", "1"), P("@PodBroevi", "1"))).Rows(0)
        Assert.AreEqual("Kupuvac", Vrska("ImeKup"))
        Assert.AreEqual(12, Vrska("Broj_Nal"))
        Assert.AreEqual(#3/5/2091#, Vrska("Datum_Nal"))
    End Sub

    <Test>
    Public Sub KnigaPodVidDok_FiltriPoOrgEdKomintentIBroj()
        For Each Red In {({"1", "901", "9001"}), ({"2", "902", "9002"}), ({"3", "903", "9003"}), ({"4", "901", "9009"})}
            ZacuvajDok("2091", Red(0), "1", Red(1), Red(2), #3/2/2091#)
        Next
        ZacuvajDok("2091", "5", "1", "901", "9001", #5/2/2091#)
        ' As IzvIzvestai.KnigaPodVidDok: text or NULL; @OrgEd = the ticked units.
        Dim Kniga = Tabela(Kom("arh_KnigaPodVidDok", P("@DatumOd", #3/1/2091#), P("@DatumDo", #3/31/2091#), P("@Sif_PodVid", DBNull.Value),
                               P("@OrgEd", "901,903"), P("@Sifra_Kup_Od", "9001"), P("@Sifra_Kup_Do", "9005"), P("@Broj_Od", DBNull.Value), P("@Broj_Do", "3")))
        Assert.AreEqual({"1", "3"}, Kolona(Kniga, "Arh_Broj"))
        Dim Delovodnik = Tabela(Kom("arh_Delovodnik", P("@DatumOd", #3/1/2091#), P("@DatumDo", #3/2/2091#)))
        Assert.AreEqual(4, Delovodnik.Rows.Count)
    End Sub

    <Test>
    Public Sub Konfig_DelovnaGodinaINovoPole()
        ' As ObrPromDelovGod, then the value as ObrKonfigIzm.PodigniKonfig reads it.
        Kom("arh_PromeniDelovGod", P("@Delov_God", "2093")).ExecuteNonQuery()
        Dim Pole = Kom("arh_KonfigPole", P("@Pole", "DelovGod"), New SqlParameter("@Vred", SqlDbType.VarChar))
        Pole.Parameters("@Vred").Direction = ParameterDirection.Output
        Pole.Parameters("@Vred").Size = 50
        Pole.ExecuteNonQuery()
        Assert.AreEqual("2093", Pole.Parameters("@Vred").Value)
        tn.Rollback()
        tn = Nothing

        ' As ObrKonfigIzm.IzvrsiObrabotka (no transaction): a new field; a text value arrives quoted.
        Dim Konfig = Kom("arh_Konfig")
        Konfig.Parameters.Add("@Pole", "TestGrad")
        Konfig.Parameters.Add("@DataType", "varchar")
        Konfig.Parameters.Add("@Golemina", "20")
        Konfig.Parameters.Add("@Vrednost", "'Skopje'")
        Konfig.Parameters.Add("@Akcija", "D")
        Konfig.ExecuteNonQuery()
        Pole.Transaction = Nothing
        Pole.Parameters("@Pole").Value = "TestGrad"
        Pole.ExecuteNonQuery()
        Assert.AreEqual("Skopje", Pole.Parameters("@Vred").Value)
        ' "N" at start changes nothing.
        Konfig.Parameters("@Vrednost").Value = "'Bitola'"
        Konfig.Parameters("@Akcija").Value = "N"
        Konfig.ExecuteNonQuery()
        Pole.ExecuteNonQuery()
        Assert.AreEqual("Skopje", Pole.Parameters("@Vred").Value)
    End Sub
End Class
