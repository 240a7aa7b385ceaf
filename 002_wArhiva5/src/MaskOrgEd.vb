''' <summary>
''' Organizacioni edinici: sifra (Kluc), ime i grupa na org. edinici.
''' </summary>
Public Class MaskOrgEd
    Inherits MaskOpst

    ''' <summary>
    ''' This is declared WithEvents so that DodeliOdObj can copy the object's values into the
    ''' fields.
    ''' </summary>
    Private WithEvents MoiOrgEd As BazaOrgEd

    ''' <summary>
    ''' One provider is shared by all the fields. Its ContainerControl is set in NacrtajEkran.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblSifra As New Label
    Private lblIme As New Label
    Private lblSif_GrOrg As New Label
    Private lblImeGrOrg As New Label
    ''' <summary>
    ''' This is created in the constructor, not as a field initializer. It needs MoiOrgEd and the
    ''' navigation buttons, and field initializers run before the constructor body assigns MoiOrgEd.
    ''' </summary>
    Private WithEvents txtSifra As Kluc
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    ''' <summary>
    ''' lblImeGrOrg is declared above this line, so it already exists when the field is built.
    ''' </summary>
    Private WithEvents txtSif_GrOrg As New TugaSifra("GrOrg", 6, lblImeGrOrg, True, GreskaProv)

    Public Sub New(ByVal LokObj As BazaOrgEd, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        MoiOrgEd = LokObj
        ' Kluc receives the four navigation buttons here. The base PoNacrtaj shows them only when
        ' MozeKopceNavig allows it and cmdPrv.Tag is set.
        txtSifra = New Kluc("OrgEd", 6, MoiOrgEd, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-orged", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-oe", 6, lblSifra, txtSifra)
        DodPole("m-imeoe", 30, lblIme, txtIme)
        DodPoleOpis("p-gr_orged", 6, lblSif_GrOrg, txtSif_GrOrg, lblImeGrOrg, 25)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    ''' <summary>
    ''' This replaces the base version, so it calls Odnovo itself. Focus returns to the key only
    ''' when that field can take it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiOrgEd.Odnovo()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Values flow from the object into the fields here. The reverse path runs through the
    ''' Validated handlers, so text that has not passed validation never reaches MoiOrgEd.
    ''' </summary>
    Private Sub MoiOrgEd_DodeliOdObj() Handles MoiOrgEd.DodeliOdObj
        With MoiOrgEd
            txtSifra.Text = .Sifra_Oe
            txtIme.Text = .ImeOE
            txtSif_GrOrg.Text = .Sif_GrOrg
        End With
    End Sub

    ''' <summary>
    ''' Only text that passed the field's validation is written to the object.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiOrgEd.ImeOE = txtIme.Text
    End Sub

    Private Sub txtSif_GrOrg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSif_GrOrg.Validated
        MoiOrgEd.Sif_GrOrg = txtSif_GrOrg.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregorged"}
    End Function
End Class
