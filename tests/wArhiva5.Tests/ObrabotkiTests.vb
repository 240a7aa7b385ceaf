Imports System.IO
Imports wArhiva5

''' <summary>
''' The processing jobs (ObrOpst forms), each opened as MeniAktSite opens it, fields typed and left,
''' then run with the run button, over the database and, for the new version, the FTP server that
''' 002_wArhiva5/ftp/start.sh starts (ARHIVA_FTP_PORT, ARHIVA_FTP_DIR).
''' </summary>
<TestFixture>
Public Class ObrabotkiTests

    ''' <summary>
    ''' The configuration is loaded once, so tests can read values such as DelovGod before they
    ''' change them.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Podgotvi()
        TestForma.Pocni()
        TekParam.Podigni()
    End Sub

    ''' <summary>Runs the job with the run button; message boxes are answered; returns the messages.</summary>
    Private Shared Function Obrabotaj(ByVal f As Form) As String
        ' The result is the form's message text followed by the dialog texts, so a job that only
        ' writes "Gotovo" returns exactly "Gotovo" and one that says nothing returns "".
        Dim Dijalozi As String = Odgovori(DialogResult.OK, Sub() Pole(Of Button)(f, "cmdObrabotka").PerformClick())
        Osvezi()
        Return Pole(Of TextBox)(f, "TekstPoraki").Text & Dijalozi
    End Function

    <Test>
    Public Sub PromenaNaDelovnaGodina()
        ' The year in force is kept in Bese; the Finally writes it back to Konfig and reloads, so
        ' later tests see the original year even when an assertion fails.
        Dim Bese As String = TekParam.DelovGod
        Try
            Dim f = OtvoriOpcija(Of ObrPromDelovGod)("a-promdelovgod")
            ' The form starts from the business year in force.
            Assert.AreEqual(Bese, Pole(Of TextBox)(f, "txtDelovGod").Text)
            Vnesi(f, "txtDelovGod", "2031")
            Assert.AreEqual("Gotovo", Obrabotaj(f))
            f.Close()
            ' The next log-in reads the configuration again; the entry form takes TekParam.DelovGod.
            TekParam.Podigni()
            Assert.AreEqual("2031", TekParam.DelovGod)
        Finally
            ' Every Konfig row gets the old year back, which is also what the next
            ' TekParam.Podigni reads.
            Sql("UPDATE Konfig SET DelovGod = @p0", Bese)
            TekParam.Podigni()
        End Try
    End Sub

    <Test>
    Public Sub PoleVoKonfiguracijaSePokazuvaISeMenuva()
        ' The field is set to 'N' first, so the form must show 'N' and the change to 'D' can be
        ' seen after the reload.
        Sql("UPDATE Konfig SET StazVoMeseci = 'N'")
        Dim f = OtvoriOpcija(Of ObrKonfigIzm)("a-konfigizm")
        Vnesi(f, "txtPole", "StazVoMeseci")
        Assert.AreEqual("N", Pole(Of TextBox)(f, "txtVrednost").Text)
        ' For an existing column the type chooser stays hidden; for a new field it appears, as the
        ' next test checks.
        Assert.IsFalse(Pole(Of Control)(f, "cboDataType").Visible)
        Vnesi(f, "txtVrednost", "D")
        Vnesi(f, "txtAkcija", "D")
        Assert.AreEqual(resTek.GetString("uspesno"), Obrabotaj(f))
        f.Close()
        TekParam.Podigni()
        Assert.AreEqual("D", TekParam.StazVoMeseci)
        ' 'N' is written back and reloaded so other tests start from the same setting.
        Sql("UPDATE Konfig SET StazVoMeseci = 'N'")
        TekParam.Podigni()
    End Sub

    <Test>
    Public Sub NepostoeckoPoleSeDodavaSoTipotIGoleminata()
        ' The column is dropped when present, so the field is new and the form must ask for its
        ' type and size.
        Sql("ALTER TABLE Konfig DROP COLUMN IF EXISTS TestObrPole")
        Dim f = OtvoriOpcija(Of ObrKonfigIzm)("a-konfigizm")
        Vnesi(f, "txtPole", "TestObrPole")
        Assert.AreEqual("", Pole(Of TextBox)(f, "txtVrednost").Text)
        Assert.IsTrue(Pole(Of Control)(f, "cboDataType").Visible)
        Vnesi(f, "cboDataType", "decimal")
        Dim Golemina As Control = Pole(Of Control)(f, "txtGolemina")
        Assert.IsTrue(Golemina.Visible)
        ' Inside its panel, where the user sees what is typed.
        Assert.LessOrEqual(Golemina.Right, Golemina.Parent.Width)
        ' The size "8,2" ends up as precision and scale of the column, decimal(8,2), and the value
        ' 12.50 is read back with both decimals.
        Vnesi(f, "txtGolemina", "8,2")
        Vnesi(f, "txtVrednost", "12.50")
        Vnesi(f, "txtAkcija", "D")
        Obrabotaj(f)
        f.Close()
        ' The column type is read from MySQL's information_schema for the current database.
        Assert.AreEqual("decimal(8,2)", Sql("SELECT COLUMN_TYPE FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = 'konfig' AND COLUMN_NAME = 'TestObrPole'"))
        TekParam.Podigni()
        Assert.AreEqual("12.50", TekParam.ZemiStr("TestObrPole"))
        ' The column is dropped at the end so the next run starts without it.
        Sql("ALTER TABLE Konfig DROP COLUMN TestObrPole")
    End Sub

    <Test>
    Public Sub PolnenjeSite1Sif()
        ' Unit 951 is created and Site1Sif emptied, so after the run its row there can only come
        ' from the job.
        Sql("DELETE FROM OrgEd WHERE Sifra_Oe = 951")
        Sql("INSERT INTO OrgEd (Sifra_Oe, ImeOE) VALUES (951, @p0)", "ОЕ за Site1Sif")
        Sql("DELETE FROM Site1Sif")
        Dim f = OtvoriOpcija(Of ObrPolniSite1Sif)("a-site1sif")
        Vnesi(f, "txtZapocni", "D")
        Assert.AreEqual("Gotovo", Obrabotaj(f))
        f.Close()
        ' The filled row is found by table name 'OrgEd' and the code as text '951', and holds the
        ' unit's name.
        Assert.AreEqual("ОЕ за Site1Sif", Sql("SELECT Ime FROM Site1Sif WHERE Tabela = 'OrgEd' AND Sifra = '951'"))
    End Sub

    <Test>
    Public Sub BezDNistoNeSeIzvrsuva()
        Sql("DELETE FROM Site1Sif")
        Dim f = OtvoriOpcija(Of ObrPolniSite1Sif)("a-site1sif")
        ' With 'N' in txtZapocni the run writes no message and raises no dialog, so Obrabotaj
        ' returns "" and Site1Sif stays empty.
        Vnesi(f, "txtZapocni", "N")
        Assert.AreEqual("", Obrabotaj(f))
        f.Close()
        Assert.AreEqual(0, CInt(Sql("SELECT COUNT(*) FROM Site1Sif")))
    End Sub

    <Test>
    Public Sub SkratuvanjeNaLogot()
        ' Only the "Gotovo" report is checked; the log itself is not examined.
        Dim f = OtvoriOpcija(Of ObrTruncateLog)("a-truncatelog")
        Vnesi(f, "txtZapocni", "D")
        Assert.AreEqual("Gotovo", Obrabotaj(f))
        f.Close()
    End Sub

    <Test>
    Public Sub PopravkaNaVlezIzlez()
        Sql("DELETE FROM Rabotnik WHERE Sifra_Rab = 951")
        Sql("INSERT INTO Rabotnik (Sifra_Rab, ImeRab) VALUES (951, @p0)", "Работник за влез/излез")
        Sql("DELETE FROM VlIzlRab WHERE Sifra_Rab = 951")
        ' Three entries: two on 2 March 2030, inside the range typed below, and one on 1 April,
        ' outside it.
        Sql("INSERT INTO VlIzlRab (Sifra_Rab, Datum, Kod) VALUES (951, '2030-03-02 07:58:12', 'V'), (951, '2030-03-02 16:01:40', 'I'), (951, '2030-04-01 08:00:00', 'V')")
        Dim f = OtvoriOpcija(Of ObrPopraviVlIzl)("a-popravivlizl")
        Vnesi(f, "txtSifra_Rab", "951")
        Assert.AreEqual("Работник за влез/излез", Pole(Of Label)(f, "lblImeRab").Text)
        Vnesi(f, "txtDatOd", "01.03.2030")
        Vnesi(f, "txtDatDo", "31.03.2030")
        ' Enter from the last date goes to the show button, not past it into the empty grid.
        Assert.IsTrue(Pole(Of Button)(f, "cmdPrik").Focused)
        Pole(Of Button)(f, "cmdPrik").PerformClick()
        Dim Lista As NasLstEd = Pole(Of NasLstEd)(f, "lstStavki")
        Assert.AreEqual(3, Lista.BrojNaRedici)
        ' Into the grid: the first row's code is changed, Enter moves to the next row.
        Lista.Focus()
        Osvezi()
        Dim txtKod As TextBox = Pole(Of TextBox)(f, "txtKod")
        ' The first row's code, 'V' at 07:58:12, becomes 'Z'; Enter must keep the edit in that row
        ' and move down.
        txtKod.Text = "Z"
        Pritisni(txtKod, Keys.Enter)
        ' The next row's code is selected, so the one key typed replaces it.
        Assert.AreEqual("I", txtKod.SelectedText)
        ' The run reports one document entered, matching the one changed row, while the second row
        ' keeps 'I' in the table.
        StringAssert.StartsWith("VNESENI SE 1 DOKUMENTI", Obrabotaj(f))
        f.Close()
        Assert.AreEqual("Z", Sql("SELECT Kod FROM VlIzlRab WHERE Sifra_Rab = 951 AND Datum = '2030-03-02 07:58:12'"))
        Assert.AreEqual("I", Sql("SELECT Kod FROM VlIzlRab WHERE Sifra_Rab = 951 AND Datum = '2030-03-02 16:01:40'"))
    End Sub

    <Test>
    Public Sub RezervnaKopijaNaBazata()
        ' A new folder named with a GUID, so only this run's backup files are counted.
        Dim Papka As String = Path.Combine(Path.GetTempPath(), "arhiva-backup-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Papka)
        Dim f = OtvoriOpcija(Of ObrBackupBaza)("a-backupbaza")
        Vnesi(f, "txtPateka", Papka)
        Dim Poraki As String = Obrabotaj(f)
        f.Close()
        StringAssert.EndsWith(resTek.GetString("uspesno"), Poraki)
        ' The konfig file's path appears in the messages, and its text starts with the business
        ' year and country separated by a tab.
        Dim Konfig As String = Directory.GetFiles(Papka, "arhiva_*_konfig.txt")(0)
        StringAssert.Contains(Konfig, Poraki)
        StringAssert.StartsWith(TekParam.DelovGod & vbTab & TekParam.Drzava, File.ReadAllText(Konfig))
        ' The folder must hold exactly as many files as schema arhiva has base tables.
        Assert.AreEqual(CInt(Sql("SELECT COUNT(*) FROM information_schema.TABLES WHERE TABLE_SCHEMA = 'arhiva' AND TABLE_TYPE = 'BASE TABLE'")), Directory.GetFiles(Papka).Length)
        Directory.Delete(Papka, True)
    End Sub

#Region " Nova verzija: vo posebna programa (kopija na NUnit konzolata), bidejki taa se restartira "
    ''' <summary>
    ''' Carries the VerServer setting from the launching test to the child runner, where
    ''' NovaVerzijaVoPrograma reads it back.
    ''' </summary>
    Private Const NovaVerzijaEnv As String = "ARHIVA_TEST_VERSERVER"

    ''' <summary>The program's folder: the console runner and the test's files, in a new temp folder.</summary>
    Private Shared Function NovaPapkaNaPrograma() As String
        ' Each call gets its own GUID-named folder, so the copied program can be replaced and
        ' restarted without touching the runner in use.
        Dim Papka As String = Path.Combine(Path.GetTempPath(), "arhiva-programa-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Papka)
        ' Starts from the folder of the running executable and climbs parent folders until
        ' nunit3-console.exe is found, so the loop relies on the runner lying in that folder or
        ' above it.
        Dim Runner As String = Path.GetDirectoryName(Path.GetFullPath(Environment.GetCommandLineArgs()(0)))
        While Not File.Exists(Path.Combine(Runner, "nunit3-console.exe"))
            Runner = Path.GetDirectoryName(Runner)
        End While
        ' Runner files are copied first and the test assembly's folder second, with overwrite on,
        ' so where both hold a file of the same name the test folder's copy is kept.
        For Each Izvor As String In {Runner, Path.GetDirectoryName(GetType(ObrabotkiTests).Assembly.Location)}
            For Each Fajl As String In Directory.GetFiles(Izvor)
                File.Copy(Fajl, Path.Combine(Papka, Path.GetFileName(Fajl)), True)
            Next
        Next
        Return Papka
    End Function

    ''' <summary>Runs NovaVerzijaVoPrograma with the runner copied into Papka, as that program.</summary>
    Private Shared Sub PustiVoPrograma(ByVal Papka As String, ByVal VerServer As String)
        ' exec makes the shell become mono, so the process waited on is the runner itself; only
        ' NovaVerzijaVoPrograma is selected, and all output is appended to runner.log in the
        ' folder.
        Dim Komanda As String = "exec mono '" & Papka & "/nunit3-console.exe' '" & Papka & "/wArhiva5.Tests.dll' --inprocess --domain=None --noresult" & _
            " --where 'test == wArhiva5.Tests.ObrabotkiTests.NovaVerzijaVoPrograma' >>'" & Papka & "/runner.log' 2>&1"
        Dim psi As New ProcessStartInfo("/bin/sh", "-c """ & Komanda & """")
        ' UseShellExecute must be False for EnvironmentVariables to reach the child process.
        psi.UseShellExecute = False
        psi.EnvironmentVariables(NovaVerzijaEnv) = VerServer
        Using p As Process = Process.Start(psi)
            ' Waits at most 120000 ms, two minutes; on timeout the failure names the folder so
            ' runner.log can be read.
            Assert.IsTrue(p.WaitForExit(120000), "runner.log: " & Papka)
        End Using
    End Sub

    ''' <summary>Setting of ftp/start.sh from the environment, or its default.</summary>
    Private Shared Function FtpPostavka(ByVal Ime As String, ByVal Inaku As String) As String
        ' For Ime "PORT" this reads ARHIVA_FTP_PORT; unset or empty gives Inaku.
        Dim Vred As String = Environment.GetEnvironmentVariable("ARHIVA_FTP_" & Ime)
        Return If(String.IsNullOrEmpty(Vred), Inaku, Vred)
    End Function

    ''' <summary>VerServer user:pass@host:port/novaverzija, with the given password.</summary>
    Private Shared Function VerServer(ByVal Lozinka As String) As String
        Return FtpPostavka("USER", "arhiva") & ":" & Lozinka & "@127.0.0.1:" & FtpPostavka("PORT", "2121") & "/novaverzija"
    End Function

    Private Shared Function FtpPapka() As String
        ' With the default base this is /tmp/arhiva-ftp/novaverzija, created when absent, so
        ' callers can write into it at once.
        Dim Papka As String = Path.Combine(FtpPostavka("DIR", "/tmp/arhiva-ftp"), "novaverzija")
        Directory.CreateDirectory(Papka)
        Return Papka
    End Function

    <Test>
    Public Sub NovaVerzijaSePrevzemaOdpakuvaKopiraIRestartira()
        ' The FTP folder is emptied, so only the two files written here are offered as the new
        ' version.
        For Each Fajl As String In Directory.GetFiles(FtpPapka())
            File.Delete(Fajl)
        Next
        ' verzija.zip holds nova.txt with "верзија 2", which must arrive unpacked in the program
        ' folder; promeni.txt must arrive as is and be named in the messages.
        Using zip As New Compression.ZipArchive(File.Create(Path.Combine(FtpPapka(), "verzija.zip")), Compression.ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry("nova.txt").Open())
                w.Write("верзија 2")
            End Using
        End Using
        File.WriteAllText(Path.Combine(FtpPapka(), "promeni.txt"), "промени")
        Dim Papka As String = NovaPapkaNaPrograma()
        ' The right password comes from ARHIVA_FTP_PASS, or "arhiva" when unset.
        PustiVoPrograma(Papka, VerServer(FtpPostavka("PASS", "arhiva")))
        Assert.AreEqual("верзија 2", File.ReadAllText(Path.Combine(Papka, "nova.txt")))
        Assert.AreEqual("промени", File.ReadAllText(Path.Combine(Papka, "promeni.txt")))
        StringAssert.Contains("promeni.txt", File.ReadAllText(Path.Combine(Papka, "poraki.txt")))
        ' The restarted program runs the same command again.
        Dim Kraj As Date = Now.AddSeconds(90)
        While Not File.Exists(Path.Combine(Papka, "restartirana.txt")) AndAlso Now < Kraj
            Threading.Thread.Sleep(500)
        End While
        Assert.IsTrue(File.Exists(Path.Combine(Papka, "restartirana.txt")), "runner.log: " & Papka)
        Directory.Delete(Papka, True)
    End Sub

    ''' <summary>Names, sizes and times of the files of the folder.</summary>
    Private Shared Function Sostojba(ByVal Papka As String) As String
        ' One line per file: name, length and last write time in UTC ticks, so any added, resized
        ' or rewritten file changes the text.
        Dim s As String = ""
        For Each Fajl As FileInfo In New DirectoryInfo(Papka).GetFiles()
            s &= Fajl.Name & " " & Fajl.Length & " " & Fajl.LastWriteTimeUtc.Ticks & vbLf
        Next
        Return s
    End Function

    <Test>
    Public Sub NeuspesnoPrevzemanjeNeJaMenuvaPapkataNaPrograma()
        Dim Papka As String = NovaPapkaNaPrograma()
        ' The state is taken before the run, so any file the failed update adds, replaces or
        ' rewrites shows in the comparison.
        Dim Bese As String = Sostojba(Papka)
        PustiVoPrograma(Papka, VerServer("pogresna"))
        Dim Poraki As String = File.ReadAllText(Path.Combine(Papka, "poraki.txt"))
        ' poraki.txt and runner.log are written by the run itself, so they are removed before
        ' comparing.
        File.Delete(Path.Combine(Papka, "poraki.txt"))
        File.Delete(Path.Combine(Papka, "runner.log"))
        Assert.AreEqual(Bese, Sostojba(Papka))
        Assert.IsFalse(File.Exists(Path.Combine(Papka, "restartirana.txt")))
        ' 530 is the FTP reply for a login that is not accepted, here caused by the wrong
        ' password.
        StringAssert.Contains("530", Poraki)
        StringAssert.Contains(resTek.GetString("greska_pri_nova_verzija"), Poraki)
        Directory.Delete(Papka, True)
    End Sub

    ''' <summary>
    ''' Inside the program started by the two tests above: the option chosen in a running main window
    ''' (MeniAktSite opens ObrNovaVerzija modal), run with its button; on error the code of the day is
    ''' typed into its question. The messages go to poraki.txt; the restarted program only leaves
    ''' restartirana.txt. After a restart the old program must end (its runner exits).
    ''' </summary>
    <Test, Explicit>
    Public Sub NovaVerzijaVoPrograma()
        Dim Papka As String = Application.StartupPath
        ' nova.txt exists only after the update has been unpacked, so this run is the restarted
        ' program: it leaves the marker and stops.
        If File.Exists(Path.Combine(Papka, "nova.txt")) Then
            File.WriteAllText(Path.Combine(Papka, "restartirana.txt"), "")
            Return
        End If
        ' The application's settings class is reached by reflection through its assembly, and its
        ' Default instance gets VerServer from the environment before the menu opens the job.
        Dim Postavki = CType(GetType(ObrOpst).Assembly.GetType("wArhiva5.My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        Postavki("VerServer") = Environment.GetEnvironmentVariable(NovaVerzijaEnv)
        ' Connection, current account and an MDI main window are set in modPrv as a logged-in
        ' program would have them.
        modPrv.cn = TestBaza.Otvori()
        TekKorisnik = New Korisnik("arhiva")
        modPrv.oForm = New Form With {.IsMdiContainer = True}
        Dim Poraki As String = ""
        Dim f As ObrNovaVerzija = Nothing
        ' The run is clicked from the queue, not inside the tick, so that its question is answered too.
        Dim Odgovor = Sub(p As Form)
                          If f Is Nothing AndAlso TypeOf p Is ObrNovaVerzija Then
                              f = p
                              f.BeginInvoke(New Action(Sub()
                                                           Pole(Of Button)(f, "cmdObrabotka").PerformClick()
                                                           ' The messages are written after the click returns;
                                                           ' the form is closed only if the run has not already
                                                           ' disposed of it.
                                                           File.WriteAllText(Path.Combine(Papka, "poraki.txt"), Pole(Of TextBox)(f, "TekstPoraki").Text & Poraki)
                                                           If Not f.IsDisposed Then f.Close()
                                                       End Sub))
                          ElseIf p IsNot f Then
                              For Each c As Control In p.Controls
                                  If TypeOf c Is Label Then Poraki &= " " & c.Text
                                  If TypeOf c Is TextBox Then c.Text = Now.ToString("yyyyMMdd")
                              Next
                              p.DialogResult = DialogResult.OK
                          End If
                      End Sub
        ' The menu is opened only once the main window is shown, so the modal job has a running
        ' owner; when the menu call returns, the main window is closed, which ends
        ' Application.Run.
        AddHandler modPrv.oForm.Shown, Sub()
                                           SoDijalozi(Odgovor, Sub() MeniAktSite.MeniAkt("a-novaverzija"))
                                           If Not modPrv.oForm.IsDisposed Then modPrv.oForm.Close()
                                       End Sub

        ' Blocks until the main window closes, keeping this test running inside the program's
        ' message loop.
        Application.Run(modPrv.oForm)
    End Sub
#End Region

End Class
