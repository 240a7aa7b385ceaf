''' <summary>
''' Za programata: verzija, baza i najaven korisnik so negovata grupa.
''' </summary>
Public Class frmAbout
    Inherits EkranOpst

    Private lblVerzija As New Label
    Private lblBaza As New Label
    Private lblKorisnik As New Label
    Private txtVerzija As New Label
    Private txtBaza As New Label
    Private txtKorisnik As New Label
    Private WithEvents cmdKraj As New Button

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("meni-about", 420, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        txtVerzija.Text = GetType(frmAbout).Assembly.GetName().Version.ToString()
        txtBaza.Text = ImeNaBazata
        ' With no logged-in user, the user line stays empty. Otherwise it reads the user's name
        ' followed by the group in parentheses, as "name (group)".
        If TekKorisnik IsNot Nothing Then txtKorisnik.Text = TekKorisnik.Ime & " (" & Korisnik.OdrGrupaKorisnici & ")"
        ' Each caption label is handed to DodPole together with its value label, in the same order
        ' the rows should appear.
        DodPole("m-verzija", 25, lblVerzija, txtVerzija)
        DodPole("m-baza", 25, lblBaza, txtBaza)
        DodPole("p-korisnik", 25, lblKorisnik, txtKorisnik)
        NadoluTekMe(0.5)
        cmdKraj.Text = resTek.GetStrRob("c-kraj")
        DodPole("", 12, Nothing, cmdKraj)
        ' Escape presses cmdKraj, so it closes the form through the same Close call as a click.
        Me.CancelButton = cmdKraj
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 150
    End Function

    Private Sub cmdKraj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdKraj.Click
        Me.Close()
    End Sub
End Class
