''' <summary>
''' Osnova na maskite za vnes: eden zapis (BazaOpstObj) se podiga po kluc (Kluc ili polinja
''' DelOdKluc), se menuva, zacuvuva (F10), brise (F8) ili otkazuva (Esc); kopcinja za
''' prv/prethoden/sleden/posleden zapis (gi vodi Kluc) i pregled.
''' </summary>
Public Class MaskOpst
    Inherits EkranOpst

    Protected Obj As BazaOpstObj
    Protected AktMoznost As String
    Protected Uslov As String = ""

    Protected cmdPrv, cmdNazad, cmdNapred, cmdPosleden As Button
    Protected cmdZacuvaj, cmdBrisi, cmdOtkazi, cmdPregled, cmdKraj As Button
    Protected WithEvents MojTabCel As TabControl
    Private pnlKopcinja As Panel

    Public Sub New(ByVal LokObj As BazaOpstObj, ByVal AktMoznost As String)
        MyBase.New()
        Obj = LokObj
        Me.AktMoznost = AktMoznost
        MojTabCel = New TabControl
        pnlKopcinja = New Panel
        pnlKopcinja.Dock = DockStyle.Bottom
        pnlKopcinja.Height = 38
        cmdPrv = Kopce("cmdPrv", "|<", 40)
        cmdNazad = Kopce("cmdNazad", "<", 40)
        cmdNapred = Kopce("cmdNapred", ">", 40)
        cmdPosleden = Kopce("cmdPosleden", ">|", 40)
        cmdZacuvaj = Kopce("cmdZacuvaj", resTek.GetStrRob("c-zacuvaj"), 100)
        cmdBrisi = Kopce("cmdBrisi", resTek.GetStrRob("c-brisi") & " F8", 90)
        cmdOtkazi = Kopce("cmdOtkazi", resTek.GetStrRob("c-otkazi"), 90)
        cmdPregled = Kopce("cmdPregled", resTek.GetStrRob("c-pregled"), 90)
        cmdKraj = Kopce("cmdKraj", resTek.GetStrRob("c-kraj"), 80)
        cmdOtkazi.CausesValidation = False
        cmdKraj.CausesValidation = False
        AddHandler cmdZacuvaj.Click, Sub() Zacuvaj()
        AddHandler cmdBrisi.Click, Sub() Brisi()
        AddHandler cmdOtkazi.Click, Sub() Otkazi()
        AddHandler cmdPregled.Click, Sub() Pregled()
        AddHandler cmdKraj.Click, Sub() Close()
    End Sub

    Private Function Kopce(ByVal Ime As String, ByVal Natpis As String, ByVal Sirina As Integer) As Button
        Dim k As New Button
        k.Name = Ime
        k.Text = Natpis
        k.SetBounds(0, 6, Sirina, 26)
        pnlKopcinja.Controls.Add(k)
        Return k
    End Function

#Region " Za izvedenite maski "
    ''' <summary>Nazad vo prazna sostojba: posle zacuvuvanje, brisenje i otkazuvanje.</summary>
    Protected Overridable Sub OdPocetok()
        Obj.Odnovo()
    End Sub
    ''' <summary>Proverka na maskata pred zacuvuvanjeto; False = otkazi (maskata sama javuva).</summary>
    Protected Overridable Function DrugoProveriAkc() As Boolean
        Return True
    End Function
    Protected Overridable Function MozeKopceNavig() As Boolean
        Return True
    End Function
    Protected Overridable Function MozeKopcePregled() As Boolean
        Return False
    End Function
#End Region

    ''' <summary>Navigaciskite kopcinja se gledaat samo koga gi vodi Kluc.</summary>
    Protected Overrides Sub PoNacrtaj()
        Me.Controls.Add(pnlKopcinja)
        Dim Navig As Boolean = MozeKopceNavig() AndAlso cmdPrv.Tag IsNot Nothing
        cmdPrv.Visible = Navig
        cmdNazad.Visible = Navig
        cmdNapred.Visible = Navig
        cmdPosleden.Visible = Navig
        cmdPregled.Visible = MozeKopcePregled()
        Dim x As Integer = 10
        For Each k As Button In New Button() {cmdPrv, cmdNazad, cmdNapred, cmdPosleden, cmdZacuvaj, cmdBrisi, cmdOtkazi, cmdPregled, cmdKraj}
            If k.Visible Then
                k.Left = x
                x = k.Right + IIf(k Is cmdPosleden, 14, 4)
            End If
        Next
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.F10 : Zacuvaj()
            Case Keys.F8 : Brisi()
            Case Keys.Escape : Otkazi()
            Case Else
                MyBase.OnKeyDown(e)
                Return
        End Select
        e.Handled = True
    End Sub

    ''' <summary>
    ''' DrugoProveriAkc, proverkata na polinjata (VoRed), proverkata na objektot, pa nov ili izmenet
    ''' zapis vo bazata; po uspeh OdPocetok.
    ''' </summary>
    Public Function Zacuvaj() As Boolean
        If Not PotvrdiAktivno(cmdZacuvaj) Then Return False
        If Not DrugoProveriAkc() Then Return False
        Dim Pole As OpstTextBox = PoleNeVoRed(Me)
        If Pole IsNot Nothing Then
            Pole.Focus()
            Return False
        End If
        Dim g As Greski
        If Not Obj.VoRed(g, cn) OrElse Not Obj.Zacuvaj(g) Then
            Msg.InternoPor(g.Poraka)
            Return False
        End If
        OdPocetok()
        Return True
    End Function

    Private Function PoleNeVoRed(ByVal Kade As Control) As OpstTextBox
        For Each c As Control In Kade.Controls
            If TypeOf c Is OpstTextBox AndAlso c.Visible AndAlso c.Enabled Then
                If Not CType(c, OpstTextBox).VoRed() Then Return CType(c, OpstTextBox)
            ElseIf c.HasChildren Then
                Dim Pole As OpstTextBox = PoleNeVoRed(c)
                If Pole IsNot Nothing Then Return Pole
            End If
        Next
        Return Nothing
    End Function

    Public Function Brisi() As Boolean
        If Obj.Sostojba <> SostDataObj.Postoecki Then Return False
        If Not Msg.Pras("brisi-zapis", DaNe.Ne) Then Return False
        Dim g As Greski
        If Not Obj.Brisi(g) Then
            Msg.InternoPor(g.Poraka)
            Return False
        End If
        OdPocetokBezProverka()
        Return True
    End Function

    Public Sub Otkazi()
        If Obj.Cepnat AndAlso Not Msg.Pras("otkazi-promeni", DaNe.Ne) Then Return
        OdPocetokBezProverka()
    End Sub

    ''' <summary>
    ''' OdPocetok bez proverka na poleto vo koe e fokusot: OdPocetok go prazni, pa zadolzitelnoto
    ''' pole inaku ne bi go pustilo fokusot kon klucot (Mono ne proveruva kontrola so
    ''' CausesValidation False sto go gubi fokusot).
    ''' </summary>
    Private Sub OdPocetokBezProverka()
        Dim Pole As Control = ActiveControl
        Dim Proveruva As Boolean = Pole IsNot Nothing AndAlso Pole.CausesValidation
        If Proveruva Then Pole.CausesValidation = False
        OdPocetok()
        If Proveruva Then Pole.CausesValidation = True
    End Sub

    ''' <summary>Pregled na sifrarnikot na ekran (MozeKopcePregled).</summary>
    Protected Overridable Sub Pregled()
        IzvMatic.PregledMatic("E", Obj.InternoIme(), Uslov)
    End Sub

End Class
