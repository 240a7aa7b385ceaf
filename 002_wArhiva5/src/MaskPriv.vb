''' <summary>
''' Privilegii na grupa korisnici: za sekoja opcija od menito (MeniDef.DajSiteMoznosti, i
''' zacuvanite sto gi nema vo menito) dali grupata moze da vleze (D/N); bez zacuvan red vazi
''' MeniDef.PoDefaultDozvolenaOpcija.
''' </summary>
Public Class MaskPriv
    Inherits MaskOpst

    ''' <summary>
    ''' This is declared WithEvents so that DodeliOdObj rebuilds the header and the permission grid
    ''' whenever the object loads a group.
    ''' </summary>
    Private WithEvents MoiPriv As BazaPriv

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblSifra As New Label
    Private lblImeGrKor As New Label
    Private WithEvents txtSifra As Kluc
    Private lstPriv As NasLstEd
    ''' <summary>
    ''' These three editors serve the grid's columns. The permission editor accepts one character
    ''' from "DN".
    ''' </summary>
    Private txtMoznost As New OpstTextBox
    Private txtImeMoznost As New OpstTextBox
    Private txtVleguvanje As New StrTextBox(1, "DN", True, GreskaProv)

    Public Sub New(ByVal LokObj As BazaPriv, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        MoiPriv = LokObj
        txtSifra = New Kluc("SYSUSERS", 12, MoiPriv, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-priv", 600, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("priv-grupa-korisnik", 12, lblSifra, txtSifra, lblImeGrKor, 30)
        ZavrsiGroup(580)
        lstPriv = New NasLstEd("lsvPriv", 10, 75, 580, 380, Nothing, False, Me.Font, Me.Font)
        With lstPriv
            .PocniCrtanje()
            .DodajKolona("Moznost", resTek.GetStrRob("m-moznost"), txtMoznost, 150, True, Nothing)
            .DodajKolona("Ime", resTek.GetStrRob("m-opis"), txtImeMoznost, 300, True, Nothing)
            .DodajKolona("Vleguvanje", resTek.GetStrRob("m-dozvola"), txtVleguvanje, 100, False, Nothing)
            .ZavrsiCrtanje()
        End With
        ' The editors are added to the form as well as to the list.
        Me.Controls.AddRange(New Control() {lstPriv, txtMoznost, txtImeMoznost, txtVleguvanje})
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 480
    End Function

    ''' <summary>Enter i strelkite pripagaat na mrezata dodeka se vo nea.</summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        Return ActiveControl IsNot txtVleguvanje
    End Function

    Protected Overrides Sub OdPocetok()
        MoiPriv.Odnovo()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>Site opcii od menito, pa zacuvanite sto gi nema vo nego, so privilegijata na grupata.</summary>
    Private Sub MoiPriv_DodeliOdObj() Handles MoiPriv.DodeliOdObj
        txtSifra.Text = MoiPriv.Sifra_GrKor
        lblImeGrKor.Text = MoiPriv.ImeGrKor
        If lstPriv Is Nothing Then Return
        ' The comparison ignores case, so "A-X" and "a-x" share one entry, and a later duplicate
        ' overwrites an earlier one.
        Dim Zacuvani As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If MoiPriv.Privilegii IsNot Nothing Then
            For Each p As BazaPriv.PrivStr In MoiPriv.Privilegii
                Zacuvani(p.Moznost) = p.Vleguvanje
            Next
        End If
        ' The order is fixed: menu options first, in menu order, then saved options the menu no
        ' longer has, in dictionary order.
        Dim Moznosti As New List(Of String)
        For Each m As String In MeniDef.DajSiteMoznosti()
            If Not Moznosti.Contains(m) Then Moznosti.Add(m)
        Next
        For Each m As String In Zacuvani.Keys
            If Not Moznosti.Contains(m) Then Moznosti.Add(m)
        Next
        lstPriv.PocniCrtanje()
        lstPriv.BrisiLista()
        ' While no group is loaded (Nedefiniran), the grid is cleared and left empty.
        If MoiPriv.Sostojba <> SostDataObj.Nedefiniran Then
            For Each m As String In Moznosti
                Dim Vleguvanje As String = Nothing
                ' An option with no saved row shows the same default that Korisnik.ImaDozvola
                ' falls back to, so the grid shows the permission actually in effect.
                If Not Zacuvani.TryGetValue(m, Vleguvanje) Then Vleguvanje = MeniDef.PoDefaultDozvolenaOpcija(m)
                ' Each row holds the option code, its menu text from the resources and the D/N
                ' value.
                lstPriv.DodajRedica(New String() {m, ResNasi.ResMeniDaj().GetString(m), Vleguvanje})
            Next
        End If
        lstPriv.ZavrsiCrtanjeBezFokus()
        lstPriv.PocniBezFokus()
    End Sub

    ''' <summary>Redovite od mrezata vo objektot, pred zacuvuvanjeto.</summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' The array is sized to the row count, so zero rows give an empty array. Grid rows are
        ' 1-based and the array is 0-based: with 3 rows, row 1 goes to index 0 and row 3 to index
        ' 2.
        Dim Nivni(lstPriv.BrojNaRedici - 1) As BazaPriv.PrivStr
        For r As Integer = 1 To lstPriv.BrojNaRedici
            Nivni(r - 1).Moznost = lstPriv.Pole("Moznost", r)
            Nivni(r - 1).Vleguvanje = lstPriv.Pole("Vleguvanje", r)
        Next
        ' Every grid row goes to the object, including rows that only show a default value.
        MoiPriv.Privilegii = Nivni
        ' The check always returns True, so copying the grid never blocks saving.
        Return True
    End Function
End Class
