''' <summary>
''' Najava: korisnik i lozinka na bazata (modPrv.Najava ja otvora konekcijata so niv).
''' </summary>
Public Class frmNajava
    Inherits Form

    ''' <summary>
    ''' These are public so that modPrv.Najava can read both values after ShowDialog and clear the
    ''' password after a failed login.
    ''' </summary>
    Public txtKorisnik As New TextBox
    Public txtLozinka As New TextBox

    Public Sub New()
        MyBase.New()
        Me.Text = "ARHIVA - " & resTek.GetString("l-najava")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(340, 130)
        ' Gore is each row's top; the label sits 3 px lower to line up with the text box.
        Red("p-korisnik", txtKorisnik, 15)
        Red("p-lozinka", txtLozinka, 48)
        txtLozinka.UseSystemPasswordChar = True
        ' Both buttons carry a DialogResult, so Enter (OK) or Escape (Cancel) ends ShowDialog with
        ' that result without any click handler.
        Me.AcceptButton = Kopce(ResNasi.ResPorDaj.GetStrRob("KopceVORED"), 95, DialogResult.OK)
        Me.CancelButton = Kopce(resTek.GetString("c-otkazi"), 215, DialogResult.Cancel)
    End Sub

    Private Sub Red(ByVal KodLabela As String, ByVal Pole As TextBox, ByVal Gore As Integer)
        Dim l As New Label
        l.Text = resTek.GetString(KodLabela)
        l.SetBounds(15, Gore + 3, 100, 20)
        Pole.SetBounds(120, Gore, 200, 24)
        Me.Controls.Add(l)
        Me.Controls.Add(Pole)
    End Sub

    Private Function Kopce(ByVal Tekst As String, ByVal Levo As Integer, ByVal Rez As DialogResult) As Button
        Dim k As New Button
        k.Text = Tekst
        ' Every button sits at y 88 inside the 130 px high client area. Only the left edge
        ' differs: 95 for OK and 215 for Cancel.
        k.SetBounds(Levo, 88, 105, 30)
        k.DialogResult = Rez
        Me.Controls.Add(k)
        Return k
    End Function
End Class
