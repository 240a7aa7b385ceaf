Imports System.Data.SqlClient

''' <summary>
''' Promena na lozinkata na najaveniot korisnik (smetkata vo bazata, so koja se najavuva):
''' starata lozinka se proveruva so nova najava, novata mora da se povtori isto.
''' </summary>
Public Class PromLozinka
    Inherits EkranOpst

    Private lblStara As New Label
    Private lblNova As New Label
    Private lblPovtori As New Label
    Private txtStara As New OpstTextBox With {.PasswordChar = "*"c}
    Private txtNova As New OpstTextBox With {.PasswordChar = "*"c}
    Private txtPovtori As New OpstTextBox With {.PasswordChar = "*"c}
    Private WithEvents cmdPotvrdi As New Button
    Private WithEvents cmdOtkazi As New Button

    Protected Overrides Sub NacrtajEkran()
        OpstiPodatociForma("meni-lozinka", 420, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        DodPole("m-staralozinka", 20, lblStara, txtStara)
        DodPole("m-novalozinka", 20, lblNova, txtNova)
        DodPole("m-povtorilozinka", 20, lblPovtori, txtPovtori)
        NadoluTekMe(0.5)
        cmdPotvrdi.Text = resTek.GetStrRob("c-potvrdi")
        cmdOtkazi.Text = resTek.GetStrRob("c-otkazi")
        DodPole("", 12, Nothing, cmdPotvrdi)
        DodPoleDesnoTxt(1, 12, Nothing, cmdOtkazi)
        ' Cancel skips validation, so the dialog closes even while a field would fail to validate.
        cmdOtkazi.CausesValidation = False
        Me.CancelButton = cmdOtkazi
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 160
    End Function

    Private Sub cmdPotvrdi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPotvrdi.Click
        ' The repeat check comes first, so a mismatch never reaches the database; the comparison
        ' is exact, so "abc" and "abc " count as different.
        If txtNova.Text <> txtPovtori.Text Then
            Msg.Por("p-lozinka-povtori")
            Me.ActiveControl = txtNova
            Return
        End If
        ' The old password is checked by opening a separate connection with the current user's
        ' name and the typed old password; any SqlException on Open is reported as a wrong old
        ' password.
        Dim Proverka As New SqlConnectionStringBuilder(modPrv.KonString(TekKorisnik.Ime, txtStara.Text))
        ' With pooling off, Open always logs in to the server afresh instead of reusing a pooled
        ' connection with the same string, and the test connection is not left behind in a pool.
        Proverka.Pooling = False
        Try
            Using cnProv As New SqlConnection(Proverka.ConnectionString)
                cnProv.Open()
            End Using
        Catch ex As SqlException
            Msg.Por("p-lozinka-stara")
            Me.ActiveControl = txtStara
            Return
        End Try
        ' The change runs on the shared open connection cn, with the new password passed as a
        ' parameter; an SqlException here is not caught in this handler and propagates out of the
        ' click.
        Dim MojCmd As New SqlCommand("arh_PromeniLozinka", cn)
        MojCmd.CommandType = CommandType.StoredProcedure
        MojCmd.Parameters.Add(New SqlParameter("@Nova", txtNova.Text))
        MojCmd.ExecuteNonQuery()
        ' Vrskite od bazenot so starata lozinka ne smeat da ja primat i ponatamu.
        SqlConnection.ClearAllPools()
        ' The user sees the success message before the dialog closes.
        Msg.Por("p-lozinka-promeneta")
        Me.Close()
    End Sub

    Private Sub cmdOtkazi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOtkazi.Click
        Me.Close()
    End Sub
End Class
