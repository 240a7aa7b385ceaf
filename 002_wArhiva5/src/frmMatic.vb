Imports System.Data.SqlClient

''' <summary>
''' Lista za izbor (pregled na sifrarnik ili na rezultatot od gotova komanda). Po zatvoranjeto:
''' Sifra i Ime na izbraniot red ("" ako ne e izbrano nisto).
''' </summary>
Public Class frmMatic
    Inherits Form

    ''' <summary>
    ''' Sifra and Ime stay "" if the form closes without a pick (Escape or the window's close box),
    ''' so callers can test for "" as well as for DialogResult.OK.
    ''' </summary>
    Public Sifra As String = ""
    Public Ime As String = ""
    Public NarednaForma As Control

    Private WithEvents lsvMatic As New ListView
    Private sKodTabela As String
    ''' <summary>
    ''' When MojCmd is Nothing, the rows come from Sifrarnici.ZemiLista(sKodTabela). Otherwise the
    ''' command's result fills the list and sKodTabela is not used.
    ''' </summary>
    Private MojCmd As SqlCommand

    Public Sub New(ByVal KodTabela As String, ByVal Cmd As SqlCommand)
        MyBase.New()
        sKodTabela = KodTabela
        MojCmd = Cmd
        Me.Text = resTek.GetStrRob("m-izberi")
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(460, 400)
        ' KeyPreview lets Enter and Escape reach OnKeyDown even while the list has focus.
        Me.KeyPreview = True
        With lsvMatic
            .Dock = DockStyle.Fill
            .View = View.Details
            .FullRowSelect = True
            .GridLines = True
            ' Keeps the preselected first row highlighted when focus is elsewhere.
            .HideSelection = False
            .MultiSelect = False
        End With
        Me.Controls.Add(lsvMatic)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim Tabela As New DataTable
        If MojCmd Is Nothing Then
            Tabela = Sifrarnici.ZemiLista(sKodTabela)
        Else
            Using Ad As New SqlDataAdapter(MojCmd)
                Ad.Fill(Tabela)
            End Using
        End If
        For Each k As DataColumn In Tabela.Columns
            ' Header text is looked up from the column name. The first column, which holds the
            ' code, is 100 px wide; every other column is 320 px.
            lsvMatic.Columns.Add(resTek.GetStrRob(k.ColumnName), IIf(k.Ordinal = 0, 100, 320))
        Next
        For Each Red As DataRow In Tabela.Rows
            ' Column 0 becomes the item text, which is later read as Sifra. The other columns
            ' become subitems. Every value is trimmed, so "  12 " shows as "12".
            Dim Item As New ListViewItem(Konv.ObjVoStr(Red(0)).Trim)
            For i As Integer = 1 To Tabela.Columns.Count - 1
                Item.SubItems.Add(Konv.ObjVoStr(Red(i)).Trim)
            Next
            lsvMatic.Items.Add(Item)
        Next
        ' Preselecting the first row lets Enter pick it at once. On an empty table nothing is
        ' selected, so Enter does nothing.
        If lsvMatic.Items.Count > 0 Then
            lsvMatic.Items(0).Selected = True
            lsvMatic.Items(0).Focused = True
        End If
        MyBase.OnLoad(e)
    End Sub

    Private Sub Izberi()
        If lsvMatic.SelectedItems.Count = 0 Then Return
        With lsvMatic.SelectedItems(0)
            Sifra = .Text
            ' Ime comes from the second column. A one-column result leaves Ime as "".
            If .SubItems.Count > 1 Then Ime = .SubItems(1).Text
        End With
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lsvMatic_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lsvMatic.DoubleClick
        Izberi()
    End Sub

    ''' <summary>
    ''' Enter chooses the selected row and Escape closes without choosing; both are marked handled
    ''' before the base call.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            Izberi()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub
End Class
