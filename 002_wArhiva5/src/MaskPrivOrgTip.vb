''' <summary>
''' Privilegii po org. edinici i tip na dokument: za grupa korisnici, org. edinica i tip dokument
''' dali e dozvoleno (D/N). Prvite tri polinja se klucot.
''' </summary>
Public Class MaskPrivOrgTip
    Inherits MaskOpst

    ''' <summary>
    ''' This is declared WithEvents so that DodeliOdObj fills the four fields from the loaded
    ''' record.
    ''' </summary>
    Private WithEvents MoiPriv As BazaPrivOrgTip

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblSifra_GrKor As New Label
    Private lblImeGrKor As New Label
    Private lblSifra_Oe As New Label
    Private lblImeOe As New Label
    Private lblSifra_Dok As New Label
    Private lblImeDok As New Label
    Private lblDozvola As New Label
    ''' <summary>
    ''' Each code field is given the label declared above it for the matching name.
    ''' </summary>
    Private WithEvents txtSifra_GrKor As New TugaSifra("SYSUSERS", 12, lblImeGrKor, True, GreskaProv)
    ''' <summary>
    ''' The org unit and document type fields are built without the extra True argument that the
    ''' group field passes.
    ''' </summary>
    Private WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 6, lblImeOe, GreskaProv)
    Private WithEvents txtSifra_Dok As New TugaSifra("TipDok", 6, lblImeDok, GreskaProv)
    ''' <summary>
    ''' The permission is a single character from "DN".
    ''' </summary>
    Private WithEvents txtDozvola As New StrTextBox(1, "DN", True, GreskaProv)

    Public Sub New(ByVal LokObj As BazaPrivOrgTip, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        MoiPriv = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-privorgtip", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("priv-grupa-korisnik", 12, lblSifra_GrKor, txtSifra_GrKor, lblImeGrKor, 25)
        DodPoleOpis("m-oe", 6, lblSifra_Oe, txtSifra_Oe, lblImeOe, 25)
        DodPoleOpis("p-SifraDok", 6, lblSifra_Dok, txtSifra_Dok, lblImeDok, 25)
        DodPole("m-dozvola", 1, lblDozvola, txtDozvola)
        ZavrsiGroup(560)
        ' All three code fields together form the key, so a record is identified by group, org
        ' unit and document type. These flags are set only after DodPoleOpis has added the fields.
        txtSifra_GrKor.DelOdKluc = True
        txtSifra_Oe.DelOdKluc = True
        txtSifra_Dok.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_GrKor
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 250
    End Function

    ''' <summary>
    ''' Unlike MaskOrgEd, this calls the handler itself and moves focus to the group field without
    ''' checking that it is visible or enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiPriv.Odnovo()
        ' Calling the handler directly shows the reset values without depending on Odnovo raising
        ' DodeliOdObj.
        MoiPriv_DodeliOdObj()
        Me.ActiveControl = txtSifra_GrKor
    End Sub

    ''' <summary>
    ''' OdPocetok shares this handler, so it must cope with an empty object.
    ''' </summary>
    Private Sub MoiPriv_DodeliOdObj() Handles MoiPriv.DodeliOdObj
        With MoiPriv
            txtSifra_GrKor.Text = .Sifra_GrKor
            txtSifra_Oe.Text = .Sifra_Oe
            txtSifra_Dok.Text = .Sifra_Dok
            txtDozvola.Text = .Dozvola
        End With
    End Sub

    ''' <summary>
    ''' The object receives a code only after the field's validation has passed. Text still being
    ''' typed is not in the object when Zacuvaj runs its own checks.
    ''' </summary>
    Private Sub txtSifra_GrKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_GrKor.Validated
        MoiPriv.Sifra_GrKor = txtSifra_GrKor.Text
    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MoiPriv.Sifra_Oe = txtSifra_Oe.Text
    End Sub

    Private Sub txtSifra_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Dok.Validated
        MoiPriv.Sifra_Dok = txtSifra_Dok.Text
    End Sub

    Private Sub txtDozvola_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDozvola.Validated
        MoiPriv.Dozvola = txtDozvola.Text
    End Sub
End Class
