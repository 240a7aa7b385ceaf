Imports System.Data.SqlClient

''' <summary>
''' Prebaruvanja vo sifrarnicite (procedurite arh_Sifra* od db/20_framework.sql): ime po sifra,
''' sosedna sifra i cela lista.
''' </summary>
Friend Module Sifrarnici
    Private Function Komanda(ByVal Proc As String, ByVal KodTabela As String) As SqlCommand
        Dim MojCmd As New SqlCommand(Proc, cn)
        MojCmd.CommandType = CommandType.StoredProcedure
        MojCmd.Parameters.Add(New SqlParameter("@Tabela", KodTabela))
        Return MojCmd
    End Function

    ''' <summary>{Sifra, Ime} kako vo tabelata, ili Nothing ako ja nema.</summary>
    Public Function ZemiRed(ByVal KodTabela As String, ByVal Sifra As String) As String()
        Dim MojCmd As SqlCommand = Komanda("arh_SifraIme", KodTabela)
        ' Sifra is trimmed before the lookup, so it must not be Nothing.
        MojCmd.Parameters.Add(New SqlParameter("@Sifra", Sifra.Trim))
        Using r As SqlDataReader = MojCmd.ExecuteReader()
            ' No row means the code does not exist and Nothing is returned; Using closes the
            ' reader on both paths.
            If Not r.Read() Then Return Nothing
            Return New String() {Konv.ObjVoStr(r("Sifra")).Trim, Konv.ObjVoStr(r("Ime")).Trim}
        End Using
    End Function

    ''' <summary>Nasoka: P prva, N prethodna, S sledna, K posledna; "" koga nema.</summary>
    Public Function ZemiNavig(ByVal KodTabela As String, ByVal Sifra As String, ByVal Nasoka As String) As String
        Dim MojCmd As SqlCommand = Komanda("arh_SifraNavig", KodTabela)
        MojCmd.Parameters.Add(New SqlParameter("@Sifra", Sifra.Trim))
        MojCmd.Parameters.Add(New SqlParameter("@Nasoka", Nasoka))
        ' The single value is converted and trimmed; Navig treats an empty result as having no
        ' neighbour in that direction.
        Return Konv.ObjVoStr(MojCmd.ExecuteScalar()).Trim
    End Function

    Public Function ZemiLista(ByVal KodTabela As String) As DataTable
        Dim Tabela As New DataTable
        ' Fill loads every row returned by arh_SifraLista into a new table.
        Using Ad As New SqlDataAdapter(Komanda("arh_SifraLista", KodTabela))
            Ad.Fill(Tabela)
        End Using
        Return Tabela
    End Function
End Module

