''' <summary>
''' Edits one BazaArhVidDokum record, a two-character document-type code and its name, whose codes
''' are the same ones the lookup in MaskArhPodVidDok refers to. MoiVidDok_DodeliOdObj fills the
''' controls from the object, and txtIme_Validated writes the name back. OdPocetok resets the object
''' with Odnovo, refills the screen and returns focus to the code.
''' </summary>
Public Class MaskArhVidDokum

    Private WithEvents MoiVidDok As BazaArhVidDokum

    Private bGledajDanDokMaska As String

    Public Sub New(ByVal LokObj As BazaArhVidDokum, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider
        bGledajDanDokMaska = TekParam.ZemiStr("gledaj_dandokmaska")

        txtIme = New wArhiva5.StrTextBox(40, "", False, GreskaProv)
        lblSifra = New System.Windows.Forms.Label
        lblIme = New System.Windows.Forms.Label

        grboxOsn = New System.Windows.Forms.GroupBox

        Me.InitializeComponent()

        Me.MoiVidDok = LokObj
        Me.MoiVidDok.OstaviVrednosti = True
        ' Unlike the other two forms, this key control is built with an extra False argument
        ' before the navigation buttons; it is created after MoiVidDok is assigned so that it
        ' receives the object.
        Me.txtSifra = New Kluc("ArhVidDokum", 2, MoiVidDok, False, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-OE", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)


        NovGroup(grboxOsn)
        DodPole("m-sifviddok", 2, lblSifra, txtSifra)
        DodPole("m-imeviddok", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub OdPocetok()

        MoiVidDok.Odnovo()
        ' Called directly so the controls show the values left after Odnovo.
        Call MoiVidDok_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra

    End Sub

    Private Sub MoiVidDok_DodeliOdObj() Handles MoiVidDok.DodeliOdObj

        With MoiVidDok
            ' Sif_VidDok is formatted with width 2, the same as the key control.
            txtSifra.Text = TekProm.SrediSifra(.Sif_VidDok, 2)
            txtIme.Text = .ImeVidDok

        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated

        ' The name goes to the object only after the box validates; the code is not written back
        ' by this form.
        MoiVidDok.ImeVidDok = txtIme.Text

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregorged"}
    End Function

End Class
