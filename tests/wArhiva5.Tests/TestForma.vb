Imports System.Reflection
Imports System.Data.SqlClient
Imports wArhiva5

''' <summary>
''' Forms of the program driven as a user drives them: opened inside an MDI main window as
''' MeniAktSite.MeniAkt opens them, fields typed and left (so they validate), dialogs answered.
''' </summary>
Public Module TestForma
    ''' <summary>The shared connection and, as after the first account's log-in, the main window as oForm.</summary>
    Public Sub Pocni()
        If modPrv.cn Is Nothing OrElse modPrv.cn.State <> ConnectionState.Open Then modPrv.cn = TestBaza.Otvori()
        If modPrv.oForm Is Nothing OrElse modPrv.oForm.IsDisposed Then
            modPrv.TekKorisnik = New Korisnik("arhiva")
            MeniDef.InicDefMenija()
            MeniDef.InicSlikiMap()
            modPrv.oForm = New frmGlaven
            modPrv.oForm.Show()
        End If
    End Sub


    ''' <summary>The option's window as the program opens it: MeniAktSite.MeniAkt with its key.</summary>

    Public Function OtvoriOpcija(Of T As Form)(ByVal Kluc As String) As T
        Dim Forma As Form = MeniAktSite.MeniAkt(Kluc)
        Osvezi()
        Return CType(Forma, T)
    End Function

    ''' <summary>The option with that key in the main window's menu bar.</summary>
    Public Function Opcija(ByVal Kluc As String) As ToolStripItem
        For Each m As ToolStripMenuItem In modPrv.oForm.MainMenuStrip.Items
            For Each s As ToolStripItem In m.DropDownItems
                If Kluc.Equals(s.Tag) Then Return s
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>The option chosen in the main window's menu bar; returns the window it opened.</summary>
    Public Function OdMeni(Of T As Form)(ByVal Kluc As String) As T
        Opcija(Kluc).PerformClick()
        Osvezi()
        Return CType(modPrv.oForm.ActiveMdiChild, T)
    End Function

    ''' <summary>A key pressed in a control, as its KeyDown handlers receive it.</summary>

    Public Function Pritisni(ByVal c As Control, ByVal Kopce As Keys) As KeyEventArgs
        Dim e As New KeyEventArgs(Kopce)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, New Object() {e})
        Osvezi()
        Return e
    End Function

    Public Sub Osvezi()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    Public Function Pole(Of T)(ByVal Forma As Object, ByVal Ime As String) As T
        Dim Tip As Type = Forma.GetType()
        Do
            ' A WithEvents field is kept in _Name.
            For Each Ime1 As String In New String() {Ime, "_" & Ime}
                Dim f As FieldInfo = Tip.GetField(Ime1, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
                If f IsNot Nothing Then Return CType(f.GetValue(Forma), T)
            Next
            Tip = Tip.BaseType
        Loop While Tip IsNot Nothing
        Throw New ArgumentException(Ime)
    End Function

    ''' <summary>Types into the field and leaves it with Enter; False when the field keeps the focus.</summary>
    Public Function Vnesi(ByVal Forma As Form, ByVal Ime As String, ByVal Tekst As String) As Boolean
        Dim c As Control = Pole(Of Control)(Forma, Ime)
        Forma.ActiveControl = c
        c.Text = Tekst
        Forma.SelectNextControl(c, True, True, True, True)
        Osvezi()
        Return Not c.ContainsFocus
    End Function

    ''' <summary>
    ''' Runs the action; while a dialog (or a window that Koi picks) is open, the one on top is
    ''' handed to Odgovor to answer.
    ''' </summary>
    Public Sub SoDijalozi(ByVal Odgovor As Action(Of Form), ByVal Dejstvo As Action, Optional ByVal Koi As Func(Of Form, Boolean) = Nothing)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim Gore As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(If(Koi, Function(f) f.Modal))

                               If Gore IsNot Nothing Then Odgovor(Gore)
                           End Sub
        t.Start()
        Try
            Dejstvo()
        Finally
            t.Stop()
            t.Dispose()
        End Try
    End Sub

    ''' <summary>Runs the action and answers the dialogs it shows; returns their texts.</summary>
    Public Function Odgovori(ByVal Rez As DialogResult, ByVal Dejstvo As Action) As String
        Dim Tekstovi As String = ""
        SoDijalozi(Sub(f)
                       If TypeOf f Is MsgOsnova Then Tekstovi &= CType(f, MsgOsnova).Poraka & " " & CType(f, MsgOsnova).Poraka2 & "|"
                       f.DialogResult = Rez
                   End Sub, Dejstvo)
        Return Tekstovi
    End Function

    ''' <summary>A text batch with parameters @p0, @p1, ...; returns the first value.</summary>
    Public Function Sql(ByVal Tekst As String, ParamArray Vrednosti() As Object) As Object
        Dim Cmd As New SqlCommand(Tekst, modPrv.cn)
        For i As Integer = 0 To Vrednosti.Length - 1
            Cmd.Parameters.AddWithValue("@p" & i, Vrednosti(i))
        Next
        Return Cmd.ExecuteScalar()
    End Function
End Module
