''' <summary>
''' Osnova na obrabotkite: polinjata levo (pnlLev) i desno (pnlDesen), porakite pod niv
''' (TekstPoraki), kopcinja Obrabotka (F10) i Izlez. Potvrdata gi izvrsuva IzvrsiObrabotka, pa
''' NaknPoPotv; potoa kopceto e aktivno samo koga DaliMozePak e True.
''' </summary>
Public Class ObrOpst
    Inherits EkranOpst

    Protected AktMoznost As String
    Protected TekstPoraki As TextBox
    Protected pnlLev, pnlDesen As Panel
    Protected cmdObrabotka, cmdKraj As Button
    Private pnlKopcinja As Panel

    Public Sub New(ByVal KodNaslov As String, ByVal AktMoznost As String)
        MyBase.New()
        Me.AktMoznost = AktMoznost
        If KodNaslov <> "" Then Me.Text = Tekst(KodNaslov)
        pnlLev = New Panel
        pnlDesen = New Panel
        Me.Controls.Add(pnlLev)
        Me.Controls.Add(pnlDesen)
        TekstPoraki = New TextBox
        TekstPoraki.Multiline = True
        TekstPoraki.ReadOnly = True
        TekstPoraki.TabStop = False
        TekstPoraki.ScrollBars = ScrollBars.Vertical
        TekstPoraki.Height = 120
        pnlKopcinja = New Panel
        pnlKopcinja.Dock = DockStyle.Bottom
        pnlKopcinja.Height = 38
        cmdObrabotka = New Button
        cmdObrabotka.Name = "cmdObrabotka"
        cmdObrabotka.Text = resTek.GetStrRob("c-obrabotka")
        cmdObrabotka.SetBounds(10, 6, 130, 26)
        cmdKraj = New Button
        cmdKraj.Name = "cmdKraj"
        cmdKraj.Text = resTek.GetStrRob("c-kraj")
        cmdKraj.SetBounds(150, 6, 90, 26)
        cmdKraj.CausesValidation = False
        pnlKopcinja.Controls.Add(cmdObrabotka)
        pnlKopcinja.Controls.Add(cmdKraj)
        AddHandler cmdObrabotka.Click, Sub() Potvrdi()
        AddHandler cmdKraj.Click, Sub() Close()
    End Sub

#Region " Za izvedenite obrabotki "
    Protected Overridable Function ImeObrabotka() As String
        Return ""
    End Function
    ''' <summary>True = desnoto podracje (pnlDesen) za dopolnitelni opcii se gleda i koga e prazno.</summary>
    Protected Overridable Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overridable Sub IzvrsiObrabotka()
    End Sub
    ''' <summary>Po IzvrsiObrabotka.</summary>
    Protected Overridable Sub NaknPoPotv()
    End Sub
    ''' <summary>False = obrabotkata se izvrsuva samo ednas; True = po sekoja obrabotka kopceto pak e aktivno.</summary>
    Protected Overridable Function DaliMozePak() As Boolean
        Return True
    End Function
#End Region

    ''' <summary>IzvrsiObrabotka, pa NaknPoPotv (poleto sto se napusta e veke provereno).</summary>
    Private Sub Potvrdi()
        IzvrsiObrabotka()
        NaknPoPotv()
        cmdObrabotka.Enabled = DaliMozePak()
    End Sub

    ''' <summary>Panelite po nivnata sodrzina, porakite pod se sto e nacrtano, kopcinjata dolu.</summary>
    Protected Overrides Sub PoNacrtaj()
        If ImeObrabotka() <> "" Then Me.Text = ImeObrabotka()
        Prilagodi(pnlLev)
        Prilagodi(pnlDesen)
        pnlLev.Location = New Point(0, 0)
        pnlDesen.Location = New Point(pnlLev.Right, 0)
        pnlDesen.Visible = ImaDodOpc() OrElse pnlDesen.HasChildren
        TekstPoraki.SetBounds(10, Dolu() + 10, Me.ClientSize.Width - 20, TekstPoraki.Height)
        TekstPoraki.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.Controls.Add(TekstPoraki)
        Me.Controls.Add(pnlKopcinja)
    End Sub

    Private Shared Sub Prilagodi(ByVal Pnl As Panel)
        Dim Sir As Integer = 0, Vis As Integer = 0
        For Each c As Control In Pnl.Controls
            Sir = Math.Max(Sir, c.Right + 5)
            Vis = Math.Max(Vis, c.Bottom + 5)
        Next
        Pnl.Size = New Size(Sir, Vis)
    End Sub

    Private Function Dolu() As Integer
        Dim Y As Integer = 0
        For Each c As Control In Me.Controls
            If c IsNot pnlKopcinja AndAlso c.Dock = DockStyle.None Then Y = Math.Max(Y, c.Bottom)
        Next
        Return Y
    End Function

    ''' <summary>DrugoLoad smee da gi pomesti polinjata i porakite: panelite i formata rastat do niv.</summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Prilagodi(pnlLev)
        pnlDesen.Left = pnlLev.Right
        Dim Vis As Integer = Dolu() + 10 + pnlKopcinja.Height
        If Vis > Me.ClientSize.Height Then Me.ClientSize = New Size(Me.ClientSize.Width, Vis)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.F10 Then
            If cmdObrabotka.Enabled AndAlso PotvrdiAktivno(cmdObrabotka) Then Potvrdi()
            e.Handled = True
            Return
        End If
        MyBase.OnKeyDown(e)
    End Sub

End Class
