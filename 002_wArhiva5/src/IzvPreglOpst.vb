Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms

''' <summary>
''' Prozorec za izvestai: ja izvrsuva komandata (PostTekRep) vo dsTek/gTabelata, a Startuvaj go
''' dava izvestajot kade sto e barano: E ekran (pregled na izvestajot), G tabela, P pecatac,
''' XLS Excel. Izbraniot red odi vo SprovediOdNestoStoIzbra.
''' </summary>
Partial Public Class IzvPreglOpst
    Inherits Form

    ''' <summary>
    ''' Startuvaj compares this with "L" only: "L" gives landscape, and any other value, including
    ''' the default "P", gives portrait.
    ''' </summary>
    Public Orientacija As String = "P"
    Protected sImeReport, sImeStProc, sNaslov, sKomentar, sAvtor As String
    ''' <summary>
    ''' Startuvaj reads this code: "P" sends to the printer, "XLS" exports to a file, "G" shows a
    ''' grid, and every other value, including the default "E", shows the report viewer.
    ''' </summary>
    Protected sOutput As String = "E"
    Protected dsTek As New DataSet
    ''' <summary>
    ''' This is the first table of dsTek. The grid binds to it, and grid selections are turned into
    ''' row indexes within it.
    ''' </summary>
    Protected gTabelata As DataTable
    Protected pvCollection As New ParameterValues
    ''' <summary>
    ''' Only the parameterized constructor assigns this. After the parameterless one it stays
    ''' Nothing until something else sets it, and PostTekRep and Startuvaj both use it.
    ''' </summary>
    Protected oRpt As ReportDocument
    Protected DraftDali As Boolean

    Public Sub New()
        MyBase.New()
        ' The other constructor chains through Me.New, so every instance starts at 900 by 600.
        Me.Size = New Size(900, 600)
    End Sub

    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String, ByVal wOutputNa As String)
        Me.New()
        sImeReport = ImeReport
        sImeStProc = ImeNaStoredProc
        sNaslov = ReportNaslov
        sKomentar = Komentar
        sAvtor = Avtor
        sOutput = wOutputNa
        ' The report is created here, before any data is loaded, so PostTekRep can hand data
        ' straight to it.
        oRpt = KreirajReport(ImeReport)
    End Sub

    Public Property OutPutNa() As String
        Get
            Return sOutput
        End Get
        Set(ByVal Vrednost As String)
            sOutput = Vrednost
        End Set
    End Property

    ''' <summary>Tipiziraniot izvestaj wArhiva5.ImeReport ako go ima, inaku izvestajot so toa ime.</summary>
    Private Shared Function KreirajReport(ByVal ImeReport As String) As ReportDocument
        ' throwOnError False makes a missing type return Nothing instead of throwing. ignoreCase
        ' True lets a name like "pregled" match a class wArhiva5.Pregled in this assembly.
        Dim Tip As Type = GetType(IzvPreglOpst).Assembly.GetType("wArhiva5." & ImeReport, False, True)
        ' Only a type that derives from ReportDocument is created, through its parameterless
        ' constructor. A non-report class with the same name falls through to loading the file.
        If Tip IsNot Nothing AndAlso GetType(ReportDocument).IsAssignableFrom(Tip) Then Return CType(Activator.CreateInstance(Tip), ReportDocument)
        Dim Rpt As New ReportDocument
        ' No separator is inserted, so for the name "Pregled" the path is PatekaExe followed
        ' directly by "Pregled.rpt".
        Rpt.Load(PatekaExe & ImeReport & ".rpt")
        Return Rpt
    End Function

    ''' <summary>Gi podiga redovite na izvestajot; tabelata go nosi imeto na procedurata.</summary>
    Public Sub PostTekRep(ByVal Cmd As SqlCommand)
        ' A fresh DataSet on each call keeps rows from an earlier command from piling up in a
        ' table of the same name.
        dsTek = New DataSet
        Dim da As New SqlDataAdapter(Cmd)
        ' Each result set becomes a table. The first is named sImeStProc, and DataAdapter.Fill
        ' names further result sets sImeStProc1, sImeStProc2 and so on.
        da.Fill(dsTek, sImeStProc)
        ' This needs the command to return at least one result set. The grid gets only this table,
        ' while the report gets the whole DataSet.
        gTabelata = dsTek.Tables(0)
        oRpt.SetDataSource(dsTek)
    End Sub

    ''' <summary>
    ''' Call this after PostTekRep. The "G" branch binds gTabelata, and every branch uses the data
    ''' already given to oRpt.
    ''' </summary>
    Public Sub Startuvaj()
        With oRpt.SummaryInfo
            .ReportTitle = sNaslov
            .ReportComments = sKomentar
            .ReportAuthor = sAvtor
        End With
        ' This is set before the Select so that printing, export and the viewer all use the same
        ' orientation.
        oRpt.PrintOptions.PaperOrientation = IIf(Orientacija = "L", PaperOrientation.Landscape, PaperOrientation.Portrait)
        Select Case sOutput
            Case "P"
                ' One copy, not collated; start and end page 0 make Crystal print every page.
                oRpt.PrintToPrinter(1, False, 0, 0)
            Case "XLS"
                Using dlg As New SaveFileDialog
                    dlg.FileName = sImeReport & ".xls"
                    dlg.Filter = "Excel (*.xls)|*.xls"
                    ' Cancelling the dialog exports nothing. The "P" and "XLS" branches add no
                    ' control, so the form itself shows nothing for them.
                    If dlg.ShowDialog() = DialogResult.OK Then oRpt.ExportToDisk(ExportFormatType.Excel, dlg.FileName)
                End Using
            Case "G"
                ' The grid is read-only with no add or delete rows, so every grid row is backed by
                ' a row of gTabelata.
                Dim Mreza As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
                    .AllowUserToDeleteRows = False, .DataSource = gTabelata}
                AddHandler Mreza.CellDoubleClick, Sub(s, e)
                                                      ' Clicks on row or column headers report an index of
                                                      ' -1 and are ignored.
                                                      If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
                                                      ' The row is reached through the bound DataRowView
                                                      ' and IndexOf, which gives its position in the
                                                      ' table, not in the visible order. After a sort,
                                                      ' grid row 0 may be table row 5, and 5 is what the
                                                      ' hook gets.
                                                      Dim Red As DataRow = CType(Mreza.Rows(e.RowIndex).DataBoundItem, DataRowView).Row
                                                      ' The column is identified by its data column name,
                                                      ' not its header text.
                                                      SprovediOdNestoStoIzbra(gTabelata.Rows.IndexOf(Red), Mreza.Columns(e.ColumnIndex).DataPropertyName)
                                                  End Sub
                Controls.Add(Mreza)
            Case Else
                ' This branch serves "E" and any unrecognised output code.
                Dim Pregled As New CrystalReportViewer With {.Dock = DockStyle.Fill}
                Pregled.ReportSource = oRpt
                ' A row picked in the viewer reaches the same hook as a grid double-click.
                AddHandler Pregled.RowPicked, Sub(s, e) SprovediOdNestoStoIzbra(e.RowIndex, e.ColumnName)
                Controls.Add(Pregled)
        End Select
        ' Only "E" and "G" output become an MDI child, and only when oForm exists and is an MDI
        ' container. An unrecognised code still shows the viewer, but as a separate window.
        If (sOutput = "E" Or sOutput = "G") AndAlso oForm IsNot Nothing AndAlso oForm.IsMdiContainer Then Me.MdiParent = oForm
    End Sub

    ''' <summary>Izbran red (0-baziran vo gTabelata) i kolona; izvedenite otvoraat nareden izvestaj.</summary>
    Protected Overridable Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
    End Sub

End Class

Public Enum KupuvacDobavuvac
    Kupuvac
    Dobavuvac
End Enum

Public Enum KakovReport
    Zbiren
    PoArtikl
End Enum

Public Enum KojaZaliha
    Site
    Pozitivni
    Nula
End Enum

Public Enum GrupirajPo
    PoNisto
    PoArtkl
End Enum

''' <summary>Edna cena vo cenovnikot: pole, dali e so danok ("D") i natpis.</summary>
Public Structure SiteCeni
    Dim ImePole As String
    Dim DaliDanok As String
    Dim ImeCena As String
End Structure
