''' <summary>
''' Edits one BazaArhPodVidDok record: a four-digit code, a name, a linked document-type code, a
''' numeric duration, a one-character flag and three heading texts. Data flows both ways. When the
''' object raises DodeliOdObj, MojPodVidDok_DodeliOdObj copies every field into the controls, and
''' each control's Validated handler writes its own value back to the object. The constructor must
''' build the field controls before InitializeComponent, and the key control only after the object
''' is stored. NacrtajEkran lays all fields out in one group, and OdPocetok resets the object and
''' refills the screen.
''' </summary>
Public Class MaskArhPodVidDok

    Private WithEvents MojPodVidDok As BazaArhPodVidDok

    Public Sub New(ByVal LokObj As BazaArhPodVidDok, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblSifra = New System.Windows.Forms.Label
        lblImePodVid = New System.Windows.Forms.Label
        ' The error provider is created first because the name box and the document-type lookup
        ' receive it; the one-character flag box gets Nothing instead.
        txtImePodVid = New wArhiva5.StrTextBox(50, "", False, GreskaProv)

        lblTrajnost = New System.Windows.Forms.Label
        lblDodTrajnost = New System.Windows.Forms.Label
        txtTrajnost = New wArhiva5.NumTextBox

        lblDodImeArhVid = New System.Windows.Forms.Label
        lblSif_ArhVidDok = New System.Windows.Forms.Label
        ' Lookup into ArhVidDokum with a code width of 2, the same width MaskArhVidDokum uses for
        ' its own key; it is handed lblDodImeArhVid, which DodPoleOpis places beside it.
        txtSif_ArhVidDok = New wArhiva5.TugaSifra("ArhVidDokum", 2, lblDodImeArhVid, GreskaProv)
        lblPecPodBroevi = New System.Windows.Forms.Label
        lblDodPecPodBroevi = New System.Windows.Forms.Label
        txtPecPodBroevi = New wArhiva5.StrTextBox(1, "ND", True, Nothing)

        lblNaslov1 = New System.Windows.Forms.Label
        lblNaslov2 = New System.Windows.Forms.Label
        lblNaslov3 = New System.Windows.Forms.Label

        txtNaslov1 = New wArhiva5.OpstTextBox
        txtNaslov2 = New wArhiva5.OpstTextBox
        txtNaslov3 = New wArhiva5.OpstTextBox
        grboxOsn = New System.Windows.Forms.GroupBox

        InitializeComponent()

        MojPodVidDok = LokObj
        ' Built only after MojPodVidDok is assigned, because the key control receives the object
        ' and would otherwise get Nothing; width 4 matches the SrediSifra padding in
        ' MojPodVidDok_DodeliOdObj.
        txtSifra = New Kluc("ArhPodVidDok", 4, MojPodVidDok, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 700, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)
        DodPole("m-sifpodviddok", 5, lblSifra, txtSifra)
        DodPole("m-imepodviddok", 30, lblImePodVid, txtImePodVid)
        DodPoleOpis("m-sifviddok", 2, lblSif_ArhVidDok, txtSif_ArhVidDok, lblDodImeArhVid, 30)

        DodPole("m-trajnost", 2, lblTrajnost, txtTrajnost, lblDodTrajnost, "m-god")

        DodPole("m-pecpodbroevi", 2, lblPecPodBroevi, txtPecPodBroevi, lblDodPecPodBroevi, "m-dod-dane")

        DodPole("m-naslov1", 30, lblNaslov1, txtNaslov1)
        DodPole("m-naslov2", 30, lblNaslov2, txtNaslov2)
        DodPole("m-naslov3", 30, lblNaslov3, txtNaslov3)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overrides Sub OdPocetok()

        MojPodVidDok.Odnovo()
        ' The handler is called directly so the controls are refilled from the reset object,
        ' whatever events Odnovo itself raises.
        Call MojPodVidDok_DodeliOdObj()
        ' Focus returns to the code only when that control can take it.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra

    End Sub

    Private Sub MojPodVidDok_DodeliOdObj() Handles MojPodVidDok.DodeliOdObj
        With MojPodVidDok

            txtSifra.Text = TekProm.SrediSifra(.Sif_PodVidDok, 4)
            txtImePodVid.Text = .ImePodVidDok
            txtSif_ArhVidDok.Text = .Sif_VidDok
            ' Trajnost is turned into text here through Konv.ObjVoStr and back into an integer
            ' through Konv.ObjVoInt in txtTrajnost_Validated.
            txtTrajnost.Text = Konv.ObjVoStr(.Trajnost)
            txtPecPodBroevi.Text = .Pec_PodBroevi
            txtNaslov1.Text = .Naslov1
            txtNaslov2.Text = .Naslov2
            txtNaslov3.Text = .Naslov3

        End With
    End Sub

    ''' <summary>
    ''' Each Validated handler copies one control back to the object once that control has passed
    ''' validation, so the object is updated field by field as the user leaves each box.
    ''' </summary>
    Private Sub txtImePodVid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImePodVid.Validated
        MojPodVidDok.ImePodVidDok = (txtImePodVid.Text)
    End Sub

    Private Sub txtSif_ArhVidDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSif_ArhVidDok.Validated
        MojPodVidDok.Sif_VidDok = txtSif_ArhVidDok.Text
    End Sub

    Private Sub txtTrajnost_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTrajnost.Validated
        MojPodVidDok.Trajnost = Konv.ObjVoInt(txtTrajnost.Text)
    End Sub

    Private Sub txtPec_PodBroevi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPecPodBroevi.Validated
        MojPodVidDok.Pec_PodBroevi = Konv.ObjVoStr(txtPecPodBroevi.Text)
    End Sub

    Private Sub txtNaslov1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslov1.Validated
        MojPodVidDok.Naslov1 = Konv.ObjVoStr(txtNaslov1.Text)
    End Sub

    Private Sub txtNaslov2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslov2.Validated
        MojPodVidDok.Naslov2 = Konv.ObjVoStr(txtNaslov2.Text)
    End Sub

    Private Sub txtNaslov3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslov3.Validated
        MojPodVidDok.Naslov3 = Konv.ObjVoStr(txtNaslov3.Text)
    End Sub
    ''' <summary>
    ''' Left-menu entries for this form, a single key.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregorged"}
    End Function

End Class
