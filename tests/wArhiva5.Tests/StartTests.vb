Imports System.Data.SqlClient
Imports wArhiva5

''' <summary>
''' The archive's start (modPrv.Main, the log-in, the main window frmGlaven) as a user meets it: each
''' dialog that comes up is answered in turn, options are clicked in the main window's menu.
''' </summary>
<TestFixture>
Public Class StartTests
    Private Poraki As New List(Of String)

    ''' <summary>
    ''' Runs Povik; each window that comes up on top gets the next answer (window type, action). After
    ''' 30 s every open window is closed and the test fails.
    ''' </summary>
    Private Shared Sub SoOdgovori(ByVal Povik As Action, ByVal ParamArray Odgovori() As Tuple(Of Type, Action(Of Form)))
        Dim Red As New Queue(Of Tuple(Of Type, Action(Of Form)))(Odgovori)
        Dim Pocetok As Date = Now
        Dim Odgovoren As Form = Nothing
        Dim Isteklo As Boolean = False
        SoDijalozi(Sub(Gore)
                       If Odgovoren IsNot Nothing AndAlso Not Odgovoren.Visible Then Odgovoren = Nothing
                       If (Now - Pocetok).TotalSeconds > 30 Then
                           Isteklo = True
                           For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                               Application.OpenForms(i).Close()
                           Next
                       ElseIf Red.Count > 0 AndAlso Gore.GetType() Is Red.Peek().Item1 AndAlso Gore IsNot Odgovoren Then
                           Odgovoren = Gore
                           Red.Dequeue().Item2.Invoke(Gore)
                       End If
                   End Sub, Povik, Function(f) f.Visible)
        Assert.IsFalse(Isteklo, "timed out")

        Assert.AreEqual(0, Red.Count, "a window did not come up")
    End Sub

    Private Shared Function Najavi(ByVal Korisnik As String, ByVal Lozinka As String) As Tuple(Of Type, Action(Of Form))
        Return Tuple.Create(Of Type, Action(Of Form))(GetType(frmNajava),
            Sub(f)
                CType(f, frmNajava).txtKorisnik.Text = Korisnik
                CType(f, frmNajava).txtLozinka.Text = Lozinka
                CType(f.AcceptButton, Button).PerformClick()
            End Sub)
    End Function

    Private Function Poraka() As Tuple(Of Type, Action(Of Form))
        Return Tuple.Create(Of Type, Action(Of Form))(GetType(MsgOpst),
            Sub(f)
                Poraki.Add(CType(f, MsgOpst).Poraka)
                f.DialogResult = DialogResult.Yes
            End Sub)
    End Function


    <SetUp>
    Public Sub Podgotvi()
        Poraki.Clear()
        If cn Is Nothing OrElse cn.State <> ConnectionState.Open Then cn = TestBaza.Otvori()
        MeniDef.InicDefMenija()
        MeniDef.InicSlikiMap()
    End Sub

    <TearDown>
    Public Sub Zatvori()
        If oForm IsNot Nothing AndAlso Not oForm.IsDisposed Then oForm.Close()
    End Sub

    ''' <summary>Main: a wrong password is refused with a message and asked again; a-kraj ends the program.</summary>
    <Test>
    Public Sub MainNajavaOdbienaPaPrifatenaIKrajGoZavrsuva()
        Dim cnPred As SqlConnection = cn
        Dim OpcijaKraj As Tuple(Of Type, Action(Of Form)) = Tuple.Create(Of Type, Action(Of Form))(GetType(frmGlaven),
            Sub(f)
                ' A window whose first (required) field is empty does not hold the program open.
                Opcija("a-konfarhdok").PerformClick()
                Application.DoEvents()
                Opcija("a-kraj").PerformClick()
            End Sub)
        SoOdgovori(AddressOf modPrv.Main, Najavi("arhiva", "pogresna"), Poraka(), Najavi("arhiva", "arhiva"), OpcijaKraj)
        Assert.AreEqual({ResNasi.ResPorDaj.GetStrRob("p-greskanajava")}, Poraki)
        Assert.IsTrue(oForm.IsDisposed)
        Assert.AreNotSame(cnPred, cn)
        Assert.AreEqual(ConnectionState.Open, cn.State)
        Assert.AreEqual("arhiva", TekKorisnik.Ime)
        Assert.AreEqual("db_owner", Korisnik.OdrGrupaKorisnici)
    End Sub

    <Test>
    Public Sub NedozvolenaOpcijaSeJavuvaINeOtvoraNisto()
        TestForma.Sql("INSERT INTO Korisnici (Korisnik, Sifra_GrKor) VALUES (@p0, @p1)", "start_proba", "start_gr")
        TestForma.Sql("INSERT INTO Privilegii (Sifra_GrKor, Moznost, Vleguvanje) VALUES (@p0, @p1, @p2)", "start_gr", "a-arhviddokum", "N")
        Try
            TekKorisnik = New Korisnik("start_proba")
            oForm = New frmGlaven
            oForm.Show()
            Assert.AreEqual(ResNasi.ResPorDaj.GetStrRob("p-nemapriv") & " |", TestForma.Odgovori(DialogResult.Yes, Sub() Opcija("a-arhviddokum").PerformClick()))
            Assert.AreEqual(0, oForm.MdiChildren.Length)
            ' The group's other options stay open to it.
            Opcija("a-sostdok").PerformClick()
            Assert.AreEqual(1, oForm.MdiChildren.Length)
        Finally
            TestForma.Sql("DELETE FROM Privilegii WHERE Sifra_GrKor = @p0", "start_gr")
            TestForma.Sql("DELETE FROM Korisnici WHERE Korisnik = @p0", "start_proba")
        End Try
    End Sub

    ''' <summary>An option opens its window inside the main window; the window's left menu is shown and routed the same way.</summary>
    <Test>
    Public Sub DozvolenaOpcijaSeOtvoraVoGlavniotProzorecSoLevotoMeni()
        TekKorisnik = New Korisnik("arhiva")
        oForm = New frmGlaven
        oForm.Show()
        Opcija("a-konfarhdok").PerformClick()
        Application.DoEvents()
        Assert.AreEqual(1, oForm.MdiChildren.Length)
        Assert.IsInstanceOf(Of MaskKonfArhDokAvt)(oForm.MdiChildren(0))
        Assert.AreSame(oForm, oForm.MdiChildren(0).MdiParent)
        Dim Levo As ToolStrip = Nothing
        For Each c As Control In oForm.Controls
            If c.Dock = DockStyle.Left Then Levo = c
        Next
        Assert.IsTrue(Levo.Visible)
        Assert.AreEqual("a-arhpodviddok", Levo.Items(0).Tag)
        Levo.Items(0).PerformClick()
        Assert.AreEqual(2, oForm.MdiChildren.Length)
        Assert.IsInstanceOf(Of MaskArhPodVidDok)(oForm.ActiveMdiChild)
        ' Closing a window gives the left menu back to the one under it; with none left it goes.
        oForm.ActiveMdiChild.Close()
        Application.DoEvents()
        Assert.AreEqual("a-arhpodviddok", Levo.Items(0).Tag)
        oForm.ActiveMdiChild.Close()
        Application.DoEvents()
        Assert.IsFalse(Levo.Visible)
    End Sub

    ''' <summary>"Одјава и нова најава" in the System menu closes the windows and logs on again.</summary>
    <Test>
    Public Sub OdjavaINovaNajavaOdMenito()
        TekKorisnik = New Korisnik("arhiva")
        oForm = New frmGlaven
        oForm.Show()
        Opcija("a-konfarhdok").PerformClick()
        Dim cnPred As SqlConnection = cn
        SoOdgovori(Sub() Opcija("a-logoff-on").PerformClick(), Najavi("arhiva", "arhiva"))
        Assert.AreEqual(0, oForm.MdiChildren.Length)
        Assert.AreNotSame(cnPred, cn)
        Assert.AreEqual(ConnectionState.Open, cn.State)
    End Sub
End Class
