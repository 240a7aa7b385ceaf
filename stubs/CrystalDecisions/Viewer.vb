' Plain stand-in for the Crystal Reports viewer control (CrystalDecisions.Windows.Forms), which
' can't be had here: it shows a report's title and sub-titles over the rows of its DataSet's first
' table in a grid, and raises RowPicked (the stand-in's own event) when the user picks a row.
Imports System.Drawing
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms

    Public Class RowPickedEventArgs
        Inherits EventArgs
        ' 0-based index of the picked row in the report table's own order (whatever the grid's
        ' sorting), and the name of the picked column.
        Public ReadOnly Property RowIndex As Integer
        Public ReadOnly Property ColumnName As String
        Friend Sub New(Red As Integer, Kolona As String)
            RowIndex = Red
            ColumnName = Kolona
        End Sub
    End Class

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly lblNaslov As New Label With {.Dock = DockStyle.Top, .AutoSize = True, .Font = New Font(Font.FontFamily, 12, FontStyle.Bold)}
        Private ReadOnly lblPodnaslov As New Label With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly Mreza As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells}
        Private oIzvor As Object

        ' Raised when the user double-clicks a cell of the grid.
        Public Event RowPicked(sender As Object, e As RowPickedEventArgs)

        Public Sub New()
            Controls.AddRange({Mreza, lblPodnaslov, lblNaslov})
            AddHandler Mreza.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then Izbran(e.RowIndex, e.ColumnIndex)
        End Sub

        ' A ReportDocument: its title, sub-titles and rows are shown as they are when it is set.
        Public Property ReportSource As Object
            Get
                Return oIzvor
            End Get
            Set(value As Object)
                oIzvor = value
                Dim rpt As ReportDocument = TryCast(value, ReportDocument)
                lblNaslov.Text = If(rpt Is Nothing, "", rpt.SummaryInfo.ReportTitle)
                lblPodnaslov.Text = If(rpt Is Nothing, "", String.Join(vbCrLf, {rpt.SummaryInfo.ReportComments, rpt.SummaryInfo.ReportAuthor}).Trim())
                If rpt Is Nothing OrElse rpt.dsIzvor Is Nothing OrElse rpt.dsIzvor.Tables.Count = 0 Then
                    Mreza.DataSource = Nothing
                Else
                    Mreza.DataSource = rpt.dsIzvor.Tables(0)
                End If
            End Set
        End Property

        Private Sub Izbran(RedVoMreza As Integer, Kolona As Integer)
            Dim drv As DataRowView = DirectCast(Mreza.Rows(RedVoMreza).DataBoundItem, DataRowView)
            RaiseEvent RowPicked(Me, New RowPickedEventArgs(drv.Row.Table.Rows.IndexOf(drv.Row), Mreza.Columns(Kolona).DataPropertyName))
        End Sub
    End Class

End Namespace