''' <summary>
''' Tuga sifra: pole so sifra od drug sifrarnik; ja proveruva pri izlez i go pisuva imeto vo Opis.
''' Nepostoecka sifra se odbiva. F12 otvora lista za izbor.
''' </summary>
Public Class TugaSifra
    Inherits OpstTextBox

    Public VoForma As Form

    Private sKodTabela As String
    Private Opis As Control
    Private Greska As ErrorProvider

    Public Sub New(ByVal KodTabela As String, ByVal Dolzina As Integer, ByVal Opis As Control, ByVal Greska As ErrorProvider)
        MyBase.New()
        sKodTabela = KodTabela
        Me.Opis = Opis
        Me.Greska = Greska
        Me.MaxLength = Dolzina
    End Sub

    Public Sub New(ByVal KodTabela As String, ByVal Dolzina As Integer, ByVal Opis As Control, ByVal Greska As ErrorProvider, ByVal MozePrazna As Boolean)
        Me.New(KodTabela, Dolzina, Opis, Greska)
    End Sub

    Public Sub New(ByVal KodTabela As String, ByVal Dolzina As Integer, ByVal Opis As Control, ByVal AlfaNum As Boolean, ByVal Greska As ErrorProvider)
        Me.New(KodTabela, Dolzina, Opis, Greska)
    End Sub

    ''' <summary>
    ''' Ja bara sifrata; True koga e prazna ili postoi (togas Text e kako vo tabelata, a imeto vo
    ''' Opis). Javi: nepostoeckata sifra se oznacuva vo ErrorProvider.
    ''' </summary>
    Private Function Proveri(ByVal Javi As Boolean) As Boolean
        ' The error mark and description are cleared first, so a blank or unknown code never
        ' leaves the previous name showing.
        If Greska IsNot Nothing Then Greska.SetError(Me, "")
        If Opis IsNot Nothing Then Opis.Text = ""
        If Text.Trim = "" Then Return True
        Dim Red() As String
        ' Starts as the "unknown code" text; a database error replaces it with the exception
        ' message, so a failed query also marks the field invalid.
        Dim Poraka As String = resTek.GetStrRob("nepostoi-sifra")
        Try
            Red = Sifrarnici.ZemiRed(sKodTabela, Text)
        Catch ex As SqlException
            Red = Nothing
            Poraka = ex.Message
        End Try
        If Red Is Nothing Then
            If Javi AndAlso Greska IsNot Nothing Then Greska.SetError(Me, Poraka)
            Return False
        End If
        ' The text is rewritten in the form the table returns, so typed " 5 " becomes "5"; the
        ' guard avoids raising TextChanged when nothing differs.
        If Text <> Red(0) Then Text = Red(0)
        If Opis IsNot Nothing Then Opis.Text = Red(1)
        Return True
    End Function

    Public Overrides Function VoRed() As Boolean
        Return Proveri(True)
    End Function

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Only enabled, editable fields are checked; cancelling keeps focus in the field until a
        ' known or empty code is entered.
        If Enabled AndAlso Not Me.ReadOnly AndAlso Not Proveri(True) Then e.Cancel = True
        MyBase.OnValidating(e)
    End Sub

    ''' <summary>Sifra postavena od kodot (zapis od bazata): imeto se pokazuva vednas.</summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        ' Runs only when the text is set from code while the field is unfocused and cn is open, so
        ' typing causes no query per keystroke; Javi False clears the description without an error
        ' mark.
        If Not Focused AndAlso cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then Proveri(False)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.F12 Then
            ' The list opens modally for this table; only a non-empty Sifra replaces the text, and
            ' Handled is set before the base handler runs.
            Dim f As New frmMatic(sKodTabela, Nothing)
            f.ShowDialog()
            If f.Sifra <> "" Then Text = f.Sifra
            ' Pod Mono tastaturata ne se vrakja sama vo poleto po zatvoranjeto na listata.
            Focus()
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub
End Class

''' <summary>
''' Kluc na zapisot: pri izlez go podiga zapisot (nepostoecki stanuva nov); gi vodi kopcinjata
''' prv/prethoden/sleden/posleden.
''' </summary>
Public Class Kluc
    Inherits OpstTextBox

    Public VoForma As Form

    Private sKodTabela As String
    Private Obj As BazaOpstObj
    ''' <summary>
    ''' Holds the text of the last load, so leaving the field again with an unchanged code does not
    ''' reload the record.
    ''' </summary>
    Private sPodignat As String = ""

    Public Sub New(ByVal KodTabela As String, ByVal Dolzina As Integer, ByVal Obj As BazaOpstObj, ByVal cNazad As Button, ByVal cNapred As Button, ByVal cPrv As Button, ByVal cPosleden As Button)
        MyBase.New()
        sKodTabela = KodTabela
        Me.Obj = Obj
        Me.MaxLength = Dolzina
        ' Each button's Tag points back to this field, and its Click navigates in its direction;
        ' every button passed in must be non-null.
        Povrzi(cPrv, "P")
        Povrzi(cNazad, "N")
        Povrzi(cNapred, "S")
        Povrzi(cPosleden, "K")
    End Sub

    Public Sub New(ByVal KodTabela As String, ByVal Dolzina As Integer, ByVal Obj As BazaOpstObj, ByVal AlfaNum As Boolean, ByVal cNazad As Button, ByVal cNapred As Button, ByVal cPrv As Button, ByVal cPosleden As Button)
        Me.New(KodTabela, Dolzina, Obj, cNazad, cNapred, cPrv, cPosleden)
    End Sub

    Private Sub Povrzi(ByVal Kopce As Button, ByVal Nasoka As String)
        Kopce.Tag = Me
        AddHandler Kopce.Click, Sub() Navig(Nasoka)
    End Sub

    ''' <summary>Do sosedniot zapis vo sifrarnikot; na krajot ostanuva tekovniot.</summary>
    Public Sub Navig(ByVal Nasoka As String)
        ' While the object is Nedefiniran, "" is sent instead of the current text, so the
        ' neighbour is looked up from an empty code.
        Dim Sifra As String = Sifrarnici.ZemiNavig(sKodTabela, IIf(Obj.Sostojba = SostDataObj.Nedefiniran, "", Text), Nasoka)
        ' At the end of the list the text and the loaded record stay as they are.
        If Sifra = "" Then Return
        Text = Sifra
        Podigni()
    End Sub

    Private Sub Podigni()
        Dim g As Greski
        Dim Sifra As String = Text.Trim
        If Sifra = "" Then Return
        Try
            Obj.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, g)
        Catch ex As Exception
            ' Exceptions from the load go into the same message field as reported errors, so both
            ' reach the user through Msg.InternoPor.
            g.Poraka = ex.Message
        End Try
        If g.Poraka <> "" Then Msg.InternoPor(g.Poraka)
        ' Set even when loading failed, so the same code is not retried on the next exit unless
        ' the object is still Nedefiniran.
        sPodignat = Text
    End Sub

    Protected Overrides Sub OnValidated(ByVal e As EventArgs)
        ' Runs after validation has passed; it reloads when the text differs from the last loaded
        ' code or nothing has been loaded yet.
        If Text.Trim <> "" AndAlso (Text <> sPodignat OrElse Obj.Sostojba = SostDataObj.Nedefiniran) Then Podigni()
        MyBase.OnValidated(e)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.F12 Then
            Dim f As New frmMatic(sKodTabela, Nothing)
            f.ShowDialog()
            ' Focus is restored before the load here, whereas TugaSifra sets the text first.
            Focus()
            If f.Sifra <> "" Then
                Text = f.Sifra
                Podigni()
            End If
            e.Handled = True
        End If
        MyBase.OnKeyDown(e)
    End Sub
