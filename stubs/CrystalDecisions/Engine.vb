' Plain stand-in for Crystal Reports (CrystalDecisions.CrystalReports.Engine), which can't be had
' here: only the types and members the archive's files and its report window use, under the real
' library's names. There are no .rpt layouts: a report keeps what it is given (data source,
' parameter values, formula texts, sort fields, selection formulas, title and sub-titles), and
' prints or exports the rows of its DataSet's first table as plain text under its title.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports CrystalDecisions.Shared

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Inherits System.ComponentModel.Component

        Private sImeDatoteka As String = ""
        Friend dsIzvor As DataSet
        Public ReadOnly Property DataDefinition As New DataDefinition
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property Database As New Database
        Public ReadOnly Property SummaryInfo As New SummaryInfo
        Public ReadOnly Property PrintOptions As New PrintOptions

        ' No .rpt exists: only the name is kept (it names the print file).
        Public Overridable Sub Load(filename As String)
            sImeDatoteka = filename
        End Sub

        Public Sub SetDataSource(dataSet As DataSet)
            dsIzvor = dataSet
        End Sub

        Friend Overridable Function ImeNaReport() As String
            Dim ime As String = Path.GetFileNameWithoutExtension(sImeDatoteka.Replace("\", "/"))
            Return If(ime = "", [GetType]().Name, ime)
        End Function

        ' With no printer installed, the text goes to <temp folder>/<report name>.txt once;
        ' otherwise it is printed plainly in a fixed-width font. Pages 0, 0 mean all pages.
        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
            Dim linii As List(Of String) = Redovi(True)
            If PrinterSettings.InstalledPrinters.Count = 0 Then
                File.WriteAllLines(Path.Combine(Path.GetTempPath(), ImeNaReport() & ".txt"), linii)
                Return
            End If
            Using pd As New PrintDocument, p As New Pecatenje(linii, startPageN, endPageN)
                pd.DocumentName = ImeNaReport()
                pd.PrintController = New StandardPrintController
                pd.PrinterSettings.Copies = CShort(Math.Max(nCopies, 1))
                pd.PrinterSettings.Collate = collated
                pd.DefaultPageSettings.Landscape = PrintOptions.PaperOrientation = PaperOrientation.Landscape
                AddHandler pd.PrintPage, AddressOf p.PecatiStrana
                pd.Print()
            End Using
        End Sub

        ' Every format writes the same text: title, sub-titles, then the rows tab-separated.
        Public Sub ExportToDisk(formatType As ExportFormatType, fileName As String)
            File.WriteAllLines(fileName, Redovi(False))
        End Sub

        ' The title, the sub-title lines, a blank line, the column names and the rows of the first
        ' table: columns padded to their widest value for print, else separated by tabs.
        Friend Function Redovi(Poravni As Boolean) As List(Of String)
            Dim linii As New List(Of String)
            For Each s As String In {SummaryInfo.ReportTitle, SummaryInfo.ReportComments, SummaryInfo.ReportAuthor}
                If s <> "" Then linii.AddRange(s.Replace(vbCrLf, vbLf).Split(CChar(vbLf)))
            Next
            linii.Add("")
            If dsIzvor Is Nothing OrElse dsIzvor.Tables.Count = 0 Then Return linii
            Dim t As DataTable = dsIzvor.Tables(0)
            Dim sirini(t.Columns.Count - 1) As Integer
            For k As Integer = 0 To t.Columns.Count - 1
                sirini(k) = t.Columns(k).ColumnName.Length
                For Each r As DataRow In t.Rows
                    sirini(k) = Math.Max(sirini(k), r(k).ToString.Length)
                Next
            Next
            Dim Red = Function(vrednosti As IEnumerable(Of Object)) As String
                          Dim delovi As New List(Of String)
                          For Each v As Object In vrednosti
                              delovi.Add(If(Poravni, v.ToString.PadRight(sirini(delovi.Count)), v.ToString))
                          Next
                          Return String.Join(If(Poravni, "  ", vbTab), delovi).TrimEnd()
                      End Function
            Dim iminja As New List(Of Object)
            For Each c As DataColumn In t.Columns
                iminja.Add(c.ColumnName)
            Next
            linii.Add(Red(iminja))
            For Each r As DataRow In t.Rows
                linii.Add(Red(r.ItemArray))
            Next
            Return linii
        End Function
    End Class

    ' Draws the lines page by page in a fixed-width font, from page startPageN (0: the first) to
    ' endPageN (0: the last).
    Friend Class Pecatenje
        Implements IDisposable
        Private ReadOnly linii As List(Of String)
        Private ReadOnly fnt As New Font(FontFamily.GenericMonospace, 8)
        Private strana, kraj As Integer, sledna As Integer = -1
        Friend Sub New(wLinii As List(Of String), startPageN As Integer, endPageN As Integer)
            linii = wLinii
            strana = Math.Max(startPageN, 1)
            kraj = endPageN
        End Sub
        Friend Sub PecatiStrana(sender As Object, e As PrintPageEventArgs)
            Dim visina As Single = fnt.GetHeight(e.Graphics)
            Dim poStrana As Integer = Math.Max(CInt(Math.Floor(e.MarginBounds.Height / visina)), 1)
            If sledna < 0 Then sledna = (strana - 1) * poStrana
            For i As Integer = sledna To Math.Min(sledna + poStrana, linii.Count) - 1
                e.Graphics.DrawString(linii(i), fnt, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top + (i - sledna) * visina)
            Next
            sledna += poStrana
            e.HasMorePages = sledna < linii.Count AndAlso (kraj <= 0 OrElse strana < kraj)
            strana += 1
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            fnt.Dispose()
        End Sub
    End Class

    Public Class ReportClass
        Inherits ReportDocument
        Public Overridable Property ResourceName As String = ""

        Friend Overrides Function ImeNaReport() As String
            Return If(ResourceName = "", [GetType]().Name, Path.GetFileNameWithoutExtension(ResourceName))
        End Function
    End Class

    Public Class SummaryInfo
        Public Property ReportTitle As String = ""
        Public Property ReportComments As String = ""
        Public Property ReportAuthor As String = ""
    End Class

    Public Class PrintOptions
        Public Property PaperOrientation As PaperOrientation
    End Class

    Public Class DataDefinition
        Public ReadOnly Property ParameterFields As New ParameterFieldDefinitions
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions
        Public ReadOnly Property SortFields As New SortFields
        Public Property RecordSelectionFormula As String = ""
        Public Property GroupSelectionFormula As String = ""
    End Class

    Public Class FieldDefinition
        Public ReadOnly Property Name As String
        Friend Sub New(ime As String)
            Name = ime
        End Sub
    End Class

    Public Class ParameterFieldDefinition
        Inherits FieldDefinition
        Implements IParameterField
        Friend Sub New(ime As String)
            MyBase.New(ime)
        End Sub
        ' A copy of the values applied last: all of them, as given (the last added is the one
        ' each caller means for a single value).
        Public ReadOnly Property CurrentValues As New ParameterValues

        Public Sub ApplyCurrentValues(currentValues As ParameterValues)
            Me.CurrentValues.Clear()
            For Each v As ParameterValue In currentValues
                Me.CurrentValues.Add(v)
            Next
        End Sub
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition
        Friend Sub New(ime As String)
            MyBase.New(ime)
        End Sub
        Public Property Text As String = ""
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition
        Friend Sub New(ime As String)
            MyBase.New(ime)
        End Sub
    End Class

    ' No .rpt defines the fields, so a field asked for by a new name or index is made on first use
    ' and kept; indexes follow the order of first use (names compare case-insensitively).
    Friend Class Definicii(Of T)
        Private ReadOnly lista As New List(Of KeyValuePair(Of String, T))
        Private ReadOnly Nov As Func(Of String, T)
        Friend Sub New(NovaDef As Func(Of String, T))
            Nov = NovaDef
        End Sub
        Friend Function PoIme(ime As String) As T
            For Each p As KeyValuePair(Of String, T) In lista
                If String.Equals(p.Key, ime, StringComparison.OrdinalIgnoreCase) Then Return p.Value
            Next
            lista.Add(New KeyValuePair(Of String, T)(ime, Nov(ime)))
            Return lista(lista.Count - 1).Value
        End Function
        Friend Function PoIndeks(i As Integer) As T
            While lista.Count <= i
                lista.Add(New KeyValuePair(Of String, T)("", Nov("")))
            End While
            Return lista(i).Value
        End Function
    End Class

    Public Class ParameterFieldDefinitions
        Private ReadOnly d As New Definicii(Of ParameterFieldDefinition)(Function(ime) New ParameterFieldDefinition(ime))
        Default Public ReadOnly Property Item(fieldName As String) As ParameterFieldDefinition
            Get
                Return d.PoIme(fieldName)
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As ParameterFieldDefinition
            Get
                Return d.PoIndeks(index)
            End Get
        End Property
    End Class

    Public Class FormulaFieldDefinitions
        Private ReadOnly d As New Definicii(Of FormulaFieldDefinition)(Function(ime) New FormulaFieldDefinition(ime))
        Default Public ReadOnly Property Item(fieldName As String) As FormulaFieldDefinition
            Get
                Return d.PoIme(fieldName)
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As FormulaFieldDefinition
            Get
                Return d.PoIndeks(index)
            End Get
        End Property
    End Class

    Public Class DatabaseFieldDefinitions
        Private ReadOnly d As New Definicii(Of DatabaseFieldDefinition)(Function(ime) New DatabaseFieldDefinition(ime))
        Default Public ReadOnly Property Item(fieldName As String) As DatabaseFieldDefinition
            Get
                Return d.PoIme(fieldName)
            End Get
        End Property
    End Class

    Public Class SortField
        Public Property Field As FieldDefinition
        Public Property SortDirection As SortDirection
    End Class

    Public Class SortFields
        Private ReadOnly d As New Definicii(Of SortField)(Function(ime) New SortField)
        Default Public ReadOnly Property Item(index As Integer) As SortField
            Get
                Return d.PoIndeks(index)
            End Get
        End Property
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class Table
        Public ReadOnly Property Fields As New DatabaseFieldDefinitions
    End Class

    Public Class Tables
        Private ReadOnly d As New Definicii(Of Table)(Function(ime) New Table)
        Default Public ReadOnly Property Item(index As Integer) As Table
            Get
                Return d.PoIndeks(index)
            End Get
        End Property
    End Class

    Public Class Section
    End Class

    Public Class Sections
        Private ReadOnly d As New Definicii(Of Section)(Function(ime) New Section)
        Default Public ReadOnly Property Item(index As Integer) As Section
            Get
                Return d.PoIndeks(index)
            End Get
        End Property
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property Sections As New Sections
    End Class

End Namespace
