''' <summary>
''' Osnova na site ekrani (maski, obrabotki, podgotovki): crtanje red po red so labela i pole,
''' grupi, kontejneri i tabovi; Enter kako Tab; levo meni. Pri Load: NacrtajEkran, PoNacrtaj,
''' goleminata na formata, pa DrugoLoad.
''' </summary>
Public Class EkranOpst
    Inherits Form

    ' Tekst so PrefixNeKod e gotov tekst, a tekst po PrefixDaKod e kod od resursite.
    Public Shared PrefixNeKod As String = "~"
    Public Shared PrefixDaKod As String = "#"

    Public Shared Function OcistiOdPrefix(ByVal Tekst As String, ByVal Prefix As String) As String
        If Tekst.StartsWith(Prefix) Then Return Tekst.Substring(Prefix.Length)
        Return Tekst
    End Function

    ' Y na prviot red vo sledniot kontejner.
    Protected KonfPrvGoreY As Integer = 10

    Private Kont As Control
    Private Gore As Integer
    Private RedGore As Integer
    Private RedDesno As Integer
    Private VisRed As Integer = 27
    Private SirZnak As Integer = 8
    Private SirinaForma As Integer = 600
    Private VisinaForma As Integer = 0
    Private Kursori As New Dictionary(Of Control, Integer)
    Private Grupi As New Stack(Of Object())

    Private Const LevoLbl As Integer = 10
    Private Const SirLbl As Integer = 150
    Private Const DesnoX As Integer = 340
    Private Const SirLblDesno As Integer = 110

    Public Sub New()
        MyBase.New()
        Me.KeyPreview = True
        Kont = Me
    End Sub

#Region " Za izvedenite formi "
    Protected Overridable Sub NacrtajEkran()
    End Sub
    Protected Overridable Sub DrugoLoad()
    End Sub
    Protected Overridable Function TocnaVisina() As Integer
        Return 400
    End Function
    ''' <summary>Klucevi za levoto meni na glavniot prozorec (Nothing = nema).</summary>
    Protected Overridable Function DefMeniLevo() As String()
        Return New String() {}
    End Function
    ''' <summary>False dodeka Enter i strelkite pripagaat na mrezata (NasLstEd).</summary>
    Protected Overridable Function MozePreviewNavig() As Boolean
        Return True
    End Function
    ''' <summary>Po NacrtajEkran, pred goleminata: kopcinjata na osnovata.</summary>
    Protected Overridable Sub PoNacrtaj()
    End Sub
#End Region

    ''' <summary>Levoto meni na formata, za glavniot prozorec (klikot odi vo MeniAktSite.MeniAkt).</summary>
    Public Function MeniLevo() As String()
        Dim Meni() As String = DefMeniLevo()
        If Meni Is Nothing Then Return New String() {}
        Return Meni
    End Function

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Me.AutoScaleMode = Windows.Forms.AutoScaleMode.None
        NacrtajEkran()
        PoNacrtaj()
        Dim Sir As Integer = SirinaForma, Vis As Integer = IIf(VisinaForma > 0, VisinaForma, TocnaVisina())
        Dim Dolu As Integer = 0
        For Each c As Control In Me.Controls
            If c.Dock = DockStyle.None AndAlso c.Visible Then
                Sir = Math.Max(Sir, c.Right + 15)
                Vis = Math.Max(Vis, c.Bottom + 15)
            ElseIf c.Dock = DockStyle.Bottom Then
                Dolu += c.Height
                For Each k As Control In c.Controls
                    If k.Visible Then Sir = Math.Max(Sir, k.Right + 10)
                Next
            End If
        Next
        Me.ClientSize = New Size(Sir, Vis + Dolu)
        DrugoLoad()
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>Enter kako Tab, osven vo mrezata i na kopce.</summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        If e.Handled OrElse e.KeyCode <> Keys.Enter OrElse e.Modifiers <> Keys.None Then Return
        If TypeOf ActiveControl Is Button OrElse Not MozePreviewNavig() Then Return
        If TypeOf ActiveControl Is TextBox AndAlso CType(ActiveControl, TextBox).Multiline Then Return
        Me.SelectNextControl(ActiveControl, True, True, True, True)
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    ''' <summary>
    ''' Go pomestuva fokusot na kopceto, za da se proveri (Validating/Validated) aktivnoto pole kako
    ''' pri klik; False koga poleto ne go pusta fokusot.
    ''' </summary>
    Protected Function PotvrdiAktivno(ByVal Kopce As Control) As Boolean
        If ActiveControl Is Kopce Then Return True
        ActiveControl = Kopce
        Return ActiveControl Is Kopce
    End Function

    ''' <summary>
    ''' Zatvoranjeto ne go zapira neispravno ili nevneseno pole (Mono gi proveruva site polinja
    ''' pred zatvoranje, pa maska so prazno zadolzitelno pole ne mozese da se zatvori).
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        e.Cancel = False
        MyBase.OnFormClosing(e)
    End Sub

    Protected Shared Function Tekst(ByVal Kod As String) As String
        If Kod = "" Then Return ""
        Return resTek.GetStrRob(Kod)
    End Function

