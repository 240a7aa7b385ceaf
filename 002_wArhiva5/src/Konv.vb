Imports System.Globalization

''' <summary>
''' Pretvoranja od vrednosti od bazata i od tekst; DBNull, Nothing i nevaliden tekst davaat
''' prazno, 0 ili DefDatum.
''' </summary>
Public Module Konv
    ' Oznaka za "nema datum".
    Public ReadOnly DefDatum As Date = #1/1/1900#

    ''' <summary>
    ''' TryParseExact tries these patterns in order under the invariant culture, and the whole
    ''' trimmed text must match one of them. Text like day.month.year with a four-digit year matches
    ''' the first pattern; eight plain digits match "ddMMyyyy". In the last pattern, "tt" expects AM
    ''' or PM.
    ''' </summary>
    Private ReadOnly FormatiDatum() As String = {"d.M.yyyy", "d/M/yyyy", "d-M-yyyy", "d.M.yy", "d/M/yy", "ddMMyyyy", "ddMMyy", "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "d.M.yyyy H:mm:ss", "M/d/yyyy h:mm:ss tt"}

    Public Function ObjVoStr(ByVal Vrednost As Object) As String
        ' Nothing and DBNull both become an empty string.
        If Vrednost Is Nothing OrElse IsDBNull(Vrednost) Then Return ""
        Return Vrednost.ToString()
    End Function

    Public Function ObjVoInt(ByVal Vrednost As Object) As Integer
        ' Math.Round on Decimal rounds halves to even, so 2.5 gives 2 and 3.5 gives 4. CInt throws
        ' OverflowException outside the Integer range.
        Return CInt(Math.Round(ObjVoDec(Vrednost)))
    End Function

    Public Function ObjVoDec(ByVal Vrednost As Object) As Decimal
        If Vrednost Is Nothing OrElse IsDBNull(Vrednost) Then Return 0
        If TypeOf Vrednost Is String Then
            Dim d As Decimal
            ' The comma becomes a dot, so "12,5" gives 12.5. Text with both separators, such as
            ' "1,234.5", turns into "1.234.5", fails to parse and yields 0.
            Dim s As String = CStr(Vrednost).Trim.Replace(",", ".")
            If Decimal.TryParse(s, NumberStyles.Number, CultureInfo.InvariantCulture, d) Then Return d
            Return 0
        End If
        ' True counts as 1 and False as 0.
        If TypeOf Vrednost Is Boolean Then Return IIf(CBool(Vrednost), 1, 0)
        ' Any other type goes through Convert.ToDecimal, which can throw for values it cannot
        ' convert.
        Return Convert.ToDecimal(Vrednost)
    End Function

    Public Function ObjVoDate(ByVal Vrednost As Object) As Date
        If Vrednost Is Nothing OrElse IsDBNull(Vrednost) Then Return DefDatum
        ' A Date is returned unchanged; any other value is parsed from its text.
        If TypeOf Vrednost Is Date Then Return CDate(Vrednost)
        Return TxtVoDate(Vrednost.ToString())
    End Function

    Public Function TxtVoDate(ByVal Tekst As String) As Date
        Dim d As Date
        If Tekst Is Nothing Then Return DefDatum
        If Date.TryParseExact(Tekst.Trim, FormatiDatum, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return DefDatum
    End Function

    Public Function TxtVoInt(ByVal Tekst As String) As Integer
        Return ObjVoInt(Tekst)
    End Function

    Public Function TxtVoInt16(ByVal Tekst As String) As Short
        ' CShort throws when the rounded value is outside the Short range, for example for
        ' "40000".
        Return CShort(ObjVoInt(Tekst))
    End Function

    Public Function IntVoStr(ByVal Broj As Integer) As String
        Return Broj.ToString()
    End Function
End Module
