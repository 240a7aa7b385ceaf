' Edits one BazaKonfArhDozvBr record through five fields: user group, organisational unit, year,
' archive number and operator. DodeliOdObj copies the object's properties into the boxes, and each
' box's Validated handler writes its text back to the same property. OdPocetok resets the object
' and refills the screen. NacrtajEkran places the fields in one group, and TocnaVisina fixes the
' form height.
Partial Public Class MaskKonfArhDozvBr
    Inherits MaskOpst
#Region "Declarations"


    ''' <summary>
    ''' Declared WithEvents so DodeliOdObj updates the screen. It is assigned after
    ''' InitializeComponent.
    ''' </summary>
    Private WithEvents MoiKonfArhDozvBr As BazaKonfArhDozvBr

    Private GreskaProv As ErrorProvider

    Private lblSifra_GrKor As Label
    Private lblImeSifra_GrKor As Label
    Private WithEvents txtSifra_GrKor As TugaSifra

    Private lblSifra_Oe As Label
    Private lblImeSifra_OE As Label
    Private WithEvents txtSifra_Oe As TugaSifra

    Private lblDelov_God As Label
    Private lblImeDelov_God As Label
    Private WithEvents txtDelov_God As OpstTextBox


    Private lblArh_Broj As Label
    Private lblImeArh_Broj As Label
    Private WithEvents txtArh_Broj As OpstTextBox

    Private lblOp As Label
    Private lblImeOp As Label
    Private WithEvents txtOperator As TugaSifra

    Dim grboxOsn As GroupBox

#End Region


    Sub New(ByVal LokObj As BazaKonfArhDozvBr, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        GreskaProv = New ErrorProvider

        lblSifra_GrKor = New Label
        lblImeSifra_GrKor = New Label
        ' The user-group lookup takes 12 characters. Like the group lookup on the document form,
        ' it alone passes the extra True argument.
        txtSifra_GrKor = New TugaSifra("SYSUSERS", 12, lblImeSifra_GrKor, True, GreskaProv)

        lblSifra_Oe = New Label
        lblImeSifra_OE = New Label
        txtSifra_Oe = New TugaSifra("OrgEd", 6, lblImeSifra_OE, GreskaProv)


        lblDelov_God = New Label
        lblImeDelov_God = New Label
        ' Year and archive number are plain OpstTextBox controls with no length limit or
        ' ErrorProvider, unlike the typed boxes on the document form.
        txtDelov_God = New OpstTextBox

        lblArh_Broj = New Label
        lblImeArh_Broj = New Label
        txtArh_Broj = New OpstTextBox

        lblOp = New Label
        lblImeOp = New Label
        txtOperator = New TugaSifra("Operatori", 10, lblImeOp, GreskaProv)


        grboxOsn = New GroupBox

        InitializeComponent()
        MoiKonfArhDozvBr = LokObj
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-KonfArhDozvBr", 550, fontTekNum, 9)

        SetirajParamForma(TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("priv-grupa-korisnik", 12, lblSifra_GrKor, txtSifra_GrKor, lblImeSifra_GrKor, 10)
        DodPoleOpis("m-oe", 6, lblSifra_Oe, txtSifra_Oe, lblImeSifra_OE, 10)
        ' DodPoleOpis is given description labels for the year and archive number even though
        ' these are not lookups.
        DodPoleOpis("m-delovgod", 6, lblDelov_God, txtDelov_God, lblImeDelov_God, 10)
        DodPoleOpis("m-arhbroj", 6, lblArh_Broj, txtArh_Broj, lblImeArh_Broj, 10)
        DodPoleOpis("m-operator", 6, lblOp, txtOperator, lblImeOp, 10)

        ZavrsiGroup(520)


        ' The operator field is the only one of the five not marked DelOdKluc.
        txtSifra_GrKor.DelOdKluc = True
        txtSifra_Oe.DelOdKluc = True
        txtDelov_God.DelOdKluc = True
        txtArh_Broj.DelOdKluc = True


    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_GrKor
    End Sub

    ''' <summary>
    ''' Fixes the form height at 320 for this mask.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 320
    End Function
    ''' <summary>
    ''' The boxes are not blanked first. They are refreshed only through the DodeliOdObj copy that
    ''' follows Odnovo.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiKonfArhDozvBr.Odnovo()
        MoiKonfArhDozvBr_DodeliOdObj()

        If txtSifra_GrKor.Visible And txtSifra_GrKor.Enabled Then Me.ActiveControl = txtSifra_GrKor
    End Sub

    Private Sub MoiKonfArhDozvBr_DodeliOdObj() Handles MoiKonfArhDozvBr.DodeliOdObj
        With MoiKonfArhDozvBr
            ' Properties are assigned directly, without the Konv.ObjVoStr conversion used on the
            ' document form.
            txtSifra_GrKor.Text = .Sifra_GrKor
            txtSifra_Oe.Text = .Sifra_OE
            txtDelov_God.Text = .Delov_God
            txtArh_Broj.Text = .Arh_Broj
            txtOperator.Text = .Sifraoper

        End With


    End Sub

    ''' <summary>
    ''' Validated handlers write raw text back, so the object keeps exactly what was typed.
    ''' </summary>
    Private Sub txtSifra_GrKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_GrKor.Validated
        MoiKonfArhDozvBr.Sifra_GrKor = txtSifra_GrKor.Text
    End Sub

    Private Sub txtSifra_OE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MoiKonfArhDozvBr.Sifra_OE = txtSifra_Oe.Text
    End Sub

    Private Sub txtDelov_God_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDelov_God.Validated
        MoiKonfArhDozvBr.Delov_God = txtDelov_God.Text
    End Sub

    Private Sub txtArh_Br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArh_Broj.Validated
        MoiKonfArhDozvBr.Arh_Broj = txtArh_Broj.Text

    End Sub

    Private Sub txtOperator_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOperator.Validated
        MoiKonfArhDozvBr.Sifraoper = txtOperator.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregorged"}
    End Function


End Class
