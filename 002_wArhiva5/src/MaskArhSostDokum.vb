''' <summary>
''' Edits one BazaArhSostDokum record that has a two-character code and a name.
''' MoiSostDok_DodeliOdObj fills both controls from the object, and txtIme_Validated writes the name
''' back. The code itself belongs to the Kluc key control, which is wired to the navigation buttons.
''' OdPocetok resets the object, refills the controls and puts focus back on the code.
''' </summary>
Public Class MaskArhSostDokum

    Private WithEvents MoiSostDok As BazaArhSostDokum

    Public Sub New(ByVal LokObj As BazaArhSostDokum, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider

        txtIme = New wArhiva5.StrTextBox(40, "", False, GreskaProv)
        lblSifra = New System.Windows.Forms.Label
        lblIme = New System.Windows.Forms.Label

        grboxOsn = New System.Windows.Forms.GroupBox

        Me.InitializeComponent()

        Me.MoiSostDok = LokObj
        Me.MoiSostDok.OstaviVrednosti = True
        ' Created last so that it receives the already assigned MoiSostDok rather than Nothing.
        Me.txtSifra = New Kluc("ArhSostDok", 2, MoiSostDok, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-OE", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)


        NovGroup(grboxOsn)
        DodPole("m-sifsost", 3, lblSifra, txtSifra)
        DodPole("m-imesost", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub OdPocetok()

        MoiSostDok.Odnovo()
        ' Called directly so the reset values reach the controls straight away.
        Call MoiSostDok_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra

    End Sub

    Private Sub MoiSostDok_DodeliOdObj() Handles MoiSostDok.DodeliOdObj

        With MoiSostDok
            ' Sif_SostDok is formatted with width 2, the width of the key field.
            txtSifra.Text = TekProm.SrediSifra(.Sif_SostDok, 2)
            txtIme.Text = .ImeSostDok

        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated

        ' Only the name is written back here; this form has no handler that copies the code into
        ' the object.
        MoiSostDok.ImeSostDok = txtIme.Text

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregorged"}
    End Function

End Class