#Region " Crtanje "
    Protected Sub OpstiPodatociForma(ByVal KodNaslov As String, ByVal Sirina As Integer, ByVal ImeFont As String, ByVal GolFont As Single)
        If KodNaslov <> "" Then Me.Text = Tekst(KodNaslov)
        Me.Font = New Font(ImeFont, GolFont)
        SirinaForma = Sirina
        ' Kontrolite usidreni dolu (Anchor Bottom) se postavuvaat vo formata so ovaa golemina.
        Me.ClientSize = New Size(SirinaForma, TocnaVisina())
        SirZnak = TextRenderer.MeasureText("0000000000", Me.Font).Width \ 10 + 1
        Gore = KonfPrvGoreY
    End Sub

    Protected Sub OpstiPodatociForma(ByVal KodNaslov As String, ByVal Visina As Integer, ByVal ImeFont As String, ByVal GolFont As Single, ByVal Sirina As Integer)
        OpstiPodatociForma(KodNaslov, Sirina, ImeFont, GolFont)
        VisinaForma = Visina
    End Sub

    Protected Sub SetirajParamForma(ByVal Tip As TekProm.TipoviMaski)
        Select Case Tip
            Case TekProm.TipoviMaski.Mala : VisRed = 32
            Case TekProm.TipoviMaski.Sredna : VisRed = 28
            Case Else : VisRed = 25
        End Select
    End Sub

    Protected Function ZgolemenaVisina(ByVal Kolku As Double) As Integer
        Return CInt(Kolku * 150)
    End Function

    Protected Sub NadoluTekMe(ByVal Kolku As Double)
        Gore += CInt(Kolku * VisRed)
    End Sub

    Protected Sub NovContainer(ByVal Kade As Control)
        Kursori(Kont) = Gore
        Kont = Kade
        If Not Kursori.TryGetValue(Kade, Gore) Then Gore = KonfPrvGoreY
    End Sub

    Protected Sub DefContainer()
        NovContainer(Me)
    End Sub

    Protected Sub NovGroup(ByVal Grupa As GroupBox)
        Grupa.Location = New Point(LevoLbl, Gore)
        Kont.Controls.Add(Grupa)
        Grupi.Push(New Object() {Kont, Grupa})
        Kursori(Kont) = Gore
        Kont = Grupa
        Gore = 20
    End Sub

    Protected Sub NovGroup(ByVal Grupa As GroupBox, ByVal Kade As Control, ByVal KodNaslov As String)
        NovContainer(Kade)
        Grupa.Text = Tekst(KodNaslov)
        NovGroup(Grupa)
    End Sub

    Protected Sub ZavrsiGroup(ByVal Sirina As Integer)
        If Grupi.Count = 0 Then Return
        Dim Par() As Object = Grupi.Pop()
        Dim Grupa As GroupBox = CType(Par(1), GroupBox)
        Grupa.Size = New Size(Sirina, Gore + 5)
        Kont = CType(Par(0), Control)
        Gore = Grupa.Bottom + 8
    End Sub

    Protected Sub NovBezGroup()
    End Sub

    Protected Sub ZavrsiNovBezGroup()
        Gore += 5
    End Sub

    Protected Sub NovTabCelAnchorGore(ByVal Tab As TabControl, ByVal Visina As Integer)
        Tab.SetBounds(5, Gore, Kont.ClientSize.Width - 10, Visina)
        Tab.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Gore += Visina + 5
    End Sub

    ''' <summary>
    ''' Tabot vleguva vo kontejnerot po prvata strana: taka prvata strana ne javuva
    ''' SelectedIndexChanged (pod Mono go javuva koga tabot e vekje na formata).
    ''' </summary>
    Protected Sub NovTabEden(ByVal KodNaslov As String, ByVal Strana As TabPage, ByVal Tab As TabControl)
        Strana.Text = Tekst(KodNaslov)
        Tab.TabPages.Add(Strana)
        If Tab.Parent Is Nothing Then Kont.Controls.Add(Tab)
    End Sub

    Private Function SirinaPole(ByVal Dolzina As Integer) As Integer
        Return Dolzina * SirZnak + 10
    End Function

    ''' <summary>Labela na X so dadena sirina, pole po nea; redot ostanuva tekoven.</summary>
    Private Sub Postavi(ByVal X As Integer, ByVal SirL As Integer, ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control)
        ' Opisot na poleto levo vo istiot red (MaskArhDokumenti: imeto na sostojbata) ne go pokriva ova.
        For Each c As Control In Kont.Controls
            If TypeOf c Is Label AndAlso c.Top = RedGore AndAlso c.Left < X AndAlso c.Right > X Then c.Width = X - c.Left
        Next
        If Lbl IsNot Nothing Then
            Lbl.Text = Tekst(KodLabela)
            Lbl.AutoSize = False
            Lbl.TextAlign = ContentAlignment.MiddleLeft
            Lbl.SetBounds(X, RedGore, SirL - 4, Math.Max(Pole.Height, 20))
            Kont.Controls.Add(Lbl)
        End If
        Pole.Location = New Point(X + SirL, RedGore)
        Pole.Width = SirinaPole(Dolzina)
        ' Polinjata odat po redot na crtanje; kontrola so TabIndex od formata (MaskArhDokumenti:
        ' mrezata so 1) doagja po niv.
        Pole.TabIndex = 0
        Kont.Controls.Add(Pole)
        RedDesno = Pole.Right
    End Sub

    Private Sub NovRed()
        RedGore = Gore
        Gore += VisRed
    End Sub

    Private Sub DodLabelaDesno(ByVal Lbl As Label, ByVal Tekst1 As String, ByVal Sirina As Integer)
        Lbl.Text = Tekst1
        Lbl.AutoSize = False
        Lbl.TextAlign = ContentAlignment.MiddleLeft
        Lbl.SetBounds(RedDesno + 6, RedGore, Sirina, 20)
        Kont.Controls.Add(Lbl)
        RedDesno = Lbl.Right
    End Sub

    Protected Sub DodPole(ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control)
        NovRed()
        Postavi(LevoLbl, SirLbl, KodLabela, Dolzina, Lbl, Pole)
    End Sub

    Protected Sub DodPole(ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control, ByVal LblDod As Label, ByVal KodDod As String)
        DodPole(KodLabela, Dolzina, Lbl, Pole)
        DodLabelaDesno(LblDod, Tekst(KodDod), 150)
    End Sub

    Protected Sub DodPoleDesno(ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control)
        Postavi(DesnoX, SirLblDesno, KodLabela, Dolzina, Lbl, Pole)
    End Sub

    Protected Sub DodPoleDesno(ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control, ByVal LblDod As Label, ByVal KodDod As String)
        DodPoleDesno(KodLabela, Dolzina, Lbl, Pole)
        DodLabelaDesno(LblDod, Tekst(KodDod), 150)
    End Sub

    ''' <summary>Pole so sifra i labela za imeto do nego.</summary>
    Protected Sub DodPoleOpis(ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control, ByVal LblOpis As Label, ByVal DolzinaOpis As Integer)
        DodPole(KodLabela, Dolzina, Lbl, Pole)
        DodLabelaDesno(LblOpis, "", Math.Max(SirinaPole(DolzinaOpis), 160))
    End Sub

    Protected Sub DodPoleMe(ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control)
        DodPole(KodLabela, Dolzina, Lbl, Pole)
    End Sub

    Protected Sub DodPoleOpisMe(ByVal KodLabela As String, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control, ByVal LblOpis As Label, ByVal DolzinaOpis As Integer)
        DodPoleOpis(KodLabela, Dolzina, Lbl, Pole, LblOpis, DolzinaOpis)
    End Sub

    ''' <summary>Pole desno od prethodnoto vo istiot red (labelata bez tekst).</summary>
    Protected Sub DodPoleDesnoTxt(ByVal Kolku As Integer, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control)
        Postavi(RedDesno + 6, Kolku * SirZnak, "", Dolzina, Lbl, Pole)
    End Sub

    Protected Sub DodPoleMeDesnoTxt(ByVal Kolku As Integer, ByVal Dolzina As Integer, ByVal Lbl As Label, ByVal Pole As Control)
        DodPoleDesnoTxt(Kolku, Dolzina, Lbl, Pole)
    End Sub

    Protected Sub DodPoleDesnoBezLbl(ByVal Dolzina As Integer, ByVal Pole As Control, ByVal Lbl As Label, ByVal DolzinaLbl As Integer)
        Postavi(RedDesno + 10, 0, "", Dolzina, Nothing, Pole)
        DodLabelaDesno(Lbl, Lbl.Text, SirinaPole(DolzinaLbl))
    End Sub

    Protected Sub DodLabela(ByVal KodLabela As String, ByVal Lbl As Label)
        NovRed()
        Lbl.Text = Tekst(KodLabela)
        Lbl.AutoSize = False
        Lbl.SetBounds(LevoLbl, RedGore, Math.Max(SirinaForma - 40, SirLbl), VisRed - 4)
        Kont.Controls.Add(Lbl)
    End Sub
#End Region

End Class
