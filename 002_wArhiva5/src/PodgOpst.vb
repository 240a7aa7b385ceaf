''' <summary>
''' Osnova na formite za podgotovka na izvestai: parametrite se vo pnlLev i pnlDesen, a dolu se
''' izborot kade odi izvestajot (ekran, tabela, pecatac, Excel) i potvrdata. Potvrdata (kopceto,
''' F12 ekran, F11 tabela, F8 pecati) go postavuva KadeIzv, pa IzvrsiPrikaz i NaknPoPotv.
''' </summary>
Public Class PodgOpst
    Inherits EkranOpst

    Protected KadeIzv As String = "E"
    Protected ImeNaUserot As String
    Protected AktMoznost As String
    Protected pnlLev, pnlDesen As Panel
    Protected cmdPotvrdi, cmdKraj As Button
    Private pnlKopcinja As Panel
    Private optKade As New Dictionary(Of String, RadioButton)

    Public Sub New(ByVal KodNaslov As String, ByVal AktMoznost As String)
        MyBase.New()
        Me.AktMoznost = AktMoznost
        ImeNaUserot = AktMoznost
        Me.Text = IIf(KodNaslov <> "", Tekst(KodNaslov), ResNasi.ResMeniDaj().GetString(AktMoznost))
        pnlDesen = New Panel With {.Dock = DockStyle.Fill}
        pnlLev = New Panel With {.Dock = DockStyle.Left}
        pnlKopcinja = New Panel With {.Dock = DockStyle.Bottom, .Height = 38}
        Dim Levo As Integer = 10
        For Each Kade As String In New String() {"E", "G", "P", "XLS"}
            Dim opt As New RadioButton With {.Text = Tekst("p-izl-" & Kade.ToLower), .Checked = (Kade = "E")}
            opt.SetBounds(Levo, 8, 90, 22)
            pnlKopcinja.Controls.Add(opt)
            optKade(Kade) = opt
            Levo += 92
        Next
        cmdPotvrdi = New Button With {.Text = Tekst("m-prikazi")}
        cmdPotvrdi.SetBounds(Levo + 10, 6, 100, 26)
        cmdKraj = New Button With {.Text = Tekst("c-kraj"), .CausesValidation = False}
        cmdKraj.SetBounds(Levo + 116, 6, 80, 26)
        pnlKopcinja.Controls.AddRange(New Control() {cmdPotvrdi, cmdKraj})
        AddHandler cmdPotvrdi.Click, Sub() Potvrdi()
        AddHandler cmdKraj.Click, Sub() Close()
        Me.Controls.AddRange(New Control() {pnlDesen, pnlLev, pnlKopcinja})
    End Sub

#Region " Za izvedenite formi "
    ''' <summary>Dali formata moze da se prekine (Esc ja zatvora).</summary>
    Protected Overridable Function DaliMozePrekin() As Boolean
        Return False
    End Function
    Protected Overridable Function ImeInterno() As String
        Return AktMoznost
    End Function
    Protected Overridable Function ImeIzvestaj() As String
        Return Me.Text
    End Function
    ''' <summary>Go dava izvestajot na KadeIzv.</summary>
    Protected Overridable Sub IzvrsiPrikaz()
    End Sub
    ''' <summary>Po potvrdata, na primer fokus nazad na prvoto pole.</summary>
    Protected Overridable Sub NaknPoPotv()
    End Sub
#End Region

    ''' <summary>pnlLev e sirok kolku poljata vo nego.</summary>
    Protected Overrides Sub PoNacrtaj()
        Dim Sirina As Integer = 0
        For Each c As Control In pnlLev.Controls
            Sirina = Math.Max(Sirina, c.Right)
        Next
        pnlLev.Width = Sirina + 15
    End Sub

    Public Sub Potvrdi()
        If Not Me.ValidateChildren() Then Return
        For Each p As KeyValuePair(Of String, RadioButton) In optKade
            If p.Value.Checked Then KadeIzv = p.Key
        Next
        IzvrsiPrikaz()
        NaknPoPotv()
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        Dim Kade As String = ""
        Select Case e.KeyCode
            Case Keys.F12
                ' Vo pole so sifra F12 ja otvora listata na poleto.
                If Not TypeOf ActiveControl Is TugaSifra Then Kade = "E"
            Case Keys.F11 : Kade = "G"
            Case Keys.F8 : Kade = "P"
            Case Keys.Escape
                If DaliMozePrekin() Then Close()
        End Select
        If Kade <> "" Then
            optKade(Kade).Checked = True
            Potvrdi()
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub

End Class
