''' <summary>
''' Glavniot (MDI) prozorec: glavno meni, toolbar i kvadratcinja od MeniDef, levo meni na aktivnata
''' forma (DefMeniLevo); sekoja opcija odi vo MeniAktSite.MeniAkt. Se koristat osnovnite definicii
''' (MdiMeniDefinicija, ToolMeniDefinicija, KvadrMeniDefinicija).
''' </summary>
Public Class frmGlaven
    Inherits Form

    Private Levo As New ToolStrip

    Public Sub New()
        MyBase.New()
        Me.IsMdiContainer = True
        Me.Text = "ARHIVA - " & TekKorisnik.Ime
        Me.Bounds = Screen.PrimaryScreen.WorkingArea
        Me.WindowState = FormWindowState.Maximized

        Levo.Dock = DockStyle.Left
        Levo.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow
        Levo.Visible = False
        Me.Controls.Add(Levo)

        'Kvadratcinja: grupa so kopcinja za sekoe neprazno
        Dim Kvadr As New FlowLayoutPanel
        Kvadr.Dock = DockStyle.Right
        Kvadr.FlowDirection = FlowDirection.TopDown
        Kvadr.WrapContents = False
        Kvadr.AutoScroll = True
        Kvadr.Width = 230
        For Each Def As String() In MeniDef.KvadrMeniDefinicija
            If UBound(Def) < 1 Then Continue For
            Dim Grupa As New GroupBox
            Grupa.Text = Ime(Def(0))
            Grupa.Size = New Size(205, 24 + 30 * UBound(Def))
            For j As Integer = 1 To UBound(Def)
                Dim k As New Button
                k.Text = Ime(Def(j))
                k.Tag = Def(j)
                k.Image = Slika(MeniDef.DajSlika(Def(j)))
                k.ImageAlign = ContentAlignment.MiddleLeft
                k.SetBounds(8, 20 + 30 * (j - 1), 189, 28)
                AddHandler k.Click, AddressOf Klik
                Grupa.Controls.Add(k)
            Next
            Kvadr.Controls.Add(Grupa)
        Next
        Me.Controls.Add(Kvadr)

        'Toolbar: "separ" e oddeluvac, "prazen" prazno mesto; slikata e <ToolMeniSliki>.ico
        Dim Alatki As New ToolStrip
        Dim Sliki() As String = MeniDef.ToolMeniSliki
        For i As Integer = 0 To UBound(MeniDef.ToolMeniDefinicija)
            Dim Kluc As String = MeniDef.ToolMeniDefinicija(i)
            If Kluc = "separ" Then
                Alatki.Items.Add(New ToolStripSeparator)
            ElseIf Kluc <> "prazen" Then
                Alatki.Items.Add(Stavka(Kluc, Sliki(i) & ".ico", True))
            End If
        Next
        Me.Controls.Add(Alatki)

        Dim Meni As New MenuStrip
        For Each Def As String() In MeniDef.MdiMeniDefinicija
            If UBound(Def) > 0 Then Meni.Items.Add(PodMeni(Def))
        Next
        Me.Controls.Add(Meni)
        Me.MainMenuStrip = Meni
    End Sub

    Private Shared Function Ime(ByVal Kluc As String) As String
        Dim Tekst As String = MeniAktSite.MeniMapIme(Kluc)
        If Tekst Is Nothing Then Return Kluc
        Return Tekst
    End Function

    ''' <summary>Ikona od papkata na programata; Nothing koga nema ime ili datoteka.</summary>
    Private Shared Function Slika(ByVal Datoteka As String) As Image
        If Datoteka Is Nothing OrElse Not IO.File.Exists(PatekaExe & Datoteka) Then Return Nothing
        Using Ik As New Icon(PatekaExe & Datoteka)
            Return Ik.ToBitmap()
        End Using
    End Function

    Private Function Stavka(ByVal Kluc As String, ByVal Datoteka As String, Optional ByVal Kopce As Boolean = False) As ToolStripItem
        Dim s As ToolStripItem
        If Kopce Then
            s = New ToolStripButton(Ime(Kluc), Slika(Datoteka), AddressOf Klik)
        Else
            s = New ToolStripMenuItem(Ime(Kluc), Slika(Datoteka), AddressOf Klik)
        End If
        s.Tag = Kluc
        Return s
    End Function

    ''' <summary>Meni od definicija (0 = naslov); klucot so "+" e podmeni od MdiMeniDodatniDefinicija.</summary>
    Private Function PodMeni(ByVal Def() As String) As ToolStripMenuItem
        Dim m As New ToolStripMenuItem(Ime(Def(0)))
        For j As Integer = 1 To UBound(Def)
            Dim Dod() As String = Nothing
            If Def(j) = "-" Then
                m.DropDownItems.Add(New ToolStripSeparator)
            ElseIf Def(j).EndsWith("+") Then
                If MeniDef.LocirajMeni(Def(j).TrimEnd("+"c), Dod, MeniDef.MdiMeniDodatniDefinicija) Then m.DropDownItems.Add(PodMeni(Dod))
            Else
                m.DropDownItems.Add(Stavka(Def(j), MeniDef.DajSlika(Def(j))))
            End If
        Next
        Return m
    End Function

    Private Sub Klik(ByVal sender As Object, ByVal e As EventArgs)
        MeniAktSite.MeniAkt(sender.Tag)
    End Sub

    ''' <summary>
    ''' Zatvoranjeto (a-kraj) ne go zapira neispravno pole na otvorenite formi (Mono gi proveruva
    ''' pred zatvoranje na glavniot prozorec).
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        e.Cancel = False
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' Levoto meni ja sledi aktivnata forma, i koga taa se zatvora (Mono togas ne go javuva nastanot).
    ''' </summary>
    Protected Overrides Sub OnMdiChildActivate(ByVal e As EventArgs)
        MyBase.OnMdiChildActivate(e)
        If ActiveMdiChild IsNot Nothing Then
            RemoveHandler ActiveMdiChild.FormClosed, AddressOf Zatvorena
            AddHandler ActiveMdiChild.FormClosed, AddressOf Zatvorena
        End If
        OsveziLevo()
    End Sub

    Private Sub Zatvorena(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        OsveziLevo()
    End Sub

    Private Sub OsveziLevo()
        Levo.Items.Clear()
        Dim Forma As EkranOpst = TryCast(Me.ActiveMdiChild, EkranOpst)
        If Forma IsNot Nothing Then
            For Each Kluc As String In Forma.MeniLevo()
                If Kluc <> "" Then Levo.Items.Add(Stavka(Kluc, MeniDef.DajSlika(Kluc), True))
            Next
        End If
        Levo.Visible = Levo.Items.Count > 0
    End Sub
End Class
