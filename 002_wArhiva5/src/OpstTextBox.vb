''' <summary>
''' Osnova na tekstualnite polinja na maskite. VoRed e proverkata pred zacuvuvanje.
''' </summary>
Public Class OpstTextBox
    Inherits TextBox

    ' Pole sto e del od klucot na zapisot (slozen kluc).
    Public DelOdKluc As Boolean
    ''' <summary>
    ''' Set on every text change, including text set by code. Nothing here resets it.
    ''' </summary>
    Protected ImaPromena As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The base accepts any text. NasLstEd calls this before leaving a field, and subclasses use it
    ''' in OnValidating.
    ''' </summary>
    Public Overridable Function VoRed() As Boolean
        Return True
    End Function

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        ImaPromena = True
        MyBase.OnTextChanged(e)
    End Sub
End Class

''' <summary>
''' Brojcano pole: samo cifri, znak i decimalna zapirka; nulata prazna ili ostanuva.
''' </summary>
Public Class NumTextBox
    Inherits OpstTextBox

    Public Enum FormatirackiOpcii
        OstaviNula
        NulaKakoBlank
    End Enum

    ''' <summary>
    ''' Decides whether a zero value is cleared on validation.
    ''' </summary>
    Private eOpcii As FormatirackiOpcii

    Public Sub New()
        Me.New(FormatirackiOpcii.OstaviNula)
    End Sub

    Public Sub New(ByVal Opcii As FormatirackiOpcii)
        MyBase.New()
        eOpcii = Opcii
        Me.TextAlign = HorizontalAlignment.Right
    End Sub

    Public Sub New(ByVal Opcii As FormatirackiOpcii, ByVal Dolzina As Integer)
        Me.New(Opcii)
        Me.MaxLength = Dolzina
    End Sub

    ''' <summary>
    ''' Format za Decimal.ToString: MinDec do MaxDec decimali, so odvojuvac na iljadarki.
    ''' </summary>
    Public Sub PostaviFormat(ByVal MinDec As Integer, ByVal MaxDec As Integer, ByVal MaxVrednost As Integer, ByRef Format As String)
        ' The format is returned through the ByRef argument. For example, MinDec 2 and MaxDec 4
        ' give "#,##0.00##", while MaxDec 0 gives a whole-number format.
        Format = "#,##0"
        If MaxDec > 0 Then Format &= "." & New String("0"c, MinDec) & New String("#"c, Math.Max(0, MaxDec - MinDec))
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' Only typed characters are filtered. Pasted text and text set in code skip KeyPress, so
        ' VoRed still checks them.
        If Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) OrElse "-.,".IndexOf(e.KeyChar) >= 0) Then e.Handled = True
        MyBase.OnKeyPress(e)
    End Sub

    Public Overrides Function VoRed() As Boolean
        ' Blank counts as valid, so an empty numeric field passes.
        Return Text.Trim = "" OrElse IsNumeric(Text)
    End Function

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        If Not VoRed() Then
            ' Cancelling keeps the focus in the field until the value parses.
            e.Cancel = True
        ElseIf eOpcii = FormatirackiOpcii.NulaKakoBlank AndAlso Konv.ObjVoDec(Text) = 0 Then
            ' With NulaKakoBlank, any text worth zero is cleared on leaving the field.
            Text = ""
        End If
        MyBase.OnValidating(e)
    End Sub
End Class

''' <summary>
''' Pole za datum (dd.MM.yyyy); Value e datumot, Konv.DefDatum za prazno.
''' </summary>
Public Class DatumTextBox
    Inherits OpstTextBox

    Public Enum OgranicuvanjaDatum
        Nema
    End Enum

    Public Event ValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        Me.New(OgranicuvanjaDatum.Nema)
    End Sub

    Public Sub New(ByVal Ogr As OgranicuvanjaDatum)
        MyBase.New()
        Me.MaxLength = 10
    End Sub

    Public Property Value() As Date
        Get
            ' Konv.DefDatum comes back both for blank text and for text that does not parse as a
            ' date.
            Return Konv.TxtVoDate(Text)
        End Get
        Set(ByVal Vrednost As Date)
            ' Setting DefDatum clears the field; any other date is written as dd.MM.yyyy.
            If Vrednost = Konv.DefDatum Then Text = "" Else Text = Vrednost.ToString("dd.MM.yyyy")
        End Set
    End Property

    Public Overrides Function VoRed() As Boolean
        ' Valid when blank or when the text parses to a date other than DefDatum.
        Return Text.Trim = "" OrElse Konv.TxtVoDate(Text) <> Konv.DefDatum
    End Function

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        ' Raised on every text change, so also on each keystroke.
        RaiseEvent ValueChanged(Me, e)
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As System.ComponentModel.CancelEventArgs)
        If Not VoRed() Then
            e.Cancel = True
        ElseIf Text.Trim <> "" Then
            ' Reading and writing Value back rewrites the parsed date in dd.MM.yyyy form.
            Value = Value
        End If
        MyBase.OnValidating(e)
    End Sub
End Class

Public Class OpstComboBox
    Inherits ComboBox

    Public Sub New(ByVal Stil As ComboBoxStyle, ByVal SamoOdLista As Boolean)
        MyBase.New()
        Me.DropDownStyle = Stil
    End Sub
End Class

Public Class OpstCheckBox
    Inherits CheckBox
End Class

Public Class OpstEdenTabPage
    Inherits TabPage

    Public Sub New(ByVal Kod As String)
        MyBase.New()
        ' The code becomes the page's Name.
        Me.Name = Kod
    End Sub
End Class
