''' <summary>
''' Sifrar na privilegii za koncepti: za grupa korisnici i koncept (sifra i ime) dali ima
''' privilegija (D/N). Grupata i konceptot se klucot.
''' </summary>
Public Class MaskPrivKoncept
    Inherits MaskOpst

    ''' <summary>
    ''' This is declared WithEvents so that DodeliOdObj refreshes the four fields when the object
    ''' loads or changes record.
    ''' </summary>
    Private WithEvents MoiPriv As BazaPrivKoncept

    Private GreskaProv As New ErrorProvider
    Private grboxOsn As New GroupBox
    Private lblSifra_GrKor As New Label
    Private lblImeGrKor As New Label
    Private lblKoncept As New Label
    Private lblImeKoncept As New Label
    Private lblDozvola As New Label
    ''' <summary>
    ''' lblImeGrKor is declared earlier, so the field can be given the label that shows the group
    ''' name.
    ''' </summary>
    Private WithEvents txtSifra_GrKor As New TugaSifra("SYSUSERS", 12, lblImeGrKor, True, GreskaProv)
    Private WithEvents txtKoncept As New StrTextBox(20, "", False, GreskaProv)
    ''' <summary>
    ''' The concept name is limited to 40 characters.
    ''' </summary>
    Private WithEvents txtImeKoncept As New StrTextBox(40, "", True, GreskaProv)
    ''' <summary>
    ''' The permission is one character from "DN".
    ''' </summary>
    Private WithEvents txtDozvola As New StrTextBox(1, "DN", True, GreskaProv)

    Public Sub New(ByVal LokObj As BazaPrivKoncept, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        MoiPriv = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-privkoncept", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("priv-grupa-korisnik", 12, lblSifra_GrKor, txtSifra_GrKor, lblImeGrKor, 25)
        DodPole("m-koncept", 20, lblKoncept, txtKoncept)
        DodPole("m-imekoncept", 40, lblImeKoncept, txtImeKoncept)
        DodPole("m-dozvola", 1, lblDozvola, txtDozvola)
        ZavrsiGroup(560)
        ' These flags are set after the fields are added, marking group and concept as the two
        ' parts of the key. No Kluc receives the navigation buttons on this mask.
        txtSifra_GrKor.DelOdKluc = True
        txtKoncept.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_GrKor
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 250
    End Function

    ''' <summary>
    ''' The handler is called directly, so the fields show the reset values whether or not Odnovo
    ''' raises DodeliOdObj.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiPriv.Odnovo()
        MoiPriv_DodeliOdObj()
        ' Unlike MaskOrgEd, focus is moved to the group field without checking whether it is
        ' visible or enabled.
        Me.ActiveControl = txtSifra_GrKor
    End Sub

    ''' <summary>
    ''' OdPocetok also calls this, so it must work on a freshly reset object.
    ''' </summary>
    Private Sub MoiPriv_DodeliOdObj() Handles MoiPriv.DodeliOdObj
        With MoiPriv
            txtSifra_GrKor.Text = .Sifra_GrKor
            txtKoncept.Text = .Koncept
            txtImeKoncept.Text = .ImeKoncept
            txtDozvola.Text = .Dozvola
        End With
    End Sub

    ''' <summary>
    ''' Each field writes its value to the object only after it passes validation, so the object
    ''' holds the last validated value of each field.
    ''' </summary>
    Private Sub txtSifra_GrKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_GrKor.Validated
        MoiPriv.Sifra_GrKor = txtSifra_GrKor.Text
    End Sub

    Private Sub txtKoncept_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKoncept.Validated
        MoiPriv.Koncept = txtKoncept.Text
    End Sub

    Private Sub txtImeKoncept_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKoncept.Validated
        MoiPriv.ImeKoncept = txtImeKoncept.Text
    End Sub

    Private Sub txtDozvola_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDozvola.Validated
        MoiPriv.Dozvola = txtDozvola.Text
    End Sub
End Class
