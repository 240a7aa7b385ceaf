' Builds a Windows Forms screen that edits a BazaArhDefPotpis record through three fields:
' organisational unit code, signature ordinal and worker code. The overridden hooks NacrtajEkran,
' DrugoLoad and OdPocetok lay out the fields, set focus and font, and reset the form. Values reach
' the text boxes through the record's DodeliOdObj event, and each box writes its value back to the
' record when it is validated.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

Public Class MaskArhDefPotpis
    Inherits wArhiva5.MaskOpst

    ''' <summary>
    ''' Declared WithEvents so MojDefPotpis_DodeliOdObj can handle DodeliOdObj; it is assigned only
    ''' in the constructor, after the base constructor and InitializeComponent have run.
    ''' </summary>
    Dim WithEvents MojDefPotpis As BazaArhDefPotpis
    Dim GreskaProv As New ErrorProvider

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal LokObj As BazaArhDefPotpis, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MojDefPotpis = LokObj
    End Sub


#End Region

    Dim lblRbr_Potpis As New Label
    Dim lblSifra_Oe As New Label
    Dim lblImeOrg As New Label
    ''' <summary>
    ''' Shares GreskaProv with txtSifra_rab; NacrtajEkran sets this provider's container to the
    ''' form.
    ''' </summary>
    Dim WithEvents txtSifra_Oe As New TugaSifra("OrgEd", 3, lblImeOrg, GreskaProv)

    Dim lblSifra_rab As New Label
    Dim lblImeRab As New Label
    Dim WithEvents txtSifra_rab As New TugaSifra("Rabotnik", 3, lblImeRab, GreskaProv)
    Dim WithEvents txtRbr_Potpis As New NumTextBox

    Dim grboxOsn As New GroupBox
    Dim grboxVtor As New GroupBox

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("meni-evpos", 550, "Tahoma", 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        DodPoleOpis("m-orged", 6, lblSifra_Oe, txtSifra_Oe, lblImeOrg, 20)
        DodPole("m-rbrpotpis", 6, lblRbr_Potpis, txtRbr_Potpis)
        DodPoleOpis("m-sifrabotnik", 6, lblSifra_rab, txtSifra_rab, lblImeRab, 20)

        ZavrsiGroup(624)

        ' Only the unit code and ordinal get DelOdKluc; the worker code is left unflagged.
        txtSifra_Oe.DelOdKluc = True
        txtRbr_Potpis.DelOdKluc = True

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Oe
        txtRbr_Potpis.Font = New Font(TekProm.fontTekNum, TekProm.fontGol)
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 570
    End Function

    Protected Overrides Sub OdPocetok()

        ' Odnovo runs before the copy so the text boxes show the record's reset values.
        MojDefPotpis.Odnovo()

        MojDefPotpis_DodeliOdObj()

        If txtRbr_Potpis.Visible And txtRbr_Potpis.Enabled Then Me.ActiveControl = txtSifra_Oe

    End Sub

    Private Sub MojDefPotpis_DodeliOdObj() Handles MojDefPotpis.DodeliOdObj
        With MojDefPotpis

            txtSifra_Oe.Text = .Sifra_Oe.ToString()
            txtRbr_Potpis.Text = .Rbr_Potpis.ToString()
            txtSifra_rab.Text = .Sifra_rab.ToString()

        End With
    End Sub

    Private Sub txtRbr_Potpis_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRbr_Potpis.Validated
        ' Writes back on Validated, so the record changes only when focus leaves the box; the
        ' worker code uses TxtVoInt where the other two fields use ObjVoInt.
        MojDefPotpis.Rbr_Potpis = Konv.ObjVoInt(txtRbr_Potpis.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()

    End Function

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MojDefPotpis.Sifra_Oe = Konv.ObjVoInt(txtSifra_Oe.Text)
    End Sub

    Private Sub txtSifra_rab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_rab.Validated
        MojDefPotpis.Sifra_rab = Konv.TxtVoInt(txtSifra_rab.Text)

    End Sub

End Class
