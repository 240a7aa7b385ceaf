' Edits one BazaKonfArhDokAvt record through a dense form of six fields: group code, document
' type, order type, year, archive number and sub-type. The constructor builds the controls and
' binds the object. NacrtajEkran lays them out in one group. Data moves both ways. The DodeliOdObj
' handler copies the object's properties into the boxes, and each box's Validated handler writes
' its text back to the matching property. OdPocetok resets the object before refilling the screen.
' DrugoProveriAkc accepts the record only when exactly one of document code and order code is
' filled.
Partial Public Class MaskKonfArhDokAvt
    Inherits MaskOpst

    ''' <summary>
    ''' Declared WithEvents so the DodeliOdObj handler below is wired up. It is assigned only at the
    ''' end of the constructor, so the object raises no handled events before then.
    ''' </summary>
    Private WithEvents MoiKonfArh As BazaKonfArhDokAvt

    Private grboxOsn As GroupBox
    Private grboxDrugo As GroupBox
    ''' <summary>
    ''' One ErrorProvider is shared by the year box and all four lookup boxes. NacrtajEkran attaches
    ''' it to this form.
    ''' </summary>
    Private GreskaProv As ErrorProvider

    Private lblSifDok As Label
    Private lblImeDok As Label

    Private lblSifNal As Label
    Private lblImeNal As Label

    Private lblSifGrOe As Label
    Private lblImeGrOe As Label
    Private lblDelovGod As Label
    Private WithEvents txtDelovGod As StrTextBox

    Private WithEvents txtSifGrOe As TugaSifra
    Private WithEvents txtSifDok As TugaSifra
    Private WithEvents txtSifNal As TugaSifra
    Private lblSif_PodVidDok As Label
    Private lblImePodVidDok As Label
    Private WithEvents txtSif_PodVidDok As TugaSifra
    Private lblArhBroj As Label
    Private WithEvents txtArhBroj As NumTextBox

#Region " IZBOR"
    Sub New(ByVal LokObj As BazaKonfArhDokAvt, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        grboxOsn = New GroupBox
        grboxDrugo = New GroupBox

        GreskaProv = New ErrorProvider

        lblSifDok = New Label
        lblImeDok = New Label

        lblSifNal = New Label
        lblImeNal = New Label

        lblSifGrOe = New Label
        lblImeGrOe = New Label
        lblDelovGod = New Label
        ' The year box is limited to 4 characters.
        txtDelovGod = New StrTextBox(4, "", False, GreskaProv)

        ' Each lookup gets its table name, length and the label it is paired with. Only the group
        ' lookup passes the extra True argument.
        txtSifGrOe = New TugaSifra("GrOrg", 6, lblImeGrOe, True, GreskaProv)
        txtSifDok = New TugaSifra("TipDok", 3, lblImeDok, GreskaProv)
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)

        lblSif_PodVidDok = New Label
        lblImePodVidDok = New Label
        txtSif_PodVidDok = New TugaSifra("ArhPodVidDok", 4, lblImePodVidDok, GreskaProv)

        lblArhBroj = New Label
        txtArhBroj = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)

        InitializeComponent()
        ' Set after InitializeComponent. Every Validated and DodeliOdObj handler dereferences this
        ' field.
        MoiKonfArh = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-a", 550, fontTekNum, 9)

        SetirajParamForma(TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("p-gr_orged", 3, lblSifGrOe, txtSifGrOe, lblImeGrOe, 30)
        DodPoleOpis("p-SifraDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleOpis("p-SifNal", 3, lblSifNal, txtSifNal, lblImeNal, 30)
        DodPole("m-delovgod", 6, lblDelovGod, txtDelovGod)
        DodPole("m-arhbroj", 6, lblArhBroj, txtArhBroj)
        DodPoleOpis("m-sifpodviddok", 6, lblSif_PodVidDok, txtSif_PodVidDok, lblImePodVidDok, 30)

        ZavrsiGroup(624)
        NovBezGroup()
        ' Five of the six fields get DelOdKluc. The sub-type box is the one left out.
        txtSifGrOe.DelOdKluc = True
        txtSifDok.DelOdKluc = True
        txtSifNal.DelOdKluc = True
        txtDelovGod.DelOdKluc = True
        txtArhBroj.DelOdKluc = True

    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifGrOe
    End Sub
    ''' <summary>
    ''' Order matters here. Odnovo resets the object first, the boxes are then blanked, and the
    ''' refill copies the reset values back in.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiKonfArh.Odnovo()
        txtSifDok.Text = ""
        txtSifGrOe.Text = ""
        txtSifNal.Text = ""
        txtArhBroj.Text = ""
        txtSif_PodVidDok.Text = ""
        txtDelovGod.Text = ""
        ' Called directly rather than through the event, so the boxes are refilled even if Odnovo
        ' raises nothing.
        MoiKonfArh_DodeliOdObj()

        If txtSifGrOe.Visible And txtSifGrOe.Enabled Then Me.ActiveControl = txtSifGrOe
    End Sub

    Private Sub MoiKonfArh_DodeliOdObj() Handles MoiKonfArh.DodeliOdObj
        With MoiKonfArh
            txtSifDok.Text = Konv.ObjVoStr(.Sifra_Dok)
            txtSifGrOe.Text = Konv.ObjVoStr(.Sifra_GrOe)
            txtSifNal.Text = Konv.ObjVoStr(.Sifra_Nal)
            txtArhBroj.Text = Konv.ObjVoStr(.Arh_Broj)
            txtSif_PodVidDok.Text = Konv.ObjVoStr(.Sif_podVid)
            txtDelovGod.Text = Konv.ObjVoStr(.Delov_God)
            ' Uslov changes only on a non-empty year, so an empty year leaves the previous Uslov
            ' in place.
            If txtDelovGod.Text <> "" Then Uslov = txtDelovGod.Text


        End With


    End Sub

    ''' <summary>
    ''' Each Validated handler copies the box text into the object as a raw string, with no
    ''' conversion.
    ''' </summary>
    Private Sub txtSifGrOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifGrOe.Validated
        MoiKonfArh.Sifra_GrOe = txtSifGrOe.Text
    End Sub

    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        MoiKonfArh.Sifra_Dok = txtSifDok.Text
    End Sub

    Private Sub txtSifNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifNal.Validated
        MoiKonfArh.Sifra_Nal = txtSifNal.Text
    End Sub

    Private Sub txtDelovGod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDelovGod.Validated
        MoiKonfArh.Delov_God = txtDelovGod.Text
        If txtDelovGod.Text <> "" Then Uslov = txtDelovGod.Text

    End Sub

    Private Sub txtArhBroj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArhBroj.Validated
        MoiKonfArh.Arh_Broj = txtArhBroj.Text
    End Sub

    Private Sub txtSif_PodVidDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSif_PodVidDok.Validated
        MoiKonfArh.Sif_podVid = txtSif_PodVidDok.Text
    End Sub


    ''' <summary>
    ''' The two checks together require exactly one code. Dok "001" with Nal "" passes. Both filled
    ''' fails the first check. Both empty fails the second.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If Not (txtSifDok.Text = "" OrElse txtSifNal.Text = "") Then
            MsgBox("Не може да има и шифра налог и шифра документ")
            Return False
        End If
        If (txtSifDok.Text = "" AndAlso txtSifNal.Text = "") Then
            MsgBox("Мора да биде внесено шифра налог или шифра документ")
            Return False
        End If
        Return True

    End Function


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-arhpodviddok"}
    End Function
#End Region


End Class