End Class

''' <summary>Vidovi na prikaz na sifrarnik vo lista.</summary>
Public Class OpstSifrovnik
    Public Enum KakovSifrovnikString
        SifraPaIme
    End Enum
End Class

''' <summary>
''' Sifrarnik vo ComboBox ("sifra ime"); se polni od bazata pri prvoto pokazuvanje.
''' </summary>
Public Class OpstTugaComboBox
    Inherits ComboBox

    Private sKodTabela As String
    ''' <summary>
    ''' Sifri is kept parallel to Items, because Dodaj is the only place that adds to either, so
    ''' SelectedIndex indexes both.
    ''' </summary>
    Private Sifri As New List(Of String)

    Public Sub New(ByVal KodTabela As String, ByVal SamoOdLista As Boolean, ByVal Kakov As OpstSifrovnik.KakovSifrovnikString, ByVal MozePrazen As Boolean)
        MyBase.New()
        sKodTabela = KodTabela
        ' DropDownList allows only entries from the list to be chosen.
        Me.DropDownStyle = ComboBoxStyle.DropDownList
    End Sub

    Private Sub Popolni()
        ' Fills only once; a table that returned no rows stays empty and is queried again on the
        ' next call.
        If Sifri.Count > 0 Then Return
        For Each Red As DataRow In Sifrarnici.ZemiLista(sKodTabela).Rows
            Dodaj(Konv.ObjVoStr(Red("Sifra")).Trim, Konv.ObjVoStr(Red("Ime")).Trim)
        Next
    End Sub

    Private Sub Dodaj(ByVal Sifra As String, ByVal Ime As String)
        Sifri.Add(Sifra)
        Items.Add(Sifra & " " & Ime)
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' The list is filled on handle creation only when cn is open; otherwise the first
        ' NajdiPrikazi fills it.
        If cn IsNot Nothing AndAlso cn.State = ConnectionState.Open Then Popolni()
    End Sub

    Public Sub NajdiPrikazi(ByVal Sifra As String, ByVal Ime As String)
        Popolni()
        Sifra = Sifra.Trim
        If Sifra = "" Then
            SelectedIndex = -1
            Return
        End If
        ' A code not in the list is appended with the given name, so a record's code still shows
        ' even when the list procedure did not return it.
        If Not Sifri.Contains(Sifra) Then Dodaj(Sifra, Ime)
        SelectedIndex = Sifri.IndexOf(Sifra)
    End Sub

    Public Function SelektiranaSifra() As String
        ' With nothing selected, the result is "".
        If SelectedIndex < 0 Then Return ""
        Return Sifri(SelectedIndex)
    End Function
End Class

''' <summary>
''' Lista so stikliranje na sifri od sifrarnik.
''' </summary>
Public Class OpstChkListBox
    Inherits CheckedListBox

    Private Sifri As New List(Of String)
    Private Iminja As New List(Of String)

    Public Sub New()
        MyBase.New()
        Me.CheckOnClick = True
    End Sub

    ''' <summary>
    ''' All three lists are cleared and refilled together, so index i in Items, Sifri and Iminja
    ''' refers to the same row.
    ''' </summary>
    Public Sub PopolniLista(ByVal KodTabela As String)
        Items.Clear()
        Sifri.Clear()
        Iminja.Clear()
        For Each Red As DataRow In Sifrarnici.ZemiLista(KodTabela).Rows
            Sifri.Add(Konv.ObjVoStr(Red("Sifra")).Trim)
            Iminja.Add(Konv.ObjVoStr(Red("Ime")).Trim)
            Items.Add(Sifri(Sifri.Count - 1) & " " & Iminja(Iminja.Count - 1))
        Next
    End Sub

    Private Function Spoi(ByVal Od As List(Of String), ByVal Razdel As String) As String
        Dim Izbrani As New List(Of String)
        For Each i As Integer In CheckedIndices
            Izbrani.Add(Od(i))
        Next
        ' With nothing checked, the join gives "".
        Return String.Join(Razdel, Izbrani.ToArray())
    End Function

    ''' <summary>Stikliranite sifri oddeleni so zapirka ("1,4,7"), za parametar na procedura.</summary>
    Public Function DajCekiraniPoNovo() As String
        ' Joined without spaces, unlike DajCekirani, which uses ", ".
        Return Spoi(Sifri, ",")
    End Function

    Public Function DajCekirani() As String
        Return Spoi(Sifri, ", ")
    End Function

    Public Function DajImeCekirani() As String
        Return Spoi(Iminja, ", ")
    End Function

    Public Function KolkuImaCekirani() As Integer
        Return CheckedIndices.Count
    End Function
End Class
