Imports System.Data.SqlClient

''' <summary>
''' Skokacki panel za izbor na arhivski dokument (End vo poleto za arhivski broj): dokumentite od
''' delovnata godina (arh_PreglDok_ArhBroj); izbraniot red gi pisuva brojot i podbrojot vo dvete
''' polinja, a fokusot odi na podbrojot (pa brojot se proveruva kako da e vnesen).
''' </summary>
Public Class NasPanelPopUpArhDok
    Inherits Panel

    Private WithEvents lsvDok As New ListView
    Private txtBroj, txtPodBroj As NumTextBox

    Public Sub New(ByVal Forma As Form, ByVal Levo As Integer, ByVal Gore As Integer, ByVal txtArhBroj As NumTextBox, ByVal txtPodBroevi As NumTextBox)
        MyBase.New()
        txtBroj = txtArhBroj
        txtPodBroj = txtPodBroevi
        Me.SetBounds(Levo, Gore, 480, 300)
        Me.BorderStyle = BorderStyle.FixedSingle
        With lsvDok
            .Dock = DockStyle.Fill
            .View = View.Details
            .FullRowSelect = True
            .GridLines = True
            .HideSelection = False
            .MultiSelect = False
            .Columns.Add(resTek.GetStrRob("m-arhbroj"), 90)
            .Columns.Add(resTek.GetStrRob("m-podbroevi"), 70)
            .Columns.Add(resTek.GetStrRob("m-predmet"), 210)
            .Columns.Add(resTek.GetStrRob("m-datumarh"), 90)
        End With
        Me.Controls.Add(lsvDok)
        Forma.Controls.Add(Me)
    End Sub

    Public Sub Aktiviraj()
        Dim MojCmd As New SqlCommand("arh_PreglDok_ArhBroj", cn)
        MojCmd.CommandType = CommandType.StoredProcedure
        MojCmd.Parameters.Add(New SqlParameter("@Delov_God", TekParam.DelovGod))
        Dim Tabela As New DataTable
        Using Ad As New SqlDataAdapter(MojCmd)
            Ad.Fill(Tabela)
        End Using
        For Each Red As DataRow In Tabela.Rows
            Dim Item As New ListViewItem(Konv.ObjVoStr(Red("Sifra")))
            Item.SubItems.Add(Konv.ObjVoStr(Red("Ime")))
            Item.SubItems.Add(Konv.ObjVoStr(Red("Predmet")))
            Item.SubItems.Add(Format(Konv.ObjVoDate(Red("Datum_Arh")), "dd.MM.yyyy"))
            lsvDok.Items.Add(Item)
        Next
        If lsvDok.Items.Count > 0 Then lsvDok.Items(0).Selected = True
        Me.BringToFront()
        lsvDok.Focus()
    End Sub

    Private Sub Izberi()
        If lsvDok.SelectedItems.Count = 0 Then Return
        txtBroj.Text = lsvDok.SelectedItems(0).Text
        txtPodBroj.Text = lsvDok.SelectedItems(0).SubItems(1).Text
        Zatvori(txtPodBroj)
    End Sub

    Private Sub Zatvori(ByVal Fokus As Control)
        Me.Parent.Controls.Remove(Me)
        Dim Forma As Form = Fokus.FindForm()
        Forma.Activate()
        ' Brojot se proveruva pri izlezot od nego, kako da e vnesen.
        Forma.ActiveControl = txtBroj
        Forma.ActiveControl = Fokus
        Me.Dispose()
    End Sub

    Private Sub lsvDok_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lsvDok.KeyDown
        If e.KeyCode = Keys.Enter Then
            Izberi()
        ElseIf e.KeyCode = Keys.Escape Then
            Zatvori(txtBroj)
        Else
            Return
        End If
        e.Handled = True
    End Sub

    Private Sub lsvDok_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lsvDok.DoubleClick
        Izberi()
    End Sub
End Class
