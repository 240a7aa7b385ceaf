''' <summary>
''' Tekovni opcii na rabotnata stanica sto gi cita programata preku Zemi (My.Settings):
''' papka za skeniranje, jazik na izvestaite, meni za prodazba, server za novi verzii.
''' </summary>
Public Class PromTekOpcii
    Inherits EkranOpst

    Private lblPatekaScan As New Label
    Private lblJazikIzv As New Label
    Private lblMeniProdMatDok As New Label
    Private lblVerServer As New Label
    Private txtPatekaScan As New StrTextBox(100, "", True, Nothing)
    Private txtJazikIzv As New StrTextBox(2, "MKALSR", True, Nothing)
    Private txtMeniProdMatDok As New StrTextBox(1, "DN", True, Nothing)
    Private txtVerServer As New StrTextBox(100, "", True, Nothing)
    Private WithEvents cmdPotvrdi As New Button
    Private WithEvents cmdOtkazi As New Button

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("meni-tekopc", 560, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        DodPole("m-patekascan", 45, lblPatekaScan, txtPatekaScan)
        DodPole("m-jazikizv", 2, lblJazikIzv, txtJazikIzv)
        DodPole("m-meniprodmatdok", 1, lblMeniProdMatDok, txtMeniProdMatDok)
        DodPole("m-verserver", 45, lblVerServer, txtVerServer)
        NadoluTekMe(0.5)
        cmdPotvrdi.Text = resTek.GetStrRob("c-potvrdi")
        cmdOtkazi.Text = resTek.GetStrRob("c-otkazi")
        DodPole("", 12, Nothing, cmdPotvrdi)
        DodPoleDesnoTxt(1, 12, Nothing, cmdOtkazi)
        ' Cancel skips validation, so it closes the dialog even when a field holds invalid text.
        cmdOtkazi.CausesValidation = False
        Me.CancelButton = cmdOtkazi
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 190
    End Function

    ''' <summary>
    ''' The scan folder goes through ZemiKonfig, which gives "" when no setting has that name, while
    ''' the other three fields read the typed properties of Zemi directly.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtPatekaScan.Text = Zemi.ZemiKonfig("PatekaScan")
        txtJazikIzv.Text = Zemi.JazikIzv
        txtMeniProdMatDok.Text = Zemi.MeniProdMatDok
        txtVerServer.Text = Zemi.VerServer
    End Sub

    Private Sub cmdPotvrdi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPotvrdi.Click
        ' ValidateChildren raises Validating on every child; if any of them cancels, nothing is
        ' saved and the dialog stays open.
        If Not Me.ValidateChildren() Then Return
        ' Zemi reads these same My.Settings values, so the rest of the program sees the new values
        ' at once; Save then keeps them for later runs.
        With My.Settings
            .PatekaScan = txtPatekaScan.Text
            .JazikIzv = txtJazikIzv.Text
            .MeniProdMatDok = txtMeniProdMatDok.Text
            .VerServer = txtVerServer.Text
            .Save()
        End With
        Me.Close()
    End Sub

    Private Sub cmdOtkazi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOtkazi.Click
        Me.Close()
    End Sub
End Class
