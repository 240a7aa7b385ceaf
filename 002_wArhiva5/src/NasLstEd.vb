''' <summary>
''' Mreza za vnes (ListView so stavki): sekoja kolona ima svoe pole za ureduvanje sto povikuvacot
''' go stava vo istiot kontejner. Polinjata go drzat tekovniot red: pri vlez vo red se polnat od
''' nego, a pri izlez od pole (i pred citanje so Pole) nivniot tekst se zapisuva vo redot, i koga
''' go postavil kodot. Enter: sledna kolona (po poslednata, sleden red; nov red koga e dozvoleno),
''' strelki gore/dolu: red, Ctrl+Delete: brisi red (MozeBrisenjeRed).
''' </summary>
Public Class NasLstEd
    Inherits ListView

    ''' <summary>
    ''' Called by OdiNa after a column's field has been placed, shown and focused. Its Boolean
    ''' result is not used there.
    ''' </summary>
    Public Delegate Function VlezVoPole() As Boolean
    ''' <summary>
    ''' Called by OdiNa before the current field is left. A False result cancels the move, so the
    ''' field, the row and TekKol stay as they are.
    ''' </summary>
    Public Delegate Function IzlezOdPole() As Boolean
    ''' <summary>
    ''' Gets the 1-based index of the row being entered. False refuses the row change, and TekRed
    ''' keeps its old value.
    ''' </summary>
    Public Delegate Function MozeVoRed(ByVal Red As Integer) As Boolean

    ''' <summary>
    ''' When True, Ctrl+Delete in any column field removes the current row (see Pole_KeyDown).
    ''' </summary>
    Public MozeBrisenjeRed As Boolean

    ''' <summary>
    ''' Settings for one column. Its index in Koloni equals the ListView column and subitem index,
    ''' because DodajKolona adds both at once.
    ''' </summary>
    Private Class Kolona
        Public ImePole As String
        Public Txt As Control
        ''' <summary>
        ''' Columns with SkokajGo set, or with Sirina 0, are passed over by Enter, Left, Pocni and
        ''' mouse clicks.
        ''' </summary>
        Public SkokajGo As Boolean
        Public Izlez As IzlezOdPole
        Public Vlez As VlezVoPole
        Public Sirina As Integer
    End Class

    Private Koloni As New List(Of Kolona)
    Private bMozeNovRed As Boolean
    ''' <summary>
    ''' TekRed and TekKol are 0-based, and -1 means no field is in use. Pole converts to 1-based
    ''' rows.
    ''' </summary>
    Private TekRed As Integer = -1
    Private TekKol As Integer = -1
    Private PovikRed As MozeVoRed
    Private FontPole As Font

    ''' <summary>
    ''' FontForma is stored and applied to each field that DodajKolona adds later. FontGrid is the
    ''' list's own font.
    ''' </summary>
    Public Sub New(ByVal Ime As String, ByVal Levo As Integer, ByVal Gore As Integer, ByVal Sirina As Integer, ByVal Visina As Integer, ByVal Slika As Object, ByVal MozeNovRed As Boolean, ByVal FontForma As Font, ByVal FontGrid As Font)
        MyBase.New()
        Me.Name = Ime
        Me.SetBounds(Levo, Gore, Sirina, Visina)
        Me.View = View.Details
        Me.FullRowSelect = True
        Me.HideSelection = False
        Me.MultiSelect = False
        Me.Font = FontGrid
        FontPole = FontForma
        bMozeNovRed = MozeNovRed
    End Sub

    Public Sub PocniCrtanje()
        BeginUpdate()
    End Sub

    Public Sub ZavrsiCrtanje()
        EndUpdate()
    End Sub

    Public Sub ZavrsiCrtanjeBezFokus()
        EndUpdate()
    End Sub

    ''' <summary>
    ''' The field stays hidden until OdiNa moves it over a cell. OdiNa positions it with Me.Left and
    ''' Me.Top, so it must share the list's container. Every field gets the same KeyDown handler.
    ''' </summary>
    Public Sub DodajKolona(ByVal ImePole As String, ByVal Naslov As String, ByVal Txt As Control, ByVal Sirina As Integer, ByVal SkokajGo As Boolean, ByVal RutinaIzlez As IzlezOdPole, Optional ByVal RutinaVlez As VlezVoPole = Nothing)
        Dim k As New Kolona
        k.ImePole = ImePole
        k.Txt = Txt
        k.SkokajGo = SkokajGo
        k.Izlez = RutinaIzlez
        k.Vlez = RutinaVlez
        k.Sirina = Sirina
        Koloni.Add(k)
        Columns.Add(Naslov, Sirina)
        Txt.Visible = False
        If FontPole IsNot Nothing Then Txt.Font = FontPole
        AddHandler Txt.KeyDown, AddressOf Pole_KeyDown
    End Sub

    Public Sub DodajRedica()
        DodajRedica(New String() {})
    End Sub

    ''' <summary>
    ''' Missing values are padded with "" and extra values are ignored. For example, with three
    ''' columns, {"a"} gives "a", "", "".
    ''' </summary>
    Public Sub DodajRedica(ByVal Redica As String())
        Dim Item As New ListViewItem(If(Redica.Length > 0, Redica(0), ""))
        For i As Integer = 1 To Koloni.Count - 1
            Item.SubItems.Add(If(i < Redica.Length, Redica(i), ""))
        Next
        Items.Add(Item)
    End Sub

    ''' <summary>
    ''' Bez redovi polinjata ostanuvaat prazni: skrienoto pole vo koe e fokusot inaku bi ja cuvalo
    ''' neispravnata vrednost i ne bi go pustilo fokusot.
    ''' </summary>
    Public Sub BrisiLista()
        Items.Clear()
        TekRed = -1
        TekKol = -1
        ' Hides every field so none is left over a row that no longer exists.
        SkrijPolinja()
        For Each k As Kolona In Koloni
            k.Txt.Text = ""
        Next
    End Sub

    Public ReadOnly Property BrojNaRedici() As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Sub PostaviCallBackRutini(ByVal Rutina As MozeVoRed)
        PovikRed = Rutina
    End Sub

    ''' <summary>Pocni so vnes vo prviot red.</summary>
    Public Sub Pocni()
        ' An empty row is added only when the list is empty and new rows are allowed. The first
        ' editable column of row 0 is then entered.
        If Items.Count = 0 AndAlso bMozeNovRed Then DodajRedica()
        If Items.Count > 0 Then OdiNa(0, SlednaKol(-1), True)
    End Sub

    Public Sub PocniBezFokus()
        ' Because TekRed is reset first, the field text is not written back into the row.
        TekRed = -1
        TekKol = -1
        SkrijPolinja()
    End Sub

    ''' <summary>
    ''' Linear search by field name; the first match wins and an unknown name gives -1.
    ''' </summary>
    Private Function IndKol(ByVal ImePole As String) As Integer
        For i As Integer = 0 To Koloni.Count - 1
            If Koloni(i).ImePole = ImePole Then Return i
        Next
        Return -1
    End Function

    Public Function Pole(ByVal ImePole As String) As String
        ' With no current row, TekRed + 1 is 0, so the result is "".
        Return Pole(ImePole, TekRed + 1)
    End Function

    ''' <summary>Vrednost od redot Red (od 1).</summary>
    Public Function Pole(ByVal ImePole As String, ByVal Red As Integer) As String
        ' Writes back first, so a value typed in a field that has not yet been left is included.
        Zapisi()
        Dim k As Integer = IndKol(ImePole)
        If k < 0 OrElse Red < 1 OrElse Red > Items.Count Then Return ""
        Return Items(Red - 1).SubItems(k).Text
    End Function

    Public Sub OdiVoNarednaRedica()
        ' Keeps the current column. When TekKol is -1 or lies before the first editable column,
        ' Math.Max picks that first editable column.
        If TekRed + 1 < Items.Count Then OdiNa(TekRed + 1, Math.Max(TekKol, SlednaKol(-1)), True)
    End Sub

    ''' <summary>Tekstot na polinjata vo tekovniot red.</summary>
    Private Sub Zapisi()
        If TekRed < 0 OrElse TekRed >= Items.Count Then Return
        For i As Integer = 0 To Koloni.Count - 1
            ' Only subitems whose text differs from their field are assigned.
            If Items(TekRed).SubItems(i).Text <> Koloni(i).Txt.Text Then Items(TekRed).SubItems(i).Text = Koloni(i).Txt.Text
        Next
    End Sub

    Private Sub SkrijPolinja()
        For Each k As Kolona In Koloni
            k.Txt.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Returns the first editable column after Od, or -1 past the last one. For example, widths
    ''' {80, 0, 60} give SlednaKol(0) = 2 and SlednaKol(2) = -1.
    ''' </summary>
    Private Function SlednaKol(ByVal Od As Integer) As Integer
        For i As Integer = Od + 1 To Koloni.Count - 1
            If Koloni(i).Sirina > 0 AndAlso Not Koloni(i).SkokajGo Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The mirror of SlednaKol: it searches leftward from Od - 1 and gives -1 before the first
    ''' editable column.
    ''' </summary>
    Private Function PrethodnaKol(ByVal Od As Integer) As Integer
        For i As Integer = Od - 1 To 0 Step -1
            If Koloni(i).Sirina > 0 AndAlso Not Koloni(i).SkokajGo Then Return i
        Next
        Return -1
    End Function

    ''' <summary>Izlez od tekovnoto pole i vlez vo (Red, Kol); False koga izlezot ne e dozvolen.</summary>
    Private Function OdiNa(ByVal Red As Integer, ByVal Kol As Integer, ByVal Fokus As Boolean) As Boolean
        ' A target outside the list is refused before anything changes, so Up on the first row and
        ' Down on the last row do nothing.
        If Kol < 0 OrElse Red < 0 OrElse Red >= Items.Count Then Return False
        If TekRed >= 0 AndAlso TekKol >= 0 Then
            Dim k As Kolona = Koloni(TekKol)
            ' The field's own check runs first, then the column's exit routine. Either one failing
            ' leaves the focus where it is.
            If TypeOf k.Txt Is OpstTextBox AndAlso Not CType(k.Txt, OpstTextBox).VoRed() Then Return False
            If k.Izlez IsNot Nothing AndAlso Not k.Izlez() Then Return False
        End If
        ' The old row is written before TekRed changes. Without this step, its edits would be lost
        ' when the fields are reloaded.
        Zapisi()
        If Red <> TekRed Then
            If PovikRed IsNot Nothing AndAlso Not PovikRed(Red + 1) Then Return False
            TekRed = Red
            ' The fields are reloaded only on a row change, so moving across the same row keeps
            ' any unwritten text in its other fields.
            For i As Integer = 0 To Koloni.Count - 1
                Koloni(i).Txt.Text = Items(Red).SubItems(i).Text
            Next
        End If
        TekKol = Kol
        SkrijPolinja()
        Items(Red).Selected = True
        EnsureVisible(Red)
        ' x is the total width of the columns left of Kol. For example, widths 80 and 60 with Kol
        ' = 2 give x = 140.
        Dim x As Integer = 0
        For i As Integer = 0 To Kol - 1
            x += Columns(i).Width
        Next
        Dim b As Rectangle = Items(Red).Bounds
        With Koloni(Kol).Txt
            ' The list's Left and Top are added because the field lives in the parent container.
            ' The height is at least 20 pixels.
            .SetBounds(Me.Left + x + 2, Me.Top + b.Top + 2, Columns(Kol).Width, Math.Max(b.Height, 20))
            .Visible = True
            .BringToFront()
            If Fokus Then .Focus()
        End With
        ' Kako pri vlez vo pole: vneseniot znak ja zamenuva vrednosta (i vo pole so eden znak).
        If Fokus AndAlso TypeOf Koloni(Kol).Txt Is TextBox Then CType(Koloni(Kol).Txt, TextBox).SelectAll()
        ' Runs after Focus and SelectAll, so the routine sees the field already active.
        If Koloni(Kol).Vlez IsNot Nothing Then Koloni(Kol).Vlez()
        Return True
    End Function

    Private Sub Pole_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Keys handled here are suppressed at the end. Cases that return early let the key reach
        ' the field.
        If TekRed < 0 Then Return
        Select Case e.KeyCode
            Case Keys.Enter
                Dim Kol As Integer = SlednaKol(TekKol)
                If Kol >= 0 Then
                    OdiNa(TekRed, Kol, True)
                Else
                    ' On the last row Enter appends a blank row only when bMozeNovRed is set.
                    ' Otherwise the key is ignored.
                    If TekRed = Items.Count - 1 Then
                        If Not bMozeNovRed Then Return
                        DodajRedica()
                    End If
                    OdiNa(TekRed + 1, SlednaKol(-1), True)
                End If
            Case Keys.Up
                OdiNa(TekRed - 1, TekKol, True)
            Case Keys.Down
                OdiNa(TekRed + 1, TekKol, True)
            Case Keys.Left
                ' Left moves only from the caret's start in a TextBox. Other controls never move
                ' left.
                If Not (TypeOf sender Is TextBox AndAlso CType(sender, TextBox).SelectionStart = 0) Then Return
                OdiNa(TekRed, PrethodnaKol(TekKol), True)
            Case Keys.Delete
                If Not (e.Control AndAlso MozeBrisenjeRed) Then Return
                Dim Red As Integer = TekRed
                Items.RemoveAt(Red)
                ' With TekRed at -1, OdiNa skips the exit checks and Zapisi for the removed row,
                ' then loads the new row. For example, deleting index 2 of 3 rows lands on index
                ' 1.
                TekRed = -1
                If Items.Count = 0 AndAlso bMozeNovRed Then DodajRedica()
                ' The list stays empty only when new rows are not allowed; all fields are then
                ' hidden.
                If Items.Count = 0 Then
                    SkrijPolinja()
                Else
                    OdiNa(Math.Min(Red, Items.Count - 1), TekKol, True)
                End If
            Case Else
                Return
        End Select
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        ' Focus goes back to the current field, or else to row 0's first editable column.
        If TekRed >= 0 AndAlso TekKol >= 0 Then
            Koloni(TekKol).Txt.Focus()
        ElseIf Items.Count > 0 Then
            OdiNa(0, SlednaKol(-1), True)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' Probing at x = 5 finds the row wherever the click was. A click on a skipped or
        ' zero-width column falls back to the first editable column.
        Dim Item As ListViewItem = GetItemAt(5, e.Y)
        If Item Is Nothing Then Return
        Dim x As Integer = 0, Kol As Integer = SlednaKol(-1)
        For i As Integer = 0 To Columns.Count - 1
            If e.X >= x AndAlso e.X < x + Columns(i).Width AndAlso Koloni(i).Sirina > 0 AndAlso Not Koloni(i).SkokajGo Then Kol = i
            x += Columns(i).Width
        Next
        OdiNa(Item.Index, Kol, True)
    End Sub
End Class
